' Wraps a running or newly created Excel application, driven through late-bound COM, in the nested
' classes Book, Sheet, Cell and Range, which expose workbooks, worksheets and cells by index, name
' or address. The application object m_xls and its process m_proc are Shared, so every ExcelMan
' instance and every wrapper it hands out talks to the same Excel instance. The constructor calls
' InitCulture and then Refresh, which attaches to or creates that instance. Almost every member
' brackets its COM work with BeforeCall and AfterCall inside Try/Finally, switching the thread
' culture to the Office culture and back. Accessors wait for the Excel process to go input-idle,
' or retry a probe property, before returning the COM object.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Globalization

Public Class ExcelMan
    Implements System.Collections.IEnumerable

    ''' <summary>
    ''' Culture captured by InitCulture before any switch; AfterCall restores it. Both fields stay
    ''' Nothing unless InitCulture sets them, and then BeforeCall and AfterCall do nothing.
    ''' </summary>
    Private Shared ciCurrent As CultureInfo
    ''' <summary>
    ''' Culture used while COM calls run. Because CStr and numeric conversions use the thread
    ''' culture, values read from cells are formatted with this culture, not the caller's.
    ''' </summary>
    Private Shared ciOffice As CultureInfo

    ''' <summary>
    ''' Sets the Office culture on the current thread only, so callers on other threads are
    ''' unaffected.
    ''' </summary>
    Private Shared Sub BeforeCall()
        If Not ciOffice Is Nothing Then
            System.Threading.Thread.CurrentThread.CurrentCulture = ciOffice
        End If
    End Sub

    ''' <summary>
    ''' Restores the culture captured once by InitCulture, not the one in force when BeforeCall ran.
    ''' A culture set on the thread after InitCulture is therefore replaced by the captured one
    ''' after the next wrapped call.
    ''' </summary>
    Private Shared Sub AfterCall()
        If Not ciCurrent Is Nothing Then
            System.Threading.Thread.CurrentThread.CurrentCulture = ciCurrent
        End If
    End Sub

    ''' <summary>
    ''' Zero means the registry has not been probed yet; after the first read the property returns
    ''' the cached value without touching the registry again.
    ''' </summary>
    Private Shared m_ExcelVersion As Integer = 0
    Public Shared ReadOnly Property ExcelVersion() As Integer
        Get
            If m_ExcelVersion = 0 Then
                Try
                    ' Probes Office versions from 16 down to 11 in the 64-bit registry view and
                    ' stops at the first Excel key that opens with a nonzero handle. Example: if
                    ' only 15.0\Excel exists, 16 fails, 15 succeeds and the loop exits with 15.
                    m_ExcelVersion = 16
                    Do
                        If Not RegServer.OpenSubKey(Microsoft.Win32.Registry.LocalMachine, "SOFTWARE\Microsoft\Office\" & CStr(m_ExcelVersion) & ".0\Excel", False, RegServer.RegWow64Options.KEY_WOW64_64KEY).Equals(IntPtr.Zero) Then
                            Exit Do
                        End If

                        m_ExcelVersion -= 1
                    Loop While m_ExcelVersion >= 11

                    ' Falling below 11 means no key was found in the 64-bit view, so the same
                    ' 16-to-11 scan is repeated in the 32-bit view.
                    If m_ExcelVersion < 11 Then
                        m_ExcelVersion = 16
                        Do
                            If Not RegServer.OpenSubKey(Microsoft.Win32.Registry.LocalMachine, "SOFTWARE\Microsoft\Office\" & CStr(m_ExcelVersion) & ".0\Excel", False, RegServer.RegWow64Options.KEY_WOW64_32KEY).Equals(IntPtr.Zero) Then
                                Exit Do
                            End If

                            m_ExcelVersion -= 1
                        Loop While m_ExcelVersion >= 11
                    End If

                    ' No key found in either view gives 14, so the cached value always lies
                    ' between 11 and 16.
                    If m_ExcelVersion < 11 Then
                        m_ExcelVersion = 14
                    End If

                Catch ex As Exception
                    ' Any registry failure also yields 14; the value is still cached, so the probe
                    ' is not retried.
                    m_ExcelVersion = 14
                End Try
            End If
            Return m_ExcelVersion
        End Get
    End Property

#Region " Book Enumerator "

    ''' <summary>
    ''' Backs For Each over the application's workbooks; each enumeration gets its own BookEnum
    ''' cursor.
    ''' </summary>
    Protected Function GetEnumerator() As System.Collections.IEnumerator
        Return New BookEnum(Me)
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Cursor over workbooks by 1-based index. It starts at 0 so that the first MoveNext lands on
    ''' workbook 1, as the IEnumerator contract requires.
    ''' </summary>
    Protected Class BookEnum
        Implements System.Collections.IEnumerator

        Protected xls As ExcelMan
        Protected i As Integer = 0
        Public Sub New(ByRef xls As ExcelMan)
            Me.xls = xls
        End Sub
        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                ' Builds a new Book wrapper on every read, and Books returns Nothing rather than
                ' throwing if the index has become invalid.
                Return xls.Books(i)
            End Get
        End Property
        ''' <summary>
        ''' BookCount is read again on every step, so workbooks opened or closed during a loop move
        ''' the end point. Example: with 2 books, i becomes 1, then 2 (True), then 3, which exceeds
        ''' 2 and ends the loop.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            i += 1
            If i > xls.BookCount Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Back to 0 so the next MoveNext starts again at workbook 1.
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            i = 0
        End Sub
    End Class

    ''' <summary>
    ''' Wraps one workbook COM object. Sheet lookups return Sheet wrappers over its Worksheets
    ''' collection.
    ''' </summary>
    Public Class Book
        Implements System.Collections.IEnumerable

#Region " Sheet Enumerator "

        ''' <summary>
        ''' Enumerates worksheets in Excel's order through SheetEnum.
        ''' </summary>
        Protected Function GetEnumerator() As System.Collections.IEnumerator
            Return New SheetEnum(Me)
        End Function

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' Pairs Sheets(i), which indexes Worksheets, with the Worksheets count, so chart sheets are skipped.
        ''' </summary>
        Protected Class SheetEnum
            Implements System.Collections.IEnumerator

            Protected wbk As Book
            Protected i As Integer = 0
            Public Sub New(ByRef wbk As Book)
                Me.wbk = wbk
            End Sub
            Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
                Get
                    Return wbk.Sheets(i)
                End Get
            End Property
            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                i += 1
                ' Reads the count through the Book's wbk property, so every step also waits for
                ' Excel to go input-idle.
                If i > wbk.wbk.Worksheets.Count Then Return False
                Return True
            End Function
            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                i = 0
            End Sub
        End Class
#End Region

        ''' <summary>
        ''' Raw workbook COM object, stored as given by the constructor and never replaced.
        ''' </summary>
        Protected m_wbk As Object 'Excel.Workbook
        Public ReadOnly Property wbk() As Object ' Excel.Workbook
            Get
                ' Waits up to PROC_TIMEOUT milliseconds for Excel to accept input. The Boolean
                ' result is ignored, so after a timeout the object is still returned and the call
                ' goes ahead.
                If Not proc Is Nothing Then proc.WaitForInputIdle(PROC_TIMEOUT)
                Return m_wbk
            End Get
        End Property

        ''' <summary>
        ''' No check is made, so a Nothing object only fails later when a member uses it.
        ''' </summary>
        Public Sub New(ByVal obj As Object)
            m_wbk = obj
        End Sub

        ''' <summary>
        ''' Counts the whole Sheets collection, unlike SheetEnum and the Sheets indexers, which work
        ''' on Worksheets only.
        ''' </summary>
        Public Property SheetCount() As Integer
            Get
                Try
                    ExcelMan.BeforeCall()
                    Return wbk.Sheets.Count
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As Integer)
                ' Deletes the last sheet or appends one per pass and re-reads the count each time.
                ' Example: going from 3 to 1 deletes sheet 3 and then sheet 2.
                Do Until SheetCount = value
                    If SheetCount > value Then
                        Try
                            ExcelMan.BeforeCall()
                            wbk.Sheets(wbk.Sheets.Count).Delete()
                        Finally
                            ExcelMan.AfterCall()
                        End Try
                    Else
                        AddSheet()
                    End If
                Loop
            End Set
        End Property

        ''' <summary>
        ''' 1-based index into Worksheets. Any COM error, such as an index out of range, returns
        ''' Nothing instead of throwing.
        ''' </summary>
        Default Public ReadOnly Property Sheets(ByVal iSheet As Integer) As Sheet
            Get
                Try
                    ExcelMan.BeforeCall()
                    Return New Sheet(wbk.Worksheets(iSheet))
                Catch
                    Return Nothing
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Looks the worksheet up by its tab name; an unknown name returns Nothing.
        ''' </summary>
        Default Public ReadOnly Property Sheets(ByVal strSheet As String) As Sheet
            Get
                Try
                    ExcelMan.BeforeCall()
                    Return New Sheet(wbk.Worksheets(strSheet))
                Catch
                    Return Nothing
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
        End Property


        ''' <summary>
        ''' Excel's Sheets.Add takes Before as its first argument and After as its second. bFirst
        ''' inserts before sheet 1; otherwise the first argument is left empty so the new sheet goes
        ''' after the last one.
        ''' </summary>
        Public Function AddSheet(Optional ByVal bFirst As Boolean = False) As Sheet
            Try
                ExcelMan.BeforeCall()
                If bFirst Then
                    Return New Sheet(wbk.Sheets.Add(wbk.Sheets(1)))
                End If
                Return New Sheet(wbk.Sheets.Add(, wbk.Sheets(wbk.Sheets.Count)))
            Finally
                ExcelMan.AfterCall()
            End Try
        End Function

        ''' <summary>
        ''' Clamps the position first. Example: with 3 sheets, nAfter 10 becomes 3 and the sheet is
        ''' added at the end, while nAfter 0 or less falls through to the Boolean overload and adds
        ''' the sheet at the front.
        ''' </summary>
        Public Function AddSheet(ByVal nAfter As Integer) As Sheet
            Try
                ExcelMan.BeforeCall()
                If nAfter > SheetCount Then nAfter = SheetCount
                If nAfter < 1 Then Return AddSheet(True)
                Return New Sheet(wbk.Sheets.Add(, wbk.Sheets(nAfter)))
            Finally
                ExcelMan.AfterCall()
            End Try
        End Function

        Public Property ActiveSheet() As Sheet
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' Goes back through the name-based Worksheets lookup. If the active sheet is
                    ' not a worksheet, that lookup fails and Nothing is returned.
                    Return Sheets(CStr(wbk.ActiveSheet.Name))
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As Sheet)
                Try
                    ExcelMan.BeforeCall()
                    ' Activation is delegated to the Sheet wrapper; assigning Nothing raises an
                    ' exception here.
                    value.Activate()
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        Public ReadOnly Property Name() As String
            Get
                Try
                    ExcelMan.BeforeCall()
                    Return wbk.Name
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' FullName includes the directory. OpenBook compares it with the requested
                    ' file to decide whether the open workbook is the same file.
                    Return wbk.FullName
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
        End Property

        Public Sub Save()
            Try
                ExcelMan.BeforeCall()
                wbk.Save()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' On Excel 12 or later a target ending in xls is saved with the legacy format code. Every
        ''' other case goes to SaveAs, which applies the same mapping for XLS along with the other
        ''' extensions.
        ''' </summary>
        Public Sub SaveAsCompatible(ByVal strFile As String)
            Try
                ExcelMan.BeforeCall()
                If ExcelMan.ExcelVersion >= 12 AndAlso FileServer.GetExtensionName(strFile).ToLower = "xls" Then
                    wbk.SaveAs(strFile, &H38) 'msoFileFormatXLS
                Else
                    SaveAs(strFile)
                End If
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        Public Sub SaveAs(ByVal strFile As String)
            Try
                ExcelMan.BeforeCall()
                ' Only versions 12 and up get an explicit format code chosen from the extension,
                ' compared case-insensitively through ToUpper. Unknown extensions, and all saves
                ' on older versions, leave the format to Excel.
                If ExcelMan.ExcelVersion >= 12 Then
                    Select Case FileServer.GetExtensionName(strFile).ToUpper
                        Case "XLS"
                            wbk.SaveAs(strFile, &H38) 'msoFileFormatXLS
                        Case "XLSX"
                            wbk.SaveAs(strFile, &H33) 'msoFileFormatXLSX
                        Case "XLSM"
                            wbk.SaveAs(strFile, &H34) 'msoFileFormatXLSM
                        Case "XLSB"
                            wbk.SaveAs(strFile, &H32) 'msoFileFormatXLSB
                        Case Else
                            wbk.SaveAs(strFile)
                    End Select
                Else
                    wbk.SaveAs(strFile)
                End If
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        Public Sub Close()
            Try
                ExcelMan.BeforeCall()
                ' Close is called with no arguments, so saving unsaved changes is left to Excel's
                ' own handling.
                wbk.Close()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Wraps one worksheet COM object. Cell reads and writes, row and column layout, merging,
    ''' formatting and row or column insertion all go through the retrying sht accessor.
    ''' </summary>
    Public Class Sheet

        Protected m_sht As Object 'Excel.Worksheet
        Protected ReadOnly Property sht() As Object 'Excel.Worksheet
            Get
                ' Polls the sheet's Name every 50 ms until a call succeeds. With PROC_TIMEOUT 2000
                ' it gives up once i reaches 41 (41 × 50 = 2050 > 2000), after 42 attempts and
                ' about two seconds. The last COM error is kept as the inner exception.
                Dim i As Integer = 0
                Do
                    Try
                        Dim sName As String = m_sht.Name
                        Exit Do
                    Catch ex As Exception
                        If i * 50 > PROC_TIMEOUT Then
                            Throw New Exception("Excel object access timed out.", ex)
                        End If
                    End Try
                    System.Threading.Thread.Sleep(50)
                    i += 1
                Loop

                Return m_sht
            End Get
        End Property

        ''' <summary>
        ''' Alphabet used by GetColumnName to build column letters.
        ''' </summary>
        Protected Const abc As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Public Const RANGE_SHEET_OLD As String = "A1:IV65536" '256 cols, 65536 rows
        Public Const RANGE_SHEET_ALL As String = "A1:XFD1048576" '16384 cols, 1048576 rows

        ''' <summary>
        ''' Stores the COM object as given; a Nothing object makes every later sht read time out.
        ''' </summary>
        Public Sub New(ByVal obj As Object)
            m_sht = obj
        End Sub

        ' Properties

        Public Property Name() As String
            Get
                ' Through sht, so a busy Excel is retried for about two seconds before this read
                ' fails.
                Try
                    ExcelMan.BeforeCall()
                    Return sht.Name
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    ExcelMan.BeforeCall()
                    sht.Name = value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        ' Read-only ExcelMan version-dependent constants

        Public Shared ReadOnly Property ROW_MAX() As Integer
            Get
                ' Versions above 11 have the larger grid; 11 itself keeps the 65536-row limit.
                ' ExcelVersion is cached, so this costs no registry access after the first call.
                If ExcelMan.ExcelVersion > 11 Then
                    Return 1048576
                Else
                    Return 65536
                End If
            End Get
        End Property

        Public Shared ReadOnly Property COL_MAX() As Integer
            Get
                If ExcelMan.ExcelVersion > 11 Then
                    Return 16384
                Else
                    Return 256
                End If
            End Get
        End Property

        ' Indexers

        Default Public Property Cell(ByVal row As Integer, ByVal col As Integer, Optional ByVal forceTrim As Boolean = True) As String
            Get
                ' Only the upper bounds are checked, and only in the getter; zero or negative
                ' indices and all writes are left to Excel to reject.
                If row > Sheet.ROW_MAX Then Throw New ExcelRowException(col)
                If col > Sheet.COL_MAX Then Throw New ExcelColumnException(row)

                Try
                    ExcelMan.BeforeCall()
                    ' Trim removes leading and trailing spaces after CStr, which formats numbers
                    ' and dates in the Office culture BeforeCall has just set.
                    If forceTrim Then
                        Return Trim(CStr(sht.Cells.Item(row, col).Value))
                    End If

                    Return CStr(sht.Cells.Item(row, col).Value)
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    ExcelMan.BeforeCall()
                    ' Writes to the cell object through its default member, with no trimming and
                    ' no bounds check.
                    sht.Cells.Item(row, col) = value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The address is an A1-style reference passed straight to Range; with a multi-cell
        ''' reference the CStr conversion of the result is left to the runtime.
        ''' </summary>
        Default Public Property Cell(ByVal sAddress As String, Optional ByVal forceTrim As Boolean = True) As String
            Get
                Try
                    ExcelMan.BeforeCall()
                    If forceTrim Then
                        Return Trim(CStr(sht.range(sAddress).Value))
                    End If

                    Return CStr(sht.range(sAddress).Value)
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    ExcelMan.BeforeCall()
                    sht.range(sAddress).Value = value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Returns the 1-based column of the first cell of the reference. Example: "C5" gives 3,
        ''' and "B2:D4" gives 2.
        ''' </summary>
        Public ReadOnly Property CellColumn(ByVal sAddress As String) As Integer
            Get
                Try
                    ExcelMan.BeforeCall()
                    Return sht.range(sAddress).column
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns a Cell wrapper for one cell, which gives access to style, colors, validation and
        ''' clipboard operations.
        ''' </summary>
        Public ReadOnly Property Cells(ByVal row As Integer, ByVal col As Integer) As Cell
            Get
                Try
                    ExcelMan.BeforeCall()
                    Return New Cell(sht.Cells.Item(row, col))
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Applies the style first and then writes the raw value through CellObject, so the value
        ''' is stored untrimmed.
        ''' </summary>
        Public WriteOnly Property Cells(ByVal row As Integer, ByVal col As Integer, ByVal cs As CELL_STYLE) As String
            Set(ByVal Value As String)
                Try
                    ExcelMan.BeforeCall()
                    With New Cell(sht.Cells.Item(row, col))
                        .Style = cs
                        .CellObject.value = Value
                    End With
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Writes the value first and the style second, the reverse of the write-only Cells
        ''' overload; the resulting cell is the same.
        ''' </summary>
        Default Public WriteOnly Property Cell(ByVal row As Integer, ByVal col As Integer, ByVal cs As CELL_STYLE) As String
            Set(ByVal value As String)
                Try
                    ExcelMan.BeforeCall()
                    With Cells(row, col)
                        .Value = value
                        .Style = cs
                    End With
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Goes through Cell.Style. The getter only rebuilds the CENTER, LEFT, BOLD and ITALIC
        ''' bits, so a style written as H1 reads back without its kind bits.
        ''' </summary>
        Public Property Style(ByVal row As Integer, ByVal col As Integer) As CELL_STYLE
            Get
                Try
                    ExcelMan.BeforeCall()
                    Return Cells(row, col).Style
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal Value As CELL_STYLE)
                Try
                    ExcelMan.BeforeCall()
                    Cells(row, col).Style = Value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        ' Methods

        Public Sub Activate()
            Try
                ExcelMan.BeforeCall()
                sht.Activate()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        Public Sub ColumnFit(ByVal col As Integer)
            Try
                ExcelMan.BeforeCall()
                ' AutoFit sizes the column to its current contents; cells filled later are not
                ' refitted.
                sht.Columns(col).AutoFit()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        Public Sub RowFit(ByVal row As Integer)
            Try
                ExcelMan.BeforeCall()
                sht.Rows(row).AutoFit()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        Public Property ColumnWidth(ByVal col As Integer) As Integer
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' CInt rounds the fractional width Excel reports. Example: 8.43 becomes 8, and
                    ' writing 8 back narrows the column slightly.
                    Return CInt(sht.Columns(col).ColumnWidth)
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    ExcelMan.BeforeCall()
                    sht.Columns(col).ColumnWidth = Value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        Public Property ColumnHidden(ByVal col As Integer) As Boolean
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' CBool converts the late-bound Hidden value for the caller.
                    Return CBool(sht.Columns(col).Hidden)
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal Value As Boolean)
                Try
                    ExcelMan.BeforeCall()
                    sht.Columns(col).Hidden = Value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        Public Property RowHeight(ByVal row As Integer) As Integer
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' Row heights are in points and are rounded the same way. Example: 15.75
                    ' becomes 16.
                    Return CInt(sht.Rows(row).RowHeight)
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    ExcelMan.BeforeCall()
                    sht.Rows(row).RowHeight = Value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        Public ReadOnly Property Range(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As ExcelMan.Range
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' Builds the block from two corner cells. The result is a Range wrapper, so
                    ' Cell members such as Style or Borders act on every cell in it.
                    Return New ExcelMan.Range(sht.Range(sht.Cells(row1, col1), sht.Cells(row2, col2)))
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
        End Property

        Public Sub MergeRows(ByVal col As Integer, ByVal row1 As Integer, ByVal row2 As Integer)
            Try
                ExcelMan.BeforeCall()
                ' Merges one column's cells from row1 to row2 and pins the merged text to the top
                ' left.
                Dim r As Object = sht.Range(sht.Cells(row1, col), sht.Cells(row2, col))
                r.Merge()
                r.HorizontalAlignment = ALIGN.LEFT
                r.VerticalAlignment = ALIGN.TOP
                ' Drops the local reference to the range COM object once the merge is done.
                r = Nothing
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        Public Property MergedCell(ByVal row As Integer, ByVal col As Integer) As String
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' A merged block keeps its value in its top-left cell, so reading Item(1, 1)
                    ' of MergeArea works from any cell in the block. An unmerged cell is its own
                    ' merge area.
                    Return Trim(sht.Cells(row, col).MergeArea.Item(1, 1).Value)
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    ExcelMan.BeforeCall()
                    ' Writing also goes to the top-left cell, the only place a merged block can
                    ' hold a value.
                    sht.Cells(row, col).MergeArea.Item(1, 1) = Value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Converts a 1-based column number into letters and supports one or two letters, columns 1
        ''' to 702. Example: 28 gives (27 Mod 26) = 1, "B", with prefix ((27 \ 26) - 1) = 0, "A", so
        ''' "AB"; 53 gives "BA".
        ''' </summary>
        Public Shared Function GetColumnName(ByVal col As Integer) As String
            Dim s As String = ""
            s = Sheet.abc.Chars((col - 1) Mod Sheet.abc.Length)
            If col > Sheet.abc.Length Then s = Sheet.abc.Chars(((col - 1) \ Sheet.abc.Length) - 1) & s
            Return s
        End Function

        Public Sub Delete()
            Try
                ExcelMan.BeforeCall()
                ' Bypasses the sht retry and then clears m_sht. Any later use of this wrapper
                ' through sht fails after the two-second timeout.
                m_sht.Delete()
                m_sht = Nothing
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' "@" is Excel's Text number format, so later entries are stored as typed and not
        ''' converted to numbers or dates.
        ''' </summary>
        Public Sub ResetFormat(Optional ByVal range As String = RANGE_SHEET_ALL)
            Try
                ExcelMan.BeforeCall()
                ' The full-sheet default is replaced by the 256-column, 65536-row block on
                ' versions 11 and below, whose sheets are no larger than that.
                If range = RANGE_SHEET_ALL Then
                    If ExcelMan.ExcelVersion > 11 Then
                        sht.Range(RANGE_SHEET_ALL).NumberFormat = "@"
                    Else
                        sht.Range(RANGE_SHEET_OLD).NumberFormat = "@"
                    End If
                Else
                    sht.Range(range).NumberFormat = "@"
                End If
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' Range.Clear removes contents and formatting together; the same full-sheet substitution
        ''' applies as in ResetFormat.
        ''' </summary>
        Public Sub Clear(Optional ByVal range As String = RANGE_SHEET_ALL)
            Try
                ExcelMan.BeforeCall()
                If range = RANGE_SHEET_ALL Then
                    If ExcelMan.ExcelVersion > 11 Then
                        sht.Range(RANGE_SHEET_ALL).Clear()
                    Else
                        sht.Range(RANGE_SHEET_OLD).Clear()
                    End If
                Else
                    sht.Range(range).Clear()
                End If
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' Works through selection, so the sheet is activated and its selection moved as a side
        ''' effect. The new row is inserted at nAtRow and existing rows shift down.
        ''' </summary>
        Public Sub AddRow(ByVal nAtRow As Integer)
            Try
                ExcelMan.BeforeCall()
                sht.Activate()
                sht.Cells.Item(nAtRow, 1).Select()
                ExcelMan.xls.Selection.EntireRow.Insert()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' Same selection-based approach for columns; existing columns at and after nAtCol shift
        ''' right.
        ''' </summary>
        Public Sub AddCol(ByVal nAtCol As Integer)
            Try
                ExcelMan.BeforeCall()
                sht.Activate()
                sht.Cells.Item(1, nAtCol).Select()
                ExcelMan.xls.Selection.EntireColumn.Insert()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' Removes the entire row through the selection; rows below move up.
        ''' </summary>
        Public Sub DeleteRow(ByVal nRow As Integer)
            Try
                ExcelMan.BeforeCall()
                sht.Activate()
                sht.Cells.Item(nRow, 1).Select()
                ExcelMan.xls.Selection.EntireRow.Delete()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' Removes the entire column through the selection; columns to the right move left.
        ''' </summary>
        Public Sub DeleteCol(ByVal nCol As Integer)
            Try
                ExcelMan.BeforeCall()
                sht.Activate()
                sht.Cells.Item(1, nCol).Select()
                ExcelMan.xls.Selection.EntireColumn.Delete()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Wraps a single cell or, through Range, a block of cells, with style, colour, border,
    ''' validation and clipboard members.
    ''' </summary>
    Public Class Cell

        ''' <summary>
        ''' Operator values passed to Validation.Add, which is late-bound and so receives plain
        ''' integers.
        ''' </summary>
        Public Enum XlFormatConditionOperator
            xlBetween = 1
            xlNotBetween = 2
            xlEqual = 3
            xlNotEqual = 4
            xlGreater = 5
            xlLess = 6
            xlGreaterEqual = 7
            xlLessEqual = 8
        End Enum

        ''' <summary>
        ''' Validation type values; m_SetComboBox uses the list type.
        ''' </summary>
        Public Enum XlDVType
            xlValidateCustom = 7
            xlValidateDate = 4
            xlValidateDecimal = 2
            xlValidateInputOnly = 0
            xlValidateList = 3
            xlValidateTextLength = 6
            xlValidateTime = 5
            xlValidateWholeNumber = 1
        End Enum

        ''' <summary>
        ''' Alert styles for invalid entries; m_SetComboBox uses the stop style, which rejects
        ''' values not in the list.
        ''' </summary>
        Public Enum XlDVAlertStyle
            xlValidAlertInformation = 3
            xlValidAlertStop = 1
            xlValidAlertWarning = 2
        End Enum

        Protected m_c As Object 'Excel.Cell

        ''' <summary>
        ''' Both get and set wait up to PROC_TIMEOUT for Excel to go input-idle and carry on
        ''' regardless of the result.
        ''' </summary>
        Protected Property c() As Object 'Excel.Cell
            Get
                If Not proc Is Nothing Then proc.WaitForInputIdle(PROC_TIMEOUT)
                Return m_c
            End Get
            Set(value As Object)
                If Not proc Is Nothing Then proc.WaitForInputIdle(PROC_TIMEOUT)
                m_c = value
            End Set
        End Property

        Public Sub New(ByVal obj As Object)
            m_c = obj
        End Sub

        Public Property Value() As String
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' Values are always trimmed here, unlike Sheet.Cell, which can skip trimming
                    ' through forceTrim.
                    Return Trim(CStr(c.Value))
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    ExcelMan.BeforeCall()
                    c.Value = value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        Public Property Style() As CELL_STYLE
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' Rebuilds only the flag bits. Any alignment other than centre or left leaves
                    ' both alignment bits clear, and the kind bits under MASK are never set.
                    Dim cs As CELL_STYLE = CType(0, CELL_STYLE)
                    If c.HorizontalAlignment = ALIGN.CENTER Then
                        cs = cs Or CELL_STYLE.CENTER
                    ElseIf c.HorizontalAlignment = ALIGN.LEFT Then
                        cs = cs Or CELL_STYLE.LEFT
                    End If
                    If c.Font.Bold Then cs = cs Or CELL_STYLE.BOLD
                    If c.Font.Italic Then cs = cs Or CELL_STYLE.ITALIC
                    Return cs
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As CELL_STYLE)
                Try
                    ExcelMan.BeforeCall()
                    With c
                        Dim i As Integer
                        ' The low six bits (MASK = 63) pick the kind. Example: H1 Or ITALIC =
                        ' 1025, and 1025 And 63 = 1 selects the H1 branch: bold, left, interior
                        ' index 1. The second Select then sets font index 45, and the ITALIC bit
                        ' adds italics.
                        Select Case value And CELL_STYLE.MASK
                            ' Bold is forced on only for these four kinds and off only for H4;
                            ' every other kind leaves the cell's existing bold state.
                            Case CELL_STYLE.H1, CELL_STYLE.H2, CELL_STYLE.LNG, CELL_STYLE.MDL
                                .Font.Bold = True
                                .HorizontalAlignment = ALIGN.LEFT
                                i = 1
                            Case CELL_STYLE.HM, CELL_STYLE.H3
                                i = 49
                                .HorizontalAlignment = ALIGN.CENTER
                            Case CELL_STYLE.H4
                                .Font.Bold = False
                                .HorizontalAlignment = ALIGN.LEFT
                                i = 1
                            Case CELL_STYLE.DATA
                                i = 17
                                .HorizontalAlignment = ALIGN.LEFT
                            Case CELL_STYLE.FILE
                                i = 39
                                .HorizontalAlignment = ALIGN.LEFT
                            Case CELL_STYLE.NAME
                                i = 41
                                .HorizontalAlignment = ALIGN.LEFT
                            Case CELL_STYLE.MKM
                                i = 31
                                .HorizontalAlignment = ALIGN.CENTER
                            Case Else
                                i = 0
                                .HorizontalAlignment = ALIGN.LEFT
                        End Select
                        .Interior.ColorIndex = i
                        ' The same kind value picks the font colour index; unknown kinds get 1,
                        ' like the data kinds.
                        Select Case value And CELL_STYLE.MASK
                            Case CELL_STYLE.H1
                                i = 45
                            Case CELL_STYLE.H2
                                i = 2
                            Case CELL_STYLE.H3
                                i = 6
                            Case CELL_STYLE.H4
                                i = 45
                            Case CELL_STYLE.HM, CELL_STYLE.MDL
                                i = 19
                            Case CELL_STYLE.MKM, CELL_STYLE.DATA, CELL_STYLE.FILE, CELL_STYLE.NAME
                                i = 1
                            Case CELL_STYLE.LNG
                                i = 3
                            Case Else
                                i = 1
                        End Select
                        .Font.ColorIndex = i
                        ' The flags are applied after the kind's defaults, so they override them.
                        ' If both CENTER and LEFT are set, LEFT runs last and wins; italics and
                        ' bold can be added but are never cleared here.
                        .VerticalAlignment = ALIGN.CENTER
                        If (value And CELL_STYLE.CENTER) <> 0 Then .HorizontalAlignment = ALIGN.CENTER
                        If (value And CELL_STYLE.LEFT) <> 0 Then .HorizontalAlignment = ALIGN.LEFT
                        If (value And CELL_STYLE.BOLD) <> 0 Then .Font.Bold = True
                        If (value And CELL_STYLE.ITALIC) <> 0 Then .Font.Italic = True
                        ' Every style write also draws thin borders on all edges and then a medium
                        ' left edge. The literals 7 and -4138 equal BORDER_SPEC.LEFT and
                        ' BORDER_STYLE.MEDIUM.
                        .Borders.LineStyle = 1
                        .Borders.Weight = 2 'thin
                        .Borders(7).Weight = -4138 'left edge, medium
                    End With
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        Public WriteOnly Property Borders(Optional ByVal bspec As BORDER_SPEC = BORDER_SPEC.ALL) As BORDER_STYLE
            Set(ByVal Value As BORDER_STYLE)
                Try
                    ExcelMan.BeforeCall()
                    ' ALL (0) is not an edge index. It sets the weight on the whole Borders
                    ' collection, while other values address a single edge. Only Weight changes;
                    ' line style is left as it is.
                    If bspec = BORDER_SPEC.ALL Then
                        c.Borders.Weight = Value
                    Else
                        c.Borders(bspec).Weight = Value
                    End If
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        Public Property TextColor() As Integer
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' ColorIndex is an index into the workbook palette, not an RGB value.
                    Return c.Font.ColorIndex
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As Integer)
                Try
                    ExcelMan.BeforeCall()
                    c.Font.ColorIndex = value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        Public Property BackColor() As Integer
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' Interior palette index, the same property Style writes through its first
                    ' Select.
                    Return c.Interior.ColorIndex
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As Integer)
                Try
                    ExcelMan.BeforeCall()
                    c.Interior.ColorIndex = value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Joins the items with semicolons and drops the final separator. Example: ArrayList
        ''' {"a","b"} gives "a;b;" and then "a;b". A String passes through unchanged, and Hashtable
        ''' values come in the table's own enumeration order.
        ''' </summary>
        Private Sub m_SetComboBox(ByVal ListOfItems As Object)
            Dim list1 As String = ""
            Dim itm As Object
            Try
                ExcelMan.BeforeCall()
                ' Nothing skips the whole update, so the cell keeps whatever validation it had.
                If Not ListOfItems Is Nothing Then
                    Try
                        Select Case ListOfItems.GetType.ToString
                            Case "System.String"
                                list1 = ListOfItems & ";"
                            Case "System.Collections.ArrayList"
                                For Each itm In CType(ListOfItems, ArrayList)
                                    list1 = String.Concat(list1, CStr(itm), ";")
                                Next
                            Case "System.Collections.Hashtable"
                                For Each itm In CType(ListOfItems, Hashtable).Values
                                    list1 = String.Concat(list1, CStr(itm), ";")
                                Next
                            Case Else
                                ' An unhandled item type, or a failing CStr, turns the list into
                                ' the single entry "error".
                                list1 = "error;"
                        End Select
                    Catch
                        list1 = "error;"
                    End Try
                    ' An empty ArrayList or Hashtable leaves list1 empty, so Left gets length -1
                    ' and throws. The outer handler turns that into a message box.
                    list1 = Left(list1, list1.Length - 1)
                    ' The existing rule is removed before Add so the new list replaces it rather
                    ' than being combined with it.
                    With c.Validation
                        .Delete()
                        .Add(
                          Type:=Cell.XlDVType.xlValidateList,
                          AlertStyle:=Cell.XlDVAlertStyle.xlValidAlertStop,
                          Operator:=Cell.XlFormatConditionOperator.xlBetween,
                          Formula1:=list1)
                        .IgnoreBlank = True
                        .InCellDropdown = True
                        .InputTitle = ""
                        .ErrorTitle = ""
                        .InputMessage = ""
                        .ErrorMessage = ""
                        .ShowInput = True
                        .ShowError = True
                    End With
                End If
            Catch ex As Exception
                ' Failures are shown to the user rather than raised, so callers of SetComboBox
                ' never see an exception.
                MsgBox(ex.Message, vbExclamation)
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        ''' <summary>
        ''' The public overloads limit callers to the three types m_SetComboBox knows how to join.
        ''' </summary>
        Public Sub SetComboBox(ByVal list As String)
            m_SetComboBox(list)
        End Sub

        Public Sub SetComboBox(ByVal list As ArrayList)
            m_SetComboBox(list)
        End Sub

        Public Sub SetComboBox(ByVal list As Hashtable)
            m_SetComboBox(list)
        End Sub

        Public Property NumberFormat() As String
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' Returns Excel's number format code, such as the "@" text format that
                    ' Sheet.ResetFormat writes.
                    Return CStr(c.NumberFormat)
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    ExcelMan.BeforeCall()
                    c.NumberFormat = value
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Set
        End Property

        Public ReadOnly Property Address() As String
            Get
                Try
                    ExcelMan.BeforeCall()
                    ' Late-bound Address with no arguments returns Excel's default absolute A1
                    ' form.
                    Return CStr(c.Address)
                Finally
                    ExcelMan.AfterCall()
                End Try
            End Get
        End Property

        Public ReadOnly Property CellObject() As Object 'Excel.Cell
            Get
                ' Exposes the raw COM object without culture switching; Sheet's write-only Cells
                ' overload uses it to set Value directly.
                Return c
            End Get
        End Property

        Public Sub SelectMe()
            Try
                ExcelMan.BeforeCall()
                c.Select()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        Public Sub Copy()
            Try
                ExcelMan.BeforeCall()
                ' Puts the cell on the clipboard; a later Paste on another Cell pastes it there.
                c.Copy()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

        Public Sub Paste()
            Try
                ExcelMan.BeforeCall()
                ' PasteSpecial with no arguments uses Excel's defaults, which paste everything
                ' from the last Copy.
                c.PasteSpecial()
            Finally
                ExcelMan.AfterCall()
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Adds nothing to Cell. It gives a multi-cell COM range, as returned by Sheet.Range, the same
    ''' members.
    ''' </summary>
    Public Class Range
        Inherits Cell
        Public Sub New(ByVal obj As Object)
            MyBase.New(obj)
        End Sub
    End Class
#End Region

#Region " Enumerations "
    ''' <summary>
    ''' Values match Excel's alignment constants, since they are written straight into
    ''' HorizontalAlignment and VerticalAlignment.
    ''' </summary>
    Public Enum ALIGN
        LEFT = -4131
        CENTER = -4108
        RIGHT = -4152
        TOP = -4160
        BOTTOM = -4107
    End Enum

    ''' <summary>
    ''' Edge values are Excel's Borders indices; ALL is handled by Cell.Borders itself and is never
    ''' sent to Excel as an index.
    ''' </summary>
    Public Enum BORDER_SPEC
        LEFT = 7
        RIGHT = 10
        TOP = 8
        BOTTOM = 9
        ALL = 0
    End Enum

    ''' <summary>
    ''' Weights written straight to Borders.Weight by Cell.Borders.
    ''' </summary>
    Public Enum BORDER_STYLE
        THIN = 2
        THICK = 4
        HAIR = 1
        MEDIUM = -4138
    End Enum

    Public Enum CELL_FORMAT
        TEXT = 1
    End Enum

    ''' <summary>
    ''' The low six bits (MASK) hold one kind number from 1 to 11, and CENTER, LEFT, BOLD and ITALIC
    ''' are single bits above them that can be Or'ed on. Kinds are plain numbers, not bits, so H1 Or
    ''' H2 gives 3, which is H3.
    ''' </summary>
    Public Enum CELL_STYLE
        H1 = 1      'H1 section header
        H2 = 2      'H2 block header
        H3 = 3      'H3 record column header
        H4 = 11     'H4 table column header
        LNG = 4     'LNG language field
        HM = 5      'HEADER mark (vertical title block)
        MKM = 6     'MARKUP mark (vertical comment)
        MDL = 7     'Module/screen name
        DATA = 8
        FILE = 9
        NAME = 10
        MASK = 63
        CENTER = 64
        LEFT = 128
        BOLD = 256
        ITALIC = 1024
    End Enum

#End Region

    ''' <summary>
    ''' Milliseconds, used both for WaitForInputIdle and as the limit of the 50 ms retry loops.
    ''' </summary>
    Protected Const PROC_TIMEOUT As Integer = 2000
    ''' <summary>
    ''' Excel process owned by the current user, as found by GetUserProc; Refresh sets it.
    ''' </summary>
    Protected Shared m_proc As Process
    Protected Shared ReadOnly Property proc() As Process
        Get
            If m_proc Is Nothing Then
                Return Nothing
            End If

            ' If the process has exited, Refresh reattaches with its defaults (no kill, creation
            ' allowed), which may start a new Excel. The value returned can still be Nothing.
            If m_proc.HasExited Then
                Refresh()
            End If

            Return m_proc
        End Get
    End Property

    Protected Shared m_xls As Object 'Excel.Application
    Public Shared ReadOnly Property xls() As Object
        Get
            ' Errors from waiting, including a process that is not responding, are ignored, and
            ' the Visible probe below decides instead.
            If Not proc Is Nothing Then
                Try
                    proc.WaitForInputIdle(PROC_TIMEOUT)
                Catch
                End Try
            End If

            Dim i As Integer = 0
            ' Probes Visible every 50 ms for about two seconds, as Sheet.sht does. If m_xls is
            ' Nothing every probe fails and the timeout exception is thrown.
            Do
                Try
                    Dim bVisible As Boolean = m_xls.Visible
                    Exit Do
                Catch ex As Exception
                    If i * 50 > PROC_TIMEOUT Then
                        Throw New Exception("Excel object access timed out.", ex)
                    End If
                End Try
                System.Threading.Thread.Sleep(50)
                i += 1
            Loop

            Return m_xls
        End Get
    End Property

    ''' <summary>
    ''' With the default bKillInstance True, a hidden Excel found by Refresh is closed and all of
    ''' the user's Excel processes are terminated before a fresh instance is created.
    ''' </summary>
    Public Sub New(Optional ByVal bKillInstance As Boolean = True, Optional ByVal bAllowCreate As Boolean = True)
        InitCulture()
        Refresh(bKillInstance, bAllowCreate)
    End Sub

    Public Shared Sub InitCulture()
        Dim officeCulture As String

        officeCulture = RegServer.GetMachineTopSetting("OfficeCulture", "")

        ' Switching is only enabled when the language is English or an OfficeCulture setting
        ' exists; otherwise both cultures stay Nothing.
        If LocalLRS.Lang = AlleVia.Common.Language.English Or Len(officeCulture) > 0 Then
            ' Each field is set once. Later calls, including those from other ExcelMan instances,
            ' keep the first captured culture.
            If ciCurrent Is Nothing Then
                ciCurrent = System.Threading.Thread.CurrentThread.CurrentCulture
            End If

            If ciOffice Is Nothing Then
                If Len(officeCulture) = 0 Then
                    ' With no configured culture, en-US is used.
                    officeCulture = "en-US"
                End If
                ciOffice = New CultureInfo(officeCulture)
            End If
        End If
    End Sub

    Public Property BookCount() As Integer
        Get
            Try
                ExcelMan.BeforeCall()
                Return xls.Workbooks.Count
            Finally
                ExcelMan.AfterCall()
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ExcelMan.BeforeCall()
                ' Closes the last workbook or adds a new one per pass until the count matches,
                ' re-reading BookCount each time.
                Do Until BookCount = value
                    If BookCount > value Then
                        xls.Workbooks(xls.Workbooks.Count).Close()
                    Else
                        AddBook()
                    End If
                Loop
            Finally
                ExcelMan.AfterCall()
            End Try
        End Set
    End Property

    Default Public ReadOnly Property Books(ByVal iBook As Integer) As Book
        Get
            Try
                ExcelMan.BeforeCall()
                ' 1-based index into Workbooks; an invalid index returns Nothing instead of
                ' throwing.
                Return New Book(xls.Workbooks(iBook))
            Catch
                Return Nothing
            Finally
                ExcelMan.AfterCall()
            End Try
        End Get
    End Property

    Default Public ReadOnly Property Books(ByVal strBook As String) As Book
        Get
            Try
                ExcelMan.BeforeCall()
                ' Looks up an open workbook by name. OpenBook passes the file name without its
                ' extension.
                Return New Book(xls.Workbooks(strBook))
            Catch
                Return Nothing
            Finally
                ExcelMan.AfterCall()
            End Try
        End Get
    End Property

    Public Property ActiveBook() As Book
        Get
            Try
                ExcelMan.BeforeCall()
                ' Returns Nothing when Excel has no active workbook.
                If xls.ActiveWorkbook Is Nothing Then Return Nothing
                Return New Book(xls.ActiveWorkbook)
            Finally
                ExcelMan.AfterCall()
            End Try
        End Get
        Set(ByVal value As Book)
            Try
                ExcelMan.BeforeCall()
                xls.ActiveWorkbook = value.wbk
            Finally
                ExcelMan.AfterCall()
            End Try
        End Set
    End Property

    Public Function AddBook() As Book
        Try
            ExcelMan.BeforeCall()
            Return New Book(xls.Workbooks.Add)
        Finally
            ExcelMan.AfterCall()
        End Try
    End Function

    Public Function OpenBook(ByVal strFile As String) As Book
        ' Checks for an open workbook with the same base name first, since Excel does not hold two
        ' workbooks of the same name open at once.
        Dim wbk As Book = Books(FileServer.GetFileNameWithoutExtension(strFile))
        If Not wbk Is Nothing Then
            Try
                ExcelMan.BeforeCall()
                ' Same full path, compared case-insensitively: the open workbook is returned as
                ' is, without reopening. Example: "C:\a\Report.xlsx" already open and
                ' "D:\b\Report.xlsx" requested means the first is closed and then the second
                ' opened.
                If wbk.Path.ToUpper = strFile.ToUpper() Then
                    Return wbk
                End If

                ' Alerts are forced on so Excel can ask about unsaved changes while closing the
                ' other workbook. If Close throws, the restore is skipped and DisplayAlerts stays
                ' True.
                Dim bCurrentDisplayAlert As Boolean = xls.DisplayAlerts
                xls.DisplayAlerts = True
                wbk.Close()
                xls.DisplayAlerts = bCurrentDisplayAlert
                wbk = Nothing
            Catch ex As Exception
                ' Any failure while comparing or closing the existing workbook is reported as this
                ' exception carrying the file name.
                Throw New ExcelOpenSameFilenameException("fn='" & strFile & "'")
            Finally
                ExcelMan.AfterCall()
            End Try
        End If

        Try
            ExcelMan.BeforeCall()
            ' Reached when no workbook had that name, or after the other one was closed.
            Return New Book(xls.Workbooks.Open(strFile))
        Finally
            ExcelMan.AfterCall()
        End Try
    End Function

    Public Property Visible() As Boolean
        Get
            Try
                ExcelMan.BeforeCall()
                Return xls.Visible
            Catch ex As Exception
                ' Only the message of the COM error is carried over into ExcelAppException.
                Throw New ExcelAppException(ex.Message)
            Finally
                ExcelMan.AfterCall()
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                ExcelMan.BeforeCall()
                xls.Visible = value
            Catch ex As Exception
                Throw New ExcelAppException(ex.Message)
            Finally
                ExcelMan.AfterCall()
            End Try
        End Set
    End Property

    Public Property DisplayAlerts() As Boolean
        Get
            Try
                ExcelMan.BeforeCall()
                Return xls.DisplayAlerts
            Catch ex As Exception
                Throw New ExcelAppException(ex.Message)
            Finally
                ExcelMan.AfterCall()
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                ExcelMan.BeforeCall()
                xls.DisplayAlerts = value
            Catch ex As Exception
                Throw New ExcelAppException(ex.Message)
            Finally
                ExcelMan.AfterCall()
            End Try
        End Set
    End Property

    Public Sub Maximize()
        Try
            ExcelMan.BeforeCall()
            xls.WindowState = -4137 'xlMaximized
        Finally
            ExcelMan.AfterCall()
        End Try
    End Sub

    Public Shared Sub Refresh(Optional ByVal bKill As Boolean = False, Optional ByVal bAllowCreate As Boolean = True)
        Try
            ' Process lookup failures leave m_proc Nothing, which switches off the input-idle
            ' waits.
            m_proc = GetUserProc()
        Catch ex As Exception
            m_proc = Nothing
        End Try

        Try
            ExcelMan.BeforeCall()
            ' These Throw statements jump into the Catch block, which attaches again. They fire
            ' when there is no application object yet, when it no longer answers, or after a
            ' hidden instance has been killed.
            If m_xls Is Nothing Then Throw New Exception
            Dim bVisible As Boolean = m_xls.Visible
            If bKill AndAlso m_xls.Visible = False Then
                m_xls.DisplayAlerts = True
                ' Kill sets m_xls to Nothing and terminates the user's Excel processes, so the
                ' catch block then attaches to another instance or creates one.
                Kill()
                Throw New Exception
            End If
        Catch
            Try
                ' GetObject with only a class name attaches to an already running Excel and fails
                ' if none is registered.
                m_xls = GetObject(, "Excel.Application")
                ' A hidden instance found this way is also killed when bKill is set. Kill leaves
                ' m_xls Nothing, so the creation branch below runs.
                If bKill AndAlso m_xls.Visible = False Then
                    m_xls.DisplayAlerts = True
                    Kill()
                End If
            Catch
                m_xls = Nothing
            End Try

            ' A new instance is created only when allowed; otherwise, or if creation returns
            ' nothing, ExcelCreateException is raised.
            If m_xls Is Nothing Then
                If bAllowCreate Then
                    m_xls = CreateObject("Excel.Application")
                End If
                If m_xls Is Nothing Then Throw New ExcelCreateException
            End If
        Finally
            ExcelMan.AfterCall()
        End Try

        Try
            ' Looked up again because attaching or creating may have changed which Excel process
            ' belongs to the user.
            m_proc = GetUserProc()
        Catch ex As Exception
            m_proc = Nothing
        End Try
    End Sub

    Public Shared Sub Quit()
        Try
            ExcelMan.BeforeCall()
            m_xls.DisplayAlerts = True
            ' m_proc is left as it is. Once that process has exited, the next read of proc calls
            ' Refresh, which attaches to or creates an instance.
            m_xls.Quit()
            m_xls = Nothing
        Finally
            ExcelMan.AfterCall()
        End Try
    End Sub

    ''' <summary>
    ''' Enumerates all processes through WMI and returns the first EXCEL.EXE whose owner user name
    ''' matches the current user, case-insensitively. The domain in s(1) is not compared, and errors
    ''' for single processes are skipped.
    ''' </summary>
    Private Shared Function GetUserProc() As Process
        Try
            With New System.Management.ManagementClass("Win32_Process")
                Dim c As System.Management.ManagementObjectCollection = .GetInstances()
                For Each o As System.Management.ManagementObject In c
                    Try
                        If o.GetPropertyValue("Name").ToUpper = "EXCEL.EXE" Then
                            Dim s(2) As String
                            ' GetOwner fills the passed array in place, with the user name in
                            ' element 0 and the domain in element 1.
                            o.InvokeMethod("GetOwner", CType(s, Object()))
                            If s(0).ToUpper = Environment.UserName.ToUpper Then
                                Return Process.GetProcessById(CInt(o.GetPropertyValue("ProcessID")))
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Forcibly terminates every EXCEL.EXE owned by the current user name, whether or not this
    ''' class started it.
    ''' </summary>
    Private Shared Sub KillUser()
        Try
            With New System.Management.ManagementClass("Win32_Process")
                Dim c As System.Management.ManagementObjectCollection = .GetInstances()
                For Each o As System.Management.ManagementObject In c
                    Try
                        If o.SystemProperties("Name").Value.ToUpper = "EXCEL.EXE" Then
                            Dim s(2) As String
                            o.InvokeMethod("GetOwner", CType(s, Object()))
                            If s(0).ToUpper = Environment.UserName.ToUpper Then
                                o.InvokeMethod("Terminate", Nothing)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub Kill()
        ' Tries to close the workbooks and quit through COM first. If any of these calls throws,
        ' the exception propagates after AfterCall and the forced termination below is not
        ' reached.
        If Not m_xls Is Nothing Then
            Try
                ExcelMan.BeforeCall()
                m_xls.DisplayAlerts = True
                m_xls.Workbooks.Close()
                m_xls.Quit()
                m_xls = Nothing
            Finally
                ExcelMan.AfterCall()
            End Try
        End If
        ' Terminates whatever Excel processes of the user are still running after the COM
        ' shutdown.
        KillUser()
    End Sub
End Class
