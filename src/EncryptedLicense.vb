' Holds a license key, serial number and product text as a License subclass, with LicenseKey
' returning the stored key; all three values are set only by the constructor and read through
' read-only properties.
Imports System.ComponentModel

Friend Class EncryptedLicense
    Inherits License
    Private _key As String
    Private _serialNo As Integer
    Private _productInfo As String

    Public Sub New(ByVal key As String, ByVal serialNo As Integer, ByVal productInfo As String)
        Me._key = key
        Me._serialNo = serialNo
        Me._productInfo = productInfo
    End Sub

    Public Overrides ReadOnly Property LicenseKey() As String
        Get
            Return _key
        End Get
    End Property

    Public ReadOnly Property ProductInfo() As String
        Get
            Return _productInfo
        End Get
    End Property

    Public ReadOnly Property SerialNo() As Integer
        Get
            Return _serialNo
        End Get
    End Property

    ''' <summary>
    ''' Dispose has nothing to release, as the object holds only two strings and an integer.
    ''' </summary>
    Public Overrides Sub Dispose()
    End Sub

End Class
