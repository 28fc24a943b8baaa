Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

''' <summary>
''' AppSendReceiveService stellt über Windows-API-Nachrichten eine Möglichkeit
''' bereit, sich mit anderen Programmen, wie z.B. einer als Eingabepufferspeicher
''' gestarteten VB-Termie austauschen zu können.
''' </summary>
Public Class AppSendReceiveService

    ''' <summary>
    ''' &amp;H400 is WM_USER, the first message number Windows leaves free for private use by an
    ''' application.
    ''' </summary>
    Public Const DefaultMessageID As Integer = &H400

    ''' <summary>
    ''' Sender and receiver must be built with the same ID, or HandleWindowMsg ignores every
    ''' message.
    ''' </summary>
    Private ReadOnly mMessageID As Integer
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal LpClassName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal LpWindowName As String) As IntPtr
    Private Declare Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Public Sub New(Optional MessageID As Integer = DefaultMessageID)
        mMessageID = MessageID
    End Sub

    Public ReadOnly Property MessageID As Integer
        Get
            Return mMessageID
        End Get
    End Property

    ''' <summary>
    ''' Prüft, ob ein Fenster mit einem bestimmten Titel vorhanden ist.
    ''' </summary>
    Public Shared Function WindowExists(WindowTitle As String) As Boolean
        If WindowTitle Is Nothing OrElse WindowTitle.Length = 0 Then Return False
        ' With no class name, FindWindow matches on the title alone; a zero handle means no
        ' top-level window has that title.
        Return CInt(FindWindow(Nothing, WindowTitle)) <> 0
    End Function

    ''' <summary>
    ''' Postet einen String an ein Win32-Fenster. Das empfangende Fenster muss die Eigenschaft MessageID besitzen 
    ''' und in der Überschriebenen WndProc-Methode auf diese Nachricht hören. Der Aufruf erfolgt ansonsten mit einer 
    ''' einzigen (erwarteten) Message.
    ''' </summary>
    ''' <param name="Hwnd">Das Handle des Fensters.</param>
    ''' <param name="Message">Die Nachricht.</param>
    Public Sub PostString(Hwnd As Integer, Message As String)
        If Hwnd = 0 Then
            Throw New ArgumentNullException("Hwnd", "Das Fenster-Handle ist 0.")
        End If
        If Message Is Nothing Then
            Throw New ArgumentNullException("Message", "Die Nachricht ist Nothing.")
        End If
        If Message.Length = 0 Then
            Throw New ArgumentNullException("Message", "Die Nachricht ist leer (Empty).")
        End If
        ' Each character goes as its own message, with wParam 1 and the UTF-16 code in lParam, so
        ' "Hi" posts three messages including the terminator.
        For I As Integer = 0 To Message.Length - 1
            PostMessage(Hwnd, Me.mMessageID, 1, AscW(Message(I)))
        Next
        ' wParam 0 is the end marker that makes the receiver raise DataReceived.
        PostMessage(Hwnd, Me.mMessageID, 0, 0)
    End Sub

    ''' <summary>
    ''' Postet einen String an ein Win32-Fenster. Das empfangende Fenster muss die Eigenschaft MessageID besitzen 
    ''' und in der Überschriebenen WndProc-Methode auf diese Nachricht hören. Der Aufruf erfolgt ansonsten mit einer 
    ''' einzigen (erwarteten) Message.
    ''' </summary>
    ''' <param name="WindowTitle">Der Name des Fensters.</param>
    ''' <param name="Message">Die Nachricht.</param>
    Public Sub PostString(WindowTitle As String, Message As String)
        If WindowTitle Is Nothing Then
            Throw New ArgumentNullException("WindowTitle", "Der Fenstertitel ist Nothing.")
        End If
        If WindowTitle.Length = 0 Then
            Throw New ArgumentNullException("WindowTitle", "Der Fenstertitel ist leer (Empty).")
        End If
        If Message Is Nothing Then
            Throw New ArgumentNullException("Message", "Die Nachricht ist Nothing<.")
        End If
        If Message.Length = 0 Then
            Throw New ArgumentNullException("Message", "Die Nachricht ist leer (Empty).")
        End If
        ' Only the first window found with this title receives the text.
        Dim Hwnd As Integer = CInt(FindWindow(Nothing, WindowTitle))
        If Hwnd = 0 Then
            Throw New Management.Instrumentation.InstanceNotFoundException("Fenster " & WindowTitle & " nicht gefunden.")
        End If
        PostString(Hwnd, Message)
    End Sub

    Public Event DataReceived(Message As String)

    ''' <summary>
    ''' Characters collect here across messages until the end marker arrives, so two senders posting
    ''' to one receiver at once would mix their text.
    ''' </summary>
    Private mMsg As String = ""

    ''' <summary>
    ''' Behandelt die Übertragung von WndProc-Nachrichten an dieses Fenster.
    ''' </summary>
    ''' <returns>True, wenn die Message registriert wurde; False, wenn nicht.</returns>
    ''' <remarks>Wird nur dann HandleWindowMsg True liefern, 
    ''' falls die Nachricht die erwartete Message-Erkennung trägt und über die Form (des Datensenders) gekommen ist,
    ''' an die die MessageID gewunden ist.</remarks>
    Public Function HandleWindowMsg(WindowsFormsMessage As Windows.Forms.Message) As Boolean
        ' Call this from WndProc for every message; True means the message belonged to this
        ' service.
        If WindowsFormsMessage.Msg = Me.mMessageID Then
            BuildString(WindowsFormsMessage)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub BuildString(WindowsFormsMessage As Windows.Forms.Message)
        ' DataReceived fires on the thread that runs WndProc, and the buffer is emptied afterwards
        ' for the next string.
        If CInt(WindowsFormsMessage.WParam) = 0 Then
            RaiseEvent DataReceived(mMsg)
            mMsg = ""
            Exit Sub
        End If
        ' A surrogate pair arrives as two messages and is joined again here.
        mMsg &= ChrW(CInt(WindowsFormsMessage.LParam))
    End Sub


End Class
