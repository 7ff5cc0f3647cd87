''' <summary>
''' Answers the windows that a call opens, on whatever thread they run: while the call goes on, another
''' thread tries the steps in turn every tenth of a second, each until it returns True, and the call
''' is then waited for. Steps only record and close; the test asserts afterwards. Whatever is still
''' open after a minute is closed, so that no test hangs.
''' </summary>
Public Module Windows
    Public Function Drive(ByVal theCall As Action, ByVal ParamArray steps() As Func(Of Boolean)) As Integer
        Dim done As Integer = 0
        Dim answering As New Threading.Thread(
            Sub()
                Dim giveUp As DateTime = DateTime.Now.AddMinutes(1)
                While done < steps.Length AndAlso DateTime.Now < giveUp
                    Threading.Thread.Sleep(100)
                    Try
                        If steps(done)() Then done += 1
                    Catch notYet As Exception
                    End Try
                End While
                If done < steps.Length Then
                    For Each open As Form In Application.OpenForms.Cast(Of Form).ToArray()
                        Try
                            OnItsThread(open, AddressOf open.Close)
                        Catch gone As Exception
                        End Try
                    Next
                End If
            End Sub)
        answering.Start()
        theCall()
        answering.Join()
        Return done
    End Function

    ''' <summary>The open, visible window with this caption, once Invoke reaches its thread, or Nothing.</summary>
    Public Function Shown(ByVal caption As String) As Form
        Return Application.OpenForms.Cast(Of Form).LastOrDefault(Function(open) open.Text = caption AndAlso open.Visible AndAlso open.InvokeRequired)
    End Function

    ''' <summary>
    ''' Runs on the window's thread, once it has loaded. Until a window has its handle, Mono runs it on
    ''' the calling thread instead: Shown and CloseMessage find a window only once InvokeRequired.
    ''' </summary>
    Public Sub OnItsThread(ByVal window As Form, ByVal action As MethodInvoker)
        window.Invoke(action)
    End Sub

    ''' <summary>
    ''' A step that closes the message box whose caption starts so, once it shows, and adds its caption
    ''' and text to the list.
    ''' </summary>
    Public Function CloseMessage(ByVal captionStart As String, ByVal seen As List(Of String)) As Func(Of Boolean)
        Return Function()
                   Dim box As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(open) open.Text.StartsWith(captionStart) AndAlso open.Visible AndAlso open.InvokeRequired)
                   If box Is Nothing Then Return False
                   seen.Add(box.Text)
                   seen.Add(MessageText(box))
                   OnItsThread(box, AddressOf box.Close)
                   Return True
               End Function
    End Function

    ''' <summary>The text of one of Mono's message boxes, which draws it itself.</summary>
    Public Function MessageText(ByVal box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
    End Function

    Public Function Control(Of T As System.Windows.Forms.Control)(ByVal window As Form, ByVal name As String) As T
        Return CType(window.Controls.Find(name, True)(0), T)
    End Function
End Module
