Imports System.IO.Ports

''' <summary>
''' Einstellungen, die CommPort beim Öffnen und Senden liest. Der Aufrufer setzt sie vor Open.
''' </summary>
Public Class VbTermieSettings

    ''' <summary>
    ''' Parameter des seriellen Ports.
    ''' </summary>
    Public Class Port
        Public Shared PortName As String = "COM1"
        Public Shared BaudRate As Integer = 9600
        Public Shared Parity As Parity = Parity.None
        Public Shared DataBits As Integer = 8
        Public Shared StopBits As StopBits = StopBits.One
        Public Shared Handshake As Handshake = Handshake.None
    End Class

    ''' <summary>
    ''' Optionen für das Senden.
    ''' </summary>
    Public Class Options
        Public Enum AppendType
            AppendLf
            AppendCr
            AppendCrlf
            AppendNothing
        End Enum

        ''' <summary>
        ''' Zeilenende, das Send an jeden Text anhängt.
        ''' </summary>
        Public Shared AppendToSend As AppendType = AppendType.AppendNothing
    End Class

End Class
