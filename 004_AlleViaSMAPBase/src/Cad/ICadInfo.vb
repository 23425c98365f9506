' Declares the contract of a CAD integration. ICADInfo reports the CAD type, the supported
' extensions and the dialog filters, and fills an I_PropMan from a document. IBaseCAD combines it
' with the events of ICadEvents and with IDisposable.
Imports AlleVia.Common.Streams

Namespace Cad

    Public Interface IBaseCAD
        Inherits ICADInfo

        Inherits ICadEvents

        Inherits IDisposable

        ''' ----------------------------------------------------------------------------
        ''' <description>
        ''' Reads all the properties for given model (CAD Document)
        ''' </description>
        ''' ----------------------------------------------------------------------------
        Function close_ReadAllprops(ByRef pm As I_PropMan, ByVal spath As String, ByVal bOnlySupp As Boolean) As Boolean
    End Interface

    Public Interface ICADInfo

        ''' ----------------------------------------------------------------------------
        ''' <description>
        ''' Reads all the properties for given model (CAD Document)
        ''' </description>
        ''' ----------------------------------------------------------------------------
        Function ReadAllProps(ByRef pm As I_PropMan, ByVal bOnlySupp As Boolean) As Boolean

        ''' ----------------------------------------------------------------------------
        ''' <description>
        ''' CAD Type.
        ''' </description>
        ''' ----------------------------------------------------------------------------
        ReadOnly Property nType() As CAD_TYPE

        ReadOnly Property strExtensions() As String()
        Function strFilter(ByVal Options As CAD_Doc_Type) As String

        ''' <summary>
        ''' Supported and denied are two separate queries. Nothing in the contract makes one the
        ''' negation of the other, so a caller deciding whether to accept a file should consult
        ''' both.
        ''' </summary>
        Function IsExtensionSupported(ByVal ext As String) As Boolean
        Function IsExtensionDenied(ByVal ext As String) As Boolean
        Function IsFamilyMember(ByVal fPath As String) As Boolean

    End Interface
End Namespace
