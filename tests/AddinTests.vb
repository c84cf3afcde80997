''' <summary>
''' xUnit tests that load the add-in into the in-memory CAD model built by Cad, answer its message
''' boxes through Answer and check what those boxes said. xUnit builds a new instance for each test,
''' so each test gets a fresh Cad, SwAddin and loaded flag. The constructor and Dispose both delete
''' the per-user key under WARNED_KEY, where a revision warning leaves its value, so no test sees a
''' warning from another. Connect loads the add-in with cookie 7, keeps ConnectToSW's answer in
''' loaded and returns the texts of the boxes it opened.
''' </summary>
Public Class AddinTests
    Implements IDisposable

    Private Const WARNED_KEY As String = "Software\CKIT\BTKIT0010100SWCK2010"
    Private ReadOnly cad As New Cad()
    Private ReadOnly addin As New SwAddin
    Private loaded As Boolean

    Public Sub New()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(WARNED_KEY, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(WARNED_KEY, False)
    End Sub

    Private Function Connect(ByVal app As SldWorks) As List(Of String)
        Return Answer(Sub() loaded = addin.ConnectToSW(app, 7))
    End Function

    <Fact>
    Public Sub Register_WritesBothKeys_UnregisterRemovesThemAndReportsWhenAbsent()
        Dim guid = "{" & GetType(SwAddin).GUID.ToString() & "}"
        Dim machineKey = "SOFTWARE\SolidWorks\Addins\" & guid, userKey = "Software\SolidWorks\AddInsStartup\" & guid
        SwAddin.RegisterFunction(GetType(SwAddin))
        Using machine = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(machineKey), user = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(userKey)
            ' GetValue(Nothing) on the machine key and GetValue("") on the startup key both read
            ' the key's default value.
            Assert.Equal({1, "FenbeLor", "FenbeLor"}, {machine.GetValue(Nothing), machine.GetValue("Description"), machine.GetValue("Title")})
            Assert.Equal(1, user.GetValue(""))
        End Using
        SwAddin.UnregisterFunction(GetType(SwAddin))
        Assert.Null(Microsoft.Win32.Registry.LocalMachine.OpenSubKey(machineKey))
        Assert.Null(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(userKey))
        ' The keys are already gone, so this second unregister reports the problem in exactly one
        ' message box.
        Dim messages = Answer(Sub() SwAddin.UnregisterFunction(GetType(SwAddin)))
        Assert.StartsWith("There was a problem unregistering this dll: ", Assert.Single(messages))
    End Sub

    <Fact>
    Public Sub Connect_WarnsOfAnUnsupportedRevisionThenStaysSilentForAWhile()
        Dim messages = Connect(New SldWorks("30.0.0"))
        Assert.False(loaded)
        Assert.Equal({"現在、使用中のツールはSolidWorks2025対応版です。" & vbCr & vbCr & "未対応バージョンのため、組込を中止します。"}, messages)
        Assert.NotNull(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(WARNED_KEY).GetValue("99"))
        ' A little over a second later the same old revision is still refused, but the warning
        ' stored under WARNED_KEY lets it pass without a message box.
        Threading.Thread.Sleep(1100)
        Assert.Empty(Connect(New SldWorks("30.0.0")))
        Assert.False(loaded)
    End Sub

    <Fact>
    Public Sub Connect_HasItsOwnMessageForRevision34()
        Assert.EndsWith("SolidWorks2026は、未対応バージョンのため、組込を中止します。", Assert.Single(Connect(New SldWorks("34.0.0"))))
        Assert.False(loaded)
    End Sub

    <Fact>
    Public Sub Connect_IsRefusedByTheLicenceAndAddsNoMenu()
        ' With the stub licence always refusing, ConnectToSW answers False without a message box,
        ' yet the callback object is already set and no menu is added.
        Assert.Empty(Connect(cad.App))
        Assert.False(loaded)
        Assert.Same(addin, cad.App.CallbackObject)
        Assert.Empty(cad.App.MenuItems)
    End Sub

    <Fact>
    Public Sub AddCommandMgr_CreatesTheGroupWithTheToolsItem()
        Connect(cad.App)
        ' These IDs are what GetGroupDataFromRegistry hands back for the main group when
        ' AddCommandMgr asks for it.
        cad.App.CommandManager.SavedIDs(SwAddin.mainCmdGroupID) = {0, 1}
        addin.AddCommandMgr()
        Dim group = cad.App.CommandManager.Groups(SwAddin.mainCmdGroupID)
        Assert.True(group.HasToolbar And group.HasMenu And group.Activated And group.IgnoredPrevious)
        Assert.True(IO.File.Exists(group.SmallMainIcon))
        Dim item = Assert.Single(group.Items)
        Assert.Equal({"BOMPropSetting", "BOMPropSetEnable"}, {item.Callback, item.EnableMethod})
    End Sub

    <Fact>
    Public Sub CompareIDs_IgnoresOrderAndCountsRepeats()
        Assert.True(addin.CompareIDs({2, 1}, {1, 2}))
        ' A repeated ID counts, so {1} and {1, 1} differ.
        Assert.False(addin.CompareIDs({1}, {1, 1}))
        Assert.False(addin.CompareIDs({1, 3}, {1, 2}))
    End Sub

    <Fact>
    Public Sub Disconnect_RemovesTheMenuAndTheCommandGroup()
        Connect(cad.App)
        addin.AddCommandMgr()
        ' Connect was refused and added no menu, so a drawing menu item (document type 3) is added
        ' by hand for DisconnectFromSW to remove, using the same cookie 7.
        cad.App.AddMenuItem3(3, 7, "部品表プロパティ登録ツール@コレクションキットR", 0, "BOMPropSetting", "BOMPropSetEnable", "", "")
        ' Under Mono the final COM release of an object that is not COM throws.
        Assert.Throws(Of ArgumentException)(Function() addin.DisconnectFromSW())
        Assert.Empty(cad.App.MenuItems)
        Assert.Empty(cad.App.CommandManager.Groups)
    End Sub

    <Fact>
    Public Sub BOMPropSetEnable_OnlyForADrawing()
        Connect(cad.App)
        ' Cad starts with the drawing active, which gives 1.
        Assert.Equal(1, addin.BOMPropSetEnable())
        cad.App.ActiveDoc = cad.PartA
        Assert.Equal(0, addin.BOMPropSetEnable())
        cad.App.ActiveDoc = Nothing
        Assert.Equal(0, addin.BOMPropSetEnable())
    End Sub

    <Fact>
    Public Sub BOMPropSetting_IsRefusedByTheLicence()
        Assert.Equal({"ライセンスの取得ができないため実行できません。"}, Answer(Sub() addin.BOMPropSetting()))
    End Sub

    <Fact>
    Public Sub HasBom_FindsABomFeatureWithTables()
        Assert.True(addin.HasBom())
        Dim empty As New DrawingDocument("C:\cad\empty.SLDDRW", "Sheet1")
        ' A BOM feature with no tables does not count.
        empty.AddFeature(New Feature("BOM9", "BomFeat", New BomFeature("")))
        cad.App.ActiveDoc = empty
        Assert.False(addin.HasBom())
    End Sub

    <Fact>
    Public Sub LicenceMenuItems_ShowTheLicenceKitsRefusal()
        Assert.Equal({"ライセンスサーバーに接続できません。", "ライセンスサーバーに接続できません。"},
                     Answer(Sub()
                                addin.PririmexLkcheck()
                                addin.PririmexLHenkyaku()
                            End Sub))
    End Sub
End Class
