' Stand-in for Visual Studio's record of a loaded add-in: its ProgID and the object created by it.
' Members that the add-in does not call are empty.
Public Class LoadedAddIn
    Implements AddIn

    Public Sub New(ByVal ide As DTE, ByVal progID As String)
        DTE = ide
        Me.ProgID = progID
        Name = progID
    End Sub

    Public ReadOnly Property ProgID As String Implements AddIn.ProgID
    Public Property [Object] As Object Implements AddIn.Object
    Public Property Connected As Boolean Implements AddIn.Connected
    Public ReadOnly Property DTE As DTE Implements AddIn.DTE
    Public ReadOnly Property Name As String Implements AddIn.Name
    Public Property Description As String Implements AddIn.Description
    Public ReadOnly Property Collection As AddIns Implements AddIn.Collection
    Public ReadOnly Property Guid As String Implements AddIn.Guid
    Public ReadOnly Property SatelliteDllPath As String Implements AddIn.SatelliteDllPath

    Public Sub Remove() Implements AddIn.Remove
    End Sub
End Class
