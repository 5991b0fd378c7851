''' <summary>
''' An EncryptedLicense that also carries the computer ID it was authenticated for.
''' </summary>
Friend Class AuthenticatedLicense
    Inherits EncryptedLicense
    Private _computerID As String

    Public Sub New(ByVal key As String, ByVal serialNo As Integer, ByVal productInfo As String, ByVal computerID As String)
        MyBase.New(key, serialNo, productInfo)
        Me._computerID = computerID
    End Sub

    Public ReadOnly Property ComputerID() As String
        Get
            Return _computerID
        End Get
    End Property

End Class
