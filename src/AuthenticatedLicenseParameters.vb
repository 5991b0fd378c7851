' Holds the authentication side of license parameters on top of the encrypted license parameters
' of the base class: a password, a server URL, a per-lease authentication limit and a server RSA
' key pair. The values travel as an AuthenticatedLicenseParameters XML element that wraps the base
' element. The protected Write overload produces that element and Read takes it back in any child
' order. ConfigureServerSettings stores the XML, with the private authentication values, under a
' Product entry of a server settings file. Signing uses the server key, while verification accepts
' either the server key or the base class's RSA key.
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Adds password-base authentication and server public key to encrypted license
''' parameters. This class should be used with the client and the server.
''' </summary>
Friend Class AuthenticatedLicenseParameters
    Inherits EncryptedLicenseParameters

    Public Sub New()
        ' Each instance starts with a fresh server key pair and a limit of two authentications;
        ' Read later loads the stored key into this provider.
        _serverRsaProvider = LicenseUtilities.CreateRSACryptoServiceProvider()
        _maxAuthentications = 2
    End Sub

    ''' <summary>
    ''' A password required for the client to perform the authentication. This
    ''' field must be kept secret. This should only be set on the server side 
    ''' (since the client doesn't need access to the decryption key), but is
    ''' required here because it is part of the serialized XML.
    ''' </summary>
    Public Property AuthenticationPassword() As String
        Get
            Return _authenticationPassword
        End Get
        Set(ByVal value As String)
            ' Only a real change of password replaces the server key pair, so data signed with the
            ' old key no longer verifies against ServerRSAProvider; assigning the same value keeps
            ' the key.
            If value <> _authenticationPassword Then
                _authenticationPassword = value
                _serverRsaProvider = LicenseUtilities.CreateRSACryptoServiceProvider()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The URL to be used to perform license authentication
    ''' </summary>
    Public Property AuthenticationServerURL() As String
        Get
            Return _authenticationServerUrl
        End Get
        Set(ByVal value As String)
            _authenticationServerUrl = value
        End Set
    End Property

    ''' <summary>
    ''' The maximum number of authentications allowed in a lease period
    ''' </summary>
    Public Property MaxAuthentications() As Integer
        Get
            Return _maxAuthentications
        End Get
        Set(ByVal value As Integer)
            _maxAuthentications = value
        End Set
    End Property

    Public Overrides Sub Write(ByVal writer As System.Xml.XmlWriter, ByVal includeGenerationParameters As Boolean)
        ' In this public overload the single flag controls both the authentication values and the
        ' base class's generation values.
        Write(writer, includeGenerationParameters, includeGenerationParameters)
    End Sub

    Public Overrides Sub Read(ByVal reader As System.Xml.XmlReader)
        reader.ReadStartElement("AuthenticatedLicenseParameters")
        ' Children may come in any order and an unknown name throws; fields are assigned directly,
        ' so the password setter does not replace the server key here.
        Do While reader.IsStartElement()
            Select Case reader.Name
                Case "AuthenticationPassword"
                    _authenticationPassword = reader.ReadElementString()
                Case "AuthenticationServerURL"
                    _authenticationServerUrl = reader.ReadElementString()
                Case "MaxAuthentications"
                    _maxAuthentications = reader.ReadElementContentAsInt()
                Case "ServerRSAKeyValue"
                    ' The stored key is loaded into the existing provider instead of creating a
                    ' new one.
                    LicenseUtilities.ReadRSAParameters(_serverRsaProvider, reader, "ServerRSAKeyValue")
                Case "EncryptedLicenseParameters"
                    ' The nested base element is handed to the base class's Read.
                    MyBase.Read(reader)
                Case Else
                    Throw New System.Security.XmlSyntaxException(String.Format("Unexpected XML Element: {0}", reader.Name))
            End Select
        Loop
        reader.ReadEndElement()
    End Sub

    Public Sub ConfigureServerSettings(ByVal settingsFile As String)
        Dim xmlDoc As New System.Xml.XmlDocument
        xmlDoc.Load(settingsFile)

        Dim productNode As System.Xml.XmlNode
        Dim rootNode As System.Xml.XmlNode = xmlDoc.SelectSingleNode("AuthenticationServerSettings")
        If rootNode Is Nothing Then
            Throw New System.Xml.XmlException("Not a valid AuthenticationServerSettings file")
        End If

        ' ProductName is embedded as an XPath string literal; a plain value is wrapped in single
        ' quotes, and a Nothing value yields '' which matches an empty name.
        Dim productLiteral As String = "'" & ProductName & "'"
        If ProductName IsNot Nothing AndAlso ProductName.Contains("'") Then
            ' XPath 1.0 literals cannot escape quotes, so each apostrophe becomes a separate
            ' double-quoted piece: It's becomes concat('It',"'",'s').
            productLiteral = "concat('" & ProductName.Replace("'", "',""'"",'") & "')"
        End If
        Dim nodeQuery As String = _
            String.Format("Product[AuthenticatedLicenseParameters/EncryptedLicenseParameters/ProductName={0}]", productLiteral)
        productNode = rootNode.SelectSingleNode(nodeQuery)
        ' A product not yet in the file gets a new Product element, so repeated calls rewrite one
        ' entry per product rather than adding duplicates.
        If productNode Is Nothing Then
            productNode = xmlDoc.CreateElement("Product")
            rootNode.AppendChild(productNode)
        End If

        ' Writes the authentication values and server key with the base class's generation values
        ' left out, replacing any earlier content of the product entry.
        Dim xml As String = WriteToString(True, False)
        productNode.InnerXml = xml
        xmlDoc.Save(settingsFile)
    End Sub

    Public Function SignText(ByVal text As String) As String
        Dim textBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(text)
        ' The UTF-8 bytes are signed with the server key and returned as Base64, the form
        ' VerifyText expects.
        Dim signature = LicenseUtilities.SignData(ServerRSAProvider, textBytes)
        Return System.Convert.ToBase64String(signature)
    End Function

    Public Function VerifyText(ByVal text As String, ByVal signature As String) As Boolean
        Dim textBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(text)
        ' A signature that is not valid Base64 makes FromBase64String throw rather than return
        ' False.
        Dim sigBytes As Byte() = System.Convert.FromBase64String(signature)
        Return VerifyData(textBytes, sigBytes)
    End Function

    Public Function SignData(ByVal data As Byte()) As Byte()
        Return LicenseUtilities.SignData(ServerRSAProvider, data)
    End Function

    Public Function VerifyData(ByVal data As Byte(), ByVal signature As Byte()) As Boolean
        ' The server key is tried first, then the base class's RSAProvider, so data signed with
        ' either key passes.
        Dim ok As Boolean = LicenseUtilities.VerifyData(ServerRSAProvider, data, signature)

        If Not ok Then 'try the client's public key
            ok = LicenseUtilities.VerifyData(RSAProvider, data, signature)
        End If

        Return ok
    End Function

    Public ReadOnly Property ServerRSAProvider() As System.Security.Cryptography.RSACryptoServiceProvider
        Get
            Return _serverRsaProvider
        End Get
    End Property

    Protected Overridable Overloads Sub Write(ByVal writer As System.Xml.XmlWriter, _
                                                ByVal includeAuthenticationParameters As Boolean, _
                                                ByVal includeGenerationParameters As Boolean)
        ' The base element comes first, then the optional password and limit, then the URL and
        ' ServerRSAKeyValue.
        writer.WriteStartElement("AuthenticatedLicenseParameters")
        MyBase.Write(writer, includeGenerationParameters)
        If includeAuthenticationParameters Then
            writer.WriteElementString("AuthenticationPassword", AuthenticationPassword)
            writer.WriteElementString("MaxAuthentications", MaxAuthentications.ToString)
        End If
        writer.WriteElementString("AuthenticationServerURL", AuthenticationServerURL)
        ' The authentication flag is passed on, so it also decides how much of the server key is
        ' written.
        LicenseUtilities.WriteRSAParameters(ServerRSAProvider, writer, "ServerRSAKeyValue",
                                            includeAuthenticationParameters)
        writer.WriteEndElement()
    End Sub

    Public Overridable Overloads Function WriteToString(ByVal includeAuthenticationPrivateParameters As Boolean,
                                                        ByVal includeEncryptedLicensePrivateParameters As Boolean) As String
        Dim textWriter As New System.IO.StringWriter
        Dim writer As New System.Xml.XmlTextWriter(textWriter)
        Write(writer, includeAuthenticationPrivateParameters, includeEncryptedLicensePrivateParameters)
        ' Closing the XmlTextWriter flushes its output into the StringWriter before the string is
        ' taken.
        writer.Close()

        Dim xml As String = textWriter.ToString
        textWriter.Close()
        Return xml
    End Function

    Private _authenticationPassword As String
    Private _authenticationServerUrl As String
    Private _serverRsaProvider As RSACryptoServiceProvider
    Private _maxAuthentications As Integer

End Class
