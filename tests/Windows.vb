''' <summary>
''' Answers the windows that a blocking call opens: a WinForms timer on the test's thread ticks inside
''' their modal loops and tries the steps in turn, each until it returns True. Steps only record and
''' close; the test asserts afterwards. Whatever is still open after a minute is closed.
''' </summary>
Public Module Windows
    Public Function Drive(ByVal blockingCall As Action, ByVal ParamArray steps() As Func(Of Boolean)) As Integer
        Dim done As Integer = 0
        Dim started As DateTime = DateTime.Now
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                If done < steps.Length AndAlso steps(done)() Then done += 1
                If DateTime.Now - started > TimeSpan.FromMinutes(1) Then
                    For Each open As Form In Application.OpenForms.Cast(Of Form).ToArray()
                        open.Close()
                    Next
                End If
            End Sub
        timer.Start()
        Try
            blockingCall()
        Finally
            timer.Stop()
        End Try
        Return done
    End Function

    ''' <summary>The open window with this caption, or Nothing.</summary>
    Public Function Shown(ByVal caption As String) As Form
        Return Application.OpenForms.Cast(Of Form).LastOrDefault(Function(open) open.Text = caption)
    End Function

    ''' <summary>The text of one of Mono's message boxes, which draws it itself.</summary>
    Public Function MessageText(ByVal box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
    End Function

    Public Function Control(Of T As System.Windows.Forms.Control)(ByVal window As Form, ByVal name As String) As T
        Return CType(window.Controls.Find(name, True)(0), T)
    End Function
End Module
