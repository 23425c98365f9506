' Three database-specific clients store and look up GUID strings for category branches,
' characteristics, property names and document paths, each inheriting query helpers and connection
' fields from GuidDBClient (Access through mssqlguiddbclient). Connect builds the provider's
' connection, command and adapter into the shared conn, cmd and Adapt fields, opens the connection
' and binds the command, after which GetFirstRC, ExecQuery and ExecCmd run SQL text built with
' String.Format. Set methods find a row id by GUID, insert the row when it is absent, select again
' to get the generated id, then add a language-specific row. Names, branches and paths go through
' ResolveStr and GUIDs through EscapeLiteral before being placed inside quoted literals.
Option Explicit On

Imports AlleVia.SMAP.Base
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.IO
Imports MySql.Data.MySqlClient



Imports AlleVia.SMAP.Base.DB
Imports AlleVia.Common
Namespace Global.AlleVia.SMAP.GUIDS
  ''' <summary>
  ''' MySQL client: escapes backslashes as well as quotes, and rejects non-Latin languages in the
  ''' language-dependent getters and setters.
  ''' </summary>
  Public Class mysqlguiddbclient
    Inherits GuidDBClient
    Public Overrides ReadOnly Property Type() As Base.GUID_DB
      Get
        Return Base.GUID_DB.MySQL
      End Get
    End Property
    ''' <summary>
    ''' Backslashes are doubled, then single quotes are doubled, so C:\a'b becomes C:\\a''b; a
    ''' Nothing input is returned as Nothing.
    ''' </summary>
    Private Shared Function EscapeLiteral(ByVal s As String) As String
      If s Is Nothing Then
        Return s
      End If
      Return s.Replace("\", "\\").Replace("'", "''")
    End Function
    ''' <summary>
    ''' MySQL needs no port or service id, so the base receives empty strings for those two slots.
    ''' </summary>
    Sub New(ByVal serv As String, ByVal dbname As String, ByVal auser As String, ByVal apwd As String)
      MyBase.New(serv, dbname, auser, apwd, "", "")
    End Sub
    ''' <summary>
    ''' Each call replaces the inherited conn, cmd and Adapt objects; the connection is opened
    ''' before cmd is bound to it, and the string turns SSL off with SslMode=None.
    ''' </summary>
    Protected Overrides Sub Connect()
      conn = New MySqlConnection
      cmd = New MySqlCommand
      Adapt = New MySqlDataAdapter
      Dim CN As String = "database=" & DBName & ";data source=" & Server & ";user id=" & User & ";password=" & PWD & ";SslMode=None"
      conn.ConnectionString = CN
      conn.Open()
      cmd.Connection = conn
    End Sub


    Public Overrides Function GetCatGUID(ByVal branch As String, ByVal lang As Integer) As String
      ' Non-Latin languages raise NotSupportedException here, whereas SetCategory and SetChar
      ' return -1 for the same languages.
      If Not Base.LocalLRS.IsLangLatin(CType(lang, Language)) Then
        Throw New NotSupportedException
      End If
      branch = ResolveStr(branch)
      ' Category and lngcat are joined on id_cat, and GetFirstRC(sqlcmd, 0) reads column 0 of the
      ' first returned row, so when several categories share a branch, the first row decides the
      ' result.
      Dim sqlcmd As String = "select catguid from category cat, lngcat l "
      sqlcmd &= "where(cat.id_cat = l.id_cat) "
      sqlcmd &= "and l.branch = '{0}' "
      sqlcmd &= "and l.id_lang={1} "
      sqlcmd = String.Format(sqlcmd, branch, lang)
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    ''' <summary>
    ''' A characteristic GUID matches only when name, SMAP type, language and unit class all equal
    ''' the stored lngprop row.
    ''' </summary>
    Public Overrides Function GetCharGUID(ByVal propname As String, ByVal smaptype As Integer, ByVal lang As Integer, ByVal unitclass As Integer) As String
      If Not Base.LocalLRS.IsLangLatin(CType(lang, Language)) Then
        Throw New NotSupportedException
      End If

      propname = ResolveStr(propname)
      Dim sqlcmd As String = "select propguid from property p, lngprop l "
      sqlcmd &= "where(p.id_prop = l.id_prop) "
      sqlcmd &= "and l.name='{0}' "
      sqlcmd &= "and l.smap_type={1} "
      sqlcmd &= "and l.id_lang={2} "
      sqlcmd &= "and l.unitclass={3}"
      sqlcmd = String.Format(sqlcmd, propname, smaptype, lang, unitclass)
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    ''' <summary>
    ''' Property GUIDs have no language key, so no Latin check is made; the PROP_CLASS enum is
    ''' written as its integer value.
    ''' </summary>
    Public Overrides Function GetPropGUID(ByVal propName As String, ByVal smap_type As Common.Streams.PROP_CLASS) As String
      propName = ResolveStr(propName)
      Dim sqlcmd As String = "select aguid from propguid "
      sqlcmd &= "where name='{0}' AND smap_type={1}"
      sqlcmd = String.Format(sqlcmd, propName, CType(smap_type, Integer))
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    Public Overrides Function GetDocGUID(ByVal path As String) As String
      path = ResolveStr(path)
      Dim sqlcmd As String = String.Format("select aguid from docguid where filepath='{0}'", path)
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    ''' <summary>
    ''' Returns the category id, or -1 for a non-Latin language or when creating the category fails;
    ''' an existing category of the same GUID and version is reused without touching its links.
    ''' </summary>
    Public Overrides Function SetCategory(ByVal guidprops() As String, ByVal branch As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal version As Integer) As Integer
      If Not Base.LocalLRS.IsLangLatin(lang) Then
        Return -1
      End If
      branch = ResolveStr(branch)
      aguid = EscapeLiteral(aguid)
      Dim id_cat As Integer
      Try
        ' Any exception from the lookup is treated as "not found" and leads to creating the
        ' category.
        id_cat = CType(GetFirstRC(String.Format("select id_cat from category where catguid='{0}' and version = {1}", aguid, version), 0), Integer)
      Catch
        id_cat = -1
      End Try
      If id_cat = -1 Then
        ' The id is not taken from the insert; it is read back by the same GUID and version pair
        ' just written.
        ExecQuery(String.Format("insert into category(catguid,version) values ('{0}', {1})", aguid, version))
        Try
          id_cat = CType(GetFirstRC(String.Format("select id_cat from category where catguid='{0}' and version = {1}", aguid, version), 0), Integer)
          Dim sqlcmd As String
          Dim I As Integer
          ' Each entry of guidprops is turned into a property id by GetCharID and linked in
          ' cat_prop; an empty array adds no links, and a Nothing array throws inside the Try,
          ' which triggers the cleanup below.
          For I = 0 To guidprops.Length - 1
            sqlcmd = "insert into cat_prop(id_cat, id_prop)   values({0}, {1} )"
            sqlcmd = String.Format(sqlcmd, id_cat, GetCharID(guidprops(I)))
            ExecQuery(sqlcmd)
          Next

        Catch
          ' The partly written category and its links are removed, so a later call creates them
          ' again. The method returns -1 and writes no lngcat row.
          ExecQuery(String.Format("delete from cat_prop where id_cat={0}", id_cat))
          ExecQuery(String.Format("delete from category where catguid='{0}' and version = {1}", aguid, version))
          Return -1
        End Try
      End If
      ' This lngcat insert runs for both new and existing categories, so each successful call adds
      ' one branch-and-language row.
      Dim query As String
      query = "insert into lngcat(id_cat, branch,  id_lang)"
      query &= String.Format("values ({0}, '{1}',  {2})", id_cat, branch, CInt(lang))
      ExecQuery(query)
      Return id_cat
    End Function

    ''' <summary>
    ''' Finds the document by GUID; a new document is inserted under id_cat, while an existing one
    ''' is moved to id_cat; returns id_doc, or -1 if the new row cannot be read back.
    ''' </summary>
    Public Overrides Function SetPart(ByVal id_cat As Integer, ByVal aguid As String) As Integer
      Dim id_doc As Integer
      aguid = EscapeLiteral(aguid)
      Try
        id_doc = CType(GetFirstRC(String.Format("select id_doc from document where docguid='{0}'", aguid), 0), Integer)
      Catch
        id_doc = -1
      End Try
      If id_doc = -1 Then
        ExecQuery(String.Format("insert into document(id_cat, docguid) values ({0}, '{1}')", id_cat, aguid))
        Try
          id_doc = CType(GetFirstRC(String.Format("select id_doc from document where docguid='{0}'", aguid), 0), Integer)
        Catch
          Return -1
        End Try
      Else
        ' The format arguments are listed id_doc then id_cat, so {1} is the category and {0} the
        ' document.
        ExecQuery(String.Format("update document set id_cat={1} where id_doc={0}", id_doc, id_cat))
      End If
      Return id_doc
    End Function

    ''' <summary>
    ''' Returns the property id, or -1 for a non-Latin language or when the inserted property cannot
    ''' be read back.
    ''' </summary>
    Public Overrides Function SetChar(ByVal name As String, ByVal lang As Common.Language, _
     ByVal aguid As String, ByVal unitcls As Common.Streams.UNIT_CLASS, ByVal propcls As Common.Streams.PROP_CLASS) _
     As Integer
      If Not Base.LocalLRS.IsLangLatin(lang) Then
        Return -1
      End If
      name = ResolveStr(name)
      aguid = EscapeLiteral(aguid)
      Dim id_prop As Integer
      Try
        id_prop = CType(GetFirstRC(String.Format("select id_prop from property where propguid='{0}' ", aguid), 0), Integer)
      Catch
        id_prop = -1
      End Try
      If id_prop = -1 Then
        ' The property row holds only the GUID; name, language, type and unit class go to lngprop
        ' below.
        ExecQuery(String.Format("insert into property(propguid) values ('{0}')", aguid))
        Try
          id_prop = CType(GetFirstRC(String.Format("select id_prop from property where propguid='{0}'", aguid), 0), Integer)
        Catch
          Return -1
        End Try
      End If
      Dim query As String
      ' A lngprop row is added on every call, also when the property already existed, giving one
      ' name entry per call.
      query = "insert into lngprop(name, id_lang, id_prop, smap_type, unitclass ) "
      query &= String.Format("values ('{0}', {1}, {2},{3},{4})", name, CInt(lang), id_prop, CInt(propcls), CInt(unitcls))
      ExecQuery(query)
      Return id_prop
    End Function

    ''' <summary>
    ''' Writes a name-to-GUID pair without checking for an existing one and always returns -1.
    ''' </summary>
    Public Overrides Function SetProp(ByVal Name As String, ByVal smap_type As Streams.PROP_CLASS, ByVal aGUID As String) As Integer
      Name = ResolveStr(Name)
      Dim query As String
      query = "insert into propguid(aguid, name, smap_type) "
      query &= String.Format("values ('{0}', '{1}', {2})", EscapeLiteral(aGUID), Name, CInt(smap_type))
      ExecQuery(query)
      Return -1
    End Function

    ''' <summary>
    ''' Stores a path-to-GUID pair without a duplicate check and always returns -1.
    ''' </summary>
    Public Overrides Function SetDoc(ByVal path As String, ByVal aGUID As String) As Integer
      path = ResolveStr(path)
      Dim query As String
      query = "insert into docguid(aguid, filepath) "
      query &= String.Format("values ('{0}', '{1}')", EscapeLiteral(aGUID), path)
      ExecQuery(query)
      Return -1
    End Function
    ''' <summary>
    ''' The base result then has each backslash doubled, so a base result of a\b becomes a\\b,
    ''' matching MySQL string-literal escaping.
    ''' </summary>
    Protected Overrides Function ResolveStr(ByVal s As String) As String
      Return MyBase.ResolveStr(s).Replace("\", "\\")
    End Function
    ''' <summary>
    ''' Table and column names come from the inherited PropGUID, PropTable and cpTable members;
    ''' returns Nothing if no table comes back, an empty array if no rows match, otherwise one GUID
    ''' per linked property.
    ''' </summary>
    Public Overrides Function GetCatChars(ByVal id_cat As Integer) As String()
      Dim query As String
      query = "select prop.{0} from {1} prop, {2} cp "
      query &= " where cp.id_prop=prop.id_prop and  cp.id_cat={3} "
      query = String.Format(query, PropGUID, PropTable, cpTable, id_cat)
      ' The shared DataSet d is reset first so that Tables(0) holds this query's result and not an
      ' earlier one.
      d.Reset()
      ExecCmd(query, d)
      If d.Tables.Count < 1 Then
        Return Nothing
      End If
      If d.Tables(0).Rows.Count < 1 Then
        Return New String() {}
      End If
      Dim res(d.Tables(0).Rows.Count - 1) As String
      Dim I As Integer
      For I = 0 To d.Tables(0).Rows.Count - 1
        res(I) = CType(d.Tables(0).Rows(I)(0), String)
      Next
      Return res
    End Function

    ''' <summary>
    ''' Reads the version text from dbprops and parses it with System.Version, so "7.1" gives 7.1;
    ''' any failure, such as a missing row or unparsable text, yields 6.0.
    ''' </summary>
    Public Overrides ReadOnly Property DBVersion() As Version
      Get
        Try
          Dim q As String = "select value from dbprops where propname='dbversion'"
          Dim ver As String = CType(GetFirstRC(q, 0), String)
          Return New Version(ver)
        Catch ex As Exception
          Return New Version(6, 0)
        End Try
      End Get
    End Property
  End Class
  ''' <summary>
  ''' Access client: reuses the mssqlguiddbclient behaviour but connects through OLE DB, passing the
  ''' database file path as DBName and blanks for server, user and password.
  ''' </summary>
  Public Class accessguiddbclient
    Inherits mssqlguiddbclient

    Sub New(ByVal dbpath As String)
      MyBase.New("", dbpath, "", "")
    End Sub
    ''' <summary>
    ''' The connection string comes from Executive.Access.Getaccessconnstr, which receives the file
    ''' path held in DBName.
    ''' </summary>
    Protected Overrides Sub Connect()
      conn = New OleDbConnection
      cmd = New OleDbCommand
      Adapt = New OleDbDataAdapter
      Dim CN As String = Executive.Access.Getaccessconnstr(DBName)
      conn.ConnectionString = CN
      conn.Open()
      cmd.Connection = conn
    End Sub
    Public Overrides ReadOnly Property Type() As Base.GUID_DB
      Get
        Return Base.GUID_DB.ACCESS97
      End Get
    End Property
    ''' <summary>
    ''' Only single quotes are doubled, so O'Neil becomes O''Neil; backslashes stay unchanged.
    ''' </summary>
    Private Shared Function EscapeLiteral(ByVal s As String) As String
      If s Is Nothing Then
        Return s
      End If
      Return s.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Unlike the MySQL and Oracle versions, no language check is made and no cleanup runs on
    ''' failure; -1 is returned only when the new category cannot be read back.
    ''' </summary>
    Public Overrides Function SetCategory(ByVal guidprops() As String, ByVal branch As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal version As Integer) As Integer
      Dim id_cat As Integer
      Dim query As String = ""
      branch = ResolveStr(branch)
      aguid = EscapeLiteral(aguid)
      Try
        id_cat = CType(GetFirstRC(String.Format("select id_cat from category where catguid='{0}' and version={1}", aguid, version), 0), Integer)
      Catch
        id_cat = -1
      End Try
      If id_cat = -1 Then
        ExecQuery(String.Format("insert into category(catguid,version) values ('{0}', {1})", aguid, version))
        Try
          id_cat = CType(GetFirstRC(String.Format("select id_cat from category where catguid='{0}' and version = {1}", aguid, version), 0), Integer)
        Catch
          Return -1
        End Try
      End If
      Dim I As Integer
      ' Links are inserted on every call, including when the category already existed, so a
      ' repeated call adds the same cat_prop pairs again.
      For I = 0 To guidprops.Length - 1
        query = "insert into cat_prop(id_cat, id_prop)   values({0}, {1} )"
        query = String.Format(query, id_cat, GetCharID(guidprops(I)))
        ExecQuery(query)
      Next
      query = "insert into lngcat(id_cat, branch,  id_lang)"
      query &= String.Format(" values ({0}, '{1}',  {2})", id_cat, branch, CInt(lang))
      ExecQuery(query)
      Return id_cat
    End Function

    ''' <summary>
    ''' Same logic as the MySQL SetPart: reuse and move an existing document, or insert it and read
    ''' back the id.
    ''' </summary>
    Public Overrides Function SetPart(ByVal id_cat As Integer, ByVal aguid As String) As Integer
      Dim id_doc As Integer
      aguid = EscapeLiteral(aguid)
      Try
        id_doc = CType(GetFirstRC(String.Format("select id_doc from document where docguid='{0}'", aguid), 0), Integer)
      Catch
        id_doc = -1
      End Try
      If id_doc = -1 Then
        ExecQuery(String.Format("insert into document(id_cat, docguid) values ({0}, '{1}')", id_cat, aguid))
        Try
          id_doc = CType(GetFirstRC(String.Format("select id_doc from document where docguid='{0}'", aguid), 0), Integer)
        Catch
          Return -1
        End Try
      Else
        ExecQuery(String.Format("update document set id_cat={1} where id_doc={0}", id_doc, id_cat))
      End If
      Return id_doc
    End Function

    ''' <summary>
    ''' No Latin check here; a lngprop row is added for any language, using the id of an existing or
    ''' newly created property.
    ''' </summary>
    Public Overrides Function SetChar(ByVal name As String, ByVal lang As Common.Language, _
       ByVal aguid As String, ByVal unitcls As Common.Streams.UNIT_CLASS, ByVal propcls As Common.Streams.PROP_CLASS) _
       As Integer
      name = ResolveStr(name)
      aguid = EscapeLiteral(aguid)
      Dim id_prop As Integer
      Try
        id_prop = CType(GetFirstRC(String.Format("select id_prop from property where propguid='{0}' ", aguid), 0), Integer)
      Catch
        id_prop = -1
      End Try
      If id_prop = -1 Then
        ExecQuery(String.Format("insert into property(propguid) values ('{0}')", aguid))
        Try
          id_prop = CType(GetFirstRC(String.Format("select id_prop from property where propguid='{0}'", aguid), 0), Integer)
        Catch
          Return -1
        End Try
      End If
      Dim query As String
      query = "insert into lngprop(name, id_lang, id_prop, smap_type, unitclass ) "
      query &= String.Format("values ('{0}', {1}, {2}, {3}, {4})", name, CInt(lang), id_prop, CInt(propcls), CInt(unitcls))
      ExecQuery(query)
      Return id_prop
    End Function

    Public Overrides Function SetProp(ByVal Name As String, ByVal smap_type As Common.Streams.PROP_CLASS, ByVal aGUID As String) As Integer
      Name = ResolveStr(Name)
      Dim query As String
      query = "insert into propguid(aguid, name, smap_type) "
      ' The enum is converted with CType to Integer, which gives the same value as CInt.
      query &= String.Format("values ('{0}', '{1}', {2})", EscapeLiteral(aGUID), Name, CType(smap_type, Integer))
      ExecQuery(query)
      Return -1
    End Function

    Public Overrides Function SetDoc(ByVal path As String, ByVal aGUID As String) As Integer
      path = ResolveStr(path)
      Dim query As String
      query = "insert into docguid(aguid, filepath) "
      query &= String.Format("values ('{0}', '{1}')", EscapeLiteral(aGUID), path)
      ExecQuery(query)
      Return -1
    End Function

    ''' <summary>
    ''' A subquery on lngcat replaces the join used by MySQL; with several matches, the first row
    ''' GetFirstRC reads is returned.
    ''' </summary>
    Public Overrides Function GetCatGUID(ByVal branch As String, ByVal lang As Integer) As String
      branch = ResolveStr(branch)
      Dim sqlcmd As String = String.Format("select catguid from category where id_cat in (select id_cat from lngcat where branch='{0}' and id_lang={1})", branch, lang)
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    Public Overrides Function GetCharGUID(ByVal propname As String, ByVal smaptype As Integer, ByVal lang As Integer, ByVal unitclass As Integer) As String
      propname = ResolveStr(propname)
      ' The four lngprop keys filter the subquery, and the outer query returns the first matching
      ' property GUID.
      Dim sqlcmd As String = String.Format("select propguid from property where id_prop in (select id_prop from lngprop where name='{0}' and smap_type={1} and id_lang={2} and unitclass={3})", propname, smaptype, lang, unitclass)
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    Public Overrides Function GetPropGUID(ByVal propName As String, ByVal smap_type As Common.Streams.PROP_CLASS) As String
      propName = ResolveStr(propName)
      Dim sqlcmd As String = String.Format("select aguid from propguid where name='{0}' AND smap_type={1}", propName, CType(smap_type, Integer))
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    Public Overrides Function GetDocGUID(ByVal path As String) As String
      path = ResolveStr(path)
      Dim sqlcmd As String = String.Format("select aguid from docguid where filepath='{0}'", path)
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function
  End Class
  ''' <summary>
  ''' Oracle client: connects with a TCP descriptor and writes name, branch and path literals with
  ''' the N prefix so they are sent as national-character strings.
  ''' </summary>
  Public Class oracleguiddbclient
    Inherits GuidDBClient

    Public Overrides ReadOnly Property Type() As Base.GUID_DB
      Get
        Return Base.GUID_DB.ORACLE8I
      End Get
    End Property
    Private Shared Function EscapeLiteral(ByVal s As String) As String
      If s Is Nothing Then
        Return s
      End If
      Return s.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Port and service id are passed to the base, which exposes them as Port and SID for Connect.
    ''' </summary>
    Sub New(ByVal serv As String, ByVal port As String, ByVal sid As String, ByVal dbname As String, _
     ByVal auser As String, ByVal apwd As String)
      MyBase.New(serv, dbname, auser, apwd, port, sid)
    End Sub

    ''' <summary>
    ''' The command and adapter are the project's ORASmapCommand and ORASmapDataAdapter types; the
    ''' user id in the string is taken from DBName, not from User.
    ''' </summary>
    Protected Overrides Sub Connect()
      conn = New OracleConnection
      cmd = New Base.DB.Executive.ORASmapCommand
      Adapt = New Base.DB.Executive.ORASmapDataAdapter
      ' The host, port and service name are taken from Server, Port and SID; pooling is turned on
      ' and Unicode is set to True.
      Dim CN As String = "Data Source=(DESCRIPTION=" _
      & "(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=" & Server & ")(PORT=" & Port & ")))" _
      & "(CONNECT_DATA=(SERVER=DEDICATED)(SERVICE_NAME=" & SID & ")));User Id=" & DBName _
      & ";Password=" & PWD & ";Unicode=True;Pooling=true;"
      conn.ConnectionString = CN
      conn.Open()
      cmd.Connection = conn
    End Sub

    ''' <summary>
    ''' Only the branch literal carries the N prefix; numeric keys are inserted as plain numbers.
    ''' </summary>
    Public Overrides Function GetCatGUID(ByVal branch As String, ByVal lang As Integer) As String
      branch = ResolveStr(branch)
      Dim sqlcmd As String = String.Format("select catguid from category where id_cat in (select id_cat from lngcat where branch=N'{0}' and id_lang={1})", branch, lang)
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    Public Overrides Function GetCharGUID(ByVal propname As String, ByVal smaptype As Integer, ByVal lang As Integer, ByVal unitclass As Integer) As String
      propname = ResolveStr(propname)
      Dim sqlcmd As String = String.Format("select propguid from property where id_prop in (select id_prop from lngprop where name=N'{0}' and smap_type={1} and id_lang={2} and unitclass={3})", propname, smaptype, lang, unitclass)
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    Public Overrides Function GetPropGUID(ByVal propName As String, ByVal smap_type As Common.Streams.PROP_CLASS) As String
      propName = ResolveStr(propName)
      Dim sqlcmd As String = String.Format("select aguid from propguid where name=N'{0}' AND smap_type={1}", propName, CInt(smap_type))
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    Public Overrides Function GetDocGUID(ByVal path As String) As String
      path = ResolveStr(path)
      Dim sqlcmd As String = String.Format("select aguid from docguid where filepath=N'{0}'", path)
      Return CType(GetFirstRC(sqlcmd, 0), String)
    End Function

    ''' <summary>
    ''' Follows the MySQL flow, including removing the partly written category and its links on
    ''' failure, but accepts any language.
    ''' </summary>
    Public Overrides Function SetCategory(ByVal guidprops() As String, ByVal branch As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal version As Integer) As Integer
      branch = ResolveStr(branch)
      aguid = EscapeLiteral(aguid)
      Dim id_cat As Integer
      Try
        id_cat = CType(GetFirstRC(String.Format("select id_cat from category where catguid='{0}' and version = {1}", aguid, version), 0), Integer)
      Catch
        id_cat = -1
      End Try
      If id_cat = -1 Then
        ExecQuery(String.Format("insert into category(catguid,version) values ('{0}', {1})", aguid, version))
        Try
          id_cat = CType(GetFirstRC(String.Format("select id_cat from category where catguid='{0}' and version = {1}", aguid, version), 0), Integer)
          Dim query As String
          Dim I As Integer
          For I = 0 To guidprops.Length - 1
            query = "insert into cat_prop(id_cat, id_prop)   values({0}, {1} )"
            query = String.Format(query, id_cat, GetCharID(guidprops(I)))
            ExecQuery(query)
          Next
        Catch
          ' Removing the links before the category row clears rows that still refer to id_cat.
          ExecQuery(String.Format("delete from cat_prop where id_cat={0}", id_cat))
          ExecQuery(String.Format("delete from category where catguid='{0}' and version = {1}", aguid, version))
          Return -1
        End Try
      End If
      Dim sqlcmd As String
      sqlcmd = "insert into lngcat(id_cat, branch,  id_lang)"
      ' The branch is written with the N prefix, matching the N'...' form that GetCatGUID uses
      ' when it reads the branch.
      sqlcmd &= String.Format("values ({0}, N'{1}',  {2})", id_cat, branch, CInt(lang))
      ExecQuery(sqlcmd)
      Return id_cat
    End Function

    Public Overrides Function SetPart(ByVal id_cat As Integer, ByVal aguid As String) As Integer
      Dim id_doc As Integer
      ' GUIDs are escaped but are written without the N prefix, as plain string literals.
      aguid = EscapeLiteral(aguid)
      Try
        id_doc = CType(GetFirstRC(String.Format("select id_doc from document where docguid='{0}'", aguid), 0), Integer)
      Catch
        id_doc = -1
      End Try
      If id_doc = -1 Then
        ExecQuery(String.Format("insert into document(id_cat, docguid) values ({0}, '{1}')", id_cat, aguid))
        Try
          id_doc = CType(GetFirstRC(String.Format("select id_doc from document where docguid='{0}'", aguid), 0), Integer)
        Catch
          Return -1
        End Try
      Else
        ExecQuery(String.Format("update document set id_cat={1} where id_doc={0}", id_doc, id_cat))
      End If
      Return id_doc
    End Function

    Public Overrides Function SetChar(ByVal name As String, ByVal lang As Common.Language, _
       ByVal aguid As String, ByVal unitcls As Common.Streams.UNIT_CLASS, ByVal propcls As Common.Streams.PROP_CLASS) _
       As Integer
      name = ResolveStr(name)
      aguid = EscapeLiteral(aguid)
      Dim id_prop As Integer
      Try
        id_prop = CType(GetFirstRC(String.Format("select id_prop from property where propguid='{0}' ", aguid), 0), Integer)
      Catch
        id_prop = -1
      End Try
      If id_prop = -1 Then
        ExecQuery(String.Format("insert into property(propguid) values ('{0}')", aguid))
        Try
          id_prop = CType(GetFirstRC(String.Format("select id_prop from property where propguid='{0}'", aguid), 0), Integer)
        Catch
          Return -1
        End Try
      End If
      Dim query As String
      query = "insert into lngprop(name, id_lang, id_prop, smap_type, unitclass ) "
      ' The name takes the N prefix so that GetCharGUID, which compares with N'...', finds the
      ' row.
      query &= String.Format("values (N'{0}', {1}, {2},{3},{4})", name, CInt(lang), id_prop, CInt(propcls), CInt(unitcls))
      ExecQuery(query)
      Return id_prop
    End Function

    Public Overrides Function SetProp(ByVal Name As String, ByVal smap_type As Common.Streams.PROP_CLASS, ByVal aGUID As String) As Integer
      Name = ResolveStr(Name)
      Dim query As String
      query = "insert into propguid(aguid, name,smap_type) "
      ' The name literal carries the N prefix while the GUID stays a plain literal; the method
      ' always returns -1.
      query &= String.Format("values ('{0}', N'{1}',{2})", EscapeLiteral(aGUID), Name, CType(smap_type, Integer))
      ExecQuery(query)
      Return -1
    End Function

    Public Overrides Function SetDoc(ByVal path As String, ByVal aGUID As String) As Integer
      path = ResolveStr(path)
      Dim query As String
      query = "insert into docguid(aguid, filepath) "
      ' The path is written with the N prefix, matching the filepath comparison in GetDocGUID.
      query &= String.Format("values ('{0}', N'{1}')", EscapeLiteral(aGUID), path)
      ExecQuery(query)
      Return -1
    End Function
    ''' <summary>
    ''' Same rule as the MySQL client: a parsed dbprops value, or 6.0 when reading or parsing fails.
    ''' </summary>
    Public Overrides ReadOnly Property DBVersion() As Version
      Get
        Try
          Dim q As String = "select value from dbprops where propname='dbversion'"
          Dim ver As String = CType(GetFirstRC(q, 0), String)
          Return New Version(ver)
        Catch ex As Exception
          Return New Version(6, 0)
        End Try
      End Get
    End Property
  End Class
End Namespace
