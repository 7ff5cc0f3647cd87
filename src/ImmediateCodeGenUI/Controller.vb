' Shows results to the user, either as a plain information box with an optional caption suffix, or
' as a modal window listing compiler errors beside the source code and any exception.
Option Strict On
Public Module Controller
    Public Sub ShowMessage(ByVal message As String, Optional ByVal CaptionSuffix As String = "")
        ' A non-empty suffix is appended after a " -- " separator; an empty one leaves the caption
        ' as the bare prefix.
        System.Windows.Forms.MessageBox.Show(message, "Exec Inline " + CType(IIf(CaptionSuffix <> "", " -- " + CaptionSuffix, ""), String), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End Sub

    Public Sub ShowMessage(ByVal sourceCode As String, ByVal errors() As Object, ByVal exception As system.exception, ByVal language as integer)
        Dim frm As New frmImmediateSnippet(errors, sourceCode, exception, language)

        ' ShowDialog blocks the caller until the window is closed.
        frm.ShowDialog()
    End Sub
End Module
