Public Enum BRANDING_TYPE
    BrandDefault
    SMAP
    AlleVia
    SE
    SolidEdgeCommunity
    SiemensACME
    OEM
    EPLAN
    BUILD_ITS
    ENGINEERING_TEAM
End Enum

''' <summary>
''' The brand the application runs under and the name it shows.
''' </summary>
Public Class Branding
    Public Shared Property BrandingType As BRANDING_TYPE = BRANDING_TYPE.BrandDefault

    Public Shared ReadOnly Property AppName As String
        Get
            Return Application.ProductName
        End Get
    End Property
End Class
