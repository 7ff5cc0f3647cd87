Imports System.CodeDom.Compiler
Imports System.Text
Public Class frmImmediateSnippet
    Inherits System.Windows.Forms.Form
    Private m_Errors() As CompilerError
    Private m_SourceCode As String
    Private m_Exception As system.exception
    Private m_language as CodeGenSample.CompileEngine.Languagetype

    Public Sub New(ByVal errors() As Object, ByVal sourcecode As String, ByVal exception As system.exception, ByVal language as integer)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        m_Errors = CType(errors, CompilerError())
        m_SourceCode = sourcecode
        m_Exception = exception
        m_language = CType(language, CodeGenSample.CompileEngine.languagetype)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub Errors_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpDateForm()
    End Sub

    ''' <summary>
    ''' Each error is listed as "line(column): number text", for example "12(5): BC30451 text".
    ''' </summary>
    Sub UpDateForm()
        Dim sb As New StringBuilder
        lstErrors.Items.Clear()
        If Not m_Errors Is Nothing Then
            For Each item As CompilerError In m_Errors
                lstErrors.Items.Add(String.Format("{0}({1}): {2} {3}", item.Line, item.Column, item.ErrorNumber, item.ErrorText))
            Next
        End If
        txtCode.Text = m_SourceCode
        If Not m_Exception Is Nothing Then
            ' This fires on every refresh, including form load.
            MessageBox.Show(m_Exception.ToString, "Exception!")
        End If
    End Sub

    Private Sub lstErrors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstErrors.Click

    End Sub

    Private Sub cmdRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRun.Click
        ' Compiling and running happen off the calling thread, so the window stays responsive.
        ' The code is read here, on the window's thread.
        Dim t As New System.Threading.Thread(AddressOf RunTheProg)
        t.Start(txtCode.Text)
    End Sub

    Private Sub RunTheProg(ByVal code As Object)
        Dim sourceCode As String = CStr(code).Trim()
        ' A snippet that is empty or only whitespace is ignored.
        If sourceCode = "" Then Exit Sub
        Dim CE As CodeGenSample.CompileEngine
        Dim entryPoint As String
        If entryPoint = "" Then entryPoint = "Main"
        ' One run at a time, so that a second press of Run does not mix its results with the first's.
        SyncLock Me
            CE = New CodeGenSample.CompileEngine(sourceCode, m_language, entryPoint)
            m_Errors = CE.Run()
            m_SourceCode = ce.sourceCode
            If Not ce.Exception Is Nothing Then
                m_Exception = ce.Exception
                ' Only one level of inner exception is unwrapped.
                If Not m_Exception.InnerException Is Nothing Then
                    m_Exception = m_Exception.InnerException
                End If
            Else
                ' Clearing here keeps the previous run's exception from showing again.
                m_Exception = Nothing
            End If
            ' The window is refreshed on its own thread, if it is still open.
            If IsHandleCreated Then Invoke(New MethodInvoker(AddressOf UpDateForm))
        End SyncLock

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

End Class
