' Holds one secret digit string and scores guesses against it. The constructor shuffles the digits
' 0 to 9 and keeps a prefix, so for lengths up to ten no digit repeats. Set UserGuess, call
' JudgeMatch, then read MatchACount and MatchBCount, which keep their values until the next
' JudgeMatch.
Option Strict On
Option Explicit On

Public Class GnNumber
    Sub New(ByVal length As Integer)
        myNumS = GenerateAsString(length)
    End Sub

    Public Sub JudgeMatch()
        Dim ACount As Integer
        Dim BCount As Integer
        Dim I As Integer

        ACount = 0
        ' A counts same-position matches over the shorter string: secret 1234 and guess 1325 match
        ' only at index 0, so A is 1.
        For I = 0 To Math.Min(myGuess.Length() - 1, myNumS.Length() - 1)
            If myGuess.Chars(I) = myNumS.Chars(I) Then
                ACount += 1
            End If
        Next
        BCount = ComputeBCount(myNumS, myGuess)

        ' Publize.
        myACount = ACount : myBCount = BCount
    End Sub

    Private Shared Function GenerateAsString(ByVal length As Integer) As String
        Dim Arr(0 To 10) As Char
        Dim I, J As Integer
        Dim Tmp As Char
        Dim Result As String

        For I = 0 To 9
            Arr(I) = Chr(Asc("0"c) + I)
        Next
        For I = 0 To 9
            J = CInt(Int(Rnd() * (10 - I)))
            Tmp = Arr(I)
            Arr(I) = Arr(9 - J)
            Arr(9 - J) = Tmp
        Next
        Result = ""
        For I = 0 To length - 1
            Result &= Arr(I)
        Next
        GenerateAsString = Result
    End Function

    Public Shared Function ComputeBCount( _
        ByVal numS As String, ByVal guess As String) _
        As Integer
        Dim Temp As String
        Dim I As Integer, J As Integer
        Dim Count As Integer

        Temp = ""
        ' Only guess characters that miss their own position are kept, so a digit already counted
        ' in A is not counted again as B.
        For I = 0 To Math.Min(guess.Length() - 1, numS.Length() - 1)
            If guess.Chars(I) <> numS.Chars(I) Then
                Temp &= guess.Chars(I)
            End If
        Next

        Count = 0
        For I = 0 To Temp.Length() - 1
            For J = 0 To numS.Length() - 1
                If numS(J) = Temp(I) Then
                    Exit For
                End If
            Next
            ' J ends equal to numS.Length when nothing matched. For 1234 and 1325 the kept
            ' characters 3, 2 and 5 give B of 2, and a repeated guess digit counts each time.
            If J < numS.Length() Then
                Count += 1
            End If
        Next

        ComputeBCount = Count
    End Function

    Public ReadOnly Property NumberS() As String
        Get
            Return myNumS
        End Get
    End Property

    Public Property UserGuess() As String
        Get
            UserGuess = myGuess
        End Get
        Set(ByVal Value As String)
            myGuess = Value
        End Set
    End Property

    Public ReadOnly Property MatchACount() As Integer
        Get
            Return myACount
        End Get
    End Property

    Public ReadOnly Property MatchBCount() As Integer
        Get
            Return myBCount
        End Get
    End Property

    Private myNumS As String
    Private myGuess As String
    Private myACount As Integer
    Private myBCount As Integer
End Class
