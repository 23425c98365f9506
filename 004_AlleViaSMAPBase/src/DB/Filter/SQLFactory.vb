' Turns a DBFilter into a temporary table of matching document ids and returns that table's name.
' ProcessFilter first gathers document, category and project conditions into globalfilter, which
' Preparesqlselect copies into every later query. It then evaluates the value filters term by
' term. The property clauses are split by class into string, integer-interval and process queries.
' Each query inserts id_doc rows into a temporary table through Termexec. Partial tables are
' combined by INSERT…SELECT joins, unions or GROUP BY/HAVING counts. Every table created is
' recorded in temptables, and all of them except the result are dropped at the end of
' ProcessFilter.
Imports AlleVia.Common
Imports AlleVia.SMAP.Base.DB
Imports AlleVia.SMAP.Base.DB.Executive
Imports AlleVia.SMAP.Base.DB.Filter
Imports System.Runtime.CompilerServices
Imports AlleVia.Common.Streams

Namespace DB.Filter


Friend Class SQLFactory
    Implements I_SQLFactory
    ''' <summary>
    ''' Stays Nothing until ProcessFilter meets a document, category or project filter. It is never
    ''' cleared, so a second ProcessFilter call on the same instance adds its terms to those of the
    ''' first.
    ''' </summary>
    Protected globalfilter As SQLSelect
    Protected catres As Catresolver
    ''' <summary>
    ''' Names of every temporary table made while building one result, whatever method made it.
    ''' ProcessFilter drops all of them except the one it returns.
    ''' </summary>
    Private ReadOnly temptables As System.Collections.Specialized.StringCollection


    Sub New()
        catres = New Catresolver
        temptables = New System.Collections.Specialized.StringCollection
    End Sub

#Region "NEW filter"

    ''' <summary>
    ''' Evaluates an AND term and returns the name of a temp table of id_doc values. The table can
    ''' also be an empty string when the term has neither clauses nor empty properties. The clauses
    ''' are split by target table and each group is run separately. Several properties in one group
    ''' are ANDed by counting rows per document. The groups are then intersected by joining their
    ''' temp tables on id_doc.
    ''' </summary>
    Protected Function ProcessValDNFTerm(ByVal t As DNFFilterTerm) As String
        ' vyhodnoceni hodnotoveho pod-filtru uvnitr korenu
        Dim sResultTable As String
        Dim s1pn As String = ""
        Dim s2pn As String = ""
        Dim s3pe As String = ""
        Dim ivcount, isvcount, imvcount, isecount As Integer
        Dim sGrpby, sHavingClause As String
        Dim sTmp As String = ""
        Dim sCatsTable As String = ""

        Dim sqlTmp As New SQLSelect
        Dim eprops As New IDSet

        eprops.AddFrom(t.EmptyPropList)

        ' When RemoveByEmpty reports that only empty conditions remain, the term is answered with
        ' a new, empty table rather than with no table. Callers that insert from the result then
        ' still get a valid table name.
        If t.RemoveByEmpty(eprops) Then
            ' jsou tam jenom prazdne pouze jedno PV a kategorie -> musime vratit prazdno - odstranit z daneho termu
            sTmp = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
            temptables.Add(sTmp)
            Return sTmp
        End If

        ' Catresolver puts the term's categories into a temp table, which is joined as cattmp
        ' against the document's id_cat. The table is recorded so that ProcessFilter drops it.
        sCatsTable = catres.Getsqlfromlist(t.Cats)
        If sCatsTable <> "" Then
            sqlTmp.header.Add("cattmp", sCatsTable)
            sqlTmp.AddTerm("cattmp.id_cat = " & General.GetTblPrefixStr(TBLNames.documents) & ".id_cat")
            temptables.Add(sCatsTable)
        End If


        ' Documents with empty properties come back as a ready table, which becomes sTmp. Later
        ' queries either write into this same table or are joined with it.
        If t.EmptyPropList.Count > 0 Then
            sTmp = DBDoc.flt_GetEmtyDoc(eprops, t.LogOperator.ToUpper = "AND", globalfilter, sqlTmp)
            temptables.Add(sTmp)
        End If

        Dim bdeleteinvisibleprops As Boolean = False

        ' The outputs land in swapped-looking variables: s1pn gets the prop_vals clauses, s2pn the
        ' int_vals clauses and s3pe the process clauses. bdeleteinvisibleprops reports whether any
        ' clause refers to the cats_prop alias.
        CreateInnerClauseQueries(t, s1pn, s2pn, s3pe, bdeleteinvisibleprops)

        ' These counts become the HAVING count for each group. isecount is what
        ' GetUniquePropsCount gives with False, less the process and project counts.
        ivcount = t.GetUniquePropsCount(PROP_CLASS.PROP_INTEGERVAL, True)
        isvcount = t.GetUniquePropsCount(PROP_CLASS.PROCESS, True)
        imvcount = t.GetUniquePropsCount(PROP_CLASS.PROJECT, True)
        isecount = t.GetUniquePropsCount(PROP_CLASS.PROP_INTEGERVAL, False) - isvcount - imvcount


        If s2pn <> "" Then
            s2pn = "( " & s2pn & " )"
            If sTmp = "" Then
                sTmp = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(sTmp)
            End If
            ' Within a group, each property's clauses are ORed, so one row matches one property.
            ' Requiring count(id_doc) = N keeps only documents that match all N properties. For
            ' example, with N=2, a document matching both properties has 2 rows and is kept, while
            ' a document matching one has 1 row and is dropped.
            If ivcount > 1 Then
                sGrpby = String.Format("{0}.id_doc", General.GetTblPrefixStr(TBLNames.documents))
                sHavingClause = String.Format("count({0}.id_doc)={1}", General.GetTblPrefixStr(TBLNames.documents), ivcount)
            Else
                sGrpby = ""
                sHavingClause = ""
            End If

            ' The integer clauses go on a copy, so they do not also bind the string clauses below.
            Dim sqlint As New SQLSelect
            sqlint.header.AddFrom(sqlTmp)
            sqlint.AddTermFrom(sqlTmp)
            Termexec(sqlint, s2pn, TBLNames.int_vals, sTmp, sGrpby, sHavingClause)
            ' sTmp obsahuje id_doc co splnuji podminku z prvku termu

        End If
        If s1pn <> "" Then
            ' stable1tmp is where the string query writes. It is sTmp itself unless an integer
            ' result already sits in sTmp.
            Dim stable1tmp As String = sTmp
            If sTmp = "" Then
                sTmp = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(sTmp)
                stable1tmp = sTmp
            ElseIf s2pn <> "" Then
                ' The string result must narrow the integer result, so it goes to its own table
                ' and is joined below, as the link-integer result is.
                stable1tmp = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(stable1tmp)
            End If

            s1pn = "( " & s1pn & " )"
            If bdeleteinvisibleprops Then
                ' cats_prop joins whether or not categories are given: the added condition matches
                ' it to the document's own category. It joins here and not before the integer
                ' query, which counts its rows per document.
                If t.ExcludeInvisibleChars Then
                    sqlTmp.header.Add(TBLNames.cats_prop)
                End If
            End If
            If isecount > 1 Then
                sGrpby = String.Format("{0}.id_doc", General.GetTblPrefixStr(TBLNames.documents))
                sHavingClause = String.Format("count({0}.id_doc)={1}", General.GetTblPrefixStr(TBLNames.documents), isecount)
            Else
                sGrpby = ""
                sHavingClause = ""
            End If

            Termexec(sqlTmp, s1pn, TBLNames.prop_vals, stable1tmp, sGrpby, sHavingClause)
            ' sTmp obsahuje id_doc co splnuji podminku z prvku termu
            If stable1tmp <> sTmp Then
                Dim sT1 As String = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(sT1)
                Dim sqls As String = String.Format("INSERT INTO {2} SELECT tmp1.id_doc FROM {0} tmp1, {1} tmp2 WHERE tmp1.id_doc = tmp2.id_doc", sTmp, stable1tmp, sT1)
                AlleVia.SMAP.Base.DB.Executive.BaseDB.ExecQuery(sqls, Nothing)
                sTmp = sT1
            End If

        End If
        If s3pe <> "" Then
            Dim stable2tmp As String = ""

            Dim b2table As Boolean = True
            ' When no earlier table exists, sqlTmp has not been through Termexec yet, so the
            ' process query can use it directly, categories included. Otherwise a separate table
            ' is made and joined.
            If sTmp = "" Then
                b2table = False
                sTmp = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(sTmp)
            Else
                ' budeme pouzivat spojeni s jinym filtrem pres id_doc -> nutno spojovat pres tmp tabulky
                stable2tmp = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(stable2tmp)
            End If

            s3pe = "( " & s3pe & " )"
            If isvcount > 1 Then
                sGrpby = String.Format("{0}.id_doc", General.GetTblPrefixStr(TBLNames.documents))
                sHavingClause = String.Format("count({0}.id_doc)={1}", General.GetTblPrefixStr(TBLNames.documents), isvcount)
            Else
                sGrpby = ""
                sHavingClause = ""
            End If


            If b2table Then
                ' A fresh SQLSelect keeps the string clauses already added to sqlTmp out of this
                ' query. It also carries no cattmp join, only what Termexec adds from
                ' globalfilter.
                Dim sqlinl As New SQLSelect
                Termexec(sqlinl, s3pe, TBLNames.CatsMltlignPrpVal, stable2tmp, sGrpby, sHavingClause)
                ' sTmp obsahuje id_doc co splnuji podminku z prvku termu


                Dim sT3 As String = ""
                sT3 = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(sT3)
                Dim sqls As String = String.Format("INSERT INTO {2} SELECT tmp1.id_doc FROM {0} tmp1, {1} tmp2 WHERE tmp1.id_doc = tmp2.id_doc", sTmp, stable2tmp, sT3)
                AlleVia.SMAP.Base.DB.Executive.BaseDB.ExecQuery(sqls, Nothing)
                sTmp = sT3

            Else
                Termexec(sqlTmp, s3pe, TBLNames.CatsMltlignPrpVal, sTmp, sGrpby, sHavingClause)
                ' sTmp obsahuje id_doc co splnuji podminku z prvku termu
            End If


        End If
        Dim liprop As Integer = t.GetUniquePropsCount(PROP_CLASS.PROP_LINK_STRING, False)

        ' With both empty properties and link properties, sTmp holds ids from more than one
        ' source. Only ids that appear exactly twice are kept.
        If eprops.Count > 0 And liprop > 0 Then
            ' we must resolve links
            Dim strs As String = Administrative.CreateNewTempTable("id_doc integer")
            temptables.Add(strs)
            Dim sqls As String = String.Format("INSERT INTO {0} SELECT id_doc FROM {1} GROUP BY id_doc HAVING COUNT(id_doc) ={2}", strs, sTmp, 2)
            AlleVia.SMAP.Base.DB.Executive.BaseDB.ExecQuery(sqls, Nothing)
            ' Dropped here, so it leaves the list that ProcessFilter drops.
            temptables.Remove(sTmp)
            AlleVia.SMAP.Base.DB.Administrative.DropTempTable(sTmp)
            sResultTable = strs
        Else
            sResultTable = sTmp
        End If


        Return sResultTable
    End Function

    ''' <summary>
    ''' Builds three OR-joined strings, one per property class. Each holds one parenthesised group
    ''' per unique property, in which that property's clauses are ANDed. Project-class clauses are
    ''' skipped, and every class other than integer and process goes to spv. baddcatsprop is set
    ''' when a string clause gains the cats_prop condition.
    ''' </summary>
    Private Sub CreateInnerClauseQueries(ByVal T As DNFFilterTerm, ByRef spv As String, ByRef sin As String, ByRef sproc As String, ByRef baddcatsprop As Boolean)
        Dim uprops As System.Collections.Specialized.HybridDictionary = T.GetUniqueProps
        Dim prp As String
        Dim spvitem, sinitem, sprocitem As String
        baddcatsprop = False
        For Each prp In uprops.Values
            spvitem = " ("
            sinitem = " ("
            sprocitem = " ("
            For j As Integer = 0 To T.Count - 1
                If CStr(T(j).Prop) = prp Then
                    Select Case T(j).Smap_type
                        Case PROP_CLASS.PROJECT
                        Case PROP_CLASS.PROP_INTEGERVAL
                            If sin <> "" Then
                                sin &= " or "
                            End If
                            ' Each item starts as " (" (two characters), so a length above 2 means
                            ' a clause has already been added and needs an AND before the next
                            ' one.
                            If sinitem.Length > 2 Then
                                sinitem &= " AND "
                            End If
                            sinitem &= T(j).ToSQL(Me)
                        Case PROP_CLASS.PROCESS
                            If sproc <> "" Then
                                sproc &= " or "
                            End If
                            If sprocitem.Length > 2 Then
                                sprocitem &= " AND "
                            End If
                            sprocitem &= T(j).ToSQL(Me)
                        Case Else
                            If spv <> "" Then
                                spv &= " or "
                            End If
                            If spvitem.Length > 2 Then
                                spvitem &= " AND "
                            End If
                            ' The clause from ToSQL must end with its closing parenthesis. That
                            ' parenthesis is cut off and the cats_prop condition appended in its
                            ' place, and the condition's extra final ")" closes the clause again.
                            ' The condition keeps a value when cats_prop marks the property with
                            ' pflags below 2 for the document's category, or when cats_prop has no
                            ' row for that pair.
                            If T.ExcludeInvisibleChars AndAlso T(j).Smap_type < PROP_CLASS.PROP_FLTVAL Then
                                baddcatsprop = True
                                Dim spf As String = "AND ((cp.id_prop={0} AND cp.pflags<2 AND cp.id_cat = doc.id_cat) OR "
                                spf &= "(NOT EXISTS (SELECT cats_prop.id_prop FROM cats_prop WHERE cats_prop.id_prop = {0} AND doc.id_cat = cats_prop.id_cat))))"
                                spf = String.Format(spf, T(j).Prop)
                                Dim tmp As String = T(j).ToSQL(Me)
                                tmp = tmp.Substring(0, tmp.Length - 1)
                                spvitem &= tmp & spf
                            Else
                                spvitem &= T(j).ToSQL(Me)
                            End If
                    End Select
                End If
            Next
            If sinitem.Length > 2 Then
                sinitem &= ") "
                sin &= sinitem
            End If
            If spvitem.Length > 2 Then
                spvitem &= ") "
                spv &= spvitem
            End If
            If sprocitem.Length > 2 Then
                sprocitem &= ") "
                sproc &= sprocitem
            End If
        Next

        ' A clause whose ToSQL yields "" still adds " or " to the class string but leaves its item
        ' at " (". If that was the last property, the separator would trail, so it is cut here.
        If Right(sin, 4) = " or " Then
            sin = Left(sin, sin.Length - 4)
        End If
        If Right(spv, 4) = " or " Then
            spv = Left(spv, spv.Length - 4)
        End If
        If Right(sproc, 4) = " or " Then
            sproc = Left(sproc, sproc.Length - 4)
        End If
    End Sub

    ''' <summary>
    ''' Evaluates an OR term: every clause of a class is ORed into one condition, with no
    ''' per-property grouping or HAVING count. Each class query inserts into the same sTmp, so the
    ''' result is the union of the class results. Here s3pe holds integer clauses and s2pn holds
    ''' process clauses, the reverse of the DNF naming.
    ''' </summary>
    Protected Function ProcessValCNFTerm(ByVal t As CNFFilterTerm) As String
        ' vyhodnoceni hodnotoveho pod-filtru uvnitr korenu
        Dim s1pn As String = ""
        Dim s2pn As String = ""
        Dim s3pe As String = ""
        Dim sTmp, sCatsTable As String
        sTmp = ""
        sCatsTable = ""

        Dim sqlTmp As New SQLSelect
        Dim eprops As New IDSet
        eprops.AddFrom(t.EmptyPropList)


        sCatsTable = catres.Getsqlfromlist(t.Cats)
        If sCatsTable <> "" Then
            sqlTmp.header.Add("cattmp", sCatsTable)
            sqlTmp.AddTerm("cattmp.id_cat = " & General.GetTblPrefixStr(TBLNames.documents) & ".id_cat")
            temptables.Add(sCatsTable)
        End If

        If t.EmptyPropList.Count > 0 Then
            sTmp = DBDoc.flt_GetEmtyDoc(eprops, t.LogOperator.ToUpper = "AND", globalfilter, sqlTmp)
            temptables.Add(sTmp)
        End If

        Dim bdeleteinvisibleprops As Boolean = False

        For j As Integer = 0 To t.Count - 1
            Select Case t(j).Smap_type
                Case PROP_CLASS.PROJECT
                Case PROP_CLASS.PROP_INTEGERVAL
                    If s3pe <> "" Then
                        s3pe &= " or "
                    End If
                    s3pe &= t(j).ToSQL(Me)
                Case PROP_CLASS.PROCESS
                    If s2pn <> "" Then
                        s2pn &= " or "
                    End If
                    s2pn &= t(j).ToSQL(Me)
                Case Else
                    If s1pn <> "" Then
                        s1pn &= " or "
                    End If
                    ' The same cats_prop rewrite as in CreateInnerClauseQueries. It requires the
                    ' clause text to end with ")".
                    If t.ExcludeInvisibleChars AndAlso t(j).Smap_type < PROP_CLASS.PROP_FLTVAL Then
                        bdeleteinvisibleprops = True
                        Dim spf As String = "AND ((cp.id_prop={0} AND cp.pflags<2 AND cp.id_cat = doc.id_cat) OR "
                        spf &= "(NOT EXISTS (SELECT cats_prop.id_prop FROM cats_prop WHERE cats_prop.id_prop = {0} AND doc.id_cat = cats_prop.id_cat))))"
                        spf = String.Format(spf, t(j).Prop)
                        Dim tmp As String = t(j).ToSQL(Me)
                        tmp = tmp.Substring(0, tmp.Length - 1)
                        s1pn &= tmp & spf
                    Else
                        s1pn &= t(j).ToSQL(Me)
                    End If
            End Select


        Next

        ' cats_prop is added before the integer copy is taken below, so the integer query also
        ' lists it.
        If bdeleteinvisibleprops AndAlso t.ExcludeInvisibleChars Then
            sqlTmp.header.Add(TBLNames.cats_prop)
        End If

        If s3pe <> "" Then
            s3pe = "( " & s3pe & " )"
            If sTmp = "" Then
                sTmp = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(sTmp)
            End If
            ' The integer clauses go on a copy, so they do not also bind the string clauses below.
            Dim sqlint As New SQLSelect
            sqlint.header.AddFrom(sqlTmp)
            sqlint.AddTermFrom(sqlTmp)
            Termexec(sqlint, s3pe, TBLNames.int_vals, sTmp)
        End If

        ' The string query writes into the same table as the integer query and the empty-property
        ' documents, which unions the results.
        If s1pn <> "" Then
            If sTmp = "" Then
                sTmp = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(sTmp)
            End If

            s1pn = "( " & s1pn & " )"
            Termexec(sqlTmp, s1pn, TBLNames.prop_vals, sTmp)
            ' sTmp obsahuje id_doc co splnuji podminku z prvku termu
        End If

        If s2pn <> "" Then
            If sTmp = "" Then
                sTmp = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
                temptables.Add(sTmp)
            Else
                ' A fresh SQLSelect keeps the terms and tables that earlier Termexec calls added
                ' to sqlTmp out of this query. The categories are put back.
                sqlTmp = New SQLSelect
                If sCatsTable <> "" Then
                    sqlTmp.header.Add("cattmp", sCatsTable)
                    sqlTmp.AddTerm("cattmp.id_cat = " & General.GetTblPrefixStr(TBLNames.documents) & ".id_cat")
                End If
            End If


            s2pn = "( " & s2pn & " )"
            Termexec(sqlTmp, s2pn, TBLNames.CatsMltlignPrpVal, sTmp)
            ' sTmp obsahuje id_doc co splnuji podminku z prvku termu
        End If

        Return sTmp
    End Function

    ''' <summary>
    ''' Drops C_EMPTY clauses and then evaluates the term as AND or OR. Only the exact strings "AND"
    ''' and "OR" match; any other operator leaves s unset, so Nothing is returned.
    ''' </summary>
    Protected Function Processvalterm(ByVal t As FilterTerm) As String
        Dim s As String

        ' Removal runs from the last index down, so removing an item does not shift the indices
        ' still to be visited.
        For i As Integer = t.Count - 1 To 0 Step -1
            If t(i).Comparator = Comparation.C_EMPTY Then
                t.Remove(t(i))
            End If
        Next

        If t.LogOperator = "AND" Then
            s = ProcessValDNFTerm(t)
        ElseIf t.LogOperator = "OR" Then
            s = ProcessValCNFTerm(t)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Unions the AND terms of a value filter. A null or empty filter gives "", and a single term
    ''' returns its own table without copying.
    ''' </summary>
    Protected Function Processvaldnffilter(ByVal f As DNFFilter) As String
        Dim s As String
        If f Is Nothing OrElse f.Count = 0 Then
            s = ""
        Else
            Dim s0 As String
            Dim s1 As String
            Dim s2 As String
            ' The first term's table collects the rows of all the others, so it ends up holding
            ' duplicates.
            s0 = ProcessValDNFTerm(f(0))
            If f.Count > 1 Then
                For i As Integer = 1 To f.Count - 1
                    s2 = ProcessValDNFTerm(f(i))
                    If s2 <> "" Then
                        Dim sqls As String = String.Format(" insert into {0} select id_doc from {1}", s0, s2)
                        AlleVia.SMAP.Base.DB.Executive.BaseDB.ExecQuery(sqls, Nothing)
                    End If
                Next
            Else
                s = s0
                Return s
            End If
            ' Copies the collected ids with DISTINCT into a new table, so each document appears
            ' once in the union.
            s1 = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
            temptables.Add(s1)
            Dim sqlu As String = String.Format(" insert into {0} select distinct id_doc from {1} ", s1, s0)
            AlleVia.SMAP.Base.DB.Executive.BaseDB.ExecQuery(sqlu, Nothing)
            s = s1
        End If

        Return s
    End Function

    ''' <summary>
    ''' Combines the value DNF filter and the simple value term. If only one exists, that one's
    ''' table is returned. If both exist, they are intersected. If neither exists, "" is returned.
    ''' </summary>
    Protected Function ProcessAllValFilters(ByVal df As DBFilter) As String
        Dim s As String

        ' And binds tighter than OrElse, so the simple term counts as absent when it is Nothing,
        ' or when it has neither clauses nor empty properties.
        If (df.ValFilter Is Nothing OrElse df.ValFilter.Count = 0) And (df.SimpleValTerm Is Nothing OrElse df.SimpleValTerm.Count = 0 And df.SimpleValTerm.EmptyPropList.Count = 0) Then
            s = ""
        Else
            Dim s0 As String = ""
            Dim s1 As String = ""
            Dim s2 As String = ""

            s0 = Processvaldnffilter(df.ValFilter)
            If Not df.SimpleValTerm Is Nothing Then
                s2 = Processvalterm(df.SimpleValTerm)
            End If

            If s2 <> "" Then
                If s0 = "" Then
                    Return s2
                Else
                    Dim sqls As String = String.Format(" insert into {0} select distinct id_doc from {1}", s0, s2)
                    AlleVia.SMAP.Base.DB.Executive.BaseDB.ExecQuery(sqls, Nothing)
                End If
                s1 = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable(" id_doc integer ")
                temptables.Add(s1)
                ' Intersection by counting: for example, s0 {1,2,3} plus distinct s2 {2,3,4} gives
                ' 1,2,3,2,3,4, and count = 2 keeps {2,3}. This relies on s0 holding each id once.
                Dim sqlu As String = String.Format(" insert into {0} select id_doc from {1} group by id_doc having count(id_doc)=2", s1, s0)
                AlleVia.SMAP.Base.DB.Executive.BaseDB.ExecQuery(sqlu, Nothing)
            ElseIf s0 <> "" Then
                s1 = s0
            End If
            Return s1
        End If
        Return s
    End Function

    ''' <summary>
    ''' Used when no value filter applies. It materialises the documents that satisfy globalfilter
    ''' alone.
    ''' </summary>
    Private Function Processdoccatfilter(ByVal df As DBFilter) As String


        Dim sqldc As New SQLSelect
        Preparesqlselect(sqldc)

        ' An empty header means globalfilter added no tables, so there is nothing to restrict and
        ' "" is returned.
        If sqldc.header.Count = 0 Then
            Return ""
        End If

        sqldc.header.Add(TBLNames.documents)
        If df.DocFilter.LangFilter Then
            sqldc.header.Add(TBLNames.lngdoc)
        End If
        sqldc.sel = "distinct " & General.GetTblPrefixStr(TBLNames.documents) & ".id_doc"
        Dim sdc As String = AlleVia.SMAP.Base.DB.Administrative.CreateNewTempTable("id_doc integer")
        temptables.Add(sdc)
        Dim sqls As String = String.Format("insert into {0} {1}", sdc, sqldc.ToString)

        ' A failed insert also gives "", so the caller sees the same result as for no filter.
        If AlleVia.SMAP.Base.DB.Executive.BaseDB.ExecQuery(sqls, Nothing) Then
            Return sdc
        Else
            Return ""
        End If

    End Function
