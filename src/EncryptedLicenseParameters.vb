Imports System.Security.Cryptography

''' <summary>
''' The product name and the RSA key with which its licence keys are signed. The signatures, key
''' strength and text encoding are kept as read, so that Write gives back what Read was given.
''' </summary>
Friend Class EncryptedLicenseParameters

    Public Sub New()
        _rsaProvider = LicenseUtilities.CreateRSACryptoServiceProvider()
    End Sub

    Public Property ProductName() As String
        Get
            Return _productName
        End Get
        Set(ByVal value As String)
            _productName = value
        End Set
    End Property

    ''' <summary>
    ''' The licence key pair. Its private parts are needed only to generate licences.
    ''' </summary>
    Public ReadOnly Property RSAProvider() As RSACryptoServiceProvider
        Get
            Return _rsaProvider
        End Get
    End Property

    ''' <summary>
    ''' The private parts of the licence key are written only with includeGenerationParameters.
    ''' </summary>
    Public Overridable Sub Write(ByVal writer As System.Xml.XmlWriter, ByVal includeGenerationParameters As Boolean)
        writer.WriteStartElement("EncryptedLicenseParameters")
        writer.WriteElementString("ProductName", ProductName)
        LicenseUtilities.WriteRSAParameters(RSAProvider, writer, "RSAKeyValue", includeGenerationParameters)
        writer.WriteElementString("DesignSignature", _designSignature)
        writer.WriteElementString("RuntimeSignature", _runtimeSignature)
        writer.WriteElementString("KeyStrength", _keyStrength.ToString)
        writer.WriteElementString("TextEncoding", _textEncoding)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Child elements may come in any order; any unknown element throws XmlSyntaxException.
    ''' </summary>
    Public Overridable Sub Read(ByVal reader As System.Xml.XmlReader)
        reader.ReadStartElement("EncryptedLicenseParameters")
        Do While reader.IsStartElement()
            Select Case reader.Name
                Case "ProductName"
                    _productName = reader.ReadElementString()
                Case "RSAKeyValue"
                    LicenseUtilities.ReadRSAParameters(_rsaProvider, reader, "RSAKeyValue")
                Case "DesignSignature"
                    _designSignature = reader.ReadElementString()
                Case "RuntimeSignature"
                    _runtimeSignature = reader.ReadElementString()
                Case "KeyStrength"
                    _keyStrength = reader.ReadElementContentAsInt()
                Case "TextEncoding"
                    _textEncoding = reader.ReadElementString()
                Case Else
                    Throw New System.Security.XmlSyntaxException(String.Format("Unexpected XML Element: {0}", reader.Name))
            End Select
        Loop
        reader.ReadEndElement()
    End Sub

    Private _productName As String
    Private _rsaProvider As RSACryptoServiceProvider
    Private _designSignature As String = ""
    Private _runtimeSignature As String = ""
    Private _keyStrength As Integer
    Private _textEncoding As String = ""

End Class
