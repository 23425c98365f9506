' Reads and writes the GUID records of categories, documents (parts) and properties
' (characteristics) kept in a relational database. Subclasses supply Connect, which creates the
' connection, command and data adapter. The constructor stores the connection settings, calls
' Connect, then checks the database version and disposes itself if that check fails. Lookups build
' SQL text with String.Format from the table and column name fields, run it through ExecCmd into
' the shared DataSet d, and then read the first cell or copy all rows out. Each lookup resets d,
' so its contents last only until the next query on the same instance.
Imports AlleVia.SMAP.Base
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Global.AlleVia.SMAP.GUIDS
Public MustInherit Class GuidDBClient
    Implements IDisposable
    ''' <summary>
    ''' Connection settings, filled by the constructor before Connect runs so that the subclass
    ''' override can read them.
    ''' </summary>
    Public Server As String
    Public DBName As String
    Public PWD As String
    Public User As String
    Public Port As String
    Public SID As String

    ''' <summary>
    ''' Created by Connect. The same connection, command and adapter serve every query of this
    ''' instance.
    ''' </summary>
    Protected conn As IDbConnection
    Protected Adapt As IDbDataAdapter
    Protected cmd As IDbCommand

    ''' <summary>
    ''' Table and column names inserted into the generated SQL; changing them redirects the lookups
    ''' below but not the lngprop queries, which name their table directly.
    ''' </summary>
    Friend CatTable As String = "category"
    Friend DocTable As String = "document"
    Friend PropTable As String = "property"
    Friend cpTable As String = "cat_prop"

    Friend CatGUID As String = "catGUID"
    Friend DocGUID As String = "docGUID"
    Friend PropGUID As String = "propGUID"
    ''' <summary>
    ''' Shared result buffer: ExecCmd fills it and each lookup resets it first, so values must be
    ''' read out before the next query runs.
    ''' </summary>
    Protected d As New DataSet
    Public MustOverride ReadOnly Property Type As Base.GUID_DB
    Public MustOverride ReadOnly Property DBVersion As Version
    ''' <summary>
    ''' Called from the base constructor; an override must create conn, cmd and Adapt and open the
    ''' connection, since the query methods use them without checking for Nothing.
    ''' </summary>
    Protected MustOverride Sub Connect()
    Public MustOverride Function GetCatGUID(ByVal branch As String, ByVal lang As Integer) As String
    Public MustOverride Function SetCategory(ByVal GUIDProps() As String, ByVal Branch As String, ByVal Lang As Language, ByVal aGuid As String, ByVal Version As Integer) As Integer
    Public MustOverride Function SetPart(ByVal id_cat As Integer, ByVal aGUID As String) As Integer
    Public MustOverride Function GetCharGUID(ByVal propName As String, ByVal smaptype As Integer, ByVal lang As Integer, Unitclass As Integer) As String
    Public MustOverride Function SetChar(ByVal Name As String, ByVal Lang As Language,
                                         ByVal aGUID As String, ByVal UnitCls As UNIT_CLASS,
                                         ByVal PropCls As PROP_CLASS) As Integer
    Public MustOverride Function GetPropGUID(ByVal custName As String, ByVal smap_type As PROP_CLASS) As String
    Public MustOverride Function SetProp(ByVal Name As String, ByVal smap_type As PROP_CLASS, ByVal aGUID As String) As Integer
    Public MustOverride Function GetDocGUID(ByVal path As String) As String
    Public MustOverride Function SetDoc(ByVal path As String, ByVal aGUID As String) As Integer
	Public Sub New(ByVal Serv As String, ByVal DBName As String, ByVal aUser As String, ByVal aPwd As String, Optional ByVal aPort As String = "", Optional ByVal aSID As String = "")
		Server = Serv
		Me.DBName = DBName
		PWD = aPwd
		User = aUser
		Port = aPort
		SID = aSID
        Connect()
        ' Only the version check is guarded here: on a mismatch the already open connection is
        ' disposed and the exception is rethrown to the caller.
        Try
            CheckDBVersion()
        Catch
            Dispose()
            Throw
        End Try
	End Sub
