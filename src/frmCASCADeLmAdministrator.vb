' Administers a CASCAD-e License Manager server over TCP. It lists the users who hold licenses and
' can force selected users to check in. It reads and writes the server's maximum lease days and
' its logging bit mask, and shows the license installed on this machine. Every server exchange
' goes through SendMessage1, which opens a new socket, sends one ##-delimited ASCII request and
' reads until the server closes; on failure it logs to txtMesg and returns the text "False", which
' callers test for. User data flows from GetCASCADeLMUsers through LoadUsers into mCASCADeUsers,
' then DisplayUsers fills the list view.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Friend Class frmCASCADeLmAdministrator

    ''' <summary>
    ''' Stays False until OnLoad has restored the last tab, so the tab handlers neither save the
    ''' setting nor contact the server while the form is still being set up.
    ''' </summary>
    Private bFormLoaded As Boolean = False
    ''' <summary>
    ''' Users parsed from the last GETCURRENTUSERS reply; LoadUsers clears and refills it and
    ''' DisplayUsers reads it.
    ''' </summary>
    Private mCASCADeUsers As New colCASCADeUsers
    ''' <summary>
    ''' Set True by a failed send, an empty user reply or a failed lease-day update; reset to False
    ''' when a user list loads and before the address and lease-day buttons run.
    ''' </summary>
    Private bUserLoadError As Boolean = False
    ''' <summary>
    ''' Captured once in the constructor and sent with every two-argument SendMessage1 request to
    ''' identify this administrator's machine and user.
    ''' </summary>
    Private mMachineName As String = ""
    Private mUserName As String = ""

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Address and port come from saved settings, and btnUpdateAddress_Click writes them back.
        ' Both must be non-empty before the constructor tries the server.
        txtTcpAddress.Text = SettingsCASCADeLM.Default.TcpAddress
        txtTcpPort.Text = SettingsCASCADeLM.Default.PortAddress
        mMachineName = My.Computer.Name
        mUserName = My.User.Name
        'check the address
        If txtTcpAddress.Text <> "" And txtTcpPort.Text <> "" Then
            ' This runs before the form is shown, so an unreachable server delays opening by the
            ' lookup and connect waits. A failed fetch leaves the list empty and puts the error in
            ' txtMesg.
            If GetCASCADeLMUsers() = True Then
                DisplayUsers()
            End If
        End If

    End Sub

