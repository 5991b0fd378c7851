Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Reads and validates an AuthenticatedLicense. The licence file is an XML element:
''' &lt;AuthenticatedLicense&gt; with SerialNo, ProductInfo, Key, ComputerID and Authentication.
''' Key is the Base64 signature, by the parameters' licence key, of
''' "ProductName##SerialNo##ProductInfo"; Authentication is the server's SignText of
''' "Key##ComputerID".
''' </summary>
Friend Class AuthenticatedLicenseProvider

    ''' <summary>
    ''' This computer's ID: the first eight bytes of a SHA256 hash of its name, in hex.
    ''' </summary>
    Public Function GetComputerID() As String
        Dim hash As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(Environment.MachineName))
        Return BitConverter.ToString(hash, 0, 8)
    End Function

    ''' <summary>
    ''' Returns the licence in licenseFile when its key and its authentication verify under the
    ''' given parameters and, with checkComputerID, it was authenticated for this computer.
    ''' Otherwise, a missing or unreadable file or parameters among them, returns Nothing.
    ''' </summary>
    Public Function GetLicense(ByVal licenseParameters As String, ByVal licenseFile As String, ByVal checkComputerID As Boolean) As AuthenticatedLicense
        Try
            Dim parameters As New AuthenticatedLicenseParameters
            parameters.Read(New System.Xml.XmlTextReader(New System.IO.StringReader(licenseParameters)))

            Dim license As XElement = XElement.Load(licenseFile)
            Dim key As String = license.<Key>.Value
            Dim serialNo As Integer = CInt(license.<SerialNo>.Value)
            Dim productInfo As String = license.<ProductInfo>.Value
            Dim computerID As String = license.<ComputerID>.Value

            Dim keyData As Byte() = Encoding.UTF8.GetBytes(parameters.ProductName & "##" & serialNo & "##" & productInfo)
            If Not LicenseUtilities.VerifyData(parameters.RSAProvider, keyData, System.Convert.FromBase64String(key)) Then
                Return Nothing
            End If
            If Not parameters.VerifyText(key & "##" & computerID, license.<Authentication>.Value) Then
                Return Nothing
            End If
            If checkComputerID AndAlso computerID <> GetComputerID() Then
                Return Nothing
            End If
            Return New AuthenticatedLicense(key, serialNo, productInfo, computerID)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
