' Reads and writes key values in a single INI file through the Windows profile API, with each call
' naming the section and key and taking the file path from FilePath at call time.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text

Public Class IniFile
    ''' <summary>
    ''' Public and settable after construction, so every read and write uses whatever path it holds
    ''' at that moment.
    ''' </summary>
    Public FilePath As String

    <DllImport("kernel32")>
    Private Shared Function GetPrivateProfileString(
       ByVal Section As String,
        ByVal Key As String,
        ByVal [Default] As String,
        ByVal RetVal As StringBuilder,
        ByVal Size As Integer,
        ByVal FilePath As String) As Integer
    End Function

    <DllImport("kernel32")>
    Private Shared Function WritePrivateProfileString(
        ByVal Section As String,
        ByVal Key As String,
        ByVal Val As String,
        ByVal FilePath As String) As Long
    End Function

    Public Sub New(ByVal IniFilePath As String)
        FilePath = IniFilePath
    End Sub

    Public Function ReadValue(ByVal Section As String, ByVal Key As String, _
                              ByVal [Default] As Integer) As Integer
        ' The API copies at most 254 characters plus a terminator into this buffer, so longer
        ' stored values come back cut short.
        Dim stringValue As New StringBuilder(255)
        ' The default goes in as text, so a missing key yields its digits: with Default 5 the
        ' buffer holds "5" and parsing returns 5.
        GetPrivateProfileString(Section, Key, _
                                [Default].ToString, stringValue, _
                                255, FilePath)
        ' A stored text that is not a whole number gives the default too.
        If Not Integer.TryParse(stringValue.ToString(), ReadValue) Then ReadValue = [Default]
    End Function

    Public Function ReadValue(ByVal Section As String, ByVal Key As String, _
                              ByVal [Default] As String) As String
        Dim stringValue As New StringBuilder(255)
        GetPrivateProfileString(Section, Key, _
                                [Default], stringValue, _
                                255, FilePath)
        ReadValue = stringValue.ToString
    End Function

    Public Sub WriteValue(ByVal Section As String, ByVal Key As String, _
                          ByVal Value As Integer)
        ' The number is stored as decimal text, which the integer ReadValue parses back.
        WritePrivateProfileString(Section, Key, _
                                  Value.ToString, FilePath)
    End Sub

    Public Sub WriteValue(ByVal Section As String, ByVal Key As String, _
                          ByVal Value As String)
        WritePrivateProfileString(Section, Key, _
                                  Value, FilePath)
    End Sub

End Class 'INIFile
