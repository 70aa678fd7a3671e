' Runs a console guessing game. Main seeds the random generator and then runs the welcome, the
' rounds and the closing pause in that order. Each round makes a fresh GnNumber and reads guesses
' until a blank line or a full match, printing each score in a form such as 1A2B, then asks
' whether to play again.
Option Strict On
Option Explicit On


Public Class GuessNum
    Const NumberLength As Integer = 4

    Sub New()
    End Sub

    Shared Sub Main()
        Dim ob As New GuessNum

        ' Randomize must run before any GnNumber is built, because GenerateAsString draws from
        ' Rnd.
        Randomize()
        ob.RunGame()
    End Sub

    Public Sub RunGame()
        WelcomePlayer()
        ShowConfig()
        DoGuessLoop()
        DrinkCoffee()
    End Sub

    Public Sub WelcomePlayer()
        Console.WriteLine("Welcome to Midenia's Cai Shuzi (guess number) game.")
        Console.WriteLine("The game is very simple: the computer generates a digit sequence.")
        Console.WriteLine("But it doesn't show it to you.  You guess it.")
    End Sub

    Public Sub ShowConfig()
        Console.WriteLine("The length of the digit sequence is {0}.", NumberLength)
    End Sub

    Public Sub DoGuessLoop()
        Dim YesNo As String
        Dim MyNum As GnNumber

        Do
            MyNum = New GnNumber(NumberLength)
            Do While GuessOnce(MyNum)
            Loop
            ' Only y or yes, in any letter case, starts another round with a new secret; any other
            ' answer ends the loop.
            Console.Write("Do you want to play again [Y/N]? ")
            YesNo = Console.ReadLine()
        Loop While LCase(YesNo) = "y" OrElse LCase(YesNo) = "yes"
    End Sub

    ' Return value is "should we continue guess loop or not" status.
    Public Function GuessOnce(ByVal gn As GnNumber) _
        As Boolean

        Dim MyGuess As String

        Console.Write("Your guess? ")
        MyGuess = Console.ReadLine()
        ' ReadLine gives Nothing at end of input, and that is handled as the blank-line quit.
        If MyGuess Is Nothing Then MyGuess = ""
        If MyGuess = "" Then
            Console.WriteLine("Empty input, quitting.")
            Return False ' quit.
        End If
        gn.UserGuess = MyGuess
        gn.JudgeMatch()
        ' A win needs A to equal the configured length, so a round ends only on a full positional
        ' match.
        If gn.MatchACount = NumberLength Then
            Console.WriteLine("Bingo!  The number is: {0}.", gn.NumberS)
            Return False ' quit.
        End If
        Console.WriteLine("{0}A{1}B", gn.MatchACount, gn.MatchBCount)
        Return True ' guess again.
    End Function

    Public Sub DrinkCoffee()
        Dim Pacing As PacMan

        Pacing = New PacMan()
        Console.WriteLine("It's now time for a cup of coffee.")
        Console.WriteLine("Please wait for your coffee to be ready.")
        Console.WriteLine("Now you can type some characters for fun.")
        ' The main thread sleeps while the PacMan thread, started by its constructor above, echoes
        ' keys; SignalEndAndWait then stops that thread before this method returns.
        System.Threading.Thread.Sleep(10 * 1000) ' 10 seconds.  
        ' For testing & demo only.
        Console.WriteLine("Coffee ready to serve.  Enjoy!")
        Console.WriteLine("Hope you like this game and come back later.")
        ' End of game
        Pacing.SignalEndAndWait()
    End Sub

    Public Sub GoPacman()
        Console.Read()
    End Sub
End Class
