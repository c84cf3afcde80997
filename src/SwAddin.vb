' Connects a drawing tool to SolidWorks as a COM add-in. The shared registration functions write
' the registry keys SolidWorks reads to list and auto-load the add-in, and ConnectToSW runs when
' SolidWorks loads it. ConnectToSW stores the application object and refuses to load for major
' revisions outside 31 to 33 or when LicCheck fails. Otherwise it adds a drawing menu item, a
' command group and, only if absent, three shared menu items. SolidWorks calls BOMPropSetEnable to
' enable the tool and BOMPropSetting to run it. DisconnectFromSW removes the menu and group and
' releases the application object.
Imports SolidWorksTools
Imports SolidWorksTools.File
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' Summary description for SwAddin.
''' </summary>
<Guid("BA0C6D5E-F8CA-4523-971F-B23CBB6B432D"), ComVisible(True)> _
<SolidWorksTools.SwAddinAttribute( _
	Description:="FenbeLor", _
	Title:="FenbeLor", _
	LoadAtStartup:=True _
	)> _
Public Class SwAddin
	Implements SolidWorks.Interop.swpublished.SwAddin

#Region "Local Variables"
	''' <summary>
	''' Set in ConnectToSW, read by the callbacks, and released and cleared in DisconnectFromSW.
	''' </summary>
	Private WithEvents iSwApp As SldWorks
       ''' <summary>
       ''' Obtained with the add-in cookie; owns the command group that AddCommandMgr creates and
       ''' RemoveCommandMgr removes.
       ''' </summary>
       Private iCmdMgr As SolidWorks.Interop.sldworks.ICommandManager
       ''' <summary>
       ''' Cookie given by SolidWorks; it identifies this add-in to SetAddinCallbackInfo and to
       ''' every AddMenuItem3 call.
       ''' </summary>
       Private addinID As Integer

       ''' <summary>
       ''' Created afresh on each ConnectToSW and exposed through OpenDocumentsTable.
       ''' </summary>
       Private openDocs As Hashtable
       Private SwEventPtr As SldWorks
       Private iBmp As BitmapHandler

       ''' <summary>
       ''' User ID passed to GetGroupDataFromRegistry, CreateCommandGroup2 and RemoveCommandGroup;
       ''' all three must use the same value or the group cannot be found again.
       ''' </summary>
       Public Const mainCmdGroupID As Integer = 0
       ''' <summary>
       ''' User ID of the only command item; it must also appear in cmgPropIDs in AddCommandMgr.
       ''' </summary>
       Public Const mainItemID1 As Integer = 0
       Public Const flyoutGroupID As Integer = 91

       Private Const TOOLNAME As String = "部品表プロパティ登録ツール"

#End Region

#Region "Property Functions"

       Public ReadOnly Property SwApp() As SldWorks
           Get
               Return Me.iSwApp
           End Get
       End Property

       Public ReadOnly Property CmdMgr() As SolidWorks.Interop.sldworks.ICommandManager
           Get
               Return Me.iCmdMgr
           End Get
       End Property

       Public ReadOnly Property OpenDocumentsTable() As Hashtable
           Get
               Return openDocs
           End Get
       End Property
#End Region

