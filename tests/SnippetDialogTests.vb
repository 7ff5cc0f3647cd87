''' <summary>
''' Each test calls Controller.ShowMessage through Drive, whose steps run on another thread, wait
''' for each window it opens, record what that window shows and close it. The tests assert on the
''' recorded values only after the call has returned. The first test checks the captions and texts
''' of two plain message boxes. The second compiles a failing VB snippet and checks the exception
''' box and the Errors dialog. The third edits the dialog's code box, clicks Run, and checks that
''' the edited code ran and listed no errors, and that a blank box changes nothing.
''' </summary>
<TestFixture>
Public Class SnippetDialogTests
    <Test>
    Public Sub AMessageShowsWithTheCaptionAndItsSuffix()
        Dim seen As New List(Of String)
        ' Drive returns how many steps finished, so 2 means both boxes were found and closed, and
        ' seen holds a caption and text pair for each.
        Assert.AreEqual(2, Drive(Sub()
                                     Controller.ShowMessage("it went wrong", "Build")
                                     Controller.ShowMessage("plain")
                                 End Sub, CloseMessage("Exec Inline", seen), CloseMessage("Exec Inline", seen)))
        ' A given caption is appended to "Exec Inline " after " -- ", which gives the double
        ' space; without one, the trailing space stays.
        Assert.AreEqual({"Exec Inline  -- Build", "it went wrong", "Exec Inline ", "plain"}, seen)
    End Sub

    <Test>
    Public Sub TheDialogShowsTheCodeTheErrorsAndTheException()
        Dim engine As New CompileEngine("Undeclared()", CompileEngine.languagetype.vb, "Main")
        Dim errors() As Object = engine.Run()
        Dim seen As New List(Of String), code As String = Nothing, listed As String() = Nothing
        ' Drive tries the steps in order, so the dialog step starts only after the exception box
        ' has closed.
        Assert.AreEqual(2, Drive(Sub() Controller.ShowMessage(engine.sourceCode, errors, New InvalidOperationException("boom"), 0),
            CloseMessage("Exception!", seen),
            Function()
                Dim dialog As Form = Shown("Errors")
                ' Returning False makes Drive retry this step a tenth of a second later.
                If dialog Is Nothing Then Return False
                OnItsThread(dialog, Sub()
                                        code = Control(Of TextBox)(dialog, "txtCode").Text
                                        listed = Control(Of ListBox)(dialog, "lstErrors").Items.Cast(Of String).ToArray()
                                        dialog.Close()
                                    End Sub)
                Return True
            End Function))
        StringAssert.StartsWith("System.InvalidOperationException: boom", seen(1))
        Assert.AreEqual(engine.sourceCode, code)
        Assert.AreEqual({"12(0): BC30451 'Undeclared' is not declared. It may be inaccessible due to its protection level."}, listed)
    End Sub

    <Test>
    Public Sub RunCompilesTheEditedCodeAgainAndABlankBoxRunsNothing()
        ' Clears the slot so that the check on "ran" sees only what the edited code sets.
        AppDomain.CurrentDomain.SetData("ran", Nothing)
        Dim dialog As Form = Nothing
        Dim wrapped, blank As String, listed As Integer, offItsThread As Boolean
        Dim steps As Func(Of Boolean)() = {
            Function()
                dialog = Shown("Errors")
                If dialog Is Nothing Then Return False
                OnItsThread(dialog, Sub()
                                        ' Records whether any change to the code box ran off the
                                        ' dialog's thread.
                                        AddHandler Control(Of TextBox)(dialog, "txtCode").TextChanged, Sub(box, e) offItsThread = offItsThread Or dialog.InvokeRequired
                                        Control(Of TextBox)(dialog, "txtCode").Text = "AppDomain.CurrentDomain.SetData(""ran"", 1);"
                                        Control(Of Button)(dialog, "cmdRun").PerformClick()
                                    End Sub)
                Return True
            End Function,
            Function()
                ' The refresh lists the errors before it shows the wrapped code.
                wrapped = Control(Of TextBox)(dialog, "txtCode").Text
                If Not wrapped.Contains("public class Fred {") Then Return False
                listed = Control(Of ListBox)(dialog, "lstErrors").Items.Count
                OnItsThread(dialog, Sub()
                                        Control(Of TextBox)(dialog, "txtCode").Text = "  "
                                        Control(Of Button)(dialog, "cmdRun").PerformClick()
                                    End Sub)
                ' Gives the blank Run time to act before the box is read.
                Threading.Thread.Sleep(1000)
                blank = Control(Of TextBox)(dialog, "txtCode").Text
                ' Closing the dialog lets ShowMessage return, so Drive's Join can finish.
                OnItsThread(dialog, AddressOf Control(Of Button)(dialog, "cmdClose").PerformClick)
                Return True
            End Function}
        Dim wrong As New CompileEngine("Undeclared();", CompileEngine.languagetype.csharp, "Main")
        Dim errors() As Object = wrong.Run()
        ' No exception is passed, so both steps deal with the Errors dialog itself.
        Assert.AreEqual(2, Drive(Sub() Controller.ShowMessage(wrong.sourceCode, errors, Nothing, 1), steps))
        Assert.AreEqual(1, AppDomain.CurrentDomain.GetData("ran"))
        Assert.AreEqual(0, listed)
        Assert.IsFalse(offItsThread, "the refresh changed the code box off the dialog's thread")
        Assert.AreEqual("  ", blank)
    End Sub
End Class
