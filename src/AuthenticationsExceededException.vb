''' <summary>
''' Application exception offering only a parameterless constructor and the serialization
''' constructor needed to rebuild it from serialized data.
''' </summary>
Public Class AuthenticationsExceededException
    Inherits System.ApplicationException
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                   ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
