' Windows Forms under Mono is driven from one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class frmCASCADeLmAdministratorTests

    ''' <summary>
    ''' Searches nested containers too; Single throws unless exactly one control has that name.
    ''' </summary>
    Friend Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single, T)
    End Function

    ''' <summary>
    ''' Opens the window as the program does, with the server address given, "" for none.
    ''' </summary>
    Friend Shared Function OpenForm(Optional address As String = "", Optional port As String = "") As frmCASCADeLmAdministrator
        ' The settings are written before the form is constructed, so the new window opens with
        ' this address and port.
        SettingsCASCADeLM.Default.TcpAddress = address
        SettingsCASCADeLM.Default.PortAddress = port
        Dim form As New frmCASCADeLmAdministrator
        form.Show()
        ' Pumps pending messages so that loading and layout finish before the test asserts.
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub OpensOnTheLastTabLaidOutWithItsLicenseStatusAndComputerID()
        ' Set before opening; the window is expected to open on this tab.
        Global.CASCADeLmAdministrator.My.MySettings.Default.TabLastPage = 2
        Using form As frmCASCADeLmAdministrator = OpenForm()
            Assert.Equal("CASCAD-e License Manager Administration", form.Text)
            Assert.Equal(2, form.TabControl1.SelectedIndex)
            Assert.Equal({"Monitor Users", "License Status", "Log Settings"},
                         form.TabControl1.TabPages.Cast(Of TabPage).Select(Function(page) page.Text))
            ' Checks the layout: a wide tab control with the message box placed below it.
            Assert.True(form.TabControl1.Width > 800 AndAlso form.txtMesg.Parent.Top >= form.TabControl1.Bottom)
            Assert.Equal("No license installed", Find(Of TextBox)(form, "licenseStatusText").Text)
            Assert.Equal(New AuthenticatedLicenseProvider().GetComputerID(), Find(Of TextBox)(form, "computerText").Text)
            Assert.Equal("0", form.txtConcurrentUsers.Text)
            Assert.StartsWith("CASCAD-e License Manager Administration shows", Find(Of Label)(form, "messageLabel").Text)
        End Using
    End Sub

    <Fact>
    Public Sub ClearMessagesEmptiesTheMessagesAndCloseClosesTheWindow()
        ' No Using block, because Close on a shown form disposes it, which the last assertion
        ' checks.
        Dim form As frmCASCADeLmAdministrator = OpenForm()
        form.txtMesg.Text = "a message"
        form.btnClearMessages.PerformClick()
        Assert.Equal("", form.txtMesg.Text)
        Find(Of Button)(form, "btnClose").PerformClick()
        Application.DoEvents()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub ShowDialogOverloadsReturnTheLicenseReadFromTheirFile()
        Using form As New frmCASCADeLmAdministrator
            ' A Nothing type or license throws before any dialog is shown.
            Assert.Throws(Of ArgumentNullException)(Function() form.ShowDialog("Product B", CType(Nothing, Type), Nothing))
            Assert.Throws(Of ArgumentNullException)(Function() form.ShowDialog(CStr(Nothing), CType(Nothing, AuthenticatedLicense)))

            ' The dialog is modal, so this timer closes it after 200 ms to let ShowDialog return
            ' instead of blocking the test.
            Dim closer As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler closer.Tick, Sub() form.Close()
            Dim installed As New AuthenticatedLicense("key", 1, "3", "id")
            ' With no readable license file the result is Nothing, but the file name and product
            ' are still kept on the form.
            Assert.Null(form.ShowDialog("Product B", "missing.lic", installed))
            Assert.Equal("missing.lic", form.LicenseFile)
            Assert.Equal("Product B", form.ProductName)
            Assert.Null(form.ShowDialog("Product C", GetType(String), installed))
            Assert.Equal(GetType(String), form.TypeToLicense)
        End Using
    End Sub

End Class
