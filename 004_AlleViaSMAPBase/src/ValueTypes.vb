Imports AlleVia.Common

''' <summary>
''' A GUID with the version it belongs to.
''' </summary>
Public Class GUIDVer
    Public Shared ReadOnly EMPTY As New GUIDVer(GeneralBase.GuidToString(System.Guid.Empty), New SmapVersion())

    Public ReadOnly Property GUID As String
    Public ReadOnly Property Version As SmapVersion

    Public Sub New(ByVal aGUID As String, ByVal ver As SmapVersion)
        GUID = aGUID
        Version = ver
    End Sub

    Public Sub New(ByVal aGUID As String, ByVal ver As Integer)
        Me.New(aGUID, New SmapVersion(ver))
    End Sub
End Class

''' <summary>
''' A characteristic a part carries outside the catalogue, in one language; its values are the
''' choices, the first of them the one in force.
''' </summary>
Public Class VirtualCharacteristic
    Public Property Name As String = ""
    Public Property Language As Language
    Public Property IsDefaultlanguage As Boolean
    Public ReadOnly Property Values As New List(Of String)

    Public ReadOnly Property ActiveValue As String
        Get
            Return If(Values.Count > 0, Values(0), "")
        End Get
    End Property
End Class

''' <summary>
''' A property value together with the definition it belongs to.
''' </summary>
Public Class PropValTwin
    Public Id_prop As Integer
    Public Name As String
    Public SmapTyp As Streams.PROP_CLASS
    Public GUIDprop As String
    Public unitclass As Streams.UNIT_CLASS
    Public strVal As String = ""
    Public strValForm As String = ""
    Public numVal As Double() = New Double(1) {}
    Public ValFormat As Streams.VAL_FORMAT
End Class
