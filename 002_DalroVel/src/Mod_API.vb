Imports System.Runtime.InteropServices
''' <summary>
''' Win32 declarations for INI files, window messages, shell launching and sound playback.
''' </summary>
Friend Module Mod_API
    ''' <summary>
    ''' Flags for the dwFlags argument of PlaySound, combined with Or. For example, SND_ASYNC Or
    ''' SND_LOOP gives &amp;H9, which repeats the sound without blocking the caller.
    ''' </summary>
    Public Const SND_SYNC As Integer = &H0

    Public Const SND_ASYNC As Integer = &H1

    Public Const SND_ALIAS As Integer = &H10000

    Public Const SND_FILENAME As Integer = &H20000

    Public Const SND_LOOP As Integer = &H8

    ''' <summary>
    ''' ANSI INI functions. VBByRefStr passes a VB String as a writable character buffer.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Integer

    ''' <summary>
    ''' lpReturnedString must already hold at least nSize characters. The return value is the number
    ''' of characters copied.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpApplicationName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, ByVal nSize As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Integer

    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' Returns a value greater than 32 on success, and smaller values are error codes.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll " Alias "ShellExecuteA" (ByVal hWnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Long

    ''' <summary>
    ''' Auto lets the runtime pick the ANSI or Unicode entry point for the string argument.
    ''' </summary>
    Declare Auto Function PlaySound Lib "winmm.dll" (ByVal lpszSoundName As String, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer
End Module
