Imports Microsoft.VisualBasic
''' <summary>
''' Line enthält in einer ausgegebenen Zeile abschnittsweise gefärbt eingetragene Zeichenfolgen.
''' </summary>
Public Class Line
    Public ReadOnly ForeColor As Drawing.Color
    Public Str As String
    ''' <summary>
    ''' Str stays writable after construction, while ForeColor is fixed.
    ''' </summary>
    Public Sub New(Str As String, Color As Drawing.Color)
        Me.Str = Str
        Me.ForeColor = Color
    End Sub
End Class
