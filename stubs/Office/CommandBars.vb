' Stand-in for Office's command bars (office.dll, Microsoft.Office.Core), which Visual Studio hands its
' add-ins: only what the add-in and the stand-in IDE use. Bars are found by name, controls by caption.
Public Class CommandBars
    Inherits List(Of CommandBar)

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As CommandBar
        Get
            Return First(Function(bar) bar.Name = name)
        End Get
    End Property
End Class

Public Class CommandBar
    Public Property Name As String
    Public ReadOnly Property Controls As New CommandBarControls
End Class

Public Class CommandBarControls
    Inherits List(Of CommandBarControl)

    Default Public Overloads ReadOnly Property Item(ByVal caption As String) As CommandBarControl
        Get
            Return First(Function(control) control.Caption = caption)
        End Get
    End Property
End Class

Public Class CommandBarControl
    Public Property Caption As String
End Class

' A menu: its CommandBar holds its own controls.
Public Class CommandBarPopup
    Inherits CommandBarControl

    Public ReadOnly Property CommandBar As New CommandBar
End Class
