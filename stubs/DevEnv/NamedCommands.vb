' Stand-in for Visual Studio's commands: an add-in's named command is called by the add-in's ProgID, a
' dot and its name, and its control carries its button text. Members that the add-in does not call
' are empty.
Public Class NamedCommands
    Implements Commands

    Private ReadOnly m_Commands As New List(Of NamedCommand)

    Public Sub New(ByVal ide As DTE)
        DTE = ide
    End Sub

    ''' <summary>
    ''' Tooltip, MSOButton, Bitmap, ContextUIGUIDs and the disabled flags are ignored here, while
    ''' Visual Studio applies them to the command and its button.
    ''' </summary>
    Public Function AddNamedCommand(ByVal AddInInstance As AddIn, ByVal Name As String, ByVal ButtonText As String, ByVal Tooltip As String, ByVal MSOButton As Boolean, ByVal Bitmap As Integer, ByRef ContextUIGUIDs As Object(), Optional ByVal vsCommandDisabledFlagsValue As Integer = 16) As Command Implements Commands.AddNamedCommand
        Dim fullName As String = AddInInstance.ProgID & "." & Name
        If m_Commands.Exists(Function(command) command.Name = fullName) Then
            Throw New ArgumentException("A command with that name already exists.", NameOf(Name))
        End If
        Dim added As New NamedCommand(Me, fullName, ButtonText)
        m_Commands.Add(added)
        Return added
    End Function

    ''' <summary>
    ''' Looks up only by full name; Visual Studio also accepts a numeric index.
    ''' </summary>
    Public Function Item(ByVal index As Object, Optional ByVal ID As Integer = -1) As Command Implements Commands.Item
        Return m_Commands.First(Function(command) command.Name = CStr(index))
    End Function

    Public ReadOnly Property Count As Integer Implements Commands.Count
        Get
            Return m_Commands.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements Commands.GetEnumerator, IEnumerable.GetEnumerator
        Return m_Commands.GetEnumerator()
    End Function

    Public ReadOnly Property DTE As DTE Implements Commands.DTE

    Public ReadOnly Property Parent As DTE Implements Commands.Parent
        Get
            Return DTE
        End Get
    End Property

    Public Sub Add(ByVal Guid As String, ByVal ID As Integer, ByRef Control As Object) Implements Commands.Add
    End Sub

    ''' <summary>
    ''' Does nothing here, where Visual Studio executes the command.
    ''' </summary>
    Public Sub Raise(ByVal Guid As String, ByVal ID As Integer, ByRef CustomIn As Object, ByRef CustomOut As Object) Implements Commands.Raise
    End Sub

    Public Sub CommandInfo(ByVal CommandBarControl As Object, ByRef Guid As String, ByRef ID As Integer) Implements Commands.CommandInfo
    End Sub

    Public Function AddCommandBar(ByVal Name As String, ByVal Type As vsCommandBarType, Optional ByVal CommandBarParent As Object = Nothing, Optional ByVal Position As Integer = 1) As Object Implements Commands.AddCommandBar
    End Function

    Public Sub RemoveCommandBar(ByVal CommandBar As Object) Implements Commands.RemoveCommandBar
    End Sub
End Class

Public Class NamedCommand
    Implements Command

    Private ReadOnly m_ButtonText As String

    Public Sub New(ByVal commands As Commands, ByVal name As String, ByVal buttonText As String)
        Collection = commands
        Me.Name = name
        m_ButtonText = buttonText
    End Sub

    ''' <summary>Puts a control for the command into the bar at the position (from 1), or last.</summary>
    Public Function AddControl(ByVal Owner As Object, Optional ByVal Position As Integer = 1) As Object Implements Command.AddControl
        Dim bar As CommandBar = CType(Owner, CommandBar)
        Dim control As New CommandBarControl With {.Caption = m_ButtonText}
        bar.Controls.Insert(Math.Min(Position - 1, bar.Controls.Count), control)
        Return control
    End Function

    Public ReadOnly Property Name As String Implements Command.Name
    Public ReadOnly Property Collection As Commands Implements Command.Collection
    Public ReadOnly Property IsAvailable As Boolean Implements Command.IsAvailable
    Public ReadOnly Property Guid As String Implements Command.Guid
    Public ReadOnly Property ID As Integer Implements Command.ID
    Public Property Bindings As Object Implements Command.Bindings
    Public ReadOnly Property LocalizedName As String Implements Command.LocalizedName

    Public ReadOnly Property DTE As DTE Implements Command.DTE
        Get
            Return Collection.DTE
        End Get
    End Property

    ''' <summary>
    ''' Does nothing here, where Visual Studio removes the command.
    ''' </summary>
    Public Sub Delete() Implements Command.Delete
    End Sub
End Class
