''' <summary>
''' Checks a VbTermieReceiver window and an AppSendReceiveService built with the default message ID,
''' both in one process. xUnit makes a new instance per test, so each test gets a fresh receiver
''' whose window is created in the constructor and destroyed in Dispose. The posting test pumps
''' messages itself, because nothing else runs a message loop here.
''' </summary>
Public Class AppSendReceiveServiceTests
    Implements IDisposable

    Private ReadOnly mReceiver As New VbTermieReceiver
    Private ReadOnly mSender As New AppSendReceiveService(AppSendReceiveService.DefaultMessageID)

    Public Sub New()
        ' The receiver is never shown, as a host keeps it hidden; reading Handle creates its window.
        Assert.NotEqual(IntPtr.Zero, mReceiver.Handle)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mReceiver.Dispose()
    End Sub

    <Fact>
    Public Sub PostedStringArrivesThroughDataReived()
        Dim Received As String = Nothing
        AddHandler mReceiver.DataReived, Sub(Message) Received = Message
        mSender.PostString(VbTermieReceiver.WindowTitle, "Hallo")
        ' Posting does not wait for delivery, so DoEvents runs until the handler fills Received or
        ' five seconds pass; on timeout Received stays Nothing and the assertion fails.
        Dim Deadline As Date = Now.AddSeconds(5)
        Do While Received Is Nothing AndAlso Now < Deadline
            Application.DoEvents()
        Loop
        Assert.Equal("Hallo", Received)
    End Sub

    <Fact>
    Public Sub WindowExistsLooksUpTheTitle()
        Assert.True(AppSendReceiveService.WindowExists(VbTermieReceiver.WindowTitle))
        Assert.False(AppSendReceiveService.WindowExists("NoSuchWindow"))
    End Sub

    <Fact>
    Public Sub PostStringRefusesWhatCannotBeSent()
        Assert.Throws(Of ArgumentNullException)(Sub() mSender.PostString(0, "Hallo"))
        Assert.Throws(Of ArgumentNullException)(Sub() mSender.PostString(VbTermieReceiver.WindowTitle, ""))
        ' The name stands both in System.Core and in VbTermie's stand-in for Mono, so it is checked by its full name.
        Dim NotFound As Exception = Assert.ThrowsAny(Of Exception)(Sub() mSender.PostString("NoSuchWindow", "Hallo"))
        Assert.Equal("System.Management.Instrumentation.InstanceNotFoundException", NotFound.GetType().FullName)
    End Sub

    <Fact>
    Public Sub HandleWindowMsgTakesOnlyItsOwnMessageID()
        ' The default ID plus one must be declined with False, while the exact default ID is
        ' claimed with True.
        Assert.False(mSender.HandleWindowMsg(Message.Create(IntPtr.Zero, AppSendReceiveService.DefaultMessageID + 1, New IntPtr(1), New IntPtr(65))))
        Assert.True(mSender.HandleWindowMsg(Message.Create(IntPtr.Zero, AppSendReceiveService.DefaultMessageID, New IntPtr(1), New IntPtr(65))))
    End Sub

End Class
