''' <summary>
''' Checks the Contains extension: True makes matching case-sensitive, an empty value matches any
''' string including Nothing, and a non-empty value never matches the empty string.
''' </summary>
Public Class ExtensionsTests

    <Fact>
    Public Sub ContainsHonoursCaseOnlyWhenAsked()
        Assert.True("Hallo Welt".Contains("Welt", True))
        Assert.False("Hallo Welt".Contains("welt", True))
        Assert.True("Hallo Welt".Contains("welt", False))
        Assert.False("Hallo Welt".Contains("Mond", False))
    End Sub

    <Fact>
    Public Sub EmptyValueIsAlwaysFoundButNotInEmptyString()
        Assert.True("abc".Contains("", True))
        Assert.True(Extensions.Contains(Nothing, "", False))
        Assert.False("".Contains("a", False))
    End Sub

End Class
