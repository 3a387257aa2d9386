' Holds settings shared across forms: the settings file's path in the working directory, its
' lines, defaults and current values.
Imports System.IO

Public Module Hairetsu

    Public sArrayD() As String
    Public Const DFLTMAXWALLWDTH As Integer = 400
    Public Const DFLTMINWALLWDTH As Integer = 50
    Public Const DFLTMAXCLMNWDTH As Integer = 3000
    Public MaxWallWdth As Single
    Public MaxClmnWdth As Single
    Public MinWallWdth As Single
    Public sFilePathD As String = Directory.GetCurrentDirectory() & "\DATA4.ini"
    Public AreaFlg As Integer
End Module
