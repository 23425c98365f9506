Namespace Cad
End Namespace
