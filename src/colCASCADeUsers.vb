' Keeps CASCADe user records keyed and sorted by computer name, with a live list view of the
' values used for index access, ordered traversal and the save loop. Save writes a user count, a
' max ID and then each user's own record to a BinaryWriter, and Load reads that same layout back,
' adding each user through Add so a computer name already present is replaced.
' SaveCASCADeUsersToFile wraps Save around a newly created file. Next and previous lookups wrap
' around the sorted order, and the users can also be rendered as a delimited string or as XML.
Option Strict On
Option Explicit On
Imports System.IO

Public Class colCASCADeUsers

#Region "Class and Module Variables"
    ''' <summary>
    ''' Keyed by ComputerName, so there is at most one user per computer, held in the order of the
    ''' default string comparer.
    ''' </summary>
    Private mCASCADeUsers   As SortedList(Of String, cCASCADeUser)
    ''' <summary>
    ''' Values view of the sorted list, not a copy, so it always reflects adds and removes in key
    ''' order.
    ''' </summary>
    Private mCASCADeUserList As IList(Of cCASCADeUser)
    ''' <summary>
    ''' Written and read with the user records, but only when there is at least one user.
    ''' </summary>
    Private mMaxID As Long
#End Region

    Sub New()
        mCASCADeUsers = New SortedList(Of String, cCASCADeUser)
        mCASCADeUserList = mCASCADeUsers.Values
    End Sub

#Region "CASCADe User Collection Methods"
    '*  Save all CASCADe User objects for Propagation to another computer
    Public Function Save(ByVal pBF As BinaryWriter) As Boolean
        Try
            ' A non-empty stream is an Int32 count, an Int64 max ID, then each user record; an
            ' empty one is only an Int32 zero, which is what Load expects.
            If (mCASCADeUsers.Count > 0) Then
                pBF.Write(mCASCADeUsers.Count)
                pBF.Write(mMaxID)
                For Each CASCADeUser As cCASCADeUser In mCASCADeUserList
                    ' Stops at the first user that fails, leaving a partial stream and returning
                    ' False.
                    If Not CASCADeUser.Save(pBF) Then Return False
                Next
            Else
                pBF.Write(0)
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    '*  Load (update) all CASCADe User objects from Stream
    Public Function Load(ByVal pBF As BinaryReader) As Boolean
        Try
            ' The count is read first, so a stream of zero users stops here without reading a max
            ' ID.
            Dim dwUserCount As Integer = pBF.ReadInt32()

            If (dwUserCount > 0) Then
                mMaxID = pBF.ReadInt64()
                ' Existing users are not cleared first: loaded users with a matching computer name
                ' replace them, and all others stay.
                For dwIndex As Integer = 1 To dwUserCount
                    Dim User As New cCASCADeUser
                    If User.Load(pBF) Then
                        Add(User)
                    Else
                        ' A user that fails to load aborts the rest, but users already added stay
                        ' in the collection.
                        Return False
                    End If
                Next
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    '*  Save all CASCADe User objects to a file 
    Public Function SaveCASCADeUsersToFile(Optional ByVal pFileName As String = "") As String
        Dim fs As FileStream = Nothing
        Try
            Dim FName As String
            If pFileName = "" Then
                ' A bare name, so the file is created in the current working directory.
                FName = "CASCADeUsers.crf"
            Else
                FName = pFileName
            End If
            fs = File.Create(FName)
            Dim rf As New BinaryWriter(fs)
            ' If Save fails, the file is closed before deleting it, because an open file cannot be
            ' deleted.
            If Not Save(rf) Then
                fs.Close()
                File.Delete(FName)
                Return ""
            End If
            fs.Close()
            ' Returns the file name written, or an empty string if an exception occurred. A failed
            ' save deletes the part-written file and returns an empty string too.
            Return FName

        Catch ex As Exception
            If fs IsNot Nothing Then fs.Close()
        End Try
        Return ""

    End Function

    '*  Reset the CASCADe Users Collection object
    Public Sub Clear()
        If mCASCADeUsers.Count > 0 Then
            mCASCADeUsers.Clear()
        End If
    End Sub

    '*  Add a new cCASCADeUser object
    Public Function Add(ByRef Value As cCASCADeUser) As Boolean
        With Value
            ' A user without a computer name has no key and is refused.
            If .ComputerName = "" Then Return False
            Try
                ' Replaces an existing entry, since SortedList.Add throws on a duplicate key; the
                ' entry removed is the one stored under the same name, not necessarily this
                ' object.
                If mCASCADeUsers.ContainsKey(.ComputerName) Then
                    Remove(Value)
                End If
                mCASCADeUsers.Add(.ComputerName, Value)
                Return True

            Catch ex As Exception
                Return False
            End Try
        End With
    End Function

    Public Function Contains(pComputerName As String) As Boolean
        If mCASCADeUsers.ContainsKey(pComputerName) Then
            Return True
        Else
            Return False
        End If
    End Function
    '* Retrieve the number of cCASCADeUser objects
    Public ReadOnly Property Count As Integer
        Get
            Return mCASCADeUsers.Count
        End Get
    End Property

    '*  Remove a cCASCADeUser object
    Public Sub Remove(ByVal Value As cCASCADeUser)
        Try
            With Value
                If mCASCADeUsers.ContainsKey(Value.ComputerName) Then
                    mCASCADeUsers.Remove(Value.ComputerName)
                End If
            End With

        Catch ex As Exception
        End Try
    End Sub

    '*  Get a cCASCADeUser Object with Zero Index value
    Default Public Readonly Property ItemWithZeroIndexOf(ByVal pZeroIndex As Integer) As cCASCADeUser
        Get
            Try
                ' An index outside 0 to Count-1 throws inside List.Item and yields Nothing
                ' instead.
                Return mCASCADeUserList.Item(pZeroIndex)

            Catch Ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    '* Retrieve cCASCADeUser object using computer name
    Public ReadOnly Property Item(ByVal pKey As String) As cCASCADeUser
        Get
            Dim ThisCASCADeUser As cCASCADeUser = Nothing
            ' Returns Nothing for an unknown key rather than throwing, as the plain indexer would.
            If mCASCADeUsers.TryGetValue(pKey, ThisCASCADeUser) Then
                Return ThisCASCADeUser
            Else
                Return Nothing
            End If
        End Get
    End Property

    '*  Retrieve cCASCADeUser object using a User Name, value could be returned
    Public Function ItemWithCASCADeUserName(ByVal pUserName As String) As cCASCADeUser
        ' Linear scan in computer-name order; if several computers share a user name, the first in
        ' that order wins.
        For Each CASCADeUser As cCASCADeUser In mCASCADeUserList
            If CASCADeUser.UserName = pUserName Then
                Return CASCADeUser
            End If
        Next
        Return Nothing
    End Function

    '*  Present the contents of the collection object to a string
    Public Overrides Function ToString() As String
        ' Starting from Nothing still works, because string concatenation treats Nothing as empty,
        ' so an empty collection gives just "<EOF>".
        Dim Result As String = Nothing
        For Each CASCADeUser As cCASCADeUser In mCASCADeUserList
            With CASCADeUser
                ' Each user adds seven fields, each followed by "##"; for example, one user gives
                ' "PC1##bob##...##<lease expiry>##<EOF>".
                Result += .ComputerName & "##" & .UserName & "##" & .CheckOutDate & "##" & _
                    .LastCheck & "##" & .CheckInStatus & "##" & .LeaseLicense.ToString & "##" & _
                    .LeaseExpireDate & "##"
            End With
        Next
        Result += "<EOF>"
        Return Result
    End Function

    '* Get the Zero Index of a cCASCADeUser Object
    Public ReadOnly Property ZeroIndexOfItem(ByVal pCASCADeUser As cCASCADeUser) As Int64
        Get
            Try
                ' IndexOfKey gives -1 for a name not present; a null user throws and is also
                ' turned into -1.
                Return mCASCADeUsers.IndexOfKey(pCASCADeUser.ComputerName)

            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property

    '*  Get Reference to the Next cCASCADeUser Object
    Public ReadOnly Property NextCASCADeUser(ByVal pCASCADeUser As cCASCADeUser) As cCASCADeUser
        Get
            If mCASCADeUsers.Count = 0 Then Return Nothing
            Dim idx As Int64 = ZeroIndexOfItem(pCASCADeUser)
            ' With three users, index 2 is not below 2, so the first user is returned; an unknown
            ' user (-1) gives index 0, also the first.
            If idx < (mCASCADeUsers.Count - 1) Then
                Return Me(CInt(idx + 1))

            Else : Return FirstCASCADeUser
            End If
        End Get
    End Property

    '*  Get Reference to the Previous CASCADeUser Object
    Public ReadOnly Property PrevCASCADeUser(ByVal pCASCADeUser As cCASCADeUser) As cCASCADeUser
        Get
            If mCASCADeUsers.Count = 0 Then Return Nothing
            Dim idx As Int64 = ZeroIndexOfItem(pCASCADeUser)
            ' Index 0 and an unknown user (-1) both wrap to the last user.
            If idx > 0 Then
                Return Me(CInt(idx - 1))

            Else : Return LastCASCADeUser
            End If
        End Get
    End Property

    '*  Gets reference to the First cCASCADeUser Object
    Public ReadOnly Property FirstCASCADeUser() As cCASCADeUser
        Get
            If mCASCADeUsers.Count = 0 Then
                Return Nothing
            End If
            Return mCASCADeUserList.Item(0)
        End Get
    End Property

    '*  Get Reference to the Last CASCADeUser object
    Public ReadOnly Property LastCASCADeUser() As cCASCADeUser
        Get
            If mCASCADeUsers.Count = 0 Then
                Return Nothing
            End If
            Return mCASCADeUserList.Item(mCASCADeUsers.Count - 1)
        End Get
    End Property

    Public ReadOnly Property CASCADeUserList() As IList(Of cCASCADeUser)
        Get
            Return mCASCADeUserList
        End Get
    End Property

    Public Function ConvertUsersToXML(CASCADeUserlist As IList(Of cCASCADeUser)) As String
        ' Built from the list passed in, not from this collection; each user becomes a Computer
        ' element named by ComputerName, and LastCheck and CheckInStatus are left out.
        Dim UserList = _
                <Users>
                    <%= From u As cCASCADeUser In CASCADeUserlist _
                        Select _
                        <Computer Name=<%= u.ComputerName %>>
                            <UserName><%= u.UserName %></UserName>
                            <CheckOutDate><%= u.CheckOutDate.ToString %></CheckOutDate>
                            <LeaseLicense><%= u.LeaseLicense.ToString %></LeaseLicense>
                            <LeaseExpireDate><%= u.LeaseExpireDate.ToString %></LeaseExpireDate>
                        </Computer> %>
                </Users>
        Return UserList.ToString
    End Function


    Private Sub WriteLogEvent(ByVal pszMessage As String, ByVal dwID As Long, _
        ByVal iType As EventLogEntryType, ByVal pszSource As String)
        Try
            ' Writes to the Application log under the given source; any failure, such as a source
            ' the process cannot use, goes only to debug output.
            Dim ELog As New EventLog("Application")
            ELog.Source = pszSource
            ' Event category 0, with the ID and entry type taken from the caller.
            Dim ev As New EventInstance(dwID, 0, iType)
            ' Declares two insertion strings, of which only the first is filled with the message.
            Dim pvalues(1) As String
            pvalues(0) = pszMessage

            ELog.WriteEvent(ev, pvalues)
            ELog.Dispose()

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region

End Class
