' Contract for objects that expose a read-write ToolTipText string.
Imports C1.Win.C1FlexGrid

Namespace Controls.ToolTip
    Public Interface IToolTip

        Property ToolTipText() As String

    End Interface
End Namespace
