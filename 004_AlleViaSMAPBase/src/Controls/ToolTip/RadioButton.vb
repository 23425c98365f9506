#Region "Imports"
Imports AlleVia.Common.UserInterfaces.Controls

#End Region

Namespace Controls.ToolTip
<ToolboxBitmap(GetType(System.Windows.Forms.Button), "Button.bmp")> Public Class RadioButton

#Region "Constructor and destructor"
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Events"

    ''' <summary>
    '''  Fired when mouse enters client area of the control. 
    ''' </summary>
    ''' <param name="eventargs"> A System.EventArgs contains the event data. </param>
    ''' <remarks>Callers must not raise this event.</remarks>
    Protected Overrides Sub OnMouseEnter(ByVal eventargs As EventArgs)
        MyBase.OnMouseEnter(eventargs)

    End Sub

    ''' <summary>
    '''  Fired when mouse leaves client area of the control. 
    ''' </summary>
    ''' <param name="eventargs"> A System.EventArgs contains the event data. </param>
    ''' <remarks>Callers must not raise this event.</remarks>
    Protected Overrides Sub OnMouseLeave(ByVal eventargs As EventArgs)
        MyBase.OnMouseLeave(eventargs)

    End Sub
#End Region

#Region "private functions"

    ''' <summary>
    ''' Keeps the selection exclusive within the immediate parent only. When this button becomes
    ''' checked, every other RadioButton among Parent.Controls is unchecked. Other ButtonC siblings
    ''' are left as they are. Unchecking a sibling raises its own handler, which does nothing
    ''' because that sibling is now unchecked.
    ''' </summary>
    Private Sub RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.CheckedChanged
        Dim cc As ButtonC = CType(sender, ButtonC)
        If cc.Checked AndAlso Me.Parent IsNot Nothing Then
            ' Parent is read only when a button becomes checked while the control sits in a
            ' container.
            For Each c As System.Windows.Forms.Control In Me.Parent.Controls
                If c IsNot cc AndAlso TypeOf c Is RadioButton Then
                    CType(c, RadioButton).Checked = False
                End If
            Next
        End If
    End Sub

#End Region

End Class
End Namespace
