Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection

Namespace Controls.MultipleState
''' <summary>
''' Base Element class describing every possible state of a control
''' </summary>
<Serializable(), TypeConverter(GetType(ControlConverter))> _
Public Class ControlElement
    'public properties
    Public Property BackColor() As System.Drawing.Color
        Get
            Return bkColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            bkColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The default matches the field's initial "", so the designer writes only texts that were
    ''' changed.
    ''' </summary>
    <DefaultValue("")> _
    Property Text() As String
        Get
            Return mText
        End Get
        Set(ByVal Value As String)
            mText = Value
        End Set
    End Property

    <DefaultValue("")> _
    Property ToolTip() As String
        Get
            Return ttText
        End Get
        Set(ByVal Value As String)
            ttText = Value
        End Set
    End Property
    <DefaultValue("")> _
    Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    'protected variables
    Protected bkColor As Color = System.Drawing.SystemColors.Control
    Protected mText As String = ""
    Protected ttText As String = ""
    Protected mName As String = ""

    'public methods
    Public Overrides Function ToString() As String
        ' The state's name is what the collection editor and property grid show for each entry.
        Return (mName)
    End Function

End Class

''' <summary>
''' Derived class defining new properties (for a button state)
''' </summary>
<TypeConverter(GetType(ButtonBaseConverter))> _
Public Class ButtonBaseElement
    Inherits ControlElement
    ''' <summary>
    ''' The name can only be given here. ButtonBaseConverter regenerates this constructor call with
    ''' the name as its argument.
    ''' </summary>
    Public Sub New(ByVal name As String)
        MyBase.New()
        MyBase.mName = name
    End Sub

    ''' <summary>Return or set the index of the ImageList (see below)</summary>
    <TypeConverter(GetType(System.Windows.Forms.ImageIndexConverter))> _
    <DefaultValue(-1)> _
    Property ImageIndex() As Integer
        Get
            Return imIdx
        End Get
        Set(ByVal Value As Integer)
            imIdx = Value
        End Set
    End Property

    ''' <summary>Read only value to access the ImageList</summary>
    <Browsable(False)> _
    ReadOnly Property ImageList() As System.Windows.Forms.ImageList
        Get
            Return imList
        End Get
    End Property

    'dont let the user set the name (collection is read-only)
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Overloads ReadOnly Property Name() As String
        Get
            Return MyBase.Name
        End Get
    End Property

    Protected imIdx As Integer = -1
    ''' <summary>
    ''' Protected Friend so CheckBox.EndInit can attach the owning control's ImageList. Until then
    ''' it is Nothing.
    ''' </summary>
    Protected Friend imList As System.Windows.Forms.ImageList
End Class


#Region "Designer support for the collections identifying UI states"

