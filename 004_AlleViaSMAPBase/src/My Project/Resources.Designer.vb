Namespace My.Resources

    ''' <summary>
    ''' The project's resources: the file dialogs' filter texts of LocalLRS.NS and of the SolidWorks and Inventor
    ''' namespaces, in ResourceProvider's format.
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("AlleVia.SMAP.Base.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AlleVia_SMAP_Base_STRINGS As String
            Get
                Return ResourceManager.GetString("AlleVia_SMAP_Base_STRINGS")
            End Get
        End Property

        Friend ReadOnly Property AlleVia_PartsManagement_Global_SolidWorks_STRINGS As String
            Get
                Return ResourceManager.GetString("AlleVia_PartsManagement_Global_SolidWorks_STRINGS")
            End Get
        End Property

        Friend ReadOnly Property AlleVia_PartsManagement_Global_Inventor_STRINGS As String
            Get
                Return ResourceManager.GetString("AlleVia_PartsManagement_Global_Inventor_STRINGS")
            End Get
        End Property
    End Module
End Namespace
