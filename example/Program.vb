''' <summary>
''' Startet das Terminal auf dem Port der Befehlszeile, oder postet mit --post TEXT den Text an dessen
''' VbTermieReceiver und endet.
''' </summary>
Module Program

    Sub Main(Args As String())
        If Args.Length = 2 AndAlso Args(0) = "--post" Then
            Call New AppSendReceiveService().PostString(VbTermieReceiver.WindowTitle, Args(1))
        ElseIf Args.Length = 1 Then
            VbTermieSettings.Port.PortName = Args(0)
            VbTermieSettings.Options.AppendToSend = VbTermieSettings.Options.AppendType.AppendCrlf
            Application.Run(New TerminalForm)
        Else
            Console.Error.WriteLine("Aufruf: VbTermieExample.exe PORT | --post TEXT")
            Environment.Exit(2)
        End If
    End Sub

End Module
