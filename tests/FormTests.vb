''' <summary>
''' Tests drive FenbeLorForm against the in-memory Cad model and a started process, asserting on the
''' grid contents, on the strings returned by Answer, and on the custom properties and the Setup.ini
''' the form writes. Each test begins by changing the Cad model or the process, then calls Open,
''' which writes or deletes the ini, shows the form and stores the returned strings in messages. Row
''' and Click read cells and fire cell clicks for the assertions that follow. xUnit builds a new
''' instance for each test, so every test gets its own model, process and form, and Dispose cleans
''' them up.
''' </summary>
Public Class FormTests
    Implements IDisposable

    Private ReadOnly cad As New Cad()
    ''' <summary>
    ''' Started when the instance is built, so there is one process per test.
    ''' </summary>
    Private ReadOnly sldworks As System.Diagnostics.Process = StartSldworks()
    ''' <summary>
    ''' Placed beside the form's assembly, so every test writes the same file; each Open rewrites it
    ''' or deletes it.
    ''' </summary>
    Private ReadOnly ini As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(FenbeLorForm).Assembly.Location), "Setup.ini")
    Private form As FenbeLorForm
    Private messages As List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' form is assigned only in Open, and every test calls Open before Dispose runs.
        form.Dispose()
        ' The "no process" refusal stops this process itself, so it is stopped here only if it is
        ' still running.
        If Not sldworks.HasExited Then [Stop](sldworks)
    End Sub

    ' Writes Setup.ini (deletes it for Nothing) and opens the form as the add-in does.
    Private Sub Open(Optional ByVal setup As String = "Left=120" & vbLf & "Top=80" & vbLf & "IsBlank=True")
        ' The text starts with the "[BOMPropSet]" header; by default it sets position 120/80 with
        ' IsBlank=True, and Nothing removes the file for the missing-ini case.
        If setup Is Nothing Then IO.File.Delete(ini) Else IO.File.WriteAllText(ini, "[BOMPropSet]" & vbLf & setup & vbLf)
        form = New FenbeLorForm
        messages = Answer(Sub() form.Show())
    End Sub

    Private Function Row(ByVal index As Integer) As Object()
        ' Take(ColumnCount) keeps one value per grid column, so the hidden path column is
        ' included, e.g. Row(1) gives six values ending with "C:\cad\a.SLDPRT".
        Return form.DataGridView1.Rows(index).Cells.Cast(Of DataGridViewCell).Take(form.DataGridView1.ColumnCount).Select(Function(c) c.Value).ToArray()
    End Function

    Private Sub Click(ByVal column As Integer, ByVal row As Integer)
        ' OnCellClick is protected, so it is called by reflection; this raises the grid's
        ' CellClick handlers just as a user's click would.
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(form.DataGridView1, {New DataGridViewCellEventArgs(column, row)})
    End Sub

    <Fact>
    Public Sub Open_ShowsTheCurrentSheetsBomsAndTheSetup()
        Open()
        Assert.Empty(messages)
        Assert.Equal({"BOM1", "BOM2"}, form.ComboBox2.Items.Cast(Of String))
        Dim grid = form.DataGridView1
        Assert.Equal({"番号", "部品名", "材質", "", "プロパティ適用先", "パス"}, grid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
        Assert.False(grid.Columns(5).Visible)
        ' Row 0 holds the per-column tick boxes, with column 3 unticked and no path.
        Assert.Equal(New Object() {True, True, True, False, "", Nothing}, Row(0))
        Assert.Equal(New Object() {"1", "A", "SS400", "x", "ﾕｰｻﾞｰ定義", "C:\cad\a.SLDPRT"}, Row(1))
        Assert.Equal(4, grid.RowCount)
        ' Matches Left=120 and Top=80 from the default setup text.
        Assert.Equal({120, 80}, {form.Left, form.Top})
        Assert.True(form.CheckBox1.Checked)
    End Sub

    <Theory>
    <InlineData("no process", "このﾏｼﾝで複数 SolidWorksｾｸｼｮﾝが起動されています。")>
    <InlineData("two processes", "このﾏｼﾝで複数 SolidWorksｾｸｼｮﾝが起動されています。")>
    <InlineData("no Setup.ini", "iniファイルが見つかりません。")>
    <InlineData("no BOM on the sheet", "現在のシートには部品表がありません")>
    <InlineData("no header row", "この部品表はタイトルがない為")>
    <InlineData("lightweight", "ライトウェイトを解除して実行してください。")>
    Public Sub Open_Refuses(ByVal refusal As String, ByVal message As String)
        Dim second As System.Diagnostics.Process = Nothing
        ' Each case breaks one precondition before Open runs.
        Select Case refusal
            Case "no process" : [Stop](sldworks)
            Case "two processes" : second = StartSldworks()
            Case "no BOM on the sheet" : cad.Drawing.CurrentSheet = New Sheet("Sheet3")
            Case "no header row" : cad.Drawing.CurrentSheet = New Sheet("Sheet2")
                cad.AddBom("BOM4", cad.Sheet2, New BomTable("Anno4", 0, {"x"}))
            Case "lightweight" : cad.Assembly.LightWeightComponents = 1
        End Select
        Try
            Open(If(refusal = "no Setup.ini", Nothing, "Left=50"))
        Finally
            ' The Finally stops the second process even when Open throws.
            If second IsNot Nothing Then [Stop](second)
        End Try
        ' Exactly one message is expected, and the form must stay hidden.
        Assert.StartsWith(message, Assert.Single(messages))
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub ComboBox_RebuildsTheGridFromTheChosenBom()
        Open()
        ' Choosing index 1 (BOM2) rebuilds the grid with that BOM's four columns and three rows.
        form.ComboBox2.SelectedIndex = 1
        Assert.Equal({"品名", "数量", "プロパティ適用先", "パス"}, form.DataGridView1.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))
        Assert.Equal(3, form.DataGridView1.RowCount)
        Assert.Equal(New Object() {"AB", "2", "ﾕｰｻﾞｰ定義", "C:\cad\b.SLDPRT"}, Row(2))
    End Sub

    <Fact>
    Public Sub CheckboxRow_TicksColumnsAndDisablesTheConfigurationButtonWhenNoneIsTicked()
        Open()
        Click(0, 0)
        Click(3, 0)
        Click(1, 1)
        ' Column 0 was toggled off, column 3 stayed False after its click, and the click on row 1
        ' left row 0 untouched.
        Assert.Equal(New Object() {False, True, True, False}, Row(0).Take(4))
        Click(0, 0)
        Assert.True(CBool(Row(0)(0)))
        For column = 0 To 2
            Click(column, 0)
        Next
        ' With columns 0 to 2 all unticked, Button4 is disabled; ticking column 2 again re-enables
        ' it.
        Assert.False(form.Button4.Enabled)
        Click(2, 0)
        Assert.True(form.Button4.Enabled)
    End Sub

    <Fact>
    Public Sub TargetButtons_SetTheSelectedRowsOnly()
        Open()
        Dim grid = form.DataGridView1
        grid.ClearSelection()
        grid.Rows(0).Selected = True
        grid.Rows(2).Selected = True
        form.Button4.PerformClick()
        ' Only the selected data row 2 changes; row 0 was selected too but keeps "".
        Assert.Equal({"", "ﾕｰｻﾞｰ定義", "ｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ", "ﾕｰｻﾞｰ定義"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(4).Value))
        form.Button3.PerformClick()
        Assert.Equal("ﾕｰｻﾞｰ定義", grid.Rows(2).Cells(4).Value)
        Assert.Equal("", grid.Rows(0).Cells(4).Value)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Execute_WritesTheTickedColumnsToEachPart(ByVal isBlank As Boolean)
        ' An existing value, so the test shows that Execute overwrites it.
        cad.PartA.Extension.CustomPropertyManager("").Values("部品名") = "old"
        Open("IsBlank=" & isBlank)
        form.DataGridView1.ClearSelection()
        form.DataGridView1.Rows(2).Selected = True
        form.DataGridView1.Rows(3).Selected = True
        form.Button4.PerformClick()
        ' The moved position must be saved to the ini when Execute runs.
        form.Left = 140
        messages = Answer(Sub() form.Button1.PerformClick())
        Assert.Equal({"実行が完了しました。"}, messages)
        Assert.False(form.Visible)
        ' With IsBlank the configuration rows also receive an empty material value.
        Dim blank = If(isBlank, {New KeyValuePair(Of String, String)("材質", "")}, {})
        ' Row 1 targets the document-level manager, so "old" is replaced while the key keeps its
        ' first place.
        Assert.Equal({New KeyValuePair(Of String, String)("部品名", "A"), New KeyValuePair(Of String, String)("番号", "1"), New KeyValuePair(Of String, String)("材質", "SS400")},
                     cad.PartA.Extension.CustomPropertyManager("").Values)
        Assert.Equal({New KeyValuePair(Of String, String)("番号", "3"), New KeyValuePair(Of String, String)("部品名", "A")}.Concat(blank),
                     CType(cad.PartA.GetConfigurationByName("Red"), Configuration).CustomPropertyManager.Values)
        Assert.Equal({New KeyValuePair(Of String, String)("番号", "2"), New KeyValuePair(Of String, String)("部品名", "B")}.Concat(blank),
                     cad.PartB.Configurations.ActiveConfiguration.CustomPropertyManager.Values)
        ' PartB's row went to its active configuration, so its document-level properties stay
        ' empty.
        Assert.Empty(cad.PartB.Extension.CustomPropertyManager("").Values)
        ' Top=50 is written even though this setup text had no Top line.
        Assert.Equal("[BOMPropSet]" & vbLf & "IsBlank=" & isBlank & vbLf & "Left=140" & vbLf & "Top=50" & vbLf, IO.File.ReadAllText(ini))
    End Sub

    <Fact>
    Public Sub Execute_WritesEachModelOfABottomHeaderRowToItsOwnConfiguration()
        Open()
        form.ComboBox2.SelectedIndex = 1
        form.DataGridView1.SelectAll()
        form.Button4.PerformClick()
        Assert.Equal({"実行が完了しました。"}, Answer(Sub() form.Button1.PerformClick()))
        Dim expected = {New KeyValuePair(Of String, String)("品名", "AB"), New KeyValuePair(Of String, String)("数量", "2")}
        ' Both parts receive the same pair of values, each on its own configuration.
        Assert.Equal(expected, CType(cad.PartA.GetConfigurationByName("Red"), Configuration).CustomPropertyManager.Values)
        Assert.Equal(expected, CType(cad.PartB.GetConfigurationByName("Blue"), Configuration).CustomPropertyManager.Values)
    End Sub

    <Fact>
    Public Sub Execute_ReportsAModelThatIsNotOpenAndKeepsTheForm()
        ' With PartB no longer among the open documents, writing its row fails.
        cad.App.Documents.Remove(cad.PartB)
        Open()
        ' The message gives the failure text, then CR, the model path and another CR.
        Assert.StartsWith("プロパティの登録に失敗しました。" & vbCr & "C:\cad\b.SLDPRT" & vbCr, Assert.Single(Answer(Sub() form.Button1.PerformClick())))
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub Execute_RefusesWhenNoColumnIsTicked()
        Open()
        For column = 0 To 2
            Click(column, 0)
        Next
        messages = Answer(Sub() form.Button1.PerformClick())
        ' The expected text ends with a trailing space.
        Assert.Equal({"登録するプロパティ項目を選択してください。 "}, messages)
        Assert.True(form.Visible)
        ' Nothing is written when the request is refused.
        Assert.Empty(cad.PartA.Extension.CustomPropertyManager("").Values)
    End Sub

    <Fact>
    Public Sub Close_ClosesTheForm()
        Open()
        form.Button2.PerformClick()
        ' Button2 disposes the form rather than only hiding it.
        Assert.True(form.IsDisposed)
    End Sub
End Class
