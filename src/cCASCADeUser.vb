Option Strict On
Option Explicit On
Imports System.IO

''' <summary>
''' One user holding a CASCAD-e LM licence, keyed in colCASCADeUsers by ComputerName.
''' </summary>
Public Class cCASCADeUser

#Region "CASCADe User Properties"
    Public Property ComputerName As String = ""
    Public Property UserName As String = ""
    Public Property CheckOutDate As Date
    Public Property LastCheck As Date
    Public Property CheckInStatus As String = ""
    Public Property LeaseLicense As Boolean
    Public Property LeaseExpireDate As Date
#End Region

#Region "CASCADe User Methods"
    '*  Save every field to the Stream, in the order Load reads them
    Public Function Save(ByVal pBF As BinaryWriter) As Boolean
        Try
            pBF.Write(ComputerName)
            pBF.Write(UserName)
            pBF.Write(CheckOutDate.ToBinary)
            pBF.Write(LastCheck.ToBinary)
            pBF.Write(CheckInStatus)
            pBF.Write(LeaseLicense)
            pBF.Write(LeaseExpireDate.ToBinary)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    '*  Load every field from the Stream
    Public Function Load(ByVal pBF As BinaryReader) As Boolean
        Try
            ComputerName = pBF.ReadString()
            UserName = pBF.ReadString()
            CheckOutDate = Date.FromBinary(pBF.ReadInt64())
            LastCheck = Date.FromBinary(pBF.ReadInt64())
            CheckInStatus = pBF.ReadString()
            LeaseLicense = pBF.ReadBoolean()
            LeaseExpireDate = Date.FromBinary(pBF.ReadInt64())
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
