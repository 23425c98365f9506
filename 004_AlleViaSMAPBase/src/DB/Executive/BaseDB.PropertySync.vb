Imports AlleVia.Common
Imports System.Text
Imports AlleVia.Common.Streams

Imports AlleVia.SMAP.Base.DB.Filter

Namespace DB.Executive

    Partial Public Class BaseDB

        ''' <summary>
        ''' Loads into d the newest document with the given original name and revision. Sorting by
        ''' revision and then version, both descending, puts the highest version first. For example,
        ''' with versions 1, 2 and 3 of revision 2, the row for version 3 leads the result that
        ''' m_getdoc reads.
        ''' </summary>
        Friend Shared Sub rvgetlatestversionorig(ByVal origname As String, ByVal rev As Integer, ByRef d As I_SMAPDocument)

            Dim sel As SqlHelper.SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
            ' DBUnicodeStr(0) leaves a {0} placeholder in the format, so String.Format on the next
            ' line can insert the name as a database string literal. The column is qualified with
            ' the documents table prefix from GetTblPrefixStr.
            Dim termfmt As String = General.GetTblPrefixStr(TBLNames.Documents) + ".origdoc=" + DBUnicodeStr(0)
            sel.AddTerm(String.Format(termfmt, origname))
            ' termfmt is reused for the second condition; rev is formatted as a bare number with
            ' no quoting.
            termfmt = General.GetTblPrefixStr(TBLNames.Documents) + ".revision={0}"
            sel.AddTerm(String.Format(termfmt, rev))
            ' Because both columns sort descending, the highest revision comes first, and within
            ' it the highest version.
            sel.order = String.Format("{0}.revision desc, {0}.version desc", General.GetTblPrefixStr(TBLNames.Documents))
            m_getdoc(sel.ToString(), d)

        End Sub

        ''' <summary>
        ''' Works like rvgetlatestversionorig but filters on parentdoc and not on revision. The
        ''' first row is therefore the highest version of the highest revision found under that
        ''' parent, across all revisions.
        ''' </summary>
        Friend Shared Sub rvgetlatestrevisionparent(ByVal parentname As String, ByRef d As I_SMAPDocument)
            Dim sel As SqlHelper.SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
            Dim termfmt As String = General.GetTblPrefixStr(TBLNames.Documents) + ".parentdoc=" + DBUnicodeStr(0)
            sel.AddTerm(String.Format(termfmt, parentname))
            sel.order = String.Format("{0}.revision desc, {0}.version desc", General.GetTblPrefixStr(TBLNames.Documents))
            m_getdoc(sel.ToString, d)
        End Sub

        ''' <summary>
        ''' Fills da with every document whose parentdoc matches, using ftlfilldocs. No order is
        ''' set, so rows arrive in whatever order the database returns them.
        ''' </summary>
        Friend Shared Sub rvGetDocsbyParent(ByVal parentname As String, ByRef da As I_SMAPDocArray)
            Dim sel As SqlHelper.SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
            Dim termfmt As String = General.GetTblPrefixStr(TBLNames.Documents) + ".parentdoc=" + DBUnicodeStr(0)
            sel.AddTerm(String.Format(termfmt, parentname))
            ftlfilldocs(sel.ToString, da)
        End Sub

        ''' <summary>
        ''' The argument is matched against the origdoc column. All matching rows come back in a new
        ''' DataSet, filled through RunSQLcmd, newest revision and version first.
        ''' </summary>
        Friend Shared Function rvgetdocsbyorig(ByVal parentname As String) As DataSet
            Dim sel As SqlHelper.SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
            Dim termfmt As String = General.GetTblPrefixStr(TBLNames.Documents) + ".origdoc=" + DBUnicodeStr(0)
            sel.AddTerm(String.Format(termfmt, parentname))
            sel.order = String.Format("{0}.revision desc, {0}.version desc", General.GetTblPrefixStr(TBLNames.Documents))
            Dim ds As New DataSet
            RunSQLcmd(sel.ToString, ds)
            Return ds
        End Function

        ''' <summary>
        ''' Looks a document up by its partfile column.
        ''' </summary>
        Friend Shared Sub rvgetdocbyfilename(ByVal filename As String, ByRef d As I_SMAPDocument)
            Dim sel As SqlHelper.SQLSelect = DocSQLSelect.CreateSelect(General.DocAll)
            Dim termfmt As String = General.GetTblPrefixStr(TBLNames.Documents) + ".partfile=" + DBUnicodeStr(0)
            ' The filename goes through ResolveStr, then General.RemoveWhiteSpace with " _", and
            ' is then prefixed with "#@". Only partfile values stored in exactly that form will
            ' match.
            sel.AddTerm(String.Format(termfmt, "#@" + General.RemoveWhiteSpace(ResolveStr(filename), " _")))
            m_getdoc(sel.ToString, d)
        End Sub

        Friend Shared Sub rvsetlastrev(ByVal id As Integer, ByVal lastrev As Boolean)
            ' lastrev is written as the literal 1 or 0 on the single row whose id_doc equals id.
            Dim sql As String = "update documents set lastrev=" & CStr(IIf(lastrev, "1", "0")) & " where id_doc=" & CStr(id)
            ' The Boolean result of ExecQuery is discarded, so callers are not told if the update
            ' failed.
            ExecQuery(sql)
        End Sub