#Region " MANUFACTURED CONTROL INFO "

    Private _productName As String = Application.ProductName
    Private _license As AuthenticatedLicense
    Private _licenseProvider As AuthenticatedLicenseProvider
    Private _licenseType As Type 'Not used with AuthenticatedLicenseProvider
    ''' <summary>
    ''' Default license file path from settings. OnLoad reads the license from it, and the string
    ''' ShowDialog overloads replace it first.
    ''' </summary>
    Private _licenseFile As String = SettingsCASCADeLM.Default.licf

    ''' <summary>
    ''' Gets or sets the LicenseProvider to be used to validate the installed 
    ''' AuthenticatedLicense.
    ''' </summary>
    Public Property LicenseProvider() As AuthenticatedLicenseProvider
        Get
            ' Created lazily through the overridable GetLicenseProvider on first read, so a
            ' subclass can supply its own; a provider assigned through the setter is kept instead.
            If _licenseProvider Is Nothing Then
                _licenseProvider = GetLicenseProvider()
            End If
            Return _licenseProvider
        End Get
        Set(ByVal Value As AuthenticatedLicenseProvider)
            _licenseProvider = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the string to display as the product name in the main 
    ''' label.
    ''' </summary>
    Public Property ProductName() As String
        Get
            Return _productName
        End Get
        Set(ByVal Value As String)
            _productName = Value
        End Set
    End Property

    ''' <summary>
    ''' Set the type on which we're attempting to install a license.
    ''' </summary>
    Public Property TypeToLicense() As Type
        Get
            Return _licenseType
        End Get
        Set(Value As Type)
            _licenseType = Value
        End Set
    End Property

    Public Property LicenseFile() As String
        Get
            Return _licenseFile
        End Get
        Set(Value As String)
            _licenseFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Set and get the installed license
    ''' </summary>
    Public Property InstalledLicense() As AuthenticatedLicense
        Get
            Return _license
        End Get
        Set(Value As AuthenticatedLicense)
            _license = Value
        End Set
    End Property

    ''' <summary>
    ''' Display the form
    ''' </summary>
    ''' <param name="productName">The product name to display</param>
    ''' <param name="typeToLicense">The type to license with this dialog</param>
    ''' <param name="installedLicense">An already installed license or nothing</param>
    ''' <returns>Returns the installed license</returns>
    Public Overloads Function ShowDialog(ByVal productName As String, ByVal typeToLicense As Type, ByVal installedLicense As AuthenticatedLicense) As AuthenticatedLicense
        ' Only typeToLicense is checked; a Nothing installedLicense is allowed.
        If typeToLicense Is Nothing Then
            Throw New ArgumentNullException("typeToLicense")
        End If

        _productName = productName
        _licenseType = typeToLicense
        _license = installedLicense

        ' Modal. OnLoad runs during this call and replaces _license with the license read from
        ' _licenseFile, so the value returned is that one and not necessarily installedLicense.
        ShowDialog()

        Return _license
    End Function

    ''' <summary>
    ''' Display the form
    ''' </summary>
    ''' <param name="licenseFile">Full path for the license file to be used</param>
    ''' <param name="installedLicense">An already installed license or nothing</param>
    ''' <returns>Returns the installed license</returns>
    Public Overloads Function ShowDialog(ByVal licenseFile As String, ByVal installedLicense As AuthenticatedLicense) As AuthenticatedLicense
        If licenseFile Is Nothing Then
            Throw New ArgumentNullException("licenseFile")
        End If

        _licenseFile = licenseFile
        _license = installedLicense

        ShowDialog()

        Return _license
    End Function

    ''' <summary>
    ''' Display the form
    ''' </summary>
    ''' <param name="productName">The product name to display</param>
    ''' <param name="licenseFile">Full path for the license file to be used</param>
    ''' <param name="installedLicense">An already installed license or nothing</param>
    ''' <returns>Returns the installed license</returns>
    Public Overloads Function ShowDialog(ByVal productName As String, ByVal licenseFile As String, ByVal installedLicense As AuthenticatedLicense) As AuthenticatedLicense
        _productName = productName
        ' Sets the product name, then defers to the two-argument overload for the null check and
        ' display.
        Return ShowDialog(licenseFile, installedLicense)
    End Function

    ''' <summary>
    ''' Load the installed license and show its details.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        Text = "CASCAD-e License Manager Administration"

        ' String.Format fills a {0} placeholder in the label's designer text with the title; text
        ' without one is left unchanged.
        messageLabel.Text = String.Format(messageLabel.Text, "CASCAD-e License Manager Administration")

        Dim lp As New AuthenticatedLicenseProvider()
        ' Reads the license from _licenseFile using the embedded LICENSE_PARAMETERS. The result,
        ' possibly Nothing, decides what UpdateLicenseInfo shows.
        _license = lp.GetLicense(LICENSE_PARAMETERS, _licenseFile, True)
        UpdateLicenseInfo()
        ' Set only after UpdateLicenseInfo has restored the saved tab, so that restore does not
        ' trigger the tab handlers' save, refresh or log-settings fetch.
        bFormLoaded = True
    End Sub

#End Region

    ''' <summary>
    ''' Create and return the license provder used install/validate a license.  
    ''' Override to provide your own.
    ''' </summary>
    ''' <returns>Returns the instance</returns>
    Protected Overridable Function GetLicenseProvider() As AuthenticatedLicenseProvider
        ' Called on every UpdateLicenseInfo with no license, and on first read of LicenseProvider,
        ' so an override may run more than once.
        Return New AuthenticatedLicenseProvider()
    End Function

    ''' <summary>
    ''' Update the form UI to show the current license info.
    ''' </summary>
    Protected Overridable Sub UpdateLicenseInfo()
        ' With no license, the computer ID shown is the one the provider computes for this
        ' machine; with a license, it is the ID stored in the license.
        If _license Is Nothing Then
            licenseStatusText.Text = My.Resources.LicenseResources.NoLicenseInstalledTxt
            computerText.Text = GetLicenseProvider.GetComputerID()
            txtConcurrentUsers.Text = "0"
        Else
            licenseStatusText.Text = My.Resources.LicenseResources.LicenseInstalledTxt
            If _license.ProductInfo <> "" Then
                ' ProductInfo holds the concurrent user count. A numeric value goes through CInt,
                ' which rounds to even, so "2.5" shows 2 and "3.5" shows 4; empty or non-numeric
                ' text shows 0.
                If IsNumeric(_license.ProductInfo) Then
                    txtConcurrentUsers.Text = CInt(_license.ProductInfo)
                Else
                    txtConcurrentUsers.Text = "0"
                End If
            Else
                txtConcurrentUsers.Text = "0"
            End If
            computerText.Text = _license.ComputerID
        End If
        ' Restores the tab saved by TabControl1_SelectedIndexChanged; bFormLoaded is still False
        ' here when called from OnLoad.
        TabControl1.SelectedIndex = My.Settings.TabLastPage
        If txtTcpAddress.Text <> "" And txtTcpPort.Text <> "" Then
            ' Fetches the server's max lease days only when address and port are set; the Boolean
            ' result is not used here.
            CheckMaxLeaseDays()
        End If

    End Sub

    Private Sub closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
