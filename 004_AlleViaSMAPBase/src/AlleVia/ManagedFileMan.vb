' Provides the shared base for a file manager that maps scheme-prefixed remote paths onto local
' working copies and a local cache, with a server behind check-in and check-out that subclasses
' supply. GetLocalPath and GetWebPath translate between the two path forms, and most directory and
' attribute calls simply run FileServer.lfm on the local path. Uploads and edits revolve around
' the UID record: GetUID reads it and keeps complete results in the shared htUIDCache, and SetUID
' loops Validate and ResolveUID until the record is complete, writes it into the local file and
' caches it. After SetUID, the local file is copied to the cache and checked in. Downloads check
' out into the cache and copy the cached file to the local path. BeforeCall and AfterCall bracket
' each transfer, with AfterCall in a Finally block.
Imports AlleVia.SMAP.Base
Imports System.IO
Imports System.Security.Principal
Imports AlleVia.Common

#Region "Managed Uris"

Namespace Global.AlleVia
    Public MustInherit Class ManagedFileMan
        Inherits BaseFileMan

        ''' <summary>
        ''' Pairs a property set and name with an integer id. The constructor accepts any object as
        ''' the id and stores 0 when CInt throws, so "12" becomes 12 while "abc" becomes 0.
        ''' </summary>
        Public Structure PROP_ID
            Public PropSet As String
            Public PropID As Integer
            Public PropName As String

            Public Sub New(ByVal propSet As String, ByVal propID As Object, ByVal propName As String)
                Me.PropSet = propSet
                Me.PropName = propName
                Try
                    Me.PropID = CInt(propID)
                Catch ex As Exception
                    Me.PropID = 0
                End Try
            End Sub
        End Structure

