''' <summary>
''' Newer report contracts: the report binds to an I_Reportable_NEW data source and raises events
''' around data changes and loading.
''' </summary>
Public Interface I_Reportable_NEW

    ReadOnly Property Data() As Object
    Event DataChange As EventHandler


End Interface

Public Interface I_Report_NEW

    Property DataSource() As I_Reportable_NEW

    Event BeforeReportDataChanged As EventHandler
    Event AfterReportDataChanged As EventHandler

    Event BeginLoadData As EventHandler
    Event EndLoadData As EventHandler

    Sub Rebind()

End Interface
