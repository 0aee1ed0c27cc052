<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One test for each part of the game, played through the keys on the running program.
Public Class PlayTests
    ''' <summary>
    ''' Expected colours as 24-bit RGB, since Game.Pixel drops the alpha byte: the menu background
    ''' at 400,100, the menu cursor at 170,340 and the credits background at 400,100.
    ''' </summary>
    Private Const MenuColour As Integer = &H1F3F8F, CursorColour As Integer = &HFFD700, AboutColour As Integer = &H6F2F8F
    ''' <summary>
    ''' The end screen's colour at 400,400 for each result: equal scores, player 2 ahead, player 1
    ''' ahead.
    ''' </summary>
    Private Const TieColour As Integer = &H7F7F7F, Player2WinsColour As Integer = &H8F1F1F, Player1WinsColour As Integer = &H1F7F1F

    <Fact>
    Public Sub Start()
        Using game As New Game()
            ' The stub's Init sets the form's client size from the width and height the program
            ' passes in, so this checks those two numbers.
            Assert.Equal(New Size(800, 700), game.Form.ClientSize)
            Assert.Equal(New Point(160, 330), game.Value("puntocursor"))
            ' Game's constructor returns once the theme is played, before the render loop has put
            ' a frame on screen, so the colour is polled rather than read once.
            Game.WaitFor(Function() game.Pixel(400, 100) = MenuColour)
            ' The cursor starts on the first menu entry at 160,330, and 170,340 lies ten pixels
            ' inside it.
            Assert.Equal(CursorColour, game.Pixel(170, 340))
            ' The stub's MUSIC_Play writes "(looping)" only when asked to loop, so this requires
            ' the theme to be started looped.
            Assert.Contains("theme.mp3 (looping)", game.Output.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub Menu()
        Using game As New Game()
            ' Up from the first entry wraps to the last. The four entries, top to bottom, sit at
            ' 160,330, 270,370, 320,405 and 330,440. Each Press holds the key 150 ms and must
            ' still move the cursor by one step only.
            game.Press(Keys.Up)
            Assert.Equal(New Point(330, 440), game.Value("puntocursor"))
            game.Press(Keys.Down)
            Assert.Equal(New Point(160, 330), game.Value("puntocursor"))
            game.Press(Keys.Down)
            Assert.Equal(New Point(270, 370), game.Value("puntocursor"))
            game.Press(Keys.Down)
            Assert.Equal(New Point(320, 405), game.Value("puntocursor"))
            ' Return on the third entry opens the credits screen.
            game.Press(Keys.Return)
            Assert.Equal("about", game.Value("pantalla"))
        End Using
    End Sub

    <Fact>
    Public Sub OnePlayerMatch()
        Using game As New Game()
            ' Return on the first entry starts the one-player match.
            game.Press(Keys.Return)
            Assert.Equal("juego1", game.Value("pantalla"))
            ' contadorInicial is True while the start countdown runs, and the countdown must end
            ' within 7 seconds.
            Game.WaitFor(Function() Not game.Value("contadorInicial"), 7)
            Dim played As String = game.Output.ToString()
            ' Splitting on a name gives one more piece than the name has plays. So this asks for
            ' exactly three start1.mp3 plays, all of them before start2.mp3.
            Assert.Equal(3, played.Split(New String() {"start1.mp3"}, StringSplitOptions.None).Length - 1)
            Assert.True(played.LastIndexOf("start1.mp3") < played.IndexOf("start2.mp3"))
            ' The match clock must tick once within 2 seconds of the countdown's end.
            Game.WaitFor(Function() game.Value("tiempo") = 99, 2)
            ' By then the computer's paddle, player 2, must have left its starting Y of 270 on its
            ' own.
            Assert.NotEqual(270, game.Value("player2").punto.Y)
            Dim before As Integer = game.Value("player1").punto.Y
            ' In one-player mode the Up arrow drives player 1.
            game.Press(Keys.Up, 300)
            Assert.True(game.Value("player1").punto.Y < before)
            ' Escape leaves the match for the menu, sets contini to 4 and puts the paddle back at
            ' Y 270.
            game.Press(Keys.Escape)
            Assert.Equal("inicio", game.Value("pantalla"))
            Assert.Equal(4, game.Value("contini"))
            Assert.Equal(270, game.Value("player1").punto.Y)
        End Using
    End Sub

    <Fact>
    Public Sub TwoPlayerMatch()
        Using game As New Game()
            ' Down, then Return, picks the second entry, the two-player match.
            game.Press(Keys.Down)
            game.Press(Keys.Return)
            Assert.Equal("juego2", game.Value("pantalla"))
            ' In two-player mode A and Z drive paddle 1 and the arrows drive paddle 2, so pressing
            ' A must leave paddle 2 where it was.
            game.Press(Keys.A, 300)
            Dim player1Y As Integer = game.Value("player1").punto.Y
            Assert.True(player1Y < 270)
            Assert.Equal(270, game.Value("player2").punto.Y)
            ' The paddle keeps moving after a key is released and is slowed by friction (see
            ' RuleTests). Z is therefore held twice as long as A was, so that the paddle ends
            ' below player1Y.
            game.Press(Keys.Z, 600)
            Assert.True(game.Value("player1").punto.Y > player1Y)
            game.Press(Keys.Down, 300)
            Dim player2Y As Integer = game.Value("player2").punto.Y
            Assert.True(player2Y > 270)
            game.Press(Keys.Up, 600)
            Assert.True(game.Value("player2").punto.Y < player2Y)
        End Using
    End Sub

    <Fact>
    Public Sub MatchRules()
        Using game As New Game()
            game.Press(Keys.Down)
            game.Press(Keys.Return)
            ' Past the countdown: ball 1 heads left into block 19 after player 1 touched it, and
            ' ball 2 heads right above paddle 2.
            game.OnFormThread(Sub()
                                  ' Setting contadorInicial to False skips the countdown. This
                                  ' runs on the form thread, so the new positions land between two
                                  ' frames.
                                  game.Assign("contadorInicial", False)
                                  Dim bola1 As Bola = game.Value("bola1"), bola2 As Bola = game.Value("bola2")
                                  bola1.punto = New Point(444, 110)
                                  bola1.last = 1
                                  bola2.punto = New Point(700, 50)
                              End Sub)
            ' Three points: one for player 1 as the last toucher of block 19, and two for ball 2
            ' getting past paddle 2, as RuleTests counts them.
            Game.WaitFor(Function() game.Value("player1").score >= 3, 2)
            Assert.Equal(3, game.Value("player1").score)
            Assert.Equal(0, game.Value("player2").score)
            ' Depending on how many frames have run, the hit block is either still in its
            ' destruction animation or already hidden.
            Assert.True(game.Value("bloques")(19).anim > 0 OrElse Not game.Value("bloques")(19).visible)
            Assert.Contains("choqueB.wav", game.Output.ToString())
            ' x1 and angulo are only required to differ from -2200 and 0 once play has run.
            Assert.NotEqual(-2200, game.Value("x1"))
            Assert.NotEqual(0.0, game.Value("angulo"))
        End Using
    End Sub

    <Fact>
    Public Sub ClockAndEndScreen()
        Using game As New Game()
            game.Press(Keys.Return)
            game.OnFormThread(Sub()
                                  game.Assign("contadorInicial", False)
                                  ' With the countdown skipped and the clock set to 10, the last
                                  ' seconds can be checked at once.
                                  game.Assign("tiempo", 10)
                              End Sub)
            Game.WaitFor(Function() game.Value("tiempo") = 9, 2)
            ' The clock colour is read on the form thread between frames: it must be red (ARGB
            ' FFFF0000) at 9 and white at 8.
            game.OnFormThread(Sub() Assert.Equal(&HFFFF0000, game.Value("colour")))
            Game.WaitFor(Function() game.Value("tiempo") = 8, 2)
            game.OnFormThread(Sub() Assert.Equal(&HFFFFFFFF, game.Value("colour")))
            game.OnFormThread(Sub()
                                  ' A clock of 1 ends the match within a tick. The end screen then
                                  ' follows later score changes: player 1 wins at 50 to 0, player
                                  ' 2 at 50 to 60, and 60 to 60 is a tie.
                                  game.Assign("tiempo", 1)
                                  game.Value("player1").score = 50
                              End Sub)
            Game.WaitFor(Function() game.Pixel(400, 400) = Player1WinsColour)
            game.OnFormThread(Sub() game.Value("player2").score = 60)
            Game.WaitFor(Function() game.Pixel(400, 400) = Player2WinsColour)
            game.OnFormThread(Sub() game.Value("player1").score = 60)
            Game.WaitFor(Function() game.Pixel(400, 400) = TieColour)
            ' Return on the end screen goes back to the menu and clears the scores.
            game.Press(Keys.Return)
            Assert.Equal("inicio", game.Value("pantalla"))
            Assert.Equal(0, game.Value("player1").score)
        End Using
    End Sub

    <Fact>
    Public Sub Credits()
        Using game As New Game()
            game.Press(Keys.Down)
            game.Press(Keys.Down)
            ' Down twice reaches the third entry. Return opens the credits, and Return again
            ' closes them.
            game.Press(Keys.Return)
            Game.WaitFor(Function() game.Pixel(400, 100) = AboutColour)
            game.Press(Keys.Return)
            Game.WaitFor(Function() game.Pixel(400, 100) = MenuColour)
        End Using
    End Sub

    <Fact>
    Public Sub ExitFromMenu()
        Using game As New Game()
            ' Up from the first entry wraps to the last entry, which quits the program.
            game.Press(Keys.Up)
            game.Press(Keys.Return)
            Assert.True(game.Ended())
            ' After Main returns, the closed form's fields can still be read through reflection.
            ' The render flag must be off and both the graphics and the audio objects set to
            ' Nothing. Dispose then skips closing the form, since it is already disposed.
            Assert.False(game.Value("Render"))
            Assert.Null(game.Value("Graphics"))
            Assert.Null(game.Value("Audio"))
        End Using
    End Sub
End Class
