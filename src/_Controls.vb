''' <summary>
''' String helpers shared by the request builders, the reply readers and the contact class.
''' </summary>
Module _Controls

    ''' <summary>
    ''' The line break between the lines of an address or a message.
    ''' </summary>
    Public Const vbCr_ As String = vbCrLf

    ''' <summary>
    ''' Case does not matter: a reply's "SUCCESS" contains "Success". Nothing contains nothing.
    ''' </summary>
    Public Function Contains(ByVal source As String, ByVal value As String) As Boolean
        Return source IsNot Nothing AndAlso 0 <= source.IndexOf(value, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Nothing gives an empty string, so an unset phone number is written as empty.
    ''' </summary>
    Public Function Replace(ByVal source As String, ByVal find As String, ByVal replacement As String) As String
        If source Is Nothing Then Return String.Empty
        Return source.Replace(find, replacement)
    End Function

    Public Function Left(ByVal source As String, ByVal length As Integer) As String
        Return Strings.Left(source, length)
    End Function

    ''' <summary>
    ''' Trims spaces and the given character from both ends: "Smith, " and ", Ann" lose their
    ''' comma, so a missing name part leaves no stray comma.
    ''' </summary>
    Public Function TrimAChar(ByVal source As String, ByVal charToTrim As String) As String
        Return source.Trim().Trim(charToTrim.ToCharArray()).Trim()
    End Function

End Module
