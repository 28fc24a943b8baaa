''' <summary>
''' Hilfsfunktionen für Zeichenfolgen.
''' </summary>
Public Module Extensions

    ''' <summary>
    ''' Prüft, ob Value in aString enthalten ist, wahlweise mit oder ohne Beachtung der Groß-/Kleinschreibung.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Contains(aString As String, Value As String, CaseSensitive As Boolean) As Boolean
        ' An empty search value is always found; Nothing counts as an empty string in these
        ' comparisons.
        If Value = "" Then
            Return True
        ElseIf aString = "" Then
            Return False
        ElseIf CaseSensitive Then
            Return Not aString.IndexOf(Value) = -1
        Else
            ' Case is ignored by upper-casing both strings with the current culture.
            Dim UpperString As String = aString.ToUpper
            Dim UpperValue As String = Value.ToUpper
            Return Not UpperString.IndexOf(UpperValue) = -1
        End If
    End Function

End Module
