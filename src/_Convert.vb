''' <summary>
''' Value conversions for the XML requests and replies.
''' </summary>
Module _Convert

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("_Convert." & routineName & "(): " & errorDesc)
    End Sub

    ''' <summary>
    ''' True is 1 and False is 0, like the other "1"/"0" flags of a request.
    ''' </summary>
    Public Function Boolean2Integer(ByVal value As Boolean) As Integer
        If value Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Decodes base64 into one character per byte (ISO-8859-1), so that _Files.Creat_File writes
    ''' the very bytes that were encoded, a PDF label's included.
    ''' </summary>
    Public Function Base64_Decode(ByVal encoded As String, ByRef decoded As String) As Boolean
        Try
            decoded = Text.Encoding.GetEncoding(28591).GetString(Convert.FromBase64String(encoded))
            Return True
        Catch aerr As Exception
            error_DebugPint("Base64_Decode", aerr.Message)
        End Try
    End Function

End Module