#Region "SolidWorks Registration"
       <ComRegisterFunctionAttribute()> _
       Public Shared Sub RegisterFunction(ByVal t As Type)
           ' この関数は、RegisterFunction と、SolidWorks アドイン用の一般的な初期化関数実装を表します。コードを変更する必要はありません。
           Dim SWattr As SolidWorksTools.SwAddinAttribute = Nothing
           ' If the class lacks the attribute, SWattr stays Nothing and the first SetValue that
           ' reads it throws NullReferenceException, caught below after the machine key already
           ' exists.
           Dim attributes() As System.Attribute = System.Attribute.GetCustomAttributes(GetType(SwAddin), GetType(SolidWorksTools.SwAddinAttribute))
           If attributes.Length > 0 Then
               SWattr = CType(attributes(0), SolidWorksTools.SwAddinAttribute)
           End If

           Try
               Dim key As Microsoft.Win32.RegistryKey
               Dim keyloc As Microsoft.Win32.RegistryKey
               key = Microsoft.Win32.Registry.LocalMachine
               keyloc = Microsoft.Win32.Registry.CurrentUser
               Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" & t.GUID.ToString() & "}"
               Dim addinkey As Microsoft.Win32.RegistryKey = key.CreateSubKey(keyname)
               ' Key under LocalMachine lists the add-in in SolidWorks; the default value 1 marks
               ' it enabled, and writing here fails without administrative rights.
               addinkey.SetValue(Nothing, 1)
               addinkey.SetValue("Description", SWattr.Description)
               addinkey.SetValue("Title", SWattr.Title)
               addinkey.Close()
               ' Per-user startup key; its DWORD value 1 makes SolidWorks load the add-in at
               ' startup.
               keyname = "Software\SolidWorks\AddInsStartup\{" & t.GUID.ToString() & "}"
               addinkey = keyloc.CreateSubKey(keyname)
               addinkey.SetValue("", 1, Microsoft.Win32.RegistryValueKind.DWord)
               addinkey.Close()
           Catch nl As System.NullReferenceException
               ' Errors are only reported, not rethrown, so COM registration itself still
               ' completes.
               Console.WriteLine("There was a problem registering this dll: SWattr is null.\n " & nl.Message)
               System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: SWattr is null.\n" & nl.Message)
           Catch e As System.Exception
               Console.WriteLine(("There was a problem registering this dll: " & e.Message))
               System.Windows.Forms.MessageBox.Show(("There was a problem registering this dll: " & e.Message))
           End Try

       End Sub

       <ComUnregisterFunctionAttribute()> _
       Public Shared Sub UnregisterFunction(ByVal t As Type)
           ' この関数は、UnregisterFunction と、SolidWorks アドイン用の一般的な解放関数実装を表します。コードを変更する必要はありません。
           Try
               Dim regkey As Microsoft.Win32.RegistryKey
               Dim keyloc As Microsoft.Win32.RegistryKey
               regkey = Microsoft.Win32.Registry.LocalMachine
               keyloc = Microsoft.Win32.Registry.CurrentUser
               ' Key names must stay in step with RegisterFunction or the keys it wrote are left
               ' behind.
               Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" & t.GUID.ToString() & "}"
               ' DeleteSubKey throws when the key is absent or may not be deleted. The per-user
               ' startup key is deleted all the same, and the catch below reports the error.
               Try
                   regkey.DeleteSubKey(keyname)
               Finally
                   keyname = "Software\SolidWorks\AddInsStartup\{" & t.GUID.ToString() & "}"
                   keyloc.DeleteSubKey(keyname)
               End Try
           Catch nl As System.NullReferenceException
               Console.WriteLine("There was a problem unregistering this dll: SWattr is null.\n " & nl.Message)
               System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: SWattr is null.\n" & nl.Message)
           Catch e As System.Exception
               Console.WriteLine("There was a problem unregistering this dll: " & e.Message)
               System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: " & e.Message)
           End Try

       End Sub

#End Region

