' Friend contract giving a control's ControlModel and a SetStateGraphics call.
Namespace Controls.MultipleState
    Friend Interface IMultipleState
        ReadOnly Property multipleState() As ControlModel
        Sub SetStateGraphics()
    End Interface
End Namespace
