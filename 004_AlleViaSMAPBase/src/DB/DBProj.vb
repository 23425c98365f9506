' Static entry point for project data: each public method forwards to BaseDB to read or write
' projects, their properties, their property values and the links between documents and projects.
' Filtering works through temporary tables. Filter.SQLFactory turns a DBFilter into the name of a
' temp table, BaseDB fills arrays from that table, and the table is then dropped. Removing a
' project raises ProjectRemoved. AddProject does not raise ProjectAdded, so a caller that wants
' listeners told must call NotifyAddProject separately.
Imports AlleVia.SMAP.Base.DB.Executive

Namespace DB
    Public Class DBProj
        <CLSCompliant(False)> Public Shared __RemoveProj_Doc As Boolean = False
        <CLSCompliant(False)> Public Shared __LimitToPrj As Integer = 0

        Public Shared Event ProjectAdded As EventHandler
        Public Shared Event ProjectRemoved(ByVal id_prj As Integer)

        ''' <summary>
        ''' The sender of ProjectAdded is the project itself, with empty event args. Nothing here
        ''' calls this after AddProject, so the caller decides when listeners learn of a new
        ''' project.
        ''' </summary>
        Public Shared Sub NotifyAddProject(ByVal p As I_Project)
            RaiseEvent ProjectAdded(p, New EventArgs)
        End Sub
        Public Shared Sub AddProject(ByVal p As I_Project)

            BaseDB.AddProject(p)
        End Sub
        Public Shared Function ReadProject(ByVal id_prj As Integer, ByVal P As I_Project) As Boolean
            Return BaseDB.ReadProject(id_prj, P)
        End Function
        Public Shared Function ReadProjectByGUID(ByVal aGUID As String, ByVal P As I_Project) As Boolean
            Return BaseDB.ReadProject(aGUID, P)
        End Function
        Public Shared Sub ReadProjectProperties(ByVal id_prj As Integer, ByVal PA As I_PrjPropArray)
            BaseDB.GetProjectProps(id_prj, PA)
        End Sub
        Public Shared Sub ReadAllProjProp(ByRef PA As I_PrjPropArray)
            BaseDB.getAllprojprops(PA)
        End Sub
        Public Shared Sub ReadProjPropVals(ByVal id_prj As Integer, ByVal P As I_PropMan)
            BaseDB.ReadProjPropVals(id_prj, P)
        End Sub
        Public Shared Sub ReadProjdocs(ByVal id_prj As Integer, ByVal DA As I_SMAPDocArray)

            BaseDB.ReadProjdocs(id_prj, DA)
        End Sub
        Public Shared Sub ReadDocProjs(ByVal id_doc As Integer, ByVal PA As I_PrjArray)
            BaseDB.ReadDocProjs(id_doc, PA)
        End Sub
        ''' <summary>
        ''' Fills DA in three passes from one temp table: documents, document properties, then
        ''' document-project property values. An empty table name means the filter produced nothing,
        ''' and DA is left untouched.
        ''' </summary>
        Public Shared Sub ProcessFilter(ByVal F As DBFilter, ByRef DA As I_SMAPDocArray, ByVal id_prj As Integer)
            Dim SQL As New Filter.SQLFactory

            Dim tmp As String
            tmp = SQL.ProcessFilter(F)
            If tmp <> "" Then
                BaseDB.getDocsFromTbl(tmp, DA, -1)
                BaseDB.getDocPropsFromTbl(tmp, DA)
                ' A zero or negative id_prj falls back to the filter's first project. For example,
                ' id_prj = 0 with a project list holding 7 uses whatever getFirstID returns,
                ' typically 7.
                If id_prj <= 0 Then
                    id_prj = F.ProjectIDList.getFirstID
                End If


                BaseDB.getDocProjPropFromTbl(tmp, DA, id_prj)

                ' The temp table is dropped only after all three reads, because each read uses it.
                Administrative.DropTempTable(tmp)
            End If

        End Sub
        ''' <summary>
        ''' Loads projects in the given state from tmp, then reruns the filter once per project with
        ''' the project list narrowed to that single project. A project whose narrowed run yields no
        ''' id_doc rows is queued for removal when ShowEmptyProjects is False.
        ''' </summary>
        Private Shared Sub GetProjectFilteredByQuery(ByVal tmp As String, ByVal F As DBFilter, ByRef PA As I_PrjArray, ByVal ProjState As PROJECT_STATE, ByVal ShowEmptyProjects As Boolean)
            Dim ProjectList2Remove As Collection = New Collection
            Dim sql As New Filter.SQLFactory
            BaseDB.getProjWithState(tmp, PA, ProjState, ShowEmptyProjects)
            For Each p As I_Project In PA
                Dim sql2 As New Filter.SQLFactory
                Dim f2 As DBFilter = F.Clone()
                f2.ProjectIDList.Clear()
                f2.ProjectIDList.Add(p.Id_prj)
                Dim tmp2 As String = ""
                tmp2 = sql2.ProcessFilter(f2)
                Dim resColl As New Collection
                BaseDB.ReadTMPTable(resColl, "id_doc", tmp2)
                ' Each per-project run creates its own temp table, so it is dropped inside the
                ' loop rather than once at the end.
                Administrative.DropTempTable(tmp2)
                If resColl.Count = 0 And Not ShowEmptyProjects Then ProjectList2Remove.Add(p.Id_prj)
            Next
            ' Deletion waits until the enumeration of PA has finished, since removing items while
            ' iterating the same array would disturb the For Each.
            For Each i As Integer In ProjectList2Remove
                PA.Delete(i)
            Next
        End Sub
        Public Shared Sub getDocProjPropFromTbl(ByVal tmp As String, ByVal DA As I_SMAPDocArray, ByVal ID_prj As Integer)
            BaseDB.getDocProjPropFromTbl(tmp, DA, ID_prj)
        End Sub

        ''' <summary>
        ''' Projects must be loaded before their property values, because the values are read into
        ''' the projects already in PA.
        ''' </summary>
        Public Shared Sub GetAllProjects(ByVal PA As I_PrjArray)
            BaseDB.GetAllProjects(PA)
            BaseDB.ReadAllProjectPropVals(PA)
        End Sub
        Public Shared Function IsPropValUniquePROJ(ByVal id As Integer, ByVal id_prj As Integer, ByVal value As String) As Boolean
            Return BaseDB.IsPropValUniquePROJ(id, id_prj, value)
        End Function
        Public Shared Function IsPropValUniquePROC(ByVal dic As Integer, ByVal id As Integer, ByVal id_prj As Integer, ByVal value As String) As Boolean
            Return BaseDB.IsPropValUniquePROC(dic, id, id_prj, value)
        End Function

        Public Shared Function GetProjID(ByVal aguid As String) As Integer
            Return BaseDB.GetProjID(aguid)
        End Function


        Public Shared Sub RemoveDocFromProject(ByVal id_doc As Integer, ByVal id_prj As Integer)

            BaseDB.RemoveDocFromProject(id_doc, id_prj)
        End Sub

        ''' <summary>
        ''' The event fires after the database removal, so handlers see the project already gone.
        ''' </summary>
        Public Shared Sub RemoveProject(ByVal id_prj As Integer)
            BaseDB.RemoveProject(id_prj)
            RaiseEvent ProjectRemoved(id_prj)
        End Sub

        Public Shared Function IsDocInProject(ByVal id_doc As Integer, ByVal id_proj As Integer) As Boolean
            Return BaseDB.IsDocInProject(id_doc, id_proj)
        End Function


    End Class
End Namespace
