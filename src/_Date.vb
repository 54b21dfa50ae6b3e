Module _Date

    ''' <summary>
    ''' isIntlFormat True gives the carrier's date form, 2026-12-16; False gives 12/16/2026.
    ''' </summary>
    Public Function DateTime2DateString(ByVal value As DateTime, ByVal isIntlFormat As Boolean) As String
        If isIntlFormat Then Return value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Return value.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
