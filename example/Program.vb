' Does the CAD system's part: creates the application stand-in with a revision number (the first
' argument), loads the add-in into it and reports what the add-in did.
Module Program
    Sub Main(ByVal args As String())
        Dim app As New SldWorks(If(args.Length > 0, args(0), "32.0.0"))
        Dim addin As New SwAddin

        ' Nobody can answer a message box on a headless screen: print it and close it.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       If text IsNot Nothing Then Console.WriteLine("message: " & CStr(text.GetValue(f)).Replace(vbCr, " ")) : f.Close() : Exit For
                                   Next
                               End Sub
        timer.Start()

        Dim loaded = addin.ConnectToSW(app, 1)
        Console.WriteLine("revision " & app.RevisionNumber() & ": ConnectToSW answered " & loaded & (If(loaded, ", add-in loaded", ", add-in not loaded")))
        For Each item In app.MenuItems
            Console.WriteLine("menu item: " & item.Path & " -> " & item.Callback)
        Next
        For Each group In app.CommandManager.Groups.Values
            Console.WriteLine("command group: " & group.Title & " with " & group.Items.Count & " item(s)")
        Next
        If loaded Then addin.DisconnectFromSW()
    End Sub
End Module
