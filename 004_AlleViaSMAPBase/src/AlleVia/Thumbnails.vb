Imports AlleVia.SMAP.Base
Namespace Global.AlleVia
    ''' <summary>
    ''' Declared under Global.AlleVia, so the name ignores the project's root namespace.
    ''' </summary>
    Public Class Thumbnails

    End Class
End Namespace
