Imports AlleVia.SMAP.Base

' A pager that keeps what the layer gives it: the document model's pager builds its own filter tables.

Public Class TPager
    Implements I_Pager
    Public ReadOnly Property SortByID_Prop As PagerSortIDInfo Implements I_Pager.SortByID_Prop
    Public ReadOnly Property SortBYDOC As DOCATTRIB = DOCATTRIB.Doc_nothing Implements I_Pager.SortBYDOC
    Public ReadOnly Property PagerType As PagerSortType Implements I_Pager.PagerType
    Public Property Count As Integer Implements I_Pager.Count
    Public ReadOnly Property Data As I_SMAPDocArray = New Document.DBDocArray Implements I_Pager.Data
End Class
