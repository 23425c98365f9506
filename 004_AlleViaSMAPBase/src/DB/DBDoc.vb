' Static facade over document storage. Most members forward straight to BaseDB, while a few check
' Administrative.DBInfo.Typ and pick the Access, MySQL, MSSQL or Oracle executor. Shared events
' report document and link changes; the on* helpers let outside code raise them, and RemoveDoc
' raises DocumentRemoved itself. Filtering and paging form a chain: ProcessFilter turns a DBFilter
' into temp-table SQL, Loadpager turns that table into a sorted one and sets the pager count, and
' pg_LoadPage reads one slice plus its properties. BlockFilename and ReleaseFilename share the
' reservednames table: the first block creates it and the last release drops it.
Imports System.Collections.Generic
Imports System.Data.Odbc
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports AlleVia.SMAP.Base.DB.Executive
Imports AlleVia.SMAP.Base.DB.Filter


Namespace DB

    ''' <summary>
    ''' Every member is Shared, so the class keeps no per-instance state, and a handler attached to
    ''' one of its events stays attached for the life of the process unless it is removed.
    ''' </summary>
    Public Class DBDoc


        ''' <summary>
        ''' Result of BlockFilename. Ok means the insert into reservednames succeeded.
        ''' FilenameExists means the name was already stored. QueryError means the insert statement
        ''' failed.
        ''' </summary>
        Public Enum DBBlock
            Ok
            FilenameExists
            QueryError
        End Enum

        ''' <summary>
        ''' Process-wide switch that defaults to True; because it is Shared, a change affects every
        ''' caller. The name starts with an underscore, which CLS does not allow for public members,
        ''' hence the attribute.
        ''' </summary>
        <System.CLSCompliant(False)> Public Shared _DeleteUGSrecord As Boolean = True

        ''' <summary>
        ''' DocumentAdded and DocumentUpdated are raised only through onDocAdded and onDocUpdated.
        ''' DocumentRemoved is raised by onDocRemoved and also by RemoveDoc after a successful
        ''' delete.
        ''' </summary>
        Public Shared Event DocumentUpdated(ByVal D As I_SMAPDocument)
        Public Shared Event DocumentAdded(ByVal D As I_SMAPDocument)
        Public Shared Event DocumentRemoved(ByVal id_doc As Integer)

        ''' <summary>
        ''' These carry the master and slave document ids together with the kind of link.
        ''' </summary>
        Public Shared Event LinkAdded(ByVal master As Integer, ByVal slave As Integer, ByVal linkType As LinkType)
        Public Shared Event LinkRemoved(ByVal master As Integer, ByVal slave As Integer, ByVal linkType As LinkType)

        ''' <summary>
        ''' These parameterless notifications reach subscribers only through the matching on*
        ''' helpers below.
        ''' </summary>
        Public Shared Event EventRememberStartRequest()
        Public Shared Event EventRememberEndRequest()
        Public Shared Event EventDisconnect()

        ''' <summary>
        ''' VB lets only the declaring class raise its events, so other code calls these helpers to
        ''' notify subscribers. Each helper raises its event synchronously on the caller's thread.
        ''' </summary>
        Public Shared Sub onDocUpdated(ByVal D As I_SMAPDocument)
            RaiseEvent DocumentUpdated(D)
        End Sub

        Public Shared Sub onDocAdded(ByVal d As I_SMAPDocument)
            RaiseEvent DocumentAdded(d)
        End Sub

        Public Shared Sub onDocRemoved(ByVal id_doc As Integer)
            RaiseEvent DocumentRemoved(id_doc)
        End Sub

        Public Shared Sub onEventRememberStartRequest()
            RaiseEvent EventRememberStartRequest()
        End Sub

        Public Shared Sub onEventRememberEndRequest()
            RaiseEvent EventRememberEndRequest()
        End Sub

        Public Shared Sub onEventDisconnect()
            RaiseEvent EventDisconnect()
        End Sub

        Public Shared Function GetDocByFilename(ByVal filename As String) As String
            Return BaseDB.getdocbyfilename(filename)
        End Function

        Public Shared Function GetDocFilepathByFilename(ByVal filename As String) As String
            Return BaseDB.GetDocFilepathByFilename(filename)
        End Function

        ''' <summary>
        ''' Revision and version lookups, passed straight to BaseDB. The array DA is filled in
        ''' place, and a ByRef D lets BaseDB assign a different document object to the caller's
        ''' variable.
        ''' </summary>
        Public Shared Sub rvGetAllRevVerbyORIG(ByVal origdoc As String, _
                                    ByVal DA As I_SMAPDocArray)
            BaseDB.rvgetallrevverbyorig(origdoc, DA)
        End Sub

        Public Shared Sub rvGetLatestRevisionORIG(ByVal origname As String, _
                                    ByRef D As I_SMAPDocument)
            BaseDB.rvgetlatestrevisionorig(origname, D)
        End Sub
        Public Shared Sub rvGetLatestVersionORIG(ByVal origname As String, ByVal rev As Integer, _
                                    ByRef D As I_SMAPDocument)
            BaseDB.rvgetlatestversionorig(origname, rev, D)
        End Sub
        Public Shared Sub rvGetLatestRevisionPARENT(ByVal parentname As String, _
                                    ByRef D As I_SMAPDocument)
            BaseDB.rvgetlatestrevisionparent(parentname, D)
        End Sub
        Public Shared Sub rvGetDocsByPARENT(ByVal parentname As String, _
                                    ByRef DA As I_SMAPDocArray)
            BaseDB.rvGetDocsbyParent(parentname, DA)
        End Sub
        ''' <summary>
        ''' Unlike the array-filling siblings, this one returns a DataSet.
        ''' </summary>
        Public Shared Function rvGetDocsByORIG(ByVal parentname As String) As DataSet
            Return BaseDB.rvgetdocsbyorig(parentname)
        End Function


        Public Shared Sub rvGetDocByFilename(ByVal filename As String, ByRef D As I_SMAPDocument)
            BaseDB.rvgetdocbyfilename(filename, D)
        End Sub
        Public Shared Sub rvSetLastRev(ByVal id As Integer, ByVal LastRev As Boolean)
            BaseDB.rvsetlastrev(id, LastRev)
        End Sub

        ''' <summary>
        ''' The connection is tested before BaseDB adds the (string, string, string) tuples to each
        ''' listed document. skipIfExist is passed through unchanged, and the Boolean result comes
        ''' from BaseDB.
        ''' </summary>
        Public Overloads Shared Function AddCustomProps(ByVal docsIds As IEnumerable(Of Integer), _
                                               ByVal newProps As IEnumerable(Of Tuple(Of String, String, String)), _
                                               ByVal skipIfExist As Boolean) As Boolean
            Administrative.TestConn()
            Return BaseDB.AddCustomPropsByDocId(docsIds, newProps, skipIfExist)
        End Function
        ''' <summary>
        ''' The connection is tested first here, unlike UpdateStatus below, which calls BaseDB
        ''' directly.
        ''' </summary>
        Public Shared Sub UpdateDocPriority(ByVal id As Integer, ByVal id_prior As Integer)
            Administrative.TestConn()
            BaseDB.updateprioty(id, id_prior)
        End Sub

        Public Shared Sub UpdateStatus(ByVal ID As Integer, ByVal Status As Integer)
            BaseDB.UpdateStatus(ID, Status)
        End Sub

        Public Shared Function im_FindSourcePaths(ByVal fullpath As String, ByVal filename As String) As System.Data.DataSet
            Return BaseDB.im_FindSourcePaths(fullpath, filename)
        End Function


        ''' <summary>
        ''' After BaseDB has loaded the document, it is cast to I_MultiLang and given the local
        ''' language. CType throws InvalidCastException if d does not implement that interface.
        ''' </summary>
        Public Shared Sub LoadDocML(ByVal d As I_SMAPDocument)
            BaseDB.loaddocml(d)
            CType(d, I_MultiLang).Lang = LocalLRS.Lang
        End Sub
        Public Shared Sub ReadDocFlags(ByVal d As I_SMAPDocument)
            BaseDB.fillDocFlags(d)
        End Sub
        Public Shared Function Get_DocID_By_FilePath(ByVal filepath As String) As Integer
            Return BaseDB.get_docid_by_filepath(filepath)
        End Function

        ''' <summary>
        ''' The empty GUID short-circuits without a query and returns a one-element array holding
        ''' -1, so callers always get a non-empty array for that input.
        ''' </summary>
        Public Shared Function Get_DocIDs_By_GUID(ByVal docGUID As String) As Integer()
            If docGUID = General.EMPTY_GUID Then Return New Integer() {-1}
            Return BaseDB.get_docids_by_guid(docGUID)
        End Function

        <Obsolete("This function returns only the highest version of the document by GUID. Think about using 'Get_DocID_By_GUIDVer' or 'Get_DocID_By_GUID_Highest_Ver' method")> _
        Public Shared Function Get_DocID_By_GUID(ByVal docGUID As String) As Integer
            ' Returns element 0 of BaseDB's id array. Any exception, including an index error on
            ' an empty array, becomes -1, as does the empty GUID.
            If docGUID = General.EMPTY_GUID Then Return -1
            Try
                Return BaseDB.get_docids_by_guid(docGUID)(0)
            Catch ex As Exception
                Return -1
            End Try
        End Function

        Public Shared Function Get_DocID_By_GUID_Highest_Ver(ByVal docGUID As String) As Integer
            ' Works exactly like Get_DocID_By_GUID. The id returned is whichever one BaseDB lists
            ' first, or -1 for the empty GUID or on any exception.
            If docGUID = General.EMPTY_GUID Then Return -1
            Try
                Return BaseDB.get_docids_by_guid(docGUID)(0)
            Catch ex As Exception
                Return -1
            End Try
        End Function


        ''' <summary>
        ''' The three overloads turn the version into an integer (via ToInteger where it is a
        ''' SmapVersion) before one BaseDB lookup.
        ''' </summary>
        Public Shared Function Get_DocID_By_GUIDVer(ByVal GV As GUIDVer) As Integer
            Return BaseDB.get_docid_byguidver(GV.GUID, GV.Version.ToInteger)
        End Function
        Public Shared Function Get_DocID_By_GUIDVer(ByVal sguid As String, ByVal ver As Integer) As Integer
            Return BaseDB.get_docid_byguidver(sguid, ver)
        End Function
        Public Shared Function Get_DocID_By_GUIDVer(ByVal sguid As String, ByVal ver As SmapVersion) As Integer
            Return BaseDB.get_docid_byguidver(sguid, ver.ToInteger)
        End Function


        ''' <summary>
        ''' This works like Get_DocID_By_GUIDVer but also passes the revision number, in the order
        ''' GUID, version, revision.
        ''' </summary>
        Public Shared Function Get_DocID_By_GUIDRevVer(ByVal GV As GUIDVer, ByVal Rev As Integer) As Integer
            Return BaseDB.get_docid_byguidrevver(GV.GUID, GV.Version.ToInteger, Rev)
        End Function
        Public Shared Function Get_DocID_By_GUIDRevVer(ByVal sguid As String, ByVal ver As Integer, ByVal rev As Integer) As Integer
            Return BaseDB.get_docid_byguidrevver(sguid, ver, rev)
        End Function
        Public Shared Function Get_DocID_By_GUIDRevVer(ByVal sguid As String, ByVal ver As SmapVersion, ByVal rev As Integer) As Integer
            Return BaseDB.get_docid_byguidrevver(sguid, ver.ToInteger, rev)
        End Function
        Public Shared Sub GetReferecedFiles(ByVal RH As I_ReferenceHolder, ByVal DA As I_SMAPDocArray)
            BaseDB.GetReferencedFiles(RH, DA)
        End Sub

        Public Shared Sub GetLinkedFiles(ByVal LH As I_LinkHolder, ByVal DA As I_SMAPDocArray)
            BaseDB.GetLinkedFiles(LH, DA)
        End Sub
        ''' <summary>
        ''' This overload fills a plain I_DocArray. bUseDisplayP defaults to False and is passed to
        ''' BaseDB unchanged.
        ''' </summary>
        Public Shared Sub GetLinkedFiles(ByVal LH As I_LinkHolder, ByVal DA As I_DocArray, Optional ByVal bUseDisplayP As Boolean = False)
            BaseDB.GetLinkedFiles(LH, DA, bUseDisplayP)
        End Sub
        Public Shared Function IsDocLinked(ByVal D As I_SMAPDocument) As Boolean

        End Function

        Public Shared Sub setLUDbyID(ByVal DocID As Integer, ByVal LastModified As Long)
            BaseDB.setLUDbyID(DocID, LastModified)
        End Sub

        ''' <summary>
        ''' Fills DA with the documents connected to the holder, through BaseDB.GetConnectedFiles.
        ''' </summary>
        Public Shared Sub GetReferencedConnections(ByVal RH As I_ConnectionHolder, ByVal DA As I_SMAPDocArray)
            BaseDB.GetConnectedFiles(RH, DA)
        End Sub
        Public Shared Sub GetLinkedConnections(ByVal LH As I_ConnectionHolder, ByVal DA As I_SMAPDocArray)
            BaseDB.GetConnectedFiles(LH, DA)
        End Sub

        ''' <summary>
        ''' WriteDoc raises no event itself; a caller that wants subscribers told calls onDocUpdated
        ''' after writing.
        ''' </summary>
        Public Shared Sub WriteDoc(ByVal D As I_SMAPDocument)
            BaseDB.writedoc(D)
        End Sub
        Public Shared Sub addDocProj(ByVal id_doc As Integer, ByVal id_prj As Integer)
            BaseDB.addDocProj(id_doc, id_prj)
        End Sub
        ''' <summary>
        ''' GetDoc fills the supplied objDoc, either by numeric id or by file path, and returns
        ''' BaseDB's success flag.
        ''' </summary>
        Public Shared Function GetDoc(ByVal ID As Integer, ByVal objDoc As I_SMAPDocument) As Boolean
            Return BaseDB.getdoc(ID, objDoc)
        End Function
        Public Shared Function GetDoc(ByVal Filepath As String, ByVal objDoc As I_SMAPDocument) As Boolean
            Return BaseDB.getdoc(Filepath, objDoc)
        End Function

        Public Shared Function GetDoc_byGUID(ByVal docGuid As String, ByVal objDoc As I_SMAPDocument) As Boolean
            Return BaseDB.GetDoc_byGUID(docGuid, objDoc)
        End Function

        Public Shared Function GetDoc_byGUIDRV(ByVal docGuid As String, ByVal rev As Integer, ByVal ver As Integer, ByVal objDoc As I_SMAPDocument) As Boolean
            Return BaseDB.GetDoc_byGUIDRV(docGuid, rev, ver, objDoc)
        End Function

        ''' <summary>
        ''' The property id comes from the GUID when one is given, otherwise from the property name.
        ''' The property class written into T is not used afterwards. Example: GUIDprop equal to
        ''' General.EMPTY_GUID with PropertyName "X" takes id_prop from GetPropIDByName("X"). The
        ''' template is passed through ResolveStr before it reaches the query.
        ''' </summary>
        Public Shared Function Gener_Get_MaxName_byProp(ByVal Template As String, _
                                                        ByVal GUIDprop As String, ByVal PropertyName As String) As String
            Dim id_prop As Integer = -1
            Dim T As PROP_CLASS
            Administrative.TestConn()
            If Not GUIDprop = General.EMPTY_GUID Then
                DBProp.GetIDSMtypByGUID(GUIDprop, id_prop, T)
            Else
                id_prop = DBProp.GetPropIDByName(PropertyName)
            End If
            Return BaseDB.gener_get_maxname_byprop(BaseDB.ResolveStr(Template), id_prop)
        End Function


        ''' <summary>
        ''' Chooses the executor by database type. The Access variant takes no init argument. For a
        ''' type not listed, no case matches and the function returns Nothing.
        ''' </summary>
        Public Shared Function Gener_Get_MaxName(ByVal Template As String, _
                                    ByVal init As String) As String
            Administrative.TestConn()
            Select Case Administrative.DBInfo.Typ
                Case DBType.ACCESS
                    Return Access.Gener_get_maxname(Template)
                Case DBType.MySQL
                    Return Executive.mysql.gener_get_maxname(Template, init)
                Case DBType.MSSQL
                    Return mssql.gener_get_maxname(Template, init)
                Case DBType.Oracle
                    Return oracle.gener_get_maxname(Template, init)
            End Select

        End Function

        Public Shared Function Gener_IsFilenameUnique(ByVal fn As String) As Boolean
            Administrative.TestConn()
            Return BaseDB.gener_isfilenameunique(fn)
        End Function
        ''' <summary>
        ''' The category id is read before the delete because the document row is gone afterwards.
        ''' If that read throws, the error is logged, cat_id stays 0, and 0 is what SetCatChange
        ''' receives.
        ''' </summary>
        Public Shared Sub RemoveDoc(ByVal id As Integer, ByVal links As Boolean)
            Dim cat_id As Integer = 0
            Dim sql As String = "select id_cat from documents where id_doc = " & id
            Try
                cat_id = CType(BaseDB.GetFirstRc(sql), Integer)
            Catch ex As Exception
                Log.LogError("", ex.ToString)
            End Try
            ' DBProj.__RemoveProj_Doc is raised only for the removal. The Finally resets it even
            ' when removedoc throws, so the shared flag cannot be left True.
            DBProj.__RemoveProj_Doc = True
            Try
                BaseDB.removedoc(id, links)
                Administrative.SetCatChange(cat_id)
            Finally
                DBProj.__RemoveProj_Doc = False
            End Try
            ' This line runs only when the removal did not throw; an exception propagates before
            ' the event, so subscribers hear only about completed deletes.
            RaiseEvent DocumentRemoved(id)
        End Sub
        Public Shared Sub RemoveDocProperties(ByVal id As Integer)
            BaseDB.RemoveDocProperties(id)
        End Sub
        Public Shared Sub RemoveDocPropertiesNONSMAP(ByVal id As Integer, ByVal idcat As Integer)
            BaseDB.RemoveDocPropertiesNONSMAP(id, idcat)
        End Sub

        ''' <summary>
        ''' The document overload takes the GUID from d.GUIDVer and then queries exactly as the
        ''' string overload does.
        ''' </summary>
        Public Shared Function std_GUIDVerID(ByVal d As I_SMAPDocument) As System.Data.DataTable
            Return BaseDB.std_guidverid(d.GUIDVer.GUID)
        End Function
        Public Shared Function std_GUIDVerID(ByVal GUIDDoc As String) As System.Data.DataTable
            Return BaseDB.std_guidverid(GUIDDoc)
        End Function



        <Obsolete("using PARTNAME & FILENAME to identify a document is not supported anymore from parts of version 6.5. Use std_GUIDVerID instead.")> _
        Public Shared Function std_PartNameVerID(ByVal partname As String, ByVal filename As String) As DataTable
            ' The two-argument overload passes EmptyFilename as False.
            Return BaseDB.std_partnameverid(partname, filename, False)
        End Function

        <Obsolete("using PARTNAME & FILENAME to identify a document is not supported anymore from parts of version 6.5. Use std_GUIDVerID instead.")> _
        Public Shared Function std_PartNameVerID(ByVal d As I_SMAPDocument) As System.Data.DataTable
            ' The document overload uses PartName and the file name without extension
            ' (FileNameWE), again with EmptyFilename False.
            Return BaseDB.std_partnameverid(d.PartName, d.FileNameWE, False)
        End Function


        <Obsolete("using PARTNAME & FILENAME to identify a document is not supported anymore from parts of version 6.5. Use std_GUIDVerID instead.")> _
        Public Shared Function std_PartNameVerID(ByVal partname As String, ByVal filename As String, ByVal EmptyFilename As Boolean) As System.Data.DataTable
            Return BaseDB.std_partnameverid(partname, filename, EmptyFilename)
        End Function
        ''' <summary>
        ''' Builds a SELECT of the documents table's id_doc, restricted by the given DNF term. The
        ''' result is True whenever GetFirstRc runs without an exception and False for any
        ''' exception; the value it returns is ignored.
        ''' </summary>
        Public Shared Function bmkShow(ByVal d As DocDNFTerm) As Boolean
            Dim f As New SQLSelect
            f.header.Add(TBLNames.Documents)
            f.sel = General.GetTblPrefixStr(TBLNames.Documents) & ".id_doc"
            f.AddTerm(New SQLFactory().Processdnfterm(d))
            Try
                BaseDB.GetFirstRc(f.ToString)
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function
        ''' <summary>
        ''' GetDocs tests the connection and then delegates. EDSGetDocs does no test itself.
        ''' </summary>
        Public Shared Function GetDocs(ByVal ga() As String, ByVal cats() As String, ByVal orderBy As String) As String(,)
            Administrative.TestConn()
            Return EDSGetDocs(ga, cats, orderBy)
        End Function

        ''' <summary>
        ''' A database type with no matching case returns Nothing rather than an empty array.
        ''' </summary>
        Public Shared Function EDSGetDocs(ByVal ga() As String, ByVal cats() As String, ByVal orderBy As String) As String(,)
            Select Case Administrative.DBInfo.Typ
                Case DBType.ACCESS
                    Return Access.Edsgetdocs(ga, cats, orderBy)
                Case DBType.MySQL
                    Return Executive.mysql.edsgetdocs(ga, cats, orderBy)
                Case DBType.MSSQL
                    Return mssql.edsgetdocs(ga, cats, orderBy)
                Case DBType.Oracle
                    Return oracle.edsgetdocs(ga, cats, orderBy)
            End Select
            Return Nothing
        End Function

        Public Shared Function UpdateStatusBySourceFP(ByVal sourceFP As String, ByVal ActSt As STATUS, ByVal Setst As STATUS) As Integer
            Return BaseDB.UpdateStatusBySourceFP(sourceFP, ActSt, Setst)
        End Function

        Public Shared Sub SetDocVersion(ByVal id As Integer, ByVal Ver As SmapVersion)
            BaseDB.setdocversion(id, Ver)
        End Sub

        Public Shared Function getLUDbyID(ByVal id As Integer) As Long
            Return BaseDB.getLUDbyID(id)
        End Function
        ''' <summary>
        ''' There are two paths. A non-null GUID filter loads documents through its temp table,
        ''' creating that table once if it is not yet ready. Otherwise SQLFactory builds SQL from
        ''' the whole filter. In both paths documents are loaded first, then their properties, into
        ''' DA.
        ''' </summary>
        Public Shared Sub ProcessFilter(ByVal F As DBFilter, ByVal DA As I_SMAPDocArray)
            If Not F.DocGUIDFilter.IsNull Then
                If Not F.DocGUIDFilter.IsTempReady Then F.DocGUIDFilter.CreateNewTemp()
                Dim catid As Integer
                ' The category comes from the DocFilter's ID_CAT clause. If that lookup throws,
                ' the method exits silently and DA is left untouched.
                Try
                    catid = F.DocFilter.FindFirstClauseValue(DOCATTRIB.ID_CAT)
                Catch ex As Exception
                    Exit Sub
                End Try
                ' The GUID temp table is not dropped here, unlike the SQL path below.
                BaseDB.guid_loadcatdocs(F.DocGUIDFilter.tempTable, catid, DA)
                BaseDB.guid_loadcatdocsprops(F.DocGUIDFilter.tempTable, catid, DA)
                Exit Sub
            End If
            Dim SQL As String
            Dim SQLF As New SQLFactory
            SQL = SQLF.ProcessFilter(F)
            ' An empty SQL string loads nothing. Otherwise the same string is used for both loads
            ' and then passed to DropTempTable, so the drop has to come after both reads.
            If SQL <> "" Then
                BaseDB.getDocsFromTbl(SQL, DA, F.Order)
                BaseDB.getDocPropsFromTbl(SQL, DA)
                Administrative.DropTempTable(SQL)
            End If
        End Sub

        ''' <summary>
        ''' Only the SQL string is produced. Nothing here loads or drops the temp table, unlike the
        ''' overload above, so the caller owns its cleanup; a typical next step is Loadpager.
        ''' </summary>
        Public Shared Function ProcessFilter(ByVal F As DBFilter) As String
            Dim SQLF As New SQLFactory
            Return SQLF.ProcessFilter(F)
        End Function

        ''' <summary>
        ''' Dispatches by database type. A type with no matching case returns Nothing.
        ''' </summary>
        Friend Shared Function flt_GetEmtyDoc(ByVal id_props As IDSet, _
                                                            ByVal bAND As Boolean, _
                                ByVal glFiltr As SQLSelect, ByVal catf As SQLSelect) As String
            Select Case Administrative.DBInfo.Typ
                Case DBType.ACCESS
                    Return Access.Flt_GetEmtyDoc(id_props, bAND, glFiltr, catf)
                Case DBType.MSSQL
                    Return mssql.flt_GetEmtyDoc(id_props, bAND, glFiltr, catf)
                Case DBType.MySQL
                    Return Executive.mysql.flt_GetEmtyDoc(id_props, bAND, glFiltr, catf)
                Case DBType.Oracle
                    Return oracle.flt_GetEmtyDoc(id_props, bAND, glFiltr, catf)
            End Select
        End Function
        ''' <summary>
        ''' Turns the filtered temp table tmp into the table pages are read from, and sets pgr.Count
        ''' from that same table. On MySQL, with no property sort, tmp itself is returned and
        ''' SortBYDOC is not looked at here. The other databases build a no-sort table, a table
        ''' sorted by a document attribute, or a table sorted by property. Example (MSSQL):
        ''' SortByID_Prop Nothing and SortBYDOC set to an attribute calls pg_loadsorttabledoc(tmp,
        ''' attribute), and Count becomes that table's row count. A PagerType that matches neither
        ''' property branch falls through and returns Nothing.
        ''' </summary>
        Public Shared Function Loadpager(ByVal pgr As I_Pager, ByVal tmp As String) As String
            Select Case Administrative.DBInfo.Typ
                Case DBType.MySQL
                    If pgr.SortByID_Prop Is Nothing Then
                        pgr.Count = Administrative.tmpcount(tmp)
                        Return tmp
                    ElseIf pgr.PagerType = PagerSortType.OnlyByProp Then
                        Dim ts As String = Executive.mysql.pg_loadsorttableproponly( _
                            tmp, pgr.SortByID_Prop.id_prop, pgr.SortByID_Prop.bNum, pgr.SortByID_Prop.bInterval)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.AllThenProp Then
                        Dim ts As String = Executive.mysql.pg_loadsorttablepropall( _
                            tmp, pgr.SortByID_Prop.id_prop, pgr.SortByID_Prop.bNum, pgr.SortByID_Prop.bInterval)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    End If
                Case DBType.MSSQL
                    ' This uses And rather than AndAlso, so both conditions are always evaluated.
                    ' The no-sort case must be tested before the plain Nothing test, which then
                    ' means a document-attribute sort.
                    If pgr.SortByID_Prop Is Nothing And pgr.SortBYDOC = DOCATTRIB.Doc_nothing Then
                        Dim ts As String = mssql.pg_loadsorttablenosort(tmp)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.SortByID_Prop Is Nothing Then
                        Dim ts As String = mssql.pg_loadsorttabledoc(tmp, pgr.SortBYDOC)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.OnlyByProp Then
                        Dim ts As String = mssql.pg_loadsorttableproponly( _
                            tmp, pgr.SortByID_Prop.id_prop, pgr.SortByID_Prop.bNum, pgr.SortByID_Prop.bInterval)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.AllThenProp Then
                        Dim ts As String = mssql.pg_loadsorttablepropall( _
                            tmp, pgr.SortByID_Prop.id_prop, pgr.SortByID_Prop.bNum, pgr.SortByID_Prop.bInterval)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    End If
                Case DBType.ACCESS
                    If pgr.SortByID_Prop Is Nothing And pgr.SortBYDOC = DOCATTRIB.Doc_nothing Then
                        Dim ts As String = Access.Pg_loadsorttablenosort(tmp)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.SortByID_Prop Is Nothing Then
                        Dim ts As String = Access.Pg_loadsorttabledoc(tmp, pgr.SortBYDOC)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.OnlyByProp Then
                        Dim ts As String = Access.Pg_loadsorttableproponly( _
                            tmp, pgr.SortByID_Prop.id_prop, pgr.SortByID_Prop.bNum, pgr.SortByID_Prop.bInterval)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.AllThenProp Then
                        Dim ts As String = Access.Pg_loadsorttablepropall( _
                            tmp, pgr.SortByID_Prop.id_prop, pgr.SortByID_Prop.bNum, pgr.SortByID_Prop.bInterval)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    End If
                Case DBType.Oracle
                    If pgr.SortByID_Prop Is Nothing And pgr.SortBYDOC = DOCATTRIB.Doc_nothing Then
                        Dim ts As String = oracle.pg_loadsorttablenosort(tmp)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.SortByID_Prop Is Nothing Then
                        Dim ts As String = oracle.pg_loadsorttabledoc(tmp, pgr.SortBYDOC)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.OnlyByProp Then
                        Dim ts As String = oracle.pg_loadsorttableproponly( _
                            tmp, pgr.SortByID_Prop.id_prop, pgr.SortByID_Prop.bNum, pgr.SortByID_Prop.bInterval)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.AllThenProp Then
                        Dim ts As String = oracle.pg_loadsorttablepropall( _
                            tmp, pgr.SortByID_Prop.id_prop, pgr.SortByID_Prop.bNum, pgr.SortByID_Prop.bInterval)
                        pgr.Count = Administrative.tmpcount(ts)
                        Return ts
                    End If
            End Select
        End Function

        ''' <summary>
        ''' Fills pgr.Data with one page of rows and their properties, and returns the value ts from
        ''' the executor. The branch order is: no sort at all; then any document-attribute sort,
        ''' which wins over a property sort; then AllThenProp; and otherwise OnlyByProp, which also
        ''' catches any other PagerType. Each branch calls pg_loadprops with its own ts.
        ''' </summary>
        Public Shared Function pg_LoadPage(ByRef pgr As I_Pager, ByVal tmp As String, ByVal Lfrom As Integer, ByVal LCnt As Integer) As String
            Select Case Administrative.DBInfo.Typ

                Case DBType.MySQL
                    ' MySQL uses Lfrom and LCnt as given. Its document-attribute branch passes
                    ' SortBYDOC, because on MySQL Loadpager left that table unsorted; the other
                    ' databases sorted it already in Loadpager.
                    If pgr.SortBYDOC = DOCATTRIB.Doc_nothing And pgr.SortByID_Prop Is Nothing Then
                        Dim ts As String
                        ts = Executive.mysql.pg_loaddatabylimit(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    ElseIf pgr.SortBYDOC <> DOCATTRIB.Doc_nothing Then
                        Dim ts As String
                        ts = Executive.mysql.pg_loaddatabylimitdoc(tmp, pgr.Data, Lfrom, LCnt, pgr.SortBYDOC)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.AllThenProp Then
                        Dim ts As String
                        ts = Executive.mysql.pg_loaddatabylimitpropall(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    Else
                        Dim ts As String
                        ts = Executive.mysql.pg_loaddatabylimitproponly(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    End If

                Case DBType.MSSQL
                    ' For every page but the first, the start moves forward one row and the count
                    ' shrinks by one. Example: Lfrom=20, LCnt=10 becomes 21 and 9, while Lfrom=0
                    ' stays as it is. Both are ByVal, so the caller's values are unchanged.
                    If Lfrom <> 0 Then
                        Lfrom = Lfrom + 1
                        LCnt = LCnt - 1
                    End If
                    If pgr.SortBYDOC = DOCATTRIB.Doc_nothing And pgr.SortByID_Prop Is Nothing Then
                        Dim ts As String
                        ts = mssql.pg_loaddatabylimit(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    ElseIf pgr.SortBYDOC <> DOCATTRIB.Doc_nothing Then

                        Dim ts As String
                        ts = mssql.pg_loaddatabylimitdoc(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.AllThenProp Then
                        Dim ts As String
                        ts = mssql.pg_loaddatabylimitpropall(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    Else
                        Dim ts As String
                        ts = mssql.pg_loaddatabylimitproponly(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    End If

                Case DBType.ACCESS
                    ' Access gets the same page adjustment as MSSQL, applied before any branch.
                    If Lfrom <> 0 Then
                        Lfrom = Lfrom + 1
                        LCnt = LCnt - 1
                    End If
                    If pgr.SortBYDOC = DOCATTRIB.Doc_nothing And pgr.SortByID_Prop Is Nothing Then
                        Dim ts As String
                        ts = Access.Pg_loaddatabylimit(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    ElseIf pgr.SortBYDOC <> DOCATTRIB.Doc_nothing Then
                        Dim ts As String
                        ts = Access.Pg_loaddatabylimitdoc(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.AllThenProp Then
                        Dim ts As String
                        ts = Access.Pg_loaddatabylimitpropall(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    Else
                        Dim ts As String
                        ts = Access.Pg_loaddatabylimitproponly(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    End If

                Case DBType.Oracle
                    ' Oracle gets the same page adjustment, and its branches are the same as the
                    ' MSSQL ones.
                    If Lfrom <> 0 Then
                        Lfrom = Lfrom + 1
                        LCnt = LCnt - 1
                    End If
                    If pgr.SortBYDOC = DOCATTRIB.Doc_nothing And pgr.SortByID_Prop Is Nothing Then
                        Dim ts As String
                        ts = oracle.pg_loaddatabylimit(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    ElseIf pgr.SortBYDOC <> DOCATTRIB.Doc_nothing Then
                        Dim ts As String
                        ts = oracle.pg_loaddatabylimitdoc(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    ElseIf pgr.PagerType = PagerSortType.AllThenProp Then
                        Dim ts As String
                        ts = oracle.pg_loaddatabylimitpropall(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    Else
                        Dim ts As String
                        ts = oracle.pg_loaddatabylimitproponly(tmp, pgr.Data, Lfrom, LCnt)
                        BaseDB.pg_loadprops(ts, pgr.Data)
                        Return ts
                    End If

            End Select
        End Function

        Public Shared Function u_GetStdDocs(ByVal st As STATUS) As DBColumnCollection
            Return BaseDB.u_getstddocs(st)
        End Function
        Public Shared Function u_GetUserDocs() As DBColumnCollection
            Return BaseDB.u_getuserdocs()
        End Function
        ''' <summary>
        ''' Same as the STATUS-only overload, but limited to the categories in Cids.
        ''' </summary>
        Public Shared Function u_GetStdDocs(ByVal Cids As CatListID, ByVal st As STATUS) As DBColumnCollection
            Return BaseDB.u_getstddocs(Cids, st)
        End Function
        Public Shared Sub gd_FillDoc(ByVal t As DataSet, ByVal user As Boolean)
            BaseDB.gd_FillDoc(t, user)
        End Sub

        Public Shared Function gd_GetGUIDbyOrigDoc(ByVal origdoc As String) As String
            Return BaseDB.gd_GetGUIDbyOrigDoc(origdoc)
        End Function

        Public Shared Sub gd_UpdateDocGUID(ByVal id_doc As Integer, ByVal aguid As String)
            BaseDB.gd_UpdateDocGUID(id_doc, aguid)
        End Sub


        ''' <summary>
        ''' Both results come back through the ByRef parameters rather than a return value.
        ''' </summary>
        Public Shared Sub GetCheckStatus(ByVal Path As String, ByRef check_status As Integer, ByRef checked_out_to As String)
            BaseDB.GetCheckStatus(Path, check_status, checked_out_to)
        End Sub

        Public Shared Function GetCatIdByFilepath(ByVal fp As String) As Integer
            Return BaseDB.get_catid_by_filepath(fp)
        End Function

        ''' <summary>
        ''' Blocks the file
        ''' </summary>
        ''' <param name="filename">The filename to be blocked.</param>
        ''' <remarks>
        ''' When the table reservednames does not exist, it is created.
        ''' </remarks>
        Public Shared Function BlockFilename(ByVal filename As String) As DBBlock
            ' On Oracle the check is a count query. A query failure leaves val Nothing, which is
            ' taken to mean the table does not exist yet.
            If Administrative.DBInfo.Typ = DBType.Oracle Then
                Dim val As Object = Nothing
                Try
                    val = BaseDB.GetFirstRc("select count(*) from reservednames where filename = '" & BaseDB.ResolveStr(filename) & "'")
                Catch
                    val = Nothing
                End Try

                ' Example: a count of 1 returns FilenameExists before any insert. A count of 0
                ' falls through to the insert below.
                If Not val Is Nothing AndAlso Integer.Parse(val.ToString) > 0 Then
                    Return DBBlock.FilenameExists
                End If

                ' The table is created together with a unique index over NLSSORT(FILENAME) with
                ' BINARY_CI. Names that differ only in letter case then collide, so such an insert
                ' fails and returns QueryError, not FilenameExists.
                If val Is Nothing Then
                    BaseDB.CreateTable("reservednames", "filename varchar(255)")
                    Dim sqlCmd As String = "CREATE UNIQUE INDEX RESERVEDNAMES_UIX ON RESERVEDNAMES (NLSSORT(FILENAME, 'nls_sort=''BINARY_CI''')) "

                    BaseDB.ExecQuery(sqlCmd)
                End If
            Else
                ' On other databases every stored name is read and compared with filename using VB
                ' string equality. If the select fails or returns no table, the table is created
                ' with filename as the primary key, so a duplicate insert fails in the database
                ' and is reported as QueryError. ds is disposed on both exits.
                Dim ds As New DataSet
                ' If another existing filenames equal the given one, return DBBlock.FilenameExists
                If BaseDB.RunSQLcmd("select filename from reservednames", ds) AndAlso ds.Tables.Count <> 0 Then
                    For Each row As DataRow In ds.Tables(0).Rows
                        Dim actName As String = CType(row(0), String)
                        If filename = actName Then
                            ds.Dispose()
                            Return DBBlock.FilenameExists
                        End If
                    Next
                Else
                    BaseDB.createtable("reservednames", "filename varchar(255) primary key")
                End If
                ds.Dispose()
            End If

            ' Block new filename.
            If Not BaseDB.ExecQuery( _
                    String.Format("insert into reservednames (filename) values ('{0}')", BaseDB.ResolveStr(filename))) Then
                Return DBBlock.QueryError
            End If

            Return DBBlock.Ok
        End Function

        ''' <summary>
        ''' Releases the filename.
        ''' </summary>
        ''' <param name="filename">The filename to be released.</param>
        Public Shared Sub ReleaseFilename(ByVal filename As String)
            ' The name is deleted just as BlockFilename stored it, extension included.
            Dim sql As String = String.Format("delete from reservednames where filename='{0}'", _
                BaseDB.ResolveStr(filename))
            ' The table is checked only after this delete, so removing the last name leaves it
            ' empty.
            BaseDB.ExecQuery(sql)

            ' If table is empty drop it
            Dim ds As New DataSet
            ' The table is dropped when this select yields no table (for example when
            ' reservednames is missing) as well as when it has no rows. The next BlockFilename
            ' call then creates it again.
            BaseDB.RunSQLcmd("select filename from reservednames", ds)
            If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then
                BaseDB.droptable("reservednames", Administrative.DBInfo.Typ)
            End If
            ds.Dispose()
        End Sub

    End Class

End Namespace
