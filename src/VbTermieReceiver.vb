Option Strict On
Option Explicit On

Imports System.Windows.Forms

Public Class VbTermieReceiver
    ' The receiver class
    ' Actual handling of received data is passed to a Win Form in order for FORMS .invoke capability
    ' to be used. Use of form objects in .net requires this.

    Public Const WindowTitle As String = "VbTermieReceiver"

    ' Event so the usercontrol can be updated.
    Public Event DataReived(ByVal Message As String)
    ''' <summary>
    ''' Created along with the form, so it exists before the window handle starts receiving
    ''' messages.
    ''' </summary>
    Private WithEvents mReceiver As AppSendReceiveService = New AppSendReceiveService(AppSendReceiveService.DefaultMessageID)

    'Overrides the WndProc to process message sent to this window
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' ==========================================================================================================
        ' At the start of this sub, we check to see if the Message is one we want to process.
        ' ME.mReceiver.HandleWindowMsg() returns TRUE if it handled the message, otherwise, the WM_COPYDATA
        ' message gets handled by the original WndProc passed to it. If we didn't do this, our form would
        ' not behave in the normal fashion.
        ' ==========================================================================================================
        If Me.mReceiver.HandleWindowMsg(m) = False Then
            ' Messages the receiver does not handle must reach the base form, or creation,
            ' painting and closing stop working.
            MyBase.WndProc(m)
        End If
    End Sub

    ' This event handler is only called when the object detects a valid WM_COPYDATA message
    Private Sub mReceiver_DataReceived(ByVal Message As String) Handles mReceiver.DataReceived
        ' Runs from inside WndProc, so subscribers are called on the form's UI thread.
        RaiseEvent DataReived(Message)
    End Sub

    Private Sub VbTermieReceiver_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Reapplies the public WindowTitle on load so the caption matches the constant.
        Me.Text = WindowTitle
    End Sub
End Class
