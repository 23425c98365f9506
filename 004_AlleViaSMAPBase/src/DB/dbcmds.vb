Option Strict Off
Option Explicit On
Namespace DB

''' <summary>
''' Placeholders such as {0} are composite-format positions; constants ending in "values (", "values
''' " or "id_cat=" are prefixes that need the rest of the statement appended before they can run.
''' </summary>
Friend Class Commands
    'statement to load properties of a document
    Public Const SelectPropsDoc As String = "select  prop.* from properties prop, prop_vals pv where pv.id_prop=prop.id_prop and pv.id_doc={0}"
    'Statement to get values of all large properties of a document
    Public Const SelectValsDoc As String = "select  pv.* from prop_vals pv where pv.id_doc={0} order by pv.id_prop"
    ''' <summary>
    ''' Counterpart of SelectValsDoc for int_vals, whose rows hold minval and maxval as InsertValINT
    ''' shows; ordering by id_prop keeps each property's rows together.
    ''' </summary>
    Public Const SelectValsDocINT As String = "select  * from int_vals where id_doc={0} order by id_prop"
    'Statement to get all properties belonging to a category, with labels and units
    Public Const SelectAllCatProp As String = "select cp.*, l.name,pr.smap_type,pr.aguid,pr.unitclass from properties pr, cats_prop cp, lngprop l where cp.id_prop=pr.id_prop and l.id_prop=pr.id_prop and l.id_lang={0} order by cp.id_cat,cp.id_prop "
    'Statement to get only properties belonging to a category, with label and units
    Public Const SelectCatPropsML As String = "select cp.*, l.name as name,pr.smap_type,pr.aguid,pr.unitclass from properties pr, cats_prop cp , lngprop l where cp.id_prop=pr.id_prop and l.id_prop=pr.id_prop and cp.id_cat={0}  and id_lang={1} "
    'Statement to get all visible properties with units
    Public Const SelectAllProp As String = "select id_prop,aguid,smap_type,unitclass from properties where visible=1"
    'Statement to get only names of all properties with Lang
    Public Const SelectAllPropNamesLng As String = "select p.id_prop ,l.name as name   from properties p, lngprop l where  p.id_prop=l.id_prop and l.id_lang={0} and p.visible=1"
    'Statement to get all categories with label
    Public Const SelectAllCat As String = "select * from categories {0} order by branch"
    ''' <summary>
    ''' Language variant of SelectAllCat: branch and specification come from lngcat for the language
    ''' in {0}, and the join drops any category with no lngcat row in that language.
    ''' </summary>
    Public Const SelectAllCatML As String = "select c.id_cat,  l.branch, l.specification, c.scatalog,c.id_norm,c.aguid,c.version, c.navigation, c.lastver, c.dxfcode from categories c, lngcat l where c.id_cat=l.id_cat and l.id_lang={0}"

    'Statement to insert new property into CATB
    Public Const InsertIntoProperties As String = "insert into properties( smap_type,  aguid,  unitclass, visible) values "
    'Statement to insert new property into CATB with specific id
    Public Const InsertIntoPropertiesWI As String = "insert into properties(id_prop, smap_type,  aguid,  unitclass, visible) values "
    'Statement to insert new property into category'
    Public Const InsertIntoCatsProp As String = "insert into cats_prop(id_cat, id_prop, svariable,  nunit, porder, pflags, custunit, label) values ({0}, {1}, '{2}', {3}, {4}, {5}, "
    ' Statement to insert new value of a property
    Public Const InsertVal As String = "insert into prop_vals(id_doc, id_prop, numval, strval, prop_format) values ( "
    ' Statement to insert new value of a property
    Public Const InsertValINT As String = "insert into int_vals(id_doc, id_prop, minval, maxval, strval) values ({0}, {1}, {2}, {3},"
    ' Statement to insert new document
    Public Const InsertDoc As String = "insert into documents( filepath, sourcefilepath,   status, type, id_cat, revision, version, priority, ivariant, lastrev,origdoc, parentdoc, aguid, partfile, linkfn, filename, lastmodified, haslinks, hasrefs, check_status, checked_out_to, copy_to_wf) values ("
    ' Statement to insert new document with specific id
    Public Const InsertDocID As String = "insert into documents( id_doc,filepath, sourcefilepath,   status, type, id_cat, revision, version, priority, ivariant, lastrev,origdoc, parentdoc, aguid, partfile, linkfn, filename, lastmodified, haslinks, hasrefs, check_status, checked_out_to, copy_to_wf) values ("
    'Statement to insert new category
    Public Const InsertCat As String = "insert into categories(branch, specification, scatalog, aguid, id_norm,version, navigation, lastver, DXFcode ) values ("
    'Statement to retrieve a category based on ID
    Public Const SelectCatbyID As String = "select c.id_cat , l.branch, l.specification, c.scatalog, c.id_norm, c.aguid,c.version, c.navigation, c.lastver, c.DXFcode from categories c, lngcat l where c.id_cat=l.id_cat and c.id_cat={0} and l.id_lang={1}"
    'Statement to retrieve a set of categories
    Public Const SelectCatsbyIDs As String = "select c.id_cat , l.branch, l.specification, c.scatalog, c.id_norm, c.aguid,c.version, c.navigation, c.lastver, c.DXFcode from categories c, lngcat l where c.id_cat=l.id_cat and c.id_cat in ({0}) and l.id_lang={1}"
    'statement to get all properties of documents belonging to a category
    Public Const SelectCatDocProps As String = "select distinct pv.* from prop_vals pv , documents doc where doc.id_doc=pv.id_doc and doc.id_cat="
    ''' <summary>
    ''' Integer counterpart of SelectCatDocProps; the category id must be appended after
    ''' "doc.id_cat=", and distinct removes duplicate rows produced by the join.
    ''' </summary>
    Public Const SelectCatDocPropsINT As String = "select distinct i.* from int_vals i , documents doc where doc.id_doc=i.id_doc and doc.id_cat="
    'Statement to delete old values about this doc.
    Public Const DeleteVals As String = "delete from prop_vals where id_doc={0}"
    'ROG0,1,2 SmapType.Volume
    Public Const Insert_PR As String = "INSERT INTO pr (id_doc, volume, area,  rog0, rog1, rog2, range0, range1, range2, mass)  VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9})"

    Public Const SelectProject As String = "SELECT * FROM project WHERE id_proj={0}"
    ''' <summary>
    ''' {0} sits inside single quotes, so the GUID is written as an SQL string literal, while
    ''' SelectProject puts the numeric id in bare.
    ''' </summary>
    Public Const SelectProjectG As String = "SELECT * FROM project WHERE aguid='{0}'"
    Public Const SelectAllProjects As String = "SELECT * FROM project"


    ' Prevents class from being Public Creatable.
    Private Sub New()
        MyBase.New()
    End Sub


