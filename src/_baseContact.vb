' Holds a person or company contact with address and phone fields, and builds display strings from
' them. FNameLName, LNameFName, Name and Address have setters that discard the value, and each
' getter rebuilds its text from the stored fields on every read. Name falls back to FNameLName, so
' any change to how the full name is formed also changes Name whenever CompanyName is empty.
Imports System.Data.SqlClient

Public Class _baseContact

    Private m_ContactID As Long
    Private m_CompanyName As String
    Private m_FName As String
    Private m_LName As String

    Private m_Addr1 As String
    Private m_Addr2 As String

    Private m_City As String
    Private m_State As String
    Private m_Zip As String
    Private m_Province As String
    Private m_Country As String
    Private m_CountryCode As String

    Private m_Tel As String
    Private m_Fax As String
    Private m_Email As String

    Private m_Residential As Boolean

    Public Property ContactID() As Long
        Get
            Return m_ContactID
        End Get
        Set(ByVal value As Long)
            m_ContactID = value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return m_CompanyName
        End Get
        Set(ByVal Value As String)
            m_CompanyName = Value
        End Set
    End Property

    Public Property FName() As String
        Get
            Return m_FName
        End Get
        Set(ByVal Value As String)
            m_FName = Value
        End Set
    End Property

    Public Property LName() As String
        Get
            Return m_LName
        End Get
        Set(ByVal Value As String)
            m_LName = Value
        End Set
    End Property

    Public Property Addr1() As String
        Get
            Return m_Addr1
        End Get
        Set(ByVal Value As String)
            m_Addr1 = Value
        End Set
    End Property

    Public Property Addr2() As String
        Get
            Return m_Addr2
        End Get
        Set(ByVal Value As String)
            m_Addr2 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return m_City
        End Get
        Set(ByVal Value As String)
            m_City = Value
        End Set
    End Property

    Public Property State() As String
        Get
            Return m_State
        End Get
        Set(ByVal Value As String)
            m_State = Value
        End Set
    End Property

    Public Property Zip() As String
        Get
            Return m_Zip
        End Get
        Set(ByVal Value As String)
            m_Zip = Value
        End Set
    End Property

    Public Property Province() As String
        Get
            Return m_Province
        End Get
        Set(ByVal Value As String)
            m_Province = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return m_Country
        End Get
        Set(ByVal Value As String)
            m_Country = Value
        End Set
    End Property

    Public Property CountryCode() As String
        Get
            Return m_CountryCode
        End Get
        Set(ByVal Value As String)
            m_CountryCode = Value
        End Set
    End Property

    Public Property Tel() As String
        Get
            Return m_Tel
        End Get
        Set(ByVal Value As String)
            m_Tel = Value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return m_Fax
        End Get
        Set(ByVal Value As String)
            m_Fax = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return m_Email
        End Get
        Set(ByVal Value As String)
            m_Email = Value
        End Set
    End Property

    Public Property Residential() As Boolean
        Get
            Return m_Residential
        End Get
        Set(ByVal Value As Boolean)
            m_Residential = Value
        End Set
    End Property

    Public Property FNameLName() As String
        ' Get the First name, last name with a space in between.
        Get
            ' Trim drops the separating space when one part is missing or empty, so FName "X" with
            ' LName Nothing gives "X", and with both missing the result is an empty string.
            Return String.Format("{0} {1}", m_FName, m_LName).Trim
        End Get
        Set(ByVal Value As String)
        End Set

    End Property

    Public Property LNameFName() As String
        ' Get the Last name, first name with a comma in between.
        Get
            ' The comma is always inserted, so with LName missing the raw text begins with ", ";
            ' that text is passed to _Controls.TrimAChar with "," as its second argument.
            Return _Controls.TrimAChar(String.Format("{0}, {1}", m_LName, m_FName), ",")
        End Get
        Set(ByVal Value As String)
        End Set

    End Property


    Public Property Name() As String
        Get
            ' CompanyName wins whenever it is non-empty; otherwise the person's name is used,
            ' which is an empty string when all three fields are empty.
            If Not String.IsNullOrEmpty(m_CompanyName) Then
                Return m_CompanyName
            Else
                Return FNameLName
            End If
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property Address() As String
        Get
            Dim addr As String = m_Addr1

            ' Addr2 is joined on its own line only when non-empty, so a one-line street address
            ' produces no blank line.
            If Not String.IsNullOrEmpty(m_Addr2) Then
                addr = String.Format("{0}{1}{2}", m_Addr1, _Controls.vbCr_, m_Addr2)
            End If

            ' The result is Addr1, the optional Addr2, then "City, State Zip", with each block
            ' separated by _Controls.vbCr_. Empty City, State and Zip still leave a comma followed
            ' by spaces on the last line.
            Return String.Format("{0}{1}{2}, {3} {4}", addr, _Controls.vbCr_, m_City, m_State, m_Zip)

        End Get
        Set(ByVal Value As String)
        End Set
    End Property

End Class
