' Defines an exception for a rejected version string and BranchVer, a read-only bundle of a branch
' name, an SmapVersion and a GUID. Equals and GetHashCode use only the branch and the version, so
' two instances that differ only by GUID are equal and hash alike. Empty returns one shared
' instance with an empty branch and a default version.
Imports AlleVia.Common.Streams

Public Class InvalidVersionException
Inherits AlleVia.Common.MultiLangException

	''' <summary>Ctor</summary>
	''' <param name="ver">invalid version</param>
	Public Sub New(ByVal ver As String, ByVal det As String)
		' The version is quoted before the details: ver "1.x" with det "bad" gives the message
		' "'1.x'; bad".
		MyBase.New("'" & ver & "'; " & det)
	End Sub
	
End Class

Public Class BranchVer
	Protected mBranch As String
	Protected mVersion As AlleVia.Common.SmapVersion
	Protected mGuid As String
	''' <summary>
	''' A single shared instance is returned by Empty to every caller.
	''' </summary>
	Protected Shared mEmpty As New BranchVer
	
	Public Sub New(ByVal Branch As String, ByVal Version As AlleVia.Common.SmapVersion, ByVal Guid As String)
		mBranch = Branch
		mVersion = Version
		mGuid = Guid
	End Sub

	Public Sub New(ByVal Branch As String, ByVal Version As Integer, ByVal Guid As String)
		Me.New(Branch, New AlleVia.Common.SmapVersion(Version), Guid)
	End Sub
	
    Public Sub New(ByVal Branch As String, ByVal Version As String, ByVal Guid As String)
        Me.New(Branch, New AlleVia.Common.SmapVersion(Version), Guid)
    End Sub


    Public Sub New(ByVal Branch As String)
		Me.New(Branch, New AlleVia.Common.SmapVersion(), "")
	End Sub
	
    Public Sub New()
        Me.New(String.Empty, New AlleVia.Common.SmapVersion(), "")
    End Sub

    Public Overrides Function GetHashCode() As Integer
        ' The hash combines the branch text with the version text, matching the fields Equals
        ' compares.
        Return (mBranch + mVersion.ToString).GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is BranchVer Then
            ' A BranchVer argument goes to the typed overload; anything else, Nothing included,
            ' falls back to reference equality.
            Return Me.Equals(CType(obj, BranchVer))
        Else
            Return MyBase.Equals(obj)
        End If
    End Function

    Public Overloads Function Equals(ByVal BranchVer As BranchVer) As Boolean
        ' The branch comparison is ordinal and case-sensitive; the argument must not be Nothing.
        Return Me.mBranch.Equals(BranchVer.Branch) AndAlso Me.mVersion.Equals(BranchVer.Version)
    End Function

    Public Overloads Shared Function Equals(ByVal BranchVerA As BranchVer, ByVal BranchVerB As BranchVer) As Boolean
        ' Delegates to the first argument, which must therefore not be Nothing.
        Return BranchVerA.Equals(BranchVerB)
    End Function

    Public ReadOnly Property Branch() As String
        Get
            Return mBranch
        End Get
    End Property
    
    Public ReadOnly Property Version() As AlleVia.Common.SmapVersion
        Get
            Return mVersion
        End Get
	End Property
	
	Public ReadOnly Property Guid() As String
        Get
            Return mGuid
        End Get
	End Property
	
	Public Shared Shadows ReadOnly Property Empty() As BranchVer
        Get
            Return mEmpty
        End Get
	End Property
	
End Class
