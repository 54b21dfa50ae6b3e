Imports System.Xml

''' <summary>
''' The XML steps that every request builder and reply reader goes through, and the one HTTP POST
''' that carries a request to the web service. TagPrefix holds the namespace prefix of the reply
''' being read; FedEx_XML sets it from the reply's HighestSeverity node.
''' </summary>
Module _XML

    Public TagPrefix As String = String.Empty

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("_XML." & routineName & "(): " & errorDesc)
    End Sub

    ''' <summary>
    ''' Appends a new element to xParent and hands it back in xBlock. It takes no namespace of its
    ''' own, so it belongs to whatever default namespace its request element declares.
    ''' </summary>
    Public Function Element_CreateChild(ByVal xdoc As XmlDocument, ByVal elementName As String, ByVal xParent As XmlElement, ByRef xBlock As XmlElement) As Boolean
        Try
            xBlock = xdoc.CreateElement(elementName)
            xParent.AppendChild(xBlock)
            Return True
        Catch aerr As Exception
            error_DebugPint("Element_CreateChild", aerr.Message)
        End Try
    End Function

    ''' <summary>
    ''' The element is written even when the value is empty or Nothing; it then has no text.
    ''' </summary>
    Public Function Element_CreateChild_WithValue(ByVal xdoc As XmlDocument, ByVal elementName As String, ByVal elementValue As String, ByVal xParent As XmlElement) As Boolean
        Dim xElement As XmlElement = Nothing

        If Element_CreateChild(xdoc, elementName, xParent, xElement) Then
            xElement.InnerText = elementValue
            Return True
        End If
    End Function

    Public Function Element_AddAttribute(ByVal xElement As XmlElement, ByVal attributeName As String, ByVal attributeValue As String) As Boolean
        Try
            xElement.SetAttribute(attributeName, attributeValue)
            Return True
        Catch aerr As Exception
            error_DebugPint("Element_AddAttribute", aerr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds the first element whose local name is localName, whatever its prefix, and returns its
    ''' full name: "HighestSeverity" finds "v1:HighestSeverity".
    ''' </summary>
    Public Function NodeReader_GetNodeNameWithPrefix(ByVal xdoc As XmlDocument, ByVal localName As String, ByRef nodeName As String) As Boolean
        Dim xnodes As XmlNodeList = xdoc.GetElementsByTagName(localName, "*")

        nodeName = String.Empty
        If 0 < xnodes.Count Then
            nodeName = xnodes(0).Name
            Return True
        End If
    End Function

    ''' <summary>
    ''' The text of the first element named nodeName in the document; empty and False when there
    ''' is none.
    ''' </summary>
    Public Function NodeReader_GetValueByNodeName(ByVal xdoc As XmlDocument, ByVal nodeName As String, ByRef nodeValue As String) As Boolean
        Dim xblock As XmlElement = Nothing

        nodeValue = String.Empty
        If NodeList_GetBlockByName2Read(xdoc, nodeName, 0, xblock) Then
            nodeValue = xblock.InnerText
            Return True
        End If
    End Function

    ''' <summary>
    ''' Reads on from where the reader stands to the next element named nodeName and returns its
    ''' text. At the end of the document the value is empty, False comes back and the reader is at
    ''' EOF, which ends the callers' While Not xreader.EOF loops.
    ''' </summary>
    Public Function NodeReader_GetValueByNodeName(ByVal xreader As XmlNodeReader, ByVal nodeName As String, ByRef nodeValue As String) As Boolean
        nodeValue = String.Empty

        While xreader.Read()
            If xreader.NodeType = XmlNodeType.Element AndAlso xreader.Name = nodeName Then
                nodeValue = xreader.ReadString()
                Return True
            End If
        End While
    End Function

    Public Function NodeList_GetBlocksCount2Read(ByVal xdoc As XmlDocument, ByVal blockName As String) As Integer
        Return xdoc.GetElementsByTagName(blockName).Count
    End Function

    ''' <summary>
    ''' The index-th element named blockName in the document, counted from 0.
    ''' </summary>
    Public Function NodeList_GetBlockByName2Read(ByVal xdoc As XmlDocument, ByVal blockName As String, ByVal index As Integer, ByRef xblock As XmlElement) As Boolean
        Dim xnodes As XmlNodeList = xdoc.GetElementsByTagName(blockName)

        If index < xnodes.Count Then
            xblock = CType(xnodes(index), XmlElement)
            Return True
        End If
    End Function

    ''' <summary>
    ''' The index-th text value, counted from 0, found under the elements named nodeName inside
    ''' xblock: two StreetLines give values 0 and 1, and TotalBaseCharge gives its Currency as 0 and
    ''' its Amount as 1. Empty and False when there is no such value.
    ''' </summary>
    Public Function NodeList_GetNodeValueInBlock(ByVal xdoc As XmlDocument, ByVal nodeName As String, ByVal index As Integer, ByVal xblock As XmlElement, ByRef nodeValue As String) As Boolean
        Dim values As New List(Of String)

        nodeValue = String.Empty
        For Each xelement As XmlElement In xblock.GetElementsByTagName(nodeName)
            For Each xtext As XmlNode In xelement.SelectNodes(".//text()")
                values.Add(xtext.Value)
            Next
        Next

        If index < values.Count Then
            nodeValue = values(index)
            Return True
        End If
    End Function

    ''' <summary>
    ''' The text of the first element named nodeName inside xblock.
    ''' </summary>
    Public Function NodeList_GetElementValueInBlock(ByVal xdoc As XmlDocument, ByVal nodeName As String, ByVal xblock As XmlElement, ByRef nodeValue As String) As Boolean
        Dim xnodes As XmlNodeList = xblock.GetElementsByTagName(nodeName)

        nodeValue = String.Empty
        If 0 < xnodes.Count Then
            nodeValue = xnodes(0).InnerText
            Return True
        End If
    End Function

    ''' <summary>
    ''' POSTs the document to url as SOAP XML and puts the reply's body into response. False when
    ''' the service cannot be reached or answers with an HTTP error.
    ''' </summary>
    Public Function Send_HttpWebRequest(ByVal xdoc As XmlDocument, ByVal url As String, ByRef response As String) As Boolean
        Try
            Dim request As Net.HttpWebRequest = CType(Net.WebRequest.Create(url), Net.HttpWebRequest)
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(xdoc.OuterXml)

            request.Method = "POST"
            request.ContentType = "text/xml; charset=utf-8"
            request.ContentLength = body.Length
            Using requestStream As IO.Stream = request.GetRequestStream()
                requestStream.Write(body, 0, body.Length)
            End Using

            Using reply As Net.WebResponse = request.GetResponse()
                Using reader As New IO.StreamReader(reply.GetResponseStream())
                    response = reader.ReadToEnd()
                End Using
            End Using
            Return True
        Catch aerr As Exception
            error_DebugPint("Send_HttpWebRequest", aerr.Message)
        End Try
    End Function

End Module