#Region "ISwAddin Implementation"


       ''' <summary>
       ''' Returning False makes SolidWorks abandon the load, so every early return happens before
       ''' any menu or command group exists.
       ''' </summary>
       Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.ConnectToSW

           Dim strTmp As String
           Dim dEntVer As Double
           Dim dcomptime As Date = "2010/03/01"
           Dim Regsubkey As Microsoft.Win32.RegistryKey
           Dim ltmp As Integer

           ' Both shared references are set before any check, because HasBom reads
           ' Ckit.swApplication rather than iSwApp.
           swApplication = CType(ThisSW, SldWorks)
           Ckit.swApplication = CType(ThisSW, SldWorks)

           iSwApp = CType(ThisSW, SldWorks)

           addinID = Cookie

           'Setup callbacks
           iSwApp.SetAddinCallbackInfo(0, Me, addinID)
           ' SetAddinCallbackInfo runs first so that the callback names given to AddMenuItem3 and
           ' AddCommandItem2 resolve to methods of this instance.
           iCmdMgr = iSwApp.GetCommandManager(Cookie)

		SwEventPtr = iSwApp

           openDocs = New Hashtable()

           ' Val of the first two characters of the revision string: "32.1.0" gives 32, and a
           ' non-numeric start gives 0, which falls outside the accepted range.
           dEntVer = Val(Microsoft.VisualBasic.Left(iSwApp.RevisionNumber(), 2))

           ' Accepted range is 31 to 33 inclusive; any other value shows a message and refuses to
           ' load.
           If dEntVer < 31 Or dEntVer > 33 Then
               Dim tsDiff As TimeSpan
               Regsubkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CKIT\BTKIT0010100SWCK2010", True)
               If Regsubkey IsNot Nothing Then
                   ' When value "99" is missing, the default is the current time, so the
                   ' difference is about 0 and the message is shown.
                   dcomptime = CDate(Regsubkey.GetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")))
                   tsDiff = CDate(Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")) - dcomptime
                   ' Stored 10:00:00 and now 10:00:12 gives 12 seconds, so the add-in refuses
                   ' silently; at 45 seconds the message appears again. Repeated loads within 30
                   ' seconds therefore show one message.
                   If tsDiff.TotalSeconds >= 0.5 And tsDiff.TotalSeconds <= 30 Then
                       Regsubkey.Close()
                       Return False
                   End If
               End If
               strTmp = "現在、使用中のツールはSolidWorks2025対応版です。" & vbCr & vbCr
               ' A revision of 34 gets its own wording; every other rejected value gets the
               ' general one.
               If dEntVer = 34 Then
                   strTmp = strTmp & "SolidWorks2026は、未対応バージョンのため、組込を中止します。"
               Else
                   strTmp = strTmp & "未対応バージョンのため、組込を中止します。"
               End If
               MsgBox(strTmp, vbExclamation, "ＣＡＤ便利ツール")

               ' The current time is stored on every shown rejection, creating the key if needed,
               ' to drive the silent window above.
               If Not Regsubkey Is Nothing Then
                   Regsubkey.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
               Else
                   Regsubkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CKIT\BTKIT0010100SWCK2010")
                   Regsubkey.SetValue("99", Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
               End If
               Regsubkey.Close()
               Return False
           End If

           ' Checked before any UI is added, so a failed check leaves no menus behind.
           If LicCheck(True) = False Then
               Return False
           End If

           'AddMenuItem3(swDocumentTypes_e, addinID, のあとにTab区切りでMenu名と処理コマンドをそのあとの引数として渡す
           iSwApp.AddMenuItem3(swDocumentTypes_e.swDocDRAWING, addinID, "部品表プロパティ登録ツール@コレクションキットR", 0, "BOMPropSetting", "BOMPropSetEnable", TOOLNAME, "")
           ' Exceptions thrown by AddCommandMgr are not caught here and leave ConnectToSW.
           AddCommandMgr()

           ' Flag 1 means the three shared menu items still need adding; the loop below clears it
           ' when the menu already holds the return item.
           Ckit.g_AddinMenuSW = 1

           ltmp = iSwApp.Frame.GetSubMenuCount(swDocumentTypes_e.swDocNONE, "コレクションキットR")
           Dim v As Object
           If ltmp > 0 Then
               v = iSwApp.Frame.GetSubMenus(swDocumentTypes_e.swDocNONE, "コレクションキットR")
               For i As Integer = 0 To ltmp - 1
                   ' Captions are compared as text; the first match stops the loop and suppresses
                   ' a duplicate set of items.
                   If v(i) = "ライセンス返却" Then
                       Ckit.g_AddinMenuSW = 0
                       Exit For
                   End If
               Next i
           End If
           If Ckit.g_AddinMenuSW = 1 Then

               ' An empty item name before "@" creates the parent menu itself. With swDocNONE,
               ' these items are available without an open document.
               iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "@コレクションキットR", -1, "", "", "コレクションキットR", "")
               iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "ライセンス返却@コレクションキットR", -1, "PririmexLHenkyaku", "", "コレクションキットR", "")
               iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "残日数表示@コレクションキットR", -1, "PririmexLkcheck", "", "コレクションキットR", "")
           End If

           Return True

       End Function


       ''' <summary>
       ''' The menu and command group are removed while iSwApp and iCmdMgr are still valid; only
       ''' then is the application object released.
       ''' </summary>
       Public Function DisconnectFromSW() As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.DisconnectFromSW
           'メニュー削除
           iSwApp.RemoveMenu(swDocumentTypes_e.swDocDRAWING, "部品表プロパティ登録ツール@コレクションキットR", "")
           RemoveCommandMgr()

           ' Releasing the runtime wrapper and forcing a collection drops this add-in's reference
           ' to the application object at once.
           System.Runtime.InteropServices.Marshal.ReleaseComObject(iSwApp)
           iSwApp = Nothing
           'the SldWorks object has been released.
           System.GC.Collect()
           Return True
       End Function


       Public Sub AddCommandMgr()
           Dim itemIDs As Integer()

           ' An existing BitmapHandler is reused across calls.
           If iBmp Is Nothing Then
               iBmp = New BitmapHandler
           End If
           Dim thisAssemb As Assembly

           Dim cmdGroupErr As Integer = 0
           Dim ignorePrevious As Boolean = False

           Dim regKeyAddin As Object = Nothing
           ' Returns False when no group data is stored; regKeyAddin then stays Nothing and
           ' ignorePrevious stays False.
           Dim getDataResult As Boolean = iCmdMgr.GetGroupDataFromRegistry(mainCmdGroupID, regKeyAddin)

           ' Must list the user IDs of every command item added to the group, here only
           ' mainItemID1. When the registry copy differs, the saved group layout is
           ' discarded.
           Dim cmgPropIDs As Integer() = {mainItemID1}

           If getDataResult Then

               ' Stored {0} against {0} keeps the saved layout; stored {0, 1} differs in count, so
               ' the layout is discarded.
               If Not CompareIDs(CType(regKeyAddin, Integer()), cmgPropIDs) Then

                   ignorePrevious = True

               End If

           End If

           Dim cmdGroup As CommandGroup
           Dim cmdIndex0 As Integer

           Dim Title As String = "FenbeLor", ToolTip As String = "FenbeLor"

           itemIDs = New Integer() {2, 3, 1}
           thisAssemb = System.Reflection.Assembly.GetAssembly(Me.GetType())

           ' Passes ignorePrevious so a stale layout saved by SolidWorks is dropped when the item
           ' IDs changed.
           cmdGroup = iCmdMgr.CreateCommandGroup2(mainCmdGroupID, Title, ToolTip, "", -1, ignorePrevious, cmdGroupErr)

           If cmdGroup Is Nothing Or thisAssemb Is Nothing Then
               Throw New System.NullReferenceException
           End If

           ' The four bitmaps must sit in the same folder as the add-in DLL.
           Dim strIconPath As String = Path.GetDirectoryName(thisAssemb.Location)
           cmdGroup.LargeIconList = strIconPath & "\ToolbarLarge.bmp"
           cmdGroup.SmallIconList = strIconPath & "\ToolbarSmall.bmp"
           cmdGroup.LargeMainIcon = strIconPath & "\MainIconLarge.bmp"
           cmdGroup.SmallMainIcon = strIconPath & "\MainIconSmall.bmp"
           'Add command items to group
           cmdIndex0 = cmdGroup.AddCommandItem2(TOOLNAME, -1, "部品表の情報を各パーツに設定します。", TOOLNAME, -1, "BOMPropSetting", "BOMPropSetEnable", mainItemID1, _
               swCommandItemType_e.swMenuItem Or swCommandItemType_e.swToolbarItem)

           cmdGroup.HasToolbar = True
           cmdGroup.HasMenu = True
           ' Activate comes after HasToolbar and HasMenu so the group is shown with both.
           cmdGroup.Activate()

           thisAssemb = Nothing
       End Sub


       Public Sub RemoveCommandMgr()
           Try
               ' Any exception is swallowed; one thrown by Dispose skips RemoveCommandGroup.
               iBmp.Dispose()

               iCmdMgr.RemoveCommandGroup(mainCmdGroupID)

           Catch e As Exception

           End Try
       End Sub

       ''' <summary>
       ''' Order-insensitive comparison: both lists are sorted copies, so {3, 1} equals {1, 3},
       ''' while {1, 1} against {1} fails on count.
       ''' </summary>
       Public Function CompareIDs(ByVal storedIDs As Integer(), ByVal addinIDs As Integer()) As Boolean

           Dim storedList As List(Of Integer) = New List(Of Integer)(storedIDs)
           Dim addinList As List(Of Integer) = New List(Of Integer)(addinIDs)

           addinList.Sort()
           storedList.Sort()

           If addinList.Count <> storedList.Count Then
               Return False
           Else
               For i As Integer = 0 To addinList.Count - 1

                   If addinList(i) <> storedList(i) Then
                       Return False
                   End If

               Next i
           End If

           Return True

       End Function

