''' <summary>
''' Debug output: the debugger's output window, or a log file.
''' </summary>
Module _Debug

    Public Sub Print_(ByVal message As String)
        Diagnostics.Debug.WriteLine(message)
    End Sub

    Public Sub Print_(ByVal messageLines As String())
        For Each message As String In messageLines
            Print_(message)
        Next
    End Sub

    ''' <summary>
    ''' Appends a time-stamped line to the log file, making its folder first.
    ''' </summary>
    Public Sub Print2File(ByVal message As String, ByVal path2file As String)
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path2file))
            IO.File.AppendAllText(path2file, String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{2}", Date.Now, message, vbCrLf))
        Catch aerr As Exception
            Print_("_Debug.Print2File(): " & aerr.Message)
        End Try
    End Sub

End Module
