Imports AlleVia.SMAP.Base
Namespace Global.AlleVia.SMAP.PartRecognizer
    Public Class PRInfo
        'public partrecognizer name
        Public Const PR_Prop_Name = "3DSearch"
        'used for re-obtain back rinfo from properties of pr object. (defined by developer)
        Public Const PR_Version = 2

    End Class
End Namespace
