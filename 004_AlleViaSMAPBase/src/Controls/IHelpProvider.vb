' Exposes a WinForms HelpProvider instance from the implementing object.
Imports System.Windows.Forms

Namespace Controls
    Public Interface IHelpProvider

        ReadOnly Property HelpProvider() As HelpProvider

    End Interface
End Namespace
