''' <summary>
''' Tests the user collection: it is saved to and loaded back from a stream and a temporary file,
''' users are added by computer name, the collection is walked in computer-name order, and it is
''' exported as text and XML. Each test builds its collection from ThreeUsers and compares the
''' reloaded or exported result with the original.
''' </summary>
Public Class colCASCADeUsersTests

    ''' <summary>
    ''' Gives every user the same fixed dates, status and lease values, so users differ only by
    ''' computer and user name and their exported text can be compared exactly.
    ''' </summary>
    Private Shared Function NewUser(computer As String, user As String) As cCASCADeUser
        Return New cCASCADeUser With {.ComputerName = computer, .UserName = user,
            .CheckOutDate = New Date(2026, 12, 1, 9, 30, 0), .LastCheck = New Date(2026, 12, 2),
            .CheckInStatus = "Checked Out", .LeaseLicense = True, .LeaseExpireDate = New Date(2026, 12, 20)}
    End Function

    ''' <summary>
    ''' Adds the users out of order (PC2, PC1, PC3), so the ordering tests show that the collection
    ''' sorts by computer name rather than keeping insertion order.
    ''' </summary>
    Private Shared Function ThreeUsers() As colCASCADeUsers
        Dim users As New colCASCADeUsers
        users.Add(NewUser("PC2", "bob"))
        users.Add(NewUser("PC1", "alice"))
        users.Add(NewUser("PC3", "carol"))
        Return users
    End Function

    <Fact>
    Public Sub SaveAndLoadCarryEveryUserThroughAStreamAndAFile()
        Dim users As colCASCADeUsers = ThreeUsers()
        Dim stream As New MemoryStream
        Assert.True(users.Save(New BinaryWriter(stream)))
        ' Rewinds the stream, because Load reads from the current position and would otherwise
        ' start at the end of what Save wrote.
        stream.Position = 0
        Dim loaded As New colCASCADeUsers
        Assert.True(loaded.Load(New BinaryReader(stream)))
        ' Comparing ToString checks every field of every user in one assertion.
        Assert.Equal(users.ToString, loaded.ToString)
        Assert.True(loaded.Item("PC2").LeaseLicense)

        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".crf")
        Assert.Equal(file, users.SaveCASCADeUsersToFile(file))
        Dim fromFile As New colCASCADeUsers
        Using reader As New BinaryReader(System.IO.File.OpenRead(file))
            Assert.True(fromFile.Load(reader))
        End Using
        Assert.Equal(users.ToString, fromFile.ToString)
        System.IO.File.Delete(file)

        ' A user that fails to save fails the file, and no part-written file is left.
        users.Add(New cCASCADeUser With {.ComputerName = "PC4", .UserName = Nothing})
        ' A Nothing user name makes the save fail; the method then returns "" instead of the path.
        Assert.Equal("", users.SaveCASCADeUsersToFile(file))
        Assert.False(System.IO.File.Exists(file))

        ' An empty collection writes a zero count, and a truncated stream fails to load.
        stream = New MemoryStream
        Assert.True(New colCASCADeUsers().Save(New BinaryWriter(stream)))
        ' Four bytes is a single Int32 count of zero with no user records after it.
        Assert.Equal(4, stream.Length)
        ' BinaryReader reads these little-endian bytes as a count of 1, but no user record
        ' follows, so Load must report failure rather than throw.
        Dim truncated As New MemoryStream(New Byte() {1, 0, 0, 0})
        Assert.False(New colCASCADeUsers().Load(New BinaryReader(truncated)))
    End Sub

    <Fact>
    Public Sub AddReplacesTheUserOfTheSameComputerAndRejectsAnEmptyName()
        Dim users As colCASCADeUsers = ThreeUsers()
        ' Adding another user for PC1 returns True and replaces alice, so the count stays at 3.
        Assert.True(users.Add(NewUser("PC1", "dave")))
        Assert.Equal(3, users.Count)
        Assert.Equal("dave", users.Item("PC1").UserName)
        Assert.Equal("PC1", users.ItemWithCASCADeUserName("dave").ComputerName)
        ' An empty computer name is refused and nothing is added.
        Assert.False(users.Add(NewUser("", "eve")))
        Assert.Equal(3, users.Count)
    End Sub

    <Fact>
    Public Sub NextAndPrevWrapAroundInComputerNameOrder()
        Dim users As colCASCADeUsers = ThreeUsers()
        Assert.Equal("PC1", users.FirstCASCADeUser.ComputerName)
        Assert.Equal("PC2", users.NextCASCADeUser(users.Item("PC1")).ComputerName)
        ' Stepping past the last name, PC3, wraps around to the first, PC1.
        Assert.Equal("PC1", users.NextCASCADeUser(users.Item("PC3")).ComputerName)
        Assert.Equal("PC3", users.PrevCASCADeUser(users.Item("PC1")).ComputerName)
        ' PC9 is not in the collection; the step still returns the first user rather than Nothing.
        Assert.Equal("PC1", users.NextCASCADeUser(NewUser("PC9", "x")).ComputerName)
        ' Only an empty collection gives Nothing.
        Assert.Null(New colCASCADeUsers().NextCASCADeUser(users.Item("PC1")))
    End Sub

    <Fact>
    Public Sub ToStringAndConvertUsersToXMLExportTheUsers()
        Dim users As New colCASCADeUsers
        Assert.Equal("<EOF>", users.ToString)
        Dim user As cCASCADeUser = NewUser("PC1", "alice")
        users.Add(user)
        ' Fields are joined with "##" in a fixed order. Dates use the default Date-to-String
        ' conversion, and "<EOF>" ends the list even when it is empty.
        Assert.Equal("PC1##alice##" & user.CheckOutDate & "##" & user.LastCheck & "##Checked Out##True##" &
                     user.LeaseExpireDate & "##<EOF>", users.ToString)

        Dim xml As XElement = XElement.Parse(users.ConvertUsersToXML(users.CASCADeUserList))
        Dim computer As XElement = xml.<Computer>.Single
        Assert.Equal("PC1", computer.@Name)
        Assert.Equal("alice", computer.<UserName>.Value)
        Assert.Equal("True", computer.<LeaseLicense>.Value)
        ' The XML export leaves out LastCheck.
        Assert.Empty(computer.<LastCheck>)
    End Sub

End Class
