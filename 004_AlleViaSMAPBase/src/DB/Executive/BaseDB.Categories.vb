Imports AlleVia.Common.Streams
Imports AlleVia.Common

Namespace DB.Executive
	Partial Public Class BaseDB

#Region "Properties"

		''' <summary>
		''' Builds one property entry per category-property link, with names in the current LocalLRS
		''' language. Rows are ordered by category and then by property, so each category's entries
		''' are adjacent in sp.
		''' </summary>
		Friend Shared Sub getcatsprop(ByRef sp As I_SMAPPropArray)
			' fillcatprop reads by position, so cp.* must yield exactly eight columns (indexes 0
			' to 7). Then name lands at 8, smap_type at 9, aguid at 10 and unitclass at 11.
			fillReader(String.Format("select cp.*, l.name,pr.smap_type,pr.aguid,pr.unitclass from properties pr, cats_prop cp, lngprop l where cp.id_prop=pr.id_prop and l.id_prop=pr.id_prop and l.id_lang={0} order by cp.id_cat,cp.id_prop ", CInt(LocalLRS.Lang())))
			' With no reader, sp is left as it was and no error is raised.
			If idr Is Nothing Then Exit Sub
			While idr.Read()
				Dim cp As I_SMAPProperty = sp.getNew
				fillcatprop(idr, cp)
				sp.Add(cp)
			End While
            idr.Close()
            idr.Dispose()
        End Sub

        ''' <summary>
        ''' Properties must be loaded before their names, because propfilllangnames looks up each
        ''' name's property in pa by id_prop and ignores names whose property is not there.
        ''' </summary>
        Friend Shared Sub getallproperties(ByRef pa As I_PropArray)

            ' The column order is the one fillprops reads: id_prop at 0, aguid at 1, smap_type at
            ' 2, unitclass at 3; only properties with visible=1 are taken.
            getprops("select id_prop,aguid,smap_type,unitclass from properties where visible=1", pa)

            ' Runs one query per supported language, each adding that language's names to the
            ' properties already in pa.
            For Each lang As Common.Language In AlleVia.SMAP.Base.Settings.SupportedLanguages
                propfilllangnames(pa, lang)
            Next
        End Sub

        ''' <summary>
        ''' Visible properties that getprops left out under BENT still come back from this query;
        ''' names whose property pa does not yield are skipped.
        ''' </summary>
        Friend Shared Sub propfilllangnames(ByRef pa As I_PropArray, ByVal lang As AlleVia.Common.Language)

			fillReader(String.Format("select p.id_prop ,l.name as name   from properties p, lngprop l where  p.id_prop=l.id_prop and l.id_lang={0} and p.visible=1", CInt(lang)))

            If idr Is Nothing Then Exit Sub

			While idr.Read
				' A bad row, such as a failing lookup or a null name, is logged and the loop moves
				' on to the next row.
				Try
					Dim P As I_Property = pa(idr.GetInt32(0))
					If P IsNot Nothing Then P.AddLangName(idr.GetString(1), lang)
				Catch ex As Exception
					Log.LogError("", ex.ToString())
				End Try
			End While
            idr.Close()
            idr.Dispose()
		End Sub

		''' <summary>
		''' Loads every language's name for one property; id_lang is read as Int32 on Oracle and as
		''' Int16 elsewhere.
		''' </summary>
		Friend Shared Sub propfilllangnames(ByRef p As I_Property)

			fillReader(String.Format("SELECT id_lang, name FROM lngprop WHERE id_prop={0}", p.ID))
            If idr Is Nothing Then Exit Sub

			While idr.Read
				Try
					If Administrative.DBInfo.Typ = DBType.Oracle Then
						p.AddLangName(idr.GetString(1), CType(idr.GetInt32(0), AlleVia.Common.Language))
					Else
						p.AddLangName(idr.GetString(1), CType(idr.GetInt16(0), AlleVia.Common.Language))
					End If
				Catch ex As Exception
					Log.LogError("", ex.ToString())
				End Try
			End While
            idr.Close()
            idr.Dispose()
		End Sub

		''' <summary>
		''' Reads each row into a new property and adds it to pa, except for the rows the BENT
		''' filter below leaves out.
		''' </summary>
		Private Shared Sub getprops(ByVal cmd As String, ByRef pa As I_PropArray)

			fillReader(cmd)
            If idr Is Nothing Then Exit Sub
			' Read once before the loop, so the same filter applies to every row of this load.
			Dim cat As AlleVia.Common.Streams.CAD_TYPE = BaseSettings.CADType

			While idr.Read
				Dim p As I_Property = pa.getNew
				fillprops(idr, p)
				' Under BENT, CAD-class properties and STANDARD properties with ID 6, 7 or 8 are
				' left out. STANDARD ID 7 is dropped, while STANDARD ID 9 and CUSTOM ID 7 are
				' kept; other CAD types keep all rows.
				If cat = CAD_TYPE.BENT Then

					If Not (p.SmapType = Streams.PROP_CLASS.CAD) _
						AndAlso Not (p.SmapType = Streams.PROP_CLASS.STANDARD And (p.ID >= 6 And p.ID <= 8)) Then
                        pa.Add(p)
                    End If
                Else
                    pa.Add(p)
                End If
			End While
            idr.Close()
            idr.Dispose()
        End Sub

		''' <summary>
		''' Expects id_prop, aguid, smap_type and unitclass in that order; the integer columns after
		''' id_prop are read as Int32 on Oracle and as Int16 elsewhere.
		''' </summary>
		Private Shared Sub fillprops(ByVal idr As IDataReader, ByVal p As I_Property)

			p.ID = idr.GetInt32(0)
			If Administrative.DBInfo.Typ = DBType.Oracle Then
				p.SmapType = CType(idr.GetInt32(2), AlleVia.Common.Streams.PROP_CLASS)
			Else
				p.SmapType = CType(idr.GetInt16(2), AlleVia.Common.Streams.PROP_CLASS)
			End If
			p.GUIDProp = idr.GetString(1)
			If Administrative.DBInfo.Typ = DBType.Oracle Then
				p.UnitClass = CType(idr.GetInt32(3), AlleVia.Common.Streams.UNIT_CLASS)
			Else
				p.UnitClass = CType(idr.GetInt16(3), AlleVia.Common.Streams.UNIT_CLASS)
			End If
		End Sub

        ''' <summary>
        ''' Positions 0 to 6 come from cats_prop and 8 to 11 from the joined tables; flags is read
        ''' as Int32 on every database, unlike the other small integer columns.
        ''' </summary>
        Private Shared Sub fillcatprop(ByVal idr As IDataReader, ByRef p As I_SMAPProperty)

			p.id_cat = idr.GetInt32(0)
            p.ID = idr.GetInt32(1)
            p.Variable = idr.GetString(2)

			If Administrative.DBInfo.Typ = DBType.Oracle Then
				p.Unit = CType(idr.GetInt32(3), AlleVia.Common.Streams.UNIT)
			Else
				p.Unit = CType(idr.GetInt16(3), AlleVia.Common.Streams.UNIT)
			End If

			p.CustomUnit = idr.GetString(4)

			If Administrative.DBInfo.Typ = DBType.Oracle Then
				p.Order = idr.GetInt32(5)
			Else
				p.Order = idr.GetInt16(5)
			End If

			p.Flags = CType(idr.GetInt32(6), AlleVia.Common.Streams.PROP_FLAG)
			' label is read by column name instead of position, and its value is assigned without
			' conversion.
			p.Label = idr.Item("label")
			p.Name = idr.GetString(8)
			If Administrative.DBInfo.Typ = DBType.Oracle Then
				p.SmapType = CType(idr.GetInt32(9), AlleVia.Common.Streams.PROP_CLASS)
			Else
				p.SmapType = CType(idr.GetInt16(9), AlleVia.Common.Streams.PROP_CLASS)
			End If
			p.GUIDProp = idr.GetString(10)
			If Administrative.DBInfo.Typ = DBType.Oracle Then
				p.UnitClass = CType(idr.GetInt32(11), AlleVia.Common.Streams.UNIT_CLASS)
			Else
				p.UnitClass = CType(idr.GetInt16(11), AlleVia.Common.Streams.UNIT_CLASS)
			End If

		End Sub

#End Region

#Region "GetIDG"

		''' <summary>
		''' Takes the first property of the given smap_type whose name in any language equals Name.
		''' When nothing matches, aGUID and ID keep the values the caller passed in.
		''' </summary>
		Friend Shared Sub GetIDGByNameTyp(ByVal Name As String, ByVal typ As Integer, ByRef aGUID As String, ByRef ID As Integer)

			' typ fills {0}, and the name with doubled single quotes fills the placeholder that
			' DBUnicodeStr(1) builds.
			fillReader(String.Format("select p.id_prop, p.aguid from properties p, lngprop l where p.smap_type={0}" & " AND l.name=" & DBUnicodeStr(1) & " and p.id_prop=l.id_prop", typ, Replace(Name, "'", "''")))
			If idr IsNot Nothing AndAlso idr.Read Then
				ID = idr.GetInt32(0)
				aGUID = idr.GetString(1)
			End If

			' Ends with _ClearIDR rather than Close and Dispose, including when nothing was read.
			_ClearIDR()

		End Sub


#End Region

        ''' <summary>
        ''' Searches only CUSTOM-class properties, by name in any language; returns -1 when the
        ''' query or the integer conversion throws.
        ''' </summary>
        Friend Shared Function GetPropIDbyname(ByVal name As String) As Integer
            Dim res As Integer

            Dim cmd As String = "select l.id_prop from lngprop l, properties p where "
            cmd &= "p.smap_type=" & CInt(Streams.PROP_CLASS.CUSTOM)
            cmd &= " and l.name=" & BaseDB.DBUnicodeStr(0)
            cmd &= " and p.id_prop=l.id_prop"

            cmd = String.Format(cmd, ResolveStr(name))
            Try
                res = CInt(GetFirstRc(cmd))
            Catch ex As Exception
                res = -1
            End Try

            Return res

        End Function

        ''' <summary>
        ''' Counts documents other than the one at filepath that hold the same string for this
        ''' property. With "A" stored on documents 5 and 9 and filepath resolving to 5, the count is
        ''' 1 and the result is False; a value held only by document 5 gives 0 and True.
        ''' </summary>
        Public Shared Function ispropvalunique(ByVal id As Integer, ByVal value As String, ByVal filepath As String) As Boolean

            Dim id_doc As Long = get_docid_by_filepath(filepath)

            Dim cmd As String = " select count(id_doc) from prop_vals " & _
                                " where id_doc<>" & id_doc.ToString & _
                                " and id_prop=" & id & " and "

            cmd &= " strval='" & Replace(value, "'", "''") & "' "

            Dim res As Boolean

            Try
                res = If(CInt(GetFirstRc(cmd)) <= 0, True, False)
            Catch
                ' A failing query counts as unique, so the check does not block when it cannot
                ' run.
                res = True
            End Try

            Return res

        End Function

