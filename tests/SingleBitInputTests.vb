''' <summary>
''' Shows a SingleBitInput on a form and counts its CheckedChanged events. The tests expect loading
''' to set a 12 by 12 background image. Each click should toggle Checked and raise one event, while
''' setting Checked to its current value raises none.
''' </summary>
Public Class SingleBitInputTests
    Implements IDisposable

    Private ReadOnly mForm As New Form
    Private ReadOnly mBit As New SingleBitInput
    Private mChanges As Integer

    Public Sub New()
        mForm.Controls.Add(mBit)
        AddHandler mBit.CheckedChanged, Sub(sender, e) mChanges += 1
        mForm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Close()
        mForm.Dispose()
    End Sub

    <Fact>
    Public Sub LoadShowsAnImage()
        Assert.NotNull(mBit.BackgroundImage)
        Assert.Equal(New Size(12, 12), mBit.BackgroundImage.Size)
    End Sub

    <Fact>
    Public Sub ClickFlipsCheckedAndRaisesCheckedChangedOnce()
        ' A mouse click reaches the control through Control.OnClick.
        Dim OnClick As Reflection.MethodInfo = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        ' Control.OnClick is not public, so reflection calls it on the control directly.
        OnClick.Invoke(mBit, {EventArgs.Empty})
        Assert.True(mBit.Checked)
        Assert.Equal(1, mChanges)
        OnClick.Invoke(mBit, {EventArgs.Empty})
        Assert.False(mBit.Checked)
        Assert.Equal(2, mChanges)
    End Sub

    <Fact>
    Public Sub SettingTheSameValueRaisesNothing()
        ' The control starts unchecked, so setting False changes nothing and raises no event.
        mBit.Checked = False
        Assert.Equal(0, mChanges)
        mBit.Checked = True
        mBit.Checked = True
        Assert.Equal(1, mChanges)
    End Sub

End Class
