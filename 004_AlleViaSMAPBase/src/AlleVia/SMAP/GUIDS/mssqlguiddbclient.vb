Imports AlleVia.SMAP.Base
Imports System.Data.SqlClient
Imports System.Security
Imports AlleVia.Common.Streams

Namespace Global.AlleVia.SMAP.GUIDS
Partial Public Class mssqlguiddbclient
    Inherits GuidDBClient
    ''' <summary>
    ''' Always reports GUID_DB.MSSQL, so callers that branch on the client's database kind take the
    ''' SQL Server path for this class.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As GUID_DB
        Get
            Return GUID_DB.MSSQL
        End Get
    End Property

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="serv">The server name.</param>
    ''' <param name="dbname">The twindbpguid database name.</param>
    ''' <param name="auser">The connection user login name.</param>
    ''' <param name="apwd">The connection user login password.</param>
    Public Sub New(ByVal serv As String, ByVal dbname As String, _
                        ByVal auser As String, ByVal apwd As String)
        ' The four values go to the base class, and Connect later reads the server and database
        ' back through Server and DBName.
        MyBase.New(serv, dbname, auser, apwd)
    End Sub

#Region " Class Methods "

    ''' <summary>
    ''' Helper method for connecting to a specified database instance with the given user login. 
    ''' </summary>
    ''' <param name="server">The twindbpguid server.</param>
    ''' <param name="fullDbName">The full db name.</param>
    ''' <param name="user">The user login id.</param>
    ''' <param name="pwd">The user login password.</param>
    ''' <param name="timeout">The timeout. Default value is 0.</param>
    ''' <remarks>this function throws an exception if the connection
    ''' has failed.</remarks>
    Protected Sub Connect2(ByVal server As String, ByVal fullDbName As String, _
                                     ByVal user As String, ByVal pwd As String, _
                                     Optional ByVal timeout As Integer = 0)
        ' conn, cmd and Adapt are shared fields that the query methods use. Each call replaces all
        ' three, so objects from an earlier connection are dropped rather than reused.
        conn = New SqlConnection
        cmd = New SqlCommand
        Adapt = New SqlDataAdapter

        Dim builder As New SqlConnectionStringBuilder

        ' A null, empty or whitespace-only user switches to Windows integrated security and pwd is
        ' ignored. Connect relies on this by passing "" for a local server.
        If String.IsNullOrWhiteSpace(user) Then
            builder.IntegratedSecurity = True
        Else
            ' With PersistSecurityInfo off, SqlClient leaves the password out of the connection's
            ' ConnectionString once the connection is open.
            builder.PersistSecurityInfo = False
            builder.UserID = user
            builder.Password = pwd
        End If

        builder.InitialCatalog = fullDbName
        ' The server name goes through the administrative normalisation helper before it becomes
        ' the data source.
        builder.DataSource = DB.Administrative.GetNormalizedLocalInstanceString(server)
        builder.PacketSize = 4096
        ' Pooling is off, so every Connect2 opens a new physical connection rather than taking one
        ' from a pool.
        builder.Pooling = False

        ' Zero leaves the builder's default connect timeout in place. For example, timeout 30 sets
        ' 30 seconds, while the default 0 changes nothing.
        If timeout <> 0 Then builder.ConnectTimeout = timeout
        Dim connectionString As String = builder.ToString
        ' This replaces the parameterless SqlConnection created above. If Open throws, cmd is
        ' never attached to the new connection and the exception reaches the caller.
        conn = New SqlConnection(connectionString)
        ' Open the connection
        conn.Open()
        ' cmd is attached only after Open succeeds, so a normal return from Connect2 leaves cmd
        ' bound to an open connection.
        cmd.Connection = conn
    End Sub

    ''' <summary>
    ''' Connects to the twindbpguid db.
    ''' </summary>
    Protected Overrides Sub Connect()
        ' A local server gets one attempt with integrated security, and any failure propagates
        ' unchanged.
        If DB.Administrative.DBInfo.IsServerLocal Then
            Connect2(Server, DBName, "", "")
        Else
            Dim cexceptions As New List(Of Exception)
            ' For a remote server, each stored user and password pair is tried in list order, and
            ' the first pair that opens a connection ends the search.
            For Each usercred As Tuple(Of String, String) In DB.Administrative.DBInfo.UserPasswordLoginList
                Try
                    Connect2(Server, DBName, usercred.Item1, usercred.Item2)
                    Return
                Catch ex As Exception
                    ' A failed pair is recorded and the loop moves on to the next one instead of
                    ' stopping.
                    cexceptions.Add(ex)
                End Try
            Next
            ' This is reached only after every pair has failed. The AggregateException holds each
            ' error in the order tried, and an empty list yields one with no inner exceptions.
            Throw New AggregateException(cexceptions)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Resolves the category GUID in two steps: branch plus language gives id_cat in lngcat, and
    ''' id_cat gives catguid in category.
    ''' </summary>
    Public Overrides Function GetCatGUID(ByVal branch As String, ByVal lang As Integer) As String

        ' Text values pass through ResolveStr before being placed in the N'' literal. The N prefix
        ' makes SQL Server treat the literal as Unicode.
        branch = ResolveStr(branch)
        Dim query As String = String.Format( _
            "select catguid from category where id_cat " + _
            "in (select id_cat from lngcat where branch=N'{0}' and id_lang={1})", branch, lang)

        ' The value GetFirstRC returns for column 0 is cast to String.
        Return CType(GetFirstRC(query, 0), String)
    End Function

    Public Overrides Function GetCharGUID(ByVal propname As String, ByVal smaptype As Integer, _
                                ByVal lang As Integer, ByVal unitclass As Integer) As String
        ' Same pattern as GetCatGUID: lngprop is filtered on name, type, language and unit class,
        ' and the match gives property.propguid.
        propname = ResolveStr(propname)
        Dim query As String = String.Format( _
                "select propguid from property where id_prop in " + _
                "(select id_prop from lngprop where name=N'{0}' and smap_type={1} and " + _
                "id_lang={2} and unitclass={3})", propname, smaptype, lang, unitclass)
        Return CType(GetFirstRC(query, 0), String)
    End Function

    Public Overrides Function GetPropGUID(ByVal propName As String, ByVal smap_type As Common.Streams.PROP_CLASS) As String
        propName = ResolveStr(propName)
        ' The enum is converted to its integer value to match the numeric smap_type column in
        ' propguid.
        Dim query As String = String.Format("select aguid from propguid where name=N'{0}' " + _
                                             "AND smap_type={1}", propName, CInt(smap_type))
        Return CType(GetFirstRC(query, 0), String)
    End Function

    Public Overrides Function GetDocGUID(ByVal path As String) As String
        path = ResolveStr(path)
        ' Maps a file path straight to its GUID in docguid, with no join.
        Dim query As String = String.Format("select aguid from docguid where filepath=N'{0}'", path)

        Return CType(GetFirstRC(query, 0), String)
    End Function


    Public Overrides Function SetCategory(ByVal guidprops() As String, ByVal branch As String, _
            ByVal lang As Common.Language, ByVal aguid As String, ByVal version As Integer) As Integer
        branch = ResolveStr(branch)
        aguid = ResolveStr(aguid)
        Dim id_cat As Integer


        ' Any exception from this lookup, including one for a missing row, counts as "no such
        ' category", signalled by -1.
        Try
            id_cat = CInt(GetFirstRC(String.Format("select id_cat from category where catguid='{0}' and version = {1}", _
                          aguid, version), 0))
        Catch
            id_cat = -1
        End Try
        Dim query As String

        'new
        If id_cat = -1 Then
            ' After the insert, the id is read back using the same catguid and version key.
            ExecQuery(String.Format("insert into category(catguid,version) values ('{0}', {1})", _
                    aguid, version))
            Try
                id_cat = CInt(GetFirstRC(String.Format("select id_cat from category where catguid='{0}' and version = {1}", _
                          aguid, version), 0))
                ' Each entry in guidprops is mapped through GetCharID and linked in cat_prop.
                ' Links are written only when the category is created, so an existing category
                ' keeps the links it already has.
                For i As Integer = 0 To guidprops.Length - 1
                    query = "insert into cat_prop(id_cat, id_prop)   values({0}, {1} )"
                    query = String.Format(query, id_cat, GetCharID(guidprops(i)))
                    ExecQuery(query)
                Next
            Catch
                ' If reading back the id or any link insert throws, cat_prop rows go first, while
                ' the category subquery can still find id_cat. Then the category row is removed
                ' and -1 is returned.
                ExecQuery(String.Format("delete from cat_prop where id_cat in (select id_cat from category where catguid='{0}' and version = {1})", _
                          aguid, version))
                ExecQuery(String.Format("delete from category where catguid='{0}' and version = {1}", _
                          aguid, version))
                Return -1
            End Try
        End If

        'add entry in lngcat
        cmd.CommandText = String.Format("select 1 from lngcat where id_cat={0} and branch=N'{1}' and id_lang ={2}", id_cat, branch, CInt(lang))
        ' ExecuteScalar returns Nothing when no row matches, so each id_cat, branch and language
        ' combination gets only one lngcat row. This uses cmd directly and so needs Connect to
        ' have run.
        If cmd.ExecuteScalar Is Nothing Then
            query = "insert into lngcat(id_cat, branch,  id_lang)"
            query += String.Format("values ({0}, N'{1}',  {2})", id_cat, branch, CInt(lang))
            ExecQuery(query)
        End If
        ' Returns the existing id_cat or the newly created one.
        Return id_cat
    End Function

    Public Overrides Function SetPart(ByVal id_cat As Integer, ByVal aguid As String) As Integer
        aguid = ResolveStr(aguid)
        Dim id_doc As Integer
        Try
            ' A document is keyed by docguid alone, so the same GUID always refers to one row,
            ' whatever the category.
            id_doc = CInt(GetFirstRC(String.Format("select id_doc from document where docguid='{0}'", aguid), 0))
        Catch
            id_doc = -1
        End Try

        If id_doc = -1 Then
            ExecQuery(String.Format("insert into document(id_cat, docguid) values ({0}, '{1}')", _
                       id_cat, aguid))
            Try
                id_doc = CInt(GetFirstRC(String.Format("select id_doc from document where docguid='{0}'", aguid), 0))
            Catch
                Return -1
            End Try
        Else
            ' The placeholders are reversed here: {1} is id_cat and {0} is id_doc. An existing
            ' document is moved to the given category.
            ExecQuery(String.Format("update document set id_cat={1} where id_doc={0}", _
                    id_doc, id_cat))
        End If
        Return id_doc
    End Function

    Public Overrides Function SetChar(ByVal name As String, ByVal lang As Common.Language, _
                                      ByVal aguid As String, ByVal unitcls As UNIT_CLASS, _
                                      ByVal propcls As PROP_CLASS) As Integer
        name = ResolveStr(name)
        aguid = ResolveStr(aguid)
        Dim id_prop As Integer
        Try
            id_prop = CInt(GetFirstRC(String.Format("select id_prop from property where propguid='{0}' ", _
                                           aguid), 0))
        Catch
            id_prop = -1
        End Try

        ' The property row is created only if no row has this GUID. The id is then re-read, and -1
        ' is returned if that read throws.
        If id_prop = -1 Then
            ExecQuery(String.Format("insert into property(propguid) values ('{0}')", aguid))
            Try
                id_prop = CInt(GetFirstRC(String.Format("select id_prop from property where propguid='{0}'", aguid), 0))
            Catch
                Return -1
            End Try
        End If
        ' The lngprop insert runs on every call with no check for an existing row, so the same
        ' name and language can be inserted more than once.
        Dim query As String = "insert into lngprop(name, id_lang, id_prop, smap_type, unitclass ) "
        query += String.Format("values (N'{0}', {1}, {2},{3},{4})", _
            name, CInt(lang), id_prop, CInt(propcls), CInt(unitcls))
        ExecQuery(query)

        Return id_prop

    End Function

    ''' <summary>
    ''' Inserts one propguid row and returns -1 whatever happens, so the return value carries no id.
    ''' </summary>
    Public Overrides Function SetProp(ByVal Name As String, ByVal smap_type As Common.Streams.PROP_CLASS, ByVal aGUID As String) As Integer
        Name = ResolveStr(Name)
        aGUID = ResolveStr(aGUID)
        Dim query As String = "insert into propguid(aguid, name,smap_type) "
        query += String.Format("values ('{0}', N'{1}',{2})", aGUID, Name, CInt(smap_type))
        ExecQuery(query)
        ' The fixed -1 also tells callers nothing about success; a failing ExecQuery is the only
        ' way a problem would surface.
        Return -1
    End Function

    ''' <summary>
    ''' Inserts a docguid row pairing the GUID with the path, and like SetProp it always returns -1.
    ''' </summary>
    Public Overrides Function SetDoc(ByVal path As String, ByVal aGUID As String) As Integer
        path = ResolveStr(path)
        aGUID = ResolveStr(aGUID)
        Dim query As String = "insert into docguid(aguid, filepath) "
        query += String.Format("values ('{0}', N'{1}')", aGUID, path)
        ExecQuery(query)
        Return -1
    End Function


    ''' <summary>
    ''' Reads the dbversion entry from dbprops. For example, the text "7.1" gives Version 7.1, while
    ''' a missing row or unparsable text falls back to 6.0.
    ''' </summary>
    Public Overrides ReadOnly Property DBVersion() As Version
        Get
            Dim version As Version
            Try
                Dim query As String = "select value from dbprops where propname='dbversion'"
                Dim strversion As String = CStr(GetFirstRC(query, 0))
                version = New Version(strversion)
            Catch ex As Exception
                ' The 6.0 fallback also covers a failed query, so callers never see an exception
                ' from this property.
                version = New Version(6, 0)
            End Try
            Return version
        End Get
    End Property
End Class
End Namespace
