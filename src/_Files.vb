''' <summary>
''' File steps for the envelope template, the labels and the ground manifest.
''' </summary>
Module _Files

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("_Files." & routineName & "(): " & errorDesc)
    End Sub

    ''' <summary>
    ''' isToReport True writes a missing file's path to the debug output.
    ''' </summary>
    Public Function IsFileExist(ByVal path2file As String, ByVal isToReport As Boolean) As Boolean
        IsFileExist = IO.File.Exists(path2file)
        If Not IsFileExist AndAlso isToReport Then error_DebugPint("IsFileExist", "File not found: " & path2file)
    End Function

    ''' <summary>
    ''' Writes each character as one byte (ISO-8859-1), the form _Convert.Base64_Decode gives,
    ''' replacing any file of that name.
    ''' </summary>
    Public Function Creat_File(ByVal path2file As String, ByVal content As String) As Boolean
        Try
            IO.File.WriteAllBytes(path2file, Text.Encoding.GetEncoding(28591).GetBytes(content))
            Return True
        Catch aerr As Exception
            error_DebugPint("Creat_File", aerr.Message)
        End Try
    End Function

End Module
