Imports System.Text

''' <summary>
''' Tests for the authenticated licence parameters and for AuthenticatedLicenseProvider.GetLicense.
''' NewParameters and ReadParameters build parameters, and WriteLicense writes licence files shaped
''' as GetLicense reads them. Each GetLicense case changes one signed part (the key data, the
''' authentication or the computer ID), so exactly one of GetLicense's checks has to reject it. A
''' parameters object read from WriteToString(False, False) stands for what a program gets, and the
''' tests check that it can verify but holds no private key parts.
''' </summary>
Public Class AuthenticatedLicenseTests

    ''' <summary>
    ''' Each call makes its own keys, so a second object with the same product name cannot verify
    ''' this object's signatures.
    ''' </summary>
    Private Shared Function NewParameters(productName As String) As AuthenticatedLicenseParameters
        Return New AuthenticatedLicenseParameters With {.ProductName = productName,
            .AuthenticationPassword = "secret", .AuthenticationServerURL = "http://localhost/authenticate"}
    End Function

    ''' <summary>
    ''' An unknown child element makes Read throw XmlSyntaxException, which the round-trip test
    ''' relies on.
    ''' </summary>
    Private Shared Function ReadParameters(xml As String) As AuthenticatedLicenseParameters
        Dim parameters As New AuthenticatedLicenseParameters
        parameters.Read(New System.Xml.XmlTextReader(New StringReader(xml)))
        Return parameters
    End Function

    ''' <summary>
    ''' Writes a licence file for serial 7 with 5 concurrent users, its key signing keyData.
    ''' </summary>
    Private Shared Function WriteLicense(parameters As AuthenticatedLicenseParameters, keyData As String,
                                         computerID As String, Optional authentication As String = Nothing) As String
        ' GetLicense rebuilds the signed text as ProductName##SerialNo##ProductInfo, which for
        ' this file is "Product A##7##5". Any other keyData gives a key that fails verification
        ' for this file.
        Dim key As String = Convert.ToBase64String(LicenseUtilities.SignData(parameters.RSAProvider, Encoding.UTF8.GetBytes(keyData)))
        Dim file As String = Path.GetTempFileName()
        ' By default, Authentication is SignText of key##computerID, which is what GetLicense
        ' checks. Passing other text gives a file whose only fault is its authentication.
        Dim license = <AuthenticatedLicense>
                          <SerialNo>7</SerialNo>
                          <ProductInfo>5</ProductInfo>
                          <Key><%= key %></Key>
                          <ComputerID><%= computerID %></ComputerID>
                          <Authentication><%= If(authentication, parameters.SignText(key & "##" & computerID)) %></Authentication>
                      </AuthenticatedLicense>
        license.Save(file)
        Return file
    End Function

    <Fact>
    Public Sub ParametersReadBackWholeWhatWriteWrote()
        Dim parameters As AuthenticatedLicenseParameters = NewParameters("Product A")
        parameters.MaxAuthentications = 4
        ' Both flags True writes the private parts too, so reading the output back and writing it
        ' again must give the same string.
        Dim xml As String = parameters.WriteToString(True, True)
        Dim read As AuthenticatedLicenseParameters = ReadParameters(xml)
        Assert.Equal("Product A", read.ProductName)
        Assert.Equal(4, read.MaxAuthentications)
        Assert.Equal(xml, read.WriteToString(True, True))
        ' With both flags False, WriteRSAParameters leaves out the private parts, and so the D
        ' element.
        Assert.DoesNotContain("<D>", parameters.WriteToString(False, False))
        Assert.Throws(Of System.Security.XmlSyntaxException)(
            Sub() ReadParameters("<AuthenticatedLicenseParameters><Unknown /></AuthenticatedLicenseParameters>"))
    End Sub

    <Fact>
    Public Sub ConfigureServerSettingsAddsThenReplacesTheProductsEntry()
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllText(file, "<AuthenticationServerSettings />")
        Dim parameters As AuthenticatedLicenseParameters = NewParameters("Bob's Product")
        parameters.ConfigureServerSettings(file)
        parameters.MaxAuthentications = 9
        parameters.ConfigureServerSettings(file)
        NewParameters("Other").ConfigureServerSettings(file)

        Dim products = XElement.Load(file).<Product>.ToList
        Assert.Equal(2, products.Count)
        Dim entry As XElement = products(0).<AuthenticatedLicenseParameters>.Single
        Assert.Equal("Bob's Product", entry.<EncryptedLicenseParameters>.<ProductName>.Value)
        Assert.Equal("9", entry.<MaxAuthentications>.Value)
        Assert.Equal("secret", entry.<AuthenticationPassword>.Value)
        Assert.Empty(entry.<EncryptedLicenseParameters>.<RSAKeyValue>.<D>)
        Assert.Single(entry.<ServerRSAKeyValue>.<D>)

        System.IO.File.WriteAllText(file, "<Other />")
        Assert.Throws(Of System.Xml.XmlException)(Sub() parameters.ConfigureServerSettings(file))
        System.IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub SignTextVerifiesUnderThePublicParametersOnly()
        Dim parameters As AuthenticatedLicenseParameters = NewParameters("Product A")
        Dim signature As String = parameters.SignText("PC1##alice")
        ' Read from the output without private parts, this object can only verify.
        Dim published As AuthenticatedLicenseParameters = ReadParameters(parameters.WriteToString(False, False))
        Assert.True(published.VerifyText("PC1##alice", signature))
        Assert.False(published.VerifyText("PC1##mallory", signature))
        ' The server key comes from another NewParameters, so a signature over the same text still
        ' fails.
        Assert.False(published.VerifyText("PC1##alice", NewParameters("Product A").SignText("PC1##alice")))
        ' The signature is decoded as Base64 before it is checked, so a malformed string throws
        ' instead of returning False.
        Assert.Throws(Of FormatException)(Function() published.VerifyText("PC1##alice", "not base64!"))

        ' A new password replaces the server key, so its old signatures stop verifying.
        parameters.AuthenticationPassword = "changed"
        Assert.False(parameters.VerifyText("PC1##alice", signature))
    End Sub

    <Fact>
    Public Sub GetLicenseReturnsOnlyALicenseThatVerifies()
        Dim provider As New AuthenticatedLicenseProvider
        Dim parameters As AuthenticatedLicenseParameters = NewParameters("Product A")
        Dim published As String = parameters.WriteToString(False, False)
        Dim thisComputer As String = provider.GetComputerID()
        ' The ID is a hash of the machine name, so a second provider gives the same value.
        Assert.Equal(thisComputer, New AuthenticatedLicenseProvider().GetComputerID())

        Dim valid As String = WriteLicense(parameters, "Product A##7##5", thisComputer)
        Dim license As AuthenticatedLicense = provider.GetLicense(published, valid, True)
        Assert.NotNull(license)
        Assert.Equal(7, license.SerialNo)
        Assert.Equal("5", license.ProductInfo)
        Assert.Equal(thisComputer, license.ComputerID)

        ' Loading a missing file throws, and GetLicense's catch turns that into Nothing.
        Assert.Null(provider.GetLicense(published, valid & ".missing", True))
        ' The window's own parameters hold a different licence key, so the key of this file does
        ' not verify under them.
        Dim programParameters As String = CStr(GetType(frmCASCADeLmAdministrator).GetField("LICENSE_PARAMETERS",
            Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
        Assert.Null(provider.GetLicense(programParameters, valid, True))

        ' The key signs serial 8, but the file says 7.
        Dim alteredKey As String = WriteLicense(parameters, "Product A##8##5", thisComputer)
        Assert.Null(provider.GetLicense(published, alteredKey, True))
        Dim alteredAuthentication As String = WriteLicense(parameters, "Product A##7##5", thisComputer, parameters.SignText("other"))
        Assert.Null(provider.GetLicense(published, alteredAuthentication, True))

        Dim otherComputer As String = WriteLicense(parameters, "Product A##7##5", "00-11-22-33-44-55-66-77")
        Assert.Null(provider.GetLicense(published, otherComputer, True))
        ' The authentication covers the other ID, so the file is rejected only when the ID is
        ' checked.
        Assert.NotNull(provider.GetLicense(published, otherComputer, False))
    End Sub

End Class
