''' <summary>
''' Property classes of the entries a CAD slave lists; the values are those of PROP_CLASS.
''' </summary>
Public Enum CAD_PropClass
    CAD_PRCLS_STANDART = 300
    CAD_PRCLS_EXTRA = 350
    CAD_PRCLS_USER = 400
End Enum

''' <summary>
''' One document property as a CAD slave lists it: its class (PROP_CLASS value), its id within the
''' class (FILE_ID or CAD_ID, or the position of a custom property), its name and its text value.
''' </summary>
Public Class CADProperty
    Public Property PropClass As Integer
    Public Property EnumNumber As Integer
    Public Property Name As String
    Public Property Value As String
End Class

''' <summary>
''' A document variable (or dimension) with its stored value and the value shown to the user.
''' </summary>
Public Class CADVariable
    Public Property Name As String = ""
    Public Property Value As Double
    Public Property Formula As String
    Public Property ExposeName As String
    Public Property UnitClass As Integer
    Public Property IsDimension As Boolean
    Public Property ActualDisplayValue As Double
    Public Property ActualDisplayUnit As String
    Public Property ActualDisplayValueWithUnit As String
End Class

''' <summary>
''' One attribute of a named attribute set kept in a CAD document.
''' </summary>
Public Class CADDynamicAttribute
    Public Property Name As String
    Public Property Value As Object
    Public Property [Type] As Unicad.UNICAD_ATTRIBUTE_TYPE
End Class

''' <summary>
''' The attributes of one attribute set, by name.
''' </summary>
Public Class CADDynamicAttributes
    Inherits Dictionary(Of String, CADDynamicAttribute)

    Public Overloads Sub Add(ByVal Attribute As CADDynamicAttribute)
        Add(Attribute.Name, Attribute)
    End Sub
End Class

''' <summary>
''' Whether a document file exists, is open in the CAD, and can be written.
''' </summary>
Public Enum DocumentStatus
    NOT_EXIST
    OPEN_READ_ONLY
    OPEN_READ_WRITE
    CLOSED_READ_ONLY
    CLOSED_READ_WRITE
End Enum

Public Class CADException
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>
''' A feature of a generated document that did not rebuild cleanly, logged for the user.
''' </summary>
Public Class FeatureCheckException
    Inherits AlleVia.Common.MultiLangException
    Public Sub New(ByVal det As String)
        MyBase.New(det)
    End Sub
End Class
