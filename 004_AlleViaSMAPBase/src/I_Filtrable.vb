''' <summary>
''' Exposes a DBFilter, plus a filtered load and a filter-change callback.
''' </summary>
Public Interface I_Filtrable
    Property Filter() As DBFilter
    Sub DB_LoadWithFilter()
    Sub onFilterChanged()
End Interface