#End Region

#Region "UI Callbacks"


       ''' <summary>
       ''' LicCheck(False) runs first, then the BOM check; only when both pass is the form shown
       ''' modally.
       ''' </summary>
       Public Sub BOMPropSetting()
           Dim str As String
           Dim f As FenbeLorForm

           If LicCheck(False) = False Then
               str = "ライセンスの取得ができないため実行できません。"
               MsgBox(str, vbExclamation, "ＣＡＤ便利ツール")
               Return
           End If

           If HasBom() = False Then
               str = "現在のシートには部品表がありません。"
               MsgBox(str, MsgBoxStyle.Critical, TOOLNAME)
               Return
           End If

           f = New FenbeLorForm
           f.ShowDialog()

       End Sub

       ''' <summary>
       ''' Enable-state callback: 1 enables the tool and 0 greys it out, and only a drawing returns
       ''' 1.
       ''' </summary>
       Public Function BOMPropSetEnable() As Integer

           Dim Doc As ModelDoc2

           Doc = CType(iSwApp.ActiveDoc, ModelDoc2)

           If Doc Is Nothing Then
               Return 0
           Else
               ' ModelDoc2's own GetType method returns the document type, not the .NET type.
               If Doc.GetType = swDocumentTypes_e.swDocDRAWING Then
                   Return 1
               Else
                   Return 0
               End If
           End If

       End Function

       ''' <summary>
       ''' Assumes the active document is a drawing, which BOMPropSetEnable ensures before
       ''' BOMPropSetting can run. It walks the whole feature list from FirstFeature.
       ''' </summary>
       Public Function HasBom() As Boolean

           Dim vTable() As Object
           Dim Bom As BomFeature
           Dim swModel As ModelDoc2
           Dim swDraw As DrawingDoc
           Dim swSheet As Sheet
           Dim swFeature As Feature


           Dim tmp As New ArrayList
           Dim mitem As New ArrayList
           Dim nitem As New ArrayList


           swModel = CType(Ckit.swApplication.ActiveDoc, ModelDoc2)
           swDraw = CType(swModel, DrawingDoc)
           Dim swFeatureMgr = swModel.FeatureManager
           swSheet = CType(swDraw.GetCurrentSheet, Sheet)

           swFeature = CType(swDraw.FirstFeature, Feature)
           Do While Not swFeature Is Nothing
               ' Matched by type name; a BomFeat whose GetTableAnnotations returns Nothing is
               ' skipped and the walk continues.
               If swFeature.GetTypeName2 = "BomFeat" Then
                   Bom = CType(swFeature.GetSpecificFeature2, BomFeature)
                   vTable = CType(Bom.GetTableAnnotations(), Object())
                   If Not vTable Is Nothing Then
                       Return True
                   End If
               End If
               swFeature = CType(swFeature.GetNextFeature, Feature)
           Loop

           Return False


       End Function

       ''' <summary>
       ''' Targets of the shared menu items added in ConnectToSW; each delegates directly to Ckit.
       ''' </summary>
       Public Sub PririmexLkcheck()
           Call Ckit.Lkcheck()
       End Sub
       Public Sub PririmexLHenkyaku()
           Call Ckit.Henkyaku()
       End Sub

#End Region


   End Class
