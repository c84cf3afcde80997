' Copies the cells of a bill-of-materials table on the active drawing's current sheet into custom
' properties of the models that the table's rows list. On load, the form gathers BOM table
' annotations from the drawing's features and keeps those on the current sheet. It stops if a
' referenced assembly has lightweight components, and lists the BOM features in ComboBox2;
' choosing one rebuilds DataGridView1 through TableAnno. Grid row 0 holds one checkbox per table
' column, and each later row stands for one model path, with two extra columns for the write
' target and the hidden path. Button1 writes the checked columns for every row, either file-level
' or per configuration, and then closes; window position and the blank-value choice persist in
' Setup.ini beside the assembly.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices

Public Class FenbeLorForm

    ''' <summary>
    ''' Win32 INI access: the Get calls read the BOMPropSet section of Setup.ini during load, and
    ''' WritePrivateProfileString stores the window position and checkbox state back from Button1.
    ''' </summary>
    Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Declare Auto Function GetPrivateProfileInt Lib "KERNEL32.DLL" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    Declare Auto Function GetPrivateProfileSection Lib "KERNEL32.DLL" (ByVal appName As String, ByVal returnedString As String, ByVal bufferSize As Integer, ByVal fileName As String) As Integer


    ''' <summary>
    ''' Full path of Setup.ini, set by the Load handler and reused by Button1 when saving settings.
    ''' </summary>
    Friend iniFile As String = Nothing
    Friend AppPath As String = Nothing
    Friend swApp As SldWorks = Nothing
    Friend swObj As Object = Nothing
    ''' <summary>
    ''' Active document, used as a drawing by the Load handler and again by
    ''' ComboBox2_SelectedIndexChanged, which walks its features a second time.
    ''' </summary>
    Friend swModel As ModelDoc2 = Nothing
    Friend swBomFeat As BomFeature
    Friend swFeat As Feature
    Friend column As New DataGridViewComboBoxColumn
    Friend Loc_X As Integer
    Friend Loc_Y As Integer
    ''' <summary>
    ''' Column and row counts of the table last loaded by TableAnno; CellClick uses TotalNumColumn
    ''' to count the checkboxes in row 0.
    ''' </summary>
    Friend TotalNumColumn As Integer
    Friend TotalNumRow As Integer
    ''' <summary>
    ''' Table annotation last shown in the grid; Button1 asks it for each row's components through
    ''' the row's Tag.
    ''' </summary>
    Dim swSelectedBOMTableAnno As BomTableAnnotation
    ''' <summary>
    ''' Cell last clicked, recorded by DataGridView1_CellClick.
    ''' </summary>
    Friend CurRow As Integer
    Friend CurCol As Integer

    ''' <summary>
    ''' Does the whole setup in order: the process-count check, the INI settings, then the BOM
    ''' discovery that fills ComboBox2 and the grid. Each check that fails shows a message and
    ''' closes the form.
    ''' </summary>
    Private Sub FenbeLorForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '''multiple SWs
        Dim SWProcessCount As Integer = Process.ProcessCount("SLDWORKS")
        ' Only a count of exactly 1 lets loading go on; 0, negatives and anything above 1 close
        ' the form.
        If SWProcessCount > 1 Or SWProcessCount <= 0 Then
            MessageBox.Show("このﾏｼﾝで複数 SolidWorksｾｸｼｮﾝが起動されています。" & vbCrLf & "SolidWorksｾｸｼｮﾝを確認してください。", "部品表プロパティ登録ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Me.Close()
            Exit Sub
        End If


        ' Setup.ini must sit in the same folder as the running assembly; without it the form
        ' closes before any setting is read.
        AppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        iniFile = AppPath & "\Setup.ini"
        If System.IO.File.Exists(iniFile) = False Then
            MessageBox.Show("iniファイルが見つかりません。ツールを再インストールして下さい", "部品表プロパティ登録ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Me.Close()
            Exit Sub
        End If

        ' Missing keys fall back to 50 pixels from the top-left of the screen.
        Loc_X = GetPrivateProfileInt("BOMPropSet", "Left", 50, iniFile)
        Loc_Y = GetPrivateProfileInt("BOMPropSet", "Top", 50, iniFile)

        Dim IsBlankprop As New System.Text.StringBuilder(1024)
        ' IsBlank is stored as the text of a Boolean, and TF turns only the text "True" into
        ' checked, so a missing key defaults to checked.
        GetPrivateProfileString("BOMPropSet", "IsBlank", "True", IsBlankprop, IsBlankprop.Capacity, iniFile)
        CheckBox1.Checked = TF(IsBlankprop.ToString)


        '位置とボタン制御
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        Me.Top = Loc_Y
        Me.Left = Loc_X
        Button1.Enabled = True
        Button2.Enabled = True

        swApp = Ckit.swApplication
        swModel = swApp.ActiveDoc

        Dim bomAnnoV As Object = Nothing
        Dim tableAnnoV As ArrayList
        Dim sheetTableAnno As ArrayList
        Dim AsmModelV As ArrayList
        Dim swFeat As Feature = Nothing
        Dim BomFeat As BomFeature = Nothing
        Try
            Dim swDraw As DrawingDoc = Nothing
            Dim swSheet As Sheet
            Dim swTable As TableAnnotation


            tableAnnoV = New ArrayList
            sheetTableAnno = New ArrayList
            AsmModelV = New ArrayList

            swDraw = swModel

            Dim swFeatMgr As FeatureManager = swModel.FeatureManager

            '現在のシートを取得　
            swSheet = swDraw.GetCurrentSheet

            ' First pass: each BomFeat in the feature tree adds one entry per table annotation,
            ' holding the feature, the annotation and the model the BOM refers to. The sheet
            ' filter is applied later.
            swFeat = swDraw.FirstFeature
            Do Until swFeat Is Nothing
                If swFeat.GetTypeName2 = "BomFeat" Then
                    BomFeat = swFeat.GetSpecificFeature2
                    Dim vTableAnno As Object() = BomFeat.GetTableAnnotations
                    If Not vTableAnno Is Nothing Then
                        For Each bomAnnoV In vTableAnno
                            Dim BomName As String = CType(bomAnnoV.GetAnnotation, Annotation).GetName
                            tableAnnoV.Add(New Object() {swFeat, bomAnnoV, BomFeat.GetReferencedModelName()})
                        Next
                    End If
                End If
                swFeat = swFeat.GetNextFeature()
            Loop

            '現在のシートに配置されている部品表の逆引きとアセンブリ名取得
            Dim swView2 As Object = Nothing
            Dim swModel2 As IModelDoc = Nothing
            Dim swAssy2 As AssemblyDoc = Nothing
            ' Second pass, over views: each view that references an assembly records that assembly
            ' and its path for the lightweight check. A view whose name equals the current sheet's
            ' name supplies the table annotations that are matched against the first pass.
            swView2 = swDraw.GetFirstView()
            Do Until swView2 Is Nothing
                swModel2 = swView2.ReferencedDocument
                If Not swModel2 Is Nothing Then
                    swAssy2 = TryCast(swModel2, AssemblyDoc)
                    ''アセンブリの場合
                    If Not swAssy2 Is Nothing Then AsmModelV.Add(New Object() {swAssy2, swModel2.GetPathName})
                End If

                '部品表ViewがあるSheetの部品表アノテーションとViewがあるSheet名が一致してるか
                If swView2.GetName2 = swSheet.GetName Then
                    swTable = swView2.GetFirstTableAnnotation
                    Do Until swTable Is Nothing
                        For num = 0 To tableAnnoV.Count - 1
                            ' Equals compares the annotation objects, so only tables that were
                            ' both found under a BOM feature and placed on this view are kept.
                            ' Example: two BOM features, one of them on this sheet, leave one
                            ' entry here.
                            If swTable.Equals(tableAnnoV(num)(1)) Then
                                sheetTableAnno.Add(New Object() {tableAnnoV(num)(0), tableAnnoV(num)(1), tableAnnoV(num)(2)})
                            End If
                        Next
                        swTable = swTable.GetNext()
                    Loop
                End If
                swView2 = swView2.GetNextView
            Loop
            If sheetTableAnno.Count > 0 Then
                'ライトウェイトに対応させた
                For i = 0 To sheetTableAnno.Count - 1
                    For j = 0 To AsmModelV.Count - 1
                        ' The BOM's referenced model name is compared with each assembly path as
                        ' plain text. A match whose assembly has any lightweight component stops
                        ' the tool before the grid is filled.
                        If sheetTableAnno(i)(2) = AsmModelV(j)(1) Then
                            If AsmModelV(j)(0).GetLightWeightComponentCount > 0 Then
                                MsgBox("ライトウェイトを解除して実行してください。 ", MsgBoxStyle.Critical, "部品表プロパティ登録ツール")
                                Me.Close()
                                Exit Sub
                            End If
                        End If
                    Next
                Next

                ' Each TableAnno call rebuilds the grid, so after this loop the grid shows the
                ' last table. Setting SelectedIndex to 0 then raises
                ' ComboBox2_SelectedIndexChanged, which rebuilds it for the first item.
                For i = 0 To sheetTableAnno.Count - 1
                    ' A feature with several annotations on this sheet is listed once per
                    ' annotation.
                    ComboBox2.Items.Add(sheetTableAnno(i)(0).name)
                    Call TableAnno(sheetTableAnno(i)(1), sheetTableAnno(i)(1).GetAnnotation)
                Next
                ComboBox2.SelectedIndex = 0


            Else
                MsgBox("現在のシートには部品表がありません ", MsgBoxStyle.Critical, "部品表プロパティ登録ツール")
                Me.Close()
            End If
        Catch ex As Exception

        End Try

        Try
            ' Button1 and CellClick read the checkboxes from Rows(0), which sorting could move
            ' away from the top.
            For Each i As DataGridViewColumn In DataGridView1.Columns
                i.SortMode = DataGridViewColumnSortMode.NotSortable
            Next
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds DataGridView1 from one BOM table annotation: one column per table column plus two
    ''' extra columns, a checkbox row, then one row per model path in each data row.
    ''' </summary>
    Sub TableAnno(ByVal TableAnnotation As TableAnnotation, ByVal Anno As Annotation)

        Dim nStartRow As Long, nEndRow As Long
        Dim pModelPathNames As Object
        Dim sModelPathName As String = Nothing
        Dim sComponentXform As String = Nothing
        Dim pModelPathName As String
        Dim HeaderStyle As Integer = 1
        Dim HeadRow As Integer = 0
        TotalNumColumn = TableAnnotation.ColumnCount
        TotalNumRow = TableAnnotation.RowCount
        HeaderStyle = TableAnnotation.GetHeaderStyle()
        ' Header style 0 means the table has no title row to supply property names, so the form
        ' closes.
        If HeaderStyle = 0 Then
            MessageBox.Show("この部品表はタイトルがない為、ツールの実行が出来ません。", "部品表プロパティ登録ツール", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Me.Close()
            Exit Sub
        End If
        ' Header placement decides which rows hold data. Example with RowCount 5: style 1 reads
        ' header row 0 and data rows 1 to 4; style 2 reads header row 4 and data rows 0 to 3.
        If HeaderStyle = 1 Then
            HeadRow = 0
            nStartRow = 1
            nEndRow = TotalNumRow - 1
        ElseIf HeaderStyle = 2 Then
            HeadRow = TotalNumRow - 1
            nStartRow = 0
            nEndRow = TotalNumRow - 2
        End If
        Try
            DataGridView1.Columns.Clear()

            For i = 0 To TotalNumColumn - 1
                Dim ColumnName As String = TableAnnotation.DisplayedText(HeadRow, i)
                ' Strips a FONT tag from the header text. The pattern is greedy, so it removes
                ' everything from the first "<FONT" to the last ">"; for example, "<FONT
                ' size=3>名称" becomes "名称".
                Dim st As String = System.Text.RegularExpressions.Regex.Match(ColumnName, "<FONT.*>").Value
                If st.Length > 0 Then
                    Dim ps As Integer = ColumnName.IndexOf(st)
                    ColumnName = ColumnName.Remove(ps, st.Length)
                End If
                'カラム追加
                DataGridView1.Columns.Add(ColumnName, ColumnName)
            Next


            With DataGridView1
                '追加カラム　列番号はColumnCountとする
                .Columns.Add("プロパティ適用先", "プロパティ適用先")
                .Columns.Add("パス", "パス")

                .ScrollBars = ScrollBars.Both

                .Columns(0).Width = 80
                .Columns(1).Width = 100

                .RowHeadersVisible = False
                ' ヘッダーの高さを指定する。
                .ColumnHeadersHeight = 25
                ' ヘッダーの高さ変更をできなくする
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                ' 行を変更できなくする。
                .AllowUserToResizeRows = False
                ' 行削除を変更できなくする。
                .AllowUserToDeleteRows = False
                ' 行追加を変更できなくする。
                .AllowUserToAddRows = False

                swSelectedBOMTableAnno = TableAnnotation

                ' Row 0 is the checkbox row. Its header cell value "checkbox" is how CellClick,
                ' Button3 and Button4 recognise it, even though row headers are hidden.
                DataGridView1.Rows.Add()
                DataGridView1.Rows(0).HeaderCell.Value = "checkbox"
                For j As Integer = 0 To TotalNumColumn - 1
                    Dim check As New DataGridViewCheckBoxCell
                    '見出しが空欄ならチェックfalse
                    If DataGridView1.Columns(j).HeaderText = "" Then
                        check.Value = False
                        check.Style.BackColor = Color.Gray
                    Else
                        check.Value = True
                    End If
                    DataGridView1.Item(j, 0) = check
                    DataGridView1.Item(j, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
                ' Row 0's path cell is never set, and that is what makes Button1 skip this row.
                DataGridView1.Item(TotalNumColumn, 0).Value = ""

                'サブ部品表も
                For row As Long = nStartRow To nEndRow
                    pModelPathNames = swSelectedBOMTableAnno.GetModelPathNames(row, sModelPathName, sComponentXform)
                    If Not IsNothing(pModelPathNames) Then
                        For Each pModelPathName In pModelPathNames
                            Dim dgr As New DataGridViewRow
                            dgr.CreateCells(DataGridView1)
                            For i = 0 To TotalNumColumn - 1
                                dgr.Cells(i).Value = TableAnnotation.DisplayedText(row, i)
                                If DataGridView1.Columns(i).HeaderText = "" Then
                                    dgr.Cells(i).Style.BackColor = Color.Gray
                                End If
                            Next
                            dgr.Cells(TotalNumColumn).Value = "ﾕｰｻﾞｰ定義"
                            dgr.Cells(TotalNumColumn + 1).Value = pModelPathName
                            ' The table row index is carried in Tag so Button1 can fetch the row's
                            ' components.
                            dgr.Tag = row
                            DataGridView1.Rows.AddRange(dgr)
                        Next
                    End If
                Next

                ' Hides the path column; Button1 still reads its values.
                DataGridView1.Columns(DataGridView1.ColumnCount - 1).Visible = False

            End With
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Settings are saved first, so they persist even when the check below stops the run with no
    ''' property written.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        WritePrivateProfileString("BOMPropSet", "Left", Me.Left, iniFile)
        WritePrivateProfileString("BOMPropSet", "Top", Me.Top, iniFile)
        ' A Boolean goes where a String is expected, so it is stored as "True" or "False", the
        ' text TF reads back.
        WritePrivateProfileString("BOMPropSet", "IsBlank", CheckBox1.Checked, iniFile)

        Dim ipRetVal As Integer
        Dim swModel As ModelDoc2
        Dim DocName As String = Nothing
        Try
            Dim swCustProp As CustomPropertyManager = Nothing
            Dim swConfigMgr As ConfigurationManager
            Dim swCurrentConfig As Configuration
            Dim swCustPropMgr As CustomPropertyManager = Nothing
            Dim numProperties As Integer

            Dim ColumnNames As New ArrayList
            Dim Values As New ArrayList
            Dim components() As Object = Nothing
            Dim swComp As Component2 = Nothing

            '列名取得
            For i = 0 To DataGridView1.ColumnCount - 1
                ColumnNames.Add(DataGridView1.Columns(i).HeaderText)
            Next

            '部品表のチェックが行に一つでも入ってるか
            Dim count As Integer = 0
            ' Only table columns count here; the two extra columns are excluded. Example: 6 table
            ' columns give ColumnCount 8, so indexes 0 to 5 are checked.
            For i = 0 To DataGridView1.ColumnCount - 3
                If DataGridView1.Rows(0).Cells(i).Value = True Then
                    count += 1
                End If
            Next
            '行にチェックがなかった場合
            If count = 0 Then
                MsgBox("登録するプロパティ項目を選択してください。 ", MsgBoxStyle.OkOnly, "部品表プロパティ登録ツール")
                Exit Sub
            End If

            ' Row 0 is visited too, but its path cell is Nothing, so it is skipped.
            For j = 0 To DataGridView1.RowCount - 1
                ' Values is refilled for each row, so index i lines up with ColumnNames(i) for the
                ' current row.
                Values.Clear()
                For i = 0 To DataGridView1.ColumnCount - 1
                    Values.Add(DataGridView1.Rows(j).Cells(i).Value)
                Next
                DocName = (DataGridView1.Rows(j).Cells(DataGridView1.ColumnCount - 1).Value)
                If DocName IsNot Nothing Then
                    Dim propertyLocation As String = (DataGridView1.Rows(j).Cells(DataGridView1.ColumnCount - 2).Value)
                    ' The model must already be open in this session; its name comes from the
                    ' grid's hidden path column.
                    swModel = swApp.GetOpenDocumentByName(DocName)
                    swConfigMgr = swModel.ConfigurationManager

                    ' Each grid row keeps the table row it was read from in its Tag.
                    components = swSelectedBOMTableAnno.GetComponents(DataGridView1.Rows(j).Tag)
                    ' The configuration comes from the row's component of this model, else from the
                    ' first component on that row. Without components, the model's active
                    ' configuration is used.
                    If (Not components Is Nothing) AndAlso components.Length > 0 Then
                        swComp = components(0)
                        For Each rowComp As Component2 In components
                            If String.Equals(rowComp.GetPathName, DocName, StringComparison.OrdinalIgnoreCase) Then swComp = rowComp : Exit For
                        Next
                        swCurrentConfig = swModel.GetConfigurationByName(swComp.ReferencedConfiguration)
                    Else
                        swCurrentConfig = swConfigMgr.ActiveConfiguration
                    End If


                    swCustPropMgr = swCurrentConfig.CustomPropertyManager
                    ' There are two write targets: swCustProp from the model's Extension for rows
                    ' marked ﾕｰｻﾞｰ定義, and swCustPropMgr of the configuration chosen above for any
                    ' other mark.
                    swCustProp = swModel.Extension.CustomPropertyManager("")

                    '部品表か各部品の各コンフィグか
                    If propertyLocation = "ﾕｰｻﾞｰ定義" Then
                        For i = 0 To (DataGridView1.ColumnCount - 3)
                            ' The checkbox row decides which columns are written. With CheckBox1
                            ' checked, blank cells are written too; otherwise they are skipped.
                            If DataGridView1.Rows(0).Cells(i).Value = True Then
                                'プロパティが空欄も含めるか否か
                                If CheckBox1.Checked Then
                                    ipRetVal = swCustProp.Add2(ColumnNames(i), swCustomInfoType_e.swCustomInfoText, Values(i))
                                    ' An Add2 result of -1 or 0 falls back to Set with the same
                                    ' name and value.
                                    If ipRetVal = -1 Or ipRetVal = 0 Then
                                        ipRetVal = swCustProp.Set(ColumnNames(i), Values(i))
                                    End If
                                Else
                                    If Values(i) <> "" Then
                                        ipRetVal = swCustProp.Add2(ColumnNames(i), swCustomInfoType_e.swCustomInfoText, Values(i))
                                        If ipRetVal = -1 Or ipRetVal = 0 Then
                                            ipRetVal = swCustProp.Set(ColumnNames(i), Values(i))
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Else
                        ' Same column, blank-value and fallback rules as above, applied to the
                        ' chosen configuration's property manager.
                        For i = 0 To (DataGridView1.ColumnCount - 3)
                            If DataGridView1.Rows(0).Cells(i).Value = True Then
                                'プロパティが空欄も含めるか否か
                                If CheckBox1.Checked Then
                                    ipRetVal = swCustPropMgr.Add2(ColumnNames(i), swCustomInfoType_e.swCustomInfoText, Values(i))
                                    If ipRetVal = -1 Or ipRetVal = 0 Then
                                        ipRetVal = swCustPropMgr.Set(ColumnNames(i), Values(i))
                                    End If
                                Else
                                    If Values(i) <> "" Then
                                        ipRetVal = swCustPropMgr.Add2(ColumnNames(i), swCustomInfoType_e.swCustomInfoText, Values(i))
                                        If ipRetVal = -1 Or ipRetVal = 0 Then
                                            ipRetVal = swCustPropMgr.Set(ColumnNames(i), Values(i))
                                        End If
                                    End If
                                End If

                            End If

                        Next

                    End If

                End If

            Next
        Catch ex As Exception
            ' A failing row (a model that is not open, a property call that throws) stops the run:
            ' the user is told which model failed, and the form stays open.
            MsgBox("プロパティの登録に失敗しました。" & vbCr & DocName & vbCr & ex.Message, MsgBoxStyle.Critical, "部品表プロパティ登録ツール")
            Exit Sub
        End Try

        'プロパティ実行メッセージ
        MessageBox.Show("実行が完了しました。", "部品表プロパティ登録ツール", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
        ' The form closes only after every row has been processed without an exception.
        Me.Close()

    End Sub

    'フォームを閉じる
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    'ユーザー定義
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Marks each selected data row for the file-level write; row 0 is left alone because of
        ' its "checkbox" header value.
        If Not DataGridView1.SelectedRows Is Nothing Then
            For Each row In DataGridView1.SelectedRows
                If Not row.headercell.value = "checkbox" Then
                    row.cells(DataGridView1.ColumnCount - 2).value = "ﾕｰｻﾞｰ定義"
                End If
            Next
        End If
    End Sub

    'コンフィギュレーション
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Marks each selected data row for the configuration write in Button1; row 0 is left alone
        ' as above.
        If Not DataGridView1.SelectedRows Is Nothing Then
            For Each row In DataGridView1.SelectedRows
                If Not row.headercell.value = "checkbox" Then
                    row.cells(DataGridView1.ColumnCount - 2).value = "ｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ"
                End If
            Next
        End If
    End Sub


    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        Try
            ' Rebuilds the grid for the BOM feature whose name was chosen. Only that feature's
            ' first table annotation is loaded, and then the handler returns.
            Me.DataGridView1.Rows.Clear()
            Dim swDraw As DrawingDoc = Nothing
            Dim swFeature As Feature = Nothing
            Dim swSheet As Sheet = Nothing
            Dim swAnno As Annotation = Nothing
            Dim bomAnnoV As Object = Nothing
            swDraw = swModel

            '現在のシートを取得　
            swSheet = swDraw.GetCurrentSheet
            swFeature = swDraw.FirstFeature

            Do Until swFeature Is Nothing
                If swFeature.GetTypeName2 = "BomFeat" Then
                    ' Features are matched by name against the combo item text, so when names
                    ' repeat, the first matching feature in the tree is the one loaded.
                    If swFeature.Name = sender.selectedItem Then
                        Dim swBomFeat As BomFeature = swFeature.GetSpecificFeature2
                        Dim vTableAnno As Object() = swBomFeat.GetTableAnnotations
                        If Not vTableAnno Is Nothing Then
                            For Each bomAnnoV In vTableAnno
                                swAnno = bomAnnoV.GetAnnotation
                                Dim BomName As String = swAnno.GetName
                                Call TableAnno(bomAnnoV, swAnno)
                                Exit Sub
                            Next
                        End If
                    End If
                End If
                swFeature = swFeature.GetNextFeature()
            Loop
        Catch ex As Exception

        End Try


    End Sub

    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Try
            ' Clicks on the column headers arrive with row index -1 and are ignored.
            If e.RowIndex < 0 Then
                Exit Sub
            End If
            CurRow = e.RowIndex
            CurCol = e.ColumnIndex
            Dim dgvv As DataGridView = DirectCast(sender, DataGridView)

            ' Only row 0 cells toggle, and only in columns whose Name is not blank, so columns
            ' with blank headings stay unchecked.
            If dgvv.Columns(e.ColumnIndex).Name <> "" _
            And dgvv.Rows(e.RowIndex).HeaderCell.Value = "checkbox" Then
                If DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value = True Then
                    DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value = False
                Else
                    DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value = True
                End If
            End If

            ' Button4 is enabled only while at least one table column in row 0 is not False.
            Dim buttonEnable As Long = 0
            For i As Integer = 0 To TotalNumColumn - 1
                If Not DataGridView1.Rows(0).Cells(i).Value = False Then
                    buttonEnable += 1
                End If
            Next

            If buttonEnable >= 1 Then
                Button4.Enabled = True
            Else
                Button4.Enabled = False
            End If
        Catch ex As Exception

        End Try
    End Sub



    ''' <summary>
    ''' Parses an INI flag: the text "True" gives True, and any other text, such as "False", gives
    ''' False.
    ''' </summary>
    Public Function TF(CheckBoolean As String) As Boolean
        If CheckBoolean = "True" Then
            TF = True
        Else
            TF = False
        End If
        Return TF
    End Function

End Class
