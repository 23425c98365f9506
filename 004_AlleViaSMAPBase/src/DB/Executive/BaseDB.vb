Imports System
Imports AlleVia.Common
Imports AlleVia.SMAP.Base.DB.Executive
Imports AlleVia.SMAP.Base.DB.Administrative

Namespace DB.Executive
  Partial Public Class BaseDB
    Friend Shared Property myconn As IDbConnection
      Get
        Return DBInfo.Myconn
      End Get
      Set(ByVal value As IDbConnection)
        DBInfo.Myconn = value
      End Set
    End Property
    Friend Shared Property myadapt As IDbDataAdapter
      Get
        Return DBInfo.MyAdapt
      End Get
      Set(ByVal value As IDbDataAdapter)
        DBInfo.MyAdapt = value
      End Set
    End Property
    Friend Shared Property mycmd As IDbCommand
      Get
        Return DBInfo.Mycmd
      End Get
      Set(ByVal value As IDbCommand)
        DBInfo.Mycmd = value
      End Set
    End Property
    ''' <summary>
    ''' Shared reader that the methods here read right after calling fillReader, so only one result
    ''' set can be read through it at a time.
    ''' </summary>
    Friend Shared idr As IDataReader
    Private Shared LastAccess2DB As Date = Nothing
#Region "ACTION"

    ''' <summary>
    ''' Returns the stored lastmodified value of one document. GetLatestReleasedDoc reads this
    ''' column as FILETIME ticks. Any exception from the lookup or from the CLng conversion gives
    ''' -1, so callers can tell a failed read apart from a real stored value.
    ''' </summary>
    Friend Shared Function getLUDbyID(ByVal id As Integer) As Int64
      Dim str As String = "select lastmodified from documents where id_doc=" & id.ToString
      getLUDbyID = 0
      Try
        getLUDbyID = CLng(GetFirstRc(str))
      Catch ex As Exception
        getLUDbyID = -1
      End Try
    End Function

#End Region

#Region "DOCUMENT GET/PUT FUNCTION"
#Region "DOOCUMENT GET/PUT BASIC FUNCTIONS"

    ''' <summary>
    ''' Writes the integer form of the version straight into the documents row; nothing checks that
    ''' a row with this id exists.
    ''' </summary>
    Friend Shared Sub setdocversion(ByVal id As Integer, ByVal ver As SmapVersion)
      Dim strcmd As String = String.Format("update documents set version = {0} where id_doc={1}", ver.ToInteger, id)
      ExecQuery(strcmd)
    End Sub
    ''' <summary>
    ''' Reads the partname stored for the configured default language. Any failure, such as a
    ''' missing lngdoc row, gives "#", the same marker that getdocbyfilename returns.
    ''' </summary>
    Friend Shared Function getDefLngPartname(ByVal id As Integer) As String
      Dim str As String = "select partname from lngdoc where id_doc={0} and id_lang={1}"
      Dim lng As String
      Try
        lng = CStr(GetFirstRc(String.Format(str, id, CInt(Settings.DefaultLanguage))))
      Catch e As Exception
        lng = "#"
      End Try
      Return lng
    End Function
    Friend Shared Sub UpdateStatus(ByVal id As Integer, ByVal status As Integer)
      Dim strcmd As String = "update documents set status=" & status & " where id_doc=" & id
      ExecQuery(strcmd)
    End Sub
    ''' <summary>
    ''' Collects the distinct file paths of documents whose parentdoc is the file name plus one of
    ''' four suffixes. For example, "Pump" matches Pump_im, Pump_cr, Pump_in and Pump_sa. It then
    ''' drops every path whose SourceFile property does not point to fullpath.
    ''' </summary>
    Friend Shared Function im_FindSourcePaths(ByVal fullpath As String, ByVal filename As String) As DataSet
      filename = ResolveStr(filename)
      im_FindSourcePaths = New DataSet
      Dim sqlcmd As String
      im_FindSourcePaths = New DataSet
      sqlcmd = "select distinct filepath from documents where "
      ' On MSSQL the literals get the N prefix so they are compared as Unicode strings. Other
      ' database types use plain quoted literals.
      If Administrative.DBInfo.Typ = DBType.MSSQL Then
        sqlcmd &= String.Format("parentdoc=N'{0}_im' or parentdoc=N'{0}_cr' or parentdoc=N'{0}_in' or parentdoc=N'{0}_sa'", filename)
      Else
        sqlcmd &= String.Format("parentdoc='{0}_im' or parentdoc='{0}_cr' or parentdoc='{0}_in' or parentdoc='{0}_sa'", filename)
      End If

      RunSQLcmd(sqlcmd, im_FindSourcePaths)
      If im_FindSourcePaths.Tables.Count > 0 Then
        If im_FindSourcePaths.Tables(0).Rows.Count > 0 Then
          ' The loop runs from the last row to the first, so RemoveAt(i) only shifts rows that
          ' have already been checked. For example, with rows 0 to 2, removing row 2 leaves rows 0
          ' and 1 still in place.
          For i As Integer = im_FindSourcePaths.Tables(0).Rows.Count - 1 To 0 Step -1
            Dim fpath As String
            fpath = ResolveStr(im_FindSourcePaths.Tables(0).Rows(i).Item(0))


            sqlcmd = "SELECT DISTINCT prop_vals.strval "
            sqlcmd &= "FROM documents, prop_vals, lngprop "
            sqlcmd &= "WHERE documents.filepath='{0}' AND lngprop.name='SourceFile' AND lngprop.id_prop = prop_vals.id_prop AND prop_vals.id_doc = documents.id_doc"
            sqlcmd = String.Format(sqlcmd, fpath)
            Dim dsresult As New DataSet
            RunSQLcmd(sqlcmd, dsresult)
            If dsresult.Tables.Count > 0 Then
              If dsresult.Tables(0).Rows.Count > 0 Then
                ' Only the first SourceFile value is compared, ignoring case. Paths with no
                ' SourceFile value at all are kept.
                If UCase(dsresult.Tables(0).Rows(0)(0)) <> UCase(fullpath) Then
                  im_FindSourcePaths.Tables(0).Rows.RemoveAt(i)
                End If
              End If
            End If
          Next
        End If
      End If
    End Function

    ''' <summary>
    ''' Adds one language entry to the document for each lngdoc row. id_lang is read as Int16 and
    ''' cast to Language. Read errors are logged and not rethrown, so the document may end up with
    ''' only some of its languages.
    ''' </summary>
    Friend Shared Sub loaddocml(ByRef d As I_SMAPDocument)
      fillReader("select id_lang, partname from lngdoc where id_doc=" & d.ID)
      Try
        While idr.Read
          d.AddLang(idr.GetString(1), CType(idr.GetInt16(0), Language))
        End While
      Catch ex As Exception
        Log.LogError("", ex.ToString)
      End Try
    End Sub

    ''' <summary>
    ''' Looks up documents through the partfile key "partname@filename", which writedoc builds the
    ''' same way with RemoveWhiteSpace. Rows come back highest version first, so row 0 is the
    ''' newest. Nothing is returned when there are no rows.
    ''' </summary>
    Friend Shared Function std_partnameverid(ByVal partname As String, ByVal filename As String, ByVal ignoreemptyfilename As Boolean) As DataTable
      Dim sqlcmd As String
      Dim resDS As New DataSet
      sqlcmd = "select d.id_doc, d.status,d.version, c.scatalog from documents d, categories c where c.id_cat=d.id_cat and"
      ' An exact key match is used unless ignoreemptyfilename is set and filename is empty. In
      ' that case "Valve" becomes the pattern "Valve@%", which matches every file of that part.
      If Not ignoreemptyfilename Or filename > "" Then
        sqlcmd = sqlcmd & " d.partfile =" & DBUnicodeStr(0)
        sqlcmd = String.Format(sqlcmd, General.RemoveWhiteSpace(ResolveStr(partname), " _") & "@" & General.RemoveWhiteSpace(ResolveStr(filename), " _"))
      Else
        sqlcmd = sqlcmd & " d.partfile like " & DBUnicodeStr(0)
        sqlcmd = String.Format(sqlcmd, General.RemoveWhiteSpace(ResolveStr(partname), " _") & "@%")
      End If
      sqlcmd = sqlcmd & " order by d.version desc"
      RunSQLcmd(sqlcmd, resDS)
      If resDS.Tables.Count = 0 OrElse resDS.Tables(0).Rows.Count = 0 Then
        Return Nothing
      End If
      Return resDS.Tables(0)
    End Function

    ''' <summary>
    ''' Returns the same columns as std_partnameverid, selected by GUID and ordered newest version
    ''' first. Nothing is returned when there are no rows.
    ''' </summary>
    Friend Shared Function std_guidverid(ByVal aguid As String) As DataTable
      Dim sqlcmd As String
      Dim resDS As New DataSet
      sqlcmd = String.Format("select d.id_doc, d.status,d.version, c.scatalog from documents d, categories c where c.id_cat=d.id_cat and" _
                             & " d.aguid='{0}'  " _
                             & " order by d.version desc", ResolveStr(aguid))
      RunSQLcmd(sqlcmd, resDS)
      If resDS.Tables.Count = 0 OrElse resDS.Tables(0).Rows.Count = 0 Then
        Return Nothing
      End If
      Return resDS.Tables(0)
    End Function

    ''' <summary>
    ''' Treats a lookup that finishes without an exception as proof that the row exists. Any
    ''' exception, for whatever reason, counts as absent.
    ''' </summary>
    Private Shared Function isdocindb(ByVal id As Long) As Boolean
      Try
        GetFirstRc("select id_doc from documents where id_doc=" & id)
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function
    ''' <summary>
    ''' The ByRef outputs are only written when a row is read. Otherwise they keep the values the
    ''' caller passed in, which is how writedoc keeps its preset lastrev of 1.
    ''' </summary>
    Public Shared Sub _GetLastrevrefslinks(ByVal id_doc As Integer, ByRef lastrev As Integer, ByRef hasrefs As Integer, ByRef haslinks As Integer)
      fillReader("SELECT lastrev, hasrefs, haslinks FROM documents WHERE id_doc=" & id_doc)
      If Not idr Is Nothing Then
        If idr.Read Then
          lastrev = idr(0)
          hasrefs = idr(1)
          haslinks = idr(2)
        End If
        _ClearIDR()
      End If
    End Sub

    ''' <summary>
    ''' Reseeds the Access COUNTER on id_doc to one past the current maximum, or to 1 for an empty
    ''' table. For example, a maximum of 41 gives COUNTER(42,1). All errors are swallowed.
    ''' </summary>
    Public Shared Sub FixDocumentAutoCounterInAccess()
      Try
        fillReader("select max(id_doc)from documents")
        If idr.Read Then
          Dim newval As Integer = 1
          If Not idr(0) Is DBNull.Value Then
            newval = CInt(idr(0)) + 1
          End If
          Dim sqlcmd As String = "ALTER TABLE documents ALTER COLUMN id_doc COUNTER(" & newval.ToString & ",1)"
          ExecQuery(sqlcmd)
        End If
      Catch ex As Exception

      End Try
    End Sub
    ''' <summary>
    ''' Saves a document by deleting its existing row and inserting it again under the same id, or
    ''' by inserting a new row. It then reloads d.ID by file path and rewrites the lngdoc partnames
    ''' for every supported language.
    ''' </summary>
    Friend Shared Sub writedoc(ByVal d As I_SMAPDocument)
      ' Lang is set to the default language before the part name is read. It is set to
      ' LocalLRS.Lang again at the end, but only when the row was found after the insert.
      d.Lang = Settings.DefaultLanguage
      Dim sqlcmd As String = ""
      Dim res As Boolean = False
      Dim partname As String = d.RealPartName
      Dim ext As String = d.DisplayExtension
      ' The upper-cased DisplayExtension is stored as the type; Extension is used only when
      ' DisplayExtension is empty.
      If ext = "" Then
        ext = d.Extension
      End If
      Dim id As Integer
      ' A positive d.ID is only trusted if that row still exists. Otherwise the document is
      ' matched by file path, and the result is -1 when nothing matches.
      If d.ID > 0 Then
        If isdocindb(d.ID) Then
          'document is already loaded from DB
          id = d.ID
        Else
          id = get_docid_by_filepath(d.FilePath)
        End If
      Else
        id = get_docid_by_filepath(d.FilePath)
      End If
      ' For an existing row, lastrev, hasrefs and haslinks are carried over from the old row
      ' before removedoc deletes it. The new row reuses the same id and resets check_status (g) to
      ' 0.
      If id > 0 Then
        Dim lastrev As Integer
        Dim hasrefs As Integer
        Dim haslinks As Integer
        lastrev = 1
        _GetLastrevrefslinks(id, lastrev, hasrefs, haslinks)
        Dim g As Integer = 0
        Dim userName As String = FileServer.CurrentIdentity
        removedoc(id, False)
        sqlcmd = "insert into documents( id_doc,filepath, sourcefilepath,   status, type, id_cat, revision, version, priority, ivariant, lastrev,origdoc, parentdoc, aguid, partfile, linkfn, filename, lastmodified, haslinks, hasrefs, check_status, checked_out_to, copy_to_wf) values ("
        sqlcmd &= "{0}, " & DBUnicodeStr(1) & ", " & DBUnicodeStr(2)
        sqlcmd &= ", {3}, '{4}', {5}, {6},{7}, {8}, {9}, {10},'{11}','{12}','{13}', " & DBUnicodeStr(14) & ", " & DBUnicodeStr(15) & "," & DBUnicodeStr(16) & ", {17}, {18}, {19}, {20}, '{21}', {22}) "
        sqlcmd = String.Format(sqlcmd, id,
                               ResolveStr(d.FilePath), ResolveStr(d.SourceFP), CInt(d.StatusID), ResolveStr(ext.ToUpper),
                               d.ID_Cat, d.Revision.ToInteger(), d.GUIDVer.Version.ToInteger, d.PriorityID, d.VariantID, lastrev, ResolveStr(d.GetVal(DOCATTRIB.origdoc)), ResolveStr(d.GetVal(DOCATTRIB.parentdoc)),
                               d.GUIDVer.GUID, General.RemoveWhiteSpace(ResolveStr(partname), " _") & "@" & General.RemoveWhiteSpace(ResolveStr(d.FileNameWE), " _"), ResolveStr(d.GetVal(DOCATTRIB.DisplayFileName)), ResolveStr(d.FileNameWE), d.LastModified, haslinks, hasrefs, g, ResolveStr(userName), CInt(d.CopyToWorkingFolder))
      Else
        Dim co_status As Integer = 0
        Dim userName As String = FileServer.CurrentIdentity
        ' Access gets an explicit id of max+1 (1 for an empty table). Other database types leave
        ' id_doc out of the column list, so the database generates it.
        If DBInfo.Typ = DBType.ACCESS Then
          fillReader("select max(id_doc)from documents")
          Dim newID As Integer
          If idr.Read Then
            newID = 1
            If Not idr(0) Is DBNull.Value Then
              newID = CInt(idr(0)) + 1
            End If
            sqlcmd = "insert into documents( id_doc,filepath, sourcefilepath,   status, type, id_cat, revision, version, priority, ivariant, lastrev,origdoc, parentdoc, aguid, partfile, linkfn, filename, lastmodified, haslinks, hasrefs, check_status, checked_out_to, copy_to_wf) values ("
            sqlcmd &= "{0}, " & DBUnicodeStr(1) & ", " & DBUnicodeStr(2)
            sqlcmd &= ", {3}, '{4}', {5}, {6},{7}, {8}, {9}, {10},'{11}','{12}','{13}', " & DBUnicodeStr(14) & ", " & DBUnicodeStr(15) & "," & DBUnicodeStr(16) & ", {17}, {18}, {19}, {20}, '{21}', {22}) "

            sqlcmd = String.Format(sqlcmd, newID.ToString, ResolveStr(d.FilePath), ResolveStr(d.SourceFP), CInt(d.StatusID), ResolveStr(ext.ToUpper),
                                   d.ID_Cat, d.Revision.ToInteger(), d.GUIDVer.Version.ToInteger, d.PriorityID, d.VariantID, 1, ResolveStr(d.GetVal(DOCATTRIB.origdoc)), ResolveStr(d.GetVal(DOCATTRIB.parentdoc)),
                                   d.GUIDVer.GUID, General.RemoveWhiteSpace(ResolveStr(partname), " _") & "@" & General.RemoveWhiteSpace(ResolveStr(d.FileNameWE), " _"), ResolveStr(d.GetVal(DOCATTRIB.DisplayFileName)), ResolveStr(d.FileNameWE), d.LastModified, 0, 0, co_status, ResolveStr(userName), CInt(d.CopyToWorkingFolder))
          End If
        Else 'other DBMS
          sqlcmd = "insert into documents( filepath, sourcefilepath,   status, type, id_cat, revision, version, priority, ivariant, lastrev,origdoc, parentdoc, aguid, partfile, linkfn, filename, lastmodified, haslinks, hasrefs, check_status, checked_out_to, copy_to_wf) values ("
          sqlcmd &= DBUnicodeStr(0) & ", " & DBUnicodeStr(1)
          sqlcmd &= ", {2}, '{3}', {4}, {5},{6}, {7}, {8}, {9},'{10}','{11}','{12}', " & DBUnicodeStr(13) & ", " & DBUnicodeStr(14) & ", " & DBUnicodeStr(15) & ", {16},{17}, {18}, {19}, '{20}', {21} )"
          sqlcmd = String.Format(sqlcmd, ResolveStr(d.FilePath), ResolveStr(d.SourceFP), CInt(d.StatusID), ResolveStr(ext.ToUpper),
                                 d.ID_Cat, d.Revision.ToInteger(), d.GUIDVer.Version.ToInteger, d.PriorityID, d.VariantID, 1, ResolveStr(d.GetVal(DOCATTRIB.origdoc)), ResolveStr(d.GetVal(DOCATTRIB.parentdoc)),
                                 d.GUIDVer.GUID, General.RemoveWhiteSpace(ResolveStr(partname), " _") & "@" & General.RemoveWhiteSpace(ResolveStr(d.FileNameWE), " _"), ResolveStr(d.GetVal(DOCATTRIB.DisplayFileName)), ResolveStr(d.FileNameWE), d.LastModified, 0, 0, co_status, ResolveStr(userName), CInt(d.CopyToWorkingFolder))
        End If
      End If
      ' Reinserting an existing id means writing into the identity column. MSSQL needs
      ' identity_insert switched on for this. On Oracle the sequence and trigger are dropped so
      ' the trigger cannot overwrite the explicit id_doc.
      If id > 0 Then
        If DBInfo.Typ = DBType.MSSQL Then
          ExecQuery("set identity_insert documents on")
        ElseIf DBInfo.Typ = DBType.Oracle Then
          ExecQuery("DROP SEQUENCE DOCUMENTS_id_doc_SEQ")
          ExecQuery("DROP TRIGGER DOCUMENTS_id_doc_SEQ_TRIGGER")
        End If

      End If

      Dim ex As Exception = Nothing
      ' The insert's exception, if ExecQuery reports one through ex, is held back. It is only
      ' rethrown below when the follow-up lookup by file path also fails.
      ExecQuery(sqlcmd, ex)

      ' The same conditions as before the insert, so every switch made above is undone here.
      If id > 0 Then
        If DBInfo.Typ = DBType.MSSQL Then
          ExecQuery("set identity_insert documents off")

        ElseIf DBInfo.Typ = DBType.Oracle Then
          Dim maxid As Integer
          ' The Oracle sequence restarts one past the current maximum. For example, a maximum of
          ' 120 gives start with 121, so later inserts do not collide with the reused id.
          maxid = Integer.Parse(CStr(GetFirstRc("select max(id_doc) from documents"))) + 1
          ExecQuery("create sequence DOCUMENTS_id_doc_SEQ start with " & maxid.ToString & " increment by 1 nomaxvalue")
          ExecQuery("create trigger DOCUMENTS_id_doc_SEQ_TRIGGER before insert on DOCUMENTS for each row begin select DOCUMENTS_id_doc_SEQ.nextval into :new.id_doc from dual; End;")
        End If
      End If

      ' Reading the id back by file path works both for explicit ids and for ones the database
      ' generated. It relies on the file path picking out this row.
      sqlcmd = "select id_doc from documents where filepath=" & DBUnicodeStr(0)
      sqlcmd = String.Format(sqlcmd, ResolveStr(d.FilePath))

      Try
        d.ID = CInt(GetFirstRc(sqlcmd))
        res = True
      Catch e As Exception
        If Not ex Is Nothing Then Throw ex
        res = False
      End Try
      If res Then
        sqlcmd = "insert into lngdoc(id_doc, id_lang, partname) values ({0}, {1}, " & DBUnicodeStr(2) & ")"
        For Each li As Language In Settings.SupportedLanguages
          ' NEW or none documents get one lngdoc row per language. d.Lang is switched to each
          ' language before PartName is read. Other statuses store RealPartName while Lang is
          ' still the default language.
          If d.StatusID = STATUS.[NEW] Or d.StatusID = STATUS.none Then
            d.Lang = li
            ExecQuery(String.Format(sqlcmd, d.ID, CInt(li), ResolveStr(d.PartName)))
          Else
            ExecQuery(String.Format(sqlcmd, d.ID, CInt(li), ResolveStr(d.RealPartName)))
          End If
        Next
        d.Lang = LocalLRS.Lang
      End If
    End Sub
    ''' <summary>
    ''' Builds a select over every General.DocAll column and filters it on the documents file path.
    ''' Reading the row is left to m_getdoc.
    ''' </summary>
    Friend Shared Function getdoc(ByVal filepath As String, ByRef d As I_SMAPDocument) As Boolean
      filepath = ResolveStr(filepath)
      Dim sqlcmd As String
      Dim strterm As String
      Dim sel As SQLSelect

      sel = DocSQLSelect.CreateSelect(General.DocAll)
      strterm = " {0}.filepath = " & DBUnicodeStr(1)
      strterm = String.Format(strterm, General.GetTblPrefixStr(TBLNames.documents), filepath)
      sel.AddTerm(strterm)
      sqlcmd = sel.ToString
      Return m_getdoc(sqlcmd, d)
    End Function
    ''' <summary>
    ''' Same as the file-path overload, but the filter is on id_doc.
    ''' </summary>
    Friend Shared Function getdoc(ByVal id_doc As Integer, ByRef d As I_SMAPDocument) As Boolean
      Dim sqlcmd As String
      Dim strterm As String
      Dim sel As SQLSelect
      sel = DocSQLSelect.CreateSelect(General.DocAll)
      strterm = String.Format(" {0}.id_doc = {1}", General.GetTblPrefixStr(TBLNames.documents), id_doc)
      sel.AddTerm(strterm)
      sqlcmd = sel.ToString
      Return m_getdoc(sqlcmd, d)
    End Function

    Friend Shared Function GetDoc_byGUID(ByVal docGuid As String, ByVal objDoc As I_SMAPDocument) As Boolean
      Dim sqlcmd As String
      Dim strterm As String
      Dim sel As SQLSelect

      sel = DocSQLSelect.CreateSelect(General.DocAll)
      strterm = String.Format(" {0}.aguid = '{1}'", General.GetTblPrefixStr(TBLNames.documents), ResolveStr(docGuid))
      sel.AddTerm(strterm)
      sqlcmd = sel.ToString
      Return m_getdoc(sqlcmd, objDoc)
    End Function
    ''' <summary>
    ''' In the format string, ver fills {2} (the version) and rev fills {3} (the revision), despite
    ''' the order of the parameters.
    ''' </summary>
    Friend Shared Function GetDoc_byGUIDRV(ByVal docGuid As String, ByVal rev As Integer, ByVal ver As Integer, ByVal objDoc As I_SMAPDocument) As Boolean
      Dim sqlcmd As String
      Dim strterm As String
      Dim sel As SQLSelect

      sel = DocSQLSelect.CreateSelect(General.DocAll)
      strterm = String.Format(" {0}.aguid = '{1}' AND {0}.version={2} AND {0}.revision={3}", General.GetTblPrefixStr(TBLNames.documents), ResolveStr(docGuid), ver, rev)
      sel.AddTerm(strterm)
      sqlcmd = sel.ToString
      Return m_getdoc(sqlcmd, objDoc)
    End Function

    ''' <summary>
    ''' Returns False when no reader is produced or it has no row. Otherwise only the first row is
    ''' copied into d, so the caller's ORDER BY decides which document is loaded.
    ''' </summary>
    Private Shared Function m_getdoc(ByVal cmd As String, ByRef d As I_SMAPDocument) As Boolean
      fillReader(cmd)
      If idr Is Nothing Then
        Return False
      End If
      If Not idr.Read Then
        Return False
      End If
      Dim res As Boolean = filldoc(idr, d)
      idr.Close()
      idr.Dispose()

      Return res
    End Function

    ''' <summary>
    ''' Copies each DocAll column, looked up by its enum name, so every DOCATTRIB in DocAll must
    ''' match a column name in the select. BeginUpdate and EndUpdate bracket the copy, and the
    ''' result is always True.
    ''' </summary>
    Private Shared Function filldoc(ByVal idr As IDataReader, ByVal d As I_Document) As Boolean
      d.BeginUpdate()
      For Each col As DOCATTRIB In General.DocAll
        d.SetVal(col, idr(col.ToString))
      Next
      d.EndUpdate()
      Return True
    End Function

    ''' <summary>
    ''' The document's current flag values are passed in, so they stay unchanged when the documents
    ''' row is missing.
    ''' </summary>
    Friend Shared Sub fillDocFlags(ByVal d As I_SMAPDocument)
      Dim id_doc As Integer = d.ID
      Dim lastrev As Integer = d.GetVal(DOCATTRIB.Last_rev)
      Dim hasrefs As Integer = d.GetVal(DOCATTRIB.hasrefs)
      Dim haslinks As Integer = d.GetVal(DOCATTRIB.haslinks)
      _GetLastrevrefslinks(id_doc, lastrev, hasrefs, haslinks)
      d.SetVal(DOCATTRIB.Last_rev, lastrev)
      d.SetVal(DOCATTRIB.hasrefs, hasrefs)
      d.SetVal(DOCATTRIB.haslinks, haslinks)
    End Sub


    ''' <summary>
    ''' Uses the GetFirstRc overload that reports success and hands back the value. Both "no row"
    ''' and an exception give -1, so callers test for id &gt; 0.
    ''' </summary>
    Friend Shared Function get_docid_by_filepath(ByVal fp As String) As Integer
      fp = ResolveStr(fp)
      Dim res As Integer
      Dim sqlcmd As String
      sqlcmd = "select id_doc from documents where filepath=" & DBUnicodeStr(0)
      sqlcmd = String.Format(sqlcmd, fp)
      Try
        Dim ret As Integer = -1
        If GetFirstRc(sqlcmd, ret) Then
          Return ret
        Else
          Return -1
        End If
      Catch e As Exception
        res = -1
      End Try
      Return res
    End Function
    ''' <summary>
    ''' Any exception, including a failed conversion, gives -1.
    ''' </summary>
    Friend Shared Function get_docid_byguidver(ByVal sguid As String, ByVal ver As Integer) As Integer
      Dim res As Integer
      Dim sqlcmd As String
      sqlcmd = "select id_doc from documents where aguid='{0}' and version={1}"
      sqlcmd = String.Format(sqlcmd, ResolveStr(sguid), ver)
      Try
        res = GetFirstRc(sqlcmd)
      Catch e As Exception
        res = -1
      End Try
      Return res
    End Function

    Friend Shared Function get_docid_byguidrevver(ByVal sguid As String, ByVal ver As Integer, ByVal rev As Integer) As Integer
      Dim res As Integer
      Dim sqlcmd As String
      sqlcmd = "select id_doc from documents where aguid='{0}' and version={1} and revision={2}"
      sqlcmd = String.Format(sqlcmd, ResolveStr(sguid), ver, rev)
      Try
        res = GetFirstRc(sqlcmd)
      Catch e As Exception
        res = -1
      End Try
      Return res
    End Function

    ''' <summary>
    ''' Returns ids highest version first. For example, versions 3, 2 and 1 give their ids in that
    ''' order. No rows gives an empty array; any error gives the single value -1.
    ''' </summary>
    Friend Shared Function get_docids_by_guid(ByVal docguid As String) As Integer()
      Dim sqlcmd As String
      sqlcmd = "select id_doc from documents where aguid='{0}' order by version desc"
      sqlcmd = String.Format(sqlcmd, ResolveStr(docguid))
      Dim ds As New DataSet
      Try
        RunSQLcmd(sqlcmd, ds)
        Dim result As Integer() = DirectCast(Array.CreateInstance(GetType(Integer), ds.Tables(0).Rows.Count), Integer())
        For ii As Integer = 0 To ds.Tables(0).Rows.Count - 1
          result(ii) = CInt(ds.Tables(0).Rows(ii).Item(0))
        Next
        Return result
      Catch e As Exception
        Return New Integer() {-1}
      End Try
    End Function
    Friend Shared Function getdocbyfilename(ByVal filename As String) As String
      Dim res As String
      Dim sqlcmd As String = " select filepath from documents where partfile like " & DBUnicodeStr(0)
      sqlcmd = String.Format(sqlcmd, "%@" & General.RemoveWhiteSpace(ResolveStr(filename), " _"))
      Try
        res = GetFirstRc(sqlcmd)
      Catch e As Exception
        Return "#"
      End Try
      Return res
    End Function


    ''' <summary>
    ''' Moves only rows that are currently in status actst to setst and returns the number of rows
    ''' affected. For example, 3 matching rows gives 3. An error is logged together with the
    ''' command, and 0 is returned.
    ''' </summary>
    Friend Shared Function UpdateStatusBySourceFP(ByVal sourcefp As String, ByVal actst As STATUS, ByVal setst As STATUS) As Integer
      Dim cmd As String = "update documents set status = " & CInt(setst)
      cmd = cmd & " where sourcefilepath = " & DBUnicodeStr(0) & " and status=" & CInt(actst)
      cmd = String.Format(cmd, ResolveStr(sourcefp))
      Try
        Return Prepare(cmd, New Object() {}).ExecuteNonQuery()
      Catch e As Exception
        Log.LogError("", cmd & vbCrLf & e.Message)
        Return 0
      End Try
    End Function


    Public Shared Sub GetCheckStatus(ByVal Path As String, ByRef check_status As Integer, ByRef checked_out_to As String)
      ' A link path is first mapped to its data path, because the row is stored under the data
      ' path.
      If FileServer.IsLinkData(Path) Then Path = FileServer.GetDataPath(Path)

      Try
        Dim result As Object = GetFirstRc("select check_status from documents where filepath='" & ResolveStr(Path) & "' ")
        If result IsNot Nothing Then check_status = CInt(result)
        result = Nothing
        result = GetFirstRc("select checked_out_to from documents where filepath='" & ResolveStr(Path) & "' ")
        If result IsNot Nothing Then checked_out_to = CStr(result)
      Catch ex As Exception
        ' -2 marks a failed read. A null result leaves the caller's value unchanged instead.
        check_status = -2
        checked_out_to = Nothing
      End Try
    End Sub

    ''' <summary>
    ''' Finds the Done document with the highest lastmodified, using two separate queries with the
    ''' same ordering. The outputs are reset first, so a failure leaves Nothing and MinValue, unless
    ''' only the second query fails.
    ''' </summary>
    Public Shared Sub GetLatestReleasedDoc(ByRef filepath As String, ByRef datumcas As DateTime)
      filepath = Nothing
      datumcas = DateTime.MinValue
      Try
        Dim row As Object = GetFirstRc(String.Format("SELECT filepath FROM documents WHERE status = {0} ORDER BY lastmodified DESC", CInt(STATUS.Done)))
        filepath = CStr(row)
        row = GetFirstRc(String.Format("SELECT lastmodified FROM documents WHERE status = {0} ORDER BY lastmodified DESC", CInt(STATUS.Done)))
        Dim tick As Int64 = CLng(row)
        ' lastmodified is stored as FILETIME ticks in UTC. This is why getLUDbyID returns it as an
        ' Int64.
        datumcas = DateTime.FromFileTimeUtc(tick)
      Catch ex As Exception
        Log.LogError("", ex.ToString)
      End Try
    End Sub

    Friend Shared Sub getDocumentsFilepath(ByRef ds As DataSet)
      RunSQLcmd("select filepath from documents", ds)
    End Sub

    ''' <summary>
    ''' Loads every document that shares origdoc, newest revision first and then newest version
    ''' within each revision.
    ''' </summary>
    Friend Shared Sub rvgetallrevverbyorig(ByVal origdoc As String, ByVal da As I_SMAPDocArray)
      Dim sel As SQLSelect
      Dim strterm As String
      sel = DocSQLSelect.CreateSelect(General.DocAll)
      strterm = General.GetTblPrefixStr(TBLNames.documents) & ".origdoc=" & DBUnicodeStr(0)
      sel.AddTerm(String.Format(strterm, ResolveStr(origdoc)))
      sel.order = String.Format("{0}.revision desc, {0}.version desc", General.GetTblPrefixStr(TBLNames.documents))
      ftlfilldocs(sel.ToString, da)
    End Sub

    ''' <summary>
    ''' With the same ordering, m_getdoc keeps only the first row, which is the highest version of
    ''' the highest revision. Its result is discarded, so d is left unfilled when there is no match.
    ''' </summary>
    Friend Shared Sub rvgetlatestrevisionorig(ByVal origname As String, ByRef d As I_SMAPDocument)
      Dim sqlcmd As String
      Dim strterm As String
      Dim sel As SQLSelect
      sel = DocSQLSelect.CreateSelect(General.DocAll)
      strterm = General.GetTblPrefixStr(TBLNames.documents) & ".origdoc=" & DBUnicodeStr(0)
      sel.AddTerm(String.Format(strterm, ResolveStr(origname)))
      sel.order = String.Format("{0}.revision desc, {0}.version desc", General.GetTblPrefixStr(TBLNames.documents))
      sqlcmd = sel.ToString
      m_getdoc(sqlcmd, d)
    End Sub

#End Region

#End Region

  End Class
End Namespace
