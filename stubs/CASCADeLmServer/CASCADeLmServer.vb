' A stand-in for the CASCAD-e LM server, which can't be had here: it answers the administration
' window's requests over TCP on 127.0.0.1 only, keeping its users, max lease days and log settings
' in memory. It grants no licence.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class CASCADeLmServer
    ' Each user's seven fields, in the order the window's LoadUsers reads them.
    Private ReadOnly mUsers As New List(Of String())
    Private mMaxLeaseDays As Integer
    Private mLogSettings As Integer
    Private ReadOnly mListener As TcpListener

    ''' <summary>
    ''' Listens on the port (0 takes a free one). The users file holds one user a line, its seven
    ''' fields separated by ##; without the file there are no users.
    ''' </summary>
    Public Sub New(pPort As Integer, Optional pUsersFile As String = "")
        If pUsersFile <> "" AndAlso File.Exists(pUsersFile) Then
            For Each sLine As String In File.ReadAllLines(pUsersFile)
                If sLine.Trim <> "" Then mUsers.Add(Split(sLine.Trim, "##"))
            Next
        End If
        mListener = New TcpListener(IPAddress.Loopback, pPort)
        mListener.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(mListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>
    ''' Answers one request a connection, one connection at a time, for ever.
    ''' </summary>
    Public Sub Serve()
        Do
            Using client As TcpClient = mListener.AcceptTcpClient()
                Try
                    Dim stream As NetworkStream = client.GetStream()
                    Dim request As New StringBuilder
                    Dim buffer(1023) As Byte
                    Do
                        Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
                        If count = 0 Then Exit Do
                        request.Append(Encoding.ASCII.GetString(buffer, 0, count))
                    Loop Until request.ToString.EndsWith("<EOF>")
                    Dim reply As Byte() = Encoding.ASCII.GetBytes(Me.Reply(request.ToString))
                    stream.Write(reply, 0, reply.Length)
                Catch ex As IOException
                    ' A client that went away gets no reply.
                End Try
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' The reply to one request: COMMAND##machine##user[##parameter]##&lt;EOF&gt;.
    ''' </summary>
    Public Function Reply(pRequest As String) As String
        Dim sParts() As String = Split(pRequest, "##")
        Dim sMachine As String = If(sParts.Length > 1, sParts(1), "")
        Dim sUser As String = If(sParts.Length > 2, sParts(2), "")
        Dim sParameter As String = If(sParts.Length > 4, sParts(3), "")
        Dim iValue As Integer
        SyncLock mUsers
            Select Case sParts(0)
                Case "GETCURRENTUSERS"
                    If mUsers.Count = 0 Then Return "No Users"
                    Return String.Join("##", mUsers.Select(Function(u) String.Join("##", u) & "##<EOF>"))
                Case "CHECKINFORCEREQUEST"
                    Dim user As String() = mUsers.FirstOrDefault(Function(u) u(0) = sMachine AndAlso u(1) = sUser)
                    If user Is Nothing Then Return "No licence is checked out by " & sUser & " on " & sMachine
                    mUsers.Remove(user)
                    Return "Licence of " & sUser & " on " & sMachine & " checked in"
                Case "GETMAXLEASEDAYS"
                    Return mMaxLeaseDays.ToString
                Case "UPDATEMAXLEASEDAYS"
                    If Not Integer.TryParse(sParameter, iValue) Then Return "LeaseMaxUpdateFailed"
                    mMaxLeaseDays = iValue
                    Return mMaxLeaseDays.ToString
                Case "GETLOGSETTINGS"
                    Return mLogSettings.ToString
                Case "SETLOGSETTINGS"
                    If Integer.TryParse(sParameter, iValue) Then mLogSettings = iValue
                    Return mLogSettings.ToString
                Case Else
                    Return "Unknown command: " & sParts(0)
            End Select
        End SyncLock
    End Function

    ''' <summary>
    ''' CASCADeLmServer.exe PORT [USERSFILE]
    ''' </summary>
    Public Shared Sub Main(args As String())
        Dim server As New CASCADeLmServer(CInt(args(0)), If(args.Length > 1, args(1), ""))
        Console.WriteLine("CASCAD-e LM server stand-in listening on 127.0.0.1:" & server.Port)
        server.Serve()
    End Sub
End Class
