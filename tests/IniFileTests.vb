''' <summary>
''' Each test writes through one IniFile to its own file, named by a fresh GUID in the temp folder,
''' and Dispose deletes it. Section and key names match regardless of case. A write replaces an
''' existing key in place, and ReadValue returns the default when the key is missing or its text
''' does not convert to the default's type.
''' </summary>
Public Class IniFileTests
    Implements IDisposable

    Private ReadOnly mPath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".ini")
    Private ReadOnly mIni As New IniFile(mPath)

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(mPath)
    End Sub

    <Fact>
    Public Sub WrittenValuesReadBack()
        mIni.WriteValue("Port", "BaudRate", 19200)
        mIni.WriteValue("Port", "Name", "/tmp/ttyVA")
        Assert.Equal(19200, mIni.ReadValue("Port", "BaudRate", 9600))
        Assert.Equal("/tmp/ttyVA", mIni.ReadValue("port", "NAME", "COM1"))
    End Sub

    <Fact>
    Public Sub MissingKeyGivesTheDefault()
        mIni.WriteValue("Port", "Name", "COM3")
        Assert.Equal(9600, mIni.ReadValue("Port", "BaudRate", 9600))
        Assert.Equal("COM1", mIni.ReadValue("Other", "Name", "COM1"))
    End Sub

    <Fact>
    Public Sub SectionsKeepTheirOwnKeysAndAWriteReplaces()
        mIni.WriteValue("A", "Key", "eins")
        mIni.WriteValue("B", "Key", "zwei")
        mIni.WriteValue("A", "Key", "drei")
        mIni.WriteValue("a", "Other", "vier")
        Assert.Equal("drei", mIni.ReadValue("A", "Key", ""))
        Assert.Equal("zwei", mIni.ReadValue("B", "Key", ""))
        ' Sections stay in the order they were first written, and new keys go to the end of their
        ' section; the write to "a" lands in "[A]".
        Assert.Equal({"[A]", "Key=drei", "Other=vier", "[B]", "Key=zwei"}, IO.File.ReadAllLines(mPath))
    End Sub

    <Fact>
    Public Sub AStoredTextIsNoNumber()
        mIni.WriteValue("Port", "BaudRate", "schnell")
        Assert.Equal(9600, mIni.ReadValue("Port", "BaudRate", 9600))
    End Sub

End Class
