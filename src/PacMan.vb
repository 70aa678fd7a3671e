' Echoes typed characters on a background thread while the main thread is busy. The constructor
' starts the thread at once; it polls console input and prints plain key presses until EndFlag is
' set, then sets Ended. SignalEndAndWait drives that handshake from the other side, and both flags
' go through locked properties because two threads share them.
Imports System
Imports System.Threading
Imports Games.NativeMethods
Imports System.ComponentModel

Public Class PacMan
    Sub New()
        EndFlag = False
        Ended = False
        myThread = New Thread(AddressOf GoPacMan)
        myThread.Start()
    End Sub

    Public Sub GoPacMan()
        Dim Handle As IntPtr
        Dim waitResult As Integer

        Handle = GetStdHandle(STD_INPUT_HANDLE)
        If Handle.Equals(NativeMethods.INVALID_HANDLE_VALUE) Then
            Throw New Win32Exception() ' passes last win32 error code.
        End If

        Do While Not EndFlag
            ' The one-second timeout makes the loop recheck EndFlag at least once a second even
            ' with no input, so stopping can take up to about that long.
            waitResult = WaitForSingleObject(Handle, 1 * 1000) ' 1 sec
            If waitResult = WAIT_FAILED Then
                Throw New Win32Exception() ' passes last win32 error code.
            End If

            ' This also runs after a timeout; the peek then finds no record and nothing is read.
            AutoReadAndShowChar(Handle)
        Loop

        Ended = True
    End Sub

    Private Sub AutoReadAndShowChar(ByVal stdIn As IntPtr)
        Dim records As INPUT_RECORD_KEY
        Dim check As Integer, numRead As Integer

        ' Peek
        check = PeekConsoleInput(stdIn, records, 1, numRead)
        If check = 0 Then
            Throw New Win32Exception() ' passes last win32 error code.
        End If

        ' Peek leaves the record queued, so it is read below whatever its kind. An unconsumed
        ' mouse, focus or key-up event would make the wait return at once and the peek find the
        ' same record again on every pass.
        If numRead = 1 Then
            ' Read necessary records
            If records.EventType = KEY_EVENT AndAlso _
                records.KeyEvent.bKeyDown <> 0 AndAlso _
                Not HasControlKey(records.KeyEvent.dwControlKeyState) AndAlso _
                records.KeyEvent.uChar <> ControlChars.NullChar Then
                ShowChar(records.KeyEvent.uChar)
            End If
            ' Consume the event.
            check = ReadConsoleInput(stdIn, records, 1, numRead)
            If check = 0 Then
                Throw New Win32Exception()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any set bit counts, lock states included: with NumLock on the state is &amp;H20, this
    ''' returns True and the key is not echoed.
    ''' </summary>
    Private Function HasControlKey(ByVal dwControlKeyState As Integer) As Boolean
        ' For testing purpose only
        If dwControlKeyState <> 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Enter arrives as a carriage return, so it becomes a line break instead of only moving the
    ''' cursor back.
    ''' </summary>
    Private Sub ShowChar(ByVal ch As Char)
        ' Show cooked char
        If ch = ControlChars.Cr Then
            Console.WriteLine()
        Else
            Console.Write(ch)
        End If
    End Sub

    Public Sub SignalEndAndWait()
        ' The spin below rechecks Ended through the lock until the thread sets it after its loop
        ' exits.
        EndFlag = True
        ' Block until the thread raises event
        Do Until Ended
            ' nothing to do for now.
        Loop
    End Sub

    Public Property EndFlag() As Boolean
        Get
            ' SyncLock Me serialises access, so each write from one thread is seen by the other.
            SyncLock Me
                Return myEndFlag
            End SyncLock
        End Get
        Set(ByVal Value As Boolean)
            SyncLock Me
                myEndFlag = Value
            End SyncLock
        End Set
    End Property

    Public Property Ended() As Boolean
        Get
            SyncLock Me
                Return myEnded
            End SyncLock
        End Get
        Set(ByVal Value As Boolean)
            SyncLock Me
                myEnded = Value
            End SyncLock
        End Set
    End Property

    Private myThread As Thread
    Private myEndFlag As Boolean
    Private myEnded As Boolean
End Class
