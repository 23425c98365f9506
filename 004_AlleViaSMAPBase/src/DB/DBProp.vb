' Static entry point for property definitions and values: it checks property objects against the
' database, reads definitions, language names and document values, and writes or removes document
' values. Two shared flags let callers batch notifications. Between BeginEventRemember and
' EndEventRemember, changes to the property set only set _propChng instead of raising
' PropertySetChanged. EndEventRemember then raises the event once if any change was recorded and
' the caller asks for it. PropertySMAPAdded and PropertyProjAdded ignore this batching and fire
' immediately.
Imports AlleVia.SMAP.Base.DB.Executive
Imports AlleVia.SMAP.Base.DB
Namespace DB
    Public Class DBProp
        Public Shared Event PropertySMAPAdded(ByVal p As I_SMAPProperty)
        Public Shared Event PropertyProjAdded(ByVal p As I_PrjProperty)
        Public Shared Event PropertySetChanged()

        ''' <summary>
        ''' Records that a change happened while events were held back. It is reset only by
        ''' BeginEventRemember.
        ''' </summary>
        Private Shared _propChng As Boolean
        ''' <summary>
        ''' True outside a batch. False between BeginEventRemember and EndEventRemember.
        ''' </summary>
        Private Shared _Raiseevents As Boolean = True

        Public Class DBPropException
            Inherits System.Exception
            Public Sub New(ByVal s As String)
                ' Messages carry a prefix, e.g. "DBProp.Synchronize : ...".
                MyBase.New("DBProp." & s)
            End Sub
        End Class

        ''' <summary>
        ''' A Begin call while already batching changes nothing, so a pending change survives. There
        ''' is no nesting count, though: the first End closes the batch.
        ''' </summary>
        Public Shared Sub BeginEventRemember()
            If _Raiseevents Then
                _propChng = False
                _Raiseevents = False
            End If
        End Sub

        ''' <summary>
        ''' Passing raise = False ends the batch and silently discards a recorded change. Calling
        ''' this outside a batch does nothing.
        ''' </summary>
        Public Shared Sub EndEventRemember(ByVal raise As Boolean)
            If Not _Raiseevents Then
                _Raiseevents = True
                If _propChng And raise Then
                    RaiseEvent PropertySetChanged()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Has three outcomes. A property already DBLoaded returns Nothing without touching the
        ''' database. A loaded property is synchronized through BaseDB. A property that is not
        ''' loaded throws. Only Added and Updated count as a change to the property set; any other
        ''' result is returned without notice.
        ''' </summary>
        Public Shared Function Synchronize(ByRef P As I_Property) As SYNCHRONIZE_CMD
            If Not P.DBLoaded Then
                If P.Loaded Then
                    Dim res As SYNCHRONIZE_CMD = BaseDB.synchronizestdcustproperty(P)

                    If res = SYNCHRONIZE_CMD.Added Then
                        If _Raiseevents Then
                            RaiseEvent PropertySetChanged()
                        Else
                            _propChng = True
                        End If
                    End If
                    If res = SYNCHRONIZE_CMD.Updated Then
                        If _Raiseevents Then
                            RaiseEvent PropertySetChanged()
                        Else
                            _propChng = True
                        End If
                    End If

                    Return res
                Else
                    Throw New DBPropException("Synchronize : Input parametr P (i_property) was not initialized")
                End If
            Else
                Return SYNCHRONIZE_CMD.Nothing
            End If
        End Function
        Public Shared Function GetDefLngPArtname(ByVal id As Integer) As String
            Return BaseDB.getDefLngPartname(id)
        End Function

        ''' <summary>
        ''' Uses the same DBLoaded and Loaded checks as Synchronize. Only Added is announced,
        ''' immediately and even inside a batch; updates raise nothing.
        ''' </summary>
        Public Shared Function SynchronizeSmapProp(ByRef P As I_SMAPProperty) As SYNCHRONIZE_CMD
            If Not P.DBLoaded Then
                If P.Loaded Then
                    Dim res As SYNCHRONIZE_CMD = BaseDB.synchronizesmapproperty(P)

                    If res = SYNCHRONIZE_CMD.Added Then
                        RaiseEvent PropertySMAPAdded(P)
                    End If

                    Return res
                Else
                    Throw New DBPropException("Synchronize : Input parametr P (i_smapproperty) was not initialized")
                End If
            Else
                Return SYNCHRONIZE_CMD.Nothing
            End If
        End Function

        ''' <summary>
        ''' Mirrors SynchronizeSmapProp for project properties, announcing only Added through
        ''' PropertyProjAdded.
        ''' </summary>
        Public Shared Function SynchronizeProjProperty(ByVal P As I_PrjProperty) As SYNCHRONIZE_CMD
            If Not P.DBLoaded Then
                If P.Loaded Then
                    Dim res As SYNCHRONIZE_CMD = BaseDB.SynchronizePropProj(P)
                    If res = SYNCHRONIZE_CMD.Added Then
                        RaiseEvent PropertyProjAdded(P)
                    End If
                    Return res
                Else
                    Throw New DBPropException("Synchronize : Input parametr P (i_smapproperty) was not initialized")
                End If
            Else
                Return SYNCHRONIZE_CMD.Nothing
            End If
        End Function

        Public Shared Sub ReadAllCatsProp(ByVal PA As I_SMAPPropArray)
            ' Checks the connection before the read, as ReadAllProperties and IsPropValUnique also
            ' do.
            Administrative.TestConn()
            BaseDB.getcatsprop(PA)
        End Sub
        Public Shared Sub AddLangNames(ByVal PA As I_PropArray)
            ' Runs one fill pass per supported language, so each language's names are added in
            ' turn.
            For Each l As Common.Language In Settings.SupportedLanguages
                BaseDB.propfilllangnames(PA, l)
            Next
        End Sub
        Public Shared Sub AddPropLangNames(ByVal p As I_Property)
            BaseDB.PropFillLangNames(p)
        End Sub


        Public Shared Sub ReadAllProperties(ByVal PA As I_PropArray)
            Administrative.TestConn()
            BaseDB.getallproperties(PA)
        End Sub

        Public Shared Function ReadDocProps(ByVal idDoc As Long, ByRef PA As I_ValArray, ByVal overrideExisting As Boolean) As Boolean
            Return BaseDB.getdocvals(idDoc, PA, overrideExisting)
        End Function

        Public Shared Function ReadDocProjProps(ByVal idDoc As Long, ByVal idProj As Long, ByRef PA As I_ValArray, ByVal overrideExisting As Boolean) As Boolean
            Return BaseDB.readdocprojprops(idDoc, idProj, PA, overrideExisting)

        End Function

        ''' <summary>
        ''' For limit, reference, selection and table classes, a null or whitespace-only string
        ''' means there is no value, so nothing is stored. Values of every other class are written
        ''' as given.
        ''' </summary>
        Public Shared Sub WriteVal(ByVal id_doc As Long, ByVal PV As PropValTwin, ByVal id_cat As Integer)
            Select Case PV.SmapTyp
                Case Common.Streams.PROP_CLASS.SMAP_limit, Common.Streams.PROP_CLASS.SMAP_Ref, Common.Streams.PROP_CLASS.SMAP_sel, Common.Streams.PROP_CLASS.SMAP_table
                    If PV.strVal Is Nothing OrElse String.IsNullOrEmpty(PV.strVal.Trim) Then
                        Exit Sub
                    End If
            End Select
            BaseDB.AddValue(id_doc, PV, id_cat)

        End Sub


        ''' <summary>
        ''' For the same four classes, a blank value deletes the stored value instead of updating
        ''' it. For example, a selection value of "  " goes to remove_doc_value. idcat is used only
        ''' on that removal path.
        ''' </summary>
        Public Shared Sub UpdateVal(ByVal iddoc As Integer, ByVal PVT As PropValTwin, ByVal idcat As Integer)
            Select Case PVT.SmapTyp
                Case Common.Streams.PROP_CLASS.SMAP_limit, Common.Streams.PROP_CLASS.SMAP_Ref, Common.Streams.PROP_CLASS.SMAP_sel, Common.Streams.PROP_CLASS.SMAP_table
                    If PVT.strVal Is Nothing OrElse PVT.strVal.Trim = "" Then
                        BaseDB.remove_doc_value(iddoc, PVT.Id_prop, PVT.SmapTyp, idcat)
                        Exit Sub
                    End If
            End Select

            BaseDB.updateval(iddoc, PVT)
        End Sub

        Public Shared Function IsPropValUnique(ByVal id As Integer, ByVal Value As String, ByVal filepath As String) As Boolean
            Administrative.TestConn()
            Return BaseDB.ispropvalunique(id, Value, filepath)
        End Function

        Friend Shared Function GetfirstValue(ByVal cmd As String) As Double
            Return BaseDB.getfirstvalue(cmd)
        End Function
        Public Shared Sub GetIDSMtypByGUID(ByVal aGUID As String, ByRef ID As Integer, ByRef SM As Common.Streams.PROP_CLASS)
            BaseDB.getIDSmtypbyGuid(aGUID, ID, SM)
        End Sub

        Friend Shared Sub GetIDGByNameTyp(ByVal Name As String, ByVal typ As Integer, ByRef aGUID As String, ByRef ID As Integer)
            BaseDB.GetIDGByNameTyp(Name, typ, aGUID, ID)
        End Sub

        Friend Shared Function GetPropIDByName(ByVal name As String) As Integer
            Return BaseDB.GetPropIDbyname(name)
        End Function

        Public Shared Sub CleanProperties()
            ' The cleanup routine is chosen by database type: MySQL uses its own routine, and
            ' every other type goes to the Access routine.
            If Administrative.DBInfo.Typ = DBType.MySQL Then
                Executive.mysql.cleanproperties()
            Else
                access.Cleanproperties()
            End If
            ' A cleanup always counts as a change, raised now or deferred to the end of the batch.
            If _Raiseevents Then
                RaiseEvent PropertySetChanged()
            Else
                _propChng = True
            End If
        End Sub

        ''' <summary>
        ''' Touches no data. It only signals listeners to reload, using the same batching rule.
        ''' </summary>
        Public Shared Sub RefreshProperties()
            If _Raiseevents Then
                RaiseEvent PropertySetChanged()
            Else
                _propChng = True
            End If
        End Sub

        Public Shared Function GetPropUnitClass(ByVal id As Integer) As Common.Streams.UNIT_CLASS
            Return BaseDB.getpropunitclass(id)
        End Function

        Public Shared Sub Disconnect()
            ' Calls the Access disconnect whatever the configured database type is.
            Executive.Access.Disconnect()
        End Sub
    End Class

End Namespace
