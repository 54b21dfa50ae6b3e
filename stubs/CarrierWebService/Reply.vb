' Part of the plain stand-in for the carrier's SOAP web service (see Program.vb).
Imports System.Xml

''' <summary>
''' One SOAP reply. Every element of the reply carries one namespace prefix, taken from the
''' version at the end of the request's namespace ("v3" for .../ship/v3). HighestSeverity comes
''' first and rises with each notification; the notifications follow it.
''' </summary>
Class Reply

    Private Shared ReadOnly Severities As String() = {"SUCCESS", "NOTE", "WARNING", "ERROR"}

    Public ReadOnly Document As New XmlDocument
    Public ReadOnly Root As XmlElement
    Private ReadOnly m_Prefix As String
    Private ReadOnly m_Namespace As String
    Private ReadOnly m_Severity As XmlElement
    Private m_LastNotification As XmlElement

    Public Sub New(ByVal request As XmlElement)
        Const soapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"
        Dim envelope As XmlElement = Document.CreateElement("soapenv", "Envelope", soapNamespace)
        Dim body As XmlElement = Document.CreateElement("soapenv", "Body", soapNamespace)

        m_Namespace = request.NamespaceURI
        m_Prefix = m_Namespace.Substring(m_Namespace.LastIndexOf("/"c) + 1)
        If m_Prefix.Length = 0 Then m_Prefix = "ns"

        Document.AppendChild(envelope).AppendChild(body)
        Root = Add(body, request.LocalName.Replace("Request", "Reply"))
        m_Severity = Add(Root, "HighestSeverity", "SUCCESS")
    End Sub

    Public Function Add(ByVal parent As XmlElement, ByVal name As String, Optional ByVal value As String = Nothing) As XmlElement
        Dim element As XmlElement = Document.CreateElement(m_Prefix, name, m_Namespace)
        If value IsNot Nothing Then element.InnerText = value
        parent.AppendChild(element)
        Return element
    End Function

    Public ReadOnly Property Failed() As Boolean
        Get
            Return m_Severity.InnerText = "ERROR"
        End Get
    End Property

    Public Sub Notify(ByVal severity As String, ByVal message As String)
        Dim notification As XmlElement = Document.CreateElement(m_Prefix, "Notifications", m_Namespace)

        If m_LastNotification Is Nothing Then
            Root.InsertAfter(notification, m_Severity)
        Else
            Root.InsertAfter(notification, m_LastNotification)
        End If
        m_LastNotification = notification
        Add(notification, "Severity", severity)
        Add(notification, "Message", message)
        If Array.IndexOf(Severities, m_Severity.InnerText) < Array.IndexOf(Severities, severity) Then m_Severity.InnerText = severity
    End Sub

    ''' <summary>
    ''' An ERROR notification for each path whose value the request leaves empty; True when none is.
    ''' </summary>
    Public Function Require(ByVal request As XmlElement, ByVal ParamArray paths As String()) As Boolean
        For Each path As String In paths
            If Requests.Value(request, path).Length = 0 Then Notify("ERROR", path & " is required")
        Next
        Return Not Failed
    End Function

    Public Function Finish() As XmlDocument
        If m_LastNotification Is Nothing Then Notify("SUCCESS", "Request was successfully processed.")
        Return Document
    End Function

End Class
