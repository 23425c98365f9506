' Presents an arbitrary object to property-browsing components through a wrapper whose property
' list is built from the object's own properties. Each property gets a display name taken from a
' MultiLangNameAttribute, else a DisplayNameAttribute, else the plain property name. PropAttrWrap
' builds the PropAttrDesc list once, in its constructor. The framework then receives the wrapper
' as the property owner, and each PropAttrDesc unwraps it before reading, writing or resetting the
' value on the wrapped object. Attributes and events are reported as empty collections, and class
' name, converter, editor and defaults as Nothing, so only properties are exposed.
Imports System.ComponentModel


Public Class PropAttrWrap
    Implements ICustomTypeDescriptor

    Private m_obj As Object
    ''' <summary>
    ''' Filled once in the constructor and returned by both GetProperties overloads, so later
    ''' changes to the wrapped object's type description are not reflected.
    ''' </summary>
    Private m_propsCollection As PropertyDescriptorCollection

    Public Sub New(ByVal obj As Object)
        m_obj = obj
        m_propsCollection = New PropertyDescriptorCollection(Nothing)
        ' Passing True skips any custom type descriptor on the object itself, so the list comes
        ' from its plainly reflected properties.
        Dim pdcCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(obj, True)
        Dim pd As PropertyDescriptor
        For Each pd In pdcCollection
            m_propsCollection.Add(New PropAttrDesc(pd))
        Next
    End Sub

    ''' <summary>
    ''' Gives each PropAttrDesc the real object to forward its value calls to.
    ''' </summary>
    Public ReadOnly Property Unwrap() As Object
        Get
            Return m_obj
        End Get
    End Property

    Public Overloads Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return New AttributeCollection(Nothing)
    End Function

    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return Nothing
    End Function

    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return Nothing
    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return Nothing
    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return Nothing
    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return Nothing
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return Nothing
    End Function

    Public Overloads Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return New EventDescriptorCollection(Nothing)
    End Function

    Public Overloads Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return New EventDescriptorCollection(Nothing)
    End Function

    Public Overloads Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return m_propsCollection
    End Function

    ''' <summary>
    ''' The attribute filter is not applied, so callers get every wrapped property whatever
    ''' attributes they ask for.
    ''' </summary>
    Public Overloads Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return m_propsCollection
    End Function

    ''' <summary>
    ''' Returning the wrapper rather than the wrapped object keeps the component handed to
    ''' PropAttrDesc a PropAttrWrap, which its value methods require.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

End Class
''' <summary>
''' Forwards everything to the wrapped descriptor except the display name.
''' </summary>
Friend Class PropAttrDesc
    Inherits PropertyDescriptor

    Private m_PropDesc As PropertyDescriptor
    Private m_ReadOnly As Boolean = False

    Public Sub New(ByVal PropDesc As PropertyDescriptor)
        ' Passing the original descriptor to the base copies its name and attributes into this
        ' descriptor.
        MyBase.New(PropDesc)
        m_PropDesc = PropDesc
    End Sub

    Public Overrides ReadOnly Property Category() As String
        Get
            Return m_PropDesc.Category
        End Get
    End Property

    ''' <summary>
    ''' A property Amount marked with DisplayNameAttribute("Total") and no MultiLangNameAttribute
    ''' shows as Total. With neither attribute it shows as Amount, and a MultiLangNameAttribute wins
    ''' over both.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Dim strDispName As String
            Dim stMultiLang As MultiLangNameAttribute = CType(m_PropDesc.Attributes(GetType(MultiLangNameAttribute)), MultiLangNameAttribute)
            If Not IsNothing(stMultiLang) Then
                ' The text passes through LocalLRS.GetStr inside MultiLangNameAttribute.ToString,
                ' so the shown name depends on that lookup.
                strDispName = stMultiLang.ToString
            Else
                Dim stDisp As DisplayNameAttribute = CType(m_PropDesc.Attributes(GetType(DisplayNameAttribute)), DisplayNameAttribute)
                If Not IsNothing(stDisp) Then
                    strDispName = stDisp.ToString
                Else
                    strDispName = m_PropDesc.Name
                End If
            End If
            Return strDispName
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentType() As System.Type
        Get
            Return m_PropDesc.ComponentType
        End Get
    End Property

    ''' <summary>
    ''' A property is offered as editable unless the wrapped descriptor is read-only.
    ''' </summary>
    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return m_ReadOnly OrElse m_PropDesc.IsReadOnly
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType() As System.Type
        Get
            Return m_PropDesc.PropertyType
        End Get
    End Property

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        ' Every value method casts the component to PropAttrWrap, so passing the bare object
        ' instead of its wrapper raises InvalidCastException.
        Return m_PropDesc.CanResetValue(CType(component, PropAttrWrap).Unwrap)
    End Function

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return m_PropDesc.GetValue(CType(component, PropAttrWrap).Unwrap)
    End Function

    Public Overrides Sub ResetValue(ByVal component As Object)
        m_PropDesc.ResetValue(CType(component, PropAttrWrap).Unwrap)
    End Sub

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        m_PropDesc.SetValue(CType(component, PropAttrWrap).Unwrap, value)
    End Sub

    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        Return m_PropDesc.ShouldSerializeValue(CType(component, PropAttrWrap).Unwrap)
    End Function

End Class

<System.Serializable(), AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)> _
Public Class MultiLangNameAttribute
    Inherits Attribute

    Private m_sText As String

    Public Sub New(ByVal strText As String)
        m_sText = strText
    End Sub

    Public Overrides Function ToString() As String
        ' Nothing is passed for both extra arguments, and the lookup runs again on each call
        ' rather than being stored.
        Return LocalLRS.GetStr(m_sText, Nothing, Nothing)
    End Function

End Class

<System.Serializable(), AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)> _
Public Class DisplayNameAttribute
    Inherits Attribute
    Private m_sText As String

    Public Sub New(ByVal strText As String)
        m_sText = strText
    End Sub

    Public Overrides Function ToString() As String
        ' Returns the text exactly as given, with no lookup, unlike MultiLangNameAttribute.
        Return m_sText
    End Function

End Class
