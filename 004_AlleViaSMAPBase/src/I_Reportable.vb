' Older report source that fills a DataTable, marked obsolete. Fill receives the table ByRef, so
' an implementation may replace it.
Imports System.Data

<Obsolete("Use I_Reportable_NEW instead")>
Public Interface I_Reportable

    Sub Fill(ByRef T As System.Data.DataTable, ByVal Pfilter As PropertyIDList, ByVal Dfilter As DocAttribList, ByVal FilterChanged As Boolean, ByVal units As Boolean, ByVal RemoveC As Boolean, ByVal SortCol As Integer)

    Event DataChange()

End Interface
