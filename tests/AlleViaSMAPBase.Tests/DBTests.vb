Imports AlleVia.SMAP.Base
Imports AlleVia.SMAP.Base.DB
Imports AlleVia.SMAP.Base.DB.Executive
Imports AlleVia.Common.Streams
Imports AlleVia.SMAP.Document
Imports Xunit

''' <summary>
''' The database layer against the MariaDB server of this machine (127.0.0.1, user smap), through
''' the MySQL path. Every test makes its own uniquely named databases and drops them.
''' </summary>
<Collection("Settings")>
Public Class DBTests
    Private Const Server As String = "127.0.0.1"
    Private Const English As Common.Language = Common.Language.English

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this constructor resets the
    ''' shared Settings before every test. The class shares the "Settings" collection with
    ''' GeneralTests, which also writes Settings, and xUnit does not run tests of one collection in
    ''' parallel.
    ''' </summary>
    Public Sub New()
        BaseSettings.CADType = CAD_TYPE.UCCT_SOLIDEDGE
        ' Only the connection settings are set here: the MySQL path, this host and the account.
        ' NewCatalogue adds DBName later, so no test has a database to connect to until it has
        ' made one.
        Settings.DBType = DBType.MySQL
        Settings.DBServer = Server
        Settings.DBServerUser = "smap"
        Settings.DBServerPwd = "smap"
    End Sub

    ''' <summary>
    ''' Creates and fills a catalogue; its full name (xsmp95_...) becomes the database in use.
    ''' </summary>
    Private Shared Function NewCatalogue() As String
        ' The "N" format gives 32 hex digits without hyphens. Twelve of them after a leading "t"
        ' give a name of letters and digits that differs on each call, so parallel runs and
        ' leftovers from earlier runs do not meet.
        Dim name As String = "t" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim errs As String = ""
        ' CreateDB reports its problems through errs, which becomes the assertion message, so a
        ' failed creation shows the server's reason.
        Assert.True(New MySQLDBCreator().CreateDB(Server, name, errs), errs)
        Administrative.OnNewDBFill(Nothing, Settings.SupportedLanguages, Settings.DefaultLanguage, "")
        ' The creator stores the catalogue under the prefix plus the short name, so DBName takes
        ' the full name. DBName is set only after creation and filling. Every later DB* call,
        ' TestConn and Get_Connection in the test then work on this catalogue. The returned full
        ' name is what Drop and GetDBList compare against.
        Settings.DBName = "xsmp95_" & name
        Return Settings.DBName
    End Function

    ''' <summary>
    ''' Takes the full name as NewCatalogue returns it, or the GUID database's fixed name. DropDB's
    ''' message becomes the assertion text when the drop fails.
    ''' </summary>
    Private Shared Sub Drop(ByVal fullName As String)
        Dim errs As String = ""
        Assert.True(New MySQLDBCreator().DropDB(Server, fullName, errs), errs)
    End Sub

    <Fact>
    Public Sub CatalogueIsCreatedListedAndDropped()
        ' Listing must show the catalogue while it exists and no longer after the drop.
        Dim db As String = NewCatalogue()
        Try
            Dim dt As DataTable = Nothing
            ' GetDBList returns a status code rather than a Boolean. On noerror, dt holds one row
            ' per database with the name in column 0, which the predicate below reads.
            Assert.Equal(Defaultdbcreatorerr.noerror, New MySQLDBCreator().GetDBList(Server, dt))
            Assert.Contains(dt.Rows.Cast(Of DataRow), Function(r) CStr(r(0)) = db)
        Finally
            ' Dropping in Finally keeps a failed assertion from leaving the catalogue on the
            ' server.
            Drop(db)
        End Try
        ' A second listing is taken after the drop, outside the Try. Its status is not checked,
        ' only that the name is gone.
        Dim dt2 As DataTable = Nothing
        Call New MySQLDBCreator().GetDBList(Server, dt2)
        Assert.DoesNotContain(dt2.Rows.Cast(Of DataRow), Function(r) CStr(r(0)) = db)
    End Sub

    <Fact>
    Public Sub ConnectsAndSwitchesToAnotherCatalogue()
        ' After the second NewCatalogue, Settings.DBName holds db2. That is why the first
        ' connection is expected on db2, and switching to db1 needs DBName to be changed by hand.
        Dim db1 As String = NewCatalogue()
        Dim db2 As String = NewCatalogue()
        Try
            Administrative.TestConn()
            Assert.Equal(db2, Administrative.Get_Connection().Database)
            Settings.DBName = db1
            ' ChangeContext works from the current Settings.DBName, so DBName must be changed
            ' before the call. Afterwards the connection's Database property reports db1.
            Assert.True(Administrative.ChangeContext(False))
            Assert.Equal(db1, Administrative.Get_Connection().Database)
        Finally
            Drop(db1)
            Drop(db2)
        End Try
    End Sub

    <Fact>
    Public Sub ConnectingToAMissingDatabaseIsReportedAsCannotConnect()
        ' The catalogue prefix plus eight random hex digits gives a name that is practically never
        ' an existing database.
        Dim db As String = "xsmp95_missing" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The connection info is set directly through DBInfo rather than Settings, with empty user
        ' and password. ResetConn must then fail with DBCannotConnectException whose message names
        ' the database.
        Administrative.DBInfo.SetNewDBInfo(Server, db, DBType.MySQL, "", "")
        Dim ex As DBCannotConnectException = Assert.Throws(Of DBCannotConnectException)(Sub() Administrative.ResetConn())
        Assert.Contains(db, ex.Message)
    End Sub

    <Fact>
    Public Sub AnUnsupportedDatabaseVersionIsReportedAsSuch()
        Dim db As String = NewCatalogue()
        Try
            ' The catalogue's own open connection rewrites the version row in dbconfig. Reopening
            ' with ResetConn is expected to refuse the catalogue with DBWrongVersionException.
            Using cmd As IDbCommand = Administrative.Get_Connection().CreateCommand()
                cmd.CommandText = "update dbconfig set version = 8000"
                cmd.ExecuteNonQuery()
            End Using
            Assert.Throws(Of DBWrongVersionException)(Sub() Administrative.ResetConn())
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' A second clean-up in the same session keeps the properties that documents still use.
    ''' </summary>
    <Fact>
    Public Sub CleaningPropertiesTwiceKeepsThoseInUse()
        Dim db As String = NewCatalogue()
        Try
            ' The property starts with ID -1. After Synchronize it carries the ID it is stored
            ' under, as the later lookup by prop.ID shows.
            Dim prop As I_Property = New PropDef With {.ID = -1, .Name = "Size", .SmapType = PROP_CLASS.CUSTOM}
            DBProp.Synchronize(prop)
            Dim d As New DBDocument With {.FilePath = "/parts/screw m8.par"}
            DBDoc.WriteDoc(d)
            ' The last argument is 0 here, where the document has no category. Other tests pass
            ' the document's category ID in that place.
            DBProp.WriteVal(d.ID, New PropValTwin With {.Id_prop = prop.ID, .SmapTyp = PROP_CLASS.CUSTOM, .strVal = "M8"}, 0)
            ' Called twice on purpose: the second clean-up must still keep the property, because a
            ' document holds a value of it.
            DBProp.CleanProperties()
            DBProp.CleanProperties()
            Dim props As New PropsDict
            DBProp.ReadAllProperties(props)
            Assert.NotNull(props(prop.ID))
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' A category, a custom property, a document with a value of it and a project, written and
    ''' read back.
    ''' </summary>
    <Fact>
    Public Sub DocumentsCategoriesPropertiesAndProjectsComeBack()
        Dim db As String = NewCatalogue()
        Try
            ' WriteCat fills cat.ID. That ID is used below to reload the category, to link the
            ' document and to write the value.
            Dim cat As New Category With {.Branch = "Fasteners\Screws", .Specification = "ISO 4017", .GUIDVer = New GUIDVer(Guid.NewGuid().ToString("N"), 1)}
            Assert.True(DBCat.WriteCat(cat))
            Dim cat2 As New Category
            Assert.True(DBCat.LoadCat(cat.ID, cat2))
            Assert.Equal("Fasteners\Screws", cat2.Branch)
            Assert.Equal(cat.GUIDVer.GUID, cat2.GUIDVer.GUID)

            Dim prop As I_Property = New PropDef With {.ID = -1, .Name = "Thread", .SmapType = PROP_CLASS.CUSTOM}
            Assert.Equal(SYNCHRONIZE_CMD.ACTION_EXECUTED_OK, DBProp.Synchronize(prop))
            Dim props As New PropsDict
            DBProp.ReadAllProperties(props)
            Assert.Equal("Thread", props(prop.ID).Name)

            ' A StdDocument carries the status, the category attribute and per-language part
            ' names. The DBDocument used elsewhere is given only a path.
            Dim doc As New StdDocument With {.FilePath = "/parts/screw m8.par", .StatusID = STATUS.OK}
            doc.SetVal(DOCATTRIB.ID_CAT, cat.ID)
            doc.AddLang("Screw M8", English)
            DBDoc.WriteDoc(doc)
            ' WriteDoc fills doc.ID with the database ID; a positive value shows the row was
            ' written.
            Assert.True(doc.ID > 0)
            DBProp.WriteVal(doc.ID, New PropValTwin With {.Id_prop = prop.ID, .SmapTyp = PROP_CLASS.CUSTOM, .strVal = "M8"}, cat.ID)
            Dim doc2 As New DBDocument
            Assert.True(DBDoc.GetDoc(doc.ID, doc2))
            Assert.Equal(doc.FilePath, doc2.FilePath)
            Assert.Equal(cat.ID, doc2.ID_Cat)
            ' GetDoc alone is not relied on for the part name; LoadDocML runs before PartName is
            ' compared.
            DBDoc.LoadDocML(doc2)
            Assert.Equal("Screw M8", doc2.PartName)
            Dim vals As New ValsDict
            ' ReadDocProps fills vals keyed by property ID, so the string value is found under
            ' prop.ID.
            Assert.True(DBProp.ReadDocProps(doc.ID, vals, False))
            Assert.Equal("M8", vals(prop.ID).StrVal)

            Dim proj As New Project With {.GUID = Guid.NewGuid().ToString("N"), .Name = "Gearbox"}
            ' AddProject fills proj.Id_prj. addDocProj then links the document to that ID, and
            ' IsDocInProject checks the link.
            DBProj.AddProject(proj)
            DBDoc.addDocProj(doc.ID, proj.Id_prj)
            Assert.True(DBProj.IsDocInProject(doc.ID, proj.Id_prj))
            Dim proj2 As New Project
            Assert.True(DBProj.ReadProjectByGUID(proj.GUID, proj2))
            Assert.Equal(proj.Id_prj, proj2.Id_prj)
            Assert.Equal("Gearbox", proj2.Name)
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' A value filter finds the documents with the value, and the pager reads them one a page.
    ''' </summary>
    <Fact>
    Public Sub FilterFindsDocumentsPageByPage()
        Dim db As String = NewCatalogue()
        Try
            Dim prop As I_Property = New PropDef With {.ID = -1, .Name = "Size", .SmapType = PROP_CLASS.CUSTOM}
            DBProp.Synchronize(prop)
            ' Three documents, two of them with "M8". The filter must find exactly those two, and
            ' each page of size one must give a different one.
            For Each v As String In {"M8", "M10", "M8"}
                Dim d As New DBDocument With {.FilePath = "/parts/" & Guid.NewGuid().ToString("N") & ".par"}
                DBDoc.WriteDoc(d)
                ' The value is written with class PROP_DESCR, though the property was created as
                ' CUSTOM. The filter clause below uses PROP_DESCR too, so it matches.
                DBProp.WriteVal(d.ID, New PropValTwin With {.Id_prop = prop.ID, .SmapTyp = PROP_CLASS.PROP_DESCR, .strVal = v}, 0)
            Next
            ' An AND term with an empty category list, so the search is not limited to categories.
            Dim term As New DNFFilterTerm(New CatListID)
            term.Add(New FilterClause(prop.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M8"))
            Dim f As New DBFilter With {.ValFilter = New DNFFilter}
            f.ValFilter.Add(term)
            ' ProcessFilter returns a string that names the filter's result. The same string is
            ' passed to Loadpager and to each pg_LoadPage.
            Dim tmp As String = DBDoc.ProcessFilter(f)
            Dim pager As New TPager
            DBDoc.Loadpager(pager, tmp)
            Assert.Equal(2, pager.Count)
            Dim ids As New List(Of Integer)
            ' Page size 1 over two hits: page 0 holds one M8 document and page 1 the other. Data
            ' is cleared before each page so that Single sees only that page's document. The
            ' Distinct count of 2 proves no document shows on both pages.
            For page As Integer = 0 To 1
                pager.Data.Clear()
                DBDoc.pg_LoadPage(pager, tmp, page, 1)
                ' The cast holds because TPager creates Data as a DBDocArray.
                Dim d As I_Document = CType(pager.Data, DBDocArray).DocbyID.Values.Cast(Of I_Document).Single
                Assert.Equal("M8", d.Properties.GetValue(prop.ID).StrVal)
                ids.Add(d.ID)
            Next
            Assert.Equal(2, ids.Distinct.Count)
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>A property of the given class, written to the catalogue.</summary>
    Private Shared Function NewProp(ByVal name As String, Optional ByVal cls As PROP_CLASS = PROP_CLASS.CUSTOM) As I_Property
        ' ID -1 before Synchronize, as in the tests above; Synchronize gives p the ID it is stored
        ' under.
        Dim p As I_Property = New PropDef With {.ID = -1, .Name = name, .SmapType = cls}
        DBProp.Synchronize(p)
        Return p
    End Function

    ''' <summary>A new document with the given string values (property, value, property, value ...).</summary>
    Private Shared Function NewDoc(ParamArray ByVal vals() As Object) As DBDocument
        ' A fresh GUID in each path keeps the documents' paths distinct.
        Dim d As New DBDocument With {.FilePath = "/parts/" & Guid.NewGuid().ToString("N") & ".par"}
        DBDoc.WriteDoc(d)
        ' vals comes in pairs: vals(i) is the property and vals(i + 1) its string value, so the
        ' count must be even. NewDoc(size, "M8", mat, "steel") writes two values, while NewDoc()
        ' writes none.
        For i As Integer = 0 To vals.Length - 1 Step 2
            DBProp.WriteVal(d.ID, New PropValTwin With {.Id_prop = CType(vals(i), I_Property).ID, .SmapTyp = PROP_CLASS.PROP_DESCR, .strVal = CStr(vals(i + 1))}, 0)
        Next
        Return d
    End Function

    ''' <summary>Gives the document the integer interval 10..20 of the property.</summary>
    Private Shared Sub WriteInterval(ByVal d As DBDocument, ByVal prop As I_Property)
        ' The interval 10..20 is stored in numVal. The tests expect a clause equal to 15 to match
        ' it and a clause equal to 99 not to.
        DBProp.WriteVal(d.ID, New PropValTwin With {.Id_prop = prop.ID, .SmapTyp = PROP_CLASS.PROP_INTEGERVAL, .numVal = {10, 20}}, 0)
    End Sub

    ''' <summary>A project value of the property for the document.</summary>
    Private Shared Sub WriteProjectVal(ByVal d As DBDocument, ByVal prop As I_Property, ByVal v As String)
        Using cmd As IDbCommand = Administrative.Get_Connection().CreateCommand()
            ' The project value goes straight into pc_prop_val with project 1 and numval 0,
            ' bypassing DBProp. v is written as a quoted literal, and callers pass plain words.
            cmd.CommandText = String.Format("insert into pc_prop_val (id_doc, id_proj, id_prop, numval, strval) values ({0}, 1, {1}, 0, '{2}')", d.ID, prop.ID, v)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>How many documents the filter finds.</summary>
    Private Shared Function Found(ByVal f As DBFilter) As Integer
        Dim pager As New TPager
        ' Only the count is wanted, so Loadpager runs without loading a page.
        DBDoc.Loadpager(pager, DBDoc.ProcessFilter(f))
        Return pager.Count
    End Function

    ''' <summary>A value filter of one AND term with the given clauses.</summary>
    Private Shared Function AndFilter(ParamArray ByVal clauses() As FilterClause) As DBFilter
        ' One term with an empty category list; every clause added to it must hold for a document
        ' to count.
        Dim term As New DNFFilterTerm(New CatListID)
        For Each c As FilterClause In clauses
            term.Add(c)
        Next
        Dim f As New DBFilter With {.ValFilter = New DNFFilter}
        f.ValFilter.Add(term)
        Return f
    End Function

    ''' <summary>
    ''' The simple OR term narrows the value filter even when one document matches it through both a
    ''' string clause and an integer clause.
    ''' </summary>
    <Fact>
    Public Sub SimpleTermMatchedTwiceStillNarrowsTheValueFilter()
        Dim db As String = NewCatalogue()
        Try
            Dim size As I_Property = NewProp("Size"), len As I_Property = NewProp("Length")
            ' Document A has Size M8 and Length 10..20, document B has Size M10.
            WriteInterval(NewDoc(size, "M8"), len)
            NewDoc(size, "M10")

            Dim f As DBFilter = AndFilter(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M10"))
            f.SimpleValTerm = New CNFFilterTerm(New CatListID)
            f.SimpleValTerm.Add(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M8"))
            f.SimpleValTerm.Add(New FilterClause(len.ID, PROP_CLASS.PROP_INTEGERVAL, Comparation.C_EQUAL, 15))
            ' The OR term matches A twice (M8, and 15 inside 10..20) and B not at all. The AND
            ' value filter (Size M10) matches only B. Their intersection is empty, so 0 shows that
            ' A's double match does not widen the result.
            Assert.Equal(0, Found(f))
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' A simple OR term with a string and an integer clause finds what either matches: the string
    ''' match beside an integer clause that matches nothing, and the documents without a value beside
    ''' an integer match.
    ''' </summary>
    <Fact>
    Public Sub SimpleOrTermFindsWhatEachOfItsClausesMatches()
        Dim db As String = NewCatalogue()
        Try
            Dim size As I_Property = NewProp("Size"), mat As I_Property = NewProp("Material"), len As I_Property = NewProp("Length")
            ' Document A has Material steel and Length 10..20. Document B has Size M10 and no
            ' Material.
            WriteInterval(NewDoc(mat, "steel"), len)
            NewDoc(size, "M10")

            Dim f As New DBFilter With {.SimpleValTerm = New CNFFilterTerm(New CatListID)}
            f.SimpleValTerm.Add(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M10"))
            f.SimpleValTerm.Add(New FilterClause(len.ID, PROP_CLASS.PROP_INTEGERVAL, Comparation.C_EQUAL, 99))
            ' Size M10 matches B. No interval holds 99, so only B is found.
            Assert.Equal(1, Found(f))

            f = New DBFilter With {.SimpleValTerm = New CNFFilterTerm(New CatListID)}
            f.SimpleValTerm.Add(New FilterClause(mat.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EMPTY, ""))
            f.SimpleValTerm.Add(New FilterClause(len.ID, PROP_CLASS.PROP_INTEGERVAL, Comparation.C_EQUAL, 15))
            ' B has no Material value, so C_EMPTY matches it, and A's 10..20 holds 15. Each clause
            ' finds one document, giving 2.
            Assert.Equal(2, Found(f))
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' An AND term finds only the documents that match all its clauses: a string and an integer
    ''' clause, and string clauses on two properties.
    ''' </summary>
    <Fact>
    Public Sub AndTermNeedsAllItsClauses()
        Dim db As String = NewCatalogue()
        Try
            Dim size As I_Property = NewProp("Size"), mat As I_Property = NewProp("Material"), len As I_Property = NewProp("Length")
            ' A has Size M8, Material steel and Length 10..20. B has M8 and brass with no
            ' interval, and C has M10 only.
            WriteInterval(NewDoc(size, "M8", mat, "steel"), len)
            NewDoc(size, "M8", mat, "brass")
            NewDoc(size, "M10")

            ' The same clause object goes into two filters below.
            Dim length15 As New FilterClause(len.ID, PROP_CLASS.PROP_INTEGERVAL, Comparation.C_EQUAL, 15)
            ' M8 and 15 both hold only for A; B has no interval. So 1 is found.
            Assert.Equal(1, Found(AndFilter(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M8"), length15)))
            ' C has M10 but no interval, so no document matches both clauses.
            Assert.Equal(0, Found(AndFilter(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M10"), length15)))
            ' B has M8 but brass, so only A is found.
            Assert.Equal(1, Found(AndFilter(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M8"),
                                            New FilterClause(mat.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "steel"))))
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' An AND term with a property that must be empty, beside a further term, finds the documents of
    ''' each and reports no failed query on the way.
    ''' </summary>
    <Fact>
    Public Sub AndTermWithAnEmptyPropertyBesideAnotherTermReportsNoFailure()
        Dim db As String = NewCatalogue()
        Dim errors As New List(Of String)
        ' Every message sent to Log.Error is collected here, so a query that fails inside the
        ' layer shows up even when the count looks right.
        Dim onError As Log.LogEventDelegate = Sub(source, message) errors.Add(message)
        AddHandler Log.Error, onError
        Try
            Dim size As I_Property = NewProp("Size"), mat As I_Property = NewProp("Material")
            ' A has M8 and no Material, B has M8 and steel, C has M10.
            NewDoc(size, "M8")
            NewDoc(size, "M8", mat, "steel")
            NewDoc(size, "M10")

            Dim f As DBFilter = AndFilter(New FilterClause(mat.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EMPTY, ""),
                                          New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M8"))
            ' The only term of a second AND filter is borrowed as another OR branch. The first
            ' term (Material empty and Size M8) finds A, and this one finds C, giving 2.
            f.ValFilter.Add(AndFilter(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M10")).ValFilter(0))
            Assert.Equal(2, Found(f))
            Assert.Empty(errors)
        Finally
            ' Log.Error is reached through the type, so the handler would outlive the test if it
            ' were not removed here.
            RemoveHandler Log.Error, onError
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' A value filter on a project property finds the documents with the value, through an OR term
    ''' and through an AND term; an OR term limited to a category finds them only in that category,
    ''' also beside a string clause.
    ''' </summary>
    <Fact>
    Public Sub ProjectValueClausesFindTheirDocuments()
        Dim db As String = NewCatalogue()
        Try
            ' A property of class PROCESS; its values are the project values written by
            ' WriteProjectVal.
            Dim stage As I_Property = NewProp("Stage", PROP_CLASS.PROCESS)
            ' Three documents without a category, two with "welded" and one with "bolted".
            For Each v As String In {"welded", "welded", "bolted"}
                WriteProjectVal(NewDoc(), stage, v)
            Next
            ' With a single clause, the OR and AND forms must agree, so both must find the two
            ' "welded" documents.
            For Each t As FilterTerm In {CType(New CNFFilterTerm(New CatListID), FilterTerm), New DNFFilterTerm(New CatListID)}
                t.Add(New FilterClause(stage.ID, PROP_CLASS.PROCESS, Comparation.C_LIKE, "welded"))
                Assert.Equal(2, Found(New DBFilter With {.SimpleValTerm = t}))
            Next

            Dim size As I_Property = NewProp("Size")
            Dim cats As New List(Of Category)
            Dim docs As New List(Of StdDocument)
            ' One document in each of two categories, each also "welded". That makes four "welded"
            ' documents in all, two of them in categories.
            For Each branch As String In {"Fasteners\Screws", "Fasteners\Nuts"}
                Dim cat As New Category With {.Branch = branch, .Specification = "ISO", .GUIDVer = New GUIDVer(Guid.NewGuid().ToString("N"), 1)}
                Assert.True(DBCat.WriteCat(cat))
                cats.Add(cat)
                Dim d As New StdDocument With {.FilePath = "/parts/" & Guid.NewGuid().ToString("N") & ".par", .StatusID = STATUS.OK}
                d.SetVal(DOCATTRIB.ID_CAT, cat.ID)
                DBDoc.WriteDoc(d)
                docs.Add(d)
                WriteProjectVal(d, stage, "welded")
            Next
            ' Only the document in the first category gets Size M8.
            DBProp.WriteVal(docs(0).ID, New PropValTwin With {.Id_prop = size.ID, .SmapTyp = PROP_CLASS.PROP_DESCR, .strVal = "M8"}, cats(0).ID)

            Dim catList As New CatListID
            catList.Add(cats(0).ID)
            ' The OR term is limited to the first category. Of the four "welded" documents only
            ' docs(0) lies there, and it also matches M8, so the count is 1 rather than 4.
            Dim f As New DBFilter With {.SimpleValTerm = New CNFFilterTerm(catList)}
            f.SimpleValTerm.Add(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M8"))
            f.SimpleValTerm.Add(New FilterClause(stage.ID, PROP_CLASS.PROCESS, Comparation.C_LIKE, "welded"))
            Assert.Equal(1, Found(f))
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' An OR term and an AND term that leave out properties hidden in the document's category, and
    ''' name no categories, find the documents whose category shows the property, the AND term also
    ''' beside clauses on two integer properties.
    ''' </summary>
    <Fact>
    Public Sub TermWithoutCategoriesLeavesOutHiddenProperties()
        Dim db As String = NewCatalogue()
        Try
            Dim size As I_Property = NewProp("Size"), len As I_Property = NewProp("Length"), wid As I_Property = NewProp("Width")
            ' The test expects the category linked with pflags 2 to hide Size, and the one with 0
            ' to show it.
            For Each flags As Integer In {0, 2}
                ' The flags value is appended to the branch so the two categories get different
                ' branches.
                Dim cat As New Category With {.Branch = "Fasteners\Screws" & flags, .Specification = "ISO", .GUIDVer = New GUIDVer(Guid.NewGuid().ToString("N"), 1)}
                Assert.True(DBCat.WriteCat(cat))
                Using cmd As IDbCommand = Administrative.Get_Connection().CreateCommand()
                    ' The category-property link is inserted directly; the '#' strings and the 1
                    ' and 0 only fill the other columns.
                    cmd.CommandText = String.Format("insert into cats_prop(id_cat, id_prop, svariable, nunit, porder, pflags, custunit, label) values ({0}, {1}, '#', 1, 0, {2}, '#', '#')", cat.ID, size.ID, flags)
                    cmd.ExecuteNonQuery()
                End Using
                Dim d As New StdDocument With {.FilePath = "/parts/" & Guid.NewGuid().ToString("N") & ".par", .StatusID = STATUS.OK}
                d.SetVal(DOCATTRIB.ID_CAT, cat.ID)
                DBDoc.WriteDoc(d)
                ' Both documents get the same values, so only the category's flags can tell them
                ' apart in the counts below.
                DBProp.WriteVal(d.ID, New PropValTwin With {.Id_prop = size.ID, .SmapTyp = PROP_CLASS.PROP_DESCR, .strVal = "M8"}, cat.ID)
                WriteInterval(d, len)
                WriteInterval(d, wid)
            Next
            For Each t As FilterTerm In {CType(New CNFFilterTerm(New CatListID), FilterTerm), New DNFFilterTerm(New CatListID)}
                t.ExcludeInvisibleChars = True
                t.Add(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M8"))
                ' ExcludeInvisibleChars is set and no category is named, so only the document
                ' whose category shows Size is expected, for both term kinds.
                Assert.Equal(1, Found(New DBFilter With {.SimpleValTerm = t}))
            Next
            Dim andTerm As New DNFFilterTerm(New CatListID) With {.ExcludeInvisibleChars = True}
            andTerm.Add(New FilterClause(size.ID, PROP_CLASS.PROP_DESCR, Comparation.C_EQUAL, "M8"))
            andTerm.Add(New FilterClause(len.ID, PROP_CLASS.PROP_INTEGERVAL, Comparation.C_EQUAL, 15))
            andTerm.Add(New FilterClause(wid.ID, PROP_CLASS.PROP_INTEGERVAL, Comparation.C_EQUAL, 15))
            ' Adding the two interval clauses, which both documents match, must not bring back the
            ' hidden one.
            Assert.Equal(1, Found(New DBFilter With {.SimpleValTerm = andTerm}))
        Finally
            Drop(db)
        End Try
    End Sub

    ''' <summary>
    ''' A file name reserved with its extension is free again once released.
    ''' </summary>
    <Fact>
    Public Sub AReleasedFilenameCanBeReservedAgain()
        Dim db As String = NewCatalogue()
        Try
            ' The first reservation of a name succeeds, and a second one reports FilenameExists
            ' until ReleaseFilename frees it.
            Assert.Equal(DBDoc.DBBlock.Ok, DBDoc.BlockFilename("screw m8.par"))
            Assert.Equal(DBDoc.DBBlock.FilenameExists, DBDoc.BlockFilename("screw m8.par"))
            DBDoc.ReleaseFilename("screw m8.par")
            Assert.Equal(DBDoc.DBBlock.Ok, DBDoc.BlockFilename("screw m8.par"))
        Finally
            Drop(db)
        End Try
    End Sub

    <Fact>
    Public Sub GuidsAreSetAndGotInTheGuidDatabase()
        ' The GUID database has a fixed name, unlike the catalogues. A leftover from an earlier
        ' run is dropped first, so CreateGuiddb can make it anew, and no other test may use this
        ' database at the same time.
        Const GuidDB As String = "xCP_localGUIDdb95"
        Dim creator As New MySQLDBCreator
        Dim errs As String = ""
        If creator.GuidDBExists(Server) Then Drop(GuidDB)
        Assert.True(creator.CreateGuiddb(Server, errs), errs)
        Try
            Using c As New GUIDS.mysqlguiddbclient(Server, GuidDB, "smap", "smap")
                ' Four fresh GUIDs: g(0) for the category, g(1) for the characteristic, g(2) for
                ' the part and the document, and g(3) for the property.
                Dim g() As String = Enumerable.Range(0, 4).Select(Function(i) Guid.NewGuid().ToString("N")).ToArray
                Dim idChar As Integer = c.SetChar("Length", English, g(1), UNIT_CLASS.uccDistance, PROP_CLASS.CUSTOM)
                ' The category is linked to the characteristic's GUID g(1). GetCatChars below must
                ' return that same one-element list.
                Dim idCat As Integer = c.SetCategory(New String() {g(1)}, "Fasteners\Bolts", English, g(0), 1)
                Assert.Equal(g(0), c.GetCatGUID("Fasteners\Bolts", English))
                Assert.Equal(g(1), c.GetCharGUID("Length", PROP_CLASS.CUSTOM, English, UNIT_CLASS.uccDistance))
                Assert.Equal(idChar, c.GetCharID(g(1)))
                Assert.Equal(New String() {g(1)}, c.GetCatChars(idCat))
                ' SetPart returns an ID, and GetPartGUID maps that ID back to g(2).
                Assert.Equal(g(2), c.GetPartGUID(c.SetPart(idCat, g(2))))
                c.SetProp("Material", PROP_CLASS.CUSTOM, g(3))
                Assert.Equal(g(3), c.GetPropGUID("Material", PROP_CLASS.CUSTOM))
                ' The document path is linked to the part's GUID, and GetDocGUID returns it by
                ' path.
                c.SetDoc("/parts/bolt.par", g(2))
                Assert.Equal(g(2), c.GetDocGUID("/parts/bolt.par"))
            End Using
        Finally
            Drop(GuidDB)
        End Try
    End Sub
End Class
