Imports System.Xml
Imports System.IO

Public Class CSettings
    Implements IDisposable

    ''' <summary>
    ''' Public, so callers can edit the document directly, and SaveSettings writes those edits too;
    ''' CloseXMLDoc sets it to Nothing.
    ''' </summary>
    Public oXmlDoc As XmlDocument
    ''' <summary>
    ''' Scratch fields for the lookup methods; each method assigns them before reading them, so
    ''' their values between calls carry no meaning.
    ''' </summary>
    Private oNodeList As XmlNodeList
    Private oNode As XmlNode
    ''' <summary>
    ''' Set True only after Load succeeds; load failures and CloseXMLDoc clear it, and XMLError
    ''' reports its inverse.
    ''' </summary>
    Private bXMLDocOpen As Boolean
    ''' <summary>
    ''' The path that loaded, kept so every save writes back to the same file.
    ''' </summary>
    Private szXmlDoc As String

    Public Declare Function GetLastError Lib "kernel32" () As Long

    Sub New(ByVal szXMLDoc As String)
        oXmlDoc = New XmlDocument
        bXMLDocOpen = False
        ' A failed load does not throw out of the constructor; check XMLError afterwards.
        LoadXMLDoc(szXMLDoc)
    End Sub

    '''<summary>Used to implement the IDisposable class for memory management</summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        ' After this, XMLError returns True and the document is no longer held by this instance.
        CloseXMLDoc()
    End Sub

    '''<summary>Returns true if there was a problem reading the XML node</summary>
    Public Function XMLError() As Boolean
        Return Not bXMLDocOpen
    End Function

    '''<summary>Loads the XML file given</summary>
    Private Function LoadXMLDoc(ByVal szXML As String) As Boolean
        Try
            ' Must be set before Load so the file's indentation and whitespace survive a later
            ' save.
            oXmlDoc.PreserveWhitespace = True
            Try
                oXmlDoc.Load(szXML)
                szXmlDoc = szXML
                bXMLDocOpen = True
            Catch ex As FileNotFoundException
                ' A missing file leaves bXMLDocOpen False, so XMLError reports True.
                Console.WriteLine(ex.FileName)
            End Try
        Catch ex As XmlException
            LoadXMLDoc = False
            bXMLDocOpen = False
        End Try
    End Function

    '''<summary>Closes the XML doc</summary>
    Private Sub CloseXMLDoc()
        oXmlDoc = Nothing
        bXMLDocOpen = False
    End Sub

    '''<summary>Selects the node indicated by szPath</summary>
    Public Function SelectNode(ByVal szPath As String) As XmlNode
        Try
            oNodeList = oXmlDoc.SelectNodes(szPath)
            ' Only the first match in document order is used; an empty list gives Nothing rather
            ' than an exception.
            SelectNode = oNodeList.Item(0)
            oNode = Nothing
            oNodeList = Nothing
        Catch ex As XmlException
            SelectNode = Nothing
            oNode = Nothing
            oNodeList = Nothing
        End Try
    End Function

    '''<summary>Gets the value of the node indicated by szPath</summary>
    Public Function GetSettingNode(ByVal szPath As String) As String
        Try
            oNode = SelectNode(szPath)
            If oNode Is Nothing Then
                ' A missing node and an empty node both give ""; use NodeExists to tell them
                ' apart.
                GetSettingNode = ""
            Else
                ' InnerText joins the text of the node and all of its descendants.
                GetSettingNode = oNode.InnerText()
            End If
            oNode = Nothing
        Catch ex As XmlException
            GetSettingNode = ""
        End Try
    End Function

    '''<summary>Returns the value of the attribute szAttrib in node szPath</summary>
    Public Function GetSettingAttribute(ByVal szPath As String, ByVal szAttrib As String) As String
        Try
            oNode = SelectNode(szPath)
            ' OrElse stops before reading Attributes when the node is missing.
            If oNode Is Nothing OrElse oNode.Attributes.GetNamedItem(szAttrib) Is Nothing Then
                GetSettingAttribute = ""
            Else
                GetSettingAttribute = oNode.Attributes.GetNamedItem(szAttrib).Value
            End If
            oNode = Nothing
        Catch ex As XmlException
            GetSettingAttribute = ""
        End Try
    End Function

    '''<summary>Sets the text of the node indicated by szPath</summary>
    Public Function SetNodeValue(ByVal szPath As String, ByVal szVal As String) As String
        Try
            oNode = SelectNode(szPath)
            ' The change stays in memory until SaveSettings; InnerText replaces all of the node's
            ' children.
            If Not oNode Is Nothing Then
                oNode.InnerText = szVal
                SetNodeValue = szVal
                oNode = Nothing
            Else
                SetNodeValue = ""
            End If
        Catch ex As XmlException
            SetNodeValue = ""
        End Try
    End Function

    '''<summary>Sets the value of the node attribute szAttrib</summary>
    Public Function SetAttributeValue(ByVal szPath As String, ByVal szAttrib As String, ByVal szVal As String) As String
        Try
            oNode = SelectNode(szPath)
            ' Only an existing attribute is changed; a missing one is not created (use
            ' CreateAttribute), and "" is returned.
            If Not oNode Is Nothing AndAlso Not oNode.Attributes.GetNamedItem(szAttrib) Is Nothing Then
                oNode.Attributes.GetNamedItem(szAttrib).Value = szVal
                SetAttributeValue = szVal
                oNode = Nothing
            Else : SetAttributeValue = ""
            End If
        Catch ex As XmlException
            SetAttributeValue = ""
        End Try
    End Function

    '''<summary>Saves the XML doc</summary>
    Public Function SaveSettings()
        Try
            ' Writes to the path stored at load time, overwriting that file.
            oXmlDoc.Save(szXmlDoc)
        Catch ex As XmlException
            Application.DoEvents()
        End Try
    End Function

    '''<summary>Creates a node as indicated by szName and szVal</summary>
    Public Function CreateNode(ByVal szName As String, ByVal szParentPath As String, Optional ByVal szVal As String = "") As Boolean
        Try
            ' The element has no namespace; if the parent lookup then fails, the detached element
            ' is simply dropped and nothing is saved.
            Dim oNewNode As XmlNode = oXmlDoc.CreateNode(XmlNodeType.Element, szName, "")
            oNewNode.InnerText = szVal
            oNode = SelectNode(szParentPath)
            If oNode Is Nothing Then Return False
            ' Appended as the parent's last child, and unlike the Set methods, the file is saved
            ' at once.
            oNode.AppendChild(oNewNode)
            oXmlDoc.Save(szXmlDoc)

            oNewNode = Nothing
            oNode = Nothing
            Return True
        Catch ex As XmlException
            Return False
        End Try
    End Function

    '''<summary>Creates a node as indicated by szName and szVal and returns the new node to the script</summary>
    Public Function CreateReturnNode(ByVal szName As String, ByVal szParentPath As String, Optional ByVal szVal As String = "") As XmlNode
        Try
            Dim oNewNode As XmlNode = oXmlDoc.CreateNode(XmlNodeType.Element, szName, "")
            oNewNode.InnerText = szVal
            oNode = SelectNode(szParentPath)
            If oNode Is Nothing Then Return Nothing
            ' AppendChild returns the inserted node, so the caller can pass it to
            ' CreateAttributeOnNode.
            CreateReturnNode = oNode.AppendChild(oNewNode)
            oXmlDoc.Save(szXmlDoc)

            oNewNode = Nothing
            oNode = Nothing
        Catch ex As XmlException
            CreateReturnNode = Nothing
        End Try
    End Function

    '''<summary>Creates an attribute as specified by szName and szVal</summary>
    Public Function CreateAttribute(ByVal szName As String, ByVal szParentPath As String, Optional ByVal szVal As String = "") As Boolean
        Try
            Dim oNewAttrib As XmlNode = oXmlDoc.CreateAttribute(szName)
            oNewAttrib.Value = szVal
            oNode = SelectNode(szParentPath)
            If oNode Is Nothing Then Return False
            ' DirectCast is needed because oNewAttrib is typed as XmlNode; appending an attribute
            ' whose name is already on the node replaces the old one.
            oNode.Attributes.Append(DirectCast(oNewAttrib, XmlAttribute))
            oXmlDoc.Save(szXmlDoc)

            oNewAttrib = Nothing
            oNode = Nothing

            CreateAttribute = True

            oXmlDoc.Save(szXmlDoc)
            CreateAttribute = True
        Catch ex As XmlException
            CreateAttribute = False
        End Try
    End Function

    '''<summary>Creates an attribute on the node specified, with the value as specified by szVal</summary>
    Public Function CreateAttributeOnNode(ByVal szName As String, ByRef mNode As XmlNode, Optional ByVal szVal As String = "") As Boolean
        Try
            ' The attribute is created by this document, so mNode must belong to it too, for
            ' example a node from SelectNode or CreateReturnNode.
            Dim oNewAttrib As XmlAttribute = oXmlDoc.CreateAttribute(szName)
            oNewAttrib.Value = szVal
            oNode = mNode
            oNode.Attributes.Append(oNewAttrib)
            oXmlDoc.Save(szXmlDoc)

            oNewAttrib = Nothing
            CreateAttributeOnNode = True

            oXmlDoc.Save(szXmlDoc)
            CreateAttributeOnNode = True
        Catch ex As XmlException
            CreateAttributeOnNode = False
        End Try
    End Function

    '''<summary>Used to determine if the node indicated by szPath exists</summary>
    Public Function NodeExists(ByVal szPath As String) As Boolean
        Try
            ' True when the path matches at least one node.
            oNode = SelectNode(szPath)
            If oNode Is Nothing Then
                NodeExists = False
            Else : NodeExists = True
            End If
            oNode = Nothing
        Catch ex As XmlException
            NodeExists = False
        End Try
    End Function

    '''<summary>Used to delete a node as specified by szPath</summary>
    Public Function DeleteNode(ByVal szPath As String) As Boolean
        Try
            oNode = SelectNode(szPath)
            If oNode Is Nothing Then Return False
            ' Only the first match is removed, and the change is not saved until SaveSettings.
            oNode.ParentNode.RemoveChild(oNode)
            DeleteNode = True
        Catch ex As XmlException
            DeleteNode = False
        End Try
    End Function

    '''<summary>Used to delete a node as specified by szPath</summary>
    Public Function DeleteWidgetFromStartup(ByVal szFile As String) As Boolean
        Try
            ' szFile is used as an XPath expression, not a file path; behaves like DeleteNode.
            oNode = SelectNode(szFile)
            If oNode Is Nothing Then Return False
            oNode.ParentNode.RemoveChild(oNode)
            DeleteWidgetFromStartup = True
        Catch ex As XmlException
            DeleteWidgetFromStartup = False
        End Try
    End Function
End Class
