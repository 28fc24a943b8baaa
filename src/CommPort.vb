Imports System
Imports System.IO.Ports
Imports System.Threading
Imports Microsoft.VisualBasic

''' <summary>
''' Wechselt auf den nächsten seriellen Port und darin auf die nächste Baudrate, um wenig genutzte COM-Ports und
''' deren Baudraten zu finden.
''' </summary>
Public Class CommPort

    ''' <summary>
    ''' Singleton-Eigenschaft für CommPort
    ''' </summary>
    Public Shared ReadOnly Instance As CommPort

    ''' <summary>
    ''' The single instance is created once, when the class is first used.
    ''' </summary>
    Shared Sub New()
        Instance = New CommPort
    End Sub

    ''' <summary>
    ''' The read loop polls this flag, so clearing it ends the reader thread.
    ''' </summary>
    Private mKeepReading As Boolean = False
    Private mReadThread As Thread = Nothing
    Private ReadOnly mSerialPort As New SerialPort

    ''' <summary>
    ''' The reader must stop before the port closes.
    ''' </summary>
    Private Sub InternalClose()
        StopReading()
        mSerialPort.Close()
    End Sub

    ''' <summary>
    ''' Beendet die Kommunikation über den konfigurierten COMxx-Port.
    ''' </summary>
    Public Sub Close()
        Me.InternalClose()
        RaiseEvent StateChanged(IsOpen, CommPort.StatusChangedCause.ManuallyClosed, Nothing)
    End Sub

    ''' <summary>
    ''' Liefert ein Array der vorhandenen COM-Ports als String
    ''' </summary>
    Public Function GetAvailablePorts() As String()
        Return SerialPort.GetPortNames
    End Function

    ''' <summary>
    ''' Öffnet den COM-Port mit den konfigurierten Parametern.
    ''' </summary>
    Public Sub Open()
        ' Closing first stops any running reader and allows PortName and the other settings to be
        ' changed, which SerialPort refuses while open.
        Me.InternalClose()
        Try
            mSerialPort.PortName = VbTermieSettings.Port.PortName
            mSerialPort.BaudRate = VbTermieSettings.Port.BaudRate
            mSerialPort.Parity = VbTermieSettings.Port.Parity
            mSerialPort.DataBits = VbTermieSettings.Port.DataBits
            mSerialPort.StopBits = VbTermieSettings.Port.StopBits
            mSerialPort.Handshake = VbTermieSettings.Port.Handshake
            ' Read returns after at most 50 ms, so the loop sees a cleared flag quickly and
            ' StopReading's Join does not hang.
            mSerialPort.ReadTimeout = 50
            mSerialPort.WriteTimeout = 50
            mSerialPort.Open()
            StartReading()
        Catch ex As IO.IOException
            Throw New VbTermieOpenFailedException(String.Format("{0} existiert nicht", VbTermieSettings.Port.PortName))
        Catch ex As UnauthorizedAccessException
            Throw New VbTermieOpenFailedException(String.Format("{0} von anderem Programm geöffnet", VbTermieSettings.Port.PortName))
        Catch ex As Exception
            Throw New VbTermieOpenFailedException(String.Format("{0}", ex.ToString))
        End Try
        If mSerialPort.IsOpen Then
            RaiseEvent StateChanged(IsOpen, CommPort.StatusChangedCause.ConnectionOpened, Nothing)
        Else
            Throw New VbTermieOpenFailedException(String.Format("{0} unerwarteter Fehler", VbTermieSettings.Port.PortName))
        End If
    End Sub

    ''' <summary>
    ''' Baut einen Statustext der Werte in der Config zusammen
    ''' </summary>
    Public Function GetConnectionString() As String
        ' Example: "COM3: 9600 bps, 8N1, no handshake".
        Dim ParityLetter As String = mSerialPort.Parity.ToString.Substring(0, 1)
        Dim HandshakeText As String = mSerialPort.Handshake.ToString
        If mSerialPort.Handshake = Handshake.None Then HandshakeText = "no handshake"
        Return String.Format("{0}: {1} bps, {2}{3}{4}, {5}", mSerialPort.PortName, mSerialPort.BaudRate, mSerialPort.DataBits,
                             ParityLetter, CInt(mSerialPort.StopBits), HandshakeText)
    End Function

    ''' <summary>
    ''' Datenempfangs-Eventhandler
    ''' </summary>
    ''' <param name="Data"></param>
    Public Event DataReceived(Data As String)

    Public Event StateChanged(IsConnected As Boolean, Cause As CommPort.StatusChangedCause, Ex As Exception)

    Private Sub ReadPort()
        ' This runs on the reader thread, so DataReceived and StateChanged handlers run there too.
        ' Calling Close or Open from them would make Join wait on its own thread forever.
        Do While mKeepReading
            If mSerialPort.IsOpen Then
                Dim ReadBuffer As Byte() = New Byte(mSerialPort.ReadBufferSize) {}
                Try
                    ' Blocks until at least one byte arrives or the timeout passes.
                    Dim NumBytes As Integer = mSerialPort.Read(ReadBuffer, 0, mSerialPort.ReadBufferSize)
                    ' No bytes without a timeout means the device is gone (Mono returns 0 after a hangup).
                    If NumBytes = 0 Then Throw New IO.IOException(String.Format("{0} getrennt", mSerialPort.PortName))
                    ' Bytes are decoded with the system ANSI code page.
                    Dim allText As String = Text.Encoding.Default.GetString(ReadBuffer, 0, NumBytes)
                    RaiseEvent DataReceived(allText)
                Catch Ex As System.TimeoutException
                Catch Ex As System.IO.IOException
                    ' After an I/O error the reader stops; Close and Open start it again.
                    mKeepReading = False
                    RaiseEvent StateChanged(Me.IsOpen, CommPort.StatusChangedCause.ConnectionAborted, Ex)
                End Try
            Else
                Thread.Sleep(50)
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Sendet die gegebene Zeichenfolge zum offenen COM-Port
    ''' </summary>
    ''' <param name="Data"></param>
    Public Sub [Send](Data As String)
        ' With the port closed, nothing is sent and no error is raised.
        If Not Me.IsOpen Then Exit Sub
        Select Case VbTermieSettings.Options.AppendToSend
            Case VbTermieSettings.Options.AppendType.AppendLf
                Data = Data & vbLf
            Case VbTermieSettings.Options.AppendType.AppendCr
                Data = Data & vbCr
            Case VbTermieSettings.Options.AppendType.AppendCrlf
                Data = Data & vbCrLf
            Case VbTermieSettings.Options.AppendType.AppendNothing
        End Select
        ' Each character becomes one byte of its code; a code above 255 makes CByte throw an
        ' OverflowException before anything is written.
        Dim SendBuffer(0 To Data.Length - 1) As Byte
        For I As Integer = 0 To Data.Length - 1
            SendBuffer(I) = CByte(AscW(Data(I)))
        Next
        mSerialPort.Write(SendBuffer, 0, Data.Length)
    End Sub

    Private Sub StartReading()
        ' Prevents a second reader thread on the same port.
        If mKeepReading Then Exit Sub
        mKeepReading = True
        mReadThread = New Thread(AddressOf Me.ReadPort)
        mReadThread.Start()
    End Sub

    Private Sub StopReading()
        If Not mKeepReading Then Exit Sub
        mKeepReading = False
        ' Waits for the loop to finish its current read, at most about one read timeout.
        mReadThread.Join()
        mReadThread = Nothing
    End Sub

    Public Enum StatusChangedCause
        ConnectionOpened
        ManuallyClosed
        ConnectionAborted
    End Enum

    ''' <summary>
    ''' Socket offen und Verbindung da 
    ''' </summary>
    Public ReadOnly Property IsOpen As Boolean
        Get
            Return mSerialPort.IsOpen
        End Get
    End Property

    ''' <summary>
    ''' Beim Device an CD anliegende Leitung.
    ''' </summary>
    Public ReadOnly Property CdHolding() As Boolean
        Get
            Return mSerialPort.CDHolding
        End Get
    End Property

    ''' <summary>
    '''Beim Device an CTS anliegende Leitung.
    ''' </summary>
    Public ReadOnly Property CtsHolding() As Boolean
        Get
            Return mSerialPort.CtsHolding
        End Get
    End Property

    ''' <summary>
    ''' Beim Device an DSR anliegende Leitung.
    ''' </summary>
    Public ReadOnly Property DsrHolding() As Boolean
        Get
            Return mSerialPort.DsrHolding
        End Get
    End Property

    ''' <summary>
    ''' Wenn wir eine Leitung beim Device oder das Modem aktiv setzen wollen, dann sind
    ''' DTR und RTS neben CTS in der RS 232-Spezifikation dafür vorgesehen.
    ''' </summary>
    Public Property DtrEnable() As Boolean
        Get
            Return mSerialPort.DtrEnable
        End Get
        Set(ByVal Value As Boolean)
            mSerialPort.DtrEnable = Value
        End Set
    End Property

    ''' <summary>
    ''' Wenn wir eine Leitung beim Device (oder das Modem) aktiv setzen wollen, dann sind
    ''' DTR und RTS neben CTS in der RS 232-Spezifikation so vorgesehen.
    ''' </summary>
    Public Property RtsEnable() As Boolean
        Get
            Return mSerialPort.RtsEnable
        End Get
        Set(ByVal Value As Boolean)
            mSerialPort.RtsEnable = Value
        End Set
    End Property

End Class
