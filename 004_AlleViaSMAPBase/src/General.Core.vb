' Maps legacy and localized property names to numeric property IDs, turns enum values into
' localized labels, and splits and joins backslash-separated category branches. The nested
' MatrixOp, CompareOp and Math classes supply matrix, vector and comparison routines. Property IDs
' form one number line: standard properties take 1 to 8, CAD properties follow CADPropsStartID,
' and virtual properties follow VirtualPropsStartID, whose position depends on the CAD count that
' CADMan reports. CADMan is shared state that only InitCAD fills, so InitCAD has to run before
' GetPropID, GetFilenameID, VirtualPropsStartID or GetCADID. Localized text comes from LocalLRS
' and its current language throughout.
Imports System.Text.RegularExpressions
Imports AlleVia.Common.UserInterfaces.Controls
Imports AlleVia.Common


Partial Public Class General
    Inherits GeneralBase
    Public Const msgBoxTopMost As MessageBoxOptions = &H40000
    ''' <summary>
    ''' Sentinel that both GetPropID overloads return when nothing matches. A blank name never
    ''' yields it, because a blank name maps to the file-name ID instead.
    ''' </summary>
    Public Const EMPTY As Integer = -1
    Public Const DATE_EPSILON As Long = 15000000
    Public Const DATE_EPSILON_PR As Long = 300000000
    ''' <summary>
    ''' Default exclusion set of RemoveWhiteSpace. Each character in the string is removed on its
    ''' own, so " _" strips every space and every underscore, not the two-character sequence.
    ''' </summary>
    Public Const WHITE_SPACE As String = " _"
    ''' <summary>
    ''' Wider exclusion set for RemoveWhiteSpace that also removes hyphens, dots, commas,
    ''' semicolons, pipes and both kinds of slash.
    ''' </summary>
    Public Const WHITE_SPACE_ALL As String = " _-.,;|/\"
    Public Const CADActDocFileName As String = "@#$%^&\\\\\$%//"
    ''' <summary>
    ''' Marker that IsDBEmpty compares against after converting a database value with CStr.
    ''' </summary>
    Public Const DB_EMPTY As String = "#"
    Public Const PROP_SAP_NAME As String = "SAP_NO_CHECKIN_FLAG"
    Public Const PROP_MAT_UPDATE_NAME As String = "MaterialUpdate"
    Public Const PROP_MAT_UPDATE_ON_OPEN_VALUE As String = "UpdateOnOpen"
    Public Const PROP_IGNORE_ON_IMPORT As String = "IgnoreOnDBImport"

    ''' <summary>
    ''' Only InitCAD sets this. Every member that calls GetCadIDMaximum or GetCAD_PropertyNames
    ''' dereferences it, so those calls throw NullReferenceException until InitCAD has run.
    ''' </summary>
    Friend Shared CADMan As I_CADClientBase


    Public Const STD_PARTS_FOLDER As String = "Standard parts"
    Public Const STD_PARTS_FOLDER_URL As String = "3DStdParts"
    Public Const STD_PARTS_VER_FOLDER As String = "3D-Standard_Parts"
    Public Const STANDARD_PARTS_VERSION As String = "19.00"
    Public Const PARENT_PARTS_FOLDER As String = "Parent_Parts"
    Public Const PREVIEWS_FOLDER As String = "Previews"
    Public Const PREVIEWS2_FOLDER As String = "Previews2"
    Public Const NAVIGATION_FOLDER As String = "Navigation"
    Public Const ANNOTATIONS_FOLDER As String = "Annotations"

    Public Const CUSTOM_PARTS_FOLDER As String = "Custom_parts"
    Public Const WORKING_FOLDER As String = "Working folder"
    Public Const WORKING_FOLDER_URL As String = "WrkFolder"

    Public Const HTML_FOLDER As String = "HTML"
    Public Const TEAMCENTER_FOLDER As String = "Teamcenter"
    ''' <summary>
    ''' A shared field rather than a constant, so it can be changed at run time. The category
    ''' helpers read it on every call, so a change alters how existing branch strings are split and
    ''' trimmed.
    ''' </summary>
    Public Shared CATEGORY_SEPARATOR As Char = "\"c


    Public Shared PartColor As Color = Color.RoyalBlue
    Public Shared MasterPartColor As Color = Color.Turquoise
    Public Shared ReregActUserColor As Color = Color.DeepPink

    Public Shared OldLinkColor As Color = Color.LightCoral

    Public Sub New()
    End Sub

#Region " Converting "

    ''' <summary>
    ''' Splits a legacy property number into a property class and a number within that class, which
    ''' it returns through nfid. Values 0 and below give PROP_NONE with nfid -1. Values 1 to 7 pass
    ''' through unchanged as STANDARD. Values 8 to 12 become CAD numbers starting at 0. Anything
    ''' above MAX throws ArgumentException, so callers that cannot accept an exception must catch
    ''' it, as GetPropID(OLD_FILE_ID) does.
    ''' </summary>
    Public Shared Function OldFileToNew(ByVal ofid As OLD_FILE_ID, ByRef nfid As Integer) As Streams.PROP_CLASS
        Dim pclass As Streams.PROP_CLASS
        ' The cases are tested from top to bottom, so each range excludes the ones above it: first
        ' 0 and below, then 1 to 7, then 8 to 12.
        Select Case ofid
            Case Is <= OLD_FILE_ID.EMPTY
                pclass = Streams.PROP_CLASS.PROP_NONE
                nfid = -1
            Case Is < OLD_FILE_ID.strManager
                nfid = ofid
                pclass = Streams.PROP_CLASS.STANDARD
            Case Is <= OLD_FILE_ID.MAX
                ' Rebases the CAD range to start at zero: strManager (8) gives 0, strMaterial (9)
                ' gives 1 and strProjectName (12) gives 4.
                nfid = ofid - OLD_FILE_ID.strManager
                pclass = Streams.PROP_CLASS.CAD
            Case Else
                Throw New ArgumentException("unknown ofid")
        End Select
        Return pclass
    End Function
#End Region

#Region " "
    ''' <summary>
    ''' The position of each entry is the NORM_ID value it stands for. NormToString indexes this
    ''' array with the enum value and NormFromString casts the found index back, so inserting or
    ''' reordering entries changes the mapping in both directions.
    ''' </summary>
    Private Shared NORM_NAMES As String() = New String() {"", "ANSI", "DIN", "JIS", "UNI", "GB", "GOST", "BS", _
        "CSN", "ISO", "EN", "NF", "IS", "OENORM", "SN", "PN", "STN", "UNE", "MSZ", "CSA", "KS", "CNS", "AS"}
#End Region

    ''' <summary>
    ''' Resolves a property name, shown in the given language, to its numeric ID. It compares the
    ''' name without regard to case against the localized label of each standard FILE_ID and then
    ''' each CAD_ID. A blank name gives the file-name ID, and a name that matches nothing gives
    ''' EMPTY.
    ''' </summary>
    Public Shared Function GetPropID(ByVal strName As String, Optional ByVal lang As AlleVia.Common.Language = AlleVia.Common.Language.Default) As Integer
        ' Default stands for the current UI language, so the lookup compares against the labels
        ' the user currently sees.
        If lang = AlleVia.Common.Language.Default Then lang = LocalLRS.Lang

        ' Standard properties keep IDs 1 to 8 unchanged. They are searched first, so a name shared
        ' with a CAD property resolves to the standard ID.
        For A As Integer = 1 To 8
            If UCase(strName) = UCase(LocalLRS.GetStr(CType(A, Streams.FILE_ID).ToString(), , lang)) Then
                Return A
            End If
        Next

        ' CAD numbers 1 to GetCadIDMaximum()-1 map to IDs 9 upward. If the maximum is 5, numbers 1
        ' to 4 become IDs 9 to 12, and the last of these equals VirtualPropsStartID(), which is 9
        ' + 5 - 2 = 12.
        For A As Integer = 1 To CADMan.GetCadIDMaximum() - 1
            If UCase(strName) = UCase(LocalLRS.GetStr(CType(A, Streams.CAD_ID).ToString(), , lang)) Then
                Return CADPropsStartID + A
            End If
        Next

        ' A whitespace-only name is treated as the file name and gets the same ID as
        ' GetFilenameID. Trim is called on strName directly, so a Nothing name that reaches this
        ' line throws.
        If strName.Trim() = "" Then
            Return VirtualPropsStartID() + 1
        Else
            Return EMPTY
        End If
    End Function


    ''' <summary>
    ''' Converts a legacy property number to the current ID numbering through OldFileToNew. Unknown
    ''' numbers yield EMPTY rather than an exception.
    ''' </summary>
    Public Shared Function GetPropID(ByVal oldID As OLD_FILE_ID) As Integer
        Dim nPClass As Streams.PROP_CLASS
        Dim nID As Integer
        Try
            ' Values above MAX make OldFileToNew throw. That exception becomes EMPTY here instead
            ' of reaching the caller.
            nPClass = OldFileToNew(oldID, nID)
        Catch
            Return EMPTY
        End Try

        Select Case nPClass
            Case Streams.PROP_CLASS.CAD
                ' strManager yields nID 0 and therefore ID 8, which equals CADPropsStartID.
                ' strMaterial yields ID 9, the first ID that the string overload assigns to CAD
                ' properties.
                Return CADPropsStartID + nID
            Case Streams.PROP_CLASS.STANDARD
                Return nID
            Case Streams.PROP_CLASS.VIRTUAL
                Return VirtualPropsStartID() + nID
            Case Else
                Return EMPTY
        End Select
    End Function

    ''' <summary>
    ''' Returns the first virtual ID. It is the same value that GetPropID returns for a blank name,
    ''' so both paths agree on the file-name property.
    ''' </summary>
    Public Shared Function GetFilenameID() As Integer
        Return VirtualPropsStartID() + 1
    End Function


    <CLSCompliant(False)>
    Public Shared ReadOnly Property CADPropsStartID() As Integer
        Get
            ' Offset between CAD property numbers and their IDs. CAD number n becomes ID 8 + n,
            ' directly after standard IDs 1 to 8.
            Return 8
        End Get
    End Property

    <CLSCompliant(False)>
    Public Shared Function VirtualPropsStartID() As Integer
        ' The CAD IDs end at 8 + (max - 1), which equals this value, so virtual IDs begin one
        ' above it. With a maximum of 5 this returns 12, and the file-name ID is 13. Changing
        ' CADPropsStartID without adjusting this formula would make the two ranges overlap.
        Return 9 + CADMan.GetCadIDMaximum() - 2
    End Function

