' Check box that can show an image from an ImageList as its background, and keeps its tooltip text
' in the myToolTip component. ImageList and ImageIndex may be set in either order, because each
' setter re-checks both values and chooses an image only when the index falls inside the list.
' Otherwise the background is cleared rather than raising an error.
Namespace Controls.ToolTip
<ToolboxBitmap(GetType(CheckBox), "CheckBox.bmp")> _
Public Class CheckBox
    Inherits AlleVia.Common.UserInterfaces.Controls.CheckBoxC
    Implements IToolTip

    Private _imgList As ImageList
    ''' <summary>
    ''' -1 means no image is chosen, so assigning a list on its own leaves the background empty.
    ''' </summary>
    Private _imgIndex As Integer = -1
    Private _Appearance As System.Windows.Forms.Appearance

    ''' <summary>Access to image list</summary>
    Public Property ImageList() As ImageList
        Get
            Return _imgList
        End Get
        Set(ByVal Value As ImageList)
            _imgList = Value
            ' Index 2 with a three-image list shows the third image; the same index with a
            ' two-image list clears the background.
            If (_imgList IsNot Nothing) AndAlso (_imgIndex >= 0) AndAlso (_imgList.Images.Count > _imgIndex) Then
                BackgroundImage = _imgList.Images(_imgIndex)
            Else
                BackgroundImage = Nothing
            End If ' image list check
        End Set
    End Property


    ''' <summary>Image Number</summary>
    Public Property ImageIndex() As Integer
        Get
            Return _imgIndex
        End Get
        Set(ByVal Value As Integer)
            _imgIndex = Value
            If (_imgIndex >= 0) AndAlso (_imgList IsNot Nothing) AndAlso (_imgList.Images.Count > _imgIndex) Then
                BackgroundImage = _imgList.Images(_imgIndex)
            Else
                BackgroundImage = Nothing
            End If ' image list check
        End Set
    End Property


    Public Property Appearance() As Appearance
        Get
            Return _Appearance
        End Get
        Set(ByVal Value As Appearance)
            _Appearance = Value
            ' The local copy is what the getter returns, and the base control also receives the
            ' value so it is drawn in that style.
            MyBase.Appearance = Value
        End Set
    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub


    Public Overridable Shadows Property ToolTipText() As String Implements IToolTip.ToolTipText
        Get
            ' The text is not held in a field; it is looked up in the tooltip component for this
            ' control.
            Return Me.myToolTip.GetToolTip(Me)
        End Get
        Set(ByVal Value As String)
            Me.myToolTip.SetToolTip(Me, Value)
        End Set
    End Property

End Class
End Namespace
