''' <summary>
''' Exception type whose constructors pass a message and an optional inner exception unchanged to
''' System.Exception.
''' </summary>
Public Class VbTermieOpenFailedException
    Inherits System.Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
