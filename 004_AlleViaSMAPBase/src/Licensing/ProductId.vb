' Licensed product identifiers, plus a SelectLicense callback that picks one product from a set of
' candidates.
Namespace Licensing

    ''' <summary>
    ''' Values are explicit, so keep them fixed. UNDEF = 0 is what an unset field holds.
    ''' </summary>
    Public Enum LIC_PRODUCTS
        UNDEF = 0
        Part_Finder = 1
        Part_Keeper = 2
        Part_Factory = 3
        Fasteners_001 = 4
        Bearings_002 = 5
        Pins_003 = 6
        Profiles_004 = 7
        Plant_Design_009 = 8
        Demo_999 = 9
        Piping = 10
        MRSDA = 11
        Smap3D_Piping_PLM_interface = 12
        PandID = 13
        Piping_Isometric = 14
        ''' <summary>
        ''' These are product codes 15 to 17 and differ from DB.Executive.DBType, where MySQL, MSSQL
        ''' and Oracle are 1, 3 and 4, so casting one enum to the other gives the wrong member.
        ''' </summary>
        mySQL = 15
        MS_SQL = 16
        Oracle = 17
        CATALOGUES = 18
        SERVER = 19
        MININPARTS = 20
        PARTEXTENDED = 21
        base_bom_Edge = 22
        base_pm_Siemens = 23
        base_StdParts_Siemens = 24
    End Enum

    Public Delegate Function SelectLicense(ByVal products As IEnumerable(Of LIC_PRODUCTS)) As LIC_PRODUCTS

End Namespace
