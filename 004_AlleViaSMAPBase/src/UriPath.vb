' Wraps a path that may be an absolute URI or a plain text path, exposing its parts and sending
' file-system questions to the object that fm selects from the URI scheme. The constructor tries
' to parse an absolute Uri; if that fails it keeps the text with slashes turned into backslashes
' and leaves uri as Nothing, which counts as local and relative. strPath is the single text form
' behind ToString, CompareTo, urlPath and the name and parent lookups. The exception types derived
' from MultiLangException are declared alongside it.
Option Strict Off

Imports AlleVia.Common
Imports System.IO

#Region " Common Exceptions "

Public Class PathNotFoundException
    Inherits MultiLangException
    Sub New(ByVal details As String)
        MyBase.New(details)
    End Sub

End Class

Public Class InvalidPathException
    Inherits MultiLangException
    Sub New(ByVal details As String)
        MyBase.New(details)
    End Sub
End Class


''' <summary>
''' The path of the locked file becomes the message text; the parameterless form relies on the
''' implicit call to the base parameterless constructor.
''' </summary>
Public Class FileLockedException
    Inherits MultiLangException
    Sub New(ByVal file As String)
        MyBase.New(file)
    End Sub


    Sub New()
    End Sub

End Class

Public Class EmptyRightsBufferException
    Inherits MultiLangException
    Sub New()

    End Sub
End Class

Public Class AccessDeniedException
    Inherits MultiLangException

    Sub New(ByVal msg As String)
        MyBase.New(msg)
    End Sub
End Class


#End Region

