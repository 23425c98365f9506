' A base class for database access that leaves opening a connection to subclasses (Connect,
' ConnectORA) and builds queries and script runs on the connection objects those calls set up.
' Each public method follows the same sequence: connect, and on failure call Final and return a
' fallback value; then set mycmd's text, execute or fill, and call Final in a Finally block. The
' public methods turn errors into fallback values or status codes instead of raising them. The
' protected script helpers run on whatever connection is open and do not close it, so their caller
' owns the cleanup.
Imports System.Data
Imports System.Data.Common
Imports AlleVia.SMAP.Base.DB.Executive
Imports AlleVia.Common

Namespace DB.Executive
	<CLSCompliant(False)> _
	Public MustInherit Class _connBase

		''' <summary>
		''' These are shared per instance: Connect sets them and Final clears them to Nothing, so
		''' one instance can serve only one open connection at a time.
		''' </summary>
		Protected myconn As Data.IDbConnection
	Protected myadapt As Data.IDbDataAdapter
	Protected mycmd As Data.IDbCommand
	''' <summary>
	''' Implementations must leave myconn and mycmd ready, and myadapt too for the Fill-based
	''' methods, and must throw on failure, because every caller detects failure only through an
	''' exception.
	''' </summary>
	Protected MustOverride Sub Connect(server As String, dbname As String, user As String, pwd As String, Optional timeout As Integer = 0)
		Protected MustOverride Sub ConnectORA(server As String, port As String, sid As String, dbName As String, passw As String)
		''' <summary>
		''' For a local server this connects with empty user and password. Otherwise it tries each
		''' user/password pair in list order and returns on the first success. For example, if pair
		''' A fails and pair B connects, it returns connected as B. If every pair fails, or the list
		''' is empty, it throws an AggregateException holding each failure.
		''' </summary>
		Protected Overridable Sub ConnectSMAP(server As String, dbname As String, isLocalServer As Boolean, Optional timeout As Integer = 0)
            If (isLocalServer) Then
                Connect(server, dbname, "", "", timeout)
            Else
                Dim userPassords = Administrative.DBInfo.UserPasswordLoginList
                Dim exceptions As New List(Of Exception)
                For Each userPass In userPassords
                    Try
                        Connect(server, dbname, userPass.Item1, userPass.Item2, timeout)
                        Return
                    Catch ex As Exception
                        exceptions.Add(ex)
                    End Try
                Next
                Throw New AggregateException(exceptions)
            End If
        End Sub

		''' <summary>
		''' This returns the first column of the first dbconfig row, read with ExecuteScalar, or an
		''' empty string if connecting or querying fails. With no row, ExecuteScalar gives Nothing,
		''' and that comes back as Nothing rather than an empty string.
		''' </summary>
		Public Function GetUGSDb(dbname As String, server As String) As String
			Try
				Connect(server, dbname, "<db-user>", "<db-password>")
			Catch ex As Exception
				' Connect may have created some objects before it failed, so Final releases
				' whatever exists.
				Final()
				Return ""
			End Try

			mycmd.CommandText = "SELECT ugsdb FROM dbconfig"
			Try
				Return mycmd.ExecuteScalar
			Catch ex As Exception
				Return ""
			Finally
				' Finally runs after the scalar has been read, so the value is already in hand
				' when the connection closes.
				Final()
			End Try
		End Function
		Public Function GetUGSDbORA(server As String, port As String, sid As String, dbName As String) As String
			Try
				ConnectORA(server, port, sid, dbName, "<db-password>")
			Catch ex As Exception
				Final()
				Return ""
			End Try
			mycmd.CommandText = "SELECT ugsdb FROM dbconfig"
			Try
				Return mycmd.ExecuteScalar
			Catch ex As Exception
				Return ""
			Finally
				Final()
			End Try
		End Function
		''' <summary>
		''' Each object is checked for Nothing before it is disposed. Close sits in its own Try
		''' because myconn may be Nothing or already unusable, and that error must not stop the rest
		''' of the cleanup.
		''' </summary>
		Protected Sub Final()
			If Not (myadapt Is Nothing) Then CType(myadapt, IDisposable).Dispose()

			If Not (mycmd Is Nothing) Then mycmd.Dispose()
			Try
				myconn.Close()
			Catch ex As Exception
			End Try
			If Not (myconn Is Nothing) Then myconn.Dispose()
			myconn = Nothing
			mycmd = Nothing
			myadapt = Nothing
			System.GC.Collect()
			System.GC.WaitForPendingFinalizers()
		End Sub

		''' <summary>
		''' This returns each id_lang from alanguage in row order, or an empty list if connecting or
		''' filling fails.
		''' </summary>
		Public Function GetLanguages(server As String, dbname As String, isLocalServer As Boolean) As ArrSupportedLanguages
			Try
				ConnectSMAP(server, dbname, isLocalServer)
			Catch ex As Exception
				Final()
				Return New ArrSupportedLanguages
			End Try

			Dim mydataset As New DataSet
			mycmd.CommandText = "select id_lang from alanguage"

			myadapt.SelectCommand = mycmd
			Try
				myadapt.Fill(mydataset)
			Catch ex As Exception
				Return New ArrSupportedLanguages
			Finally
				' Final closes the connection before the rows are read. This works because a
				' filled DataSet holds its data without the connection.
				Final()
			End Try
			Dim toReturn As New ArrSupportedLanguages
			For I As Integer = 0 To mydataset.Tables(0).Rows.Count - 1
				toReturn.Add(mydataset.Tables(0).Rows(I)(0))
			Next

			Return toReturn
		End Function
        ''' <summary>
        ''' Returns the default database language in eLang format
        ''' </summary>
        ''' <param name="server">dbserver</param>
        ''' <param name="dbname">database name</param>
        ''' <param name="isLocalServer">whether the db server is local</param>
        Public Function GetDefaultLang(server As String, dbname As String, isLocalServer As Boolean) As AlleVia.Common.Language
            ' On a connect failure, the default language is returned rather than an error.
            Try
                ConnectSMAP(server, dbname, isLocalServer)
            Catch ex As Exception
                Final()
                Return AlleVia.Common.Language.Default
            End Try
            Dim mydataSet As New DataSet()
            mycmd.CommandText = "select deflang from dbconfig"

            myadapt.SelectCommand = mycmd
            Try
                myadapt.Fill(mydataSet)
            Catch ex As Exception
                Return AlleVia.Common.Language.Default
            Finally
                Final()
            End Try
            Try
                ' With no row or a null deflang the cast throws, and the result falls back to
                ' Language.Default.
                Return CType(mydataSet.Tables(0).Rows(0)(0), Integer)
            Catch ex As Exception
                Return AlleVia.Common.Language.Default
            End Try
        End Function
        ''' <summary>
        ''' This works the same way as GetLanguages, but connects through ConnectORA with a fixed
        ''' password instead of the user/password list.
        ''' </summary>
        Public Function GetLanguagesORA(server As String, port As String, sid As String, dbName As String) As ArrSupportedLanguages
            Try
                ConnectORA(server, port, sid, dbName, "<db-password>")
            Catch ex As Exception
                Final()
                Return New ArrSupportedLanguages
            End Try

            Dim mydataset As New DataSet
            mycmd.CommandText = "select id_lang from alanguage"

            myadapt.SelectCommand = mycmd
            Try
                myadapt.Fill(mydataset)
            Catch ex As Exception
                Return New ArrSupportedLanguages
            Finally
                Final()
            End Try
            Dim toReturn As New ArrSupportedLanguages
            For I As Integer = 0 To mydataset.Tables(0).Rows.Count - 1
                toReturn.Add(mydataset.Tables(0).Rows(I)(0))
            Next

            Return toReturn
        End Function
        ''' <summary>
        ''' Returns the default database language in eLang format
        ''' </summary>
        ''' <param name="server">dbserver</param>
        ''' <param name="port">dbport</param>
        ''' <param name="sid">sid</param>
        ''' <param name="dbName">database name</param>
        Public Function GetDefaultLangORA(server As String, port As String, sid As String, dbName As String) As AlleVia.Common.Language
            ' The Oracle path uses ConnectORA with a fixed password, and the result handling
            ' matches GetDefaultLang.
            Try
                ConnectORA(server, port, sid, dbName, "<db-password>")
            Catch ex As Exception
                Final()
                Return AlleVia.Common.Language.Default
            End Try
            Dim mydataSet As New DataSet()
            mycmd.CommandText = "select deflang from dbconfig"

            myadapt.SelectCommand = mycmd
            Try
                myadapt.Fill(mydataSet)
            Catch ex As Exception
                Return AlleVia.Common.Language.Default
            Finally
                Final()
            End Try
            Try
                Return CType(mydataSet.Tables(0).Rows(0)(0), Integer)
            Catch ex As Exception
                Return AlleVia.Common.Language.Default
            End Try
        End Function
        ''' <summary>
        ''' This reads the whole file and splits it on ";" into statements. Text after the last
        ''' separator becomes a final element, so "A;B;" yields "A", "B" and an empty string.
        ''' </summary>
        Protected Function Generatecreatedbsrcipt(path As String, fname As String) As String()
            Dim fullname As String = FileServer.BuildPath(path, fname)
            Dim mystreader As New System.IO.StreamReader(fullname)
            Dim srciptstr As String = mystreader.ReadToEnd
            mystreader.Close()
            Return srciptstr.Split(";")
        End Function

		''' <summary>
		''' Splitting on "|" instead of ";" lets a single statement contain semicolons.
		''' </summary>
		Protected Function GeneratecreatedbsrciptORA(path As String, fname As String) As String()
			Dim fullname As String = FileServer.BuildPath(path, fname)
			Dim mystreader As New System.IO.StreamReader(fullname)
			Dim srciptstr As String = mystreader.ReadToEnd
			mystreader.Close()
			Return srciptstr.Split("|")
		End Function

		''' <summary>
		''' This runs the pieces in file order on the currently open connection and stops at the
		''' first failure with False. Statements already run stay applied, and the connection is
		''' left open for the caller.
		''' </summary>
		Protected Function Createtables(path As String, fname As String) As Boolean
			Dim creates() As String = Generatecreatedbsrcipt(path, fname)
			For I = 0 To creates.Length - 1
				If Not Execquery(creates(I)) Then Return False
			Next
			Return True
		End Function

		Protected Function CreatetablesORA(path As String, fname As String) As Boolean
			Dim creates() As String = GeneratecreatedbsrciptORA(path, fname)
			For I = 0 To creates.Length - 1
				If Not Execquery(creates(I)) Then Return False
			Next
			Return True
		End Function

		''' <summary>
		''' A failure comes back only as False, and the exception itself is discarded.
		''' </summary>
		Protected Function Execquery(s As String) As Boolean
			mycmd.CommandText = s
			Try
				mycmd.ExecuteNonQuery()
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' This returns Nothing on failure, which looks the same as a query that yields no value.
		''' </summary>
		Protected Function Execscalar(s As String) As Object
			mycmd.CommandText = s
			Try
				Return mycmd.ExecuteScalar()
			Catch ex As Exception
				Return Nothing
			End Try
		End Function


		''' <summary>
		''' This checks the database in order and reports the first problem it finds. A connect
		''' failure or missing result table gives NotSmapDB, and no dbconfig row gives
		''' NotInitialized. A version other than 10000 or 9500 gives WrongVersion, caching equal to
		''' 1 gives WrongCaching, and anything else gives Noerror. Only the first row is inspected.
		''' For example, version 9000 returns WrongVersion before caching is checked.
		''' </summary>
		Public Function Testdb(server As String, isLocalServer As Boolean, fullDbname As String) As Administrative.eDBtestResult
			Try
				ConnectSMAP(server, fullDbname, isLocalServer)
			Catch ex As Exception
				Final()
				Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.NotSmapDB
			End Try

			Dim mydataset As New DataSet
			mycmd.CommandText = "select * from dbconfig"

			myadapt.SelectCommand = mycmd
			Try
				myadapt.Fill(mydataset)
				If mydataset.Tables.Count = 0 Then Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.NotSmapDB
				If mydataset.Tables(0).Rows.Count = 0 Then Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.NotInitialized
				Select Case CInt(mydataset.Tables(0).Rows(0)("version"))
					' This empty Case lets the accepted versions fall through to the caching
					' check.
					Case 10000, 9500
					Case Else
						Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.WrongVersion
				End Select
				If CInt(mydataset.Tables(0).Rows(0)("caching")) = 1 Then Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.WrongCaching
			Catch ex As Exception
				Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.NotSmapDB
			Finally
				Final()
			End Try

			Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.Noerror
		End Function
		''' <summary>
		''' This runs the same checks as Testdb, but over ConnectORA with a fixed password.
		''' </summary>
		Public Function TestdbORA(server As String, port As String, sid As String, dbName As String) As Administrative.eDBtestResult
			Try
				ConnectORA(server, port, sid, dbName, "<db-password>")
			Catch ex As Exception
				Final()
				Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.NotSmapDB
			End Try

			Dim mydataset As New DataSet
			mycmd.CommandText = "select * from dbconfig"

			myadapt.SelectCommand = mycmd
			Try
				myadapt.Fill(mydataset)
				If mydataset.Tables.Count = 0 Then Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.NotSmapDB
				If mydataset.Tables(0).Rows.Count = 0 Then Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.NotInitialized
				Select Case CInt(mydataset.Tables(0).Rows(0)("version"))
					Case 10000, 9500
					Case Else
						Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.WrongVersion
				End Select
				If CInt(mydataset.Tables(0).Rows(0)("caching")) = 1 Then Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.WrongCaching
			Catch ex As Exception
				Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.NotSmapDB
			Finally
				Final()
			End Try

			Return AlleVia.SMAP.Base.DB.Administrative.eDBtestResult.Noerror
		End Function

	End Class
End Namespace