#Region "Error Flags"
        ''' <summary>
        ''' Result codes of Validate that drive ResolveUID. The base Validate returns only
        ''' UID_EMPTY_DN_RN, UID_COMPLETE, UID_DN_RN_LONG, UID_DN_RN_ONE_EMPTY, UID_EMPTY_PN,
        ''' UID_PN_LONG and UID_ITEM_TYPE_EMPTY.
        ''' </summary>
        Public Enum UID_VALID
            UID_EMPTY_DN_RN = -1
            UID_COMPLETE = 0
            UID_DN_RN_LONG = 1
            UID_DN_RN_ONE_EMPTY = 2 'both(both empty = UID_EMPTY_DN_RN, both valid = UID_COMPLETE)
            UID_EMPTY_PN = 3
            UID_PN_LONG = 4
            UID_ITEM_TYPE_EMPTY = 5
            UID_ITEM_TYPE_INVALID = 6
            UID_ITEMID_PATTERN_INVALID = 7
            UID_REV_PATTERN_INVALID = 8
            UID_MFK_INVALID = 10
            UID_MFK_OVERRIDE = 11
        End Enum
#End Region

        ''' <summary>
        ''' Selects one string field of UID for GetField and SetField, and the field whose limit
        ''' GetMaxLength reports.
        ''' </summary>
        Public Enum UID_FIELD
            ItemType
            ItemPattern
            RevIDPattern
            ItemName
            ItemID
            RevID
        End Enum

        ''' <summary>
        ''' Identity record of a managed document, built from ItemID, RevID, ItemName and ItemType,
        ''' plus an optional two-column name/value table in MFKAttributes.
        ''' </summary>
        Public Structure UID
            Public ItemID As String
            Public RevID As String
            Public ItemName As String
            Public ItemType As String
            Public MFKAttributes(,) As String
            Public ItemIDPattern As String
            Public RevIDPattern As String

            ''' <summary>
            ''' MFKAttributes must be set; each row's columns 0 and 1 are copied into an Object
            ''' array of the same shape.
            ''' </summary>
            Public Function GetMFKAttributes() As Object(,)
                Dim oValues(MFKAttributes.GetLength(0) - 1, MFKAttributes.GetLength(1) - 1) As Object
                For i As Integer = 0 To oValues.GetLength(0) - 1
                    oValues(i, 0) = MFKAttributes(i, 0)
                    oValues(i, 1) = MFKAttributes(i, 1)
                Next
                Return oValues
            End Function

            ''' <summary>
            ''' Maps the enum to the matching field. A value outside the enum, such as an integer
            ''' cast to UID_FIELD, raises ArgumentException carrying that value as text.
            ''' </summary>
            Public Function GetField(ByVal uif As UID_FIELD) As String
                Select Case uif
                    Case UID_FIELD.ItemID : Return ItemID
                    Case UID_FIELD.ItemName : Return ItemName
                    Case UID_FIELD.ItemPattern : Return ItemIDPattern
                    Case UID_FIELD.ItemType : Return ItemType
                    Case UID_FIELD.RevID : Return RevID
                    Case UID_FIELD.RevIDPattern : Return RevIDPattern
                    Case Else : Throw New ArgumentException(uif.ToString)
                End Select
            End Function

            ''' <summary>
            ''' Mirror of GetField: writes the chosen field, and throws ArgumentException for a
            ''' value outside the enum.
            ''' </summary>
            Public Sub SetField(ByVal uif As UID_FIELD, ByVal value As String)
                Select Case uif
                    Case UID_FIELD.ItemID : ItemID = value
                    Case UID_FIELD.ItemName : ItemName = value
                    Case UID_FIELD.ItemPattern : ItemIDPattern = value
                    Case UID_FIELD.ItemType : ItemType = value
                    Case UID_FIELD.RevID : RevID = value
                    Case UID_FIELD.RevIDPattern : RevIDPattern = value
                    Case Else : Throw New ArgumentException(uif.ToString)
                End Select
            End Sub

            ''' <summary>
            ''' With an empty record, ItemName "Pump" gives "(Pump)", and an empty name gives "".
            ''' With no MFK table, ItemID "A1" and RevID "B" give "A1/B". With rows (x,"1") and
            ''' (y,"") and propNames True, the text grows "(x=1, y='', ", loses its last two
            ''' characters and ends as "(x=1, y='')/B".
            ''' </summary>
            Public Overloads Function ToString(Optional ByVal separator As String = "/", Optional ByVal propNames As Boolean = False) As String
                If Me.IsEmpty Then
                    If Len(ItemName) = 0 Then Return ""
                    Return "(" & ItemName & ")"
                End If

                If MFKAttributes Is Nothing Then
                    Return ItemID & separator & RevID
                End If

                Dim sMFK As String = "("
                For i As Integer = 0 To MFKAttributes.GetLength(0) - 1
                    If propNames Then sMFK = sMFK & MFKAttributes(i, 0) & "="
                    ' An empty value is shown as '' so that the column stays visible in the joined
                    ' text.
                    If Len(MFKAttributes(i, 1)) = 0 Then
                        sMFK = sMFK & "'', "
                    Else
                        sMFK = sMFK & MFKAttributes(i, 1) & ", "
                    End If
                Next
                ' Removes the trailing ", " left by the loop before closing the bracket and
                ' appending the revision.
                Return sMFK.Substring(0, sMFK.Length - 2) & ")" & separator & RevID
            End Function

            ''' <summary>
            ''' Splits at the first colon, so "A1:B:C" gives ItemID "A1" and RevID "B:C". Without a
            ''' colon, only ItemID is set and RevID keeps its previous value.
            ''' </summary>
            Public Sub Parse(ByVal s As String)
                Dim n As Integer = s.IndexOf(":")
                If n < 0 Then Me.ItemID = s : Exit Sub
                Me.ItemID = s.Substring(0, n)
                Me.RevID = s.Substring(n + 1)
            End Sub

            ''' <summary>
            ''' True when either ID is missing and there is no MFK table, so ItemID "A1" with an
            ''' empty RevID counts as empty; any MFK table makes the record non-empty.
            ''' </summary>
            Public Function IsEmpty() As Boolean
                Return (Len(ItemID) = 0 Or Len(RevID) = 0) And MFKAttributes Is Nothing
            End Function
        End Structure


        Protected Sub New()

        End Sub

        Public Const URI_ROOT As String = "http"

        Public Const TC_NAME As String = "Teamcenter"
        Public Const TC_ROOT As String = "tc"

        ''' <summary>
        ''' Shared by every instance; Delimiter returns it, so changing it affects all managers at
        ''' once.
        ''' </summary>
        Public Shared Delimiter_ As Char = "/"c
        ''' <summary>
        ''' Prefix that GetLocalPath strips and GetWebPath adds. GetLocalPath compares it against
        ''' the lower-cased path text.
        ''' </summary>
        Public MustOverride ReadOnly Property URI_SCHEME() As String
        Protected MustOverride ReadOnly Property CadCaption() As String
        Public MustOverride ReadOnly Property PathCaption() As String
        ''' <summary>
        ''' Folder that GetCachePath joins with a bare file name to locate cached copies.
        ''' </summary>
        Public MustOverride ReadOnly Property CachePath() As String
        Public MustOverride Property ActiveMode() As Boolean
        Protected MustOverride Function GetPropertyStorage(ByVal uif As UID_FIELD) As PROP_ID
        Public Overrides ReadOnly Property [Delimiter]() As String
            Get
                Return Delimiter_
            End Get
        End Property

        ''' <summary>
        ''' Read once from localized resources when the type initializes, with "Dataset Name" as the
        ''' default text, and placed in MANAGED_CUSTOM_PROPS on the next line.
        ''' </summary>
        Public Shared TC_PROP_DATASETNAME As String = LocalLRS.GetStr("strDataSetName", "Dataset Name", Language.Default)


        Public Shared MANAGED_CUSTOM_PROPS() As String = {TC_PROP_DATASETNAME}

        ''' <summary>
        ''' The base ignores both arguments and returns the shared array itself, so a caller that
        ''' changes its elements changes them for every later caller.
        ''' </summary>
        Public Overridable Function GetManagedPropNames(strFile As String, itemType As String) As String()
            Return MANAGED_CUSTOM_PROPS
        End Function

        ''' <summary>
        ''' Limit used by Validate for the length checks and by ResolveUID when it truncates
        ''' ItemName.
        ''' </summary>
        Public MustOverride Function GetMaxLength(ByVal f As UID_FIELD) As Integer
        ''' <summary>
        ''' Fills a UID from the local file; GetUID falls back to it when the server-side record is
        ''' incomplete.
        ''' </summary>
        Public MustOverride Sub ReadUID(ByVal strFile As String, ByRef ui As UID)
        ''' <summary>
        ''' Shared across all instances and subclasses, keyed by UriPath.ToString. GetUID adds only
        ''' complete records, SetUID always replaces its entry, DeleteFile removes entries and
        ''' MoveFileWeb re-keys them.
        ''' </summary>
        Protected Shared htUIDCache As New Hashtable
        ''' <summary>
        ''' Server-side source of a UID, tried first by GetUID.
        ''' </summary>
        Protected MustOverride Function GetDocumentUID(ByVal mp As UriPath) As UID
        ''' <summary>
        ''' ResolveUID shows the localized message named by lrsMsg through this method and branches
        ''' on the DialogResult it returns.
        ''' </summary>
        Protected MustOverride Function ErrMsg(ByVal ui As UID, ByVal lrsMsg As String, ByVal btns As MessageBoxButtons) As DialogResult
        ''' <summary>
        ''' Expected to fill ItemID and RevID; ResolveUID throws WebInvalidTCID when either is still
        ''' empty afterwards.
        ''' </summary>
        Protected MustOverride Sub AssignItemID(ByRef ui As UID)
        Protected MustOverride Function GetFieldMap(ByVal strPath As String) As System.Collections.Hashtable
        Protected MustOverride Sub WriteUID(ByVal strPath As String, ByVal ui As UID)
        Public Shared MultiGenMode As Boolean = False

        ''' <summary>
        ''' Routes by location: identical paths do nothing, remote-to-remote uses CopyFileWeb, a
        ''' local source is uploaded and then checked in, and a local target is downloaded.
        ''' </summary>
        Public Overrides Sub CopyFile(ByVal uriSourcePath As UriPath, ByVal uriTargetPath As UriPath, Optional ByVal bOverwrite As Boolean = True)
            If uriSourcePath.CompareTo(uriTargetPath) = 0 Then
                Exit Sub
            ElseIf Not uriSourcePath.IsLocal And Not uriTargetPath.IsLocal Then
                CopyFileWeb(uriSourcePath, uriTargetPath)
                Exit Sub
            ElseIf uriSourcePath.IsLocal Then
                Me.UploadFile(uriSourcePath, uriTargetPath)
                Me.CheckIn(uriTargetPath)
                Exit Sub
            ElseIf uriTargetPath.IsLocal Then
                DownloadFile(uriSourcePath, uriTargetPath)
                Exit Sub
            End If
            FileServer.lfm.CopyFile(uriSourcePath, uriTargetPath, bOverwrite)
        End Sub

        ''' <summary>
        ''' For a remote-to-remote move, success is judged by whether the target exists afterwards:
        ''' a leftover source is deleted, and a missing target raises WebMoveException. Otherwise
        ''' the file is copied and the source is deleted through its own manager (uriSourcePath.fm),
        ''' so a local source is removed locally.
        ''' </summary>
        Public Overrides Sub MoveFile(ByVal uriSourcePath As UriPath, ByVal uriTargetPath As UriPath, Optional ByVal bOverwrite As Boolean = True)
            If uriSourcePath.CompareTo(uriTargetPath) = 0 Then
                Exit Sub
            ElseIf Not uriSourcePath.IsLocal And Not uriTargetPath.IsLocal Then
                Me.MoveFileWeb(uriSourcePath, uriTargetPath)
                If Me.FileExists(uriTargetPath) Then
                    If Me.FileExists(uriSourcePath) Then
                        Me.DeleteFile(uriSourcePath, True)
                    End If
                Else
                    Throw New WebMoveException(uriSourcePath.ToString & " >> " & uriTargetPath.ToString, "!")
                End If
            Else
                Me.CopyFile(uriSourcePath, uriTargetPath, bOverwrite)
                uriSourcePath.fm.DeleteFile(uriSourcePath, True)
            End If
        End Sub

        ''' <summary>
        ''' A file checked out to the current user is locked only if its local working copy is
        ''' locked; a checkout by anyone else always counts as locked.
        ''' </summary>
        Public Overrides Function IsLocked(ByVal uriFile As UriPath) As Boolean
            Select Case Me.CheckOutState(uriFile)
                Case FileServer.CHECK_OUT_STATE.CHK_OUT_ME
                    Return FileServer.lfm.IsLocked(uriFile.uriLocalPath)
                Case FileServer.CHECK_OUT_STATE.CHK_OUT_OTHER
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' A checked-in file only has its local copy marked read-only, ignoring errors. Every other
        ''' state, including a checkout by another user, goes to DoCheckIn.
        ''' </summary>
        Public Overrides Sub CheckIn(ByVal uri As UriPath)
            Select Case Me.CheckOutState(uri)
                Case FileServer.CHECK_OUT_STATE.CHK_IN
                    Try
                        FileServer.SetReadOnly(uri.strLocalPath)
                    Catch ex As Exception
                    End Try
                Case Else
                    DoCheckIn(uri)
            End Select
        End Sub

        ''' <summary>
        ''' Own checkouts just make the local copy writable, a checkout by someone else throws with
        ''' the holder's name, and checked-in files are checked out. Any other state, such as
        ''' CHK_UNKNOWN, does nothing.
        ''' </summary>
        Public Overrides Sub CheckOut(ByVal uri As UriPath)
            Select Case CheckOutState(uri)
                Case FileServer.CHECK_OUT_STATE.CHK_OUT_ME
                    Try
                        FileServer.ClearReadOnly(uri.strLocalPath)
                    Catch ex As Exception
                    End Try
                Case FileServer.CHECK_OUT_STATE.CHK_OUT_OTHER
                    Throw New WebCheckOutException(uri.ToString, CheckedOutTo(uri))
                Case FileServer.CHECK_OUT_STATE.CHK_IN
                    DoCheckOut(uri)
            End Select
        End Sub


        ''' <summary>
        ''' Drops everything up to the first backslash. InStr is 1-based, so for "AB\cd" n is 3 and
        ''' Substring(3) gives "cd". A name without a backslash is returned unchanged, and the
        ''' current Windows identity is used when no name is passed.
        ''' </summary>
        Protected Function GetUserName(Optional ByVal strFullName As String = Nothing) As String
            If strFullName Is Nothing Then
                strFullName = WindowsIdentity.GetCurrent.Name
            End If
            Dim n As Integer = InStr(strFullName, "\")
            If n > 0 Then strFullName = strFullName.Substring(n)
            Return strFullName
        End Function

        ''' <summary>
        ''' Normalizes a Nothing or empty holder from GetCheckOut to "".
        ''' </summary>
        Public Overrides Function CheckedOutTo(ByVal uri As UriPath) As String
            Dim c As String = GetCheckOut(uri)
            If Len(c) < 1 Then
                c = ""
            End If
            Return c
        End Function

        ''' <summary>
        ''' An empty holder means checked in. Otherwise the server login and the holder are both
        ''' stripped of their domain and compared case-insensitively, so login "Dom\User1" and
        ''' holder "user1" give CHK_OUT_ME. This method never returns CHK_UNKNOWN.
        ''' </summary>
        Public Overrides Function CheckOutState(ByVal uri As UriPath) As FileServer.CHECK_OUT_STATE
            Dim c As String = GetCheckOut(uri)
            If Len(c) < 1 Then
                Return FileServer.CHECK_OUT_STATE.CHK_IN
            End If
            Dim u As String = Me.GetUserName(FileUtils.GetLogin(uri.urlServer))
            c = GetUserName(c)
            If u.ToUpper = c.ToUpper Then
                Return FileServer.CHECK_OUT_STATE.CHK_OUT_ME
            End If
            Return FileServer.CHECK_OUT_STATE.CHK_OUT_OTHER
        End Function

        Protected Enum COM_CHECK
            NO_CHECK
            CHECK_CREATE
            CHECK_SET
        End Enum


        ''' <summary>
        ''' Empty hooks for subclasses. The transfer methods call BeforeCall first and AfterCall in
        ''' Finally, so the two calls stay paired even when a transfer fails; nested transfers such
        ''' as UploadAfterEdit calling UploadFile bracket twice.
        ''' </summary>
        Public Overridable Sub Init()

        End Sub

        Protected Overridable Sub BeforeCall()

        End Sub
        Protected Overridable Sub AfterCall()

        End Sub

        Protected Overridable Sub FixCadCaption(ByVal tc As Boolean)
        End Sub

        Public Shared Event BeforeSetManagedModeEvent(ByVal e As System.ComponentModel.CancelEventArgs)

        ''' <summary>
        ''' Raises the shared event with a fresh CancelEventArgs and returns True unless some
        ''' handler set Cancel.
        ''' </summary>
        Protected Shared Function BeforeSetManagedMode() As Boolean
            Dim e As New System.ComponentModel.CancelEventArgs
            RaiseEvent BeforeSetManagedModeEvent(e)
            Return Not e.Cancel
        End Function


        ''' <summary>
        ''' The first matching check wins. ItemID "A1" with an empty RevID and an empty name yields
        ''' UID_DN_RN_ONE_EMPTY, not UID_EMPTY_PN. Lengths are checked only once both IDs and the
        ''' name are present, and ItemType is checked last.
        ''' </summary>
        Public Overridable Function Validate(ByVal ui As UID) As UID_VALID
            If Len(ui.ItemID) = 0 And Len(ui.RevID) = 0 Then
                Return UID_VALID.UID_EMPTY_DN_RN
            ElseIf (Len(ui.ItemID) = 0 Or Len(ui.RevID) = 0) AndAlso (Len(ui.ItemID) + Len(ui.RevID) > 0) Then
                Return UID_VALID.UID_DN_RN_ONE_EMPTY
            ElseIf Len(ui.ItemName) = 0 Then
                Return UID_VALID.UID_EMPTY_PN
            ElseIf Len(ui.ItemID) > GetMaxLength(UID_FIELD.ItemID) Then
                Return UID_VALID.UID_DN_RN_LONG
            ElseIf Len(ui.RevID) > GetMaxLength(UID_FIELD.RevID) Then
                Return UID_VALID.UID_DN_RN_LONG
            ElseIf Len(ui.ItemName) > GetMaxLength(UID_FIELD.ItemName) Then
                Return UID_VALID.UID_PN_LONG
            ElseIf Len(ui.ItemType) = 0 Then
                Return UID_VALID.UID_ITEM_TYPE_EMPTY
            Else
                Return UID_VALID.UID_COMPLETE
            End If
        End Function


        ''' <summary>
        ''' A cache hit returns the stored structure as a copy, or a new empty UID when Nothing was
        ''' stored. On a miss, the server record is returned uncached if no local file exists.
        ''' Exceptions are swallowed, so a partial record can come back, and only complete records
        ''' are cached, so incomplete ones are fetched again on each call.
        ''' </summary>
        Public Function GetUID(ByVal tcp As UriPath) As UID
            If htUIDCache.ContainsKey(tcp.ToString) Then
                Dim oUid As Object = htUIDCache(tcp.ToString)
                If oUid Is Nothing Then
                    Return New UID
                Else
                    Return CType(oUid, UID)
                End If
            Else
                Dim info As UID
                Try
                    info = Me.GetDocumentUID(tcp)
                    If Not IO.File.Exists(tcp.strLocalPath) Then Return info
                    Dim s As UID_VALID = Me.Validate(info)
                    ' When the server record is incomplete, the UID read from the local file
                    ' replaces it. If only ItemType was missing, the non-empty server IDs take
                    ' precedence over the file's IDs.
                    If s <> UID_VALID.UID_COMPLETE Then
                        Dim infoFile As UID
                        Me.ReadUID(tcp.strLocalPath, infoFile)
                        If s = UID_VALID.UID_ITEM_TYPE_EMPTY Then
                            If Len(info.ItemID) > 0 Then infoFile.ItemID = info.ItemID
                            If Len(info.RevID) > 0 Then infoFile.RevID = info.RevID
                        End If
                        info = infoFile
                    End If
                Catch ex As Exception
                End Try
                If Me.Validate(info) = UID_VALID.UID_COMPLETE Then
                    htUIDCache.Add(tcp.ToString, info)
                End If
                Return info
            End If
        End Function
        ''' <summary>
        ''' Repairs one problem per call and returns False so that SetUID validates again; only
        ''' UID_COMPLETE returns True. The second WebInvalidTCID argument is True only on Cancel,
        ''' and UploadFile passes it on as the upload exception's abort flag.
        ''' </summary>
        Protected Overridable Function ResolveUID(ByRef ui As UID, ByVal valid As UID_VALID, ByVal tcp As UriPath) As Boolean
            Select Case valid
                ' Both IDs are blank, so fresh ones are requested. The old stored identity is
                ' cleared only after AssignItemID produced both IDs.
                Case UID_VALID.UID_EMPTY_DN_RN
                    ui.ItemID = ""
                    ui.RevID = ""
                    Me.AssignItemID(ui)
                    If Len(ui.ItemID) = 0 Or Len(ui.RevID) = 0 Then
                        Throw New WebInvalidTCID(ui.ToString("/"), False)
                    Else
                        Me.ClearUID(tcp)
                    End If
                ' A missing name is filled with the item ID, and the next Validate pass then
                ' checks its length.
                Case UID_VALID.UID_EMPTY_PN
                    ui.ItemName = ui.ItemID

                ' Yes discards the half-filled IDs and assigns new ones, Cancel aborts, and No
                ' fails without the abort flag.
                Case UID_VALID.UID_DN_RN_ONE_EMPTY
                    Select Case ErrMsg(ui, "tcDocNumOrRevNumEmptyOverwrite", MessageBoxButtons.YesNoCancel)
                        Case DialogResult.Cancel
                            Throw New WebInvalidTCID(ui.ToString("/"), True)
                        Case DialogResult.Yes
                            ui.ItemID = ""
                            ui.RevID = ""
                            Me.AssignItemID(ui)
                            Me.ClearUID(tcp)
                        Case Else
                            Throw New WebInvalidTCID(ui.ToString("/"), False)
                    End Select
                ' Over-long IDs are never repaired: every answer throws, and only Cancel sets the
                ' abort flag.
                Case UID_VALID.UID_DN_RN_LONG
                    Select Case ErrMsg(ui, "tcDocNumOrRevNumLong", MessageBoxButtons.OK)
                        Case DialogResult.Cancel
                            Throw New WebInvalidTCID(ui.ToString("/"), True)
                        Case Else
                            Throw New WebInvalidTCID(ui.ToString("/"), False)
                    End Select
                ' Yes cuts the name to GetMaxLength(ItemName) characters, so a name of 40
                ' characters with a limit of 32 keeps its first 32.
                Case UID_VALID.UID_PN_LONG
                    Select Case ErrMsg(ui, "tcProjNameLongCut", MessageBoxButtons.YesNo)
                        Case DialogResult.Cancel
                            Throw New WebInvalidTCID(ui.ItemName, True)
                        Case DialogResult.Yes
                            ui.ItemName = ui.ItemName.Substring(0, Me.GetMaxLength(UID_FIELD.ItemName))
                        Case Else
                            Throw New WebInvalidTCID(ui.ItemName, False)
                    End Select
                ' The configured default item type fills an empty ItemType.
                Case UID_VALID.UID_ITEM_TYPE_EMPTY
                    ui.ItemType = Settings.ManagedItemType
                Case UID_VALID.UID_COMPLETE
                    Return True

            End Select
            Return False
        End Function
        ''' <summary>
        ''' Repeats Validate and ResolveUID until the record is complete. Any failure clears the
        ''' stored UID for the path and rethrows. The old cache entry is removed before Add because
        ''' Hashtable.Add throws on a duplicate key; the record is then written into the local file
        ''' and cached.
        ''' </summary>
        Protected Function SetUID(ByVal tcp As UriPath, ByVal ui As UID) As UID
            Try
                Dim bLoop As Boolean = False
                While Not bLoop
                    Dim valid As UID_VALID = Validate(ui)
                    bLoop = ResolveUID(ui, valid, tcp)
                End While
            Catch ex As Exception
                ClearUID(tcp)
                Throw ex
            End Try

            If htUIDCache.ContainsKey(tcp.ToString) Then htUIDCache.Remove(tcp.ToString)
            WriteUID(tcp.strLocalPath, ui)
            htUIDCache.Add(tcp.ToString, ui)
            Return ui
        End Function
        ''' <summary>
        ''' Does nothing in the base class. ResolveUID, SetUID, CopyFileWeb and UploadAfterEdit call
        ''' it so that subclasses can discard a stored identity.
        ''' </summary>
        Public Overrides Sub ClearUID(ByVal tcp As UriPath, Optional ByVal bKeepProjName As Boolean = False)

        End Sub


        Public Overrides Function GetLocalPath(ByVal uriRemotePath As UriPath) As String
            Dim s As String = uriRemotePath.ToString
            If Not s.ToLower.StartsWith(Me.URI_SCHEME) Then Throw New InvalidPathException(s)
            s = s.Substring(Me.URI_SCHEME.Length).Replace("/"c, "\"c)
            If Len(s) <= 1 Then Return s
            If s(1) <> ":"c Then
                s = "\\" & s
            End If
            Return s
        End Function

        ''' <summary>
        ''' Inverse of GetLocalPath. Text that already starts with the scheme, in any case, is
        ''' returned unchanged. "\\srv\share\f.txt" loses its leading backslashes and becomes scheme
        ''' + "srv/share/f.txt".
        ''' </summary>
        Public Overrides Function GetWebPath(ByVal uriCachePath As UriPath) As String
            Dim s As String = uriCachePath.ToString
            If s.ToUpper.StartsWith(Me.URI_SCHEME.ToUpper) Then Return s
            If s.StartsWith("\\") Then s = s.Substring(2)
            s = s.Replace("\"c, "/"c)

            Return Me.URI_SCHEME & s
        End Function

        ''' <summary>
        ''' Only the file name is kept, so remote files with the same name in different folders
        ''' share one cache file.
        ''' </summary>
        Public Overloads Function GetCachePath(ByVal fn As String) As String
            Return FileServer.BuildPath(CachePath, FileServer.GetFileName(fn))
        End Function

        Public Function GetCacheUriPath(ByVal u As UriPath) As UriPath
            Return New UriPath(GetCachePath(u.ToString))
        End Function

        Public Overrides Function GetCachePath(ByVal u As UriPath) As String
            Return GetCachePath(u.ToString)
        End Function

        Public Overrides Function IsManagedModeActive() As Boolean
            Return ActiveMode
        End Function

        ''' <summary>
        ''' Checks in the cached copy of the file and wraps any failure in a WebCheckInException.
        ''' </summary>
        Protected Sub DoCheckIn(ByVal uri As UriPath)
            Try
                CheckInDocumentsToServer(Me.GetCachePath(uri), False, "")
            Catch ex As Exception
                Throw New WebCheckInException(uri.ToString, ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Fetches the file's UID, possibly from htUIDCache, and checks the document out for
        ''' editing, wrapping failures in a WebCheckOutException.
        ''' </summary>
        Protected Sub DoCheckOut(ByVal uri As UriPath)
            Try
                Dim ui As UID = GetUID(uri)
                CheckOutDocumentsFromServer(ui, False)
            Catch ex As Exception
                Throw New WebCheckOutException(uri.ToString, ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' The base reports no holder, which makes CheckOutState return CHK_IN for every file.
        ''' </summary>
        Protected Overridable Function GetCheckOut(ByVal uri As UriPath) As String
            Return ""
        End Function
        ''' <summary>
        ''' DownloadForRead refreshes the file's own local path from the cache, and that file is
        ''' then copied over uriTarget.
        ''' </summary>
        Public Overridable Sub DownloadFile(ByVal uriSource As UriPath, ByVal uriTarget As UriPath)
            BeforeCall()
            Try
                FileServer.Copy(DownloadForRead(uriSource), uriTarget.ToString, True)
            Catch ex As Exception
                Throw New WebDownloadException(uriSource.ToString & " >> " & uriTarget.ToString, ex.Message)
            Finally
                AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' Wraps a single object in a one-element array.
        ''' </summary>
        Public Function col(ByVal obj As Object) As Object()
            Return New Object() {obj}
        End Function

        Protected MustOverride Function CheckInDocumentsToServer(ByVal fn As String, ByVal onlyUpload As Boolean, ByVal uploadPath As String) As Boolean
        Public Overridable Sub FillDefaults(ByRef ui As UID, Optional ByVal syncPath As String = Nothing)
        End Sub
        ''' <summary>
        ''' The source is first copied to the target's local path. In the loop, the UID is resolved
        ''' and written into that file, a stale cache file is removed when the server lacks the
        ''' target, and the file is copied to the cache, made writable and checked in. A failed
        ''' check-in clears the managed ID in the local file and retries.
        ''' </summary>
        Public Overridable Overloads Sub UploadFile(ByVal uriSource As UriPath, ByVal uriTarget As UriPath)
            BeforeCall()
            Try
                Dim uriCacheTarget As UriPath = New UriPath(Me.GetCachePath(uriTarget.ToString))
                FileServer.Copy(uriSource.ToString, uriTarget.strLocalPath, True)
                Dim ui As UID
                Do
                    ui = Me.GetUID(uriTarget)
                    ui = SetUID(uriTarget, ui)
                    If Not Me.FileExists(uriCacheTarget) And FileServer.lfm.FileExists(uriCacheTarget) Then
                        Me.RemoveDocumentFromCache(uriCacheTarget.ToString)
                    End If
                    FileServer.lfm.CopyFile(uriTarget.uriLocalPath, uriCacheTarget, True)
                    FileServer.ClearReadOnly(uriCacheTarget.ToString)
                    ' A check-in that succeeds while the target is still absent on the server is
                    ' reported as an existing managed file. The localized message is cut at its
                    ' first period and raised as a non-aborting upload error.
                    If CheckInDocumentsToServer(uriCacheTarget.ToString, False, "") Then
                        If Me.FileExists(uriTarget) Then
                            Exit Do
                        End If
                        Dim st As String = FormatPlatform(AlleVia.Common.Singleton(Of LRS).Instance("tcManagedFileAlreadyExists", "<tcManagedFileAlreadyExists>"))
                        Dim nDot As Integer = st.IndexOf("."c)
                        If nDot >= 0 Then st = st.Substring(0, nDot)
                        Throw New WebUploadException(GetFileName(uriTarget.ToString), st, False)
                    Else
                        FileServer.ClearManagedID(uriTarget.ToString, True)
                    End If

                Loop
                ' After the upload, the cached copy overwrites the local working copy.
                FileServer.lfm.CopyFile(uriCacheTarget, uriTarget.uriLocalPath, True)
            Catch ex As WebUploadException
                Throw ex
            Catch ex As WebInvalidTCID
                Throw New WebUploadException(GetFileName(uriTarget.ToString), ex.Message, ex.abort)
            Catch ex As Exception
                Throw New WebUploadException(GetFileName(uriTarget.ToString), ex.Message, False)
            Finally
                AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' The remote file must exist, and its local folder is created if needed. Existing local
        ''' attributes are remembered, defaulting to Normal. Unless the file is checked out to the
        ''' current user it is fetched with onlyDownload True, then the cache file is copied to the
        ''' local path and the old attributes are restored, so a read-only copy stays read-only.
        ''' Returns the local path.
        ''' </summary>
        Public Overrides Function DownloadForRead(ByVal uriRemotePath As UriPath) As String
            BeforeCall()
            Try
                If Not Me.FileExists(uriRemotePath) Then Throw New PathNotFoundException(uriRemotePath.ToString)
                Dim strLocalTarget As String = uriRemotePath.strLocalPath
                FileServer.CreateDirIfNotExist(FileServer.lfm.GetParentFolderName(strLocalTarget))
                Dim fatr As IO.FileAttributes = IO.FileAttributes.Normal
                If FileServer.FileExists(strLocalTarget) Then
                    fatr = FileServer.lfm.GetAttributes(uriRemotePath.uriLocalPath)
                End If

                Select Case CheckOutState(uriRemotePath)
                    Case FileServer.CHECK_OUT_STATE.CHK_IN, FileServer.CHECK_OUT_STATE.CHK_OUT_OTHER, FileServer.CHECK_OUT_STATE.CHK_UNKNOWN
                        Dim ui As UID = GetUID(uriRemotePath)

                        CheckOutDocumentsFromServer(ui, True)
                End Select

                Dim uriCacheSource As New UriPath(Me.GetCachePath(uriRemotePath))

                FileServer.lfm.CopyFile(uriCacheSource, uriRemotePath.uriLocalPath, True)
                FileServer.lfm.SetAttributes(uriRemotePath.uriLocalPath, fatr)
                Return strLocalTarget
            Catch ex As Exception
                Throw New WebDownloadException(uriRemotePath.ToString, ex.Message)
            Finally
                AfterCall()
            End Try
        End Function

        ''' <summary>
        ''' Differs from DownloadForRead in three ways: a checkout by another user throws
        ''' AccessDeniedException, an own checkout skips the server, and the edit checkout uses
        ''' onlyDownload False.
        ''' </summary>
        Public Overrides Function DownloadForEdit(ByVal uriRemotePath As UriPath) As String
            BeforeCall()
            Try
                If Not Me.FileExists(uriRemotePath) Then Throw New PathNotFoundException(uriRemotePath.ToString)

                Dim strLocalTarget As String = uriRemotePath.strLocalPath
                FileServer.CreateDirIfNotExist(FileServer.lfm.GetParentFolderName(strLocalTarget))
                Dim fatr As IO.FileAttributes = IO.FileAttributes.Normal
                If FileServer.FileExists(strLocalTarget) Then
                    fatr = FileServer.lfm.GetAttributes(uriRemotePath.uriLocalPath)
                End If

                Select Case CheckOutState(uriRemotePath)
                    Case FileServer.CHECK_OUT_STATE.CHK_IN, FileServer.CHECK_OUT_STATE.CHK_UNKNOWN
                        Dim ui As UID = GetUID(uriRemotePath)
                        CheckOutDocumentsFromServer(ui, False)
                    Case FileServer.CHECK_OUT_STATE.CHK_OUT_OTHER
                        Throw New AccessDeniedException(uriRemotePath.ToString)
                End Select

                Dim uriCacheSource As New UriPath(Me.GetCachePath(uriRemotePath))

                FileServer.lfm.CopyFile(uriCacheSource, uriRemotePath.uriLocalPath, True)
                ' Clears only the read-only bit, so ReadOnly|Archive becomes Archive and the local
                ' copy can be edited.
                fatr = fatr And Not IO.FileAttributes.ReadOnly
                FileServer.lfm.SetAttributes(uriRemotePath.uriLocalPath, fatr)
                Return strLocalTarget
            Catch ex As Exception
                Throw New WebDownloadException(uriRemotePath.ToString, ex.Message)
            Finally
                AfterCall()
            End Try
        End Function

        ''' <summary>
        ''' Returns msg unchanged for every platform; the one-argument overload passes
        ''' Settings.TargetPlatform.
        ''' </summary>
        Public Shared Function FormatPlatform(ByVal msg As String, ByVal p As Settings.ETargetPlatform) As String
            Return msg
        End Function
        Public Shared Function FormatPlatform(ByVal msg As String) As String
            Return FormatPlatform(msg, Settings.TargetPlatform)
        End Function

        Public Overridable Function GetErrorMessages() As String
            Return ""
        End Function

        ''' <summary>
        ''' For a file that is already on the server, the cache file is set to Archive with errors
        ''' ignored, the UID is refreshed and written, and the file is checked out unless already
        ''' held by the current user. The local copy then goes to the cache and check-in is retried.
        ''' Each retry clears the UID through FileServer.mfm with bKeepProjName True, resolves it
        ''' again and recopies. A file absent from the server is uploaded from its local path.
        ''' </summary>
        Public Overrides Sub UploadAfterEdit(ByVal uriRemotePath As UriPath)
            BeforeCall()
            Try
                If Me.FileExists(uriRemotePath) Then
                    Dim uriCacheTarget As UriPath = New UriPath(Me.GetCachePath(uriRemotePath))
                    Try
                        FileServer.lfm.SetAttributes(uriCacheTarget, IO.FileAttributes.Archive)
                    Catch ex As Exception
                    End Try
                    Dim ui As UID = Me.GetUID(uriRemotePath)
                    Me.SetUID(uriRemotePath, ui)
                    Select Case Me.CheckOutState(uriRemotePath)
                        Case FileServer.CHECK_OUT_STATE.CHK_UNKNOWN, FileServer.CHECK_OUT_STATE.CHK_IN
                            Me.CheckOutDocumentsFromServer(ui, False)
                        Case FileServer.CHECK_OUT_STATE.CHK_OUT_OTHER
                            Throw New AccessDeniedException(uriRemotePath.ToString)
                    End Select
                    FileServer.lfm.CopyFile(uriRemotePath.uriLocalPath, uriCacheTarget, True)
                    Do
                        If CheckInDocumentsToServer(uriCacheTarget.ToString, False, "") Then
                            ' Exit Sub inside the Try still runs the Finally block, so AfterCall
                            ' is still paired with BeforeCall.
                            Exit Sub
                        End If
                        FileServer.mfm.ClearUID(uriRemotePath, True)
                        ui = Me.GetUID(uriRemotePath)
                        Me.SetUID(uriRemotePath, ui)
                        FileServer.lfm.CopyFile(uriRemotePath.uriLocalPath, uriCacheTarget, True)
                    Loop
                Else
                    UploadFile(uriRemotePath.uriLocalPath, uriRemotePath)
                End If
            Catch ex As WebUploadException
                Throw ex
            Catch ex As Exception
                Throw New WebUploadException(uriRemotePath.ToString, ex.Message, False)
            Finally
                AfterCall()
            End Try
        End Sub


        ''' <summary>
        ''' Each source keeps its file name inside urlTargetFolder; For Each converts each Object
        ''' element to String, and the first failing upload stops the rest.
        ''' </summary>
        Public Overridable Sub UploadFilesToFolder(ByVal urlSourceFiles() As Object, ByVal urlTargetFolder As String)
            Dim strSourcePath As String
            For Each strSourcePath In urlSourceFiles
                Dim strTargetFileName As String = FileServer.BuildPath(urlTargetFolder, GetFileName(strSourcePath))
                UploadFile(New UriPath(strSourcePath), New UriPath(strTargetFileName))
            Next
        End Sub

        ''' <summary>
        ''' Uploads the local copy only when the server lacks the file; existing server files are
        ''' left untouched.
        ''' </summary>
        Public Overrides Sub SyncCache(ByVal uriPath As UriPath)
            If Not Me.FileExists(uriPath) Then
                Me.UploadFile(uriPath.uriLocalPath, uriPath)
            End If
        End Sub


        ''' <summary>
        ''' Always returns False for any path.
        ''' </summary>
        Public Function CheckExistingManaged(ByVal uri As UriPath) As Boolean
            Return False
        End Function


        ''' <summary>
        ''' The source must exist on the server. An existing target is first checked out for
        ''' editing, then the source's local copy overwrites the target's, is made writable and has
        ''' its UID cleared with bKeepProjName True before UploadAfterEdit checks it in.
        ''' </summary>
        Public Overridable Sub CopyFileWeb(ByVal uriSource As UriPath, ByVal uriTarget As UriPath)
            If Not Me.FileExists(uriSource) Then Throw New PathNotFoundException(uriSource.ToString)
            If Me.FileExists(uriTarget) Then
                DownloadForEdit(uriTarget)
            End If
            FileServer.lfm.CopyFile(uriSource.uriLocalPath, uriTarget.uriLocalPath, True)
            FileServer.ClearReadOnly(uriTarget.strLocalPath)
            ClearUID(uriTarget, True)
            UploadAfterEdit(uriTarget)
        End Sub
        ''' <summary>
        ''' Directory, existence and attribute operations below act on the local path through
        ''' FileServer.lfm and make no server call.
        ''' </summary>
        Public Overrides Sub CreateDir(ByVal uriPath As UriPath)
            FileServer.lfm.CreateDir(uriPath.uriLocalPath)
        End Sub

        Public Overrides Sub DeleteDir(ByVal uriPath As UriPath, Optional ByVal bRecursive As Boolean = True)
            FileServer.lfm.DeleteDir(uriPath.uriLocalPath, bRecursive)
        End Sub

        ''' <summary>
        ''' Also drops the htUIDCache entry, so a later GetUID for this path asks GetDocumentUID
        ''' again.
        ''' </summary>
        Public Overrides Sub DeleteFile(ByVal uriFilePath As UriPath, Optional ByVal bForce As Boolean = False)
            FileServer.lfm.DeleteFile(uriFilePath.uriLocalPath, bForce)
            If htUIDCache.Contains(uriFilePath.ToString) Then
                htUIDCache.Remove(uriFilePath.ToString)
            End If
        End Sub

        Public Overrides Function [DirExists](ByVal uriFolderName As UriPath) As Boolean
            Return FileServer.lfm.DirExists(uriFolderName.uriLocalPath)
        End Function

        ''' <summary>
        ''' Moves the local copy, and moves any cached UID from the source key to the target key.
        ''' </summary>
        Public Overridable Sub MoveFileWeb(ByVal uriSource As UriPath, ByVal uriTarget As UriPath)
            FileServer.lfm.MoveFile(uriSource.uriLocalPath, uriTarget.uriLocalPath, True)
            If htUIDCache.Contains(uriSource.ToString) Then
                htUIDCache.Add(uriTarget.ToString, htUIDCache(uriSource.ToString))
                htUIDCache.Remove(uriSource.ToString)
            End If
        End Sub

        ''' <summary>
        ''' The local directory names are turned back into web paths through GetWebPath.
        ''' </summary>
        Public Overrides Function GetDirs(ByVal uriPath As UriPath) As String()
            Dim dirs() As String = FileServer.lfm.GetDirs(uriPath.uriLocalPath)
            For i As Integer = 0 To dirs.Length - 1
                dirs(i) = Me.GetWebPath(New UriPath(dirs(i)))
            Next
            Return dirs
        End Function

        ''' <summary>
        ''' Returns the same fixed set of rights for every file.
        ''' </summary>
        Public Overrides Function GetFileRights(ByVal uriFile As UriPath) As System.Security.AccessControl.FileSystemRights
            Return Security.AccessControl.FileSystemRights.WriteData Or Security.AccessControl.FileSystemRights.AppendData Or Security.AccessControl.FileSystemRights.ReadExtendedAttributes Or Security.AccessControl.FileSystemRights.WriteExtendedAttributes
        End Function

        ''' <summary>
        ''' The local file names are turned back into web paths through GetWebPath.
        ''' </summary>
        Public Overrides Function GetFiles(ByVal uriPath As UriPath, ByVal strFilter As String) As String()
            Dim files() As String = FileServer.lfm.GetFiles(uriPath.uriLocalPath, strFilter)
            For i As Integer = 0 To files.Length - 1
                files(i) = Me.GetWebPath(New UriPath(files(i)))
            Next
            Return files
        End Function

        Public Overrides Function GetAttributes(ByVal uriFile As UriPath) As System.IO.FileAttributes
            Return FileServer.lfm.GetAttributes(uriFile.uriLocalPath)
        End Function

        Public Overrides Sub SetAttributes(ByVal uriFile As UriPath, ByVal fatr As System.IO.FileAttributes)

            FileServer.lfm.SetAttributes(uriFile.uriLocalPath, fatr)
        End Sub


        Public MustOverride Sub PutItemTypeAsCustomProp(ByVal fn As String, ByVal it As String, ctp As String, ctr As String, ctd As String)
        ''' <summary>
        ''' Called with onlyDownload True by DownloadForRead and with False by the edit paths
        ''' DoCheckOut, DownloadForEdit and UploadAfterEdit.
        ''' </summary>
        Protected MustOverride Sub CheckOutDocumentsFromServer(ByVal ui As UID, ByVal onlyDownload As Boolean)

        ''' <summary>
        ''' UploadFile calls this to discard a cache file whose target is missing on the server.
        ''' </summary>
        Public MustOverride Sub RemoveDocumentFromCache(ByVal fn As String)

    End Class

End Namespace
#End Region