#Region "Check version"
    Public Overridable Sub CheckDBVersion()
        ' Passes when the database reports 9.0 (CurrentDBVersion) or 9.5; 9.1, for example, fails
        ' both comparisons and raises DBWrongVersionException naming 9.1.
        If CurrentDBVersion.CompareTo(DBVersion) <> 0 And DBVersion.CompareTo(New Version(9, 5)) <> 0 Then
            Throw New Base.DB.DBWrongVersionException("GUID: " & DBVersion.ToString)
        End If
    End Sub
    Public Shared ReadOnly Property CurrentDBVersion As Version
        Get
            Return New Version(9, 0)
        End Get
    End Property
#End Region
	''' <summary>
	''' Each release step has its own empty Try, so one failure does not skip the rest; the fields
	''' are then set to Nothing so a second call does nothing through the ?. operators.
	''' </summary>
	Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
        Try
            conn?.Close()
		Catch
		End Try
		Try
            conn?.Dispose()
		Catch
		End Try
		Try
            cmd?.Dispose()
		Catch
		End Try
		conn = Nothing
		Adapt = Nothing
		cmd = Nothing
	End Sub


#Region "Category"
	Public Overridable Function GetCatGUID(ByVal id_cat As Integer) As String
		Dim squery As String
        squery = String.Format("select {0} from {1} where id_cat={2} ", CatGUID, CatTable, id_cat)
        Return GetFirstRC(squery)
    End Function
	Public Overridable Function GetCatID(ByVal aGuid As String, ByVal version As Integer) As Integer
		Dim squery As String
        ' ResolveStr doubles any quotes in the GUID before it goes into the quoted literal; a row
        ' must match both the GUID and the version.
        squery = String.Format("select id_cat from {0} where {3} ='{1}' AND version={2}",
                               CatTable, ResolveStr(aGuid), version, CatGUID)
        ' When no row matches, GetFirstRC fails on the empty table and the Catch turns that into
        ' -1.
        Try
            Return GetFirstRC(squery)
		Catch
			Return -1
		End Try
	End Function
	Public Overridable Function HasCatGUID(ByVal aGuid As String) As Boolean
		Dim squery As String
        squery = String.Format("select id_cat from {0} where {2}='{1}'", CatTable, ResolveStr(aGuid), CatGUID)
        d.Reset()
		ExecCmd(squery, d)
		' A failed query leaves d without tables, which is reported as not found.
		If d.Tables.Count < 1 Then Return False
		Return (d.Tables(0).Rows.Count > 0)
	End Function
	Public Overridable Function GetCatVer(ByVal id_cat As Integer) As Integer
		Dim squery As String
		squery = String.Format("select version from {0} where id_cat={1}", CatTable, id_cat)
        d.Reset()
		ExecCmd(squery, d)
		If d.Tables.Count < 1 Then Return -1
        Return d.Tables(0).Rows(0)(0)

    End Function
#End Region

#Region "Parts"
    Public Overridable Function GetPartGUID(ByVal id_doc As Integer) As String
        Dim squery As String
        squery = String.Format("select {0} from {1} where id_doc ={2}", DocGUID, DocTable, id_doc)
        Return GetFirstRC(squery)
    End Function
    Public Overridable Function GetPartID(ByVal aGUID As String) As Integer
        Dim squery As String
        squery = String.Format("select id_doc from {1} where {2} ='{0}'", ResolveStr(aGUID), DocTable, DocGUID)
        Try
            Return GetFirstRC(squery)
        Catch
            Return -1
        End Try

    End Function
	Public Overridable Function GetPartCat(ByVal id_doc As Integer) As Integer
		Dim squery As String
		squery = String.Format("select id_cat from {1} where id_doc ={0}", id_doc, DocTable)
		Return GetFirstRC(squery)
    End Function

