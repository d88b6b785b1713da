Namespace Exceptions

    ''' <summary>
    ''' A file, image or other resource that a job needs was not found. Message names the resource.
    ''' </summary>
    <Serializable()>
    Public Class ResourceNotFoundException
        Inherits Exception

        Public Sub New()
        End Sub

        Public Sub New(ByVal resource As String)
            MyBase.New(resource)
        End Sub

        Public Sub New(ByVal resource As String, ByVal innerException As Exception)
            MyBase.New(resource, innerException)
        End Sub

        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
