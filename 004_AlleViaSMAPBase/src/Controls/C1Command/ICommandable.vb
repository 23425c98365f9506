' Default indexed property that hands out a C1CommandHolder for a given Type.
Imports C1.Win.C1Command
Namespace Controls.C1Command
    Public Interface ICommandable

        Default ReadOnly Property CommandHolder(ByVal classType As Type) As C1CommandHolder

    End Interface
End Namespace
