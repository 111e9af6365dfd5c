' Keeps the settings ver and hamlogpath in the Config section of hamlog2adif.ini in the startup
' folder, reading them into get_ver and hamlogpath and writing AppVersion and hamlogpath back,
' through the Windows ANSI profile-string API.
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic

Module IniFile
    Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" Alias "WritePrivateProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Function GetIni(ByVal ApName As String, ByVal KeyName As String, ByVal Defaults As String, ByVal Filename As String) As String
        Dim Sbuffer As String
        Sbuffer = Space(255)

        GetPrivateProfileString(ApName, KeyName, Defaults, Sbuffer, Len(Sbuffer), Filename)

        ' The API copies at most 254 characters into the 255-space buffer and ends them with a
        ' null, so the value is everything before the first null; a missing key yields Defaults.
        GetIni = Left$(Sbuffer, InStr(Sbuffer, Chr(0)) - 1)
    End Function
    'INIファイルに書き込む関数プロシージャ
    Public Sub PutIni(ByVal ApName As String, ByVal KeyName As String, ByVal Param As String, ByVal Filename As String)
        WritePrivateProfileString(ApName, KeyName, Param, Filename)
    End Sub
    'ini_writeモジュール
    Public Sub ini_write()
        PutIni("Config", "ver", AppVersion, strPath & "hamlog2adif.ini")
        PutIni("Config", "hamlogpath", hamlogpath, strPath & "hamlog2adif.ini")
    End Sub
    'ini_readモジュール
    Public Sub ini_read()
        ' A missing file or key gives an empty string, so callers must cope with an empty
        ' hamlogpath.
        get_ver = GetIni("Config", "ver", "", strPath & "hamlog2adif.ini")
        hamlogpath = GetIni("Config", "hamlogpath", "", strPath & "hamlog2adif.ini")
    End Sub
End Module