''' <summary>
'''  Converter the control itself. Just remove the unnecessary "Undefined" text
'''  after the InstanceDescriptor (so use a context menu to add new states)
''' </summary>
Public Class ControlConverter
    Inherits System.ComponentModel.ExpandableObjectConverter
    ''' <summary>
    ''' Claiming InstanceDescriptor support lets code serialization emit a constructor call for each
    ''' element.
    ''' </summary>
    Overloads Overrides Function CanConvertTo(ByVal context As _
       ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        ' Always return True for the InstanceDescriptor type.
        If destinationType Is GetType(InstanceDescriptor) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Overloads Overrides Function ConvertTo(ByVal _
       context As ITypeDescriptorContext, ByVal culture As _
       System.Globalization.CultureInfo, ByVal value As Object, _
       ByVal destinationType As Type) As Object

        If destinationType Is GetType(InstanceDescriptor) Then

            ' In case a control is correctly parsed, regenerate its
            ' initialization code...
            Return New InstanceDescriptor(value.GetType.GetConstructor( _
               New Type() {}), Nothing, False)
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If

    End Function
End Class

''' <summary>
'''  Converter necessary only to specialize the InstanceDescriptor
'''  for buttons so the source code always includes the control's name
'''  for button states
''' </summary>
Public Class ButtonBaseConverter
    Inherits ControlConverter
    Overloads Overrides Function ConvertTo(ByVal _
       context As ITypeDescriptorContext, ByVal culture As _
       System.Globalization.CultureInfo, ByVal value As Object, _
       ByVal destinationType As Type) As Object

        If destinationType Is GetType(InstanceDescriptor) Then
            ' A VB Collection is an ICollection, which InstanceDescriptor accepts as the argument
            ' list.
            Dim params As New Collection
            params.Add(CType(value, ButtonBaseElement).Name)
            ' This requires a constructor taking exactly one String, which ButtonBaseElement
            ' provides.
            Dim ci As ConstructorInfo = value.GetType.GetConstructor( _
               New Type() {GetType(String)})
            Return New InstanceDescriptor(ci, params, False)
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If

    End Function
End Class

''' <summary>
'''  Simpler inheritor that does not allow users to add (or to remove) states
'''  from the primary and toolbar buttons
''' </summary>
Public Class ButtonBaseCollectionEditor
    Inherits System.ComponentModel.Design.CollectionEditor
    Public Sub New(ByVal type As Type)
        MyBase.New(type)
    End Sub

    ''' <summary>
    ''' Returning False disables removal, so the fixed set of states cannot shrink in the designer.
    ''' </summary>
    Protected Overrides Function CanRemoveInstance(ByVal value As Object) As Boolean
        Return False
    End Function

    ''' <summary>This trick prevent users from adding new states to the collection</summary>
    Protected Overrides Function CreateNewItemTypes() As System.Type()
        ' dummy(-1) is a zero-length array. With no creatable item types, the editor cannot add
        ' states.
        Dim dummy(-1) As Type
        Return dummy
    End Function
End Class

''' <summary>
'''     Collection containing ButtonBaseElement elements
''' </summary>
''' <remarks>
'''     Unluckily, this collection inherits from ArrayList instead of 
'''     CollectionBase to allow the editor to work correctly at designtime.
'''     This means those methods can also be legally accessed 
'''     (but not supported): GetEnumerator(), GetType(), MemberwiseClone(),
'''     Sort(), Wrap()
''' </remarks>
''' Base class for holding a collection of states (class defining a control model)
Public Class ControlCollection
    Inherits System.Collections.ArrayList

    Public Sub New()
        ' Nothing to do here
    End Sub

    ''' <summary>
    ''' The typed accessor casts on read. An element stored through the untyped ArrayList members
    ''' that is not a ControlElement fails here with InvalidCastException.
    ''' </summary>
    Public Overloads Default Property Item(ByVal index As Integer) _
          As ControlElement
        Get
            Return CType(MyBase.Item(index), ControlElement)
        End Get

        Set(ByVal Value As ControlElement)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Overloads Function Add(ByVal element As ControlElement) As Integer
        Return MyBase.Add(element)
    End Function

    Public Overloads Sub AddRange(ByVal elements As ControlElement())
        MyBase.AddRange(elements)
    End Sub

    Public Overloads Sub Insert(ByVal index As Integer, ByVal value As ControlElement)
        MyBase.Insert(index, value)
    End Sub

    Public Overloads Sub Remove(ByVal element As ControlElement)
        MyBase.Remove(element)
    End Sub
End Class
''' <summary>
''' This attaches the restricted editor so designer users can edit existing states but not add or
''' remove them.
''' </summary>
<Editor(GetType(ButtonBaseCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Class ButtonBaseCollection
    Inherits ControlCollection

    ''' <summary>Initalize the collection of states (valid for primary and toolbar buttons)</summary>
    Public Sub New(ByVal elementNames() As String)
        Dim i As Integer
        ' One element is created per name, in array order. An empty array gives an empty
        ' collection.
        For i = 0 To elementNames.GetUpperBound(0)
            Add(New ButtonBaseElement(elementNames(i)))
        Next

    End Sub


    'overloaded type save item accessor
    Overloads Default Property Item(ByVal index As Integer) As ButtonBaseElement
        Get
            ' DirectCast throws if an element is not a ButtonBaseElement.
            Return DirectCast(MyBase.Item(index), ButtonBaseElement)
        End Get
        Set(ByVal Value As ButtonBaseElement)
            MyBase.Item(index) = Value
        End Set
    End Property
End Class
#End Region

''' Generic Class defining a control model
< _
TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class ControlModel
    Sub New()
        mStates = New ControlCollection
    End Sub

    ''' <summary>
    ''' Advances cyclically. With three states the index goes 0, 1, 2, 0. With no states it stays at
    ''' 0.
    ''' </summary>
    Sub nextState()
        iState += 1
        If iState >= mStates.Count Then
            iState = 0
        End If
    End Sub
    'Current state, no point in saving only the index with SerializationBind
    <Browsable(False)> _
    Property stateElement() As ControlElement
        Get
            ' An empty collection yields Nothing, so every caller must handle a missing state.
            If mStates.Count = 0 Then
                Return Nothing
            End If
            Return CType(mStates(iState), ControlElement)
        End Get
        Set(ByVal Value As ControlElement)
            ' A value that is not in the collection is ignored and the current index is kept.
            If mStates.Contains(Value) Then
                iState = mStates.IndexOf(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Content makes the designer serialize the items of the collection rather than replace the
    ''' collection object.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    ReadOnly Property states() As ControlCollection
        Get
            Return mStates
        End Get
    End Property

    ''' <summary>
    ''' Starts at 0, the first state.
    ''' </summary>
    Protected iState As Integer
    Protected mStates As System.Collections.IList
End Class
''' <summary>
''' Class to handle a control Model for a button or buttonbase
''' </summary>
''' 
Public Class ButtonBaseModel
    Inherits ControlModel


    ''' <summary>
    ''' The base constructor runs first and creates a plain ControlCollection, which is replaced
    ''' here. The typed states property depends on mStates being a ButtonBaseCollection.
    ''' </summary>
    Public Sub New(ByVal elements As ButtonBaseCollection)
        mStates = elements
    End Sub

    'Current state, no point in saving only the index with SerializationBind
    <Browsable(False)> _
    Shadows ReadOnly Property stateElement() As ButtonBaseElement
        Get
            Return CType(MyBase.stateElement, ButtonBaseElement)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Shadows ReadOnly Property states() As ButtonBaseCollection
        Get
            ' This cast holds only because the constructor always stores a ButtonBaseCollection.
            Return CType(MyBase.mStates, ButtonBaseCollection)
        End Get
    End Property

End Class
End Namespace