Public Class UriPath
    Implements IComparable

    Protected uri As Uri

    Private m_strPath As String = ""
    ''' <summary>
    ''' Filled on the first read of Seg and reused after that, so later reads skip the split.
    ''' </summary>
    Private m_seg() As String
#Region " Constructors "
    '2009/2/26
    Default Public ReadOnly Property UrlSubPath(ByVal nLevel As Integer) As String
        Get
            Dim strFullUnc As String
            strFullUnc = uri.Scheme & Uri.SchemeDelimiter & uri.Host
            For i As Integer = 0 To nLevel
                strFullUnc &= uri.Segments(i)
            Next

            Return strFullUnc

        End Get
    End Property

    Public ReadOnly Property SubCount() As Integer
        Get
            ' Counts Uri.Segments, including the leading "/", so it can differ from SegCount.
            Return uri.Segments.Length
        End Get
    End Property

    Protected ReadOnly Property strPath() As String
        Get
            If uri Is Nothing Then Return m_strPath

            ' File URIs give the platform local path; other schemes give the whole URI text.
            If uri.IsFile Then
                Return uri.LocalPath
            Else
                '.net 2.0 perl bug
                Return uri.ToString().Replace("///", "//")
            End If
        End Get
    End Property

    Protected ReadOnly Property Seg() As String()
        Get
            If m_seg Is Nothing Then
                Dim aSeg() As String
                ' Outer slashes and backslashes are trimmed before the split, so the string does
                ' not start with an empty piece.
                aSeg = strPath.Trim(New Char() {"\"c, "/"c}).Split(fm.Delimiter(0))

                '去掉主机名
                If IsLocal Then
                    '如果是本地路径，就没有主机名，只要从1开始就好了
                    ReDim m_seg(aSeg.Length - 2)
                    ' If the split yields only the skipped pieces, the upper bound becomes -1 and
                    ' the array is empty; with fewer pieces the ReDim fails, and SegCount and
                    ' Segment catch that.
                    Array.Copy(aSeg, 1, m_seg, 0, m_seg.Length)
                Else
                    ReDim m_seg(aSeg.Length - 3)
                    Array.Copy(aSeg, 2, m_seg, 0, m_seg.Length)
                End If
            End If

            Return m_seg
        End Get
    End Property

    Public ReadOnly Property SegCount() As Integer
        Get
            ' Any failure, whether from fm or a short path, is reported as zero segments.
            Try
                Return Seg.Length
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property Segment(ByVal i As Integer) As String
        Get
            ' An index out of range gives an empty string rather than an exception.
            Try
                Return Seg(i)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    Public Sub New(ByVal strUri As String)
        ' On success TryCreate fills uri; on failure the text is kept in m_strPath.
        If Not Uri.TryCreate(strUri, UriKind.Absolute, uri) Then
            If strUri Is Nothing Then strUri = ""
            Me.m_strPath = strUri.Replace("/"c, "\"c)
            uri = Nothing
        End If
    End Sub
#End Region

#Region " Properties  "
    Public ReadOnly Property fm() As BaseFileMan
        Get
            ' A local path always gets lfm; the tc scheme needs mfm to be set first, otherwise
            ' PlatformNotSupportedException names this path.
            Select Case FileSystem
                Case FILE_SYSTEM.LOCAL
                    Return FileServer.lfm
                Case FILE_SYSTEM.MANAGED
                    If FileServer.mfm Is Nothing Then
                        Throw New System.PlatformNotSupportedException(Me.ToString)
                    End If
                    Return FileServer.mfm

                Case Else
                    Throw New System.NotSupportedException
            End Select
        End Get
    End Property


    Public ReadOnly Property IsLocal() As Boolean
        Get
            If uri Is Nothing Then Return True
            Return uri.IsFile
        End Get
    End Property

    Public ReadOnly Property FileSystem() As FILE_SYSTEM
        Get
            If IsLocal Then

                Return FILE_SYSTEM.LOCAL

            Else
                ' The scheme is upper-cased so that matching ignores case; any other scheme throws
                ' NotSupportedException.
                Select Case uri.Scheme.ToUpper()
                    Case "FILE"
                        Return FILE_SYSTEM.LOCAL
                    Case "tc".ToUpper()
                        Return FILE_SYSTEM.MANAGED
                    Case Else
                        Throw New NotSupportedException(uri.Scheme)
                End Select
            End If
        End Get
    End Property

    Public ReadOnly Property IsRelative() As Boolean
        Get
            Return uri Is Nothing
        End Get
    End Property


    Public ReadOnly Property strLocalPath() As String
        Get
            ' A relative path has no mapping and gives an empty string; otherwise fm does the
            ' mapping.
            If uri Is Nothing Then
                Return ""
            Else
                Return fm.GetLocalPath(Me)
            End If

        End Get
    End Property
    Public ReadOnly Property uriLocalPath() As UriPath
        Get
            If uri Is Nothing Then
                Return Nothing
            Else
                ' Wraps the mapped text in a new UriPath, which is parsed by the constructor.
                Return New UriPath(fm.GetLocalPath(Me))
            End If
        End Get
    End Property
    ''' <summary>
    ''' 不带协议头的路径（不解码）
    ''' </summary>
    Public ReadOnly Property urlServerPath() As String
        Get
            Return uri.Host & uri.LocalPath
        End Get
    End Property

    ''' <summary>
    ''' 不带协议头的路径（解码）
    ''' </summary>
    Public ReadOnly Property strServerPath() As String
        Get
            ' Passes the host-plus-path text through DecodeURL.
            Return FileServer.DecodeURL(Me.urlServerPath)
        End Get
    End Property




    Public ReadOnly Property urlServer() As String
        Get
            Return Me.uri.Host
        End Get
    End Property

    Public ReadOnly Property strParent() As String
        Get
            Return fm.GetParentFolderName(strPath)
        End Get
    End Property

    Public ReadOnly Property strName() As String
        Get
            Return fm.GetFileName(strPath)
        End Get
    End Property

    ''' <summary>
    ''' 本路径的WEB请求用字符串，会对空格进行转化
    ''' </summary>
    Public ReadOnly Property urlPath() As String
        Get
            ' Only spaces are encoded; other characters pass through unchanged.
            Return strPath.Replace(" ", "%20")
        End Get
    End Property


#End Region


    Public Overrides Function ToString() As String
        Return strPath
    End Function


    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Returns 0 for paths that are equal ignoring case, otherwise orders them ignoring case.
        ' obj must be a UriPath.
        Return String.Compare(strPath.ToUpper(), CType(obj, UriPath).strPath.ToUpper(), StringComparison.Ordinal)
    End Function
End Class
