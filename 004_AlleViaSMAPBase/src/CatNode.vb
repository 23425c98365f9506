' Tree-view node that carries one category's data and derives totals from the nodes below it. Ids,
' DocCount and getEndNodesCount work bottom-up: leaves hold the real values, and inner nodes
' recompute them by summing their children on every read. Every child is cast to CatNode, so only
' CatNode instances may be added under one. Key and CatBranch combine the optional TopBranch with
' the tree's FullPath. IsNewCreated stores its flag in Tag and shows it through the text colour.
Imports AlleVia.Common.Streams

'---------------------------------------------------------------------------------
' CatNode - node of tree with CatGUID tag
'---------------------------------------------------------------------------------
Public Class CatNode
	Inherits System.Windows.Forms.TreeNode
	
	Public Specification As String
	Public ID As Integer
	Public catGUID As String
	Public TopBranch As String = ""
    Public Norm As NORM_ID
    Public Catalog As CATALOG_ID
    Public nPartVersion As Integer ' CH003
    Public VNC As String
    Public IsVersionNode As Boolean
	
    Protected mIDs() As Integer
    Public Property Ids() As Integer()
        Get
            ' With no array assigned, the single ID stands in: ID 7 gives {7}, while an ID of 0 or
            ' below gives an empty array.
            If mIDs Is Nothing Then
                If ID > 0 Then
                    Return New Integer() {ID}
                Else
                    Return New Integer() {}
                End If
            Else
                Return mIDs
            End If
        End Get
        Set(ByVal value() As Integer)
            mIDs = value
        End Set
	End Property
	

    Public ReadOnly Property PartVersion() As AlleVia.Common.SmapVersion
	Get
		Return New AlleVia.Common.SmapVersion(nPartVersion)
	End Get
	End Property
	
	Public ReadOnly Property strPartVersion() As String
	Get
		Return PartVersion.ToString
	End Get
	End Property
	

	Public Function IsEqualByID(ByVal node As CatNode) As Boolean
		Return IsEqualByID(Me, node)
	End Function
	
	Public ReadOnly Property ParentHasID() As Boolean
	Get
		' The cast requires the parent to be a CatNode; any other TreeNode parent throws
		' InvalidCastException.
		Return (Me.Parent IsNot Nothing) AndAlso (CType(Me.Parent, CatNode).ID > 0)
	End Get
	End Property
	
    Public Shared Function IsEqualByID(ByVal node1 As CatNode, ByVal node2 As CatNode) As Boolean
        ' True only when both nodes exist, both IDs are positive and they match; otherwise the
        ' function ends with no Return and yields the Boolean default, False.
        If Not (node1 Is Nothing Or node2 Is Nothing) AndAlso Not (node1.ID <= 0 Or node2.ID <= 0) Then
            Return node1.ID = node2.ID
        End If
    End Function


    Private _DocCount As Integer
    Public Property DocCount() As Integer
        Get
            ' A leaf returns its stored count. An inner node ignores its own stored value and
            ' overwrites it with the sum of its children, e.g. children holding 3 and 4 give 7. A
            ' value set on an inner node is therefore lost on the next read.
            If Nodes.Count = 0 Then
                Return _DocCount
            Else
                Dim i As Integer
                _DocCount = 0
                For i = 0 To Nodes.Count - 1
                    _DocCount += CType(Nodes(i), CatNode).DocCount
                Next i
                Return _DocCount
            End If
        End Get
        Set(ByVal value As Integer)
            _DocCount = value
        End Set
    End Property


    Public Function getEndNodesCount() As Integer
        Dim i As Integer
        Dim cnt As Integer
        If Nodes.Count = 0 Then
            ' A leaf counts as many end nodes as Ids has entries: {5, 6} counts 2, and a leaf with
            ' ID 0 and no array counts 0.
            Return Ids.Length
        Else
            For i = 0 To Nodes.Count - 1
                cnt += CType(Nodes(i), CatNode).getEndNodesCount()
            Next
            Return cnt
        End If
    End Function

    Public ReadOnly Property Key() As String
        Get
            Return GetKey(Me.FullPath, Me.TopBranch)
        End Get
    End Property


    Public Shared Function GetKey(ByVal FullPath As String, ByVal TopBranch As String) As String
        ' With TopBranch "A" and FullPath "X\Y", the key is "A@#X\Y"; an empty TopBranch leaves
        ' the path unchanged.
        If TopBranch = "" Then
            Return FullPath
        Else
            Return TopBranch & BMK_SEP & FullPath
        End If
    End Function

    Public Const BMK_SEP As String = "@#"

    Public ReadOnly Property CatBranch() As String
        Get
            ' If the General helpers throw for any reason, the node's Name is returned instead of
            ' a branch.
            Try
                If (Me.TopBranch = "") Then Return Me.FullPath Else Return General.BuildCatBranch(General.GetParentCatBranch(Me.TopBranch), Me.FullPath)
            Catch ex As Exception
                Return Name
            End Try
        End Get
    End Property

    Private Const NEW_TAG As String = "new"


    Public Property IsNewCreated() As Boolean
        Get
            ' Only the exact marker string in Tag counts as new, so other code that writes Tag
            ' also changes this flag.
            Return (CStr(Me.Tag) = NEW_TAG)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.Tag = NEW_TAG
                Me.ForeColor = Color.Green
            Else
                Me.Tag = Nothing
                Me.ForeColor = Color.Black
            End If
        End Set
    End Property


    ' CH003
    Public Sub New(ByVal aText As String, ByVal aSpec As String, ByVal aID As Integer, ByVal aCG As String, ByVal aNorm As NORM_ID, ByVal aCatalog As CATALOG_ID, Optional ByVal aPartVersion As Integer = 0)
        ' Ids stays unset here, so until it is assigned it derives from aID; the part version
        ' defaults to 0.
        MyBase.New(aText)
        Me.Specification = aSpec
        Me.ID = aID
        Me.catGUID = aCG
        Me.Norm = aNorm
        Me.Catalog = aCatalog
        Me.nPartVersion = aPartVersion
        Me.IsVersionNode = False
    End Sub
End Class
