' Holds a dry ice weight and its unit; Weight reports whole units rounded up, and WeightUnits
' falls back to "KG".
Imports System.Data.SqlClient

Public Class _baseDryIce

    Private m_Weight As Double
    Private m_WeightUnits As String

    Public Property Weight() As Long
        Get
            ' Round up
            Dim temp As Long = m_Weight

            ' Converting to Long rounds to nearest, so 2.3 becomes 2 and 2.7 becomes 3; adding one
            ' for a positive remainder lifts 2.3 to 3.
            If 0 < (m_Weight - temp) Then
                temp += 1
            End If
            Return temp
        End Get
        Set(ByVal Value As Long)
            m_Weight = Value
        End Set
    End Property

    Public Property WeightUnits() As String
        Get
            If String.IsNullOrEmpty(m_WeightUnits) Then
                ' Storing the default means later reads keep seeing "KG" until a value is set.
                m_WeightUnits = "KG"
            End If
            Return m_WeightUnits
        End Get
        Set(ByVal Value As String)
            m_WeightUnits = Value
        End Set
    End Property

End Class
