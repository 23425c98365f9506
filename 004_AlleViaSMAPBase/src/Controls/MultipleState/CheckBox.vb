' Keeps a three-entry state model in step with the check box's CheckState, and copies the current
' entry's back color, text, tooltip and image index onto the base control. Each CheckState change
' advances the model until its index matches the CheckState value. SetStateGraphics then repaints
' from the current entry. During designer initialization, BeginInit empties the state list.
' EndInit gives each entry the control's ImageList and moves the model to the starting CheckState,
' so EndInit must follow BeginInit before the graphics match the control.
Imports System.ComponentModel
Imports AlleVia.SMAP.Base.Controls.MultipleState
Imports AlleVia.Common.UserInterfaces


Namespace Controls.MultipleState

<ToolboxBitmap(GetType(System.Windows.Forms.CheckBox), "Checkbox.bmp")> Public Class CheckBox
    Inherits AlleVia.SMAP.Base.Controls.ToolTip.CheckBox
    Implements MultipleState.IMultipleState
    Implements ISupportInitialize


    Sub New()
        ' The handler is wired in the constructor so every change of CheckState moves the state
        ' model.
        AddHandler MyBase.CheckStateChanged, AddressOf OnCheckStateChanged
    End Sub

    Protected Sub OnCheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' One step covers a move to the next state, and the second step covers a skip. For
        ' example, going from Checked (1) to Unchecked (0), the model first moves 1→2, finds a
        ' mismatch with 0, then wraps to 0.
        msbbm.nextState()
        If msbbm.states.IndexOf(msbbm.stateElement) <> CheckState Then
            msbbm.nextState()
        End If

        SetStateGraphics()
    End Sub

    Public Overridable Sub SetStateGraphics() Implements IMultipleState.SetStateGraphics
        ' Me.BackColor and the other right-hand values read the hidden per-state properties below,
        ' so each assignment copies the current model entry onto the base control.
        MyBase.BackColor = Me.BackColor
        MyBase.Text = Me.Text
        MyBase.ToolTipText = Me.ToolTip
        MyBase.ImageIndex = Me.ImageIndex
    End Sub

    ''' <summary>Implements the IMultipleState</summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property multipleState() As ControlModel Implements IMultipleState.multipleState
        Get
            Return msbbm
        End Get
    End Property

    ''' <summary>
    ''' The entry order matches the CheckState values Unchecked=0, Checked=1 and Indeterminate=2,
    ''' which both the index comparison and the EndInit loop rely on.
    ''' </summary>
    Protected msbbm As ButtonBaseModel = New ButtonBaseModel(New ButtonBaseCollection(New String() {"Unchecked", "Checked", "Indeterminate"}))


    ''' <summary>Implements the ISupportInitialize interface</summary>
    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        msbbm.states.Clear()
    End Sub

    ''' <summary>Implements the ISupportInitialize interface</summary>
    Public Sub EndInit() Implements ISupportInitialize.EndInit

        Dim b As ButtonBaseElement
        For Each b In msbbm.states
            b.imList = ImageList
        Next

        'synchronize the initial state model
        Dim i As Integer
        ' Steps forward CheckState times from the current index. For example, Indeterminate (2)
        ' calls nextState twice.
        For i = 0 To CheckState - 1
            msbbm.nextState()
        Next

        SetStateGraphics()
    End Sub

#Region "New Properties DesignerVisibility = Hidden,"

    ''' <summary>Get the value of the current state</summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overloads ReadOnly Property BackColor() As System.Drawing.Color
        Get
            If msbbm.stateElement Is Nothing = False Then

                Return msbbm.stateElement.BackColor
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>Get the value of the current state</summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overloads ReadOnly Property Text() As String
        Get
            If msbbm.stateElement Is Nothing Then
                Return Nothing
            End If
            Return msbbm.stateElement.Text
        End Get
    End Property
    ''' <summary>Get the value of the current state</summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overloads ReadOnly Property ToolTip() As String
        Get
            If msbbm.stateElement Is Nothing Then
                Return Nothing
            End If
            Return msbbm.stateElement.ToolTip
        End Get
    End Property
    ''' <summary>Get the value of the current state</summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overloads ReadOnly Property ImageIndex() As Integer
        Get
            If msbbm.stateElement Is Nothing = False Then
                Return msbbm.stateElement.ImageIndex

            End If
        End Get

    End Property

#End Region

End Class


End Namespace
