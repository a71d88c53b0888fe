' Reads and writes key values in an INI file through the Win32 profile-string functions from
' kernel32, in their ANSI forms. Each instance holds one file path that ReadValue and WriteValue
' pass to those calls. The shared ConfigGet reads a key and, when it comes back empty, writes the
' given default into the file, so the first read of a key seeds it. ConfigSet writes a value
' whatever the key held.
Imports System.Runtime.InteropServices
Imports System.Text
Public Class cConfig_Ini
    Public Sub New(ByVal IniPath As String)
        _Path = IniPath
    End Sub
    Public Property Path As String
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (
    ByVal lpApplicationName As String,
    ByVal lpKeyName As String,
    ByVal lpDefault As String,
    ByVal lpReturnedString As StringBuilder,
    ByVal nSize As Integer,
    ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" _
    (ByVal Section As String, ByVal Key As String, ByVal Value As String, ByVal FilePath As String) As Integer
    Function ReadValue(ByVal section As String, key As String) As String
        Dim sb As New StringBuilder(255)
        ' The empty default makes a missing section or key come back as an empty string, and the
        ' 255-character buffer cuts longer values short.
        GetPrivateProfileString(section, key, "", sb, 255, Path)
        Return sb.ToString()
    End Function
    Sub WriteValue(ByVal section As String, ByVal key As String, ByVal value As String)
        WritePrivateProfileString(section, key, value, Path)
    End Sub

    '---CLASSE PUBLICA PARA RECUPERAR E SETAR VARIAVEIS------
    Public Shared Function ConfigGet(ByVal varPath As String, ByVal varTitulo As String, ByVal varCampo As String, ByVal ValorDefault As String) As String
        Dim varConfig As New cConfig_Ini(varPath)
        Dim varRetVal As String
        varRetVal = varConfig.ReadValue(varTitulo, varCampo)
        ' A key that exists but holds an empty value is treated the same as a missing one, so it
        ' is overwritten. For example, "Porta=" in the file with the default "80" becomes
        ' "Porta=80", and 80 is returned.
        If varRetVal = "" Then
            varConfig.WriteValue(varTitulo, varCampo, ValorDefault)
            Return ValorDefault
        End If
        Return varRetVal
    End Function
    ''' <summary>
    ''' The parameter named ValorDefault is the value written here, with no check of what the key
    ''' held before.
    ''' </summary>
    Public Shared Sub ConfigSet(ByVal varPath As String, ByVal varTitulo As String, ByVal varCampo As String, ByVal ValorDefault As String)
        Dim varConfig As New cConfig_Ini(varPath)
        varConfig.WriteValue(varTitulo, varCampo, ValorDefault)
    End Sub
End Class
