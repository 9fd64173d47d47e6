Imports System.Xml
Imports System.Xml.XPath
Imports System.IO

''' <summary>
''' Handles XML Settings files of which Evrevo uses for all of its data.
''' </summary>
Public Class CSettings
    Implements IDisposable

    ''' <summary>
    ''' Close sets this to Nothing, so after Dispose most members throw and SelectNode returns
    ''' Nothing.
    ''' </summary>
    Public oXmlDoc As New XmlDocument
    Private oNodeList As XmlNodeList
    Private oNode As XmlNode
    Private bXMLDocOpen As Boolean
    Private szXmlDoc As String

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="szXMLDoc">Path to the XML file.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal szXMLDoc As String)
        ' A missing file or malformed XML does not throw here; it leaves XMLError() returning
        ' True, so callers check that after construction.
        Load(szXMLDoc)
    End Sub

    ''' <summary>
    ''' Properly disposes all of the objects in this class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        Close()
        oXmlDoc = Nothing
        oNodeList = Nothing
        oNode = Nothing
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Tells you if there was a problem in the class or with the XML.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function XMLError() As Boolean
        Return Not bXMLDocOpen
    End Function

    ''' <summary>
    ''' Loads the actual XML file.
    ''' </summary>
    ''' <param name="szXML">Path to the XML file.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Load(ByVal szXML As String) As Boolean

        Try
            ' Keeps the file's own indentation when saving, but it also puts whitespace text nodes
            ' among ChildNodes, which List filters out.
            oXmlDoc.PreserveWhitespace = True
            Try
                Using oXmlReader As XmlTextReader = New XmlTextReader(szXML)
                    ' With no resolver, external DTDs and entities named in the file are not fetched
                    ' while loading. The reader is closed also when the XML is malformed.
                    oXmlReader.XmlResolver = Nothing
                    oXmlDoc.Load(oXmlReader)
                    oXmlReader.Close()
                End Using
                ' The path is recorded only after a successful load, and every later save writes
                ' to it.
                szXmlDoc = szXML
                bXMLDocOpen = True
            Catch FNFex As FileNotFoundException
                ' A missing file leaves bXMLDocOpen False and the document empty, so every lookup
                ' afterwards finds nothing.
                Console.WriteLine(FNFex.FileName)
            End Try
        Catch XMLEx As XmlException
            Load = False
            bXMLDocOpen = False
        End Try

    End Function

    ''' <summary>
    ''' Closes the XML document.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Close()

        oXmlDoc = Nothing
        bXMLDocOpen = False

    End Sub

    ''' <summary>
    ''' Indexer for accessing XML nodes.
    ''' </summary>
    ''' <param name="szPath">Path to the node.</param>
    ''' <param name="szAttrib">Optional attribute.</param>
    ''' <value>Returns the inner text of the specified node or the specified attribute's value.</value>
    ''' <returns>The inner text of the node or the specified attribute's value.</returns>
    ''' <remarks>Setting the indexer to a value will set the specified node to that value.</remarks>
    Default Public Property Node(ByVal szPath As String, Optional ByVal szAttrib As String = "") As String

        Get
            ' A missing node or a missing named attribute gives "".
            Try
                oNode = SelectNode(szPath)
                If oNode Is Nothing Then
                    Return ""
                Else
                    If szAttrib = String.Empty Then
                        Return oNode.InnerText
                    ElseIf oNode.Attributes.GetNamedItem(szAttrib) Is Nothing Then
                        Return ""
                    Else
                        Return oNode.Attributes.GetNamedItem(szAttrib).Value
                    End If
                End If
            Catch XMLEx As XmlException
                Return ""
            End Try
        End Get

        Set(ByVal Value As String)
            Try
                ' A missing node or attribute is ignored, and the setter never creates an attribute,
                ' so use CreateNode or CreateAttribute first. Changes stay in memory until Save.
                oNode = SelectNode(szPath)
                If Not oNode Is Nothing Then
                    If szAttrib = String.Empty Then
                        oNode.InnerText = Value
                    ElseIf Not oNode.Attributes.GetNamedItem(szAttrib) Is Nothing Then
                        oNode.Attributes.GetNamedItem(szAttrib).Value = Value
                    End If
                End If
                oNode = Nothing
            Catch XMLEx As XmlException
            End Try
        End Set

    End Property

    ''' <summary>
    ''' This function allows you to get settings information AND do things to it too!
    ''' </summary>
    ''' <param name="Path">The exact path to the node.</param>
    ''' <param name="ChildNodeName">Optional. If you specify this, the nodelist will return ALL of the nodes of this name in the final set.</param>
    ''' <value>ChildNodeName should be empty.</value>
    ''' <returns>A NodeList class.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property List(ByVal Path As String, Optional ByVal ChildNodeName As String = "") As NodeList

        Get
            ' An empty ChildNodeName returns the children of the single node at Path, and that
            ' node must exist. Any other ChildNodeName only switches to SelectNodes(Path) and its
            ' text is not used, so Path itself must name the wanted nodes, e.g. "settings/widget"
            ' rather than "settings" plus "widget".
            Dim sNodeList As New CSettings.NodeList
            Dim ListNode As XmlNode
            If ChildNodeName = String.Empty Then
                ListNode = oXmlDoc.SelectSingleNode(Path)
                Dim nList As XmlNodeList = ListNode.ChildNodes
                For Each ListNode In nList
                    ' Comments and whitespace-only nodes are skipped. Text, CDATA and
                    ' significant-whitespace children are still added.
                    If Not ListNode.NodeType = XmlNodeType.Comment And Not ListNode.NodeType = XmlNodeType.Whitespace Then
                        'Whitespace is added for the updating of settings files...
                        sNodeList.Add(ListNode)
                    End If
                Next
            Else
                ' This branch does no filtering; whatever the XPath matches is added, attributes
                ' included.
                Dim nList As XmlNodeList = oXmlDoc.SelectNodes(Path)
                For Each ListNode In nList
                    sNodeList.Add(ListNode)
                Next
            End If

            'Return nodelist class
            Return sNodeList
        End Get

    End Property

    ''' <summary>
    ''' Used to delete a node or attribute.
    ''' </summary>
    ''' <param name="szPath">The path (/) to the node or the node itself.</param>
    ''' <param name="szAttrib">Optional. If you specify this, the specified attribute will be deleted.</param>
    ''' <remarks></remarks>
    Public Sub Delete(ByVal szPath As String, Optional ByVal szAttrib As String = "")

        Dim oNodeParent As XmlNode
        Try
            ' A missing node or missing attribute is silently ignored. Unlike the Create methods,
            ' the deletion is not written to disk until Save.
            oNode = SelectNode(szPath)
            If oNode Is Nothing Then
            Else
                If szAttrib = String.Empty Then
                    oNodeParent = oNode.ParentNode
                    oNodeParent.RemoveChild(oNode)
                Else
                    oNode.Attributes.RemoveNamedItem(szAttrib)
                End If
            End If
            oNode = Nothing
        Catch XMLEx As XmlException
        End Try

    End Sub

    ''' <summary>
    ''' Creates either a new XMLNode or XMLAttribute.
    ''' </summary>
    ''' <param name="szPath">Path to the parent...</param>
    ''' <param name="szName">Name of the new node or attribute.</param>
    ''' <param name="szValue">Value for the node or attribute.</param>
    ''' <param name="bAttribute">True creates a node, false creates an attribute.</param>
    ''' <param name="bReturn">If creating a node, should the node be returned as XMLNode?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Create(ByVal szPath As String, ByVal szName As String, ByVal szValue As String, Optional ByVal bAttribute As Boolean = False, Optional ByVal bReturn As Boolean = False) As XmlNode

        ' True creates an element and False an attribute. Only the element branch with bReturn
        ' returns the new node; every other branch returns Nothing. This method takes the path
        ' first, while CreateNode and CreateAttribute take the name first.
        If bAttribute = True Then
            If bReturn = True Then
                Return CreateReturnNode(szName, szPath, szValue)
            End If
            CreateNode(szName, szPath, szValue)
        Else
            CreateAttribute(szName, szPath, szValue)
        End If

    End Function

    ''' <summary>
    ''' Returns a nodelist from the given path information.
    ''' </summary>
    ''' <param name="Path">Path to the parent or specified node.</param>
    ''' <param name="Children">If using children, return a node of all of the children in the specified node.</param>
    ''' <returns></returns>
    ''' <remarks>Internal.</remarks>
    Public Function GetNodeList(ByVal Path As String, Optional ByVal Children As Boolean = False) As XmlNodeList

        ' Children = True returns the raw ChildNodes, including the whitespace and comment nodes
        ' that List skips. Any failure, such as a missing parent or a bad XPath, returns Nothing.
        Try
            If Children = True Then
                Dim oParentNode As XmlNode = oXmlDoc.SelectSingleNode(Path)
                Return oParentNode.ChildNodes
            Else
                Return oXmlDoc.SelectNodes(Path)
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Selects a XMLNode from the specified (dir...) path.
    ''' </summary>
    ''' <param name="szPath">Path of node.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SelectNode(ByVal szPath As String) As XmlNode

        ' A malformed XPath raises XPathException, which is not an XmlException, so the general
        ' catch is what turns it into Nothing.
        Try
            SelectNode = oXmlDoc.SelectSingleNode(szPath)
            ' This clears the shared oNode field. Callers assign the result back to oNode after
            ' the call, so no oNode value survives across it.
            oNode = Nothing
            oNodeList = Nothing
        Catch XMLEx As XmlException
            SelectNode = Nothing
            oNode = Nothing
            oNodeList = Nothing
        Catch ex As Exception
            SelectNode = Nothing
            oNode = Nothing
            oNodeList = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the inner text of node specified by the path.
    ''' </summary>
    ''' <param name="szPath">Path to the node.</param>
    ''' <returns>Value of node.</returns>
    ''' <remarks></remarks>
    Public Function GetSettingNode(ByVal szPath As String) As String

        Try
            ' A missing node throws a NullReferenceException here, which is caught, so "" means
            ' either no node or a node with empty text.
            Return SelectNode(szPath).InnerText
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the attribute value of the selected node in the path specified.
    ''' </summary>
    ''' <param name="szPath">Path to the node.</param>
    ''' <param name="szAttrib">Attribute to be searched.</param>
    ''' <returns>Value of attribute.</returns>
    ''' <remarks></remarks>
    Public Function GetSettingAttribute(ByVal szPath As String, ByVal szAttrib As String) As String

        Try
            oNode = SelectNode(szPath)
            ' A missing node or a missing attribute gives an empty string.
            If oNode Is Nothing OrElse oNode.Attributes.GetNamedItem(szAttrib) Is Nothing Then
                GetSettingAttribute = String.Empty
            Else
                GetSettingAttribute = oNode.Attributes.GetNamedItem(szAttrib).Value
            End If
            oNode = Nothing
        Catch XMLEx As XmlException
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Sets a new text value for the node specified in the path.
    ''' </summary>
    ''' <param name="szPath">Path to the node.</param>
    ''' <param name="szVal">New value.</param>
    ''' <returns>New value</returns>
    ''' <remarks></remarks>
    Public Function SetNodeValue(ByVal szPath As String, ByVal szVal As String) As String

        Try
            oNode = SelectNode(szPath)
            If Not oNode Is Nothing Then
                ' Setting InnerText replaces all child nodes, child elements included, with one
                ' text node. Not saved until Save.
                oNode.InnerText = szVal
                SetNodeValue = szVal
                oNode = Nothing
            Else
                Return String.Empty
            End If
        Catch XMLEx As XmlException
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Sets a new attribute value for the selected node.
    ''' </summary>
    ''' <param name="szPath">Path to the node.</param>
    ''' <param name="szAttrib">Attribute to set.</param>
    ''' <param name="szVal">New value.</param>
    ''' <returns>New value</returns>
    ''' <remarks></remarks>
    Public Function SetAttributeValue(ByVal szPath As String, ByVal szAttrib As String, ByVal szVal As String) As String

        Try
            oNode = SelectNode(szPath)
            If Not oNode Is Nothing AndAlso Not oNode.Attributes.GetNamedItem(szAttrib) Is Nothing Then
                ' The attribute must already exist; this never creates one, and a missing one
                ' gives an empty string.
                oNode.Attributes.GetNamedItem(szAttrib).Value = szVal
                SetAttributeValue = szVal
                oNode = Nothing
            Else
                Return String.Empty
            End If
        Catch XMLEx As XmlException
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Saves all settings...
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Save()
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Saves all the settings of the settings class.
    ''' </summary>
    ''' <remarks>Smaller calls will not save!</remarks>
    Public Sub SaveSettings()

        Try
            ' Writes the whole in-memory document, including earlier unsaved setter and delete
            ' changes. Only XmlException is caught, so I/O errors such as a locked file reach the
            ' caller.
            oXmlDoc.Save(szXmlDoc)
        Catch XMLEx As XmlException
            System.Windows.Forms.Application.DoEvents()
        End Try

    End Sub

    ''' <summary>
    ''' Creates a new XML node.
    ''' </summary>
    ''' <param name="szName">New node name.</param>
    ''' <param name="szParentPath">Parent of new node path.</param>
    ''' <param name="szVal">Optional value.</param>
    ''' <returns>True if created.</returns>
    ''' <remarks></remarks>
    Public Function CreateNode(ByVal szName As String, ByVal szParentPath As String, Optional ByVal szVal As String = "") As Boolean

        Try
            ' An invalid element name makes CreateNode throw XmlException, and this then returns
            ' False.
            Dim oNewNode As XmlNode = oXmlDoc.CreateNode(XmlNodeType.Element, szName, "")
            oNewNode.InnerText = szVal
            oNode = SelectNode(szParentPath)
            ' The parent must exist; a missing one returns False.
            If oNode Is Nothing Then Return False
            oNode.AppendChild(oNewNode)
            ' Saves at once, which also writes any pending edits made through the setters or
            ' Delete.
            oXmlDoc.Save(szXmlDoc)
            oNewNode = Nothing
            oNode = Nothing
            Return True
        Catch XMLEx As XmlException
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates a new XML node, returning the new node as a XMLNode object.
    ''' </summary>
    ''' <param name="szName">New node name.</param>
    ''' <param name="szParentPath">Parent of new node path.</param>
    ''' <param name="szVal">Optional value.</param>
    ''' <returns>True if created.</returns>
    ''' <remarks></remarks>
    Public Function CreateReturnNode(ByVal szName As String, ByVal szParentPath As String, Optional ByVal szVal As String = "") As XmlNode

        Try
            Dim oNewNode As XmlNode = oXmlDoc.CreateNode(XmlNodeType.Element, szName, "")
            oNewNode.InnerText = szVal
            oNode = SelectNode(szParentPath)
            If oNode Is Nothing Then Return Nothing
            ' AppendChild returns the appended node, so the caller gets the live element in this
            ' document.
            CreateReturnNode = oNode.AppendChild(oNewNode)
            oXmlDoc.Save(szXmlDoc)
            oNewNode = Nothing
            oNode = Nothing
        Catch XMLEx As XmlException
            CreateReturnNode = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Creates a new XML attribute for the specified node path.
    ''' </summary>
    ''' <param name="szName">Name of new attribute.</param>
    ''' <param name="szParentPath">Parent of new attribute path.</param>
    ''' <param name="szVal">Value of new attribute.</param>
    ''' <returns>True if created.</returns>
    ''' <remarks></remarks>
    Public Function CreateAttribute(ByVal szName As String, ByVal szParentPath As String, Optional ByVal szVal As String = "") As Boolean

        Try
            Dim oNewAttrib As XmlNode = oXmlDoc.CreateAttribute(szName)
            oNewAttrib.Value = szVal
            oNode = SelectNode(szParentPath)

            ' Append replaces an existing attribute of the same name. The parent node must exist;
            ' a missing one returns False.
            If oNode Is Nothing Then Return False
            oNode.Attributes.Append(oNewAttrib)
            oXmlDoc.Save(szXmlDoc)
            oNewAttrib = Nothing
            oNode = Nothing

            CreateAttribute = True
            oXmlDoc.Save(szXmlDoc)
            Return True
        Catch XMLEx As XmlException
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates an attribute on specified node.
    ''' </summary>
    ''' <param name="szName">Name of new attribute.</param>
    ''' <param name="mNode">XmlNode object where new attribute will be assigned.</param>
    ''' <param name="szVal">Value of new attribute.</param>
    ''' <returns>True if created.</returns>
    ''' <remarks></remarks>
    Public Function CreateAttributeOnNode(ByVal szName As String, ByRef mNode As XmlNode, Optional ByVal szVal As String = "") As Boolean
        Try
            Dim oNewAttrib As XmlAttribute = oXmlDoc.CreateAttribute(szName)
            oNewAttrib.Value = szVal
            ' mNode must be an element belonging to oXmlDoc. The shared oNode is left pointing at
            ' it.
            oNode = mNode
            oNode.Attributes.Append(oNewAttrib)
            oXmlDoc.Save(szXmlDoc)
            oNewAttrib = Nothing
            CreateAttributeOnNode = True
            oXmlDoc.Save(szXmlDoc)
            Return True
        Catch XMLEx As XmlException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks for the existence of a specified node.
    ''' </summary>
    ''' <param name="szPath">Path to the node.</param>
    ''' <returns>True if exists.</returns>
    ''' <remarks></remarks>
    Public Function NodeExists(ByVal szPath As String) As Boolean

        Try
            oNode = SelectNode(szPath)
            NodeExists = Not oNode Is Nothing
            oNode = Nothing
        Catch XMLEx As XmlException
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Checks for the existence of a specified node and creates it if it doesn't exist.
    ''' </summary>
    ''' <param name="szPath">Path to the node.</param>
    ''' <param name="Create">Specify True to create the node if it doesn't exist.</param>
    ''' <param name="Value"></param>
    ''' <returns>True if the node existed before the call.</returns>
    ''' <remarks></remarks>
    Public Function NodeExists(ByVal szPath As String, ByVal Create As Boolean, Optional ByVal Value As String = "") As Boolean
        ' Returns whether the node existed before the call; creating it does not change the
        ' result.
        Try
            oNode = SelectNode(szPath)
            NodeExists = Not oNode Is Nothing
            If oNode Is Nothing And Create Then
                'make node...
                Dim aParse() As String = szPath.Split("/"c)
                ' For example, "config/widgets/clock" gives the name "clock" and the parent path
                ' "config/widgets". Only the last level is created, so the parent must already
                ' exist. Only the last "/clock" of the path is cut off.
                Dim szName As String = aParse(aParse.Length - 1)

                Dim mBuilder As New System.Text.StringBuilder : mBuilder.Append("/") : mBuilder.Append(szName)

                szPath = szPath.Substring(0, szPath.LastIndexOf(mBuilder.ToString))
                mBuilder = Nothing

                CreateNode(szName, szPath, Value)
            End If
            oNode = Nothing
        Catch XMLEx As XmlException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Erases a node from a document.
    ''' </summary>
    ''' <param name="szPath">Path to the node.</param>
    ''' <returns>True if successfully erased.</returns>
    ''' <remarks></remarks>
    Public Function DeleteNode(ByVal szPath As String) As Boolean

        Try
            ' A missing node returns False. The removal is not saved until Save.
            oNode = SelectNode(szPath)
            If oNode Is Nothing Then Return False
            Dim oNodeParent As XmlNode
            oNodeParent = oNode.ParentNode
            oNodeParent.RemoveChild(oNode)
            Return True
        Catch XMLEx As XmlException
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Beginning to make this class more friendly to the programming Evrevo way and not the XMLDoc way...
    ''' </summary>
    ''' <remarks></remarks>
    Public Class NodeList
        ''' <summary>
        ''' Holds live references into the document. Setting Text edits the document in memory, and
        ''' only CSettings.Save writes it out.
        ''' </summary>
        Private _List As New ArrayList

        Public Function Add(ByRef Node As XmlNode)
            _List.Add(Node)
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return _List.Count
            End Get
        End Property

        Default Public Property Text(ByVal Index As Integer, Optional ByVal Attribute As String = "") As String
            Get
                ' Index is zero-based, and an index out of range throws
                ' ArgumentOutOfRangeException. A named attribute must exist on the node.
                Dim cn As XmlNode = _List.Item(Index)
                If Attribute = String.Empty Then
                    Return cn.InnerText
                Else
                    Return cn.Attributes.GetNamedItem(Attribute).Value
                End If
            End Get
            Set(ByVal Value As String)
                Dim cn As XmlNode = _List.Item(Index)
                If Attribute = String.Empty Then
                    cn.InnerText = Value
                Else
                    cn.Attributes.GetNamedItem(Attribute).Value = Value
                End If
            End Set
        End Property
    End Class
End Class
