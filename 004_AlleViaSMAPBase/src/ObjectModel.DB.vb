' The members of the document model that take the database layer's DOCATTRIB.
Partial Public Interface I_Document
    Function GetVal(ByVal attrib As DOCATTRIB) As Object
    Sub SetVal(ByVal attrib As DOCATTRIB, ByVal value As Object)
End Interface
