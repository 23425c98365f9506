' The quick-search settings: the table kept in the settings data set and what QuickSearchClass
' made of it.
Partial Public Class Settings
    Public Shared Property DtQuickSearch As dsSMAPSettings.QuickSearchDataTable
    Public Shared ReadOnly Property QuickSearchInfo As New QuickSearchClass()
End Class
