Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' Starts a socat pty pair for the CommPort tests: CommPort opens one end, the test reads and writes the other.
''' </summary>
Public Class PtyPair
    Implements IDisposable

    ''' <summary>
    ''' Each PtyPair gets its own link paths in the temp folder, and the other end's path swaps "-A"
    ''' for "-B".
    ''' </summary>
    Public ReadOnly PortEnd As String = IO.Path.Combine(IO.Path.GetTempPath(), "vbtermie-" & Guid.NewGuid.ToString("N") & "-A")
    Public ReadOnly OtherEnd As String = PortEnd.Replace("-A", "-B")
    Private ReadOnly mSocat As Process

    Public Sub New()
        ' socat joins two raw pseudo-terminals with echo off, so bytes written at one end arrive
        ' unchanged at the other.
        mSocat = Process.Start("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", PortEnd, OtherEnd))
        Dim Deadline As Date = Now.AddSeconds(10)
        ' socat makes the links in the background, so the constructor polls every 20 ms until both
        ' exist and throws a TimeoutException after ten seconds.
        Do Until IO.File.Exists(PortEnd) AndAlso IO.File.Exists(OtherEnd)
            If Now > Deadline Then Throw New TimeoutException("socat made no pty pair")
            Thread.Sleep(20)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Killing socat removes both ptys; AVanishedDeviceAbortsTheReaderOnce uses this to make an
        ' open port disappear.
        mSocat.Kill()
        mSocat.WaitForExit()
    End Sub
End Class

''' <summary>
''' xUnit builds one PtyPair for the whole class but a new CommPortTests for each test. Each test
''' therefore opens its own SerialPort on the other end and registers on the shared
''' CommPort.Instance. Dispose closes the port and unregisters, so the next test starts with an
''' empty event record.
''' </summary>
Public Class CommPortTests
    Implements IClassFixture(Of PtyPair), IDisposable

    Private ReadOnly mPair As PtyPair
    Private ReadOnly mOther As SerialPort
    Private ReadOnly mStates As New List(Of Tuple(Of Boolean, CommPort.StatusChangedCause))
    Private mReceived As String = ""

    Public Sub New(Pair As PtyPair)
        mPair = Pair
        ' A read waits at most five seconds for data, so a broken job fails instead of hanging.
        mOther = New SerialPort(Pair.OtherEnd) With {.ReadTimeout = 5000}
        mOther.Open()
        ' CommPort reads the settings when it opens, so the port name has to be set before any
        ' test calls Open.
        VbTermieSettings.Port.PortName = Pair.PortEnd
        AddHandler CommPort.Instance.StateChanged, AddressOf OnStateChanged
        AddHandler CommPort.Instance.DataReceived, AddressOf OnDataReceived
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CommPort.Instance.Close()
        RemoveHandler CommPort.Instance.StateChanged, AddressOf OnStateChanged
        RemoveHandler CommPort.Instance.DataReceived, AddressOf OnDataReceived
        mOther.Close()
    End Sub

    Private Sub OnStateChanged(IsConnected As Boolean, Cause As CommPort.StatusChangedCause, Ex As Exception)
        mStates.Add(Tuple.Create(IsConnected, Cause))
    End Sub

    ''' <summary>
    ''' DataReceived is raised on CommPort's reader thread while TakeReceived runs on the test
    ''' thread, so both lock the same object.
    ''' </summary>
    Private Sub OnDataReceived(Data As String)
        SyncLock Me
            mReceived &= Data
        End SyncLock
    End Sub

    Private Function TakeReceived() As String
        SyncLock Me
            TakeReceived = mReceived
            mReceived = ""
        End SyncLock
    End Function

    ''' <summary>
    ''' Waits up to five seconds until Expected has been read, and returns what was read.
    ''' </summary>
    Private Function WaitFor(Expected As String, Read As Func(Of String)) As String
        Dim Got As String = ""
        Dim Deadline As Date = Now.AddSeconds(5)
        ' The loop stops on length, not content: once as many characters as Expected have arrived,
        ' the caller compares the text. For "Hallo" plus CRLF that is seven characters.
        Do While Got.Length < Expected.Length AndAlso Now < Deadline
            Got &= Read()
            Thread.Sleep(20)
        Loop
        Return Got
    End Function

    <Fact>
    Public Sub OpenAndCloseRaiseStateChanged()
        CommPort.Instance.Open()
        Assert.True(CommPort.Instance.IsOpen)
        ' The expected text follows the default settings: 9600 baud, 8 data bits, no parity, one
        ' stop bit and no handshake.
        Assert.Equal(mPair.PortEnd & ": 9600 bps, 8N1, no handshake", CommPort.Instance.GetConnectionString())
        CommPort.Instance.Close()
        Assert.False(CommPort.Instance.IsOpen)
        Assert.Equal({Tuple.Create(True, CommPort.StatusChangedCause.ConnectionOpened),
                      Tuple.Create(False, CommPort.StatusChangedCause.ManuallyClosed)}, mStates)
    End Sub

    <Fact>
    Public Sub SendAppendsTheLineEndAndArrivesAtTheOtherEnd()
        ' With AppendCrlf, Send("Hallo") puts seven bytes on the line.
        VbTermieSettings.Options.AppendToSend = VbTermieSettings.Options.AppendType.AppendCrlf
        CommPort.Instance.Open()
        CommPort.Instance.Send("Hallo")
        Assert.Equal("Hallo" & vbCrLf, WaitFor("Hallo" & vbCrLf, AddressOf mOther.ReadExisting))
    End Sub

    <Fact>
    Public Sub TextFromTheOtherEndArrivesThroughDataReceived()
        CommPort.Instance.Open()
        mOther.Write("Welt" & vbLf)
        Assert.Equal("Welt" & vbLf, WaitFor("Welt" & vbLf, AddressOf TakeReceived))
    End Sub

    <Fact>
    Public Sub ModemLinesFollowDtrAndRts()
        CommPort.Instance.Open()
        CommPort.Instance.DtrEnable = True
        CommPort.Instance.RtsEnable = False
        ' The test expects DTR to show on the same port as DSR and CD, and RTS to show as CTS.
        Assert.True(CommPort.Instance.DsrHolding AndAlso CommPort.Instance.CdHolding)
        Assert.False(CommPort.Instance.CtsHolding)
        CommPort.Instance.DtrEnable = False
        CommPort.Instance.RtsEnable = True
        Assert.False(CommPort.Instance.DsrHolding OrElse CommPort.Instance.CdHolding)
        Assert.True(CommPort.Instance.CtsHolding)
    End Sub

    <Fact>
    Public Sub AVanishedDeviceAbortsTheReaderOnce()
        ' Leaving the Using block kills socat while the port is open, and the half-second sleep
        ' gives the reader thread time to notice. Exactly one ConnectionAborted is expected, and
        ' it still reports IsConnected as True.
        Using Vanishing As New PtyPair
            VbTermieSettings.Port.PortName = Vanishing.PortEnd
            CommPort.Instance.Open()
        End Using
        Thread.Sleep(500)
        Assert.Equal({Tuple.Create(True, CommPort.StatusChangedCause.ConnectionOpened),
                      Tuple.Create(True, CommPort.StatusChangedCause.ConnectionAborted)}, mStates.ToArray)
    End Sub

    <Fact>
    Public Sub OpenOnAMissingPortThrows()
        VbTermieSettings.Port.PortName = mPair.PortEnd & "-missing"
        ' A missing port name must raise VbTermieOpenFailedException with a German message and
        ' record no StateChanged event.
        Dim Ex As VbTermieOpenFailedException = Assert.Throws(Of VbTermieOpenFailedException)(Sub() CommPort.Instance.Open())
        Assert.Contains("existiert nicht", Ex.Message)
        Assert.Empty(mStates)
    End Sub

    <Fact>
    Public Sub SendWhileClosedSendsNothing()
        ' This test never opens the port, and each test's Dispose closes it, so Send runs on a
        ' closed port; after 200 ms nothing may wait at the other end.
        CommPort.Instance.Send("verloren")
        Thread.Sleep(200)
        Assert.Equal(0, mOther.BytesToRead)
    End Sub

End Class