#Region " Data Lib "
    ''' <summary>
    ''' Reverses the CAD offset and subtracts one more, then indexes the array that CADMan returns.
    ''' ID 9 reads index 0, which holds CAD number 1, so the array must list the CAD properties in
    ''' number order. IDs outside the CAD range raise IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function GetCADID(ByVal id_prop As Integer) As Streams.CAD_ID
        Dim id_name As Integer = id_prop - CADPropsStartID - 1
        Return CADMan.GetCAD_PropertyNames()(id_name)
    End Function


#End Region

#Region " Manips "

    ''' <summary>
    ''' Picks the .NET type for a property's value type. VT_R4 is widened to Double, and every value
    ''' type not listed, including unknown ones, is handled as String.
    ''' </summary>
    Public Shared Function GetDataType(ByVal type As Streams.VAR_TYPE) As System.Type
        Select Case type
            Case Streams.VAR_TYPE.BOOLEAN
                Return GetType(System.Boolean)
            Case Streams.VAR_TYPE.VT_DATE
                Return GetType(System.DateTime)
            Case Streams.VAR_TYPE.VT_R4
                Return GetType(System.Double)
            Case Else
                Return GetType(System.String)
        End Select
    End Function

    ''' <summary>
    ''' Only an exact ALT or INV value gets a symbol. A combined or any other flag value returns an
    ''' empty string.
    ''' </summary>
    Public Shared Function FlagToSymbol(ByVal fl As Streams.PROP_FLAG) As String
        Select Case fl
            Case Streams.PROP_FLAG.ALT
                Return "ALT"
            Case Streams.PROP_FLAG.INV
                Return "INV"
            Case Else
                Return ""
        End Select
    End Function

    Public Shared Function IsFlagHidden(ByVal fl As Streams.PROP_FLAG) As Boolean
        ' Masks out all bits except ALT and INV, then requires that exactly INV remains. INV alone
        ' is hidden, while INV combined with ALT, or ALT alone, is not.
        Return (fl And (Streams.PROP_FLAG.ALT Or Streams.PROP_FLAG.INV)) = Streams.PROP_FLAG.INV
    End Function

    ''' <summary>
    ''' Returns the localized label for each known GUID type. Any other value falls back to its enum
    ''' name, so an unknown type still shows readable text.
    ''' </summary>
    Public Shared Function GUIDTypeToString(ByVal gt As Streams.GUID_TYPE) As String
        Select Case gt
            Case Streams.GUID_TYPE.CATEGORY
                Return LocalLRS.GetStr("strCategory")
            Case Streams.GUID_TYPE.DOCUMENT
                Return LocalLRS.GetStr("strDocument")
            Case Streams.GUID_TYPE.CHARACTERISTIC
                Return LocalLRS.GetStr("strCharacteristic")
            Case Streams.GUID_TYPE.PART
                Return LocalLRS.GetStr("strPartGUID")
            Case Streams.GUID_TYPE.PROPERTY
                Return LocalLRS.GetStr("strProperty")
            Case Else
                Return gt.ToString()
        End Select
    End Function

    ''' <summary>
    ''' Stores the CAD client that the property-ID members rely on. A later call replaces it, and
    ''' all ID calculations that follow use the new CAD count.
    ''' </summary>
    Public Shared Sub InitCAD(ByVal oCADMan As I_CADClientBase)
        CADMan = oCADMan
    End Sub


    ''' <summary>
    ''' Two sets of routines. The first handles fixed 3x3 rotation matrices and 16-element
    ''' transforms; MRotInit, MMulti, MSum and MInv round and clamp every result. The second handles
    ''' general matrices of any size and reports shape and null problems as numbered VB errors
    ''' raised with Err.Raise.
    ''' </summary>
    Public Class MatrixOp
        ''' <summary>
        ''' Number of decimals that MFormatMatrix rounds to after every MRotInit, MMulti, MSum and
        ''' MInv result.
        ''' </summary>
        Const EPS As Byte = 12
        ''' <summary>
        ''' This absolute tolerance decides in GetTransform whether cos RY is zero and whether an
        ''' angle is π.
        ''' </summary>
        Const Zero As Double = 0.000000000000001

        ''' <summary>
        ''' Builds a 3x3 rotation about the axis named by Type, accepted in either case, with Angle
        ''' in radians. A letter other than X, Y or Z leaves the matrix all zeros. MReturnRot relies
        ''' on exactly these sign placements when it takes a product apart again.
        ''' </summary>
        Public Shared Function MRotInit(ByVal Angle As Double, ByVal Type As String) As Double(,)
            Dim Mat(2, 2) As Double
            Select Case UCase(Type)
                Case "X"
                    Mat(0, 0) = 1
                    Mat(0, 1) = 0
                    Mat(0, 2) = 0
                    Mat(1, 0) = 0
                    Mat(1, 1) = System.Math.Cos(Angle)
                    Mat(1, 2) = -System.Math.Sin(Angle)
                    Mat(2, 0) = 0
                    Mat(2, 1) = System.Math.Sin(Angle)
                    Mat(2, 2) = System.Math.Cos(Angle)
                Case "Y"
                    Mat(0, 0) = System.Math.Cos(Angle)
                    Mat(0, 1) = 0
                    Mat(0, 2) = -System.Math.Sin(Angle)
                    Mat(1, 0) = 0
                    Mat(1, 1) = 1
                    Mat(1, 2) = 0
                    Mat(2, 0) = System.Math.Sin(Angle)
                    Mat(2, 1) = 0
                    Mat(2, 2) = System.Math.Cos(Angle)
                Case "Z"
                    Mat(0, 0) = System.Math.Cos(Angle)
                    Mat(0, 1) = -System.Math.Sin(Angle)
                    Mat(0, 2) = 0
                    Mat(1, 0) = System.Math.Sin(Angle)
                    Mat(1, 1) = System.Math.Cos(Angle)
                    Mat(1, 2) = 0
                    Mat(2, 0) = 0
                    Mat(2, 1) = 0
                    Mat(2, 2) = 1
            End Select
            ' Rounding to EPS decimals turns values such as cos(π/2), which is about 6e-17, into
            ' exact zeros. This keeps later comparisons and sign tests in MReturnRot stable.
            MFormatMatrix(Mat, EPS)
            Return Mat
        End Function

        ''' <summary>
        ''' Row-by-column product of two 3x3 matrices. MFormatMatrix clamps every entry of the
        ''' result to [-1, 1], so the routine only gives true products when the entries stay within
        ''' that range, as they do for rotation matrices.
        ''' </summary>
        Public Shared Function MMulti(ByVal Matrix1(,) As Double, ByVal Matrix2(,) As Double) As Double(,)
            Dim Result(2, 2) As Double

            Result(0, 0) = ((Matrix1(0, 0) * Matrix2(0, 0)) + (Matrix1(0, 1) * Matrix2(1, 0)) + (Matrix1(0, 2) * Matrix2(2, 0)))
            Result(0, 1) = ((Matrix1(0, 0) * Matrix2(0, 1)) + (Matrix1(0, 1) * Matrix2(1, 1)) + (Matrix1(0, 2) * Matrix2(2, 1)))
            Result(0, 2) = ((Matrix1(0, 0) * Matrix2(0, 2)) + (Matrix1(0, 1) * Matrix2(1, 2)) + (Matrix1(0, 2) * Matrix2(2, 2)))
            Result(1, 0) = ((Matrix1(1, 0) * Matrix2(0, 0)) + (Matrix1(1, 1) * Matrix2(1, 0)) + (Matrix1(1, 2) * Matrix2(2, 0)))
            Result(1, 1) = ((Matrix1(1, 0) * Matrix2(0, 1)) + (Matrix1(1, 1) * Matrix2(1, 1)) + (Matrix1(1, 2) * Matrix2(2, 1)))
            Result(1, 2) = ((Matrix1(1, 0) * Matrix2(0, 2)) + (Matrix1(1, 1) * Matrix2(1, 2)) + (Matrix1(1, 2) * Matrix2(2, 2)))
            Result(2, 0) = ((Matrix1(2, 0) * Matrix2(0, 0)) + (Matrix1(2, 1) * Matrix2(1, 0)) + (Matrix1(2, 2) * Matrix2(2, 0)))
            Result(2, 1) = ((Matrix1(2, 0) * Matrix2(0, 1)) + (Matrix1(2, 1) * Matrix2(1, 1)) + (Matrix1(2, 2) * Matrix2(2, 1)))
            Result(2, 2) = ((Matrix1(2, 0) * Matrix2(0, 2)) + (Matrix1(2, 1) * Matrix2(1, 2)) + (Matrix1(2, 2) * Matrix2(2, 2)))
            MFormatMatrix(Result, EPS)
            Return Result
        End Function

        ''' <summary>
        ''' Entry-wise sum, clamped afterwards like every result of these 3x3 helpers. Two entries
        ''' of 0.8, for example, are stored as 1 rather than 1.6.
        ''' </summary>
        Public Shared Function MSum(ByVal Matrix1(,) As Double, ByVal Matrix2(,) As Double) As Double(,)
            Dim x As Integer, y As Integer
            Dim Result(2, 2) As Double

            For x = 0 To 2
                For y = 0 To 2
                    Result(x, y) = Matrix1(x, y) + Matrix2(x, y)
                Next
            Next
            MFormatMatrix(Result, EPS)
            Return Result
        End Function

        ''' <summary>
        ''' 3x3 determinant by the rule of Sarrus: the three products along the down-right diagonals
        ''' minus the three products along the down-left diagonals.
        ''' </summary>
        Public Shared Function MDet(ByVal Matrix(,) As Double) As Double
            Return (Matrix(0, 0) * Matrix(1, 1) * Matrix(2, 2)) + (Matrix(0, 1) * Matrix(1, 2) * Matrix(2, 0)) + (Matrix(0, 2) * Matrix(1, 0) * Matrix(2, 1)) - ((Matrix(0, 0) * Matrix(2, 1) * Matrix(1, 2)) + (Matrix(0, 1) * Matrix(1, 0) * Matrix(2, 2)) + (Matrix(0, 2) * Matrix(1, 1) * Matrix(2, 0)))
        End Function

        ''' <summary>
        ''' Inverse as the adjugate divided by the determinant. A zero determinant raises no
        ''' exception, because Double division yields infinities or NaN, and MFormatMatrix then
        ''' clamps the infinities to ±1. For a rotation matrix the result equals its transpose.
        ''' </summary>
        Public Shared Function MInv(ByVal Matrix(,) As Double) As Double(,)
            Dim Determinant As Double
            Dim Inverse(2, 2) As Double
            Determinant = MDet(Matrix)
            Inverse(0, 0) = (Matrix(1, 1) * Matrix(2, 2) - Matrix(1, 2) * Matrix(2, 1)) / Determinant
            Inverse(0, 1) = (Matrix(0, 2) * Matrix(2, 1) - Matrix(0, 1) * Matrix(2, 2)) / Determinant
            Inverse(0, 2) = (Matrix(0, 1) * Matrix(1, 2) - Matrix(0, 2) * Matrix(1, 1)) / Determinant
            Inverse(1, 0) = (Matrix(1, 2) * Matrix(2, 0) - Matrix(1, 0) * Matrix(2, 2)) / Determinant
            Inverse(1, 1) = (Matrix(0, 0) * Matrix(2, 2) - Matrix(0, 2) * Matrix(2, 0)) / Determinant
            Inverse(1, 2) = (Matrix(0, 2) * Matrix(1, 0) - Matrix(0, 0) * Matrix(1, 2)) / Determinant
            Inverse(2, 0) = (Matrix(1, 0) * Matrix(2, 1) - Matrix(1, 1) * Matrix(2, 0)) / Determinant
            Inverse(2, 1) = (Matrix(0, 1) * Matrix(2, 0) - Matrix(0, 0) * Matrix(2, 1)) / Determinant
            Inverse(2, 2) = (Matrix(0, 0) * Matrix(1, 1) - Matrix(0, 1) * Matrix(1, 0)) / Determinant
            MFormatMatrix(Inverse, EPS)
            Return Inverse
        End Function

        ''' <summary>
        ''' Recovers X, Y and Z angles in radians from a matrix built as MMulti(MMulti(X, Y), Z) out
        ''' of MRotInit matrices. In that product, element (0,2) is -sin Y; elements (0,0) and (0,1)
        ''' are cos Y cos Z and -cos Y sin Z; and elements (2,2) and (1,2) are cos X cos Y and -sin
        ''' X cos Y. Two Y candidates lead to two angle sets. Each set is rebuilt and checked with
        ''' MCompare, and the first that reproduces the input is returned.
        ''' </summary>
        Public Shared Function MReturnRot(ByVal Matrix(,) As Double) As Double()
            Dim Result(2) As Double
            Dim AngleX(1) As Double, AngleY(1) As Double, AngleZ(1) As Double
            Dim atemp As Double
            Dim RMat As Double(,), YMat As Double(,), ZMat As Double(,)
            Dim ResMat As Double(,)
            ' Asin gives a Y in [-π/2, π/2]. π minus that angle has the same sine, so both
            ' candidates are kept and the rebuild test decides between them.
            AngleY(0) = System.Math.Asin(-Matrix(0, 2))
            AngleY(1) = System.Math.PI - AngleY(0)
            Dim Count As Byte
            ' Dividing by cos Y is only meaningful away from ±90°. This branch needs both
            ' candidates' cosines above 1e-12, a looser bound than the Zero used by GetTransform.
            If System.Math.Abs(System.Math.Cos(AngleY(0))) > 0.000000000001 And System.Math.Abs(System.Math.Cos(AngleY(1))) > 0.000000000001 Then
                Dim a8TempZ(1), aTempZ(1) As Double
                ' The cosine of Z goes into a8TempZ and its sine into aTempZ, one pair per Y
                ' candidate. Dividing out cos Y removes its effect from the first-row elements.
                a8TempZ(0) = Matrix(0, 0) / System.Math.Cos(AngleY(0))
                a8TempZ(1) = (Matrix(0, 0) / System.Math.Cos(AngleY(1)))
                aTempZ(0) = -Matrix(0, 1) / System.Math.Cos(AngleY(0))
                aTempZ(1) = -Matrix(0, 1) / System.Math.Cos(AngleY(1))
                ' Rounding can push a quotient slightly past ±1, and Asin of such a value returns
                ' NaN. Clamping keeps the angle finite.
                If a8TempZ(0) > 1 Then a8TempZ(0) = 1
                If a8TempZ(0) < -1 Then a8TempZ(0) = -1
                If a8TempZ(1) > 1 Then a8TempZ(1) = 1
                If a8TempZ(1) < -1 Then a8TempZ(1) = -1
                If aTempZ(0) > 1 Then aTempZ(0) = 1
                If aTempZ(0) < -1 Then aTempZ(0) = -1
                If aTempZ(1) > 1 Then aTempZ(1) = 1
                If aTempZ(1) < -1 Then aTempZ(1) = -1
                ' Rebuilds the angle in [0, 2π) from the signs of its cosine and sine. Cosine -0.5
                ' with sine 0.866 meets the third test and gives π - π/3 = 2π/3. Cosine -0.5 with
                ' sine -0.866 meets the fourth and gives π/3 + π = 4π/3.
                If a8TempZ(0) >= 0 And aTempZ(0) >= 0 Then AngleZ(0) = System.Math.Asin(aTempZ(0))
                If a8TempZ(0) >= 0 And aTempZ(0) < 0 Then AngleZ(0) = 2 * System.Math.PI - System.Math.Asin(System.Math.Abs(aTempZ(0)))
                If a8TempZ(0) < 0 And aTempZ(0) >= 0 Then AngleZ(0) = System.Math.PI - System.Math.Asin(aTempZ(0))
                If a8TempZ(0) < 0 And aTempZ(0) < 0 Then AngleZ(0) = System.Math.Asin(System.Math.Abs(aTempZ(0))) + System.Math.PI

                If a8TempZ(1) >= 0 And aTempZ(1) >= 0 Then AngleZ(1) = System.Math.Asin(aTempZ(1))
                If a8TempZ(1) >= 0 And aTempZ(1) < 0 Then AngleZ(1) = 2 * System.Math.PI - System.Math.Asin(System.Math.Abs(aTempZ(1)))
                If a8TempZ(1) < 0 And aTempZ(1) >= 0 Then AngleZ(1) = System.Math.PI - System.Math.Asin(aTempZ(1))
                If a8TempZ(1) < 0 And aTempZ(1) < 0 Then AngleZ(1) = System.Math.Asin(System.Math.Abs(aTempZ(1))) + System.Math.PI


                Dim a8TempX(1), aTempX(1) As Double
                ' The same approach for X: element (2,2) over cos Y gives cos X, and -(1,2) over
                ' cos Y gives sin X.
                a8TempX(0) = Matrix(2, 2) / System.Math.Cos(AngleY(0))
                a8TempX(1) = (Matrix(2, 2) / System.Math.Cos(AngleY(1)))
                aTempX(0) = -Matrix(1, 2) / System.Math.Cos(AngleY(0))
                aTempX(1) = -Matrix(1, 2) / System.Math.Cos(AngleY(1))

                If a8TempX(0) > 1 Then a8TempX(0) = 1
                If a8TempX(0) < -1 Then a8TempX(0) = -1
                If a8TempX(1) > 1 Then a8TempX(1) = 1
                If a8TempX(1) < -1 Then a8TempX(1) = -1
                If aTempX(0) > 1 Then aTempX(0) = 1
                If aTempX(0) < -1 Then aTempX(0) = -1
                If aTempX(1) > 1 Then aTempX(1) = 1
                If aTempX(1) < -1 Then aTempX(1) = -1
                If a8TempX(0) >= 0 And aTempX(0) >= 0 Then AngleX(0) = System.Math.Asin(aTempX(0))
                If a8TempX(0) >= 0 And aTempX(0) < 0 Then AngleX(0) = 2 * System.Math.PI - System.Math.Asin(System.Math.Abs(aTempX(0)))
                If a8TempX(0) < 0 And aTempX(0) >= 0 Then AngleX(0) = System.Math.PI - System.Math.Asin(aTempX(0))
                If a8TempX(0) < 0 And aTempX(0) < 0 Then AngleX(0) = System.Math.Asin(System.Math.Abs(aTempX(0))) + System.Math.PI

                If a8TempX(1) >= 0 And aTempX(1) >= 0 Then AngleX(1) = System.Math.Asin(aTempX(1))
                If a8TempX(1) >= 0 And aTempX(1) < 0 Then AngleX(1) = 2 * System.Math.PI - System.Math.Asin(System.Math.Abs(aTempX(1)))
                If a8TempX(1) < 0 And aTempX(1) >= 0 Then AngleX(1) = System.Math.PI - System.Math.Asin(aTempX(1))
                If a8TempX(1) < 0 And aTempX(1) < 0 Then AngleX(1) = System.Math.Asin(System.Math.Abs(aTempX(1))) + System.Math.PI
            Else
                ' When cos Y is near zero, X and Z cannot be separated, so Z is fixed at 0. With Z
                ' = 0, element (1,0) is -sin X sin Y and element (2,0) is cos X sin Y. Dividing
                ' each by the matching sign of M(0,2) = -sin Y gives sin X and cos X.
                Dim cos8TempY(1), sin8Temp(1) As Double
                sin8Temp(0) = -Matrix(1, 0) / -Matrix(0, 2)
                cos8TempY(0) = (Matrix(2, 0) / -Matrix(0, 2))

                If cos8TempY(0) > 1 Then cos8TempY(0) = 1
                If cos8TempY(0) < -1 Then cos8TempY(0) = -1
                If sin8Temp(0) > 1 Then sin8Temp(0) = 1
                If sin8Temp(0) < -1 Then sin8Temp(0) = -1
                If cos8TempY(0) >= 0 And sin8Temp(0) >= 0 Then AngleX(0) = System.Math.Asin(sin8Temp(0))
                If cos8TempY(0) >= 0 And sin8Temp(0) < 0 Then AngleX(0) = 2 * System.Math.PI - System.Math.Asin(System.Math.Abs(sin8Temp(0)))
                If cos8TempY(0) < 0 And sin8Temp(0) >= 0 Then AngleX(0) = System.Math.PI - System.Math.Asin(sin8Temp(0))
                If cos8TempY(0) < 0 And sin8Temp(0) < 0 Then AngleX(0) = System.Math.Asin(System.Math.Abs(sin8Temp(0))) + System.Math.PI
                ' This set is returned at once, without the rebuild check that the normal branch
                ' applies.
                AngleZ(0) = 0

                Result(0) = AngleX(0)
                Result(1) = AngleY(0)
                Result(2) = AngleZ(0)
                Return Result
            End If
            Dim TestMatrix(2, 2) As Double
            ' Rebuilds the matrix from each candidate set in the same X·Y·Z order and accepts the
            ' first set that matches the input within MCompare's tolerance.
            For Count = 0 To 1
                RMat = MRotInit(AngleX(Count), "X")
                YMat = MRotInit(AngleY(Count), "Y")
                ZMat = MRotInit(AngleZ(Count), "Z")
                ResMat = MMulti(MMulti(RMat, YMat), ZMat)
                If MCompare(ResMat, Matrix) = True Then
                    Result(0) = AngleX(Count)
                    Result(1) = AngleY(Count)
                    Result(2) = AngleZ(Count)
                    Return Result
                End If

            Next
            ' If neither set reproduces the input, the first candidate set is returned anyway.
            ' Callers cannot tell this case from a verified one.
            Result(0) = AngleX(0)
            Result(1) = AngleY(0)
            Result(2) = AngleZ(0)
            Return Result

        End Function

        ''' <summary>
        ''' True when every one of the nine entries differs by at most 1e-6 in absolute terms. A NaN
        ''' difference fails the &gt; test, so it does not count as a mismatch.
        ''' </summary>
        Public Shared Function MCompare(ByVal Matrix1(,) As Double, ByVal Matrix2(,) As Double) As Boolean
            Dim x As Integer, y As Integer
            For x = 0 To 2
                For y = 0 To 2
                    If System.Math.Abs(Matrix1(x, y) - Matrix2(x, y)) > 0.000001 Then
                        Return False
                    End If
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' Builds a 16-element transform. Indices 0-2, 4-6 and 8-10 hold the columns of
        ''' Rz(RZ)·Ry(RY)·Rx(RX) built from the usual axis rotations, indices 3, 7 and 11 are 0,
        ''' indices 12-14 hold the translation and index 15 is 1. For example, RZ = π/2 with the
        ''' other angles 0 gives indices 0-2 = (0, 1, 0) and 4-6 = (-1, 0, 0).
        ''' </summary>
        Public Shared Function GetMatrix(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal RX As Double, ByVal RY As Double, ByVal RZ As Double) As Double()

            Dim Result(15) As Double

            Result(0) = System.Math.Cos(RY) * System.Math.Cos(RZ)
            Result(1) = System.Math.Sin(RZ) * System.Math.Cos(RY)
            Result(2) = -System.Math.Sin(RY)
            Result(3) = 0

            Result(4) = System.Math.Sin(RX) * System.Math.Sin(RY) * System.Math.Cos(RZ) - System.Math.Cos(RX) * System.Math.Sin(RZ)
            Result(5) = System.Math.Sin(RX) * System.Math.Sin(RZ) * System.Math.Sin(RY) + System.Math.Cos(RX) * System.Math.Cos(RZ)
            Result(6) = System.Math.Sin(RX) * System.Math.Cos(RY)
            Result(7) = 0

            Result(8) = System.Math.Sin(RY) * System.Math.Cos(RZ) * System.Math.Cos(RX) + System.Math.Sin(RX) * System.Math.Sin(RZ)
            Result(9) = System.Math.Cos(RX) * System.Math.Sin(RZ) * System.Math.Sin(RY) - System.Math.Sin(RX) * System.Math.Cos(RZ)
            Result(10) = System.Math.Cos(RX) * System.Math.Cos(RY)
            Result(11) = 0

            ' The translation sits in the last group of four. GetTransform reads it back from the
            ' same positions.
            Result(12) = X
            Result(13) = Y
            Result(14) = Z
            Result(15) = 1
            Return Result

        End Function

        ''' <summary>
        ''' Inverse of GetMatrix. It reads the translation directly, derives one candidate for each
        ''' angle plus an alternative with the same sine or cosine, and lets CompareMatrixs choose
        ''' the first combination whose GetMatrix output reproduces tMatrix. X, Y and Z are written
        ''' even when it returns False, and the angles then keep the first candidates.
        ''' </summary>
        Public Shared Function GetTransform(ByVal tMatrix() As Double, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef RX As Double, ByRef RY As Double, ByRef RZ As Double) As Boolean
            Dim srx, sry, srz As Double
            X = tMatrix(12)
            Y = tMatrix(13)
            Z = tMatrix(14)
            ' Element 2 is -sin RY, so RY falls in [-π/2, π/2]. A value outside [-1, 1] makes Asin
            ' return NaN.
            RY = System.Math.Asin(-tMatrix(2))

            ' sry is the other angle with the same sine: π - RY for a positive RY and -π - RY for
            ' a negative one. For example, 0.5 gives about 2.6416. When RY is exactly 0, sry keeps
            ' its initial value 0 and so equals RY.
            If RY > 0 Then
                sry = System.Math.PI - RY
            End If
            If RY < 0 Then
                sry = -System.Math.PI - RY
            End If

            ' Element 0 is cos RY cos RZ and element 10 is cos RX cos RY, so each can yield its
            ' angle only when cos RY can be divided out.
            If System.Math.Abs(System.Math.Cos(RY)) > MatrixOp.Zero Then
                ' Acos returns values in [0, π] only. The negated angle srz has the same cosine
                ' and covers rotations in the other half-turn.
                RZ = System.Math.Acos(tMatrix(0) / System.Math.Cos(RY))
                ' Snaps a value within Zero of π to exactly π, so that -π and π produce identical
                ' rebuilds.
                If System.Math.Abs(RZ - System.Math.PI) < MatrixOp.Zero Then RZ = System.Math.PI
                srz = -RZ
                RX = System.Math.Acos(tMatrix(10) / System.Math.Cos(RY))
                If System.Math.Abs(RX - System.Math.PI) < MatrixOp.Zero Then RX = System.Math.PI
                srx = -RX
                ' The angles are only accepted when one of the eight sign combinations rebuilds
                ' the input.
                If Not CompareMatrixs(tMatrix, X, Y, Z, RX, RY, RZ, srx, sry, srz) Then
                    Return False
                End If
                Return True
            Else
                ' With cos RY at zero, elements 0 and 10 carry no angle information, so RX and RZ
                ' are taken from elements 5, 4 and 9 instead. The result still has to pass
                ' CompareMatrixs.
                RX = (2 * System.Math.Acos(tMatrix(5)) + System.Math.Asin(tMatrix(4) + tMatrix(9))) / 2
                RZ = (-System.Math.Acos(tMatrix(5)) + System.Math.Asin(tMatrix(4) + tMatrix(9))) / 2
                If System.Math.Abs(RZ - System.Math.PI) < MatrixOp.Zero Then RZ = System.Math.PI
                If System.Math.Abs(RX - System.Math.PI) < MatrixOp.Zero Then RX = System.Math.PI
                srz = -RZ
                srx = -RX
                If CompareMatrixs(tMatrix, X, Y, Z, RX, RY, RZ, srx, sry, srz) Then
                    Return True
                End If

            End If
            Return False
        End Function

        ''' <summary>
        ''' Tries combinations of the first and alternative angles in a fixed order: all first; then
        ''' srx; sry; srz; srx and sry; srx and srz; sry and srz; and finally all three
        ''' alternatives. The first combination that CompareMatrix accepts is written back through
        ''' the ByRef angles. When several match, the earlier one wins, and when none matches the
        ''' angles stay unchanged and False is returned.
        ''' </summary>
        Private Shared Function CompareMatrixs(ByVal tmatrix() As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef RX As Double, ByRef RY As Double, ByRef RZ As Double, ByVal srx As Double, ByVal sry As Double, ByVal srz As Double) As Boolean
            Dim res As Boolean = True
            Dim nx, ny, nz As Double

            nx = RX
            ny = RY
            nz = RZ
            If CompareMatrix(tmatrix, X, Y, Z, nx, ny, nz) Then
                RX = nx
                RY = ny
                RZ = nz
            Else
                nx = srx
                ny = RY
                nz = RZ
                If CompareMatrix(tmatrix, X, Y, Z, nx, ny, nz) Then
                    RX = nx
                    RY = ny
                    RZ = nz
                Else
                    nx = RX
                    ny = sry
                    nz = RZ
                    If CompareMatrix(tmatrix, X, Y, Z, nx, ny, nz) Then
                        RX = nx
                        RY = ny
                        RZ = nz
                    Else
                        nx = RX
                        ny = RY
                        nz = srz
                        If CompareMatrix(tmatrix, X, Y, Z, nx, ny, nz) Then
                            RX = nx
                            RY = ny
                            RZ = nz
                        Else
                            nx = srx
                            ny = sry
                            nz = RZ
                            If CompareMatrix(tmatrix, X, Y, Z, nx, ny, nz) Then
                                RX = nx
                                RY = ny
                                RZ = nz
                            Else
                                nx = srx
                                ny = RY
                                nz = srz
                                If CompareMatrix(tmatrix, X, Y, Z, nx, ny, nz) Then
                                    RX = nx
                                    RY = ny
                                    RZ = nz
                                Else
                                    nx = RX
                                    ny = sry
                                    nz = srz
                                    If CompareMatrix(tmatrix, X, Y, Z, nx, ny, nz) Then
                                        RX = nx
                                        RY = ny
                                        RZ = nz
                                    Else
                                        nx = srx
                                        ny = sry
                                        nz = srz
                                        If CompareMatrix(tmatrix, X, Y, Z, nx, ny, nz) Then
                                            RX = nx
                                            RY = ny
                                            RZ = nz
                                        Else
                                            res = False
                                        End If
                                    End If

                                End If
                            End If

                        End If
                    End If

                End If
            End If
            Return res
        End Function

        ''' <summary>
        ''' All 16 elements, translation included, must agree within 1e-6, as in MCompare: the angles
        ''' come from Asin and Acos, whose rounding alone can exceed 1e-15.
        ''' </summary>
        Private Shared Function CompareMatrix(ByVal tmatrix() As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal RX As Double, ByVal RY As Double, ByVal RZ As Double) As Boolean
            Dim cmatrix() As Double
            ' Rebuilding through GetMatrix means the comparison uses the same element layout that
            ' GetTransform reads.
            cmatrix = GetMatrix(X, Y, Z, RX, RY, RZ)
            Dim i As Integer
            For i = 0 To 15
                If System.Math.Abs(cmatrix(i) - tmatrix(i)) > 0.000001 Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Rounds each of the nine entries in place to Decimals places, using Math.Round's default
        ''' round-half-to-even rule, then clamps them to [-1, 1]. It always returns True.
        ''' </summary>
        Private Shared Function MFormatMatrix(ByRef Matrix(,) As Double, ByVal Decimals As Byte) As Boolean
            Dim x As Integer, y As Integer

            For x = 0 To 2
                For y = 0 To 2
                    Matrix(x, y) = System.Math.Round(Matrix(x, y), Decimals)
                    If Matrix(x, y) > 1 Then Matrix(x, y) = 1
                    If Matrix(x, y) < -1 Then Matrix(x, y) = -1
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' Returns upper bounds, not counts: a 3x3 array gives Row = 2 and Col = 2, and a 3x1
        ''' column vector gives 2 and 0. A Nothing array throws NullReferenceException here, and the
        ''' callers' Catch blocks turn that into error 5022 or 5028.
        ''' </summary>
        Private Shared Sub Find_R_C(ByVal Mat(,) As Double, ByRef Row As Integer, ByRef Col As Integer)
            Row = Mat.GetUpperBound(0)
            Col = Mat.GetUpperBound(1)
        End Sub

        ''' <summary>
        ''' Entry-wise sum of two matrices of equal shape. A shape mismatch raises error 5005; a
        ''' null matrix or any other failure raises 5022.
        ''' </summary>
        Public Shared Function Add(ByVal Mat1(,) As Double, ByVal Mat2(,) As Double) As Double(,)
            Dim Mat3(,) As Double
            Dim r, c As Integer
            Dim r1, c1 As Integer
            Dim r2, c2 As Integer
            Try
                Find_R_C(Mat1, r, c)
                Find_R_C(Mat2, r1, c1)
                If r <> r1 Or c <> c1 Then
                    ' Err.Raise throws, so control goes straight to the Catch below. The Catch
                    ' re-raises the same number, which lets the caller see 5005 rather than the
                    ' generic 5022.
                    Err.Raise("5005", , "Dimensions of the two matrices do not match !")
                    Return Nothing
                Else
                    ReDim Mat3(r, c)
                    For r2 = 0 To r
                        For c2 = 0 To c
                            Mat3(r2, c2) = Mat1(r2, c2) + Mat2(r2, c2)
                        Next
                    Next
                    Return Mat3
                End If
            Catch
                If Err.Number = 5005 Then
                    Err.Raise("5005", , "Dimensions of the two matrices do not match !")
                Else
                    Err.Raise("5022", , "One or both of the matrices are null, this operation cannot be done !!")
                End If
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' 4x4 rotation about X with the translation row and column set to identity. Its 3x3 block
        ''' is the transpose of MRotInit's X matrix for the same angle.
        ''' </summary>
        Public Shared Function XAxis4(ByVal Angle As Double) As Double(,)
            Dim Result(3, 3) As Double

            Result(0, 0) = 1
            Result(1, 0) = 0
            Result(2, 0) = 0
            Result(3, 0) = 0
            Result(0, 1) = 0
            Result(1, 1) = System.Math.Cos(Angle)
            Result(2, 1) = -1 * System.Math.Sin(Angle)
            Result(3, 1) = 0
            Result(0, 2) = 0
            Result(1, 2) = System.Math.Sin(Angle)
            Result(2, 2) = System.Math.Cos(Angle)
            Result(3, 2) = 0
            Result(0, 3) = 0
            Result(1, 3) = 0
            Result(2, 3) = 0
            Result(3, 3) = 1
            Return Result

        End Function


        ''' <summary>
        ''' 4x4 rotation about Y whose 3x3 block has the same sign layout as MRotInit's Y matrix.
        ''' </summary>
        Public Shared Function YAxis4(ByVal Angle As Double) As Double(,)
            Dim Result(3, 3) As Double

            Result(0, 0) = System.Math.Cos(Angle)
            Result(1, 0) = 0
            Result(2, 0) = System.Math.Sin(Angle)
            Result(3, 0) = 0
            Result(0, 1) = 0
            Result(1, 1) = 1
            Result(2, 1) = 0
            Result(3, 1) = 0
            Result(0, 2) = -1 * System.Math.Sin(Angle)
            Result(1, 2) = 0
            Result(2, 2) = System.Math.Cos(Angle)
            Result(3, 2) = 0
            Result(0, 3) = 0
            Result(1, 3) = 0
            Result(2, 3) = 0
            Result(3, 3) = 1
            Return Result

        End Function


        ''' <summary>
        ''' 4x4 rotation about Z whose 3x3 block is the transpose of MRotInit's Z matrix for the
        ''' same angle.
        ''' </summary>
        Public Shared Function ZAxis4(ByVal Angle As Double) As Double(,)
            Dim Result(3, 3) As Double

            Result(0, 0) = System.Math.Cos(Angle)
            Result(1, 0) = -1 * System.Math.Sin(Angle)
            Result(2, 0) = 0
            Result(3, 0) = 0
            Result(0, 1) = System.Math.Sin(Angle)
            Result(1, 1) = System.Math.Cos(Angle)
            Result(2, 1) = 0
            Result(3, 1) = 0
            Result(0, 2) = 0
            Result(1, 2) = 0
            Result(2, 2) = 1
            Result(3, 2) = 0
            Result(0, 3) = 0
            Result(1, 3) = 0
            Result(2, 3) = 0
            Result(3, 3) = 1
            Return Result

        End Function

        ''' <summary>
        ''' Entry-wise difference Mat1 - Mat2 for equal shapes. A mismatch raises 5007, and anything
        ''' else that fails raises 5022.
        ''' </summary>
        Public Shared Function Subtract(ByVal Mat1(,) As Double, ByVal Mat2(,) As Double) As Double(,)

            Dim Mat3(,) As Double
            Dim r, c As Integer
            Dim r1, c1 As Integer
            Dim r2, c2 As Integer
            Try
                Find_R_C(Mat1, r, c)
                Find_R_C(Mat2, r1, c1)
                If r <> r1 Or c <> c1 Then
                    Err.Raise("5007", , "Dimensions of the two matrices do not match !")
                    Return Nothing
                Else
                    ReDim Mat3(r, c)
                    For r2 = 0 To r
                        For c2 = 0 To c
                            Mat3(r2, c2) = Mat1(r2, c2) - Mat2(r2, c2)
                        Next
                    Next
                    Return Mat3
                End If
            Catch
                If Err.Number = 5007 Then
                    Err.Raise("5007", , "Dimensions of the two matrices do not match !")
                Else
                    Err.Raise("5022", , "One or both of the matrices are null, this operation cannot be done !!")
                End If
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' General product. The column bound of Mat1 must equal the row bound of Mat2, otherwise
        ''' error 5009 is raised. For example, a 3x1 times a 1x3 passes the check (column bound 0
        ''' against row bound 0) and gives a 3x3 result.
        ''' </summary>
        Public Shared Function Multiply(ByVal Mat1(,) As Double, ByVal Mat2(,) As Double) As Double(,)
            Dim r, c As Integer
            Dim r1, c1 As Integer
            Dim r2, c2 As Integer
            Dim Mat3(,) As Double
            Dim Temp As Double = 0
            Try
                Find_R_C(Mat1, r, c)
                Find_R_C(Mat2, r1, c1)
                If c <> r1 Then
                    Err.Raise("5009", , "Dimensions of the two matrices not suitable for multiplication !")
                    Return Nothing
                Else
                    ' The result takes its rows from Mat1 and its columns from Mat2.
                    ReDim Mat3(r, c1)
                    For r2 = 0 To r
                        For c2 = 0 To c1
                            ' r1 is reused as the summation index once the shape check no longer
                            ' needs it. Temp is reset after each entry so that sums do not carry
                            ' over.
                            For r1 = 0 To c
                                Temp = Temp + (Mat1(r2, r1) * Mat2(r1, c2))
                            Next
                            Mat3(r2, c2) = Temp
                            Temp = 0
                        Next
                    Next
                    Return Mat3
                End If
            Catch
                If Err.Number = 5009 Then
                    Err.Raise("5009", , "Dimensions of the two matrices not suitable for multiplication !")
                Else
                    Err.Raise("5022", , "One or both of the matrices are null, this operation cannot be done !!")
                End If
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Multiplies a matrix by a vector whose length equals the matrix's column count, returning
        ''' one value per row. A length mismatch raises 5009, and a Nothing matrix or vector raises
        ''' 5022.
        ''' </summary>
        Public Shared Function MultiplyMxV(ByVal Mat(,) As Double, ByVal Vec() As Double) As Double()
            Dim r, c As Integer
            Dim r2, c2 As Integer
            Dim Temp As Double = 0

            Try
                Find_R_C(Mat, r, c)
                If c <> Vec.Length - 1 Then
                    Err.Raise("5009", , "Dimensions of the two matrices not suitable for multiplication !")
                    Return Nothing
                Else
                    Dim Result(r) As Double
                    For r2 = 0 To r
                        For c2 = 0 To c
                            Temp = Temp + (Mat(r2, c2) * Vec(c2))
                        Next
                        Result(r2) = Temp
                        Temp = 0
                    Next
                    Return Result
                End If
            Catch
                If Err.Number = 5009 Then
                    Err.Raise("5009", , "Dimensions of the two matrices not suitable for multiplication !")
                Else
                    Err.Raise("5022", , "One or both of the matrices are null, this operation cannot be done !!")
                End If
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Determinant by Gaussian elimination on a copy. Each pivot is multiplied into EquSign and
        ''' eliminated from the rows below, so EquSign ends as the product of the pivots with one
        ''' sign change per column swap. For example, [[2,1],[4,3]] has pivot 2, the lower row
        ''' becomes 3 - 4·(1/2) = 1, the next pivot is 1, and the result is 2. A non-square matrix
        ''' raises 5011.
        ''' </summary>
        Public Shared Function Det(ByVal Mat(,) As Double) As Double
            Dim c, r As Integer, EquSign As Double = 1
            Dim n As Integer, Multiplier As Double
            Dim temp(,) As Double
            Dim i, j, k, l As Integer
            Dim z, x As Integer
            Dim Swap As Double
            Try
                Find_R_C(Mat, r, c)
                If r <> c Then
                    Err.Raise("5011", , "Matrix should be a square matrix !")
                Else
                    n = r
                    EquSign = 1
                    ' Cloning keeps the caller's array unchanged while temp is overwritten during
                    ' elimination.
                    temp = Mat.Clone
                    For j = 0 To n
                        ' A zero pivot is replaced by swapping column j with the first later
                        ' column that has a nonzero entry in row j. Only rows j to n are swapped,
                        ' because later steps never read the rows above.
                        If temp(j, j) = 0 Then
                            k = j
                            Do While k < n And temp(j, k) = 0
                                k += 1
                            Loop
                            If temp(j, k) = 0 Then
                                EquSign = 0
                                ' Exit Function leaves the return value unassigned, so the
                                ' function returns 0.0, the Double default. That is the
                                ' determinant when row j has no nonzero entry from column j
                                ' onward.
                                Exit Function
                            Else
                                For i = j To n
                                    Swap = temp(i, k)
                                    temp(i, k) = temp(i, j)
                                    temp(i, j) = Swap
                                Next
                                EquSign = -EquSign
                            End If
                        End If
                        Multiplier = temp(j, j)
                        EquSign = EquSign * Multiplier
                        If j < n Then
                            x = j + 1
                            For k = x To n
                                For z = x To n
                                    ' Only columns after j are updated. The entries below the
                                    ' pivot in column j are left as they are and are never read
                                    ' again.
                                    temp(k, z) = temp(k, z) - temp(k, j) * (temp(j, z) / Multiplier)
                                Next
                            Next
                        End If
                    Next

                End If
                Return EquSign
            Catch
                If Err.Number = 5011 Then
                    Err.Raise("5011", , "Matrix should be a square matrix !")
                Else
                    Err.Raise("5022", , "In order to do this operation values must be assigned to the matrix !!")
                End If
            End Try
        End Function

        ''' <summary>
        ''' Gauss-Jordan inversion done with column operations. Each step applied to temp is
        ''' repeated on Result, which starts as the identity, so Result holds the inverse once temp
        ''' has become the identity. For example, [[2,0],[0,4]] has column 0 scaled by 1/2 and
        ''' column 1 by 1/4, giving [[0.5,0],[0,0.25]].
        ''' </summary>
        Public Shared Function Inv(ByVal Mat(,) As Double) As Double(,)
            Dim Temp1 As Double
            Dim p As Double, m As Double
            Dim Result(,), temp(,) As Double
            Dim i, j As Integer
            Dim k, n As Integer
            Dim c, r As Integer
            Try
                ' Only the equality of the two bounds is tested, so the order in which they are
                ' received does not affect the check.
                Find_R_C(Mat, c, r)
                If r <> c Then
                    Err.Raise("5014", , "Matrix should be a square matrix !")
                Else
                    ' Det runs first, so a singular matrix raises 5012 before any elimination
                    ' takes place.
                    If Det(Mat) = 0 Then
                        Err.Raise("5012", , "Determinent equals zero, inverse can't be found !")
                    Else
                        n = r
                        temp = Mat.Clone
                        ReDim Result(n, n)
                        For j = 0 To n
                            For i = 0 To n
                                Result(i, j) = 0
                            Next
                            Result(j, j) = 1
                        Next
                        For j = 0 To n
                            ' A pivot smaller than 1e-10 in magnitude is repaired by adding the
                            ' first later column with a usable entry in row j. The same addition
                            ' is applied to Result, so the two matrices stay in step.
                            If System.Math.Abs(temp(j, j)) < 0.0000000001 Then
                                p = j + 1
                                For i = p To n
                                    If i = j Then Exit For
                                    If System.Math.Abs(temp(j, i)) > 0.0000000001 Then
                                        For k = 0 To n
                                            temp(k, j) = temp(k, j) + temp(k, i)
                                            Result(k, j) = Result(k, j) + Result(k, i)
                                        Next
                                        Exit For
                                    End If
                                Next
                            End If
                            ' Scales column j so that its pivot becomes 1.
                            p = 1 / temp(j, j)
                            For i = 0 To n
                                temp(i, j) = p * temp(i, j)
                                Result(i, j) = p * Result(i, j)
                            Next

                            ' Clears row j in every other column by subtracting m times the unit
                            ' pivot column.
                            For i = 0 To n
                                If i = j Then Continue For
                                m = temp(j, i)
                                For k = 0 To n
                                    temp(k, i) = temp(k, i) - m * temp(k, j)
                                    Result(k, i) = Result(k, i) - m * Result(k, j)
                                Next
                            Next

                        Next
                        Return Result
                    End If
                End If

            Catch
                ' Only 5012 and 5014 are re-raised. Any other exception, such as one from a
                ' Nothing matrix, is swallowed, and the function returns Nothing.
                If Err.Number = 5012 Then
                    Err.Raise("5012", , "Determinent equals zero, inverse can't be found !")
                ElseIf Err.Number = 5014 Then
                    Err.Raise("5014", , "Matrix should be a square matrix !")

                End If
            End Try
        End Function

        ''' <summary>
        ''' Cross product of two 3x1 column vectors, returned as a 3x1 array. For example, (1,0,0) ×
        ''' (0,1,0) gives (0,0,1). Any other shape raises 5016, and a Nothing argument raises 5022.
        ''' </summary>
        Public Shared Function MultiplyVectors(ByVal Mat1(,) As Double, ByVal Mat2(,) As Double) As Double(,)
            Dim r, c As Integer
            Dim r1, c1 As Integer
            Dim Mat3(2, 0) As Double
            Dim x, y, z As Double
            Try
                Find_R_C(Mat1, r, c)
                Find_R_C(Mat2, r1, c1)
                If r <> 2 Or c <> 0 Then
                    Err.Raise("5016", , "Dimension should be (2 x 0) for both matrices in order to do cross multiplication !")
                    Return Nothing
                ElseIf r1 <> 2 Or c1 <> 0 Then
                    Err.Raise("5016", , "Dimension should be (2 x 0) for both matrices in order to do cross multiplication !")
                    Return Nothing
                Else
                    x = (Mat1(1, 0) * Mat2(2, 0)) - (Mat1(2, 0) * Mat2(1, 0))
                    y = (Mat1(2, 0) * Mat2(0, 0)) - (Mat1(0, 0) * Mat2(2, 0))
                    z = (Mat1(0, 0) * Mat2(1, 0)) - (Mat1(1, 0) * Mat2(0, 0))
                    Mat3(0, 0) = x
                    Mat3(1, 0) = y
                    Mat3(2, 0) = z
                    Return Mat3
                End If
            Catch
                If Err.Number = 5016 Then
                    Err.Raise("5016", , "Dimension should be (2 x 0) for both matrices in order to do cross multiplication !")

                Else
                    Err.Raise("5022", , "One or both of the matrices are null, this operation cannot be done !!")
                End If
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Euclidean length of a 3x1 column vector. For example, (3,4,0) gives 5. A wrong shape
        ''' reaches the caller as error 5018 with the message from the Catch.
        ''' </summary>
        Public Shared Function VectorMagnitude(ByVal Mat(,) As Double) As Double
            Dim r, c As Integer
            Try
                Find_R_C(Mat, r, c)
                If r <> 2 Or c <> 0 Then
                    Err.Raise("5018", , "Dimension of the matrix should be (2 x 0) in order to find the vector's norm !")
                Else
                    Return System.Math.Sqrt((Mat(0, 0) * Mat(0, 0)) + (Mat(1, 0) * Mat(1, 0)) + (Mat(2, 0) * Mat(2, 0)))
                End If
            Catch
                If Err.Number = 5018 Then
                    Err.Raise("5018", , "Dimension of the matrix should be (2 x 0) in order to find the vector's magnitude !")
                Else
                    Err.Raise("5022", , "In order to do this operation values must be assigned to the matrix !!")
                End If
            End Try
        End Function

        ''' <summary>
        ''' Swaps rows and columns for a matrix of any shape. An r×c array becomes c×r, and a
        ''' Nothing matrix raises 5028.
        ''' </summary>
        Public Shared Function Transpose(ByVal Mat(,) As Double) As Double(,)
            Dim r, c As Integer
            Dim r1, c1 As Integer
            Dim Mat2(,) As Double
            Try
                Find_R_C(Mat, r, c)
                ReDim Mat2(c, r)
                For r1 = 0 To r
                    For c1 = 0 To c
                        Mat2(c1, r1) = Mat(r1, c1)
                    Next
                Next
                Return Mat2
            Catch
                Err.Raise("5028", , "In order to do this operation values must be assigned to the matrix !!")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Multiplies every entry by Value into a new array of the same shape, leaving the input
        ''' unchanged.
        ''' </summary>
        Public Shared Function ScalarMultiply(ByVal Value As Double, ByVal Mat(,) As Double) As Double(,)
            Dim r, c As Integer
            Dim r1, c1 As Integer
            Try
                Find_R_C(Mat, r, c)
                Dim Mat2(r, c) As Double
                For r1 = 0 To r
                    For c1 = 0 To c
                        Mat2(r1, c1) = Mat(r1, c1) * Value
                    Next
                Next
                Return Mat2
            Catch
                Err.Raise("5022", , "Matrix was not assigned")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Divides every entry by Value. A Value of 0 raises no exception, because Double division
        ''' gives infinities or NaN.
        ''' </summary>
        Public Shared Function ScalarDivide(ByVal Value As Double, ByVal Mat(,) As Double) As Double(,)
            Dim r, c As Integer
            Dim r1, c1 As Integer
            Try
                Find_R_C(Mat, r, c)
                Dim Mat2(r, c) As Double
                For r1 = 0 To r
                    For c1 = 0 To c
                        Mat2(r1, c1) = Mat(r1, c1) / Value
                    Next
                Next
                Return Mat2
            Catch
                Err.Raise("5022", , "Matrix was not assigned")
                Return Nothing
            End Try
        End Function

    End Class
#End Region

#Region " Compare "

    Public Class CompareOp
        ''' <summary>
        ''' Compares two strings with a textual operator. When both sides pass IsNumeric they are
        ''' compared as Doubles; otherwise they are compared as strings under the project's Option
        ''' Compare setting. For example, "10" &gt; "9" is True numerically, while "10a" &gt; "9" is
        ''' False because "10a" sorts before "9" as a string.
        ''' </summary>
        Public Function Evaluate(ByVal LeftSide As String, ByVal RightSide As String, ByVal Operand As String) As Boolean

            Select Case Operand
                Case ">"
                    If (IsNumeric(LeftSide) And IsNumeric(RightSide)) Then
                        If CDbl(LeftSide) > CDbl(RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If (LeftSide > RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                Case ">="
                    If (IsNumeric(LeftSide) And IsNumeric(RightSide)) Then
                        If CDbl(LeftSide) >= CDbl(RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If (LeftSide >= RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                Case "<="
                    If (IsNumeric(LeftSide) And IsNumeric(RightSide)) Then
                        If CDbl(LeftSide) <= CDbl(RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If (LeftSide <= RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                Case "<"
                    If (IsNumeric(LeftSide) And IsNumeric(RightSide)) Then
                        If CDbl(LeftSide) < CDbl(RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If (LeftSide < RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                Case "="
                    If (IsNumeric(LeftSide) And IsNumeric(RightSide)) Then
                        If CDbl(LeftSide) = CDbl(RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If (LeftSide = RightSide) Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                ' "<>" is the exact negation of "=", including the switch between numeric and
                ' string comparison.
                Case "<>"
                    If (IsNumeric(LeftSide) And IsNumeric(RightSide)) Then
                        If CDbl(LeftSide) = CDbl(RightSide) Then
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        If (LeftSide = RightSide) Then
                            Return False
                        Else
                            Return True
                        End If
                    End If
                ' Lower-casing both sides makes the match ignore case whatever Option Compare is
                ' set to. RightSide is the pattern, so wildcards belong on that side.
                Case "LIKE"
                    Return LeftSide.ToLower() Like RightSide.ToLower()

            End Select
            ' Reached only for an operator that no case lists, which therefore always compares as
            ' False.
            Return False
        End Function
    End Class

#End Region

#Region " Math "

    ''' <summary>
    ''' Small numeric helpers for building coordinate axes, computing determinants and taking a
    ''' clamped arc cosine.
    ''' </summary>
    Public Class Math
        Public Const EPS As Double = 0.000001

        ''' <summary>
        ''' Writes into u a vector perpendicular to both n and r, without normalizing it. It picks
        ''' one or two of u's components and solves u·n = 0 and u·r = 0 for the rest. The parameters
        ''' are ByRef, but only u1 to u3 are written. For example, n = (0,0,1) and r = (1,0,0) take
        ''' the n1 = 0 path with n2 = 0, so u2 = 1, u3 = 0 and u1 = 0, giving (0,1,0).
        ''' </summary>
        Public Shared Sub GetThirdVectorForCS(ByRef n1 As Double, ByRef n2 As Double, ByRef n3 As Double, ByRef r1 As Double, ByRef r2 As Double, ByRef r3 As Double, ByRef u1 As Double, ByRef u2 As Double, ByRef u3 As Double)

            ' When n and r both lie in the YZ plane, (1,0,0) is perpendicular to both. It is the
            ' answer unless all four remaining components are nonzero.
            If (r1 = 0) And (n1 = 0) Then
                u1 = 1
                If (r2 = 0) Or (n2 = 0) Or (r3 = 0) Or (n3 = 0) Then
                    u3 = 0
                    u2 = 0
                    Exit Sub
                Else
                    ' When the YZ parts are also parallel (n3·r2 = r3·n2), u = (1, -r3/r2, 1) is
                    ' likewise perpendicular to both. Otherwise u stays (1,0,0).
                    If (n3 * r2 - r3 * n2) = 0 Then
                        u3 = 1
                        u2 = -r3 * n2 / (r2 * n2)
                        Exit Sub
                    Else
                        u3 = 0
                        u2 = 0
                        Exit Sub
                    End If
                End If
            Else
                ' r1 = 0 here means n1 is nonzero, because the branch above took the case where
                ' both are zero. u2 and u3 are chosen so that u·r is zero, and u1 is then solved
                ' from u·n = 0.
                If r1 = 0 Then
                    If r2 = 0 Then
                        u2 = 1
                        u3 = 0
                    Else
                        u2 = -r3 / r2
                        u3 = 1
                    End If
                    u1 = -(n2 * u2 + n3 * u3) / n1
                    Exit Sub
                Else
                    ' The mirror case: n1 = 0 and r1 is nonzero, so u2 and u3 make u·n zero and u1
                    ' is solved from u·r = 0.
                    If n1 = 0 Then
                        If n2 = 0 Then
                            u2 = 1
                            u3 = 0
                        Else
                            u2 = -n3 / n2
                            u3 = 1
                        End If
                        u1 = -(r2 * u2 + r3 * u3) / r1
                        Exit Sub
                    Else
                        ' General case. u1 below always makes u·n zero. The choice u2 = 1, u3 =
                        ' -(n1r2 - n2r1)/(n1r3 - n3r1) then also makes u·r zero. The two earlier
                        ' tests cover the cases where one of those brackets is 0, which avoids a
                        ' division by zero.
                        If (n1 * r2 - n2 * r1) = 0 Then
                            u3 = 0
                            u2 = 1
                        ElseIf (n1 * r3 - n3 * r1) = 0 Then
                            u2 = 0
                            u3 = 1
                        Else
                            u2 = 1
                            u3 = -((n1 * r2 - n2 * r1) / (n1 * r3 - n3 * r1))
                        End If
                        u1 = -(n2 * r1 * u2 + n3 * r1 * u3) / (n1 * r1)
                        Exit Sub
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Triple product u·(v×w), the determinant with u, v and w as its columns. (1,0,0), (0,1,0)
        ''' and (0,0,1) give 1, and any two parallel vectors give 0. The arguments are ByRef but are
        ''' only read.
        ''' </summary>
        Public Shared Function Determinant3D(ByRef u1 As Double, ByRef u2 As Double, ByRef u3 As Double, ByRef v1 As Double, ByRef v2 As Double, ByRef v3 As Double, ByRef w1 As Double, ByRef w2 As Double, ByRef w3 As Double) As Double
            Dim c, cp As Double

            c = (u1 * v2 * w3) + (v1 * w2 * u3) + (w1 * u2 * v3)
            cp = (w1 * v2 * u3) + (u1 * w2 * v3) + (v1 * u2 * w3)
            Return c - cp

        End Function

        ''' <summary>
        ''' Acos that clamps instead of returning NaN. Inputs below -1 give π and inputs above 1
        ''' give 0, so a cosine of 1.0000001 caused by rounding still yields 0.
        ''' </summary>
        Public Shared Function ArcCos(ByRef xX As Double) As Double

            If xX < -1 Then
                Return System.Math.PI
            ElseIf xX > 1 Then
                Return 0.0
            Else
                Return System.Math.Acos(xX)
            End If

        End Function

    End Class

#End Region


    ''' <summary>
    ''' Thrown by NormFromString with the unmatched text as its detail.
    ''' </summary>
    Public Class UnknownNormException
        Inherits AlleVia.Common.MultiLangException

        Public Sub New(ByVal det As String)
            MyBase.New(det)
        End Sub
    End Class


    ''' <summary>
    ''' Always returns Nothing, so callers must handle a missing trace object.
    ''' </summary>
    Public Shared Function GetDefaultStalker() As ITrace
        Return Nothing
    End Function

    ''' <summary>
    ''' Angle classes default to radians, and every other unit class, known or not, defaults to
    ''' millimetres.
    ''' </summary>
    Public Shared Function DefaultUnit(ByVal uc As Streams.UNIT_CLASS) As Streams.UNIT
        Select Case uc
            Case Streams.UNIT_CLASS.uccAngle
                Return Streams.UNIT.RADIAN
            Case Else
                Return Streams.UNIT.MM
        End Select
    End Function

    Public Shared ReadOnly Property EMPTY_GUID() As String
        Get
            ' Format "N" writes the 32 hex digits with no hyphens or braces.
            Return Guid.Empty.ToString("N")
        End Get
    End Property


#Region " Category "

    ''' <summary>
    ''' Last segment of a branch after trailing separators are trimmed. "A\B\C\" gives "C", and a
    ''' branch without any separator is returned whole.
    ''' </summary>
    Public Shared Function GetLastCat(ByVal branch As String) As String
        branch = branch.TrimEnd(CATEGORY_SEPARATOR)
        Return branch.Substring(GetLastCatStartIndex(branch))
    End Function

    ''' <summary>
    ''' Index just after the last separator of the trimmed branch. "A\B\C" gives 4, and a branch
    ''' without a separator gives 0, because LastIndexOf returns -1.
    ''' </summary>
    Public Shared Function GetLastCatStartIndex(ByVal branch As String) As Integer
        branch = branch.TrimEnd(CATEGORY_SEPARATOR)
        Return branch.LastIndexOf(CATEGORY_SEPARATOR) + 1
    End Function

    ''' <summary>
    ''' Everything before the last separator once trailing separators are trimmed. "A\B\C\" gives
    ''' "A\B", and a top-level branch gives an empty string.
    ''' </summary>
    Public Shared Function GetParentCatBranch(ByVal branch As String) As String
        branch = branch.TrimEnd(CATEGORY_SEPARATOR)
        Dim index As Integer = branch.LastIndexOf(CATEGORY_SEPARATOR)
        If index < 0 Then Return ""

        Return branch.Substring(0, index)
    End Function

    ''' <summary>
    ''' Remainder of the trimmed branch from startIndex, skipping one separator if it stands at that
    ''' index. ("A\B\C", 1) gives "B\C", and an index at or past the end gives an empty string. A
    ''' negative startIndex throws when the character is read.
    ''' </summary>
    Public Shared Function GetSubCatBranch(ByVal branch As String, ByVal startIndex As Integer) As String
        branch = branch.TrimEnd(CATEGORY_SEPARATOR)
        If startIndex >= branch.Length Then Return ""

        If (branch(startIndex) = CATEGORY_SEPARATOR) Then startIndex += 1
        If startIndex = branch.Length Then Return ""

        Return branch.Substring(startIndex)
    End Function


    ''' <summary>
    ''' Joins two branches with exactly one separator, dropping one trailing separator from the
    ''' parent and one leading separator from the sub-branch. ("A\B\", "\C") gives "A\B\C". When
    ''' either part is empty the other is returned on its own, with no separator added.
    ''' </summary>
    Public Shared Function BuildCatBranch(ByVal parentBranch As String, ByVal subBranch As String) As String
        Dim lenPar As Integer = parentBranch.Length - CType(IIf(parentBranch.EndsWith(CATEGORY_SEPARATOR), 1, 0), Integer)
        Dim lenSub As Integer = CType(IIf(subBranch.StartsWith(CATEGORY_SEPARATOR), 1, 0), Integer)

        Dim p As String = parentBranch.Substring(0, lenPar)
        Dim s As String = subBranch.Substring(lenSub)

        If p = "" Then Return s Else If s = "" Then Return p

        Return p + CATEGORY_SEPARATOR + s
    End Function

    Public Shared Function IsCatSubBranch(ByVal parentBranch As String, ByVal branch As String) As Boolean
        ' The match must end on a segment boundary. "A\B" is a sub-branch of "A", "AB" is not, and
        ' equal strings count as sub-branches. The StartsWith prefix test is case-sensitive. An
        ' empty parent matches only an empty branch or one that begins with the separator.
        Return branch.StartsWith(parentBranch) AndAlso (parentBranch.Length = branch.Length OrElse branch(parentBranch.Length) = CATEGORY_SEPARATOR)
    End Function

#End Region ' Category

    ''' <summary>
    ''' Copies str without any character that appears in exclude. "a b_c" with the default set gives
    ''' "abc". A Nothing str gives an empty string instead of throwing.
    ''' </summary>
    Public Shared Function RemoveWhiteSpace(ByVal str As String, Optional ByVal exclude As String = WHITE_SPACE) As String
        If str Is Nothing Then Return ""
        Dim ret As String = ""

        For A As Integer = 0 To str.Length - 1
            If exclude.IndexOf(str(A)) = -1 Then ret += str(A)
        Next A
        Return ret
    End Function


#Region " DB / enums "

    ''' <summary>
    ''' True only when the value converts to exactly the DB_EMPTY marker. A value that CStr cannot
    ''' convert yields False instead of an exception.
    ''' </summary>
    Public Shared Function IsDBEmpty(ByVal value As Object) As Boolean
        Try
            Return CStr(value) = DB_EMPTY
        Catch
        End Try
        Return False
    End Function

#End Region

    ''' <summary>
    ''' NORM_ID.EMPTY gives the localized "none" label. Other values are looked up by position in
    ''' NORM_NAMES. A value outside the array causes an exception that is caught and replaced by the
    ''' enum's own text, which is the number for an undefined value.
    ''' </summary>
    Public Shared Function NormToString(ByVal nNormID As Streams.NORM_ID) As String
        Try
            If nNormID = Streams.NORM_ID.EMPTY Then Return LocalLRS.GetStr("strNone")
            Return NORM_NAMES(CInt(nNormID))
        Catch
            Return nNormID.ToString()
        End Try
    End Function

    ''' <summary>
    ''' The localized "none" label is checked first and maps to NORM_ID.EMPTY. The table is then
    ''' scanned without regard to case, and a match is returned as its index cast to NORM_ID. Text
    ''' that matches nothing throws UnknownNormException rather than returning a default.
    ''' </summary>
    Public Shared Function NormFromString(ByVal strNorm As String) As Streams.NORM_ID
        If strNorm.ToUpper = LocalLRS.GetStr("strNone").ToUpper Then
            Return Streams.NORM_ID.EMPTY
        End If

        For i As Integer = 0 To NORM_NAMES.Length - 1
            If NORM_NAMES(i).ToUpper() = strNorm.ToUpper() Then Return CType(i, Streams.NORM_ID)
        Next


        Throw New UnknownNormException(strNorm)
    End Function


    ''' <summary>
    ''' Legacy property numbers that OldFileToNew splits at strManager. Values 1 to 7 are standard
    ''' properties, and values 8 to MAX are CAD properties numbered from 0.
    ''' </summary>
    Public Enum OLD_FILE_ID
        EMPTY = 0

        ' File properties 
        strAuthor = 1
        strComments = 2
        strKeywords = 3
        strSubject = 4
        strTitle = 5
        strCategory = 6
        strCompany = 7
        strManager = 8
        strMaterial = 9
        strDocumentNumber = 10
        strRevisionNumber = 11
        strProjectName = 12
        MAX = strProjectName
    End Enum

    Public Shared Function StrToBool(ByVal sValue As String) As Boolean
        ' Trim is called before the Try, so a Nothing sValue throws NullReferenceException rather
        ' than returning False.
        Dim val As String = sValue.Trim().ToUpper()
        Try
            ' Numeric text goes through CBool, so "0" is False and any other number, such as "2"
            ' or "-1", is True. Any conversion error is swallowed and gives False.
            If IsNumeric(val) Then
                Return CBool(val)
            ElseIf val = Boolean.TrueString.ToUpper() Then
                ' Besides numbers, only "True" and the localized "yes" label, matched without
                ' regard to case, give True. The localized "no" label and all other text give
                ' False.
                Return True
            ElseIf val = LocalLRS.GetStr("strYes").ToUpper() Then
                Return True
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Returns the localized yes or no label. StrToBool accepts the yes label, so a True value
    ''' survives the round trip.
    ''' </summary>
    Public Shared Function BoolToStr(ByVal Value As Boolean) As String
        If Value Then
            Return LocalLRS.GetStr("strYes")
        End If

        Return LocalLRS.GetStr("strNo")
    End Function


    ''' <summary>
    ''' Busy-waits for MiliSec milliseconds while pumping window messages. A millisecond is 10,000
    ''' ticks, so 250 gives 2,500,000 ticks.
    ''' </summary>
    Public Shared Sub Delay(ByVal MiliSec As Integer)
        Dim n As Date = Date.Now()
        Dim tk As Long = n.Ticks
        Do
            ' DoEvents keeps the UI responsive, but it also lets event handlers run during the
            ' wait and possibly call back into the code that is waiting.
            Application.DoEvents()
            n = Date.Now()
        Loop Until n.Ticks > MiliSec * 10000 + tk
    End Sub

    ''' <summary>
    ''' True only when DirectoryExists succeeds and bIsRoot stays True. bIsRoot is set to False only
    ''' when GetParentFolderName returns the path itself and PathInclusionPath does not accept the
    ''' path against its drive name.
    ''' </summary>
    Public Shared Function IsValidFolder(ByVal sFolder As String) As Boolean
        Dim bIsDirectory As Boolean

        If FileServer.DirectoryExists(sFolder) Then
            bIsDirectory = True
        Else
            bIsDirectory = False
        End If

        Dim bIsRoot As Boolean = True
        If FileServer.GetParentFolderName(sFolder).Equals(sFolder) Then
            If FileServer.PathInclusionPath(sFolder, FileServer.GetDriveName(sFolder)) Then
                bIsRoot = True
            Else
                bIsRoot = False
            End If
        End If

        Return bIsDirectory And bIsRoot
    End Function


    ''' <summary>
    ''' A German UI language selects the German variant of the inch unit. Every other language uses
    ''' the standard one.
    ''' </summary>
    Public Shared ReadOnly Property DefaultInchUnit() As Streams.UNIT
        Get
            If LocalLRS.Lang = Language.GERMAN Then
                Return Streams.UNIT.INCH_GER
            Else
                Return Streams.UNIT.INCH
            End If
        End Get
    End Property

    ''' <summary>
    ''' A German UI language selects the German variant of the degree unit. Every other language
    ''' uses the standard one.
    ''' </summary>
    Public Shared ReadOnly Property DefaultDegUnit() As Streams.UNIT
        Get
            If LocalLRS.Lang = Language.GERMAN Then
                Return Streams.UNIT.DEGREE_GER
            Else
                Return Streams.UNIT.DEGREE
            End If
        End Get
    End Property


    ''' <summary>
    ''' Returns the name unchanged when no such file exists. Otherwise it strips any counter left by
    ''' an earlier renaming and asks FileServer for a free name built from the bare name, so
    ''' numbering restarts from the base instead of stacking counters. Any failure falls back to
    ''' calling FileServer with the original name.
    ''' </summary>
    Public Shared Function GetUniqueFileName(ByVal sOrigFullName As String) As String
        Try
            If Not FileServer.FileExists(sOrigFullName) Then Return sOrigFullName
            ' The greedy core group makes the extension start at the last dot. "C:\a\part.v2.prt"
            ' splits into "C:\a\part.v2" and ".prt".
            Dim m As Match = Regex.Match(sOrigFullName, "^(?<core>.*)(?<ext>[.].*)$")
            Dim core As String = m.Groups("core").Value
            Dim ext As String = m.Groups("ext").Value
            ' Without a dot the match fails, ext stays empty and the whole name becomes the core.
            If Not m.Success Then core = sOrigFullName

            Dim prefix As String = Settings.SeparatorPrefix
            ' Each separator setting is wrapped in brackets and so becomes a regex character
            ' class. With prefix "(" and suffix ")", "part(2)" matches and leaves "part".
            If (prefix.Length > 0) Then prefix = "[" & prefix & "]"
            Dim suffix As String = Settings.SeparatorSuffix
            If (suffix.Length > 0) Then suffix = "[" & suffix & "]"

            m = Regex.Match(core, "^(?<core>.*)(" & prefix & "\d+" & suffix & ")$")
            ' The core is replaced only when the counter pattern leaves a nonempty remainder, so a
            ' name consisting of nothing but a counter is kept whole.
            If m.Groups("core").Value.Length > 0 Then core = m.Groups("core").Value

            ' The same prefix and suffix settings used to strip the old counter are passed on, so
            ' the new counter is written in the form that the next call will recognize.
            Return FileServer.GetUniqueFileName(core & ext, Settings.SeparatorPrefix, Settings.SeparatorSuffix, True, False)

        Catch ex As Exception
            Return FileServer.GetUniqueFileName(sOrigFullName, Settings.SeparatorPrefix, Settings.SeparatorSuffix, True, False)

        End Try
    End Function

    ''' <summary>
    ''' Releases a COM reference. bFinal drops the runtime wrapper's count to zero through
    ''' FinalReleaseComObject; otherwise it is decremented once. Nothing is ignored, and errors such
    ''' as passing a non-COM object are swallowed.
    ''' </summary>
    Public Shared Sub ReleaseComObject(ByVal o As Object, Optional ByVal bFinal As Boolean = False)
        Try
            If o Is Nothing Then Return
            If bFinal Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(o)
            Else
                System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' VB Like test with str2 as the pattern. Unlike CompareOp's LIKE, the case is not changed, so
    ''' case sensitivity follows the project's Option Compare setting.
    ''' </summary>
    Public Shared Function IsLike(ByVal str1 As String, ByVal str2 As String) As Boolean
        Return str1 Like str2
    End Function

End Class
