' What the CAD system holds when the tool runs: a drawing whose current sheet shows two BOMs of
' one assembly and whose other sheet shows a third, and two parts with two configurations each.
Friend Class Cad
    Public ReadOnly App As SldWorks
    ''' <summary>
    ''' The drawing's current sheet is Sheet1, the sheet that holds BOM1 and BOM2.
    ''' </summary>
    Public ReadOnly Drawing As New DrawingDocument("C:\cad\top.SLDDRW", "Sheet1")
    Public ReadOnly Assembly As New AssemblyDocument("C:\cad\top.SLDASM")
    Public ReadOnly PartA As New ModelDocument("C:\cad\a.SLDPRT", swDocumentTypes_e.swDocPART, "Default", "Red")
    Public ReadOnly PartB As New ModelDocument("C:\cad\b.SLDPRT", swDocumentTypes_e.swDocPART, "Default", "Blue")
    Public ReadOnly Sheet1, Sheet2 As SolidWorks.Interop.sldworks.View
    Public ReadOnly Bom1, Bom2 As BomTable

    Public Sub New(Optional ByVal revision As String = "32.0.0")
        App = New SldWorks(revision)
        App.Documents.AddRange({Drawing, Assembly, PartA, PartB})
        App.ActiveDoc = Drawing
        ' The sheet is the first feature, so the chain runs Sheet1, BOM1, BOM2, BOM3, since AddBom
        ' appends each BOM feature after it.
        Drawing.AddFeature(New Feature("Sheet1", "DrSheet", Nothing))
        ' The view chain runs Sheet1, Drawing View1, Sheet2: the two sheet views carry the tables,
        ' and only the drawing view refers to the assembly.
        Sheet1 = Drawing.AddView(New SolidWorks.Interop.sldworks.View("Sheet1", Nothing))
        Drawing.AddView(New SolidWorks.Interop.sldworks.View("Drawing View1", Assembly))
        Sheet2 = Drawing.AddView(New SolidWorks.Interop.sldworks.View("Sheet2", Nothing))
        ' Header on top (style 1): row 0 holds the headers, one wrapped in font markup and one
        ' blank, and rows 1 to 3 list parts A, B, A. ModelPaths and Components use the same row
        ' index, so row 3 names part A in its Red configuration while rows 1 and 2 carry no
        ' components.
        Bom1 = AddBom("BOM1", Sheet1, New BomTable("Anno1", 1, {"番号", "<FONT size=3>部品名", "材質", ""}, {"1", "A", "SS400", "x"}, {"2", "B", "", "y"}, {"3", "A", "", "z"}))
        Bom1.ModelPaths(1) = {PartA.GetPathName()}
        Bom1.ModelPaths(2) = {PartB.GetPathName()}
        Bom1.ModelPaths(3) = {PartA.GetPathName()}
        Bom1.Components(3) = {New Component2(PartA.GetPathName(), "Red")}
        ' Header at the bottom; one BOM row that lists both parts.
        Bom2 = AddBom("BOM2", Sheet1, New BomTable("Anno2", 2, {"AB", "2"}, {"品名", "数量"}))
        Bom2.ModelPaths(0) = {PartA.GetPathName(), PartB.GetPathName()}
        Bom2.Components(0) = {New Component2(PartA.GetPathName(), "Red"), New Component2(PartB.GetPathName(), "Blue")}
        AddBom("BOM3", Sheet2, New BomTable("Anno3", 1, {"他"}, {"z"}))
        ' Code that reads the licence kit module's application then sees this same app.
        Ckit.swApplication = App
    End Sub

    Public Function AddBom(ByVal name As String, ByVal view As SolidWorks.Interop.sldworks.View, ByVal table As BomTable) As BomTable
        ' Every BOM lists the one assembly, and the table is put both on the feature and on the
        ' view, so it can be reached from either chain.
        Dim bom As New BomFeature(Assembly.GetPathName())
        bom.Tables.Add(table)
        Drawing.AddFeature(New Feature(name, "BomFeat", bom))
        Return view.AddTable(table)
    End Function
End Class

Friend Module Dialogs
    ' Runs the action while a timer reads the text of each message box it opens and closes it.
    Public Function Answer(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' A Windows Forms timer ticks on the message loop that a modal box runs, so it can close
        ' the box while action is still blocked in it. Only forms with a non-public msgbox_text
        ' field count, and one box is closed per tick.
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                                       Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       If field IsNot Nothing Then
                                           texts.Add(CStr(field.GetValue(f)))
                                           f.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            ' Disposing in Finally stops the timer even when action throws, as DisconnectFromSW
            ' does in its test.
            timer.Dispose()
        End Try
        Return texts
    End Function

    ' Stands in for the running CAD system: a copy of sleep named SLDWORKS.
    Public Function StartSldworks() As System.Diagnostics.Process
        ' The copy is made once and reused; its name SLDWORKS is what a count of processes by name
        ' will find.
        Dim exe = IO.Path.Combine(IO.Path.GetTempPath(), "fenbelor-cad", "SLDWORKS")
        If Not IO.File.Exists(exe) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(exe))
            ' This needs /bin/sleep, so it runs only on a Unix-like system; the process lives 600
            ' seconds unless Stop kills it.
            IO.File.Copy("/bin/sleep", exe)
        End If
        Return System.Diagnostics.Process.Start(exe, "600")
    End Function

    Public Sub [Stop](ByVal process As System.Diagnostics.Process)
        process.Kill()
        ' Waiting after Kill makes sure the process has gone before the caller goes on.
        process.WaitForExit()
    End Sub
End Module