#End Region

    Friend Function Processdnfterm(ByVal t As DNFFilterTerm) As String

        ' Document and category terms are plain WHERE fragments, so no temp table is needed.
        Return Basictermsql(t)
    End Function

    ''' <summary>
    ''' Joins the term fragments with the filter's operator and wraps them in parentheses. s starts
    ''' as Nothing, and &amp;= treats that as an empty string, so an empty filter returns Nothing.
    ''' </summary>
    Protected Function Processdnffilter(ByVal f As DNFFilter) As String
        Dim s As String
        s = Nothing

        For i As Integer = 0 To f.Count - 1
            s &= Processdnfterm(f(i))
            If i < f.Count - 1 Then
                s &= " " & f.LogOperator & " "
            End If
        Next
        If s <> "" Then
            s = "( " & s & " )"
        End If
        Return s
    End Function

    ''' <summary>
    ''' Joins each clause's ToSQL output with oper, which defaults to the term's own operator. For
    ''' example, clauses a and b with AND give "( a AND b )". A term with no clauses gives "".
    ''' </summary>
    Private Function Basictermsql(ByVal t As FilterTerm, Optional ByVal oper As String = "") As String
        Dim s As String
        If oper = "" Then
            oper = t.LogOperator
        End If
        s = ""
        For i As Integer = 0 To t.Count - 1
            s &= t(i).ToSQL(Me)
            If i < t.Count - 1 Then
                s &= " " & oper & " "
            End If
        Next
        If s <> "" Then
            s = "( " & s & " )"
        End If
        Return s
    End Function

    ''' <summary>
    ''' Builds an IN list over the project-document table; for example, {3,5} gives "(
    ''' &lt;prefix&gt;.id_proj in ( 3, 5 ))". A set of 10 or more ids throws.
    ''' </summary>
    Private Function ProcessProjectFilter(ByVal pf As IDSet) As String
        If pf.Count < 10 Then
            Dim s As String
            s = "( " & General.GetTblPrefixStr(TBLNames.ProjectsDoc) & ".id_proj in ( "
            Dim i As Integer = 0
            ' i counts the ids written, so no comma follows the last one.
            For Each j As Integer In pf
                s &= j.ToString
                If i < pf.Count - 1 Then
                    s &= ", "
                End If
                i += 1
            Next
            s &= " ))"
            Return s
        Else
            Throw New Exception("filtr pro vic jak 10 projektu neni zatim podporovan, yeah thas it")
        End If
    End Function

    ''' <summary>
    ''' globalfilter has to be complete before the value filters run, because Preparesqlselect and
    ''' flt_GetEmtyDoc read it. The returned name is a temp table of matching id_doc values, or ""
    ''' when no filter produced one.
    ''' </summary>
    Public Function ProcessFilter(ByVal f As DBFilter) As String

        If f.DocFilter.Count > 0 Then
            If globalfilter Is Nothing Then
                globalfilter = New SQLSelect
            End If
            globalfilter.AddTerm(Processdnffilter(f.DocFilter))
            globalfilter.header.Add(TBLNames.documents)
            If f.DocFilter.LangFilter Then
                globalfilter.header.Add(TBLNames.lngdoc)
            End If
        End If

        If f.CatFilter.Count > 0 Then
            If globalfilter Is Nothing Then
                globalfilter = New SQLSelect
            End If
            globalfilter.AddTerm(Processdnffilter(f.CatFilter))
            globalfilter.header.Add(TBLNames.categories)
        End If

        If f.ProjectIDList.Count > 0 Then
            If globalfilter Is Nothing Then
                globalfilter = New SQLSelect
            End If
            globalfilter.AddTerm(ProcessProjectFilter(f.ProjectIDList))
            globalfilter.header.Add(TBLNames.ProjectsDoc)
            globalfilter.header.Add(TBLNames.documents)
        End If


        Dim sflt As String = ""

        ' The value filters already carry globalfilter through Preparesqlselect, so the plain
        ' document/category query is needed only when they give nothing.
        sflt = ProcessAllValFilters(f)
        If sflt = "" Then
            sflt = Processdoccatfilter(f)
        End If

        ' Every table built for this result is dropped except the returned one, whichever method
        ' created it.
        Dim iter As System.Collections.Specialized.StringEnumerator = temptables.GetEnumerator
        Dim s As String
        While iter.MoveNext
            s = iter.Current
            If s <> sflt Then
                AlleVia.SMAP.Base.DB.Administrative.DropTempTable(s)
            End If
        End While
        Return sflt
    End Function

    ''' <summary>
    ''' Chooses the SQL builder by property class: descriptive, path and SMAP classes query
    ''' prop_vals through Smaptosql, while standard classes use Stdtosql. Integer, process and
    ''' project classes have their own tables. An unlisted class gives "", which the callers treat
    ''' as no clause.
    ''' </summary>
    Public Function ClauseToStr(ByVal id As Integer, ByVal q As FilterClause) As String Implements I_SQLFactory.ClauseToStr
        Select Case q.Smap_type
            Case Streams.PROP_CLASS.PROP_DESCR, Streams.PROP_CLASS.PROP_PATH, Streams.PROP_CLASS.SMAP, Streams.PROP_CLASS.SMAPVAR
                Return Smaptosql(id, q)
            Case Streams.PROP_CLASS.STANDARD, Streams.PROP_CLASS.CAD, Streams.PROP_CLASS.CUSTOM, Streams.PROP_CLASS.VIRTUAL
                Return Stdtosql(id, q)
            Case Streams.PROP_CLASS.PROP_INTEGERVAL
                Return Inttosql(id, q)
            Case Streams.PROP_CLASS.PROCESS
                Return Proctosql(id, q)
            Case Streams.PROP_CLASS.PROJECT
                Return Projtosql(id, q)
            Case Else
                Return ""
        End Select

    End Function


    ''' <summary>
    ''' Looks up the nearest stored numval of the property beyond val, restricted by globalfilter.
    ''' DBProp.GetfirstValue reads the value from the ordered query.
    ''' </summary>
    Public Function GetfirstValue(ByVal id_prop As Integer, ByVal val As Double, ByVal oper As Comparation) As Double Implements I_SQLFactory.GetfirstValue

        Dim sqls As New SQLSelect
        Preparesqlselect(sqls)

        sqls.header.Add(TBLNames.prop_vals)
        sqls.sel = String.Format("distinct {0}.numval", General.GetTblPrefixStr(TBLNames.prop_vals))
        Dim sval As String
        sval = Utils.Double2Str(val)

        sqls.AddTerm(String.Format("( {0}.id_prop = {1} and {0}.numval {2} {3} )", General.GetTblPrefixStr(TBLNames.prop_vals), id_prop, FilterClause.ComparToStr(oper), sval))
        Dim by As String
        by = String.Format("{0}.numval", General.GetTblPrefixStr(TBLNames.prop_vals))
        ' The less-than comparators sort descending, so the first row is the largest qualifying
        ' value. The others sort ascending, giving the smallest. For example, if the comparison
        ' keeps 2 and 5 out of 2, 5, 9, descending order puts 5 first.
        If oper = Comparation.C_FIRST_LESS Or oper = Comparation.C_FIRST_LESS_OR_EQUAL Then
            by &= " desc "
        Else
            by &= " asc "
        End If

        sqls.order = by
        Return DBProp.GetfirstValue(sqls.ToString)
    End Function

    ''' <summary>
    ''' Builds one condition on the project value table. The FIRST comparators become an equality
    ''' with the nearest value found once and stored in q.FirstVal. Other comparators compare strval
    ''' as text or numval as a number, depending on the unit class.
    ''' </summary>
    Public Function Projtosql(ByVal id As Integer, ByVal q As FilterClause) As String
        Dim s As String
        Dim sql As String
        Select Case q.Comparator
            Case Comparation.C_LIKE, Comparation.C_CONTAINS
                If q.Comparator = Comparation.C_CONTAINS Then
                    sql = FilterClause.ContainsToSQL(q.Value)
                Else
                    sql = FilterClause.LikeToSQL(q.Value)
                End If
                sql = AlleVia.SMAP.Base.DB.Executive.BaseDB.ResolveStr(sql, True)
                s = String.Format("( {0}.id_prop = {1} and {0}.strval like '{2}' )", General.GetTblPrefixStr(TBLNames.Projects), id, sql)


            Case Comparation.C_FIRST_LESS, Comparation.C_FIRST_LESS_OR_EQUAL, Comparation.C_FIRST_GREATER, Comparation.C_FIRST_GREATER_OR_EQUAL

                ' -1000 in FirstVal means no value has been looked up yet. After a successful
                ' lookup it is replaced, so later ToSQL calls on the same clause skip the query.
                ' If the lookup fails, the clause becomes "".
                If q.FirstVal = -1000 Then
                    Try
                        q.FirstVal = GetfirstValue(id, CType(q.Value, Double), q.Comparator)
                    Catch ex As Exception
                        Return ""
                    End Try

                End If
                sql = GeneralBase.DblToStr(q.FirstVal)
                s = String.Format("( {0}.id_prop = {1} and {0}.numval = {2} )", General.GetTblPrefixStr(TBLNames.Projects), id, sql)
            Case Comparation.C_EMPTY
                s = ""
            Case Else
                Dim i As Integer = DBProp.GetPropUnitClass(id)

                ' These four unit classes compare strval as text. BaseDB.DBUnicodeStr(3) is
                ' concatenated into the format string before String.Format runs, so it must
                ' contain slot {3}.
                If i = -1 OrElse i = 0 OrElse i = 1 OrElse i = 127 Then
                    s = String.Format("( {0}.id_prop = {1} and {0}.strval {2} " & BaseDB.DBUnicodeStr(3) & " )", General.GetTblPrefixStr(TBLNames.Projects), id, FilterClause.ComparToStr(q.Comparator), AlleVia.SMAP.Base.DB.Executive.BaseDB.ResolveStr(CStr(q.Value)))
                Else
                    s = String.Format("( {0}.id_prop = {1} and {0}.numval {2} {3} )", General.GetTblPrefixStr(TBLNames.Projects), id, FilterClause.ComparToStr(q.Comparator), GeneralBase.DblToStr(CType(q.Value, Double)))
                End If
        End Select
        Return s
    End Function

    ''' <summary>
    ''' Same scheme as Projtosql, on the process value table.
    ''' </summary>
    Public Function Proctosql(ByVal id As Integer, ByVal q As FilterClause) As String
        Dim s As String
        Dim sql As String
        Select Case q.Comparator
            Case Comparation.C_LIKE, Comparation.C_CONTAINS
                If q.Comparator = Comparation.C_CONTAINS Then
                    sql = FilterClause.ContainsToSQL(q.Value)
                Else
                    sql = FilterClause.LikeToSQL(q.Value)
                End If
                sql = AlleVia.SMAP.Base.DB.Executive.BaseDB.ResolveStr(sql, True)
                s = String.Format("( {0}.id_prop = {1} and {0}.strval like '{2}' )", General.GetTblPrefixStr(TBLNames.CatsMltlignPrpVal), id, sql)

            Case Comparation.C_FIRST_LESS, Comparation.C_FIRST_LESS_OR_EQUAL, Comparation.C_FIRST_GREATER, Comparation.C_FIRST_GREATER_OR_EQUAL

                If q.FirstVal = -1000 Then
                    Try
                        q.FirstVal = GetfirstValue(id, CType(q.Value, Double), q.Comparator)
                    Catch ex As Exception
                        Return ""
                    End Try

                End If
                sql = GeneralBase.DblToStr(q.FirstVal)
                s = String.Format("( {0}.id_prop = {1} and {0}.numval = {2} )", General.GetTblPrefixStr(TBLNames.CatsMltlignPrpVal), id, sql)
            Case Comparation.C_EMPTY
                s = ""
            Case Else

                Dim i As UNIT_CLASS = DBProp.GetPropUnitClass(id)

                If i = -1 OrElse i = 0 OrElse i = 1 OrElse i = 127 Then
                    s = String.Format("( {0}.id_prop = {1} and {0}.strval {2} " & BaseDB.DBUnicodeStr(3) & " )", General.GetTblPrefixStr(TBLNames.CatsMltlignPrpVal), id, FilterClause.ComparToStr(q.Comparator), AlleVia.SMAP.Base.DB.Executive.BaseDB.ResolveStr(CStr(q.Value)))
                ElseIf i = Streams.UNIT_CLASS.DocNumProcess Then
                    s = String.Format("( {0}.id_prop = {1} and {0}.numval {2} {3} and {0}.numval > 0 )", General.GetTblPrefixStr(TBLNames.CatsMltlignPrpVal), id, FilterClause.ComparToStr(q.Comparator), GeneralBase.DblToStr(CType(q.Value, Double)))
                Else
                    s = String.Format("( {0}.id_prop = {1} and {0}.numval {2} {3} )", General.GetTblPrefixStr(TBLNames.CatsMltlignPrpVal), id, FilterClause.ComparToStr(q.Comparator), GeneralBase.DblToStr(CType(q.Value, Double)))
                End If
        End Select
        Return s
    End Function

    ''' <summary>
    ''' Same scheme as Projtosql, on prop_vals. A failed nearest-value lookup differs here: it falls
    ''' back to the given value instead of dropping the clause.
    ''' </summary>
    Public Function Smaptosql(ByVal id As Integer, ByVal q As FilterClause) As String
        Dim s As String
        Dim sql As String
        Select Case q.Comparator
            Case Comparation.C_LIKE, Comparation.C_CONTAINS
                If q.Comparator = Comparation.C_CONTAINS Then
                    sql = FilterClause.ContainsToSQL(q.Value)
                Else
                    sql = FilterClause.LikeToSQL(q.Value)
                End If
                sql = AlleVia.SMAP.Base.DB.Executive.BaseDB.ResolveStr(sql, True)
                s = String.Format("( {0}.id_prop = {1} and {0}.strval like '{2}' )", General.GetTblPrefixStr(TBLNames.prop_vals), id, sql)

            Case Comparation.C_FIRST_LESS, Comparation.C_FIRST_LESS_OR_EQUAL, Comparation.C_FIRST_GREATER, Comparation.C_FIRST_GREATER_OR_EQUAL

                If q.FirstVal = -1000 Then
                    Try
                        q.FirstVal = GetfirstValue(id, CType(q.Value, Double), q.Comparator)
                    Catch ex As Exception
                        q.FirstVal = CType(q.Value, Double)
                    End Try

                End If
                sql = GeneralBase.DblToStr(q.FirstVal)
                s = String.Format("( {0}.id_prop = {1} and {0}.numval = {2} )", General.GetTblPrefixStr(TBLNames.prop_vals), id, sql)
            Case Comparation.C_EMPTY
                s = ""
            Case Else

                Dim i As Integer = DBProp.GetPropUnitClass(id)

                If i = -1 OrElse i = 0 OrElse i = 1 OrElse i = 127 Then
                    s = String.Format("( {0}.id_prop = {1} and {0}.strval {2} " & BaseDB.DBUnicodeStr(3) & " )", General.GetTblPrefixStr(TBLNames.prop_vals), id, FilterClause.ComparToStr(q.Comparator), AlleVia.SMAP.Base.DB.Executive.BaseDB.ResolveStr(CStr(q.Value)))
                Else
                    s = String.Format("( {0}.id_prop = {1} and {0}.numval {2} {3} )", General.GetTblPrefixStr(TBLNames.prop_vals), id, FilterClause.ComparToStr(q.Comparator), GeneralBase.DblToStr(CType(q.Value, Double)))
                End If
        End Select
        Return s
    End Function


    ''' <summary>
    ''' Integer values are stored as ranges minval..maxval. Only equality and inequality are
    ''' supported; any other comparator gives "".
    ''' </summary>
    Public Function Inttosql(ByVal id As Integer, ByVal q As FilterClause) As String
        Dim s As String
        Dim val1 As String = GeneralBase.DblToStr(CType(q.Value, Double))

        Select Case q.Comparator
            Case Comparation.C_EQUAL
                ' Equal means the value lies inside the range, for example 5 matches 3..7. Unequal
                ' means the range lies wholly above or below it, for example 6..9 for 5. A range
                ' that merely touches 5, such as 5..8, matches neither.
                s = String.Format(" ( {0}.id_prop = {1} ", General.GetTblPrefixStr(TBLNames.int_vals), id) & String.Format(" and ( {0}.minval <= {1} and {0}.maxval >= {1} )", General.GetTblPrefixStr(TBLNames.int_vals), val1) & " ) "
            Case Comparation.C_UNEQUAL
                s = String.Format(" ( {0}.id_prop = {1} ", General.GetTblPrefixStr(TBLNames.int_vals), id) & String.Format(" and (( {0}.minval > {1} and {0}.maxval > {1}) or ({0}.minval < {1} and {0}.maxval < {1}))", General.GetTblPrefixStr(TBLNames.int_vals), val1) & " ) "
            Case Else
                s = ""
        End Select

        Return s
    End Function

    ''' <summary>
    ''' Standard properties compare prop_vals.strval as text. The FIRST comparators are unsupported
    ''' and yield "", which CreateInnerClauseQueries then leaves out.
    ''' </summary>
    Public Function Stdtosql(ByVal id As Integer, ByVal q As FilterClause) As String
        Dim s As String
        Dim sql As String
        Select Case q.Comparator
            Case Comparation.C_LIKE, Comparation.C_CONTAINS
                If q.Comparator = Comparation.C_CONTAINS Then
                    sql = FilterClause.ContainsToSQL(q.Value)
                Else
                    sql = FilterClause.LikeToSQL(q.Value)
                End If
                Dim esc As String = ""
                ' On MSSQL and Oracle, a pattern that contains "[%]" or "[_]" gets an escape '\'
                ' clause appended. On other database types, or without those sequences, esc stays
                ' "".
                If Administrative.DBInfo.Typ = AlleVia.SMAP.Base.DB.Executive.DBType.MSSQL OrElse Administrative.DBInfo.Typ = AlleVia.SMAP.Base.DB.Executive.DBType.Oracle Then
                    If sql.Contains("[%]") OrElse sql.Contains("[_]") Then
                        esc = "escape '\' "
                    End If
                End If

                sql = AlleVia.SMAP.Base.DB.Executive.BaseDB.ResolveStr(sql, True)
                s = String.Format("( {0}.id_prop = {1} and {0}.strval like " & BaseDB.DBUnicodeStr(2) & " {3} )", General.GetTblPrefixStr(TBLNames.prop_vals), id, sql, esc)

            Case Comparation.C_FIRST_LESS, Comparation.C_FIRST_LESS_OR_EQUAL, Comparation.C_FIRST_GREATER, Comparation.C_FIRST_GREATER_OR_EQUAL
                s = ""
            Case Comparation.C_EMPTY
                s = ""
            Case Else
                s = String.Format("( {0}.id_prop = {1} and {0}.strval {2} " & BaseDB.DBUnicodeStr(3) & " )", General.GetTblPrefixStr(TBLNames.prop_vals), id, FilterClause.ComparToStr(q.Comparator), AlleVia.SMAP.Base.DB.Executive.BaseDB.ResolveStr(CStr(q.Value)))

        End Select
        Return s
    End Function

    ''' <summary>
    ''' Copies the tables and terms of globalfilter into sql. It runs for every query built, so the
    ''' document, category and project restrictions always apply.
    ''' </summary>
    Private Sub Preparesqlselect(ByRef sql As SQLSelect)
        sql.header.AddFrom(globalfilter)
        sql.AddTermFrom(globalfilter)
    End Sub

    ''' <summary>
    ''' Completes sql with the global filter, the source table, innerquery, group and having, then
    ''' runs INSERT INTO outputtable. It changes the SQLSelect it receives, which is why callers
    ''' pass copies or fresh instances when a select must stay untouched.
    ''' </summary>
    Private Sub Termexec(ByVal sql As SQLSelect, ByVal innerquery As String, ByVal fromtable As TBLNames, ByVal outputtable As String, Optional ByVal grp As String = "", Optional ByVal hav As String = "")
        Preparesqlselect(sql)

        sql.header.Add(fromtable)
        ' A group names the document table, which must then be in the query.
        If grp <> "" Then sql.header.Add(TBLNames.documents)
        ' The id_doc column comes from the first table present in this order: documents,
        ' prop_vals, int_vals, process values. A grouped query therefore always selects
        ' documents.id_doc, which matches its GROUP BY.
        If sql.header.ContainsKey(TBLNames.documents) Then
            sql.sel = " distinct " & General.GetTblPrefixStr(TBLNames.documents) & ".id_doc"
        ElseIf sql.header.ContainsKey(TBLNames.prop_vals) Then
            sql.sel = " distinct " & General.GetTblPrefixStr(TBLNames.prop_vals) & ".id_doc"
        ElseIf sql.header.ContainsKey(TBLNames.int_vals) Then
            sql.sel = " distinct " & General.GetTblPrefixStr(TBLNames.int_vals) & ".id_doc"
        ElseIf sql.header.ContainsKey(TBLNames.CatsMltlignPrpVal) Then
            sql.sel = " distinct " & General.GetTblPrefixStr(TBLNames.CatsMltlignPrpVal) & ".id_doc"
        End If

        sql.AddTerm(innerquery)
        sql.group = grp
        sql.having = hav
        Dim sqls As String = "insert into " & outputtable & " " & sql.ToString
        AlleVia.SMAP.Base.DB.Executive.BaseDB.ExecQuery(sqls, Nothing)

    End Sub

End Class

End Namespace
