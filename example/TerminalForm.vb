''' <summary>
''' Ein Fenster, das die Teile verbindet: empfangene und gesendete Zeilen in einer OutputList mit Filter,
''' eine Eingabezeile, DTR und RTS als SingleBitInput und ein VbTermieReceiver, dessen Texte zum Port gehen.
''' </summary>
Public Class TerminalForm
    Inherits Form

    Private ReadOnly mLines As New ArrayList
    Private mArriving As Line
    Private ReadOnly mList As New OutputList With {.Dock = DockStyle.Fill, .DrawMode = DrawMode.OwnerDrawFixed,
                                                    .SelectionMode = SelectionMode.MultiExtended}
    Private WithEvents mInput As New TextBox With {.Dock = DockStyle.Bottom}
    Private WithEvents mFilter As New TextBox With {.Width = 120}
    Private WithEvents mUseCase As New CheckBox With {.Text = "Groß/klein", .AutoSize = True}
    Private WithEvents mDtr As New SingleBitInput With {.Color = SingleBitInput.ForeColorValues.Blue}
    Private WithEvents mRts As New SingleBitInput With {.Color = SingleBitInput.ForeColorValues.Red}
    Private ReadOnly mModemLines As New Label With {.AutoSize = True}
    Private WithEvents mReceiver As New VbTermieReceiver

    Public Sub New()
        Dim Bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Bar.Controls.AddRange(New Control() {New Label With {.Text = "Filter", .AutoSize = True}, mFilter, mUseCase,
                                             New Label With {.Text = "DTR", .AutoSize = True}, mDtr,
                                             New Label With {.Text = "RTS", .AutoSize = True}, mRts, mModemLines})
        Controls.AddRange(New Control() {mList, Bar, mInput})
        ClientSize = New Size(560, 360)
        ' The receiver stays hidden: creating its handle is enough for other programs to post to it.
        Dim ReceiverWindow As IntPtr = mReceiver.Handle
    End Sub

    ' The port opens once the window has its handle, which BeginInvoke in CommPort_DataReceived needs.
    Private Sub TerminalForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddHandler CommPort.Instance.DataReceived, AddressOf CommPort_DataReceived
        Try
            CommPort.Instance.Open()
            Text = CommPort.Instance.GetConnectionString()
        Catch ex As VbTermieOpenFailedException
            Text = ex.Message
        End Try
    End Sub

    Private Sub TerminalForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RemoveHandler CommPort.Instance.DataReceived, AddressOf CommPort_DataReceived
        CommPort.Instance.Close()
    End Sub

    ' CommPort raises DataReceived on its reader thread; the list belongs to the window's thread.
    Private Sub CommPort_DataReceived(Data As String)
        BeginInvoke(New Action(Of String)(AddressOf ShowReceived), Data)
    End Sub

    Private Sub ShowReceived(Data As String)
        For Each C As Char In Data
            If mArriving Is Nothing Then
                mArriving = New Line("", Color.DarkGreen)
                mLines.Add(mArriving)
            End If
            mArriving.Str &= C
            If C = vbLf Then
                ShowLine(mArriving)
                mArriving = Nothing
            End If
        Next
        If mArriving IsNot Nothing Then ShowLine(mArriving)
    End Sub

    ''' <summary>
    ''' Zeigt eine neue oder gewachsene Zeile, wenn sie zum Filter passt.
    ''' </summary>
    Private Sub ShowLine(Line As Line)
        If Line.Str.Contains(mFilter.Text, mUseCase.Checked) Then
            mList.UpdateLine(Line)
            mList.Scroll()
        End If
    End Sub

    Private Sub SendText(Text As String)
        CommPort.Instance.Send(Text)
        Dim Sent As New Line(Text, Color.DarkRed)
        mLines.Add(Sent)
        ShowLine(Sent)
    End Sub

    Private Sub mInput_KeyDown(sender As Object, e As KeyEventArgs) Handles mInput.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendText(mInput.Text)
            mInput.Clear()
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub mReceiver_DataReived(Message As String) Handles mReceiver.DataReived
        SendText(Message)
    End Sub

    Private Sub Filter_Changed(sender As Object, e As EventArgs) Handles mFilter.TextChanged, mUseCase.CheckedChanged
        mList.Refill(mLines, mFilter.Text, mUseCase.Checked)
    End Sub

    Private Sub ModemLine_Changed(sender As Object, e As EventArgs) Handles mDtr.CheckedChanged, mRts.CheckedChanged
        CommPort.Instance.DtrEnable = mDtr.Checked
        CommPort.Instance.RtsEnable = mRts.Checked
        If CommPort.Instance.IsOpen Then
            mModemLines.Text = String.Format("CD {0}  CTS {1}  DSR {2}", If(CommPort.Instance.CdHolding, 1, 0),
                                             If(CommPort.Instance.CtsHolding, 1, 0), If(CommPort.Instance.DsrHolding, 1, 0))
        End If
    End Sub

End Class
