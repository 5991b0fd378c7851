Imports StandIn = CASCADeLmServer.CASCADeLmServer

''' <summary>
''' The jobs that talk to a CASCAD-e LM server, each through the window against the stand-in.
''' </summary>
Public Class ServerJobsTests

    ''' <summary>
    ''' Each line has the seven fields in the order the server keeps them. PC-CHARLIE has no last
    ''' check, and it and PC-ALPHA have no lease expiry, which exercises the window's "None" and
    ''' "N/A" cells.
    ''' </summary>
    Private Const USERS As String =
        "PC-ALPHA##zoe##2026-12-01 09:30##2026-12-14 08:00##Checked Out##False##" & vbLf &
        "PC-BRAVO##adam##2026-12-02 10:15##2026-12-14 08:05##Leased##True##2026-12-20 17:00" & vbLf &
        "PC-CHARLIE##mia##2026-12-03 11:45####Checked Out##False##"

    ''' <summary>
    ''' Starts a stand-in on a free loopback port, with the given users or none.
    ''' </summary>
    Private Shared Function StartServer(Optional users As String = Nothing) As StandIn
        ' An empty file name makes the server start with no users.
        Dim usersFile As String = ""
        If users IsNot Nothing Then
            usersFile = Path.GetTempFileName()
            File.WriteAllText(usersFile, users)
        End If
        ' Port 0 lets the system pick a free port, which Port then reports.
        Dim server As New StandIn(0, usersFile)
        ' Serve never returns, so it runs on a background thread that does not keep the test
        ' process alive.
        Dim serving As New Threading.Thread(AddressOf server.Serve) With {.IsBackground = True}
        serving.Start()
        Return server
    End Function

    Private Shared Function OpenForm(server As StandIn) As frmCASCADeLmAdministrator
        Return frmCASCADeLmAdministratorTests.OpenForm("127.0.0.1", server.Port.ToString)
    End Function

    ''' <summary>
    ''' A loopback port that nothing listens on.
    ''' </summary>
    Private Shared Function ClosedPort() As String
        ' The listener binds a free port and then stops, so nothing is listening there afterwards.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        ClosedPort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port.ToString
        listener.Stop()
    End Function

    Private Shared Function Ask(server As StandIn, command As String, Optional parameter As String = "") As String
        ' The request is built as COMMAND##test##test##12##<EOF> with a parameter, giving five
        ' parts, and Reply takes the fourth as the parameter. Without a parameter there are four
        ' parts, and the parameter is empty. The reply is produced in process, not over TCP.
        Return server.Reply(command & "##test##test##" & If(parameter = "", "", parameter & "##") & "<EOF>")
    End Function

    ''' <summary>
    ''' Clicks a button as the user does, on its own tab.
    ''' </summary>
    Private Shared Sub Click(form As frmCASCADeLmAdministrator, button As Button)
        ' PerformClick does nothing unless the button can be selected, which needs its tab to be
        ' shown. So the loop walks up to the TabPage and selects it first.
        Dim page As Control = button
        Do Until TypeOf page Is TabPage
            page = page.Parent
        Loop
        form.TabControl1.SelectedTab = CType(page, TabPage)
        button.PerformClick()
    End Sub

    Private Shared Function Rows(form As frmCASCADeLmAdministrator, column As Integer) As String()
        Return form.lvwUsers.Items.Cast(Of ListViewItem).Select(Function(item) item.SubItems(column).Text).ToArray
    End Function

    <Fact>
    Public Sub UpdateAddressSavesItAndLoadsTheUsersAndMaxLeaseDaysAndTheNextStartListsThem()
        Dim server As StandIn = StartServer(USERS)
        ' The value is set before the window connects, so the window can show it only by reading
        ' it from the server.
        Ask(server, "UPDATEMAXLEASEDAYS", "12")
        Using form As frmCASCADeLmAdministrator = frmCASCADeLmAdministratorTests.OpenForm()
            Assert.Empty(form.lvwUsers.Items)
            form.txtTcpAddress.Text = "127.0.0.1"
            form.txtTcpPort.Text = server.Port.ToString
            ' This single click must save the address and also load both the users and the max
            ' lease days.
            Click(form, form.btnUpdateAddress)
            Assert.Equal({"PC-ALPHA", "PC-BRAVO", "PC-CHARLIE"}, Rows(form, 0))
            Assert.Equal(12D, form.nudMaxLeaseDays.Value)
        End Using

        ' Reload rereads the saved settings, so the new window below finds the server through the
        ' saved port alone.
        SettingsCASCADeLM.Default.Reload()
        Assert.Equal(server.Port.ToString, SettingsCASCADeLM.Default.PortAddress)
        Using form As New frmCASCADeLmAdministrator
            Assert.Equal(3, form.lvwUsers.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshUsersListsEachUserInSevenColumnsAndNoUsersEmptiesTheList()
        Dim server As StandIn = StartServer(USERS)
        Using form As frmCASCADeLmAdministrator = OpenForm(server)
            ' One user is checked in behind the window's back, so only a refresh can show the two
            ' remaining users.
            server.Reply("CHECKINFORCEREQUEST##PC-ALPHA##zoe##<EOF>")
            Click(form, form.btnRefreshUsers)
            Assert.Equal(7, form.lvwUsers.Columns.Count)
            ' The window's columns put the status last, although it is fifth in the server's
            ' fields.
            Assert.Equal({"PC-BRAVO", "adam", CDate("2026-12-02 10:15").ToString, CDate("2026-12-14 08:05").ToString,
                          "Yes", CDate("2026-12-20 17:00").ToString, "Leased"},
                         form.lvwUsers.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(cell) cell.Text))
            ' An empty last check shows as "None", False as "No", and a missing expiry as "N/A".
            Assert.Equal({"PC-CHARLIE", "mia", CDate("2026-12-03 11:45").ToString, "None", "No", "N/A", "Checked Out"},
                         form.lvwUsers.Items(1).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(cell) cell.Text))

            ' A server that can't be reached leaves the list as it was.
            form.txtTcpPort.Text = ClosedPort()
            Click(form, form.btnRefreshUsers)
            Assert.Equal({"PC-BRAVO", "PC-CHARLIE"}, Rows(form, 0))

            ' A reply of many users, longer than one read, lists them all.
            form.txtTcpPort.Text = StartServer(String.Join(vbLf, Enumerable.Range(10, 40).Select(
                Function(i) "PC-" & i & "##user" & i & "##2026-12-01 09:30##2026-12-14 08:00##Checked Out##False##"))).Port.ToString
            Click(form, form.btnRefreshUsers)
            Assert.Equal(40, form.lvwUsers.Items.Count)

            ' A server with no users replies "No Users", which must empty the list.
            form.txtTcpPort.Text = StartServer().Port.ToString
            Click(form, form.btnRefreshUsers)
            Assert.Empty(form.lvwUsers.Items)
        End Using
    End Sub

    ''' <summary>
    ''' Answers the next message box with the given button.
    ''' </summary>
    Private Shared Sub AnswerMessageBox(form As Form, answer As DialogResult)
        ' The timer ticks on the window's thread, even while a modal box waits. Every 100 ms it
        ' gives each open form other than the window the answer, and setting DialogResult closes
        ' it. This must be set up before the click, because the click blocks until the box closes.
        Dim answering As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler answering.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(open) open IsNot form).ToList
                    answering.Enabled = False
                    box.DialogResult = answer
                Next
            End Sub
    End Sub

    <Fact>
    Public Sub ForceCheckinChecksInTheTickedUsersOnceConfirmedAndReloadsTheList()
        Dim server As StandIn = StartServer(USERS)
        Using form As frmCASCADeLmAdministrator = OpenForm(server)
            ' Items 0 and 2 are PC-ALPHA and PC-CHARLIE, in the order the users file lists them.
            form.lvwUsers.Items(0).Checked = True
            form.lvwUsers.Items(2).Checked = True
            AnswerMessageBox(form, DialogResult.No)
            Click(form, form.btnForceCheckin)
            ' Each user in the reply ends with <EOF>, so the number of Split pieces minus one is
            ' the user count, here still 3 after No.
            Assert.Equal(3, Split(Ask(server, "GETCURRENTUSERS"), "<EOF>").Length - 1)

            AnswerMessageBox(form, DialogResult.Yes)
            Click(form, form.btnForceCheckin)
            Assert.StartsWith("PC-BRAVO##adam##", Ask(server, "GETCURRENTUSERS"))
            Assert.Equal({"PC-BRAVO"}, Rows(form, 0))
            Assert.Contains("Licence of zoe on PC-ALPHA checked in", form.txtMesg.Text)
            Assert.Contains("Licence of mia on PC-CHARLIE checked in", form.txtMesg.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MaxLeaseDaysAreReadClampedToTheBoxAndUpdateSendsTheBoxValue()
        Dim server As StandIn = StartServer(USERS)
        Ask(server, "UPDATEMAXLEASEDAYS", "45")
        Using form As frmCASCADeLmAdministrator = OpenForm(server)
            ' The server holds 45, and the box shows 30, its highest allowed value. The -3 below
            ' shows as 0, its lowest.
            Assert.Equal(30D, form.nudMaxLeaseDays.Value)
            Ask(server, "UPDATEMAXLEASEDAYS", "-3")
            Click(form, form.btnUpdateAddress)
            Assert.Equal(0D, form.nudMaxLeaseDays.Value)

            form.nudMaxLeaseDays.Value = 7
            Click(form, form.btnUpdateMaxLeaseDays)
            Assert.Equal("7", Ask(server, "GETMAXLEASEDAYS"))
            Assert.Contains("Max Lease Days Update Successful", form.txtMesg.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ReadTicksTheLogBoxesFromTheServerAndUpdateSendsTheTickedBoxes()
        Dim server As StandIn = StartServer(USERS)
        ' 201 is binary 11001001, so bits 0, 3, 6 and 7 are set. Each box stands for one bit, in
        ' the order of the array below.
        Ask(server, "SETLOGSETTINGS", "201")
        Using form As frmCASCADeLmAdministrator = OpenForm(server)
            Click(form, form.btnReadLogSettings)
            Dim boxes As CheckBox() = {form.chkLogCommMessages, form.chkLogErrorMessages, form.chkLogServiceMessages,
                form.chkLogFileMessages, form.chkLogCheckInOutMessages, form.chkLogLeaseInOutMessages,
                form.chkLogTimeOutMessages, form.chkLogStatusMessages}
            Assert.Equal({True, False, False, True, False, False, True, True}, boxes.Select(Function(box) box.Checked))

            For Each box As CheckBox In boxes
                box.Checked = (box Is form.chkLogErrorMessages OrElse box Is form.chkLogCheckInOutMessages)
            Next
            Click(form, form.btnUpdateLogSettings)
            ' Error messages are bit 1 (2) and check-in/out messages are bit 4 (16), so together
            ' they give 18.
            Assert.Equal("18", Ask(server, "GETLOGSETTINGS"))
            Assert.DoesNotContain("Error", form.txtMesg.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AClickOnAColumnHeaderSortsTheUsersByThatColumn()
        Using form As frmCASCADeLmAdministrator = OpenForm(StartServer(USERS))
            ' OnColumnClick is protected, so it is invoked by reflection, which raises ColumnClick
            ' for column 1, the user names.
            GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(form.lvwUsers, {New ColumnClickEventArgs(1)})
            Assert.Equal({"adam", "mia", "zoe"}, Rows(form, 1))
        End Using
    End Sub

    <Fact>
    Public Sub WithNoServerTheErrorsAreReportedAndTheWindowGoesOnWorking()
        ' Opening the window already tries the closed port, so the error is reported before any
        ' click.
        Using form As frmCASCADeLmAdministrator = frmCASCADeLmAdministratorTests.OpenForm("127.0.0.1", ClosedPort())
            Assert.Contains("Error Sending Message", form.txtMesg.Text)
            form.btnClearMessages.PerformClick()
            Click(form, form.btnUpdateMaxLeaseDays)
            Assert.Contains("Error Updating Max Lease Days", form.txtMesg.Text)
            Click(form, form.btnReadLogSettings)
            Assert.Contains("Error Reading Log Settings", form.txtMesg.Text)
            Click(form, form.btnRefreshUsers)
            ' The list stays empty, since no users were ever loaded.
            Assert.Empty(form.lvwUsers.Items)
            Assert.False(form.IsDisposed)
        End Using
    End Sub

End Class