#Region " License Parameters "
    'License Parameter string
    Private Const LICENSE_PARAMETERS As String = "<AuthenticatedLicenseParameters>  <EncryptedLicenseParameters>    <ProductName>CASCAD-e License Manager V1</ProductName>    <RSAKeyValue>      <Modulus>YOUR_LICENSE_RSA_MODULUS</Modulus>      <Exponent>AQAB</Exponent>    </RSAKeyValue>    <DesignSignature>YOUR_DESIGN_SIGNATURE</DesignSignature>    <RuntimeSignature>YOUR_RUNTIME_SIGNATURE</RuntimeSignature>    <KeyStrength>10</KeyStrength>    <TextEncoding>Base32</TextEncoding>  </EncryptedLicenseParameters>  <AuthenticationServerURL>http://authenticate.licenseserver.example/Authenticate/AuthenticationService.asmx</AuthenticationServerURL>  <ServerRSAKeyValue>    <Modulus>YOUR_SERVER_RSA_MODULUS</Modulus>    <Exponent>AQAB</Exponent>  </ServerRSAKeyValue></AuthenticatedLicenseParameters>"

#End Region

    ''' <summary>
    ''' Persists the selected tab so the next UpdateLicenseInfo reopens it.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        If bFormLoaded = False Then
            Return
        End If
        My.Settings.TabLastPage = TabControl1.SelectedIndex
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' Also handles SelectedIndexChanged despite its name. Tab 0 calls Form.Refresh, which repaints
    ''' and so re-runs the Paint handler that enables btnForceCheckin; tab 2 fetches the log
    ''' settings from the server.
    ''' </summary>
    Private Sub TabControl1_TabIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        If bFormLoaded = False Then
            Return
        End If
        If TabControl1.SelectedIndex = 0 Then
            Refresh()
        ElseIf TabControl1.SelectedIndex = 2 Then
            LoadLogSettings()
        End If
    End Sub
    ''' <summary>
    ''' Called by the Read button and whenever tab 2 is selected after load.
    ''' </summary>
    Private Sub LoadLogSettings()
        Try
            ' A failed send comes back as "False". That reply, an empty reply and any non-numeric
            ' reply are rejected here, before CInt can throw.
            Dim sGetLogSettings As String = SendMessage1("GETLOGSETTINGS")
            If sGetLogSettings = "" Or sGetLogSettings = "False" Or IsNumeric(sGetLogSettings) = False Then
                ' Messages are prepended, so the newest line is at the top of txtMesg.
                txtMesg.Text = Now() & " - " & "Error Reading Log Settings" & vbCrLf & txtMesg.Text
                Return
            End If
            Dim iLogSettings As Integer = CInt(sGetLogSettings)
            DisplayLogSettings(iLogSettings)
        Catch ex As Exception
            txtMesg.Text = Now() & " - " & "Error Reading Log Settings: " & ex.Message & vbCrLf & txtMesg.Text
        End Try

    End Sub

    ''' <summary>
    ''' Bit layout: 1 comm, 2 error, 4 service, 8 file, 16 check-in/out, 32 lease in/out, 64
    ''' time-out, 128 status. For example, 73 = 1 + 8 + 64 ticks comm, file and time-out.
    ''' </summary>
    Private Sub DisplayLogSettings(pLogSettings As Integer)
        ' Each box is set both ways, so no state from an earlier mask survives; bits above 128 are
        ' ignored.
        If (pLogSettings And 1) <> 0 Then
            chkLogCommMessages.Checked = True
        Else
            chkLogCommMessages.Checked = False
        End If
        If (pLogSettings And 2) <> 0 Then
            chkLogErrorMessages.Checked = True
        Else
            chkLogErrorMessages.Checked = False
        End If
        If (pLogSettings And 4) <> 0 Then
            chkLogServiceMessages.Checked = True
        Else
            chkLogServiceMessages.Checked = False
        End If
        If (pLogSettings And 8) <> 0 Then
            chkLogFileMessages.Checked = True
        Else
            chkLogFileMessages.Checked = False
        End If
        If (pLogSettings And 16) <> 0 Then
            chkLogCheckInOutMessages.Checked = True
        Else
            chkLogCheckInOutMessages.Checked = False
        End If
        If (pLogSettings And 32) <> 0 Then
            chkLogLeaseInOutMessages.Checked = True
        Else
            chkLogLeaseInOutMessages.Checked = False
        End If
        If (pLogSettings And 64) <> 0 Then
            chkLogTimeOutMessages.Checked = True
        Else
            chkLogTimeOutMessages.Checked = False
        End If
        If (pLogSettings And 128) <> 0 Then
            chkLogStatusMessages.Checked = True
        Else
            chkLogStatusMessages.Checked = False
        End If
    End Sub

    Private Sub SetLogSettings()
        Dim sSetting As String
        Dim iPreviousSetting As Integer

        Try
            ' Builds the mask as the inverse of DisplayLogSettings. For example, comm, error and
            ' status checked gives 1 + 2 + 128 = 131, which is sent as the text "131".
            Dim iSettings As Integer = 0
            Dim sSettings As String
            If chkLogCommMessages.Checked = True Then
                iSettings = iSettings Or 1
            End If
            If chkLogErrorMessages.Checked = True Then
                iSettings = iSettings Or 2
            End If
            If chkLogServiceMessages.Checked = True Then
                iSettings = iSettings Or 4
            End If
            If chkLogFileMessages.Checked = True Then
                iSettings = iSettings Or 8
            End If
            If chkLogCheckInOutMessages.Checked = True Then
                iSettings = iSettings Or 16
            End If
            If chkLogLeaseInOutMessages.Checked = True Then
                iSettings = iSettings Or 32
            End If
            If chkLogTimeOutMessages.Checked = True Then
                iSettings = iSettings Or 64
            End If
            If chkLogStatusMessages.Checked = True Then
                iSettings = iSettings Or 128
            End If

            sSettings = iSettings.ToString
            ' The request sent is SETLOGSETTINGS##machine##user##131##<EOF> for the example above.
            sSetting = SendMessage1("SETLOGSETTINGS", sSettings)
            If sSetting = "" Or sSetting = "False" Or IsNumeric(sSetting) = False Then
                txtMesg.Text = Now() & " - " & "Error Setting Log Messages" & vbCrLf & txtMesg.Text
                Return
            End If
            ' The server replies with a numeric setting. A value different from the one sent is
            ' reported as an error, and the boxes show the server's setting.
            iPreviousSetting = CInt(sSetting)
            If Not iPreviousSetting = iSettings Then
                txtMesg.Text = Now() & " - " & "Error Changing Log Message Settings" & vbCrLf & txtMesg.Text
                DisplayLogSettings(iPreviousSetting)
            Else
                'it's worked
            End If
        Catch ex As Exception
            txtMesg.Text = Now() & " - " & "Error Setting Log Messages: " & ex.Message & vbCrLf & txtMesg.Text
        End Try
    End Sub
    ''' <summary>
    ''' Clears the error flag before the update. Success is logged here; failure is logged by
    ''' UpdateMaxLeaseDays itself.
    ''' </summary>
    Private Sub btnUpdateMaxLeaseDays_Click(sender As Object, e As EventArgs) Handles btnUpdateMaxLeaseDays.Click
        bUserLoadError = False
        If UpdateMaxLeaseDays() = True Then
            txtMesg.Text = Now.ToString & " - " & "Max Lease Days Update Successful" & vbNewLine & txtMesg.Text
        End If
    End Sub
    ''' <summary>
    ''' Returns True only for a numeric reply, clamped to 0..nudMaxLeaseDays.Maximum. With a Maximum
    ''' of 365, -5 shows 0 and 400 shows 365. A non-numeric reply, including the "False" from a
    ''' failed send, sets the box to 0.
    ''' </summary>
    Private Function CheckMaxLeaseDays() As Boolean
        Dim sMax As String
        Dim iMax As Integer
        Try
            sMax = SendMessage1("GETMAXLEASEDAYS")
            If IsNumeric(sMax) = True Then
                iMax = CInt(sMax)
                If iMax < 0 Then
                    iMax = 0
                End If
                If iMax <= nudMaxLeaseDays.Maximum Then
                    nudMaxLeaseDays.Value = iMax
                Else
                    nudMaxLeaseDays.Value = nudMaxLeaseDays.Maximum
                End If
                Return True
            Else
                nudMaxLeaseDays.Value = 0
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
    Private Function UpdateMaxLeaseDays() As Boolean
        Dim maxdays As Integer
        Dim sResult As String
        Try
            ' The box value is a Decimal; CInt rounds it to whole days.
            maxdays = CInt(nudMaxLeaseDays.Value)
            sResult = SendMessage1("UPDATEMAXLEASEDAYS", maxdays.ToString)
            ' An empty reply, the "False" of a failed send and the server text
            ' LeaseMaxUpdateFailed count as failure; any other reply counts as success.
            If sResult = "" Or sResult = "LeaseMaxUpdateFailed" Or sResult = "False" Then
                bUserLoadError = True
                txtMesg.Text = Now() & " - " & "Error Updating Max Lease Days" & vbCrLf & txtMesg.Text
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            bUserLoadError = True
            txtMesg.Text = Now() & " - " & "Error Updating Max Lease Days: " & ex.Message & vbCrLf & txtMesg.Text

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Used to act for another user: it sends the given machine and user names in place of this
    ''' administrator's. Unlike the two-argument overload, it resolves the address directly with
    ''' Dns.GetHostEntry and waits THREAD_WAIT milliseconds per connect attempt.
    ''' </summary>
    Private Function SendMessage1(pMessage As String, pMachineName As String, pUserName As String, Optional pParameter As String = "") As String
        Dim ReceivePacket As Byte() = New [Byte](1024) {}
        Dim s As Socket = Nothing

        Try
            Dim ipHost As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName())
            Dim ipInfo As IPHostEntry = Dns.GetHostEntry(txtTcpAddress.Text)

            s = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

            Dim ipAddress As IPAddress
            ' Tries each IPv4 address in turn and stops at the first that connects within the
            ' wait. A failed or timed-out attempt closes the socket and creates a new one for the
            ' next address.
            For Each ipAddress In ipInfo.AddressList
                Debug.WriteLine(ipAddress.ToString & "_" & ipAddress.AddressFamily.ToString)
                If ipAddress.AddressFamily = AddressFamily.InterNetwork Then
                    Dim remoteEP As New IPEndPoint(ipAddress, CInt(txtTcpPort.Text))

                    Try
                        Dim connectResult As IAsyncResult = s.BeginConnect(remoteEP, Nothing, Nothing)
                        Dim success As Boolean = connectResult.AsyncWaitHandle.WaitOne(THREAD_WAIT, True)
                        If Not success Then
                            'timeout
                            Throw New SocketException("Failed to Connect to Server at " & remoteEP.ToString)
                        End If
                        s.EndConnect(connectResult)
                        Exit For
                    Catch ex As Exception
                        Debug.WriteLine(ex.ToString)
                        s.Close()
                        s = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                    End Try
                End If
            Next ipAddress
            ' Request format is command##machine##user##<EOF>, or
            ' command##machine##user##parameter##<EOF> when a parameter is given.
            Dim message As String
            If pParameter = "" Then
                message = "##<EOF>"
            Else
                message = "##" & pParameter & "##<EOF>"
            End If

            Dim SendPacket As Byte() = Encoding.ASCII.GetBytes(pMessage & "##" & pMachineName & "##" & pUserName & message)

            s.Send(SendPacket)

            Dim bytesReceived As Integer
            Dim Reply As String = ""
            Do
                ' Receive returns 0 only when the server closes its side, which ends the loop; the
                ' whole reply is decoded as ASCII.
                bytesReceived = s.Receive(ReceivePacket)
                Reply &= Encoding.ASCII.GetString(ReceivePacket, 0, bytesReceived)
            Loop While bytesReceived > 0

            s.Shutdown(SocketShutdown.Both)
            s.Close()
            Return Reply
        Catch ex As Exception
            ' The function returns the Boolean False, which VB converts to the string "False" that
            ' the callers test for.
            If s IsNot Nothing Then s.Close()
            bUserLoadError = True
            txtMesg.Text = Now.ToString & " - " & "Error Sending Message: " & ex.Message & vbCrLf & txtMesg.Text
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Runs Dns.GetHostEntry through a delegate so the caller can stop waiting after timeout
    ''' milliseconds. A timeout or any error returns Nothing, which SendMessage1 reports as a
    ''' connection failure; a timed-out lookup keeps running in the background.
    ''' </summary>
    Public Function GetReverseDNS(ip As String, timeout As Integer) As IPHostEntry

        Try
            Dim handler As New GetHostEntryHandler(AddressOf Dns.GetHostEntry)
            Dim ar As IAsyncResult = handler.BeginInvoke(ip, Nothing, Nothing)
            If ar.AsyncWaitHandle.WaitOne(timeout, False) Then
                Return handler.EndInvoke(ar)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try


    End Function
    Private Function SendMessage1(pMessage As String, Optional pParameter As String = "") As String
        Dim ReceivePacket As Byte() = New [Byte](1024) {}
        Dim s As Socket = Nothing

        Try
            Dim ipHost As IPHostEntry = Dns.GetHostEntry(txtTcpAddress.Text)
            Dim ipInfo As IPHostEntry
            Dim sIPAddress() As String = txtTcpAddress.Text.Split("."c)

            If (sIPAddress.Count > 0) Then
                If (IsNumeric(sIPAddress(0)) = True) Then
                    ipInfo = GetReverseDNS(txtTcpAddress.Text, 2000)
                Else
                    ipInfo = Dns.GetHostEntry(txtTcpAddress.Text)
                End If
            Else
                Throw New ApplicationException("Failed to Connect to CASCAD-eLM Server at " & txtTcpAddress.Text & ":" & txtTcpPort.Text)
            End If
            ' A lookup that timed out or failed leaves ipInfo as Nothing, and that is reported as
            ' a connection failure.
            If (ipInfo Is Nothing = True) Then
                Throw New ApplicationException("Failed to Connect to CASCAD-eLM Server at " & txtTcpAddress.Text & ":" & txtTcpPort.Text)
            End If

            s = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

            Dim ipAddress As IPAddress
            ' Same connect loop as the four-argument overload, but with a fixed 2000 ms wait per
            ' address. If no address connects, the socket is left unconnected, Send throws and the
            ' catch returns "False".
            For Each ipAddress In ipInfo.AddressList
                If ipAddress.AddressFamily = AddressFamily.InterNetwork Then
                    Dim remoteEP As New IPEndPoint(ipAddress, CInt(txtTcpPort.Text))

                    Try
                        Dim connectResult As IAsyncResult = s.BeginConnect(remoteEP, Nothing, Nothing)
                        Dim success As Boolean = connectResult.AsyncWaitHandle.WaitOne(2000, True)
                        If Not success Then
                            'timeout
                            Throw New SocketException("Failed to Connect to CASCAD-eLM Server at " & remoteEP.ToString)
                        End If
                        s.EndConnect(connectResult)
                        Exit For
                    Catch ex As Exception
                        Debug.WriteLine(ex.ToString)
                        s.Close()
                        s = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                    End Try
                End If
            Next ipAddress
            Dim message As String
            If pParameter = "" Then
                message = "##<EOF>"
            Else
                message = "##" & pParameter & "##<EOF>"
            End If

            ' Identifies this administrator by the names captured in the constructor.
            Dim SendPacket As Byte() = Encoding.ASCII.GetBytes(pMessage & "##" & mMachineName & "##" & mUserName & message)

            s.Send(SendPacket)

            ' The reply is read in 1025-byte chunks until the server closes the connection.
            Dim bytesReceived As Integer
            Dim Reply As String = ""
            Do
                bytesReceived = s.Receive(ReceivePacket)
                Reply &= Encoding.ASCII.GetString(ReceivePacket, 0, bytesReceived)
            Loop While bytesReceived > 0

            s.Shutdown(SocketShutdown.Both)
            s.Close()
            Return Reply
        Catch ex As Exception
            If s IsNot Nothing Then s.Close()
            bUserLoadError = True
            txtMesg.Text = Now.ToString & " - " & "Error Sending Message: " & ex.Message & vbCrLf & txtMesg.Text
            ' Returns the text "False". Callers such as GetCASCADeLMUsers stop on it without
            ' logging again, because the error is already in txtMesg.
            Return False
        End Try


    End Function
    Private Sub btnUpdateAddress_Click(sender As Object, e As EventArgs) Handles btnUpdateAddress.Click
        ' Settings are saved before the server is tried, so an address that fails to connect is
        ' still kept for the next start.
        SettingsCASCADeLM.Default.TcpAddress = txtTcpAddress.Text
        SettingsCASCADeLM.Default.PortAddress = txtTcpPort.Text
        SettingsCASCADeLM.Default.Save()
        bUserLoadError = False
        If GetCASCADeLMUsers() = True Then
            DisplayUsers()
            ' Max lease days are refreshed only when the user list loaded.
            CheckMaxLeaseDays()
        End If
    End Sub

    ''' <summary>
    ''' An empty reply is reported as "No Users Found" and returns False, so the list shown before
    ''' stays on screen. A failed send ("False") has been reported by SendMessage1 and returns False
    ''' the same way.
    ''' </summary>
    Private Function GetCASCADeLMUsers() As Boolean
        Try

            ' The reply is a run of seven-field records, each ended by <EOF>, or the text "No
            ' Users"; LoadUsers parses it.
            Dim sUsers As String = SendMessage1("GETCURRENTUSERS")
            If sUsers = "False" Then
                Return False
            End If
            If sUsers <> "" Then
                ' "No Users" is non-empty, so it takes this branch: the collection is emptied and
                ' the function still returns True.
                LoadUsers(sUsers)
                bUserLoadError = False
                Return True
            End If
            bUserLoadError = True
            txtMesg.Text = Now() & " - " & "No Users Found" & vbCrLf & txtMesg.Text
            Return False
        Catch ex As Exception
            bUserLoadError = True
            txtMesg.Text = Now() & " - " & "Error Reading Users: " & ex.Message & vbCrLf & txtMesg.Text
            Return False
        End Try


    End Function

    Private Sub LoadUsers(pUsers As String)
        ' A Nothing reply leaves the current collection untouched.
        If pUsers Is Nothing Then
            Return
        End If
        Dim sUsers() As String
        Try
            'pUsers is field1##field2##...##<EOF>##field1##field2##...##<EOF>
            sUsers = Split(pUsers, "##")
            ' Cleared before the "No Users" check, so that reply leaves an empty collection.
            mCASCADeUsers.Clear()
            If (pUsers = "No Users") Then
                Return

            End If
            ' Fields are assigned by position, 1 through 7. Each <EOF> stores the current user and
            ' starts a new one, so fields after the last <EOF> and any fields past the seventh are
            ' dropped.
            Dim MyUser As New cCASCADeUser
            Dim iField As Integer = 1

            For Each sField As String In sUsers
                If sField = "<EOF>" Then
                    mCASCADeUsers.Add(MyUser)
                    MyUser = New cCASCADeUser
                    iField = 1
                Else

                    Select Case iField
                        Case 1
                            MyUser.ComputerName = sField
                        Case 2
                            MyUser.UserName = sField
                        Case 3
                            ' An unparseable date becomes Nothing, the default DateTime;
                            ' DisplayUsers shows "None" for such a last-check value.
                            If IsDate(sField) Then
                                MyUser.CheckOutDate = CDate(sField)
                            Else
                                MyUser.CheckOutDate = Nothing
                            End If
                        Case 4
                            If IsDate(sField) Then
                                MyUser.LastCheck = CDate(sField)
                            Else
                                MyUser.LastCheck = Nothing
                            End If
                        Case 5
                            MyUser.CheckInStatus = sField
                        Case 6
                            ' Only the exact text "True" marks a lease; anything else counts as
                            ' not leased.
                            If sField = "True" Then
                                MyUser.LeaseLicense = True
                            ElseIf sField = "False" Then
                                MyUser.LeaseLicense = False
                            Else
                                MyUser.LeaseLicense = False
                            End If
                        Case 7
                            If IsDate(sField) Then
                                MyUser.LeaseExpireDate = CDate(sField)
                            Else
                                MyUser.LeaseExpireDate = Nothing
                            End If
                    End Select
                    iField += 1
                End If

            Next

        Catch ex As Exception
            ' Unlike the other messages, this one is appended at the bottom of txtMesg.
            txtMesg.Text = txtMesg.Text & vbNewLine & "Error Reading Current Users: " & ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the list view from mCASCADeUsers. It clears items and columns first, so check marks
    ''' from before are lost on every reload.
    ''' </summary>
    Private Sub DisplayUsers()
        Me.SuspendLayout()
        lvwUsers.Clear()
        lvwUsers.CheckBoxes = True
        lvwUsers.FullRowSelect = True
        lvwUsers.MultiSelect = True
        lvwUsers.AllowColumnReorder = True
        ' With no item sorter, ascending sorting orders rows by item text, the computer name,
        ' until a column click installs ListViewItemComparer.
        lvwUsers.Sorting = SortOrder.Ascending
        lvwUsers.View = View.Details
        ' Set the column header style and add column headers.
        Dim colHeader As ColumnHeader = New ColumnHeader()
        With colHeader
            .Text = "Computer"
            .TextAlign = HorizontalAlignment.Left
            .Width = 150
        End With
        lvwUsers.Columns.Add(colHeader)
        colHeader = New ColumnHeader()
        With colHeader
            .Text = "User"
            .TextAlign = HorizontalAlignment.Left
            .Width = 150
        End With
        lvwUsers.Columns.Add(colHeader)
        colHeader = New ColumnHeader()
        With colHeader
            .Text = "CheckOut"
            .TextAlign = HorizontalAlignment.Left
            .Width = 130
        End With
        lvwUsers.Columns.Add(colHeader)
        colHeader = New ColumnHeader()
        With colHeader
            .Text = "Last Checked"
            .TextAlign = HorizontalAlignment.Center
            .Width = 130
        End With
        lvwUsers.Columns.Add(colHeader)
        colHeader = New ColumnHeader()
        With colHeader
            .Text = "Leased"
            .TextAlign = HorizontalAlignment.Center
            .Width = 65
        End With
        lvwUsers.Columns.Add(colHeader)
        colHeader = New ColumnHeader()
        With colHeader
            .Text = "Expires"
            .TextAlign = HorizontalAlignment.Center
            .Width = 130
        End With
        lvwUsers.Columns.Add(colHeader)
        colHeader = New ColumnHeader()
        With colHeader
            .Text = "Status"
            .TextAlign = HorizontalAlignment.Center
            .Width = 130
        End With
        lvwUsers.Columns.Add(colHeader)
        For Each MyUser As cCASCADeUser In mCASCADeUsers.CASCADeUserList

            ' The user object is kept in Tag so CheckInSelectedUsers can read its names back from
            ' checked rows.
            Dim item1 As New ListViewItem(MyUser.ComputerName)
            item1.Tag = MyUser
            item1.SubItems.Add(MyUser.UserName)
            item1.SubItems.Add(MyUser.CheckOutDate.ToString)
            ' A LastCheck equal to the default date, which LoadUsers stores for an unreadable
            ' value, shows None.
            If MyUser.LastCheck = Nothing Then
                item1.SubItems.Add("None")
            Else
                item1.SubItems.Add(MyUser.LastCheck.ToString)
            End If
            ' The expiry date is shown only for leased licenses.
            If MyUser.LeaseLicense Then
                item1.SubItems.Add("Yes")
                item1.SubItems.Add(MyUser.LeaseExpireDate.ToString)
            Else
                item1.SubItems.Add("No")
                item1.SubItems.Add("N/A")
            End If
            item1.SubItems.Add(MyUser.CheckInStatus)
            lvwUsers.Items.Add(item1)
        Next

        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Sorting is always ascending text order on the clicked column, so dates sort as strings and a
    ''' second click does not reverse the order.
    ''' </summary>
    Private Sub ColumnClick(o As Object, e As ColumnClickEventArgs) Handles lvwUsers.ColumnClick
        ' Set the ListViewItemSorter property to a new ListViewItemComparer 
        ' object. Setting this property immediately sorts the 
        ' ListView using the ListViewItemComparer object.
        Me.lvwUsers.ListViewItemSorter = New ListViewItemComparer(e.Column)
    End Sub
    ''' <summary>
    ''' Enables force check-in only while at least one row is checked; lvwUsers_ItemChecked applies
    ''' the same rule as checks change.
    ''' </summary>
    Private Sub frmCASCADeLmAdministrator_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        If lvwUsers.Items.Count > 0 Then
            If lvwUsers.CheckedItems.Count > 0 Then
                btnForceCheckin.Enabled = True
            Else
                btnForceCheckin.Enabled = False
            End If
        Else
            btnForceCheckin.Enabled = False
        End If

    End Sub

    Private Sub frmCASCADeLmAdministrator_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps the message box 40 pixels narrower than the form's width minus the close button's
        ' width.
        txtMesg.Width = Me.Width - btnClose.Width - 40

    End Sub


    Private Sub btnForceCheckin_Click(sender As Object, e As EventArgs) Handles btnForceCheckin.Click
        Dim iChecked As Integer = lvwUsers.CheckedItems.Count
        If (iChecked > 0) Then
            ' Asks for confirmation, then sends one request per checked user and reloads the list,
            ' which also clears the check marks.
            Dim iResponse As MsgBoxResult = MsgBox("Force the " & iChecked.ToString & " checked users to check-in their license?", vbQuestion + vbYesNo)
            If iResponse = MsgBoxResult.Yes Then
                Call CheckInSelectedUsers()
                If GetCASCADeLMUsers() = True Then
                    DisplayUsers()
                End If
            End If
        Else
            MsgBox("No Users Checked, Please check desired users in list", vbInformation)
        End If
    End Sub

    Private Sub CheckInSelectedUsers()
        Try
            For Each item As ListViewItem In lvwUsers.Items
                If TypeOf item.Tag Is cCASCADeUser Then
                    Dim MyUser As cCASCADeUser = CType(item.Tag, cCASCADeUser)
                    If item.Checked = True Then
                        ' Uses the four-argument overload so the request names the checked user's
                        ' computer and user, not this administrator's. The server's reply text, or
                        ' "False", is logged for each user.
                        Dim sReturn As String = SendMessage1("CHECKINFORCEREQUEST", MyUser.ComputerName, MyUser.UserName)
                        txtMesg.Text = Now() & " - " & sReturn & vbCrLf & txtMesg.Text
                    End If
                End If
            Next
        Catch ex As Exception
            txtMesg.Text = Now() & " - " & "Error Reading Users: " & ex.Message & vbCrLf & txtMesg.Text
        End Try
    End Sub

    Private Sub btnRefreshUsers_Click(sender As Object, e As EventArgs) Handles btnRefreshUsers.Click
        If GetCASCADeLMUsers() = True Then
            DisplayUsers()
        End If
    End Sub

    Private Sub lvwUsers_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvwUsers.ItemChecked
        If lvwUsers.CheckedItems.Count > 0 Then
            btnForceCheckin.Enabled = True
        Else
            btnForceCheckin.Enabled = False
        End If
    End Sub

    Private Sub btnClearMessages_Click(sender As Object, e As EventArgs) Handles btnClearMessages.Click
        'reset messages text
        txtMesg.Text = ""
    End Sub

    Private Sub btnUpdateLogSettings_Click(sender As Object, e As EventArgs) Handles btnUpdateLogSettings.Click
        SetLogSettings()
    End Sub

    Private Sub btnReadLogSettings_Click(sender As Object, e As EventArgs) Handles btnReadLogSettings.Click
        LoadLogSettings()
    End Sub

#Region " ListViewItemComparer class "

    ''' <summary> This class is an implementation of the 'IComparer' interface. </summary>
    Public Class ListViewItemComparer
        Implements IComparer
        ''' <summary>
        ''' Sub-item index to compare; 0 is the item text, the computer name.
        ''' </summary>
        Private col As Integer

        Public Sub New()
            col = 0
        End Sub

        Public Sub New(ByVal column As Integer)
            col = column
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Culture-sensitive comparison of the two rows' texts in that column.
            Return [String].Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Matches the signature of Dns.GetHostEntry(String) so GetReverseDNS can run it asynchronously
    ''' with BeginInvoke.
    ''' </summary>
    Private Delegate Function GetHostEntryHandler(ByVal ip As String) As _
  IPHostEntry
End Class
