Namespace Licensing

    ''' <summary>
    ''' Values are explicit from 0 to 17, so keep them fixed. None = 0 is what an unset field holds.
    ''' </summary>
    Public Enum LIC_PRODUCTS
        None = 0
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
        mySQL = 15
        MS_SQL = 16
        Oracle = 17
    End Enum

    ''' <summary>
    ''' The caller passes the candidate ProductIds, and the delegate returns the one to use.
    ''' </summary>
    Public Delegate Function SelectLicense(ByVal products As IEnumerable(Of ProductId)) As ProductId

End Namespace
