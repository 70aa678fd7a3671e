Imports System.IO
Imports Xunit

' Console is global: the tests that redirect it share one collection, so they never run in parallel.
<Collection("Console")>
Public Class GuessNumTests
    ''' <summary>
    ''' Points Console input at a reader over the given text and Console output at a new writer,
    ''' which is returned so the test can read all printed text; the collection attribute keeps
    ''' these global swaps from overlapping between tests.
    ''' </summary>
    Private Shared Function Redirect(ByVal input As String) As StringWriter
        Dim Output As New StringWriter()
        Console.SetIn(New StringReader(input))
        Console.SetOut(Output)
        Return Output
    End Function

    <Fact>
    Public Sub GuessOnce_ScoresAGuessAndEndsOnTheSecret()
        Dim Gn As New GnNumber(4)
        Dim S As String = Gn.NumberS
        ' The secret has four distinct digits, so swapping them pairwise keeps every digit but
        ' puts none in place, which scores 0A4B; the secret itself then ends the game.
        Dim Output As StringWriter = Redirect(S(1) & S(0) & S(3) & S(2) & vbLf & S & vbLf)
        Dim Game As New GuessNum()

        ' GuessOnce returns True when play continues and False once the game ends, whether by the
        ' secret or by empty input.
        Assert.True(Game.GuessOnce(Gn))
        Assert.False(Game.GuessOnce(Gn))
        Assert.Equal("Your guess? 0A4B" & Environment.NewLine &
                     "Your guess? Bingo!  The number is: " & S & "." & Environment.NewLine, Output.ToString())
    End Sub

    <Theory>
    <InlineData(vbLf)>
    <InlineData("")>
    Public Sub GuessOnce_QuitsOnAnEmptyLineOrEndOfInput(ByVal input As String)
        Dim Output As StringWriter = Redirect(input)

        Assert.False(New GuessNum().GuessOnce(New GnNumber(4)))
        Assert.Equal("Your guess? Empty input, quitting." & Environment.NewLine, Output.ToString())
    End Sub

    ''' <summary>
    ''' Each round quits on its empty guess, and the next line answers the replay prompt: "y" and
    ''' "YeS" continue and "no" stops, giving 3 prompts; in the second case the input ends at the
    ''' second prompt.
    ''' </summary>
    <Theory>
    <InlineData(vbLf & "y" & vbLf & vbLf & "YeS" & vbLf & vbLf & "no" & vbLf, 3)>
    <InlineData(vbLf & "Y" & vbLf, 2)>
    Public Sub DoGuessLoop_PlaysAgainOnlyOnYOrYes(ByVal input As String, ByVal rounds As Integer)
        Dim Output As StringWriter = Redirect(input)

        Call New GuessNum().DoGuessLoop()
        ' Splitting on the prompt yields one more piece than there are prompts.
        Assert.Equal(rounds, Output.ToString().Split("Do you want to play again [Y/N]? ").Length - 1)
    End Sub
End Class

Public Class GnNumberTests
    <Fact>
    Public Sub ScoringCountsRepeatsAndOnlyTheGuessedPositions()
        Dim Gn As New GnNumber(4)

        Assert.Matches("^[0-9]{4}$", Gn.NumberS)
        Assert.Equal(4, Gn.NumberS.Distinct().Count())
        Assert.Equal(3, GnNumber.ComputeBCount("1234", "2211"))
        ' This two-digit guess has the secret's first digit in place (1 A) and its third digit at
        ' the wrong position (1 B), and the unguessed positions add nothing.
        Gn.UserGuess = Gn.NumberS(0) & Gn.NumberS(2)
        Gn.JudgeMatch()
        Assert.Equal(1, Gn.MatchACount)
        Assert.Equal(1, Gn.MatchBCount)
    End Sub
End Class

Public Class ProgramTests
    <Fact>
    Public Sub Main_PlaysThenEchoesKeysInTheCoffeeBreak()
        Dim Info As New ProcessStartInfo("dotnet", Path.Combine(AppContext.BaseDirectory, "Games.dll"))
        Dim Shown As String = ""
        Dim Line As String

        Info.RedirectStandardInput = True
        Info.RedirectStandardOutput = True
        ' The child searches for native libraries in the stubs folder four levels above the test
        ' output.
        Info.Environment("LD_LIBRARY_PATH") = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../stubs"))
        Using Game As Process = Process.Start(Info)
            Game.StandardInput.Write("0123" & vbLf & vbLf & "n" & vbLf)
            Game.StandardInput.Flush()
            Do
                Line = Game.StandardOutput.ReadLine()
                Shown &= Line & vbLf
            Loop Until Line Is Nothing OrElse Line = "Now you can type some characters for fun."
            Assert.StartsWith("Welcome to Midenia's Cai Shuzi (guess number) game.", Shown)
            Assert.Contains("The length of the digit sequence is 4.", Shown)
            Game.StandardInput.Write("hi!" & vbLf)
            Game.StandardInput.Flush()
            ' The 30-second limit makes a hung child fail the test instead of stalling it.
            Assert.True(Game.WaitForExit(30 * 1000))
            Assert.StartsWith("hi!" & vbLf & "Coffee ready to serve.  Enjoy!" & vbLf, Game.StandardOutput.ReadToEnd())
            Assert.Equal(0, Game.ExitCode)
        End Using
    End Sub
End Class
