' Migrates a local GUID database from an older layout into a 9.0 or 9.5 layout, working through
' plain IDbConnection objects. The 6.0, 6.5 and 7.0 routines copy category, document and lngcat
' rows one by one. They then load old and new property data into typed guiddbDS datasets and
' renumber old property ids into the target's id space through a Hashtable. The 9.0 to 9.5
' routines instead run cross-database delete and insert-select statements. ConvertTo90 and
' ConvertTo95 choose a routine from the old version and database type, and every write goes
' through exec, which swallows errors.
Imports AlleVia.SMAP.GUIDS
Imports AlleVia.SMAP.Base.DB
Imports AlleVia.Common.Streams.Datasets

Namespace DB.Executive

Public Class guiddbtransform
    ''' <summary>
    ''' Copies a 6.0 database into an empty 9.0 target: first the id-stable tables, then properties
    ''' with remapped ids, then their category links and language names. Always returns True; a
    ''' failed insert is ignored inside exec.
    ''' </summary>
    Shared Function convert60TO90(oldcn As IDbConnection, newcn As IDbConnection, x As DBType) As Boolean
        Dim oc As IDbCommand = oldcn.CreateCommand(), nc As IDbCommand = newcn.CreateCommand(), a As IDbCommand = newcn.CreateCommand()
        ' SQL Server rejects explicit values for identity columns unless IDENTITY_INSERT is on,
        ' and allows it on only one table per session, so each table is switched off before the
        ' next one is switched on.
        If x = DBType.MSSQL Then exec("set identity_insert category on", nc)


        '------------------------------------------------------------------------
        oc.CommandText = "select * from category"
        ' Each row becomes a literal INSERT built with String.Format, so the old ids are kept and
        ' the values are embedded as text rather than passed as parameters.
        Dim dr As IDataReader = oc.ExecuteReader()
        If Not dr Is Nothing Then
            Dim s As String = "insert into category (id_cat, catguid , version) " + _
              "values ({0}, '{1}',{2} )"
            Do While dr.Read()
                exec(String.Format(s, dr("id_cat"), dr("catguid"), dr("version")), nc)
            Loop
        End If
        dr.Close()
        If x = DBType.MSSQL Then exec("set identity_insert category off", nc)
        '----------------------------------------------------------
        If x = DBType.MSSQL Then exec("set identity_insert document on", nc)
        oc.CommandText = "select * from document"
        dr = oc.ExecuteReader()
        If Not dr Is Nothing Then
            Dim s As String = "insert into document(id_doc, id_cat, docguid) " + _
                "values ( {0}, {1}, '{2}' )"
            Do While dr.Read()
                exec(String.Format(s, dr("id_doc"), dr("id_cat"), dr("docguid")), nc)
            Loop
        End If
        dr.Close()
        If x = DBType.MSSQL Then exec("set identity_insert document off", nc)
        '--------------------------------------------------------
        oc.CommandText = "select * from lngcat"
        dr = oc.ExecuteReader()
        If Not dr Is Nothing Then
            Dim s As String = "insert into lngcat(id_cat, branch, id_lang) " + _
                "values ( {0}, " + BaseDB.DBUnicodeStr(1, x) + ", '{2}' )"
            Do While dr.Read()
                exec(String.Format(s, dr("id_cat"), BaseDB.ResolveStr(dr("branch")), dr("id_lang")), nc)
            Loop
        End If
        dr.Close()
        ' The adapters are held as Object and called late-bound, because Fill(DataSet, String) is
        ' not part of the IDbDataAdapter interface.
        Dim oldadapter As Object = getadapt(x), newadapter As Object = getadapt(x)
        Dim ds As New guiddbDS, ds2 As New guiddbDS

        ' The adapter keeps a reference to oc itself, so changing oc.CommandText before each Fill
        ' makes that Fill read a different table into the dataset.
        oldadapter.selectcommand = oc
        oc.CommandText = "select * from property"
        oldadapter.fill(ds, "property")
        oc.CommandText = "select * from cat_prop"
        oldadapter.fill(ds, "cat_prop")
        oc.CommandText = "select * from lngprop"
        oldadapter.fill(ds, "lngprop")
        ' These fills have to run before the later exec calls, because exec overwrites
        ' nc.CommandText on the same command object.
        newadapter.selectcommand = nc
        nc.CommandText = "select * from property"
        newadapter.fill(ds2, "property")
        nc.CommandText = "SELECT * FROM lngProp"
        newadapter.Fill(ds2, "lngProp")

        Dim hash As New System.Collections.Hashtable
        Dim insprop As String = "insert into property (id_prop, propguid) values({0}, '{1}' )"
        Dim selmax As String = "select max(id_prop) from property "
        Dim inscatprop As String = "insert into cat_prop (id_cat, id_prop) " + vbTab + vbTab + vbTab + _
                                "values({0}, {1})"
        Dim inslngprop As String = "insert into lngprop (name, id_lang, id_prop, smap_type, unitclass) "
        inslngprop &= "values ( " + BaseDB.DBUnicodeStr(0, x) + " , {1}, {2}, {3}, {4})"

        Dim id As Integer
        nc.CommandText = selmax
        ' The next free id is max(id_prop)+1. On an empty table max returns DBNull, the conversion
        ' to Integer throws and is caught, so id stays 0 and numbering starts at 1.
        Try
            id = nc.ExecuteScalar
        Catch ex As Exception

        End Try
        id += 1

        If x = DBType.MSSQL Then exec("set identity_insert property on", nc)

        Dim csc As New OldStreamSet
        ' The GUID conversion table is read from OldStreamData.xml in the application's startup
        ' folder. A missing file throws here and is not caught.
        csc.ReadXml(FileServer.BuildPath(System.Windows.Forms.Application.StartupPath, "OldStreamData.xml"))

        For Each p As guiddbDS._propertyRow In ds._property
            Dim g As String = p.propguid
            Try
                ' The lookup uses the lowercased GUID. When no row matches, reading guidNew from
                ' Nothing throws, and the catch leaves g as the original GUID.
                g = csc.CharGuidConv.FindByguidOld(g.ToLower).guidNew
            Catch ex As Exception

            End Try
            ' Properties are matched by GUID, not id. Example: if the target's max id is 41 and
            ' old property 7 has no match, 7 maps to 42 and is inserted; if old property 8 matches
            ' target property 15, 8 maps to 15 and nothing is inserted.
            Dim pr As guiddbDS._propertyRow = ds2._property.FindBypropguid(g)
            If Not pr Is Nothing Then
                ' Hashtable.Add throws on a repeated key, so each old id_prop must occur only once
                ' in ds._property.
                hash.Add(p.id_prop, pr.id_prop)
            Else
                hash.Add(p.id_prop, id)
                exec(String.Format(insprop, id, g), nc)
                id += 1
            End If
        Next
        If x = DBType.MSSQL Then exec("set identity_insert property off", nc)
        For Each cp As guiddbDS.cat_propRow In ds.cat_prop
            ' Each old link is rewritten with the mapped id, so with the example above a cat_prop
            ' row (3, 7) is written as (3, 42).
            exec(String.Format(inscatprop, cp.id_cat, hash(cp.id_prop)), nc)
        Next

        For Each lp As guiddbDS.lngPropRow In ds.lngProp
            Dim i As Integer = hash(lp.id_prop)
            ' Mapped ids for which GuidDBClient.IsStdID returns True get no lngprop rows from this
            ' copy.
            If Not AlleVia.SMAP.GUIDS.GuidDBClient.IsStdID(i) Then
                If ds2.lngProp.Select("Name='" + lp.Name.Replace("'", "''") + "' AND id_lang=" + CStr(lp.id_lang) + _
                            " AND Smap_type=" + CStr(lp.smap_type) + " AND UnitClass=" + CStr(lp.unitclass) _
                                ).Length = 0 Then
                    exec(String.Format(inslngprop, _
                                       BaseDB.ResolveStr(lp.Name), _
                                       lp.id_lang, i, _
                                       lp.smap_type, lp.unitclass), nc)
                    ' Adding the row to ds2 makes a later old row with the same name, language,
                    ' type and unit class count as a duplicate and be skipped.
                    ds2.lngProp.AddlngPropRow(lp.Name, i, lp.id_lang, lp.smap_type, lp.unitclass)
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Handles 6.5 by running the 7.0 routine and then copying each custom entry's name and GUID
    ''' into propguid, always with smap_type 400. If Convert70TO90 returns False, nothing else runs.
    ''' </summary>
    Shared Function convert65TO90(oldcn As IDbConnection, newcn As IDbConnection, x As DBType) As Boolean
        If Not Convert70TO90(oldcn, newcn, x) Then Return False
        Dim ocm As IDbCommand = oldcn.CreateCommand, ncm As IDbCommand = newcn.CreateCommand

        Dim dr As IDataReader
        ocm.CommandText = "select name, customguid from custom"
        dr = ocm.ExecuteReader
        If Not dr Is Nothing Then
            Dim s As String = "INSERT INTO propguid (Name, smap_type,aGUID) VALUES ( " + _
            BaseDB.DBUnicodeStr(0, x) + " , {1}, '{2}')"

            Do While dr.Read
                ' dr(0) is the name and dr(1) is customguid, in the column order of the select
                ' above.
                exec(String.Format(s, BaseDB.ResolveStr(dr(0)), 400, dr(1)), ncm)
            Loop
        End If
        dr.Dispose()
        Try
            ocm.Dispose()
            ncm.Dispose()
        Catch ex As Exception

        End Try
        Return True
    End Function

    ''' <summary>
    ''' Copies 9.0 data into 9.5 on SQL Server by running delete and insert-select statements
    ''' through oldCn alone. The three-part names require both databases to be reachable from that
    ''' connection. For any other X nothing runs and the function returns True.
    ''' </summary>
    Shared Function Convert90TO95MSSQL(ByVal oldCn As IDbConnection, ByVal newCn As IDbConnection, ByVal X As DBType) As Boolean
        Try
            If X = DBType.MSSQL Then
                Dim v90DB As String = "xCP_localGUIDdb90"
                Dim v95DB As String = "xCP_localGUIDdb95"

                Dim statements As List(Of String) = New List(Of String)
                'Clean out the existing data
                statements.Add(String.Format("delete {0}.dbo.cat_prop", v95DB))
                'add the existing data
                statements.Add(String.Format("insert into {0}.dbo.cat_prop (id_cat, id_prop) select id_cat, id_prop from {1}.dbo.cat_prop", v95DB, v90DB))
                'Clean out the existing data
                statements.Add(String.Format("SET IDENTITY_INSERT {0}.dbo.category ON", v95DB))
                ' Each target table is emptied before it is refilled, so rerunning the copy
                ' replaces data instead of duplicating it.
                statements.Add(String.Format("delete {0}.dbo.category", v95DB))
                'add the existing data
                statements.Add(String.Format("insert into {0}.dbo.category (id_cat, catguid, version) select id_cat, catguid, version from {1}.dbo.category", v95DB, v90DB))
                statements.Add(String.Format("SET IDENTITY_INSERT {0}.dbo.category OFF", v95DB))

                'Clean out the existing data
                statements.Add(String.Format("SET IDENTITY_INSERT {0}.dbo.document ON", v95DB))
                statements.Add(String.Format("delete {0}.dbo.document", v95DB))
                'add the existing data
                statements.Add(String.Format("insert into {0}.dbo.document (id_doc, id_cat, docguid) select id_doc, id_cat, docguid from {1}.dbo.document", v95DB, v90DB))
                statements.Add(String.Format("SET IDENTITY_INSERT {0}.dbo.document OFF", v95DB))

                'Clean out the existing data
                statements.Add(String.Format("SET IDENTITY_INSERT {0}.dbo.property ON", v95DB))
                statements.Add(String.Format("delete {0}.dbo.property", v95DB))
                'add the existing data
                statements.Add(String.Format("insert into {0}.dbo.property (id_prop, propguid) select id_prop, propguid from {1}.dbo.property", v95DB, v90DB))
                statements.Add(String.Format("SET IDENTITY_INSERT {0}.dbo.property OFF", v95DB))

                'Clean out the existing data
                statements.Add(String.Format("delete {0}.dbo.lngcat", v95DB))
                'add the existing data
                statements.Add(String.Format("insert into {0}.dbo.lngcat (id_cat, branch, id_lang) select id_cat, branch, id_lang from {1}.dbo.lngcat", v95DB, v90DB))


                'Clean out the existing data
                statements.Add(String.Format("delete {0}.dbo.lngprop", v95DB))
                'add the existing data
                statements.Add(String.Format("insert into {0}.dbo.lngprop (name, id_lang, id_prop, smap_type, unitclass) select name, id_lang, id_prop, smap_type, unitclass from {1}.dbo.lngprop", v95DB, v90DB))


                'Clean out the existing data
                statements.Add(String.Format("delete {0}.dbo.propguid", v95DB))
                'add the existing data 
                statements.Add(String.Format("insert into {0}.dbo.propguid (name, smap_type, aguid) select name, smap_type, aguid from {1}.dbo.propguid", v95DB, v90DB))

                ' Statements run in list order. The first failure ends the loop, the rest are
                ' skipped and the function returns False.
                For Each statement As String In statements
                    ' Each statement gets a fresh command and runs outside any transaction, so
                    ' statements that finished before a failure stay applied.
                    Dim com As IDbCommand = oldCn.CreateCommand
                    com.CommandText = statement
                    com.ExecuteNonQuery()
                Next

            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' MySQL form of the 9.0 to 9.5 copy. It uses database.table names on the single connection
    ''' given and does not need IDENTITY_INSERT, because MySQL accepts explicit values in
    ''' auto-increment columns.
    ''' </summary>
    Shared Function Convert90TO95MySQL(ByVal con As IDbConnection) As Boolean
        Try
            Dim v90DB As String = "xCP_localGUIDdb90"
            Dim v95DB As String = "xCP_localGUIDdb95"

            Dim statements As New List(Of String)

            'Clean out the existing data
            statements.Add(String.Format("delete from {0}.cat_prop", v95DB))
            'add the existing data
            statements.Add(String.Format("insert into {0}.cat_prop (id_cat, id_prop) select id_cat, id_prop from {1}.cat_prop", v95DB, v90DB))

            'Clean out the existing data
            statements.Add(String.Format("delete from {0}.category", v95DB))
            'add the existing data
            statements.Add(String.Format("insert into {0}.category (id_cat, catguid, version) select id_cat, catguid, version from {1}.category", v95DB, v90DB))


            'Clean out the existing data
            statements.Add(String.Format("delete from {0}.document", v95DB))
            'add the existing data
            statements.Add(String.Format("insert into {0}.document (id_doc, id_cat, docguid) select id_doc, id_cat, docguid from {1}.document", v95DB, v90DB))

            'Clean out the existing data
            statements.Add(String.Format("delete from {0}.property", v95DB))
            'add the existing data
            statements.Add(String.Format("insert into {0}.property (id_prop, propguid) select id_prop, propguid from {1}.property", v95DB, v90DB))

            'Clean out the existing data
            statements.Add(String.Format("delete from {0}.lngcat", v95DB))
            'add the existing data
            statements.Add(String.Format("insert into {0}.lngcat (id_cat, branch, id_lang) select id_cat, branch, id_lang from {1}.lngcat", v95DB, v90DB))


            'Clean out the existing data
            statements.Add(String.Format("delete from {0}.lngprop", v95DB))
            'add the existing data
            statements.Add(String.Format("insert into {0}.lngprop (name, id_lang, id_prop, smap_type, unitclass) select name, id_lang, id_prop, smap_type, unitclass from {1}.lngprop", v95DB, v90DB))


            'Clean out the existing data
            statements.Add(String.Format("delete from {0}.propguid", v95DB))
            'add the existing data 
            statements.Add(String.Format("insert into {0}.propguid (name, smap_type, aguid) select name, smap_type, aguid from {1}.propguid", v95DB, v90DB))

            ' As with SQL Server, an error stops the remaining statements and returns False.
            For Each statement As String In statements
                Dim com As IDbCommand = con.CreateCommand
                com.CommandText = statement
                com.ExecuteNonQuery()
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies a 7.0 database into 9.0 like convert60TO90, with one extra pass. When a newly added
    ''' property's language name already exists in the target, that property and its categories are
    ''' dropped before the links and names are written. Always returns True.
    ''' </summary>
    Shared Function Convert70TO90(ByVal oldCn As IDbConnection, ByVal newCn As IDbConnection, ByVal X As DBType) As Boolean
        Dim oc As IDbCommand = oldCn.CreateCommand(), nc As IDbCommand = newCn.CreateCommand(), a As IDbCommand = newCn.CreateCommand
        If X = DBType.MSSQL Then exec("SET IDENTITY_INSERT category ON", nc)


        '------------------------------------------------------------------------
        oc.CommandText = "SELECT * FROM category"
        Dim dr As IDataReader = oc.ExecuteReader()
        If Not dr Is Nothing Then
            Dim s As String = "INSERT INTO category (id_cat, catGUID , Version) " + _
              "VALUES ({0}, '{1}',{2} )"
            Do While dr.Read()
                exec(String.Format(s, dr("id_cat"), dr("catGUID"), dr("version")), nc)
            Loop
        End If
        dr.Close()
        If X = DBType.MSSQL Then exec("SET IDENTITY_INSERT category OFF", nc)
        '----------------------------------------------------------
        If X = DBType.MSSQL Then exec("SET IDENTITY_INSERT document ON", nc)
        oc.CommandText = "SELECT * FROM document"
        dr = oc.ExecuteReader()
        If Not dr Is Nothing Then
            Dim s As String = "INSERT INTO document(id_doc, id_cat, docGUID) " + _
                "VALUES ( {0}, {1}, '{2}' )"
            Do While dr.Read()
                exec(String.Format(s, dr("id_doc"), dr("id_cat"), dr("docGUID")), nc)
            Loop
        End If
        dr.Close()
        If X = DBType.MSSQL Then exec("SET IDENTITY_INSERT document OFF", nc)
        '--------------------------------------------------------
        oc.CommandText = "SELECT * FROM lngCat"
        dr = oc.ExecuteReader()
        If Not dr Is Nothing Then
            Dim s As String = "INSERT INTO lngCat(id_cat, branch, id_lang) " + _
                "VALUES ( {0}, " + BaseDB.DBUnicodeStr(1, X) + ", '{2}' )"
            Do While dr.Read()
                exec(String.Format(s, dr("id_cat"), BaseDB.ResolveStr(dr("branch")), dr("id_lang")), nc)
            Loop
        End If
        dr.Close()
        ' The adapter and command reuse rules are the same as in convert60TO90: the Fill calls
        ' follow the CommandText changes on the shared oc and nc.
        Dim oldadapter As Object = getadapt(X), newadapter As Object = getadapt(X)
        Dim ds As New guiddbDS, ds2 As New guiddbDS

        oldadapter.SelectCommand = oc
        oc.CommandText = "SELECT * FROM property"
        oldadapter.Fill(ds, "property")
        oc.CommandText = "SELECT * from cat_prop"
        oldadapter.Fill(ds, "cat_prop")
        oc.CommandText = "SELECT * from lngProp"
        oldadapter.Fill(ds, "lngProp")
        newadapter.SelectCommand = nc
        nc.CommandText = "SELECT * FROM property"
        newadapter.Fill(ds2, "property")
        nc.CommandText = "SELECT * FROM lngProp"
        newadapter.Fill(ds2, "lngProp")

        Dim hash As New System.Collections.Hashtable
        Dim insprop As String = "INSERT INTO property (id_prop, propGUID) VALUES({0}, '{1}' )"
        Dim selmax As String = "SELECT max(id_prop) FROM property "
        Dim inscatprop As String = "INSERT INTO cat_prop (id_cat, id_prop) " + vbTab + vbTab + vbTab + _
                                "VALUES({0}, {1})"
        Dim inslngprop As String = "INSERT INTO lngprop (Name, id_lang, id_prop, Smap_type, UnitClass) "
        inslngprop &= "VALUES ( " + BaseDB.DBUnicodeStr(0, X) + " , {1}, {2}, {3}, {4})"

        Dim id As Integer
        nc.CommandText = selmax
        Try
            id = nc.ExecuteScalar
        Catch ex As Exception

        End Try
        ' An empty or failed max query leaves id at 0, so numbering starts at 1.
        id += 1


        If X = DBType.MSSQL Then exec("SET IDENTITY_INSERT property ON", nc)

        Dim csc As New OldStreamSet
        csc.ReadXml(FileServer.BuildPath(System.Windows.Forms.Application.StartupPath, "OldStreamData.xml"))

        For Each p As guiddbDS._propertyRow In ds._property
            Dim g As String = p.propguid
            Try
                ' The lowercased old GUID is translated when the conversion table has it;
                ' otherwise the caught exception keeps the GUID unchanged.
                g = csc.CharGuidConv.FindByguidOld(g.ToLower).guidNew
            Catch ex As Exception

            End Try
            Dim pr As guiddbDS._propertyRow = ds2._property.FindBypropguid(g)
            If Not pr Is Nothing Then
                hash.Add(p.id_prop, pr.id_prop)
            Else
                hash.Add(p.id_prop, id)
                exec(String.Format(insprop, id, g), nc)
                id += 1
            End If
        Next
        If X = DBType.MSSQL Then exec("SET IDENTITY_INSERT property OFF", nc)

        For Each lp As guiddbDS.lngPropRow In ds.lngProp
            ' Indexing the Hashtable with a missing key returns Nothing, and CInt turns that into
            ' 0, so an lngProp row without a property row maps to id 0.
            Dim i As Integer = CInt(hash(lp.id_prop))
            ' -1 marks a property dropped earlier in this loop, so its remaining name rows are
            ' skipped.
            If i >= 0 Then
                If Not GuidDBClient.IsStdID(i) Then
                    ' This pass only checks against names already in the target. A match on a property
                    ' added by this run drops the property, every category linked to it, and those
                    ' categories' links.
                    If ds2.lngProp.Select("Name='" & lp.Name.Replace("'", "''") & "' AND id_lang=" & CStr(lp.id_lang) & _
                                " AND Smap_type=" & CStr(lp.smap_type) & " AND UnitClass=" & CStr(lp.unitclass) _
                                    ).Length > 0 AndAlso ds2._property.Select("id_prop=" & CStr(i)).Length = 0 Then
                        ' ds2._property was filled before any inserts, so an id missing from it
                        ' means the property was inserted by this run; only those are deleted.
                        exec("DELETE from property WHERE id_prop=" & i, nc)
                        ' Uses the old property id, because ds.cat_prop still holds the old
                        ' numbering.
                        Dim rs As DataRow() = ds.cat_prop.Select("id_prop=" & CStr(lp.id_prop))
                        For Each cp2 As guiddbDS.cat_propRow In rs
                            exec("DELETE from lngCat WHERE id_cat=" & cp2.id_cat, nc)
                            exec("DELETE from category WHERE id_cat=" & cp2.id_cat, nc)
                            Dim rs2 As DataRow() = ds.cat_prop.Select("id_cat=" & CStr(cp2.id_cat))
                            For Each cp3 As DataRow In rs2
                                ' Marks every link of the removed category as deleted, not only
                                ' the link to this property, because the category row no longer
                                ' exists in the target.
                                cp3.Delete()
                            Next
                        Next
                        ' Overwriting the mapping with -1 makes the later passes treat this
                        ' property as absent.
                        hash(lp.id_prop) = -1
                    End If
                End If
            End If
        Next
        ' AcceptChanges removes the rows marked deleted, so the loop below writes links only for
        ' categories that survived.
        ds.cat_prop.AcceptChanges()
        For Each cp As guiddbDS.cat_propRow In ds.cat_prop
            exec(String.Format(inscatprop, cp.id_cat, hash(cp.id_prop)), nc)
        Next

        For Each lp As guiddbDS.lngPropRow In ds.lngProp
            Dim i As Integer = CInt(hash(lp.id_prop))
            If i >= 0 Then
                If Not GuidDBClient.IsStdID(i) Then
                    ' This second pass checks against the target names plus the rows added below,
                    ' so duplicates inside the old data are inserted only once.
                    If ds2.lngProp.Select("Name='" & lp.Name.Replace("'", "''") & "' AND id_lang=" & CStr(lp.id_lang) & _
                                " AND Smap_type=" & CStr(lp.smap_type) & " AND UnitClass=" & CStr(lp.unitclass) _
                                    ).Length = 0 Then
                        exec(String.Format(inslngprop, _
                                           BaseDB.ResolveStr(lp.Name), _
                                           lp.id_lang, i, _
                                           lp.smap_type, lp.unitclass), nc)
                        ds2.lngProp.AddlngPropRow(lp.Name, i, lp.id_lang, lp.smap_type, lp.unitclass)
                    End If
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Chooses the 9.0 conversion by old version. 90 needs no work and returns True; any unknown
    ''' version returns False without touching either database.
    ''' </summary>
    Shared Function ConvertTo90(ByVal oldCn As IDbConnection, ByVal newCn As IDbConnection, ByVal db As DBType, ByVal oldver As Integer) As Boolean
        Select Case oldver
            Case 60
                Return convert60TO90(oldCn, newCn, db)
            Case 65
                Return convert65TO90(oldCn, newCn, db)
            Case 70
                Return Convert70TO90(oldCn, newCn, db)
            Case 90
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Chooses the 9.5 copy by database type, and only old version 90 is accepted. For MySQL only
    ''' oldCn is used.
    ''' </summary>
    Shared Function ConvertTo95(ByVal oldCn As IDbConnection, ByVal newCn As IDbConnection, ByVal db As DBType, ByVal oldver As Integer) As Boolean
        Select Case db
            Case DBType.MySQL
                Select Case oldver
                    Case 90
                        ' The result of the copy is returned.
                        Return Convert90TO95MySQL(oldCn)
                    Case Else
                        Return False
                End Select
            Case DBType.MSSQL
                Select Case oldver
                    Case 90
                        Return Convert90TO95MSSQL(oldCn, newCn, db)
                    Case Else
                        Return False
                End Select
            ' EMPTY, ACCESS, Oracle and any other type leave the Select without a Return, so the
            ' function returns the Boolean default, False.
            Case DBType.EMPTY
            Case DBType.ACCESS
            Case DBType.Oracle

        End Select
    End Function

    ''' <summary>
    ''' Runs one statement on the given command and ignores any exception, so callers cannot tell
    ''' whether the write succeeded. It also replaces c.CommandText, which matters wherever that
    ''' command is shared with an adapter.
    ''' </summary>
    Private Shared Sub exec(ByVal s As String, ByVal c As IDbCommand)
        Try
            c.CommandText = s
            c.ExecuteNonQuery()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns a new, empty data adapter of the provider type for the database. Its SelectCommand
    ''' is set afterwards by the caller.
    ''' </summary>
    Private Shared Function getadapt(ByVal typ As DBType) As IDbDataAdapter
        Select Case typ
            Case DBType.ACCESS
                Return New System.Data.OleDb.OleDbDataAdapter
            Case DBType.MSSQL
                Return New System.Data.SqlClient.SqlDataAdapter
            Case DBType.MySQL
                Return New Global.MySql.Data.MySqlClient.MySqlDataAdapter
            Case DBType.Oracle
                Return New System.Data.OracleClient.OracleDataAdapter
        End Select
        ' Any type not handled above, such as EMPTY, raises NotSupportedException with the type's
        ' name.
        Throw New System.NotSupportedException(typ.ToString)
    End Function
End Class
End Namespace
