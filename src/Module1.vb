Imports System.IO
Imports System.Runtime.InteropServices

Module Module1
    ' 1 while Form8 reopens an existing note.
    Public count As Integer
    ' The note number a note hands to Form8 and Form10.
    Public all As String
    ' The newest note's number. The first note pasted becomes 101.
    Public aika As Integer = 100
    Public locaX, locaY As Integer
    Public fPath, regStart As String
    Public TextFile As StreamReader

    ' Notes are kept as textdata\N.txt in the personal folder; log.txt lies in the personal folder itself.
    Public loglog As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Public texts As String = Path.Combine(loglog, "textdata")
    Public Pictures As String = Path.Combine(My.Application.Info.DirectoryPath, "Pictures")

    <DllImport("dwmapi.dll")> _
    Private Function DwmIsCompositionEnabled(ByRef enabled As Boolean) As Integer
    End Function

    Public Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Integer
    Public Declare Function IsWindowVisible Lib "user32.dll" (ByVal hWnd As IntPtr) As Integer

    ' Aero (desktop composition) is on: notes then sink to the bottom instead of joining the desktop window.
    Public Function IsAeroEnabled() As Boolean
        Dim enabled As Boolean
        DwmIsCompositionEnabled(enabled)
        Return enabled
    End Function
End Module
