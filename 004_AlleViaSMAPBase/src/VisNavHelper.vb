Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks

''' <summary>
''' The visual navigation codes (VNC: numbers joined by dots, "1.4.2"; "" is the root) and what the
''' navigation folder of the standard folder keeps for them: the texts of the nodes per language in
''' navigation.xml and a picture per node, named after its code. Nodes that came with a library
''' are marked there; every other code is a user node, which the user may name, picture and delete.
''' Changes are written by AcceptChanges and dropped by RejectChanges.
''' </summary>
Public Class VisNavHelper
    Public Shared ReadOnly VNCRegEx As New Regex("^\d+(\.\d+)*$")
    Private Shared ReadOnly ImageExtensions() As String = {".png", ".jpg", ".jpeg", ".bmp", ".gif"}
    Private Shared m_ds As VisNavHelpSet

    Public Shared ReadOnly Property Folder As String
        Get
            Return FileServer.BuildPath(Settings.StandardFoldersAll(0), LocalLRS.GetStr("strVisNavFolder", "Navigation"))
        End Get
    End Property

    Private Shared ReadOnly Property TextsPath As String
        Get
            Return FileServer.BuildPath(Folder, "navigation.xml")
        End Get
    End Property

    ''' <summary>
    ''' The picture shown for a node that has none.
    ''' </summary>
    Public Shared ReadOnly Property ImageTemplatePath As String
        Get
            Return FileServer.BuildPath(Folder, "template.png")
        End Get
    End Property

    ''' <summary>
    ''' The node texts, read from navigation.xml on first use.
    ''' </summary>
    Public Shared ReadOnly Property ds As VisNavHelpSet
        Get
            If m_ds Is Nothing Then
                m_ds = New VisNavHelpSet
                If FileServer.FileExists(TextsPath) Then FileServer.ReadXML(m_ds, TextsPath)
                m_ds.AcceptChanges()
            End If
            Return m_ds
        End Get
    End Property

    Public Shared Function IsValidVNC(ByVal vnc As String) As Boolean
        Return vnc IsNot Nothing AndAlso VNCRegEx.IsMatch(vnc)
    End Function

    ''' <summary>
    ''' "1.4.2" gives "1.4"; a code of one level gives the root "".
    ''' </summary>
    Public Shared Function GetNodeParent(ByVal vnc As String) As String
        Dim i As Integer = vnc.LastIndexOf("."c)
        Return If(i < 0, "", vnc.Substring(0, i))
    End Function

    ''' <summary>
    ''' "1.4.2" gives "2".
    ''' </summary>
    Public Shared Function GetNodeEnd(ByVal vnc As String) As String
        Return vnc.Substring(vnc.LastIndexOf("."c) + 1)
    End Function

    Public Shared Function NodeExists(ByVal vnc As String) As Boolean
        Return ds.NavText.Select(String.Format("vnc = '{0}'", vnc.Replace("'", "''"))).Length > 0
    End Function

    Public Shared Function IsUserNode(ByVal vnc As String) As Boolean
        Return ds.NavText.Select(String.Format("vnc = '{0}' and library = true", vnc.Replace("'", "''"))).Length = 0
    End Function

    ''' <summary>
    ''' The node's text in that language, "" when it has none.
    ''' </summary>
    Public Shared Function GetNodeText(ByVal vnc As String, ByVal lang As AlleVia.Common.Language) As String
        Dim r As VisNavHelpSet.NavTextRow = ds.NavText.FindByvnclang(vnc, CInt(lang))
        Return If(r Is Nothing, "", r.text)
    End Function

    Public Shared Sub SaveUserNode(ByVal vnc As String, ByVal lang As AlleVia.Common.Language, ByVal text As String)
        Dim r As VisNavHelpSet.NavTextRow = ds.NavText.FindByvnclang(vnc, CInt(lang))
        If r Is Nothing Then
            ds.NavText.AddNavTextRow(vnc, CInt(lang), text, False)
        ElseIf Not r.library Then
            r.text = text
        End If
    End Sub

    ''' <summary>
    ''' Drops the texts and the picture of a user node; library nodes stay.
    ''' </summary>
    Public Shared Sub DeleteUserNode(ByVal vnc As String)
        If Not IsUserNode(vnc) Then Return
        For Each r As DataRow In ds.NavText.Select(String.Format("vnc = '{0}'", vnc.Replace("'", "''")))
            r.Delete()
        Next
        Dim img As String = FindNodeImagePath(vnc, False)
        If img IsNot Nothing Then FileServer.DeleteFile(img)
    End Sub

    ''' <summary>
    ''' The first free end code below parentVnc ("3" when parentVnc.1 and parentVnc.2 are taken).
    ''' </summary>
    Public Shared Function NewEndUserNode(ByVal parentVnc As String) As String
        Dim i As Integer = 1
        While NodeExists(If(parentVnc = "", "", parentVnc & ".") & i)
            i += 1
        End While
        Return i.ToString
    End Function

    ''' <summary>
    ''' The path of the node's picture; Nothing when it has none, or when it is a library node and
    ''' bLibrary is False.
    ''' </summary>
    Public Shared Function FindNodeImagePath(ByVal vnc As String, ByVal bLibrary As Boolean) As String
        If Not bLibrary AndAlso Not IsUserNode(vnc) Then Return Nothing
        For Each ext As String In ImageExtensions
            Dim p As String = FileServer.BuildPath(Folder, vnc & ext)
            If FileServer.FileExists(p) Then Return p
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Makes the picture at strImage the node's picture; False (with a message when bShowError)
    ''' when it cannot be copied.
    ''' </summary>
    Public Shared Function ChangeImage(ByVal strImage As String, ByVal vnc As String, ByVal bShowError As Boolean) As Boolean
        Try
            Dim old As String = FindNodeImagePath(vnc, True)
            Dim target As String = FileServer.BuildPath(Folder, vnc & Path.GetExtension(strImage).ToLowerInvariant)
            If String.Equals(old, strImage, StringComparison.OrdinalIgnoreCase) Then Return True
            FileServer.CreateDirIfNotExist(Folder)
            If old IsNot Nothing Then FileServer.DeleteFile(old)
            FileServer.Copy(strImage, target, True)
            Return True
        Catch ex As Exception
            If bShowError Then MessageBox.Show(ex.Message, Branding.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lets the user pick a picture; "" when none is chosen.
    ''' </summary>
    Public Shared Function BrowseForVisNavImageAsync(ByVal strPath As String, ByVal owner As IWin32Window) As Task(Of String)
        Dim p As String = If(strPath, "")
        If Not FileServer.Browse(owner, p, LocalLRS.GetStr("strSelectPicture", "Picture"), FileServer.BROWSE_STYLE.OPEN,
                                 "Pictures|*" & String.Join(";*", ImageExtensions), "", True) Then p = ""
        Return Task.FromResult(p)
    End Function

    ''' <summary>
    ''' Writes the node texts to navigation.xml.
    ''' </summary>
    Public Shared Sub AcceptChanges()
        If m_ds Is Nothing Then Return
        FileServer.CreateDirIfNotExist(Folder)
        m_ds.AcceptChanges()
        FileServer.WriteXML(m_ds, TextsPath)
    End Sub

    Public Shared Sub RejectChanges()
        If m_ds IsNot Nothing Then m_ds.RejectChanges()
    End Sub
End Class

''' <summary>
''' The texts of the navigation nodes: one row per code and language; library marks the nodes that
''' came with a library.
''' </summary>
Public Class VisNavHelpSet
    Inherits DataSet

    Public ReadOnly Property NavText As New NavTextDataTable

    Public Sub New()
        DataSetName = "VisNavHelpSet"
        Tables.Add(NavText)
    End Sub

    Public Class NavTextDataTable
        Inherits AlleVia.Common.Streams.Datasets.TypedTable(Of NavTextRow)

        Public Sub New()
            MyBase.New("NavText", {"vnc", "lang"}, "vnc", GetType(String), "lang", GetType(Integer), "text", GetType(String), "library", GetType(Boolean))
        End Sub

        Public Function AddNavTextRow(ByVal vnc As String, ByVal lang As Integer, ByVal text As String, ByVal library As Boolean) As NavTextRow
            Return AddRow(vnc, lang, text, library)
        End Function

        Public Function FindByvnclang(ByVal vnc As String, ByVal lang As Integer) As NavTextRow
            Return Find(vnc, lang)
        End Function
    End Class

    Public Class NavTextRow
        Inherits DataRow

        Public Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public ReadOnly Property vnc As String
            Get
                Return CStr(Me("vnc"))
            End Get
        End Property

        Public Property text As String
            Get
                Return CStr(Me("text"))
            End Get
            Set(ByVal value As String)
                Me("text") = value
            End Set
        End Property

        Public ReadOnly Property library As Boolean
            Get
                Return CBool(Me("library"))
            End Get
        End Property
    End Class
End Class
