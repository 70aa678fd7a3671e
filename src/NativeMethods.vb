' Declares the Win32 console and wait functions, constants and record layouts that PacMan uses to
' poll keyboard input. The structures mirror the native INPUT_RECORD with only its key-event union
' member, so every event type lands in the same bytes and EventType must be checked before
' KeyEvent is read.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

Public Class NativeMethods
    ''' <summary>
    ''' The Unicode char set makes uChar a two-byte WCHAR, so the fields total 16 bytes with
    ''' four-byte alignment.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure KEY_EVENT_RECORD
        Public bKeyDown As Integer
        Public wRepeatCount As Short
        Public wVirtualKeyCode As Short
        Public wVirtualScanCode As Short
        Public uChar As Char
        Public dwControlKeyState As Integer
    End Structure
    Public Structure INPUT_RECORD_KEY
        ''' <summary>
        ''' VB structures default to sequential layout, so two bytes of padding put KeyEvent at
        ''' offset 4 and make the record 20 bytes, the native INPUT_RECORD size.
        ''' </summary>
        Public EventType As Short
        Public KeyEvent As KEY_EVENT_RECORD
    End Structure
    Public Const STD_INPUT_HANDLE As Integer = -10
    Public Const KEY_EVENT As Short = &H1S
    ''' <summary>
    ''' These are bit flags of dwControlKeyState, and several can be set at once.
    ''' </summary>
    Public Const CAPSLOCK_ON As Integer = &H80
    Public Const ENHANCED_KEY As Integer = &H100
    Public Const LEFT_ALT_PRESSED As Integer = &H2
    Public Const LEFT_CTRL_PRESSED As Integer = &H8
    Public Const NUMLOCK_ON As Integer = &H20
    Public Const RIGHT_ALT_PRESSED As Integer = &H1
    Public Const RIGHT_CTRL_PRESSED As Integer = &H4
    Public Const SCROLLLOCK_ON As Integer = &H40
    Public Const SHIFT_PRESSED As Integer = &H10

    Public Shared INVALID_HANDLE_VALUE As IntPtr
    ' The following values are from Win32 include file winbase.h
    Public Const WAIT_OBJECT_0 As Int32 = 0 ' wait successfully completed
    ''' <summary>
    ''' WAIT_FAILED and INFINITE both hold the bit pattern 0xFFFFFFFF read as a signed Int32.
    ''' </summary>
    Public Const WAIT_FAILED As Int32 = -1 ' wait failed
    Public Const INFINITE As Int32 = -1 ' infinite timeout 
    ''' <summary>
    ''' Declare statements record the last Win32 error, which the parameterless Win32Exception in
    ''' PacMan reads. ReadConsoleInput removes records and PeekConsoleInput leaves them in place;
    ''' one structure passed ByRef with nLength 1 is a one-record buffer, and both return 0 on
    ''' failure.
    ''' </summary>
    Public Declare Unicode Function ReadConsoleInput Lib "kernel32.dll" _
        Alias "ReadConsoleInputW" _
        (ByVal hConsoleInput As IntPtr, ByRef lpBuffer As INPUT_RECORD_KEY, _
        ByVal nLength As Integer, ByRef lpNumberOfEventsRead As Integer) _
        As Integer

    Public Declare Unicode Function PeekConsoleInput Lib "kernel32.dll" _
        Alias "PeekConsoleInputW" _
        (ByVal hConsoleInput As IntPtr, ByRef lpBuffer As INPUT_RECORD_KEY, _
        ByVal nLength As Integer, ByRef lpNumberOfEventsRead As Integer) _
        As Integer

    Public Declare Auto Function GetStdHandle Lib "kernel32.dll" _
        (ByVal nStdHandle As Integer) _
        As IntPtr

    ''' <summary>
    ''' On a console input handle the wait ends when unread input events exist or when the timeout
    ''' in milliseconds passes.
    ''' </summary>
    Public Declare Auto Function WaitForSingleObject Lib "kernel32.dll" _
        (ByVal hHandle As IntPtr, ByVal dwMilliseconds As Int32) _
        As Int32
End Class
