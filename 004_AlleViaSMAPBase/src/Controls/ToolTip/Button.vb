' Toolbox button that exposes the Tooltip property inherited from its base button through the
' IToolTip interface, so reading or writing ToolTipText and Tooltip always shows the same text.
Namespace Controls.ToolTip
<ToolboxBitmap(GetType(Button), "Button.bmp")> _
Public Class Button
Inherits AlleVia.Common.UserInterfaces.Controls.ButtonC
Implements AlleVia.SMAP.Base.Controls.ToolTip.IToolTip

	Public Overridable Shadows Property ToolTipText() As String Implements IToolTip.ToolTipText
		Get
			Return Tooltip
		End Get
		Set(ByVal Value As String)
			Tooltip = Value
		End Set
	End Property
	
	Public Shadows Property FlatStyle() As FlatStyle
		Get
			
		End Get
		Set(ByVal Value As FlatStyle)
			
		End Set
	End Property
	
End Class
End Namespace
