<TestFixture>
Public Class ConnectTests
    Private Const ExecInline As String = "ExecInline.Connect.ExecInline"

    <SetUp>
    Public Sub ClearMarks()
        AppDomain.CurrentDomain.SetData("ran", Nothing)
    End Sub

    ' The add-in's command clicked in an IDE that has the document open, as the stand-in's start does.
    Private Function Click(ByVal document As Document, Optional ByRef handled As Boolean = False, Optional ByVal command As String = ExecInline) As vsCommandStatus
        Dim ide As New Ide(document)
        Return ide.Click(ide.LoadAddIn("ExecInline.Connect"), command, handled)
    End Function

    Private Function WaitUntilRan() As Object
        Dim giveUp As DateTime = DateTime.Now.AddMinutes(1)
        ' Polls every 100 ms for up to a minute; on timeout it returns Nothing, so the caller's
        ' assertion fails instead of hanging.
        While AppDomain.CurrentDomain.GetData("ran") Is Nothing AndAlso DateTime.Now < giveUp
            Threading.Thread.Sleep(100)
        End While
        Return AppDomain.CurrentDomain.GetData("ran")
    End Function

    Private Function Captions(ByVal ide As Ide) As String()
        Return ide.EditMenu.CommandBar.Controls.Select(Function(control) control.Caption).ToArray()
    End Function

    <Test>
    Public Sub ConnectingAddsTheCommandToTheEditMenuOnce()
        Dim ide As New Ide(New OpenDocument("Basic", ""))
        ide.LoadAddIn("ExecInline.Connect")
        ' On the second load AddNamedCommand throws ArgumentException because the name is taken,
        ' and OnConnection swallows it before AddControl, so the menu keeps one entry and the IDE
        ' keeps one command.
        ide.LoadAddIn("ExecInline.Connect")
        Assert.AreEqual({"Execute Selected Code"}, Captions(ide))
        Assert.AreEqual(1, ide.Commands.Count)
        Assert.AreEqual(ExecInline, ide.Commands.Item(ExecInline).Name)
    End Sub

    <Test>
    Public Sub AGermanIdeGetsTheCommandInItsBearbeitenMenu()
        ' LocaleID 1031 makes the resource key "deEdit"; the test passes only if that key yields
        ' "Bearbeiten", since a caption missing from the menu bar makes First throw out of
        ' OnConnection.
        Dim ide As New Ide(New OpenDocument("Basic", ""), 1031, "Bearbeiten")
        ide.LoadAddIn("ExecInline.Connect")
        Assert.AreEqual({"Execute Selected Code"}, Captions(ide))
    End Sub

    <Test>
    Public Sub OnlyItsOwnCommandIsSupportedAndHandled()
        ' Starts as True, so the assertion shows that Exec itself set handled to False for a
        ' command that is not its own.
        Dim handled As Boolean = True
        Assert.AreEqual(vsCommandStatus.vsCommandStatusUnsupported, Click(New OpenDocument("Basic", ""), handled, "Edit.Copy"))
        Dim ide As New Ide(New OpenDocument("Basic", ""))
        Dim target As IDTCommandTarget = CType(ide.LoadAddIn("ExecInline.Connect").Object, IDTCommandTarget)
        target.Exec("Edit.Copy", vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, handled)
        Assert.IsFalse(handled)
    End Sub

    <Test>
    Public Sub ExecRunsTheSelectionInTheDocumentsLanguage()
        Dim handled As Boolean
        Assert.AreEqual(vsCommandStatus.vsCommandStatusSupported Or vsCommandStatus.vsCommandStatusEnabled,
                        Click(New OpenDocument("Basic", "AppDomain.CurrentDomain.SetData(""ran"", ""vb"")"), handled))
        Assert.IsTrue(handled)
        Assert.AreEqual("vb", WaitUntilRan())
        ClearMarks()
        Click(New OpenDocument("CSharp", "AppDomain.CurrentDomain.SetData(""ran"", ""cs"");"))
        Assert.AreEqual("cs", WaitUntilRan())
    End Sub

    <Test>
    Public Sub ACompileErrorOrAThrowOpensTheSnippetDialog()
        Dim listed As String() = Nothing, code As String = Nothing, seen As New List(Of String)
        Dim closeDialog As Func(Of Boolean) =
            Function()
                Dim dialog As Form = Shown("Errors")
                If dialog Is Nothing Then Return False
                OnItsThread(dialog, Sub()
                                        listed = Control(Of ListBox)(dialog, "lstErrors").Items.Cast(Of String).ToArray()
                                        code = Control(Of TextBox)(dialog, "txtCode").Text
                                        dialog.Close()
                                    End Sub)
                Return True
            End Function
        Assert.AreEqual(1, Drive(Sub() Click(New OpenDocument("Basic", "Undeclared()")), closeDialog))
        Assert.AreEqual(1, listed.Length)
        StringAssert.Contains("BC30451", listed(0))
        StringAssert.Contains("Public Class Fred", code)

        ' A C# throw compiles cleanly, so the dialog's error list is empty while its code box
        ' holds the C# Fred wrapper; seen(1) carries the exception's text.
        Assert.AreEqual(2, Drive(Sub() Click(New OpenDocument("CSharp", "throw new InvalidOperationException(""boom"");")),
            CloseMessage("Exception!", seen), closeDialog))
        StringAssert.StartsWith("System.InvalidOperationException: boom", seen(1))
        Assert.IsEmpty(listed)
        StringAssert.Contains("public class Fred {", code)
    End Sub

    <Test>
    Public Sub AnEmptySelectionRunsNothingAndShowsNothing()
        Dim handled As Boolean
        Click(New OpenDocument("Basic", ""), handled)
        Assert.IsTrue(handled)
        ' Nothing signals the end of an empty run, so the test waits two seconds and then checks
        ' that no form was opened.
        Threading.Thread.Sleep(2000)
        Assert.IsEmpty(Application.OpenForms)
    End Sub

    Private Class BrokenDocument
        Inherits OpenDocument

        Public Sub New()
            MyBase.New("Basic", "Console.WriteLine(1)")
        End Sub

        ''' <summary>
        ''' Throwing here makes Exec fail after it has read the language but before it calls Go,
        ''' inside its Try, so the catch path with the big-trouble message is taken.
        ''' </summary>
        Public Overrides ReadOnly Property IndentSize As Integer
            Get
                Throw New IO.IOException("the document went away")
            End Get
        End Property
    End Class

    <Test>
    Public Sub AFailureReadingTheDocumentIsReported()
        Dim seen As New List(Of String)
        Dim handled As Boolean
        Assert.AreEqual(1, Drive(Sub() Click(New BrokenDocument(), handled), CloseMessage("Exec Inline", seen)))
        Assert.AreEqual("Exec Inline  -- Big Trouble in Little China", seen(0))
        ' The Input part still shows the selection, because reading the selection does not throw.
        StringAssert.StartsWith("Sorry, Immediate Execution failed badly" & vbCrLf & "Input:" & vbCrLf & "Console.WriteLine(1)" & vbCrLf & "Error:" & vbCrLf & "System.IO.IOException: the document went away", seen(1))
        ' handled is True even though the run failed, because the failure was already reported.
        Assert.IsTrue(handled)
    End Sub
End Class