#Region "CUSTOM PROPERTIES"
        ''' <summary>
        ''' Attaches custom property values to documents. In each tuple, Item1 is the property name,
        ''' Item2 the string value and Item3 the aguid. A property is resolved by aguid, then by
        ''' name, and is created if neither matches. A value row is then added per document when
        ''' none exists. The method returns False at the first failed insert, and earlier writes are
        ''' kept; otherwise it returns True.
        ''' </summary>
        Friend Shared Function AddCustomPropsByDocId(ByVal docsIds As IEnumerable(Of Integer), ByVal newProps As IEnumerable(Of Tuple(Of String, String, String)), ByVal skipIfExist As Boolean) As Boolean
            ' When skipIfExist is False, the whole call is refused if any status 0 document
            ' already holds a value for any of the given names. When it is True, this check is
            ' skipped and duplicates are avoided per document below.
            If skipIfExist = False AndAlso ExistsPropIdDocId(newProps) Then
                Return False
            End If

            ' Access spells the upper-case function UCase and other databases spell it UPPER. The
            ' name is also upper-cased with ToUpper, so name matches ignore case.
            Dim ichar As String = CStr(IIf(Administrative.DBInfo.Typ = DBType.ACCESS, "UCase", "UPPER"))
            Dim PropExist = False
            Dim tpId As Object

            For Each prpVal In newProps
                PropExist = False
                ' The aguid lookup comes first, so a property whose aguid matches Item3 is reused
                ' even if its name differs.
                tpId = GetFirstRCEx("select id_prop from properties where aguid = '" & ResolveStr(prpVal.Item3) & "'")
                If tpId Is Nothing Then
                    ' Next, any property that already has a name row matching Item1 in any
                    ' language is reused.
                    tpId = GetFirstRCEx("select id_prop from lngProp where " & ichar & "(name) = '" & ResolveStr(prpVal.Item1.ToUpper) & "'")
                    If tpId Is Nothing Then
                        ' A new property gets smap_type 400, unitclass 0 and visible 1. The insert
                        ' does not return the new id, so it is read back by aguid afterwards.
                        Dim sql As String = "INSERT INTO properties (smap_type, aguid,unitclass,visible) VALUES (400,'" & ResolveStr(prpVal.Item3) & "', 0,1)"
                        If Not ExecQuery(sql) Then
                            Return False
                        End If
                        tpId = GetFirstRCEx("select id_prop from properties where aguid = '" & ResolveStr(prpVal.Item3) & "'")

                        'insert prop lang
                        For Each l As Language In Settings.SupportedLanguages
                            ' One name row is written per supported language, all with the same
                            ' name. ExecQuery results are ignored here, so a failed name row does
                            ' not abort the call.
                            Dim langSql As String = "INSERT INTO lngProp (id_prop, id_lang, name) VALUES (" & tpId.ToString & ", " & CInt(l).ToString & ",'" & ResolveStr(prpVal.Item1) & "')"
                            ExecQuery(langSql)
                        Next
                    End If
                End If

                ' PropExist is set to False at the top of each pass, so this block runs for every
                ' property in newProps.
                If PropExist = False Then
                    'insert prop value
                    For Each docid As Integer In docsIds
                        'Check only attended doc
                        Dim exist = GetFirstRCEx("select top 1 id_doc from documents where id_doc = " & docid.ToString & " and status = 1")

                        ' The document is processed only when no row with this id and status 1
                        ' exists.
                        If exist Is Nothing Then
                            'Check property val exist
                            exist = GetFirstRCEx("select top 1 pv.id_doc from (prop_vals pv inner join lngprop ln ON (pv.id_prop = ln.id_prop and " & ichar & "(ln.name) = '" & ResolveStr(prpVal.Item1.ToUpper) & "')) inner join documents d ON (pv.id_doc = d.id_doc and d.status = 0) where pv.id_doc = " & docid.ToString)
                            If Administrative.DBInfo.Typ <> DBType.ACCESS Then
                                exist = GetFirstRCEx("select top 1 pv.id_doc from prop_vals pv inner join lngprop ln ON pv.id_prop = ln.id_prop and " & ichar & "(ln.name) = '" & ResolveStr(prpVal.Item1.ToUpper) & "' inner join documents d ON pv.id_doc = d.id_doc and d.status = 0 where pv.id_doc = " & docid.ToString)
                            End If

                            ' A value row is inserted only when none was found, so repeating the
                            ' call does not duplicate values. The value goes into strval, with
                            ' numval 0 and prop_format 1.
                            If exist Is Nothing Then
                                Dim sql As String = "INSERT INTO prop_vals (id_doc,id_prop, numval, strval,prop_format) VALUES (" & docid.ToString & "," & tpId.ToString & ",0,'" & ResolveStr(prpVal.Item2) & "',1)"
                                If Not ExecQuery(sql) Then
                                    Return False
                                End If
                            End If
                        End If
                    Next
                    PropExist = True
                End If

            Next
            ' True is also returned when newProps is empty.
            Return True
        End Function

        ''' <summary>
        ''' Works like AddCustomPropsByDocId, except that the targets are categories. Each property
        ''' is linked to each category through cats_prop. A value row is then added to every status
        ''' 0 document in that category that lacks one. Returns False at the first failed insert.
        ''' </summary>
        Friend Shared Function AddCustomPropsByCatId(ByVal catsIds As IEnumerable(Of Integer), ByVal newProps As IEnumerable(Of Tuple(Of String, String, String)), ByVal skipIfExist As Boolean) As Boolean
            If skipIfExist = False AndAlso ExistsPropIdDocId(newProps) Then
                Return False
            End If

            Dim ichar As String = CStr(IIf(Administrative.DBInfo.Typ = DBType.ACCESS, "UCase", "UPPER"))
            Dim PropExist = False
            Dim tpId As Object

            For Each prpVal In newProps
                PropExist = False
                tpId = GetFirstRCEx("select id_prop from properties where aguid = '" & ResolveStr(prpVal.Item3) & "'")
                If tpId Is Nothing Then
                    tpId = GetFirstRCEx("select id_prop from lngProp where " & ichar & "(name) = '" & ResolveStr(prpVal.Item1.ToUpper) & "'")
                    If tpId Is Nothing Then
                        Dim sql As String = "INSERT INTO properties (smap_type, aguid,unitclass,visible) VALUES (400,'" & ResolveStr(prpVal.Item3) & "', 0,1)"
                        If Not ExecQuery(sql) Then
                            Return False
                        End If
                        tpId = GetFirstRCEx("select id_prop from properties where aguid = '" & ResolveStr(prpVal.Item3) & "'")

                        'insert prop lang
                        For Each l As Language In Settings.SupportedLanguages
                            Dim langSql As String = "INSERT INTO lngProp (id_prop, id_lang, name) VALUES (" & tpId.ToString & ", " & CInt(l).ToString & ",'" & ResolveStr(prpVal.Item1) & "')"
                            ExecQuery(langSql)
                        Next
                    End If
                End If

                If PropExist = False Then
                    'insert prop value
                    For Each catid As Integer In catsIds
                        ' The link check uses the resolved id_prop rather than the name, so an
                        ' existing link for this category is reused.
                        Dim exist = GetFirstRCEx("select top 1 id_cat from cats_prop where id_cat = " & catid.ToString & " and id_prop = " & tpId.ToString)

                        If exist Is Nothing Then
                            ' A new link stores '#' for svariable, custunit and label, with unit
                            ' 1, order 0 and flags 0. synchronizesmapproperty writes the same '#'
                            ' for an empty custom unit or label.
                            Dim sql As String = "INSERT INTO cats_prop (id_cat,id_prop,svariable,nunit,custunit,porder,pflags,label) VALUES (" & catid.ToString & "," & tpId.ToString & ",'#',1,'#',0,0,'#')"
                            If Not ExecQuery(sql) Then
                                Return False
                            End If
                        End If

                        Dim dt As New DataTable()
                        ' If RunSQLQuery returns False, this category's documents are skipped
                        ' without failing the call.
                        If RunSQLQuery("select id_doc from documents where id_cat = " & catid.ToString & " and status = 0", dt) Then
                            For Each row As DataRow In dt.Rows
                                ' Same per-document duplicate check as in AddCustomPropsByDocId.
                                ' The parenthesised form is used on Access, and the plain form
                                ' replaces it elsewhere.
                                exist = GetFirstRCEx("select top 1 pv.id_doc from (prop_vals pv inner join lngprop ln ON (pv.id_prop = ln.id_prop and " & ichar & "(ln.name) = '" & ResolveStr(prpVal.Item1.ToUpper) & "')) inner join documents d ON (pv.id_doc = d.id_doc and d.status = 0) where pv.id_doc = " & CInt(row(0)).ToString)
                                If Administrative.DBInfo.Typ <> DBType.ACCESS Then
                                    exist = GetFirstRCEx("select top 1 pv.id_doc from prop_vals pv inner join lngprop ln ON pv.id_prop = ln.id_prop and " & ichar & "(ln.name) = '" & ResolveStr(prpVal.Item1.ToUpper) & "' inner join documents d ON pv.id_doc = d.id_doc and d.status = 0 where pv.id_doc = " & CInt(row(0)).ToString)
                                End If

                                If exist Is Nothing Then
                                    Dim sql As String = "INSERT INTO prop_vals (id_doc,id_prop, numval, strval,prop_format) VALUES (" & CInt(row(0)).ToString & "," & tpId.ToString & ",0,'" & ResolveStr(prpVal.Item2) & "',1)"
                                    If Not ExecQuery(sql) Then
                                        Return False
                                    End If
                                End If
                            Next
                        End If
                    Next
                    PropExist = True
                End If

            Next
            Return True
        End Function

        ''' <summary>
        ''' Returns True when any status 0 document has a value for any of the names in newProps.
        ''' All the names go into one IN list. For example, "Width" and "Depth" produce IN
        ''' ('WIDTH','DEPTH').
        ''' </summary>
        Private Shared Function ExistsPropIdDocId(ByVal newProps As IEnumerable(Of Tuple(Of String, String, String))) As Boolean
            Dim sql As New StringBuilder()
            Dim count = 0
            If Administrative.DBInfo.Typ = DBType.ACCESS Then
                sql.Append("select top 1 pv.id_doc from (prop_vals pv ")
                sql.Append("inner join lngprop ln ON (pv.id_prop = ln.id_prop and UCase(ln.name) IN (")
            Else
                sql.Append("select top 1 pv.id_doc from prop_vals pv ")
                sql.Append("inner join lngprop ln ON pv.id_prop = ln.id_prop and UPPER(ln.name) IN (")
            End If

            For Each prpVal In newProps
                sql.Append("'")
                sql.Append(ResolveStr(prpVal.Item1.ToUpper()))
                sql.Append("'")
                ' A comma follows every name except the last. Count() is evaluated on each pass,
                ' so newProps is enumerated again each time.
                If count < newProps.Count() - 1 Then
                    sql.Append(",")
                End If
                count += 1
            Next

            ' Closes the IN list. The Access branch also closes the two parentheses opened before
            ' the first join.
            sql.Append(") ")
            If Administrative.DBInfo.Typ = DBType.ACCESS Then
                sql.Append(")) inner join documents d ON (pv.id_doc = d.id_doc and d.status = 0)")
            Else
                sql.Append("inner join documents d ON pv.id_doc = d.id_doc and d.status = 0")
            End If
            ' GetFirstRCEx yielding Nothing means no matching row was found.
            Dim x = GetFirstRCEx(sql.ToString())
            If x Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function

#End Region

        ''' <summary>
        ''' Returns the unitclass of one property. If GetFirstRc throws, or its value cannot be
        ''' converted, the method returns -1 cast to UNIT_CLASS.
        ''' </summary>
        Friend Shared Function getpropunitclass(ByVal id As Integer) As UNIT_CLASS

            Dim s As String = " select unitclass from properties where id_prop=" & id
            Try
                Return CType(GetFirstRc(s), UNIT_CLASS)
            Catch ex As Exception
                getpropunitclass = CType(-1, UNIT_CLASS)
            End Try


        End Function

        ''' <summary>
        ''' Collects the property ids used by the categories in c. A -1 in c selects every category,
        ''' and a -2 selects project properties. Any other list is turned into a temporary category
        ''' table, which restricts the queries. Properties with smap_type 300 or 350 are added
        ''' whenever c holds neither -1 nor -2.
        ''' </summary>
        Friend Shared Function getallcatprops(ByVal c As CatListID, ByVal bExcludeInvisibleChars As Boolean) As PropertyIDList
            Dim ids As New IDSet
            getallcatprops = New PropertyIDList
            Dim cat As String = ""

            Dim sel As New SQLSelect
            ' -1 is tested before -2, so a list holding both is treated as all categories.
            If c.Contains(-1) Then 'all cats
                fillReader("select distinct(id_prop) from doc_prop_vals where id_cat = -1 order by id_prop ")
                While idr.Read
                    ids.Add(idr.GetInt32(0))
                End While
                ' Each query reuses the shared idr, so the previous reader is cleared before
                ' fillReader opens the next one.
                _ClearIDR()
                fillReader("select id_prop from properties where smap_type in (300, 350)")
                While idr.Read
                    ids.Add(idr.GetInt32(0))
                End While
            ElseIf c.Contains(-2) Then 'all projects
                ' Project mode unions ids from pj_prop_val, from pc_prop_val, and from values of
                ' documents listed in proj_doc.
                fillReader("SELECT DISTINCT id_prop FROM pj_prop_val")
                While idr.Read
                    ids.Add(idr.GetInt32(0))
                End While
                _ClearIDR()
                fillReader("SELECT DISTINCT id_prop FROM pc_prop_val")
                While idr.Read
                    ids.Add(idr.GetInt32(0))
                End While
                _ClearIDR()
                fillReader("SELECT DISTINCT prop_vals.id_prop FROM proj_doc INNER JOIN prop_vals ON proj_doc.id_doc = prop_vals.id_doc")
                While idr.Read
                    ids.Add(idr.GetInt32(0))
                End While
            Else 'all selected cats

                Dim resolver As New Catresolver
                ' Getsqlfromlist gives the name of a category table that is joined as cattmp and
                ' dropped at the end of this branch. An empty string means no category filter, so
                ' the queries run over all rows.
                cat = resolver.Getsqlfromlist(c)
                If cat <> "" Then
                    sel.header.Add("cattmp", cat)
                    sel.AddTerm("cattmp.id_cat = doc_prop_vals.id_cat")
                End If

                If sel Is Nothing Then
                    Return getallcatprops
                End If
                ' The first query takes distinct ids from doc_prop_vals, restricted to the
                ' resolved categories.
                sel.header.Add("", "doc_prop_vals")
                sel.sel = "distinct doc_prop_vals.id_prop"
                sel.order = "doc_prop_vals.id_prop"
                fillReader(sel.ToString)
                While idr.Read
                    ids.Add(idr.GetInt32(0))
                End While
                ' sel is cleared so the next query starts with no header or terms left over from
                ' the previous one.
                sel.Clear()
                If cat <> "" Then
                    sel.header.Add("cattmp", cat)
                    sel.AddTerm("cattmp.id_cat = " & General.GetTblPrefixStr(TBLNames.Documents) & ".id_cat")
                End If

                ' The second query takes distinct ids from properties, listing the documents table
                ' too, with the category join when a filter exists.
                sel.header.Add(TBLNames.properties) ' custom document properties
                sel.header.Add(TBLNames.Documents)
                sel.sel = "distinct " & General.GetTblPrefixStr(TBLNames.properties) & ".id_prop"
                fillReader(sel.ToString)
                While idr.Read
                    ids.Add(idr.GetInt32(0))
                End While
                _ClearIDR()
                fillReader("select id_prop from properties where smap_type in (300, 350)")
                While idr.Read
                    ids.Add(idr.GetInt32(0))
                End While
                _ClearIDR()
                ' Removes ids whose every cats_prop row in the selected categories is hidden; one
                ' visible row keeps the id. Trace for id 7: a hidden row then a visible row puts
                ' it in invisib, then removes it and adds it to vis. A visible row then a hidden
                ' row finds it already in vis. Either way id 7 is kept.
                If bExcludeInvisibleChars Then
                    sel.Clear()
                    If cat <> "" Then
                        sel.header.Add("cattmp", cat)
                        sel.AddTerm("cattmp.id_cat = " & General.GetTblPrefixStr(TBLNames.cats_prop) & ".id_cat")
                    End If
                    sel.header.Add(TBLNames.cats_prop)
                    sel.sel = "distinct " & General.GetTblPrefixStr(TBLNames.cats_prop) & ".id_prop, " & General.GetTblPrefixStr(TBLNames.cats_prop) & ".pflags"
                    fillReader(sel.ToString)
                    Dim propid As Integer
                    Dim invisib As New Hashtable
                    Dim vis As New Hashtable
                    While idr.Read
                        propid = idr.GetInt32(0)
                        If General.IsFlagHidden(CType(idr.GetInt32(1), PROP_FLAG)) Then
                            If Not vis.ContainsKey(propid) Then
                                invisib(propid) = propid
                            End If
                        Else
                            If invisib.ContainsKey(propid) Then
                                invisib.Remove(propid)
                            End If
                            If Not vis.ContainsKey(propid) Then
                                vis.Add(propid, propid)
                            End If
                        End If
                    End While
                    For Each propid In invisib.Keys
                        ids.Remove(propid)
                    Next
                End If
                ' The temporary category table is dropped only in this branch, where it was
                ' created.
                If cat <> "" Then Administrative.DropTempTable(cat)
            End If
            ' Releases the last reader for all three branches before the collected ids are copied
            ' into the result.
            _ClearIDR()
            getallcatprops.AddFrom(ids)

        End Function

        ''' <summary>
        ''' Hides a property by setting visible=0. Its name rows, links and values stay in place.
        ''' The synchronize methods below set visible back to 1 when they match the property.
        ''' </summary>
        Friend Shared Function remove_property(ByVal id_prop As Integer) As Boolean

            Dim s As String = "update properties set visible=0 where id_prop=" & id_prop

            Return ExecQuery(s)

        End Function


        ''' <summary>
        ''' Makes sure p exists in properties and sets p.ID. CUSTOM properties and properties
        ''' without a GUID are matched by name in the default language. Properties with a GUID are
        ''' matched by aguid. A matched row is made visible, and an unmatched one is added. rc keeps
        ''' the enum's default value when an add fails.
        ''' </summary>
        Friend Shared Function synchronizestdcustproperty(ByRef p As I_Property) As SYNCHRONIZE_CMD
            If p.SmapType = PROP_CLASS.CUSTOM Then
                Return _synchrocustom(p)
            Else
                'synchronize the property by its guid
                'if p.GUIDProp = General.EMPTY_GUID then it is synchronized by label,
                '	if it does not exist an empty guid prop will be added
                'if p.GUIDProp <> General.EMPTY_GUID then
                '	select properties with guid as key
                '	if exists then make the existing prop visible
                '	if it does not exist, add new prop with guid value
                Dim s As String
                Dim rc As SYNCHRONIZE_CMD
                Dim idd As Integer
                Dim ag As String = ""

                If p.GUIDProp <> General.EMPTY_GUID Then
                    s = "select id_prop from properties where aguid='" & ResolveStr(p.GUIDProp) & "' "
                    Try
                        ' Any exception here sends control to the Catch, including one from CType
                        ' converting the lookup result. The Catch adds the property as new.
                        idd = CType(GetFirstRc(s), Integer)
                        p.ID = idd
                        Dim us As String = "update properties set visible=1 where id_prop=" & idd
                        ExecQuery(us)
                        Return SYNCHRONIZE_CMD.ACTION_EXECUTED_OK
                    Catch
                        If _synchroaddprop(p) Then
                            rc = SYNCHRONIZE_CMD.ACTION_EXECUTED_OK
                        End If
                        p.Lang = LocalLRS.Lang
                        Return rc
                    End Try

                Else
                    'check existence by label
                    '1. try to get the id from the db
                    'empty id cant't be found, because we are not looking for virtual props in this method
                    p.Lang = Settings.DefaultLanguage
                    ' The name match also requires the same smap_type and unitclass. A known name
                    ' with a different unit class is therefore added as a new property.
                    _synchrogetidg(p, idd, ag)
                    If idd <> -1 Then
                        'property already exists
                        rc = SYNCHRONIZE_CMD.ACTION_EXECUTED_OK
                        p.ID = idd
                        Dim us As String = "update properties set visible=1 where id_prop=" & idd
                        ExecQuery(us)
                        ' The result of _synchroupdateguid is not used; rc is already
                        ' ACTION_EXECUTED_OK.
                        _synchroupdateguid(p, ag)
                    Else
                        'p's guid is empty
                        If _synchroaddprop(p) Then
                            rc = SYNCHRONIZE_CMD.ACTION_EXECUTED_OK
                        End If
                    End If
                    ' p.Lang was switched to the default language for the name lookup and is
                    ' restored to LocalLRS.Lang here.
                    p.Lang = LocalLRS.Lang
                    Return rc
                End If
            End If
        End Function

        ''' <summary>
        ''' Finds a property by type, unit class and default-language name. It returns id -1 and an
        ''' empty ag when none matches. On a match it also sets visible=1 on that row. The reader is
        ''' closed before ExecQuery runs the update.
        ''' </summary>
        Private Shared Sub _synchrogetidg(ByVal p As I_Property, ByRef id As Integer, ByRef ag As String)
            id = -1
            ag = ""
            ' DBUnicodeStr(3) supplies the placeholder for the fourth format argument, the
            ' resolved name.
            fillReader(String.Format("select p.id_prop, p.aguid  from properties p, lngprop l where (l.id_prop=p.id_prop) and p.smap_type={0} and p.unitclass={1} and l.id_lang={2} and l.name=" & DBUnicodeStr(3), CInt(p.SmapType), CInt(p.UnitClass), CInt(Settings.DefaultLanguage), ResolveStr(p.Name)))
            If idr IsNot Nothing Then
                If idr.Read Then
                    id = idr.GetInt32(0)
                    ag = idr.GetString(1)

                    idr.Close()
                    idr.Dispose()

                    Dim us As String = "update properties set visible=1 where id_prop=" & id
                    ExecQuery(us)

                Else
                    idr.Close()
                    idr.Dispose()
                    Return
                End If
            End If
        End Sub

        ''' <summary>
        ''' Custom properties are matched only by name, type and unit class, never by aguid first.
        ''' When a match is found, its stored GUID is reconciled with p's through
        ''' _synchroupdateguid.
        ''' </summary>
        Private Shared Function _synchrocustom(ByRef p As I_Property) As SYNCHRONIZE_CMD
            Dim rc As SYNCHRONIZE_CMD
            Dim id As Integer
            Dim ag As String = ""
            p.Lang = Settings.DefaultLanguage
            _synchrogetidg(p, id, ag)
            If id <> -1 Then
                'property already exists
                rc = SYNCHRONIZE_CMD.ACTION_EXECUTED_OK
                p.ID = id
                _synchroupdateguid(p, ag)
            Else
                If _synchroaddprop(p) Then rc = SYNCHRONIZE_CMD.ACTION_EXECUTED_OK

            End If
            p.Lang = LocalLRS.Lang
            Return rc
        End Function

        ''' <summary>
        ''' Inserts a properties row, then one name row per supported language. On Access the id is
        ''' computed as max(id_prop)+1, or 1 on an empty table; other databases assign it
        ''' themselves. The id is then read back as max(id_prop). For example, with a maximum of 41,
        ''' Access inserts 42 and reads 42 back. Returns True only when that read-back succeeds.
        ''' </summary>
        Private Shared Function _synchroaddprop(ByRef p As I_Property) As Boolean
            Dim sql As String = ""
            Dim ris As SYNCHRONIZE_CMD
            Dim pid As Integer
            If Administrative.DBInfo.Typ = DBType.ACCESS Then
                fillReader("select max(id_prop)from properties")
                If idr.Read Then
                    pid = 1
                    If idr(0) IsNot System.DBNull.Value Then
                        pid = CInt(idr(0)) + 1
                    End If
                    sql = "insert into properties(id_prop, smap_type,  aguid,  unitclass, visible) values "
                    sql &= "({0}, {1},  '{2}', {3}, 1  ) "
                    sql = String.Format(sql, pid.ToString, CInt(p.SmapType), ResolveStr(p.GUIDProp), CInt(p.UnitClass))
                End If
            Else


                sql = "insert into properties( smap_type,  aguid,  unitclass, visible) values "
                sql &= "(  {0},  '{1}', {2}, 1  ) "
                sql = String.Format(sql, CInt(p.SmapType), ResolveStr(p.GUIDProp), CInt(p.UnitClass))
            End If


            If ExecQuery(sql) Then
                Dim s As String

                Dim id As Integer
                Try

                    id = CType(GetFirstRc("select max(id_prop) as mx from properties"), Integer)
                    p.ID = id
                    ris = SYNCHRONIZE_CMD.ACTION_EXECUTED_OK
                Catch e As Exception
                    ris = SYNCHRONIZE_CMD.GENERIC_ERROR
                End Try
                s = "insert into lngprop (id_prop, id_lang, name) values ({0}, {1}, " & DBUnicodeStr(2) & ")"
                If ris = SYNCHRONIZE_CMD.ACTION_EXECUTED_OK Then
                    For Each l As LANGUAGE In Settings.SupportedLanguages
                        ' p.Lang is set to each language while that language's row is written, and
                        ' reset to LocalLRS.Lang after the loop. The results of the name inserts
                        ' are ignored.
                        p.Lang = l
                        Dim ss As String = String.Format(s, p.ID, CInt(l), ResolveStr(p.Name))
                        ExecQuery(ss)
                    Next
                    p.Lang = LocalLRS.Lang
                End If
            End If
            Return ris = SYNCHRONIZE_CMD.ACTION_EXECUTED_OK
        End Function

        ''' <param name="dbguid">
        ''' the GUID stored in the db
        ''' </param>
        Private Shared Function _synchroupdateguid(ByRef p As I_Property, ByVal dbguid As String) As SYNCHRONIZE_CMD
            'the property is in the db, check the guid
            'guid has empty value: we have to update it
            'guid has a value: if the same, nothing to do else error: same label from different kind of code!
            If dbguid = "" Then
                ' A stored empty string counts as nothing to reconcile, unlike a stored
                ' General.EMPTY_GUID.
                Return SYNCHRONIZE_CMD.NO_SYNCHRONIZATION_NEEDED
            End If
            If p.GUIDProp <> General.EMPTY_GUID Then
                If p.GUIDProp = dbguid Then
                ElseIf dbguid = General.EMPTY_GUID Then
                    ' The database holds EMPTY_GUID while p has a GUID, so p's GUID is written
                    ' into the row and the row is made visible. The result is
                    ' OY_SYNCHRONIZATION_ERROR when the update succeeds and GENERIC_ERROR when it
                    ' fails.
                    Dim s As String = String.Format("update properties set aguid='{0}', visible=1 where id_prop={1}", ResolveStr(p.GUIDProp), p.ID)
                    If ExecQuery(s) Then
                        Return SYNCHRONIZE_CMD.OY_SYNCHRONIZATION_ERROR
                    Else
                        Return SYNCHRONIZE_CMD.GENERIC_ERROR
                    End If
                Else
                    ' Both GUIDs are set but differ; the row is left unchanged.
                    Return SYNCHRONIZE_CMD.GENERIC_ERROR
                End If
            Else
                ' p has no GUID, so it takes the stored one when that is not EMPTY_GUID. The
                ' caller's object then carries the database GUID.
                If dbguid <> General.EMPTY_GUID Then
                    p.GUIDProp = dbguid
                End If
                Return SYNCHRONIZE_CMD.ACTION_EXECUTED_OK

            End If

        End Function


        ''' <summary>
        ''' Writes a category link row straight from p's fields, with no existence check. An empty
        ''' CustomUnit or Label is stored as "#". Returns GENERIC_ERROR or ACTION_EXECUTED_OK
        ''' according to ExecQuery.
        ''' </summary>
        Friend Shared Function synchronizesmapproperty(ByRef p As I_SMAPProperty) As SYNCHRONIZE_CMD
            Dim s As String = String.Format("insert into cats_prop(id_cat, id_prop, svariable,  nunit, porder, pflags, custunit, label) values ({0}, {1}, '{2}', {3}, {4}, {5}, " & DBUnicodeStr(6) & ", " & DBUnicodeStr(7) & ")", p.id_cat, _
                                            p.ID, ResolveStr(p.Variable), _
                                            CType(p.Unit, Int32), p.Order, CInt(p.Flags), ResolveStr(CStr(IIf(p.CustomUnit = "", "#", p.CustomUnit))), ResolveStr(CStr(IIf(String.IsNullOrEmpty(p.Label) = True, "#", p.Label))))

            If Not ExecQuery(s) Then
                Return SYNCHRONIZE_CMD.GENERIC_ERROR
            Else
                Return SYNCHRONIZE_CMD.ACTION_EXECUTED_OK
            End If


        End Function

        Friend Shared Sub getcatsprop(ByVal id_cat As Integer, ByRef sa As I_SMAPPropArray)
            ' Each row carries all cats_prop columns plus name, smap_type, aguid and unitclass.
            ' The name is taken in LocalLRS.Lang, so a property with no name row in that language
            ' is left out. No order is set.
            fillReader(String.Format("select cp.*, l.name as name,pr.smap_type,pr.aguid,pr.unitclass from properties pr, cats_prop cp , lngprop l where cp.id_prop=pr.id_prop and l.id_prop=pr.id_prop and cp.id_cat={0}  and id_lang={1} ", id_cat, CInt(LocalLRS.Lang)))
            ' When fillReader leaves idr as Nothing, sa is returned unchanged.
            If idr Is Nothing Then Exit Sub


            While idr.Read
                Dim ps As I_SMAPProperty = sa.getNew
                ' fillcatprop maps the current reader row onto the new item before it is added to
                ' sa.
                fillcatprop(idr, ps)
                sa.Add(ps)
            End While
            idr.Close()
            idr.Dispose()

        End Sub


    End Class

End Namespace
