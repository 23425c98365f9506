Imports AlleVia.SMAP.Base
Imports AlleVia.Common.Streams
Imports AlleVia.SMAP.Base.DB

Namespace Global.AlleVia.SMAP.GUIDS
        ''' <summary>
        ''' OLE DB flavour of the SMAP GUID lookup: it takes the database path and runs its lookups
        ''' with plain single-quoted string literals.
        ''' </summary>
        Public Class accesssmapguidclient
            Inherits accessguiddbclient
            ''' <summary>
            ''' The base constructor runs first with the path, and then Tabssetuper overwrites the
            ''' table and GUID column names, so the lookups below always read from "categories" and
            ''' "properties".
            ''' </summary>
            Sub New(ByVal dbpath As String)
                MyBase.new(dbpath)
                Tabssetuper.setupsmapguiddbclient(Me)
            End Sub


            ''' <summary>
            ''' Returns the category GUID for a branch name in one language id, or whatever
            ''' GetFirstRC yields for column 0 when nothing matches.
            ''' </summary>
            Public Overrides Function GetCatGUID(ByVal branch As String, ByVal lang As Integer) As String
                ' The branch is passed through ResolveStr before it is placed between quotes in
                ' the SQL text.
                branch = ResolveStr(branch)
                Dim query As String
                ' For example, branch "X" and lang 2 give: select aguid from categories where
                ' id_cat in (select id_cat from lngcat where branch='X' and id_lang=2). The column
                ' name aguid is written here directly, so changing CatGUID alone does not change
                ' this query.
                query = String.Format("select aguid from " & Me.CatTable & " where id_cat in (select id_cat from lngcat where branch='{0}' and id_lang={1})", branch, lang)
                ' Column index 0 is the only selected column, aguid.
                Return Me.GetFirstRC(query, 0)
            End Function


            ''' <summary>
            ''' Finds a property GUID by its localized name, SMAP type, language id and unit class,
            ''' joining the property table with lngprop on id_prop.
            ''' </summary>
            Public Overrides Function GetCharGUID(ByVal propname As String, ByVal smaptype As Integer, ByVal lang As Integer, ByVal unitclass As Integer) As String
                propname = ResolveStr(propname)
                Dim query As String
                ' The SQL is built in pieces with {0} to {3} placeholders and formatted once at
                ' the end, so every piece must keep its trailing space.
                query = "select aguid from " & Me.PropTable & " p, lngprop l "
                query = query + "where(p.id_prop = l.id_prop) "
                query = query + "and l.name='{0}' "
                query = query + "and p.smap_type={1} "
                query = query + "and l.id_lang={2} "
                query = query + "and p.unitclass={3}"
                ' Placeholder order is name, smap_type, id_lang, unitclass; only {0} is quoted, so
                ' the three integers go into the SQL as bare numbers.
                query = String.Format(query, propname, smaptype, lang, unitclass)
                Return Me.GetFirstRC(query, 0)
            End Function

            Public Overrides Function SetCategory(ByVal guidprops() As String, ByVal branch As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal version As Integer) As Integer

            End Function

            Public Overrides Function SetPart(ByVal id_cat As Integer, ByVal aguid As String) As Integer

            End Function

            Public Overrides Function SetChar(ByVal name As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal unitcls As UNIT_CLASS, ByVal propcls As PROP_CLASS) As Integer

            End Function

            Public Overrides Sub CheckDBVersion()

            End Sub
            ''' <summary>
            ''' Each override builds its command and adapter from the shared
            ''' Administrative.Get_Connection() result, so the provider types here must match that
            ''' connection's provider.
            ''' </summary>
            Protected Overrides Sub Connect()
                conn = Administrative.Get_Connection()
                cmd = New System.Data.OleDb.OleDbCommand
                cmd.Connection = conn
                Adapt = New System.Data.OleDb.OleDbDataAdapter
            End Sub


            ''' <summary>
            ''' If Connect never ran, cmd is Nothing; the exception is caught and ignored, so
            ''' Dispose does not throw, and in that case Adapt is left as it was.
            ''' </summary>
            Public Overrides Sub Dispose()
                Try
                    cmd.Dispose()
                    Adapt = Nothing
                Catch ex As Exception
                End Try
            End Sub


        End Class

        ''' <summary>
        ''' MySQL flavour: the same lookups as the OLE DB client, but the category lookup uses a
        ''' join instead of a subquery.
        ''' </summary>
        Public Class MySQLSmapGUIDClient
            Inherits mysqlguiddbclient


            Public Sub New(ByVal serv As String, ByVal dbname As String)
                ' The fixed name and password go to the MySQL base client; the table names are set
                ' only after that base setup has finished.
                MyBase.new(serv, dbname, "guidclient", "<PASSWORD>")
                Tabssetuper.setupsmapguiddbclient(Me)
            End Sub

            Public Overrides Function GetCatGUID(ByVal branch As String, ByVal lang As Integer) As String
                branch = ResolveStr(branch)
                Dim query As String
                ' Joining categories to lngcat on id_cat can yield one row per matching lngcat
                ' row; GetFirstRC reads column 0 of what comes back, so duplicates give the same
                ' aguid.
                query = "select aguid from " & Me.CatTable & " cat, lngcat l "
                query = query + "where(cat.id_cat = l.id_cat) "
                query = query + "and l.branch = '{0}' "
                query = query + "and l.id_lang={1} "
                query = String.Format(query, branch, lang)
                Return Me.GetFirstRC(query, 0)
            End Function

            ''' <summary>
            ''' Identical SQL to the OLE DB version; MySQL accepts the single-quoted name without a
            ''' Unicode prefix.
            ''' </summary>
            Public Overrides Function GetCharGUID(ByVal propname As String, ByVal smaptype As Integer, ByVal lang As Integer, ByVal unitclass As Integer) As String
                propname = ResolveStr(propname)
                Dim query As String
                query = "select aguid from " & Me.PropTable & " p, lngprop l "
                query = query + "where(p.id_prop = l.id_prop) "
                query = query + "and l.name='{0}' "
                query = query + "and p.smap_type={1} "
                query = query + "and l.id_lang={2} "
                query = query + "and p.unitclass={3}"
                query = String.Format(query, propname, smaptype, lang, unitclass)
                Return Me.GetFirstRC(query, 0)
            End Function

            Public Overrides Function SetCategory(ByVal guidprops() As String, ByVal branch As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal version As Integer) As Integer

            End Function

            Public Overrides Function SetPart(ByVal id_cat As Integer, ByVal aguid As String) As Integer

            End Function

            Public Overrides Function SetChar(ByVal name As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal unitcls As UNIT_CLASS, ByVal propcls As PROP_CLASS) As Integer

            End Function

            Public Overrides Sub CheckDBVersion()

            End Sub

            Public Overrides Sub Dispose()
                Try
                    cmd.Dispose()
                    Adapt = Nothing
                Catch ex As Exception
                End Try
            End Sub
            ''' <summary>
            ''' MySql.Data command and adapter types are used, so the connection returned by
            ''' Administrative.Get_Connection() has to be a MySqlConnection for the assignment to
            ''' work.
            ''' </summary>
            Protected Overrides Sub Connect()
                conn = Administrative.Get_Connection()
                cmd = New MySql.Data.MySqlClient.MySqlCommand
                cmd.Connection = conn
                Adapt = New MySql.Data.MySqlClient.MySqlDataAdapter
            End Sub


        End Class

    ''' <summary>
    ''' SQL Server flavour; its string literals carry the N prefix so SQL Server treats them as
    ''' Unicode and localized names compare correctly.
    ''' </summary>
    Public Class MSSQLSmapGUIDClient
        Inherits mssqlguiddbclient
        Sub New(ByVal serv As String, ByVal dbname As String)
            MyBase.new(serv, dbname, "guidclient", "<PASSWORD>")
            Tabssetuper.setupsmapguiddbclient(Me)
        End Sub


        Public Overrides Function GetCatGUID(ByVal branch As String, ByVal lang As Integer) As String
            branch = ResolveStr(branch)
            Dim query As String
            ' N'{0}' makes the branch an nvarchar literal. For example, branch "X" and lang 3
            ' give: ... where branch=N'X' and id_lang=3).
            query = String.Format("select aguid from " & Me.CatTable & " where id_cat in (select id_cat from lngcat where branch=N'{0}' and id_lang={1})", branch, lang)
            Return Me.GetFirstRC(query, 0)
        End Function


        Public Overrides Function GetCharGUID(ByVal propname As String, ByVal smaptype As Integer, ByVal lang As Integer, ByVal unitclass As Integer) As String
            propname = ResolveStr(propname)
            Dim query As String
            query = "select aguid from " & Me.PropTable & " p, lngprop l "
            query = query + "where(p.id_prop = l.id_prop) "
            ' The name literal is N-prefixed for the same Unicode reason as in GetCatGUID.
            query = query + "and l.name=N'{0}' "
            query = query + "and p.smap_type={1} "
            query = query + "and l.id_lang={2} "
            query = query + "and p.unitclass={3}"
            query = String.Format(query, propname, smaptype, lang, unitclass)
            Return Me.GetFirstRC(query, 0)
        End Function

        Public Overrides Function SetCategory(ByVal guidprops() As String, ByVal branch As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal version As Integer) As Integer

        End Function

        Public Overrides Function SetPart(ByVal id_cat As Integer, ByVal aguid As String) As Integer

        End Function

        Public Overrides Function SetChar(ByVal name As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal unitcls As UNIT_CLASS, ByVal propcls As PROP_CLASS) As Integer

        End Function

        Public Overrides Sub CheckDBVersion()

        End Sub

        Public Overrides Sub Dispose()
            Try
                cmd.Dispose()
                Adapt = Nothing
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' SqlClient types need Administrative.Get_Connection() to return a SqlConnection here.
        ''' </summary>
        Protected Overrides Sub Connect()
            conn = Administrative.Get_Connection()
            cmd = New System.Data.SqlClient.SqlCommand
            cmd.Connection = conn
            Adapt = New System.Data.SqlClient.SqlDataAdapter
        End Sub


    End Class
    ''' <summary>
    ''' Oracle flavour of the client; its lookups use the same N-prefixed literals as the SQL Server
    ''' client, which Oracle reads as national character strings.
    ''' </summary>
    Public Class OracleSmapGUIDClient
        Inherits oracleguiddbclient
        Sub New(ByVal serv As String, ByVal port As String, ByVal sid As String, ByVal dbname As String)
            ' The argument that the MySQL and SQL Server clients fill with "guidclient" is an
            ' empty string here, next to the extra port and sid values.
            MyBase.new(serv, port, sid, dbname, "", "<PASSWORD>")
            Tabssetuper.setupsmapguiddbclient(Me)
        End Sub


        Public Overrides Function GetCatGUID(ByVal branch As String, ByVal lang As Integer) As String
            branch = ResolveStr(branch)
            Dim query As String
            ' Same subquery form as the SQL Server client, with lngcat named directly rather than
            ' taken from a field.
            query = String.Format("select aguid from " & Me.CatTable & " where id_cat in (select id_cat from lngcat where branch=N'{0}' and id_lang={1})", branch, lang)
            Return Me.GetFirstRC(query, 0)
        End Function


        Public Overrides Function GetCharGUID(ByVal propname As String, ByVal smaptype As Integer, ByVal lang As Integer, ByVal unitclass As Integer) As String
            propname = ResolveStr(propname)
            Dim query As String
            query = "select aguid from " & Me.PropTable & " p, lngprop l "
            query = query + "where(p.id_prop = l.id_prop) "
            query = query + "and l.name=N'{0}' "
            query = query + "and p.smap_type={1} "
            query = query + "and l.id_lang={2} "
            query = query + "and p.unitclass={3}"
            query = String.Format(query, propname, smaptype, lang, unitclass)
            Return Me.GetFirstRC(query, 0)
        End Function

        Public Overrides Function SetCategory(ByVal guidprops() As String, ByVal branch As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal version As Integer) As Integer

        End Function

        Public Overrides Function SetPart(ByVal id_cat As Integer, ByVal aguid As String) As Integer

        End Function

        Public Overrides Function SetChar(ByVal name As String, ByVal lang As Common.Language, ByVal aguid As String, ByVal unitcls As UNIT_CLASS, ByVal propcls As PROP_CLASS) As Integer

        End Function

        Public Overrides Sub CheckDBVersion()

        End Sub

        Public Overrides Sub Dispose()
            Try
                cmd.Dispose()
                Adapt = Nothing
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' This builds SqlClient objects, the same types the SQL Server client uses, on whatever
        ''' connection Administrative.Get_Connection() returns.
        ''' </summary>
        Protected Overrides Sub Connect()
            conn = Administrative.Get_Connection()
            cmd = New System.Data.SqlClient.SqlCommand
            cmd.Connection = conn
            Adapt = New System.Data.SqlClient.SqlDataAdapter
        End Sub


    End Class
    ''' <summary>
    ''' Holds the one place where the SMAP table and GUID column names are set for all four clients.
    ''' </summary>
    Class Tabssetuper
    ''' <summary>
    ''' The private constructor stops instances from being made; callers use only the shared method.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each client constructor calls this right after its base constructor; any client that
    ''' inherits from GuidDBClient can be passed in.
    ''' </summary>
    Public Shared Sub setupsmapguiddbclient(ByVal b As GuidDBClient)
        b.CatTable = "categories"
        b.DocTable = "documents"
        b.PropTable = "properties"
        b.cpTable = "cats_prop"
        ' All three GUID column names are "aguid", the same name the lookup queries hard-code.
        b.CatGUID = "aguid"
        b.DocGUID = "aguid"
        b.PropGUID = "aguid"

    End Sub
End Class
End Namespace
