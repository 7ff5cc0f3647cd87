' Stand-in for a document open in Visual Studio's editor: its language and indent size, and a selection
' that holds the whole text. Members that the add-in does not call are empty.
Public Class OpenDocument
    Implements Document

    Public Sub New(ByVal language As String, ByVal text As String)
        Me.Language = language
        Selection = New SelectedText With {.Text = text}
    End Sub

    ''' <summary>Opens a .vb file as Basic, any other as CSharp.</summary>
    Public Shared Function Open(ByVal path As String) As OpenDocument
        Return New OpenDocument(If(IO.Path.GetExtension(path).ToLowerInvariant() = ".vb", "Basic", "CSharp"), IO.File.ReadAllText(path))
    End Function

    Public Property Language As String Implements Document.Language
    Public ReadOnly Property Selection As Object Implements Document.Selection
    Public Overridable ReadOnly Property IndentSize As Integer = 4 Implements Document.IndentSize
    Public ReadOnly Property TabSize As Integer Implements Document.TabSize
    Public ReadOnly Property FullName As String Implements Document.FullName
    Public ReadOnly Property DTE As DTE Implements Document.DTE
    Public ReadOnly Property Kind As String Implements Document.Kind
    Public ReadOnly Property Collection As Documents Implements Document.Collection
    Public ReadOnly Property ActiveWindow As Window Implements Document.ActiveWindow
    Public ReadOnly Property Name As String Implements Document.Name
    Public ReadOnly Property Path As String Implements Document.Path
    Public Property [ReadOnly] As Boolean Implements Document.ReadOnly
    Public Property Saved As Boolean Implements Document.Saved
    Public ReadOnly Property Windows As Windows Implements Document.Windows
    Public ReadOnly Property ProjectItem As ProjectItem Implements Document.ProjectItem
    Public ReadOnly Property ExtenderNames As Object Implements Document.ExtenderNames
    Public ReadOnly Property ExtenderCATID As String Implements Document.ExtenderCATID
    Public ReadOnly Property Type As String Implements Document.Type

    Public ReadOnly Property Extender(ByVal ExtenderName As String) As Object Implements Document.Extender
        Get
        End Get
    End Property

    Public Sub Activate() Implements Document.Activate
    End Sub

    ''' <summary>
    ''' Does nothing here, where Visual Studio closes the document, asking whether to save by
    ''' default.
    ''' </summary>
    Public Sub Close(Optional ByVal Save As vsSaveChanges = vsSaveChanges.vsSaveChangesPrompt) Implements Document.Close
    End Sub

    Public Function NewWindow() As Window Implements Document.NewWindow
    End Function

    Public Function Redo() As Boolean Implements Document.Redo
    End Function

    ''' <summary>
    ''' Gives False and changes nothing here, where Visual Studio undoes the last edit.
    ''' </summary>
    Public Function Undo() As Boolean Implements Document.Undo
    End Function

    ''' <summary>
    ''' Writes nothing here, where Visual Studio saves the document to disk.
    ''' </summary>
    Public Function Save(Optional ByVal FileName As String = "") As vsSaveStatus Implements Document.Save
    End Function

    Public Function [Object](Optional ByVal ModelKind As String = "") As Object Implements Document.Object
    End Function

    Public Sub PrintOut() Implements Document.PrintOut
    End Sub

    Public Sub ClearBookmarks() Implements Document.ClearBookmarks
    End Sub

    Public Function MarkText(ByVal Pattern As String, Optional ByVal Flags As Integer = 0) As Boolean Implements Document.MarkText
    End Function

    Public Function ReplaceText(ByVal FindText As String, ByVal Replacement As String, Optional ByVal Flags As Integer = 0) As Boolean Implements Document.ReplaceText
    End Function
End Class

' The editor's selection, as the add-in reads it.
Public Class SelectedText
    Public Property Text As String
End Class
