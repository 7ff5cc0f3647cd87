' Stand-in for Visual Studio, the program's start: opens the source file named on the command line
' in the editor, with all its text selected, loads the add-in, shows the Edit menu and clicks the
' add-in's command in it.
Module Program
    Sub Main(ByVal args() As String)
        Dim ide As New Ide(OpenDocument.Open(args(0)))
        Dim addIn As LoadedAddIn = ide.LoadAddIn("ExecInline.Connect")
        Console.WriteLine(ide.EditMenu.Caption & " menu: " & String.Join(", ", ide.EditMenu.CommandBar.Controls.Select(Function(control) control.Caption)))
        Dim handled As Boolean
        Dim status As vsCommandStatus = ide.Click(addIn, "ExecInline.Connect.ExecInline", handled)
        Console.WriteLine("Status: " & status.ToString() & "; handled: " & handled.ToString())
    End Sub
End Module
