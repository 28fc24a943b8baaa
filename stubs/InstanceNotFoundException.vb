' Stand-in for System.Management.Instrumentation.InstanceNotFoundException, which Mono's class library lacks;
' compiled into VbTermie, it binds in place of the reference. Only the constructor that AppSendReceiveService calls.
Namespace Global.System.Management.Instrumentation
    Public Class InstanceNotFoundException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
