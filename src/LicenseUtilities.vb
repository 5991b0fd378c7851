Imports System.Security.Cryptography
Imports System.Xml

''' <summary>
''' RSA helpers shared by the licence parameters and the licence provider. A key is kept in XML
''' as an element holding Base64 Modulus and Exponent, and its private parts when asked for.
''' </summary>
Friend Module LicenseUtilities

    ''' <summary>
    ''' Signatures are made over a SHA256 hash of the data.
    ''' </summary>
    Private Const HASH_ALGORITHM As String = "SHA256"

    Public Function CreateRSACryptoServiceProvider() As RSACryptoServiceProvider
        Return New RSACryptoServiceProvider()
    End Function

    ''' <summary>
    ''' Reads the element named elementName into the provider. Child elements may come in any
    ''' order; an unknown one throws XmlSyntaxException, as in the licence parameters.
    ''' </summary>
    Public Sub ReadRSAParameters(ByVal provider As RSACryptoServiceProvider, ByVal reader As XmlReader, ByVal elementName As String)
        Dim parameters As New RSAParameters
        reader.ReadStartElement(elementName)
        Do While reader.IsStartElement()
            Dim name As String = reader.Name
            Dim value As Byte() = System.Convert.FromBase64String(reader.ReadElementString())
            Select Case name
                Case "Modulus" : parameters.Modulus = value
                Case "Exponent" : parameters.Exponent = value
                Case "P" : parameters.P = value
                Case "Q" : parameters.Q = value
                Case "DP" : parameters.DP = value
                Case "DQ" : parameters.DQ = value
                Case "InverseQ" : parameters.InverseQ = value
                Case "D" : parameters.D = value
                Case Else
                    Throw New System.Security.XmlSyntaxException(String.Format("Unexpected XML Element: {0}", name))
            End Select
        Loop
        reader.ReadEndElement()
        provider.ImportParameters(parameters)
    End Sub

    Public Sub WriteRSAParameters(ByVal provider As RSACryptoServiceProvider, ByVal writer As XmlWriter, ByVal elementName As String, ByVal includePrivateParameters As Boolean)
        Dim parameters As RSAParameters = provider.ExportParameters(includePrivateParameters)
        writer.WriteStartElement(elementName)
        writer.WriteElementString("Modulus", System.Convert.ToBase64String(parameters.Modulus))
        writer.WriteElementString("Exponent", System.Convert.ToBase64String(parameters.Exponent))
        If includePrivateParameters Then
            writer.WriteElementString("P", System.Convert.ToBase64String(parameters.P))
            writer.WriteElementString("Q", System.Convert.ToBase64String(parameters.Q))
            writer.WriteElementString("DP", System.Convert.ToBase64String(parameters.DP))
            writer.WriteElementString("DQ", System.Convert.ToBase64String(parameters.DQ))
            writer.WriteElementString("InverseQ", System.Convert.ToBase64String(parameters.InverseQ))
            writer.WriteElementString("D", System.Convert.ToBase64String(parameters.D))
        End If
        writer.WriteEndElement()
    End Sub

    Public Function SignData(ByVal provider As RSACryptoServiceProvider, ByVal data As Byte()) As Byte()
        Return provider.SignData(data, HASH_ALGORITHM)
    End Function

    Public Function VerifyData(ByVal provider As RSACryptoServiceProvider, ByVal data As Byte(), ByVal signature As Byte()) As Boolean
        Return provider.VerifyData(data, HASH_ALGORITHM, signature)
    End Function

End Module