#Region "Categories"

		''' <summary>
		''' Walks the parent prefixes of Cat, never the full path: for "A\B\C" it queries "A" and
		''' then "A\B". A path with no backslash returns True at once.
		''' </summary>
		Friend Overloads Shared Function TestSubCat(ByVal Cat As String, ByVal id_lang As AlleVia.Common.Language) As Boolean

			Dim path() As String = Cat.Trim.Split(New Char() {CType("\", Char)})
			If path.Length <= 1 Then Return True

            Dim cmd0 As String = "SELECT COUNT(id_cat) FROM lngcat WHERE id_lang=" & CInt(id_lang) & " AND branch = " & DBUnicodeStr(0)
            Dim res As Boolean = True
            Dim catstr As String = ""
            For i As Short = 0 To path.Length - 2
                catstr &= "\" & path(i)
                TestCat(catstr.TrimStart("\"c), id_lang)
                ' res is True when the count for this prefix in this language is 0; the first
                ' prefix that already exists as a branch ends the walk with False.
                res = CInt(GetFirstRc(String.Format(cmd0, ResolveStr(catstr.TrimStart("\"c)))) = 0) <> 0
                If Not res Then Return res
            Next
            Return res
        End Function

		''' <summary>
		''' True when no branch in this language starts with fullcat plus a backslash: for "A\B" the
		''' pattern "A\B\%" matches "A\B\C" but not "A\B" itself.
		''' </summary>
		Friend Overloads Shared Function TestCat(ByVal fullcat As String, ByVal id_lang As AlleVia.Common.Language) As Boolean

			Return CInt(GetFirstRc(String.Format("SELECT COUNT(id_cat) FROM lngcat WHERE id_lang={0} AND branch LIKE " & DBUnicodeStr(1), CInt(id_lang), ResolveStr(fullcat + "\%", True)))) = 0
		End Function

		''' <summary>
		''' Bring all categories with the same GUID and sort them descendant by version
		''' </summary>
		''' <param name="aguid"></param>
		''' <returns></returns>
		Friend Shared Function GetIDsbyGuid(ByVal aguid As String) As Integer()
			' Sorted newest version first, so element 0 is the highest version with this GUID;
			' quotes in aguid are doubled.
			Dim cmd As String = String.Format("select id_cat from categories where  aguid ='{0}' order by version desc", Replace(aguid, "'", "''"))
			Dim ds As New DataSet
			If RunSQLcmd(cmd, ds) Then
				' With zero rows the upper bound is -1, which yields an empty array rather than an
				' error.
				Dim res(ds.Tables(0).Rows.Count - 1) As Integer
				For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
					res(i) = CType(ds.Tables(0).Rows(i).Item(0), Integer)
				Next
                Return res
            End If
            ' Also returned when RunSQLcmd reports failure, so callers cannot tell a failed query
            ' from no match.
            Return New Integer() {}

        End Function

        ''' <summary>
        ''' Same shape as GetIDsbyGuid, but keyed on the branch text instead of the GUID.
        ''' </summary>
        Friend Shared Function GetCatIDs_bybranchver(ByVal defbranch As String) As Integer()
            Dim cmd As String = String.Format("select id_cat from categories where branch = " & DBUnicodeStr(0) & " order by version desc", ResolveStr(defbranch))
            Dim ds As New DataSet
            If RunSQLcmd(cmd, ds) Then
				Dim res(ds.Tables(0).Rows.Count - 1) As Integer
				For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
					res(i) = CType(ds.Tables(0).Rows(i).Item(0), Integer)
				Next
                Return res
            End If
            Return New Integer() {}
        End Function

        ''' <summary>
        ''' Returns -1 when the lookup or its conversion throws.
        ''' </summary>
        Friend Shared Function getcatid_bybranchver(ByVal defbranch As String, ByVal vers As Integer) As Integer
            Dim res As Integer
            Dim cmd0 As String = "select id_cat from categories where version = {0} and branch = " & DBUnicodeStr(1)
            Try
                res = CInt(GetFirstRc(String.Format(cmd0, vers, ResolveStr(defbranch))))
            Catch ex As Exception
                res = -1
            End Try

            Return res
        End Function

        Friend Shared Function getcatid_byguidver(ByVal aguid As String, ByVal vers As Integer) As Integer
            Dim res As Integer
            Dim cmd = String.Format("select id_cat from categories where version = {0} and aguid = '{1}'", vers, Replace(aguid, "'", "''"))
            Try
                res = CInt(GetFirstRc(cmd))
            Catch ex As Exception
                res = -1
            End Try

            Return res
        End Function

        ''' <summary>
        ''' Failure yields the string "-1", not Nothing, so callers have to compare against that
        ''' text.
        ''' </summary>
        Friend Shared Function getcatguid_byid(ByVal id_cat As Integer) As String

            Dim res As String
            Dim cmd = "select aguid from categories where id_cat=" & id_cat
            Try
                res = CStr(GetFirstRc(cmd))
            Catch ex As Exception
                res = CStr(-1)
            End Try

            Return res
        End Function

        ''' <summary>
        ''' Versions come in whatever order the database returns them. Errors are logged rather than
        ''' thrown, and the data set is disposed either way.
        ''' </summary>
        Friend Shared Function getcatversions(ByVal defbranch As String) As Integer()
            Dim res As Integer()
            Dim ds As New DataSet
            Dim cmd0 As String = " select version from categories where branch = " & DBUnicodeStr(0)
            Try
                RunSQLcmd(String.Format(cmd0, ResolveStr(defbranch)), ds)
                res = Array.CreateInstance(GetType(Integer), ds.Tables(0).Rows.Count)
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    res(i) = ds.Tables(0).Rows(i).Item(0)
                Next
            Catch ex As Exception
                Log.LogError("", ex.ToString)
            Finally
                ds.Dispose()
            End Try
            Return res
        End Function

#End Region

#Region "Properties value format per subcategories"

        ''' <summary>
        ''' Test and assure correct value formating of properties at subcategory level, if not found correct database
        ''' </summary>
        ''' <param name="id_cat">Subcategory id in the database</param>
        ''' <param name="id_prop">Property id in the database</param>
        ''' <param name="unitcls">Property unitclass as returned from database</param>
        ''' <returns>False if the subcategory has been corrected otherwise returns true</returns>
        ''' <remarks>Database update is done automatically and all prop_vals records are updated</remarks>
        Friend Shared Function testunitclass(ByVal id_cat As Long, ByVal id_prop As Long, ByVal unitcls As Integer) As Boolean

            Dim ds As New DataSet
            Dim sql As String = String.Format("where id_cat={0} and id_prop={1}", id_cat, id_prop)
            RunSQLcmd("select nunitclass,nunit from cats_prop " & sql, ds)
            Dim res As Boolean = True
            Try
                ' If there is no cats_prop row, Rows(0) throws, the exception is swallowed, and
                ' the result stays True.
                If CInt(ds.Tables(0).Rows(0).Item("nunitclass")) <> unitcls Then

                    Dim updatecmd As String = "update cats_prop  set nunitclass=1,nunit=1  " & sql
                    Dim errstr As System.Exception = Nothing
                    ExecQuery(updatecmd, errstr)

                    'Find the documents in the subcategry and update the respective values
                    Dim durs As New DataSet
                    RunSQLcmd(String.Format("select id_doc from documents where id_cat={0}", id_cat), durs)
                    If durs.Tables.Count > 0 Then
                        ' Issues one UPDATE per document in the category, each limited to this
                        ' property.
                        For i As Integer = 0 To durs.Tables(0).Rows.Count - 1
                            Dim updateprop As String = String.Format("update prop_vals  set  prop_format=1 where  id_prop={0} and id_doc={1}", id_prop, durs.Tables(0).Rows(i).Item("id_doc"))
                            errstr = Nothing
                            ExecQuery(updateprop, errstr)

                        Next
                    End If
                    Try : durs.Dispose() : Catch : End Try

                    res = False
                End If
            Catch ex As Exception
            Finally
                Try
                    ds.Dispose()
                Catch
                End Try
            End Try
            Return res
		End Function

#End Region

#Region "Load categories"

		''' <summary>
		''' A Default lng falls back to LocalLRS.Lang. VerFilter is raw SQL added after WHERE or
		''' AND, and Nothing or empty means no filter. Returns False only when no reader was opened.
		''' </summary>
		Friend Shared Function loadallcat(ByRef ca As I_CatArray, ByVal lng As AlleVia.Common.Language, ByVal VerFilter As String) As Boolean

			If lng = Common.Language.Default Then lng = LocalLRS.Lang

			Dim cmd As String = Nothing
			' In the default language, branch and specification come straight from categories via
			' select *, so that table's column order must match fillcat's positions. Other
			' languages take them from lngcat, and the rows are not sorted by branch.
			If Settings.DefaultLanguage = lng Then
				If VerFilter > "" Then
                    cmd = String.Format("select * from categories {0} order by branch", "WHERE " & VerFilter)
                Else
                    cmd = String.Format("select * from categories {0} order by branch", "")
                End If
            Else

                cmd = String.Format("select c.id_cat,  l.branch, l.specification, c.scatalog,c.id_norm,c.aguid,c.version, c.navigation, c.lastver, c.dxfcode from categories c, lngcat l where c.id_cat=l.id_cat and l.id_lang={0}", CInt(lng))

                If VerFilter > "" Then
                    cmd &= " AND " & VerFilter
                End If
            End If

            fillReader(cmd)
			If idr Is Nothing Then Return False

			Dim first As Boolean = False
			While idr.Read
				Dim c As I_Category = ca.getNew
				fillcat(idr, c)
				ca.Add(c)
				If Not first Then first = True
			End While
            idr.Close()
            idr.Dispose()
            Return True
		End Function

        ''' <summary>
        ''' Reads one category, with branch and specification in the current language; returns False
        ''' when that id has no lngcat row in that language.
        ''' </summary>
        Friend Shared Function loadcat(ByVal id_cat As Integer, ByRef c As I_Category) As Boolean

            fillReader(String.Format("select c.id_cat , l.branch, l.specification, c.scatalog, c.id_norm, c.aguid,c.version, c.navigation, c.lastver, c.DXFcode from categories c, lngcat l where c.id_cat=l.id_cat and c.id_cat={0} and l.id_lang={1}", id_cat, CInt(LocalLRS.Lang)))
            If idr Is Nothing Then Return False
            Dim res As Boolean
            If idr.Read Then
                res = fillcat(idr, c)
            Else
                res = False
            End If
            idr.Close()
            idr.Dispose()
            Return res

        End Function

        ''' <summary>
        ''' The ids are joined with commas into the IN list; categories without a lngcat row in the
        ''' current language are not returned.
        ''' </summary>
        Friend Shared Function loadcats(ByVal ids_cat As IEnumerable(Of Integer), ByVal ca As I_CatArray) As Boolean

			fillReader(String.Format("select c.id_cat , l.branch, l.specification, c.scatalog, c.id_norm, c.aguid,c.version, c.navigation, c.lastver, c.DXFcode from categories c, lngcat l where c.id_cat=l.id_cat and c.id_cat in ({0}) and l.id_lang={1}", String.Join(",", ids_cat), CInt(LocalLRS.Lang)))
			If idr Is Nothing Then Return False

            While idr.Read
                Dim c As I_Category = ca.getNew
                fillcat(idr, c)
                ca.Add(c)
            End While
            idr.Close()
            idr.Dispose()
            Return True
        End Function

		''' <summary>
		''' Builds the standard document query, adds the categories table to its header, and keeps
		''' only documents whose id_cat matches; ftlfilldocs then fills da.
		''' </summary>
		Friend Shared Function loadcatdoc(ByVal id_cat As Integer, ByVal da As I_SMAPDocArray) As Boolean
			Dim q As SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
			q.header.Add(TBLNames.CATEGORIES)
			q.AddTerm(General.GetTblPrefixStr(TBLNames.DOCUMENTS) + ".id_cat=" + id_cat.ToString())
			Return ftlfilldocs(q.ToString, da)
		End Function

#End Region

#Region "Write categories"

		''' <summary>
		''' Reuses or inserts the category identified by branch and version, sets c.LastVer and
		''' c.ID, and returns True once c.ID has been read.
		''' </summary>
		Friend Shared Function writecat(ByRef c As I_Category) As Boolean

            Dim cmdstr As String

            '' insert categories
            Dim branch As String = ResolveStr(c.Branch)
			Dim resw As Boolean = False

			Dim ds As New DataSet
			' Compared as an integer with c's version. With a stored last version of 2 and c at
			' version 3, c becomes the last version and cat_UpdateLastVer is called for the GUID;
			' c at version 2 gives LastVer False; a vers of -1 skips that call.
			Dim vers As Long = cat_GetLastVersion(c.GUIDVer.GUID)
            If c.GUIDVer.Version.ToInteger > vers Then

                If vers <> -1 _
                    Then cat_UpdateLastVer(c.GUIDVer.GUID)
                c.LastVer = True

            Else

                c.LastVer = False

            End If


            ' An existing row with the same branch and version is reused, whatever its GUID; the
            ' branch text was resolved once above, in c's current language.
            cmdstr = "select id_cat, aguid, id_norm, scatalog, navigation from categories " & _
                " where branch=" & DBUnicodeStr(0) & " and version=" & c.GUIDVer.Version.ToInteger
			RunSQLcmd(String.Format(cmdstr, branch), ds)
			Dim wr As Boolean

			' The stored row is updated only in these cases: its aguid equals Guid.Empty's "n"
			' form and the incoming GUID differs; its id_norm is 0 and Norma is nonzero; its
			' scatalog is "0" and Catalog is nonzero; or the navigation differs.
			If ds.Tables(0).Rows.Count > 0 Then
				Dim aguid As String = Guid.Empty.ToString("n")
				With ds.Tables(0)

					If .Rows(0).Item("aguid") = aguid _
						And c.GUIDVer.GUID <> aguid Then
                        wr = True
                    End If

                    If .Rows(0).Item("id_norm") = 0 _
                        And c.Norma <> 0 Then
                        wr = True

                    End If

					If CStr(.Rows(0).Item("scatalog")).Trim = "0" And c.Catalog <> 0 Then

						wr = True
					End If
					If CStr(.Rows(0).Item("navigation")).Trim <> c.Navigation Then

						wr = True
					End If
					' c takes the existing id_cat whether or not an update follows; updatecat does
					' not write LastVer.
					c.ID = .Rows(0).Item("id_cat")
					If wr Then
						updatecat(c)
					End If
				End With
                resw = True
            Else
                cmdstr = "insert into categories(branch, specification, scatalog, aguid, id_norm,version, navigation, lastver, DXFcode ) values ("
                ' An empty DXFcode is stored as "#", and lastver is written as 1 or 0.
                cmdstr &= DBUnicodeStr(0) & ", " & DBUnicodeStr(1) & ", '{2}', '{3}', {4} ,{5}, '{6}', {7}, '{8}' )"
                cmdstr = String.Format(cmdstr, branch, _
                    ResolveStr(c.Specification), CInt(c.Catalog), Replace(c.GUIDVer.GUID, "'", "''"), CInt(c.Norma), _
                    c.GUIDVer.Version.ToInteger, Replace(c.Navigation, "'", "''"), IIf(c.LastVer, 1, 0), _
                    If(String.IsNullOrEmpty(c.DXFcode), "#", Replace(c.DXFcode, "'", "''")))

                Dim resdb As Boolean
                Dim sqlerr As System.Exception = Nothing
                ' Success is judged by whether the new id_cat can be read back by branch and
                ' version below.
                resdb = ExecQuery(cmdstr, sqlerr)

                Try
                    cmdstr = "select id_cat from categories where " & _
                        " branch=" & DBUnicodeStr(0) & " and " & _
                        " version=" & c.GUIDVer.Version.ToInteger
                    c.ID = GetFirstRc(String.Format(cmdstr, branch))
                    resw = True
                Catch ex As Exception
                    resw = False
                End Try
                If resw Then
                    cmdstr = "insert into lngcat(id_cat, id_lang, branch, specification) values ({0}, {1}, " & DBUnicodeStr(2) & ", " & DBUnicodeStr(3) & ")"
                    ' Writes one lngcat row per supported language. Setting Lang first makes
                    ' c.Branch and c.Specification return that language's text, and Lang is
                    ' restored to LocalLRS.Lang after the loop.
                    For Each lng As Language In Settings.SupportedLanguages
                        ' define language to resolve default GUIDs to default strings in XML
                        DirectCast(c, I_MultiLang).Lang = lng
                        sqlerr = Nothing
                        resdb = ExecQuery(String.Format(cmdstr, c.ID, CInt(lng), ResolveStr(c.Branch), ResolveStr(c.Specification)), sqlerr)
                    Next
                    DirectCast(c, I_MultiLang).Lang = LocalLRS.Lang
                End If
            End If

            Return resw

        End Function

		''' <summary>
		''' Rewrites id_norm, scatalog, aguid and navigation of the row that c.ID names; branch,
		''' version, lastver and DXFcode stay as stored.
		''' </summary>
		Private Shared Sub updatecat(ByVal c As I_Category)

			Dim cmd As String = String.Format("update categories set id_norm = {0}, scatalog='{1}', aguid = '{2}', navigation = '{3}' where id_cat={4}", CInt(c.Norma), CInt(c.Catalog), Replace(c.GUIDVer.GUID, "'", "''"), Replace(c.Navigation, "'", "''"), c.ID)
            Dim errstr As System.Exception = Nothing
            ExecQuery(cmd, errstr)
        End Sub

#End Region

#Region "fill categories"

		''' <summary>
		''' Reads by position, so each query feeding it must list id_cat, branch, specification,
		''' scatalog, id_norm, aguid, version, navigation and lastver in that order; dxfcode is read
		''' by name.
		''' </summary>
		Private Shared Function fillcat(ByVal idr As IDataReader, ByRef c As I_Category) As Boolean

			c.Branch = idr.GetString(1)
			c.ID = idr.GetInt32(0)
			c.Catalog = idr.GetString(3)
			c.GUIDVer = New GUIDVer(idr.GetString(5), idr.GetInt32(6))

			If Administrative.DBInfo.Typ = DBType.Oracle Then
				c.Norma = idr.GetInt32(4)
			Else
				c.Norma = idr.GetInt16(4)
			End If

			c.Specification = idr.GetString(2)
			c.Navigation = idr.GetString(7)

			' lastver is stored as an integer, and only 1 counts as True.
			If Administrative.DBInfo.Typ = DBType.Oracle Then
				c.LastVer = (idr.GetInt32(8) = 1)
			Else
				c.LastVer = (idr.GetInt16(8) = 1)
			End If
			c.DXFcode = idr.Item("dxfcode")
			' Always returns True; a bad row surfaces as an exception from the reader instead.
			Return True
		End Function

		''' <summary>
		''' Returns 0 when the count fails, the same result as an empty category.
		''' </summary>
		Friend Shared Function getdoccountbyidcat(ByVal id_cat As Integer) As Integer
			Dim res As Integer
			Try
				res = CInt(GetFirstRc("select count(id_doc) from documents where id_cat=" & id_cat))
			Catch ex As Exception
				res = 0
			End Try

			Return res
		End Function

		''' <summary>
		''' Adds one language entry per lngcat row of c.ID. A failing row stops the loop and is
		''' logged, and the entries added before it stay.
		''' </summary>
		Friend Shared Sub loadcatml(ByRef c As I_Category)

			Dim cmdstr As String = "select * from lngcat where id_cat=" & c.ID
			Dim ds As New DataSet
			RunSQLcmd(cmdstr, ds)
			Try
				With ds.Tables(0)
					For i As Integer = 0 To .Rows.Count - 1
						c.AddLang(CType(.Rows(i).Item("branch"), String), CType(.Rows(i).Item("specification"), String), CType(.Rows(i).Item("id_lang"), Language))
					Next

				End With
			Catch ex As Exception
				Log.LogError("", ex.ToString)
            End Try
            ds.Dispose()
		End Sub


	    ''' <summary>
	    ''' Load from the database all the documents that have been defined as defaults for categories
		''' </summary>
	    ''' <param name="id_cat">Category id</param>
	    ''' <param name="defs">Default value list</param>
	    ''' <param name="da">Document list</param>
		Friend Shared Sub loadcatdefaults(ByVal id_cat As Integer, ByVal defs As ValueList, ByVal da As I_SMAPDocArray)

            fillReader(" select * from catdefault where id_cat=" & id_cat)
            If idr Is Nothing Then Return
            While idr.Read
				Try
					defs.Add(da(CInt(idr.Item("id_doc"))).Properties.GetValue(idr.Item("id_prop")))
                Catch ex As Exception
                    Log.LogError("", ex.ToString)
                End Try
            End While
            idr.Close()
            idr.Dispose()
        End Sub

        ''' <summary>
        ''' Across several categories, only the first value read for each property is kept. If
        ''' property 5 has defaults from documents 10 and 11, only the one returned first stays, and
        ''' that order is the database's because the query has no ORDER BY.
        ''' </summary>
        Friend Shared Sub loadcatsdefaults(ByVal ids_cat As IEnumerable(Of Integer), ByVal defs As ValueList, ByVal da As I_SMAPDocArray)

            fillReader(" select * from catdefault where id_cat IN (" & String.Join(",", ids_cat) & ")")
            If idr Is Nothing Then Return
            Dim props As New Generic.Dictionary(Of Integer, I_Value)
            While idr.Read
                Try
                    Dim def As I_Value = da(CInt(idr.Item("id_doc"))).Properties.GetValue(idr.Item("id_prop"))
                    If Not props.ContainsKey(def.ID_Prop) _
                    Then props.Add(def.ID_Prop, def)
                Catch ex As Exception
                    Log.LogError("", ex.ToString)
                End Try
            End While
            idr.Close()
            idr.Dispose()
            ' All kept values are added to defs in one call, after the reader is closed.
            defs.AddRange(props.Values)
        End Sub

		''' <summary>
		''' Returns ExecQuery's result; the value's own document and property ids identify the
		''' default.
		''' </summary>
		Friend Overloads Shared Function addcatdefault(ByVal v As I_Value, ByVal id_cat As Integer) As Boolean

            Dim sqlstr As String = String.Format(" insert into catdefault (id_doc,id_prop,id_cat) values ({0},{1},{2})", v.ID_Doc, v.ID_Prop, id_cat)
            Dim err As System.Exception = Nothing
            Return ExecQuery(sqlstr, err)
        End Function

        ''' <summary>
        ''' Deletes every property default that document id_doc supplies for the category, not just
        ''' one property's.
        ''' </summary>
        Friend Overloads Shared Sub deletecatdefault(ByVal id_doc As Integer, ByVal id_cat As Integer)

            Dim sqlstr As String = String.Format(" delete from catdefault where id_cat={0} and id_doc={1}", id_cat, id_doc)
            Dim err As System.Exception = Nothing
            ExecQuery(sqlstr, err)
        End Sub

#End Region

    End Class
End Namespace
