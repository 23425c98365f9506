''' <summary>
''' The names (aliases) users give to the versions of a category, kept per category GUID and version
''' in CatVerAlias.xml in the standard folder. A version without an alias shows as "Version 5.50".
''' Changes are written by AcceptChanges and dropped by RejectChanges.
''' </summary>
Public Class CatVerAlias
    Private Shared m_ds As DataSet

    Public Shared ReadOnly Property LR_VERSION As String
        Get
            Return LocalLRS.GetStr("strVersion", "Version")
        End Get
    End Property

    Private Shared ReadOnly Property FilePath As String
        Get
            Return FileServer.BuildPath(Settings.StandardFoldersAll(0), "CatVerAlias.xml")
        End Get
    End Property

    Private Shared ReadOnly Property Table As DataTable
        Get
            If m_ds Is Nothing Then
                m_ds = New DataSet("CatVerAliasSet")
                Dim t As DataTable = m_ds.Tables.Add("Alias")
                t.Columns.Add("guid", GetType(String))
                t.Columns.Add("ver", GetType(Integer))
                t.Columns.Add("alias", GetType(String))
                t.PrimaryKey = {t.Columns("guid"), t.Columns("ver")}
                If FileServer.FileExists(FilePath) Then FileServer.ReadXML(m_ds, FilePath)
                m_ds.AcceptChanges()
            End If
            Return m_ds.Tables("Alias")
        End Get
    End Property

    ''' <summary>
    ''' The alias of the version; without one "Version 5.50" (bPrefix) or "5.50".
    ''' </summary>
    Public Shared Function GetVersionNodeText(ByVal guid As String, ByVal ver As Integer, Optional ByVal bPrefix As Boolean = True) As String
        Dim r As DataRow = Table.Rows.Find(New Object() {guid, ver})
        If r IsNot Nothing Then Return CStr(r("alias"))
        Dim s As String = New AlleVia.Common.SmapVersion(ver).ToString
        Return If(bPrefix, LR_VERSION & " " & s, s)
    End Function

    Public Shared Function GetVersionNodeText(ByVal guid As String, ByVal ver As String, ByVal bPrefix As Boolean) As String
        Return GetVersionNodeText(guid, If(String.IsNullOrEmpty(ver), -1, New AlleVia.Common.SmapVersion(ver).ToInteger), bPrefix)
    End Function

    ''' <summary>
    ''' The aliases of the category: alias to version.
    ''' </summary>
    Public Shared Function GetCategoryAliases(ByVal guid As String) As Hashtable
        Dim ht As New Hashtable
        For Each r As DataRow In Table.Select(String.Format("guid = '{0}'", guid.Replace("'", "''")))
            ht(CStr(r("alias"))) = CInt(r("ver"))
        Next
        Return ht
    End Function

    ''' <summary>
    ''' False for a blank alias or one another version of the category already has.
    ''' </summary>
    Public Shared Function IsValidAlias(ByVal [alias] As String, ByVal guid As String, ByVal ver As Integer) As Boolean
        If [alias] Is Nothing OrElse [alias].Trim.Length = 0 Then Return False
        Dim ht As Hashtable = GetCategoryAliases(guid)
        For Each k As String In ht.Keys
            If String.Equals(k, [alias].Trim, StringComparison.InvariantCultureIgnoreCase) AndAlso CInt(ht(k)) <> ver Then Return False
        Next
        Return True
    End Function

    Public Shared Sub SetAlias(ByVal [alias] As String, ByVal guid As String, ByVal ver As Integer)
        Dim r As DataRow = Table.Rows.Find(New Object() {guid, ver})
        If r Is Nothing Then
            Table.Rows.Add(guid, ver, [alias].Trim)
        Else
            r("alias") = [alias].Trim
        End If
    End Sub

    Public Shared Sub RemoveAlias(ByVal guid As String, ByVal ver As Integer)
        Dim r As DataRow = Table.Rows.Find(New Object() {guid, ver})
        If r IsNot Nothing Then r.Delete()
    End Sub

    ''' <summary>
    ''' Writes the aliases to CatVerAlias.xml.
    ''' </summary>
    Public Shared Sub AcceptChanges()
        If m_ds Is Nothing Then Return
        m_ds.AcceptChanges()
        FileServer.WriteXML(m_ds, FilePath)
    End Sub

    Public Shared Sub RejectChanges()
        If m_ds IsNot Nothing Then m_ds.RejectChanges()
    End Sub
End Class