End Class


''' <summary>
''' Shared facade over Executive.BaseDB: most members only forward to it. It adds the category
''' events, the RaiseEvents switch, and a few members that combine several calls.
''' </summary>
Public Class DBCat
    ''' <summary>
    ''' Shared events reach every handler attached anywhere in the process. Within this class only
    ''' RemoveCategory raises one of them (CategoryDeleted); the other two fire only through
    ''' onCategoryAdded and onCategoriesDeleted.
    ''' </summary>
    Public Shared Event CategoryAdded(ByVal cat As I_Category)
    Public Shared Event CategoryDeleted(ByVal id As Integer)
    Public Shared Event CategoriesDeleted(ByVal ids As Integer())

    ''' <summary>
    ''' Shared and starting True; it is checked only in RemoveCategory, so setting it False
    ''' suppresses CategoryDeleted for every caller until it is set back.
    ''' </summary>
    Shared m_RaiseEvents As Boolean = True

    Public Shared Property RaiseEvents() As Boolean
        Get
            Return m_RaiseEvents
        End Get
        Set(ByVal value As Boolean)
            m_RaiseEvents = value
        End Set
    End Property

    ''' <summary>
    ''' Collects the empty ids first and deletes afterwards, so no deletion happens while ca is
    ''' being enumerated. Each deletion goes through RemoveCategory and can raise one
    ''' CategoryDeleted per id, never CategoriesDeleted. For example, three categories holding 0, 5
    ''' and 0 documents lead to two removals and a return of 2.
    ''' </summary>
    Public Shared Function RemoveEmptyCats(ByVal ca As I_CatArray) As Integer
        Dim ids As New IDSet
        Dim c As I_Category
        For Each c In ca
            If GetDocCountByIDCat(c.ID) = 0 Then ids.Add(c.ID)
        Next

        For Each id As Integer In ids
            RemoveCategory(id)
        Next
        Return ids.Count
    End Function
    Public Shared Sub guid_CAT_GetCats(ByVal F As DBFilter, ByVal CA As I_CatArray, ByVal VerFilter As String)
        AlleVia.SMAP.Base.DB.Executive.BaseDB.guid_cat_getcats(F, CA, VerFilter)
    End Sub
    Public Shared Function getAllCatProps(ByVal c As CatListID, Optional ByVal bExcludeInvisibleChars As Boolean = False) As PropertyIDList
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.getallcatprops(c, bExcludeInvisibleChars)
    End Function
    Public Shared Function TestUnitclass(ByVal id_cat As Long, ByVal id_prop As Long, ByVal unitcls As Integer) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.testunitclass(id_cat, id_prop, unitcls)

    End Function


    Public Shared Sub GetML(ByVal c As I_Category)
        AlleVia.SMAP.Base.DB.Executive.BaseDB.loadcatml(c)
    End Sub

    ''' <summary>
    ''' The event is raised only after removecategory returns without throwing, and only while
    ''' RaiseEvents is True.
    ''' </summary>
    Public Shared Sub RemoveCategory(ByVal ID As Integer)
        AlleVia.SMAP.Base.DB.Executive.BaseDB.removecategory(ID)
        If m_RaiseEvents Then onCategoryDeleted(ID)
    End Sub

    Public Shared Function LoadCat(ByVal ID As Integer, ByVal c As I_Category) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.loadcat(ID, c)
    End Function
    Public Shared Function LoadCats(ByVal IDs As IEnumerable(Of Integer), ByVal ca As I_CatArray) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.loadcats(IDs, ca)
    End Function

    Public Shared Function LoadCatDoc(ByVal ID As Integer, ByVal da As I_SMAPDocArray) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.loadcatdoc(ID, da)
    End Function

    Public Shared Function LoadCatDocProps(ByVal id_cat As Integer, ByVal VA As I_SMAPDocArray) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.loadcatdocprops(id_cat, VA)
    End Function

    ''' <summary>
    ''' SA is ByRef, so the callee may replace the caller's array reference, not just fill it.
    ''' </summary>
    Public Shared Sub LoadCatsProp(ByVal id As Integer, ByRef SA As I_SMAPPropArray)
        AlleVia.SMAP.Base.DB.Executive.BaseDB.getcatsprop(id, SA)
    End Sub
    ''' <summary>
    ''' Uses the current LocalLRS.Lang, whereas ProcessFilter takes the display language as an
    ''' argument; CA is ByRef and may be replaced.
    ''' </summary>
    Public Shared Function LoadAllCats(ByRef CA As I_CatArray, ByVal VerFilter As String) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.loadallcat(CA, LocalLRS.Lang, VerFilter)
    End Function

    Public Shared Function GetIDsByGUID(aGuid As String) As Integer()
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.GetIDsbyGuid(aGuid)
    End Function

    Public Shared Function GetCatVersions(DefBranch As String) As Integer()
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.getcatversions(DefBranch)
    End Function

    Public Shared Function GetCatIDs_bybranchver(DefBranch As String) As Integer()
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.GetCatIDs_bybranchver(DefBranch)
    End Function


    Public Shared Function GetCatID_bybranchver(DefBranch As String, Vers As Integer) As Integer
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.getcatid_bybranchver(DefBranch, Vers)
    End Function

    Public Shared Function GetCatID_byGUIDver(aGUID As String, Vers As Integer) As Integer
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.getcatid_byguidver(aGUID, Vers)
    End Function
    Public Shared Function GetCatGUID_byID(id_cat As Integer) As String
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.getcatguid_byid(id_cat)
    End Function

    Public Shared Function WriteCat(ByVal c As I_Category) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.writecat(c)
    End Function

    ''' <summary>
    ''' Reads id_cat, aguid and branch straight from categories without the lngcat join, so branch
    ''' is not per language here.
    ''' </summary>
    Friend Shared Sub ReadAllCatsToDS(ByRef d As DataSet)
        AlleVia.SMAP.Base.DB.Executive.BaseDB.RunSQLcmd("select id_cat,aguid,branch from categories", d)
    End Sub

    Public Shared Sub onCategoryAdded(ByVal c As I_Category)
        RaiseEvent CategoryAdded(c)
    End Sub
    Public Shared Sub onCategoryDeleted(ByVal id As Integer)
        RaiseEvent CategoryDeleted(id)
    End Sub
    Public Shared Sub onCategoriesDeleted(ByVal id As Integer())
        RaiseEvent CategoriesDeleted(id)
    End Sub
    Public Shared Function GetDocCountByIDCat(ByVal id_cat As Integer) As Integer
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.getdoccountbyidcat(id_cat)
    End Function
    ''' <summary>
    ''' Picks one of four loading paths. A non-null document GUID filter takes precedence and loads
    ''' through its temp table. With no value filter (Nothing or empty), all categories load in
    ''' lngDisplay. Otherwise a setting chooses the GUID-based path or a temp table built by
    ''' SQLFactory. lngDisplay is used only on the no-filter path, and VerFilter only on the
    ''' no-filter and fast paths.
    ''' </summary>
    Public Shared Sub ProcessFilter(ByVal F As DBFilter, ByVal CA As I_CatArray, ByVal lngDisplay As AlleVia.Common.Language, ByVal VerFilter As String)
        If Not F.DocGUIDFilter.IsNull Then
            ' The temp table is created lazily, then reused by later calls with the same filter
            ' while IsTempReady stays True.
            If Not F.DocGUIDFilter.IsTempReady Then
                F.DocGUIDFilter.CreateNewTemp()
            End If
            AlleVia.SMAP.Base.DB.Executive.BaseDB.guid_loadcats(F.DocGUIDFilter.tempTable, CA)
        Else
            If F.ValFilter Is Nothing OrElse F.ValFilter.Count = 0 Then
                AlleVia.SMAP.Base.DB.Executive.BaseDB.loadallcat(CA, lngDisplay, VerFilter)
            Else
                ' Both branches fill CA from the same value filter; the setting only selects which
                ' implementation does it.
                If Administrative.QS_useFastCatLoading Then
                    guid_CAT_GetCats(F, CA, VerFilter)
                Else
                    Dim sf As New AlleVia.SMAP.Base.DB.Filter.SQLFactory
                    Dim tmp As String = sf.ProcessFilter(F)
                    AlleVia.SMAP.Base.DB.Executive.BaseDB.getCatsFromTbl(tmp, CA)
                    ' The temp table named by ProcessFilter serves only this one read, so it is
                    ' dropped right after.
                    Administrative.DropTempTable(tmp)
                End If
            End If
        End If
    End Sub
    Public Shared Function TestSubCat(ByVal Cat As String, ByVal id_lang As AlleVia.Common.Language) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.TestSubCat(Cat, id_lang)
    End Function
    Public Shared Function TestCat(ByVal fullcat As String, ByVal id_lang As AlleVia.Common.Language) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.TestCat(fullcat, id_lang)
    End Function
    Public Shared Function getAllCats(ByVal c As CatListID) As CatListID
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.getAllCats(c)
    End Function
    Public Shared Sub LoadCatDefaults(ByVal id_cat As Integer, ByVal defs As ValueList, ByVal DA As I_SMAPDocArray)
        AlleVia.SMAP.Base.DB.Executive.BaseDB.loadcatdefaults(id_cat, defs, DA)
    End Sub

    Public Shared Sub LoadCatsDefaults(ByVal ids_cat As IEnumerable(Of Integer), ByVal defs As ValueList, ByVal DA As I_SMAPDocArray)
        AlleVia.SMAP.Base.DB.Executive.BaseDB.loadcatsdefaults(ids_cat, defs, DA)
    End Sub
    Public Shared Function AddCatDefault(ByVal V As I_Value, ByVal id_cat As Integer) As Boolean
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.addcatdefault(V, id_cat)
    End Function

    Public Shared Sub DeleteCatDefault(ByVal id_Doc As Integer, ByVal id_cat As Integer)
        AlleVia.SMAP.Base.DB.Executive.BaseDB.deletecatdefault(id_Doc, id_cat)
    End Sub

    Public Shared Sub Update_Priority_Cat(ByVal id_cat As Integer, ByVal id_prior As Integer)
        AlleVia.SMAP.Base.DB.Executive.BaseDB.setprioritycat(id_cat, id_prior)
    End Sub

    Public Shared Function AddCustomProps(ByVal catsIds As IEnumerable(Of Integer), ByVal newProps As IEnumerable(Of Tuple(Of String, String, String)), ByVal skipIfExist As Boolean) As Boolean
        ' Unlike the other forwards here, this one checks the connection through
        ' Administrative.TestConn before calling the database layer.
        Administrative.TestConn()
        Return AlleVia.SMAP.Base.DB.Executive.BaseDB.AddCustomPropsByCatId(catsIds, newProps, skipIfExist)
    End Function

End Class

End Namespace
