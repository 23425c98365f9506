Imports System.Runtime.InteropServices

''' <summary>
''' Window, wait and string helpers. Calls that name user32 work on Windows only.
''' </summary>
Public Class Utils

    Public Const SE_KEY As String = "Software\Unigraphics Solutions\Solid Edge"
    ''' <summary>
    ''' WParam of a window message sent by this application to itself ("SMAP").
    ''' </summary>
    Public Const MY_MESSAGE_KEY As Integer = &H534D4150
    Private Const PREVIEWS_FOLDER As String = "Previews"
    Private Const PREVIEWS2_FOLDER As String = "Previews2"

    ''' <summary>
    ''' The mutex is kept from AcquireSingleInstance until ReleaseSingleInstance; it is stored even
    ''' when another instance already owned the name.
    ''' </summary>
    Private Shared singleInstance As Threading.Mutex

    Private Declare Auto Function user32SendMessage Lib "user32" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Declare Auto Function user32PostMessage Lib "user32" Alias "PostMessage" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    ''' <summary>
    ''' Returning True lets EnumWindows or EnumChildWindows go on to the next window; returning
    ''' False stops the enumeration.
    ''' </summary>
    Private Delegate Function EnumWindowsProc(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
    Private Declare Function EnumWindows Lib "user32" (ByVal cb As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean
    Private Declare Function EnumChildWindows Lib "user32" (ByVal hWndParent As IntPtr, ByVal cb As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean
    Private Declare Auto Function GetWindowText Lib "user32" (ByVal hWnd As IntPtr, ByVal s As System.Text.StringBuilder, ByVal n As Integer) As Integer
    Private Declare Auto Function GetClassName Lib "user32" (ByVal hWnd As IntPtr, ByVal s As System.Text.StringBuilder, ByVal n As Integer) As Integer
    ''' <summary>
    ''' The Rectangle is filled in the order of a Win32 RECT (left, top, right, bottom), so Width
    ''' holds the right edge and Height the bottom edge in screen coordinates.
    ''' </summary>
    Private Declare Function GetWindowRect Lib "user32" (ByVal hWnd As IntPtr, ByRef r As Rectangle) As Boolean

    ''' <summary>
    ''' The screen's DPI divided by the 96 DPI baseline: 144 DPI gives 1.5 and 96 DPI gives 1.0.
    ''' </summary>
    Public Shared Function GetScreenRatioX() As Double
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return g.DpiX / 96.0
        End Using
    End Function

    Public Shared Function GetScreenRatioY() As Double
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return g.DpiY / 96.0
        End Using
    End Function

    Public Shared Function GetScreenRatioX2() As Double
        Return GetScreenRatioX()
    End Function

    Public Shared Function GetScreenRatioY2() As Double
        Return GetScreenRatioY()
    End Function

    ''' <summary>
    ''' The handle of an open window of this application with the caption, or IntPtr.Zero.
    ''' </summary>
    Public Shared Function FindWindow(ByVal strCaption As String) As IntPtr
        ' Only this process's open forms are searched, with an exact, case-sensitive caption
        ' match; the first match wins.
        For Each f As Form In Application.OpenForms
            If f.Text = strCaption Then Return f.Handle
        Next
        Return IntPtr.Zero
    End Function

    Public Shared Sub SetForegroundWindow(ByVal hWnd As IntPtr)
        ' FromHandle gives Nothing for a handle that is not a control of this application, so
        ' other windows are left alone; otherwise the form holding the control is activated.
        Dim c As Control = Control.FromHandle(hWnd)
        If c IsNot Nothing Then c.FindForm().Activate()
    End Sub

    Public Shared Function IsMyMessage(ByVal m As Message) As Boolean
        ' Only WParam is compared with MY_MESSAGE_KEY; the message number itself is not looked at.
        Return m.WParam.ToInt64() = MY_MESSAGE_KEY
    End Function

    ''' <summary>
    ''' With bWait, SendMessage blocks until the target window has handled the message and returns
    ''' its result; otherwise PostMessage queues it and Zero is returned whether or not the post
    ''' succeeded.
    ''' </summary>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer, ByVal bWait As Boolean) As IntPtr
        If bWait Then Return user32SendMessage(hWnd, msg, New IntPtr(wParam), New IntPtr(lParam))
        user32PostMessage(hWnd, msg, New IntPtr(wParam), New IntPtr(lParam))
        Return IntPtr.Zero
    End Function

    ''' <summary>
    ''' The first child of a top-level window that fits; Nothing and -1 match anything. The
    ''' found texts are returned in the ByRef arguments.
    ''' </summary>
    Public Shared Function SearchWindow(ByRef strCaption As String, ByRef strClass As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer,
                                        ByRef strTopText As String, ByRef strTopClass As String) As IntPtr
        Dim found As IntPtr = IntPtr.Zero
        ' VB lambdas cannot capture ByRef parameters, so the filters are copied into locals, and
        ' results are written back only after the enumeration.
        Dim caption As String = strCaption, cls As String = strClass, topText As String = strTopText, topCls As String = strTopClass
        ' A Nothing filter matches any window; a given text must equal the caption or class name
        ' exactly.
        Dim fits = Function(hw As IntPtr, t As String, c As String) (t Is Nothing OrElse WinText(hw, False) = t) AndAlso (c Is Nothing OrElse WinText(hw, True) = c)
        EnumWindows(Function(top, l)
                        If Not fits(top, topText, topCls) Then Return True
                        ' EnumChildWindows also visits grandchildren, so a match may lie at any
                        ' depth below the top-level window.
                        EnumChildWindows(top, Function(child, l2)
                                                  Dim r As Rectangle
                                                  GetWindowRect(child, r)
                                                  ' Because Width and Height hold the right and bottom
                                                  ' edges, subtracting X and Y gives the size; a child
                                                  ' from (10,20) to (110,70) matches x=10, y=20,
                                                  ' w=100, h=50.
                                                  If fits(child, caption, cls) AndAlso (x = -1 OrElse r.X = x) AndAlso (y = -1 OrElse r.Y = y) AndAlso (w = -1 OrElse r.Width - r.X = w) AndAlso (h = -1 OrElse r.Height - r.Y = h) Then
                                                      found = child
                                                      Return False
                                                  End If
                                                  Return True
                                              End Function, IntPtr.Zero)
                        ' No child of this top-level window fits, so the search goes on to the
                        ' next one.
                        If found = IntPtr.Zero Then Return True
                        topText = WinText(top, False) : topCls = WinText(top, True)
                        Return False
                    End Function, IntPtr.Zero)
        If found <> IntPtr.Zero Then
            ' The ByRef arguments are overwritten only on success; when nothing is found they keep
            ' what the caller passed.
            strCaption = WinText(found, False) : strClass = WinText(found, True) : strTopText = topText : strTopClass = topCls
        End If
        Return found
    End Function

    Private Shared Function WinText(ByVal hWnd As IntPtr, ByVal bClass As Boolean) As String
        ' At most 255 characters plus the terminator are read; longer captions and class names
        ' come back cut off.
        Dim sb As New System.Text.StringBuilder(256)
        If bClass Then GetClassName(hWnd, sb, sb.Capacity) Else GetWindowText(hWnd, sb, sb.Capacity)
        Return sb.ToString()
    End Function

    Public Shared Sub Sleep(ByVal ms As Integer)
        Threading.Thread.Sleep(ms)
    End Sub

    ''' <summary>
    ''' Lets the application handle its pending window messages.
    ''' </summary>
    Public Shared Sub MagicWait()
        ' DoEvents can run other event handlers, including ones that call back into the caller,
        ' before it returns.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Waits nMilliseconds, then handles the pending window messages.
    ''' </summary>
    Public Shared Sub MagicWait(ByVal nMilliseconds As Integer)
        ' The thread, usually the UI thread, is blocked for the whole sleep; only afterwards are
        ' messages pumped.
        Threading.Thread.Sleep(nMilliseconds)
        MagicWait()
    End Sub

    ''' <summary>
    ''' Waits until the named processes are idle (at most nMilliseconds each).
    ''' </summary>
    Public Shared Sub WaitFor(ByVal strProcess As String, ByVal nMilliseconds As Integer)
        ' With no process of that name the loop does nothing. The timeout applies to each process
        ' in turn, so several processes can take several times nMilliseconds.
        For Each p As Process In Process.GetProcessesByName(strProcess)
            Try
                ' WaitForInputIdle throws for processes without a message loop or that have
                ' exited; swallowing this lets the remaining processes still be waited for.
                p.WaitForInputIdle(nMilliseconds)
            Catch ex As Exception
            End Try
        Next
        MagicWait()
    End Sub

    Public Shared Sub MagicWaitFor(ByVal strProcess As String, Optional ByVal nSeconds As Double = 0)
        ' Seconds become milliseconds (1.5 gives 1500); the default 0 checks each process without
        ' waiting.
        WaitFor(strProcess, CInt(nSeconds * 1000))
    End Sub

    Public Shared Function AcquireSingleInstance() As Boolean
        Dim bNew As Boolean
        ' The name is per brand, so differently branded builds do not block each other. bNew is
        ' False when the mutex already existed, and then this call gains no ownership.
        singleInstance = New Threading.Mutex(True, "AlleVia.SMAP." & Branding.AppName, bNew)
        Return bNew
    End Function

    Public Shared Sub ReleaseSingleInstance()
        If singleInstance Is Nothing Then Return
        Try
            ' ReleaseMutex throws ApplicationException when this thread does not own the mutex, as
            ' after a failed acquire; catching it lets Close still run.
            singleInstance.ReleaseMutex()
        Catch ex As ApplicationException
        End Try
        singleInstance.Close()
        singleInstance = Nothing
    End Sub

    Public Shared Function Double2Str(ByVal d As Double) As String
        ' The invariant culture always writes "." as the decimal separator, so 1.5 gives "1.5"
        ' even where the locale would write "1,5".
        Return d.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Replaces each finds(i, 1) by its code finds(i, 0).
    ''' </summary>
    Public Shared Function ReplaceAll(ByVal s As String, ByVal finds As String(,)) As String
        ' Rows are applied in order, each on the result of the ones before it. Column 1 is the
        ' text searched for and must not be empty, since String.Replace throws on an empty search
        ' text.
        For i As Integer = 0 To finds.GetUpperBound(0)
            s = s.Replace(finds(i, 1), finds(i, 0))
        Next
        Return s
    End Function

    Public Shared Function ReplaceString(ByVal s As String, ByVal strFind As String, ByVal strReplace As String, ByVal comparison As StringComparison) As String
        ' An empty search text would match at every position and never advance, so s is returned
        ' unchanged.
        If String.IsNullOrEmpty(strFind) Then Return s
        Dim sb As New System.Text.StringBuilder()
        ' Matches do not overlap and the search resumes after each one: "aXbx" with "x", "-" and
        ' OrdinalIgnoreCase gives "a-" then "b-", and the empty tail makes "a-b-".
        Dim i As Integer = 0, j As Integer = s.IndexOf(strFind, comparison)
        Do While j >= 0
            sb.Append(s, i, j - i).Append(strReplace)
            i = j + strFind.Length
            j = s.IndexOf(strFind, i, comparison)
        Loop
        Return sb.Append(s.Substring(i)).ToString()
    End Function

    Public Shared Function GetPreviewPath() As String
        Return FileServer.BuildPath(Settings.StandardFolder, PREVIEWS_FOLDER)
    End Function

    Public Shared Function GetPreview2Path() As String
        Return FileServer.BuildPath(Settings.StandardFolder, PREVIEWS2_FOLDER)
    End Function

    Public Shared Sub CopyFileNameToClipboard(ByRef strFile As String)
        ' strFile is only read. Clipboard.SetText rejects a null or empty text and needs an STA
        ' thread.
        Clipboard.SetText(strFile)
    End Sub

    ''' <summary>
    ''' The picture of an image file, scaled when a size is given; Nothing for other files.
    ''' </summary>
    Public Shared Function ExtractPreview(ByVal strFile As String, ByVal nWidth As Integer, ByVal nHeight As Integer) As Bitmap
        Dim bmp As Bitmap
        Try
            bmp = FileServer.ReadBitmap(strFile)
        Catch ex As Exception
            Return Nothing
        End Try
        ' A missing or non-positive size returns the bitmap as read; the caller owns it.
        If nWidth <= 0 OrElse nHeight <= 0 Then Return bmp
        ' The source is disposed once the stretched copy exists; the aspect ratio is not kept.
        Using bmp
            Return New Bitmap(bmp, nWidth, nHeight)
        End Using
    End Function
    ''' <summary>
    ''' Encodes a stream's text for storing it in a document property (UTF-8 as Base64).
    ''' </summary>
    Public Shared Function CodeText(ByVal text As String) As String
        ' "abc" gives "YWJj".
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(text))
    End Function

    ''' <summary>
    ''' Reverses CodeText; text that is not Base64 comes back unchanged.
    ''' </summary>
    Public Shared Function DecodeText(ByVal text As String) As String
        Try
            ' Plain text that happens to be well-formed Base64, such as "abcd", is decoded as
            ' well.
            Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(text))
        Catch ex As FormatException
            Return text
        End Try
    End Function

End Class