#End Region
#Region "Characteristics"
    Public Overridable Function GetCharGUID(ByVal id_prop As Integer) As String
        Dim squery As String
        squery = String.Format("select {1} from {2} where id_prop ={0}", id_prop, PropGUID, PropTable)
        Return GetFirstRC(squery)
    End Function
    Public Overridable Function GetCharID(ByVal aGUID As String) As Integer
        Dim squery As String
        squery = String.Format("select id_prop from {1} where {2}='{0}'", ResolveStr(aGUID), PropTable, PropGUID)
        Try
            Return GetFirstRC(squery)
        Catch
            Return -1
        End Try
    End Function
	Public Overridable Function GetCatChars(ByVal id_cat As Integer) As String()
		Dim squery As String
		' Goes through the cat_prop link table and collects the property GUIDs of every id_prop
		' assigned to the category.
		squery = String.Format("select {0} from {1} where id_prop in (select id_prop from {2} where id_cat={3})", PropGUID, PropTable, cpTable, id_cat)
		d.Reset()
		ExecCmd(squery, d)
        ' No match or a failed query gives an empty array rather than Nothing.
        If (d.Tables.Count < 1) OrElse (d.Tables(0).Rows.Count < 1) Then Return {}
        ' Rows are copied into an array so the result survives the next reset of d.
        Dim ret(d.Tables(0).Rows.Count - 1) As String
		For i As Integer = 0 To d.Tables(0).Rows.Count - 1
			ret(i) = d.Tables(0).Rows(i)(0)
		Next
		Return ret
	End Function
    ''' <summary>
    ''' Names of one property in one language; the overload below returns them for all languages.
    ''' </summary>
    Public Overridable Function GetCharNames(ByVal id_prop As Integer, ByVal id_lang As Integer) As String()
        Dim squery As String
        squery = String.Format("select name from lngprop where id_prop={0} and id_lang={1}", id_prop, id_lang)
        d.Reset()
        ExecCmd(squery, d)
        If (d.Tables.Count < 1) OrElse (d.Tables(0).Rows.Count < 1) Then Return {}
        Dim ret(d.Tables(0).Rows.Count - 1) As String
        For i As Integer = 0 To d.Tables(0).Rows.Count - 1
            ret(i) = d.Tables(0).Rows(i)(0)
        Next
        Return ret
    End Function
    Public Overridable Function GetCharNames(ByVal id_prop As Integer) As String()
        Dim squery As String
        squery = String.Format("select name from lngprop where id_prop={0}", id_prop)
        d.Reset()
        ExecCmd(squery, d)
        If (d.Tables.Count < 1) OrElse (d.Tables(0).Rows.Count < 1) Then Return {}
        Dim ret(d.Tables(0).Rows.Count - 1) As String
        For i As Integer = 0 To d.Tables(0).Rows.Count - 1
            ret(i) = d.Tables(0).Rows(i)(0)
        Next
        Return ret
    End Function

	Public Overridable Function GetCharUnitClass(ByVal id_prop As Integer) As UNIT_CLASS
		Dim squery As String
		squery = String.Format("select unitclass from lngprop where id_prop={0}", id_prop)
		' Returns -1 when the property has no lngprop row.
		Try
            Return CType(GetFirstRC(squery), UNIT_CLASS)
		Catch
			Return -1
		End Try
	End Function
#End Region

	''' <summary>
	''' Accepts 0 through 148 inclusive: 148 gives True, while 149 and -1 give False.
	''' </summary>
	Public Shared Function IsStdID(ByVal pid As Integer) As Boolean
		If pid < 0 Then Return False
		If pid > 148 Then Return False
		Return True
	End Function

	''' <summary>
	''' Points the shared adapter at the shared command with new text; a failing Fill is swallowed
	''' and reported as False, and r is left without the result.
	''' </summary>
	Protected Function ExecCmd(ByVal scmd As String, ByRef r As DataSet) As Boolean
        cmd.CommandText = scmd
        Adapt.SelectCommand = cmd
		Try
			Adapt.Fill(r)
		Catch ex As Exception
			Return False
		End Try
		Return True
	End Function
	''' <summary>
	''' For statements that return no result set, on the same command; any error becomes False.
	''' </summary>
	Public Function ExecQuery(ByVal s As String) As Boolean
		cmd.CommandText = s
		Try
			cmd.ExecuteNonQuery()
		Catch ex As Exception
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Returns the chosen cell of the first row; with no rows the indexing raises, which callers
	''' such as GetCatID catch.
	''' </summary>
	Protected Function GetFirstRC(ByVal scmd As String, Optional ByVal Column As Integer = 0) As Object
		d.Reset()
		ExecCmd(scmd, d)
		Return d.Tables(0).Rows(0)(Column)
	End Function
	''' <summary>
	''' Doubles single quotes for use inside a quoted SQL literal: a'b becomes a''b.
	''' </summary>
	Protected Overridable Function ResolveStr(ByVal s As String) As String
		Return s.Replace("'", "''")
	End Function

	''' <summary>
	''' Uses its own DataSet, so later lookups that reset d do not clear this result.
	''' </summary>
	Public Function GetTable(ByVal name As String) As DataSet
		Dim d As New DataSet
		ExecCmd("select * from " & name, d)
		Return d
    End Function

End Class
End Namespace
