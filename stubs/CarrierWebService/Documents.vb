' Part of the plain stand-in for the carrier's SOAP web service (see Program.vb).

''' <summary>
''' The files the stand-in hands back in base64: labels, as a one-page PDF or as plain text, and
''' the ground manifest as RTF. Each character is one byte (ISO-8859-1).
''' </summary>
Module Documents

    Private ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    Public Function Label(ByVal imageType As String, ByVal lines As IEnumerable(Of String)) As String
        If imageType = "PDF" Then Return Convert.ToBase64String(Latin1.GetBytes(Pdf(lines)))
        Return Convert.ToBase64String(Latin1.GetBytes(String.Join(vbCrLf, lines) & vbCrLf))
    End Function

    ''' <summary>
    ''' A 4 x 6 inch page that prints each line in Helvetica, top down.
    ''' </summary>
    Private Function Pdf(ByVal lines As IEnumerable(Of String)) As String
        Dim text As String = "BT /F1 12 Tf 14 TL 24 410 Td" &
                             String.Concat(lines.Select(Function(line) String.Format(" ({0}) '", line.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")))) & " ET"
        Dim objects As String() = {
            "<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 288 432] /Resources << /Font << /F1 5 0 R >> >> /Contents 4 0 R >>",
            String.Format("<< /Length {0} >>{1}stream{1}{2}{1}endstream", text.Length, vbLf, text),
            "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
        Dim document As New Text.StringBuilder("%PDF-1.4" & vbLf & "%" & ChrW(&HE2) & ChrW(&HE3) & ChrW(&HCF) & ChrW(&HD3) & vbLf)
        Dim offsets As New List(Of Integer)

        For i As Integer = 0 To objects.Length - 1
            offsets.Add(document.Length)
            document.AppendFormat("{0} 0 obj{1}{2}{1}endobj{1}", i + 1, vbLf, objects(i))
        Next

        Dim xref As Integer = document.Length
        document.AppendFormat("xref{0}0 {1}{0}0000000000 65535 f {0}", vbLf, objects.Length + 1)
        For Each offset As Integer In offsets
            document.AppendFormat("{0:0000000000} 00000 n {1}", offset, vbLf)
        Next
        document.AppendFormat("trailer{0}<< /Size {1} /Root 1 0 R >>{0}startxref{0}{2}{0}%%EOF{0}", vbLf, objects.Length + 1, xref)
        Return document.ToString()
    End Function

    Public Function Manifest(ByVal lines As IEnumerable(Of String)) As String
        Dim rtf As String = "{\rtf1\ansi\deff0{\fonttbl{\f0 Courier New;}}\f0\fs20 " &
                            String.Join("\par ", lines.Select(Function(line) line.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}").Replace(vbTab, "\tab "))) &
                            "\par}"
        Return Convert.ToBase64String(Latin1.GetBytes(rtf))
    End Function

End Module
