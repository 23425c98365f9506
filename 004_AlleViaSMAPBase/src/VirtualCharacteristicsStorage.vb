''' <summary>
''' Keeps virtual characteristics, grouped by GUID and language, in an XML file in the SMAP folder.
''' Load reads the file into the in-memory document oXMLDoc, and Save writes it back. GetContainer
''' wraps the Item element for one GUID, and the nested Container reads and edits that element
''' directly in the shared document. The layout runs VirtualCharacteristics, then Item with a Guid
''' attribute, then Content with Language and Default attributes, then VirtualChar with a Name
''' attribute holding Value elements. Load replaces the document, so containers obtained before a
''' Load hold nodes of the old document, and their edits do not reach the saved file.
''' </summary>
Public Class VirtualCharacteristicsStorage

    Private ReadOnly xStorageFile As String = ""
#Region "Xml Namespace"
    Const XML_ITEM As String = "Item"
    Const XML_GUID As String = "Guid"
    Const XML_CONTENT As String = "Content"
    Const XML_LANGUAGE As String = "Language"
    Const XML_VIRTUALCHARS As String = "VirtualCharacteristics"
    Const XML_NAME As String = "Name"
    Const XML_DEFAULT As String = "Default"
    Const XML_VIRTUALCHAR As String = "VirtualChar"
    Const XML_VALUE As String = "Value"
#End Region
    Private Const STORAGE_FILE As String = "VirtualCharStorage.xml"
    Private oXMLDoc As New Xml.XmlDocument
    Private oLoadError As Exception
    Public ReadOnly Property StorageFile As String
        Get
            Return xStorageFile
        End Get
    End Property
    ''' <summary>
    ''' Always starts from a new document. A missing file leaves it empty, and the next Save then
    ''' writes only what was added after that. An unreadable file leaves it empty too, but Save
    ''' then raises the error that Load met rather than overwrite the file.
    ''' </summary>
    Public Sub Load()
        oXMLDoc = New Xml.XmlDocument
        oLoadError = Nothing
        Try
            If FileServer.FileExists(xStorageFile) Then
                oXMLDoc.Load(xStorageFile)
            End If
        Catch ex As Exception
            oLoadError = ex
        End Try
    End Sub
    ''' <summary>
    ''' Writes the whole document, including any empty Item elements that GetContainer added for
    ''' GUIDs that were only looked up.
    ''' </summary>
    Public Sub Save()
        If Not oLoadError Is Nothing Then Throw oLoadError
        oXMLDoc.Save(xStorageFile)
    End Sub
    <Obsolete("Version is not supported from V9.0 - matis 12131")>
    Public Overloads Function GetContainer(ByVal GUID As String, ByVal Version As String) As Container
        Return New Container(Me, GUID)
    End Function
    ''' <summary>
    ''' Each call returns a new Container. For a GUID not yet stored, it adds an empty Item to the
    ''' document at once, creating the root first if needed.
    ''' </summary>
    Public Overloads Function GetContainer(ByVal GUID As String) As Container
        Return New Container(Me, GUID)
    End Function
    ''' <summary>
    ''' Parses the version text with SmapVersion and returns its integer form as a string.
    ''' </summary>
    Protected Function ConvertVersion(ByVal sVersion As String) As String
        Return New AlleVia.Common.SmapVersion(sVersion).ToInteger.ToString
    End Function
    Public Sub New()
        ' The path is fixed here; Load and Save always use this file.
        xStorageFile = FileServer.BuildPath(Settings.SMAPFolder, STORAGE_FILE)
    End Sub
    Public Class Container

        ''' <summary>
        ''' The Item element for this container's GUID. It is set to Nothing when PutVirtualChars
        ''' removes the item, after which the readers that check it return empty lists.
        ''' </summary>
        Private xNode As Xml.XmlNode
        Private ReadOnly oStorage As VirtualCharacteristicsStorage
        Friend Sub New(ByVal Storage As VirtualCharacteristicsStorage, ByVal GUID As String)
            oStorage = Storage
            xNode = GetItem(GUID)
        End Sub
        ''' <summary>
        ''' True for an Item that has no children, such as one GetContainer has just created.
        ''' </summary>
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return String.IsNullOrEmpty(xNode.InnerXml)
            End Get
        End Property

        Protected Function GetCreateRootNode() As Xml.XmlNode
            Dim oRoot As Xml.XmlNode
            ' Looked up on each call, so a document left empty by Load gets its root created on
            ' first use.
            oRoot = oStorage.oXMLDoc.SelectSingleNode(XML_VIRTUALCHARS)
            If oRoot Is Nothing Then
                oRoot = oStorage.oXMLDoc.CreateNode(Xml.XmlNodeType.Element, XML_VIRTUALCHARS, "")
                oStorage.oXMLDoc.AppendChild(oRoot)
            End If
            Return oRoot
        End Function
        ''' <summary>
        ''' Concatenates the characteristics of every Content child in document order, with all
        ''' languages together.
        ''' </summary>
        Public Overridable Function GetVirtualChars() As List(Of VirtualCharacteristic)
            Dim oResult As New List(Of VirtualCharacteristic)
            If Not xNode Is Nothing Then
                For Each oLangNode As Xml.XmlNode In xNode.ChildNodes
                    oResult.AddRange(GetVirtualCharsByLang(oLangNode))
                Next
            End If
            Return oResult
        End Function
        Public Overridable Function GetLanguages() As List(Of Common.Language)
            Dim lResult As New List(Of Common.Language)
            For Each oNode As Xml.XmlNode In GetLanguageNodes(xNode)
                ' Expects each child to carry a Language attribute; its symbol is mapped back
                ' through LocalLRS.
                Dim oLang As Common.Language = LocalLRS.LangFromSymbol(oNode.Attributes.GetNamedItem(XML_LANGUAGE).Value)
                lResult.Add(oLang)
            Next
            Return lResult
        End Function
        ''' <summary>
        ''' Returns an empty list when this item has no Content for the language.
        ''' </summary>
        Public Overridable Function GetVirtualCharsByLang(ByVal Lang As Common.Language) As List(Of VirtualCharacteristic)
            Dim oNode As Xml.XmlNode
            oNode = GetLanguageNode(xNode, Lang)
            Return GetVirtualCharsByLang(oNode)
        End Function
        Public Overridable Function GetVirtualCharsByLangAndName(ByVal Lang As Common.Language, ByVal sName As String) As List(Of VirtualCharacteristic)
            Dim oNode As Xml.XmlNode = GetLanguageNode(xNode, Lang)
            Return GetVirtualCharsByLangAndName(oNode, sName)
        End Function
        Public Overridable Function GetDefaultLanguage() As Common.Language
            Return GetDefaultLanguage(xNode)
        End Function
        ''' <summary>
        ''' Replaces everything stored for this GUID. An empty list removes the Item element itself,
        ''' so a later Save drops the GUID from the file.
        ''' </summary>
        Public Sub PutVirtualChars(ByVal oChars As List(Of VirtualCharacteristic))
            xNode.InnerXml = ""
            If oChars.Count = 0 Then
                xNode.ParentNode.RemoveChild(xNode)
                xNode = Nothing
                Return
            End If
            Dim oItemNode As Xml.XmlNode
            Dim oVirtualCharNode As Xml.XmlNode
            For Each oChar As VirtualCharacteristic In oChars
                ' Content nodes are made on demand, one per language, so characteristics of one
                ' language share a node whatever their order in the list.
                oItemNode = GetCreateLanguageNode(xNode, oChar.Language)
                ' Rewritten for each characteristic, so the last one of a language decides: two
                ' entries of one language marked True and then False leave Default as False.
                oItemNode.Attributes(XML_DEFAULT).Value = oChar.IsDefaultlanguage.ToString
                oVirtualCharNode = oStorage.oXMLDoc.CreateNode(Xml.XmlNodeType.Element, XML_VIRTUALCHAR, "")
                oItemNode.AppendChild(oVirtualCharNode)
                AppendAttribute(oVirtualCharNode, XML_NAME, oChar.Name)
                For Each sValue As String In oChar.Values
                    Dim oValueNode As Xml.XmlNode
                    oValueNode = oVirtualCharNode.AppendChild(oStorage.oXMLDoc.CreateNode(Xml.XmlNodeType.Element, XML_VALUE, ""))
                    oValueNode.InnerText = sValue
                    oVirtualCharNode.AppendChild(oValueNode)
                Next
            Next
        End Sub
        ''' <summary>
        ''' A new Content starts with Default False until PutVirtualChars overwrites it.
        ''' </summary>
        Protected Function GetCreateLanguageNode(ByVal oParent As Xml.XmlNode, ByVal Lang As Common.Language) As Xml.XmlNode
            Dim oNode As Xml.XmlNode
            oNode = GetLanguageNode(oParent, Lang)
            If oNode Is Nothing Then
                oNode = oStorage.oXMLDoc.CreateNode(Xml.XmlNodeType.Element, XML_CONTENT, "")
                oParent.AppendChild(oNode)
                AppendAttribute(oNode, XML_LANGUAGE, LocalLRS.LangToSymbol(Lang))
                AppendAttribute(oNode, XML_DEFAULT, False.ToString)

            End If
            Return oNode
        End Function
        ''' <summary>
        ''' Returns at most one characteristic, the first VirtualChar whose Name attribute equals
        ''' sName; nodes without a Name are skipped.
        ''' </summary>
        Protected Overridable Function GetVirtualCharsByLangAndName(ByVal oLangNode As Xml.XmlNode, ByVal sName As String) As List(Of VirtualCharacteristic)
            Dim oResult As New List(Of VirtualCharacteristic)
            Dim oNode As Xml.XmlNode
            If xNode Is Nothing Or oLangNode Is Nothing Then Return oResult
            For Each oCandidate As Xml.XmlNode In oLangNode.SelectNodes(XML_VIRTUALCHAR)
                If oCandidate.Attributes.GetNamedItem(XML_NAME) IsNot Nothing AndAlso oCandidate.Attributes.GetNamedItem(XML_NAME).InnerText = sName Then
                    oNode = oCandidate
                    Exit For
                End If
            Next
            If Not oNode Is Nothing Then
                oResult.Add(GetVirtualChar(oLangNode, oNode))
            End If
            Return oResult
        End Function
        Protected Overridable Function GetItem(ByVal GUID As String) As Xml.XmlNode
            Dim sBuf As New System.Text.StringBuilder
            ' The GUID is placed inside a double-quoted XPath literal; the literal Item and Guid
            ' names match XML_ITEM and XML_GUID.
            sBuf.Append("Item[@Guid = """)
            sBuf.Append(GUID)
            sBuf.Append("""]")
            Dim oRoot As Xml.XmlNode = GetCreateRootNode()
            Dim oItemNode As Xml.XmlNode
            oItemNode = oRoot.SelectSingleNode(sBuf.ToString())
            If oItemNode Is Nothing Then
                oItemNode = oStorage.oXMLDoc.CreateNode(Xml.XmlNodeType.Element, XML_ITEM, "")
                AppendAttribute(oItemNode, XML_GUID, GUID)
                oRoot.AppendChild(oItemNode)
            End If
            Return oItemNode
        End Function
        Protected Sub AppendAttribute(ByVal oNode As Xml.XmlNode, ByVal sName As String, ByVal sValue As String)
            Dim oAttribute As Xml.XmlAttribute
            oAttribute = oNode.OwnerDocument.CreateAttribute(sName)
            oAttribute.Value = sValue
            oNode.Attributes.Append(oAttribute)
        End Sub
        ''' <summary>
        ''' Nothing when the item has no Content whose Language equals the symbol LocalLRS gives for
        ''' Lang.
        ''' </summary>
        Protected Overridable Function GetLanguageNode(ByVal oItemNode As Xml.XmlNode, ByVal Lang As Common.Language) As Xml.XmlNode
            Dim oLangNode As Xml.XmlNode
            oLangNode = oItemNode.SelectSingleNode(XML_CONTENT & "[@" & XML_LANGUAGE & "=""" & LocalLRS.LangToSymbol(Lang) & """]")
            Return oLangNode
        End Function
        Protected Overridable Function GetLanguageNodes(ByVal oItemNode As Xml.XmlNode) As Xml.XmlNodeList
            Return oItemNode.ChildNodes
        End Function

        Protected Overridable Function GetDefaultLanguage(ByVal oItemNode As Xml.XmlNode) As Common.Language
            Dim oLanguageNode As Xml.XmlNode
            ' Finds the first Content whose Default attribute reads True, the text that
            ' Boolean.ToString writes in PutVirtualChars.
            oLanguageNode = oItemNode.SelectSingleNode("" & XML_CONTENT & "[@" & XML_DEFAULT & "=""" & True.ToString & """]")
            If Not oLanguageNode Is Nothing Then
                Return LocalLRS.LangFromSymbol(oLanguageNode.Attributes.GetNamedItem(XML_LANGUAGE).Value)
            End If
            ' Returned when no Content is marked as default.
            Return 0
        End Function

        Protected Overridable Function GetVirtualCharsByLang(ByVal oLangNode As Xml.XmlNode) As List(Of VirtualCharacteristic)
            Dim oResult As New List(Of VirtualCharacteristic)
            If xNode Is Nothing Or oLangNode Is Nothing Then Return oResult
            For Each oNode As Xml.XmlNode In oLangNode.ChildNodes
                ' Each VirtualChar node is read on its own, so entries that share a name, for
                ' example two "Color", keep their own values.
                oResult.Add(GetVirtualChar(oLangNode, oNode))
            Next
            Return oResult
        End Function

        ''' <summary>
        ''' The characteristic that one VirtualChar node of a language node holds.
        ''' </summary>
        Protected Function GetVirtualChar(ByVal oLangNode As Xml.XmlNode, ByVal oNode As Xml.XmlNode) As VirtualCharacteristic
            Dim oVirtualChar As New VirtualCharacteristic
            ' The Name, Language and Default attributes must be present; a missing one raises
            ' here.
            oVirtualChar.Name = oNode.Attributes.GetNamedItem(XML_NAME).InnerText
            oVirtualChar.Language = LocalLRS.LangFromSymbol(oLangNode.Attributes.GetNamedItem(XML_LANGUAGE).InnerText)
            oVirtualChar.IsDefaultlanguage = General.StrToBool(oLangNode.Attributes.GetNamedItem(XML_DEFAULT).InnerText)
            For Each oValue As Xml.XmlNode In oNode.ChildNodes
                oVirtualChar.Values.Add(oValue.InnerText)
            Next
            Return oVirtualChar
        End Function

    End Class
End Class
