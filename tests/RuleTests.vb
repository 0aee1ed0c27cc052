' The rules that play rests on. Colision and Bloque reach the form's sounds and images through
' its default instance, so each test runs on the form's own thread of a started program.
Public Class RuleTests
    ''' <summary>
    ''' Builds a player the way the form does, on the form's own graphics object. The stub's
    ''' MAP_Load turns the backslashes in the path into the platform's separator.
    ''' </summary>
    Private Shared Function NewPlayer(ByVal game As Game, ByVal number As Integer) As Player
        Return New Player(game.Value("Graphics"), "\ImagenesPongarka\player" & number & ".png", number)
    End Function

    ''' <summary>
    ''' The owner, 1 or 2, decides where the ball restarts after a miss and which way it moves then,
    ''' as the miss test below shows.
    ''' </summary>
    Private Shared Function NewBall(ByVal game As Game, ByVal owner As Integer) As Bola
        Return New Bola(game.Value("Graphics"), "\ImagenesPongarka\bola.png", owner)
    End Function

    ''' <summary>
    ''' A block at X 360 and the given Y with a bonus attached. The block is returned through the
    ''' function's own name.
    ''' </summary>
    Private Shared Function NewBlockWithBonus(ByVal game As Game, ByVal y As Integer) As Bloque
        NewBlockWithBonus = New Bloque(game.Value("Graphics"), "\ImagenesPongarka\bloque1.png", 360, y)
        NewBlockWithBonus.crearBonus(game.Value("Graphics"), "\ImagenesPongarka\bonusV.png")
    End Function

    <Fact>
    Public Sub BallBouncesOffCeilingFloorAndPaddles()
        Using game As New Game()
            game.OnFormThread(
                Sub()
                    Dim player1 As Player = NewPlayer(game, 1), player2 As Player = NewPlayer(game, 2)
                    ' 575 lies past the floor and -5 past the ceiling. In both cases movy is
                    ' expected to end at -2.
                    For Each y As Integer In {575, -5}
                        Dim bola As Bola = NewBall(game, 1)
                        bola.punto = New Point(300, y)
                        ' Call is needed to run a method on a New expression as a statement. No
                        ' blocks are passed, so only walls and paddles can be hit.
                        Call New Colision().CalcularColision(player1, player2, bola, New Bloque() {})
                        Assert.Equal(-2.0, bola.movy)
                    Next
                    ' Both paddles stand at Y 270; the ball meets the face of paddle 1 at X 20 and of
                    ' paddle 2 at X 758, in the top 30 px, the middle or the bottom 30 px.
                    Dim hits As (paddle As Integer, x As Integer, y As Integer, movy As Double)() =
                        {(1, 20, 265, -1.0), (1, 20, 300, 2.0), (1, 20, 340, 5.0), (2, 758, 265, -1.0), (2, 758, 300, 2.0), (2, 758, 340, 5.0)}
                    For Each hit In hits
                        Dim bola As Bola = NewBall(game, hit.paddle)
                        ' movx is private, so it is read by reflection before the hit. This lets
                        ' the test check that the hit only reverses it.
                        Dim movx As Double = game.Value("movx", bola)
                        bola.punto = New Point(hit.x, hit.y)
                        Call New Colision().CalcularColision(player1, player2, bola, New Bloque() {})
                        Assert.Equal(-movx, game.Value("movx", bola))
                        Assert.Equal(hit.movy, bola.movy)
                        ' The paddle that returned the ball becomes its last toucher, the player
                        ' who gets points for blocks.
                        Assert.Equal(hit.paddle, bola.last)
                    Next
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub BallPastAPaddleScoresTwoForTheOtherPlayerAndRestarts()
        Using game As New Game()
            game.OnFormThread(
                Sub()
                    ' An owner-1 ball lost past the left edge at X -30 scores 2 for player 2 and
                    ' restarts at 300,300 with movx -4. An owner-2 ball past the right edge at X
                    ' 810 scores 2 for player 1 and restarts at 500,300 with movx 4. Y 400 keeps
                    ' the ball clear of both paddles.
                    Dim misses As (owner As Integer, x As Integer, start As Point, movx As Double)() =
                        {(1, -30, New Point(300, 300), -4.0), (2, 810, New Point(500, 300), 4.0)}
                    For Each miss In misses
                        ' Fresh players for each case, so the scores count only this miss.
                        Dim player1 As Player = NewPlayer(game, 1), player2 As Player = NewPlayer(game, 2)
                        Dim bola As Bola = NewBall(game, miss.owner)
                        ' Called before the miss, so that the movx and movy checked afterwards can
                        ' only come from the restart.
                        bola.cambioHorizontalEspecial(3)
                        bola.punto = New Point(miss.x, 400)
                        Call New Colision().CalcularColision(player1, player2, bola, New Bloque() {})
                        Assert.Equal(If(miss.owner = 1, 2, 0), player2.score)
                        Assert.Equal(If(miss.owner = 2, 2, 0), player1.score)
                        Assert.Equal(miss.start, bola.punto)
                        Assert.Equal(miss.movx, game.Value("movx", bola))
                        Assert.Equal(2.0, bola.movy)
                    Next
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub BlockHitBySidePointScoresForTheLastToucherAndReleasesTheBonus()
        Using game As New Game()
            game.OnFormThread(
                Sub()
                    ' The block stands at 360,200; each ball position puts one side point alone inside
                    ' it: left, top, right, bottom.
                    Dim sides As (ball As Point, acrossX As Boolean)() =
                        {(New Point(370, 220), True), (New Point(355, 290), False), (New Point(342, 240), True), (New Point(355, 185), False)}
                    For Each side In sides
                        ' 0 means nobody has touched the ball yet; 1 and 2 are the players.
                        For last As Integer = 0 To 2
                            Dim player1 As Player = NewPlayer(game, 1), player2 As Player = NewPlayer(game, 2)
                            Dim bloque As Bloque = NewBlockWithBonus(game, 200)
                            Dim bola As Bola = NewBall(game, 1)
                            bola.punto = side.ball
                            bola.last = last
                            Call New Colision().CalcularColision(player1, player2, bola, New Bloque() {bloque})
                            ' anim 1 is the first step of the destruction animation, which starts
                            ' whether or not anyone touched the ball.
                            Assert.Equal(1, bloque.anim)
                            ' The expected speeds differ only in sign. A left or right side point
                            ' must leave movx 4 and movy 2; a top or bottom point must leave movx
                            ' -4 and movy -2.
                            Assert.Equal(If(side.acrossX, 4.0, -4.0), game.Value("movx", bola))
                            Assert.Equal(If(side.acrossX, 2.0, -2.0), bola.movy)
                            ' The block's point goes to the last toucher alone. With no toucher,
                            ' no one scores and the bonus stays hidden.
                            Assert.Equal(If(last = 1, 1, 0), player1.score)
                            Assert.Equal(If(last = 2, 1, 0), player2.score)
                            Assert.Equal(last <> 0, bloque.bonusvisible)
                            ' The released bonus moves toward the toucher's side: -1 toward paddle
                            ' 1 on the left, 1 toward paddle 2 on the right. A movBonus of 1 moves
                            ' X by one pixel per step, as the destruction test shows.
                            If last <> 0 Then Assert.Equal(If(last = 1, -1, 1), bloque.movBonus)
                        Next
                    Next
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub BonusCaughtByAPaddleScoresThreeAndIsLostPastTheEdges()
        Using game As New Game()
            game.OnFormThread(
                Sub()
                    ' X 10 and 780 at Y 300 meet paddle 1 and paddle 2, which stand at Y 270. X -1
                    ' and 821 at Y 100 are past the edges and clear of both paddles. The bonus
                    ' disappears in every case, but only a catch scores 3.
                    Dim bonuses As (x As Integer, y As Integer, score1 As Integer, score2 As Integer)() =
                        {(10, 300, 3, 0), (780, 300, 0, 3), (-1, 100, 0, 0), (821, 100, 0, 0)}
                    For Each bonus In bonuses
                        Dim player1 As Player = NewPlayer(game, 1), player2 As Player = NewPlayer(game, 2)
                        Dim bloque As Bloque = NewBlockWithBonus(game, 0)
                        ' The block is hidden so that only the bonus can be hit. The fresh ball is
                        ' passed only because CalcularColision needs one.
                        bloque.visible = False
                        bloque.bonusvisible = True
                        bloque.cajaBonus.X = bonus.x
                        bloque.cajaBonus.Y = bonus.y
                        Call New Colision().CalcularColision(player1, player2, NewBall(game, 1), New Bloque() {bloque})
                        Assert.False(bloque.bonusvisible)
                        Assert.Equal(bonus.score1, player1.score)
                        Assert.Equal(bonus.score2, player2.score)
                    Next
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub PaddleAcceleratesToItsCapStopsByFrictionAndStaysOnTheField()
        Using game As New Game()
            game.OnFormThread(
                Sub()
                    Dim player As Player = NewPlayer(game, 1)
                    ' Down first, then up, with every check mirrored by the sign of direction.
                    For Each direction As Integer In {1, -1}
                        For i As Integer = 1 To 40
                            If direction = 1 Then player.irAbajo() Else player.irArriba()
                        Next
                        ' Forty pushes are enough to reach the speed cap, which must lie between
                        ' 4.5 and 4.7.
                        Assert.InRange(direction * CDbl(game.Value("accel", player)), 4.5, 4.7)
                        ' Five frames of friction bring about 4.6 down to about 3, roughly 0.3 per
                        ' frame.
                        For i As Integer = 1 To 5
                            player.sinMov()
                        Next
                        Assert.InRange(direction * CDbl(game.Value("accel", player)), 2.9, 3.2)
                        ' Fifteen more frames must bring the speed to exactly 0, so friction stops
                        ' at zero and does not carry on into the opposite direction.
                        For i As Integer = 1 To 15
                            player.sinMov()
                        Next
                        Assert.Equal(0.0, game.Value("accel", player))
                    Next
                    ' One step down from 495 is clamped at 490, the lowest position the paddle may
                    ' take, and the clamp zeroes its speed.
                    player.punto.Y = 495
                    player.irAbajo()
                    player.actualizar()
                    Assert.Equal(490, player.punto.Y)
                    Assert.Equal(0.0, game.Value("accel", player))
                    ' In the same way, 5 is pushed back to 10, so the paddle's Y stays within 10
                    ' to 490.
                    player.punto.Y = 5
                    For i As Integer = 1 To 5
                        player.irArriba()
                    Next
                    player.actualizar()
                    Assert.Equal(10, player.punto.Y)
                    Assert.Equal(0.0, game.Value("accel", player))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DestroyedBlockAnimatesHidesAndItsBonusDrifts()
        Using game As New Game()
            game.OnFormThread(
                Sub()
                    Dim bloque As Bloque = NewBlockWithBonus(game, 0)
                    Dim firstImage As Integer = bloque.bloqueIMG
                    ' destruir zeroes the hit box at once, so the block cannot be hit again while
                    ' it animates.
                    bloque.destruir()
                    Assert.Equal(0, bloque.caja.Width)
                    Assert.Equal(0, bloque.caja.Height)
                    Dim images As New List(Of Integer)
                    ' animar is called until anim falls back to 0, which takes 75 steps. The first
                    ' 28 steps keep the original image, imgalt2 shows from step 29, imgalt3 by
                    ' step 59, and the block ends hidden.
                    Do
                        bloque.animar()
                        images.Add(bloque.bloqueIMG)
                    Loop While bloque.anim > 0
                    Assert.Equal(75, images.Count)
                    Assert.Equal(firstImage, images(27))
                    Assert.Equal(bloque.imgalt2, images(28))
                    Assert.Equal(bloque.imgalt3, images(58))
                    Assert.False(bloque.visible)
                    ' With movBonus at 1, each actualizarBonus moves the bonus one pixel right, so
                    ' 30 steps take it from X 360 to 390. The bonus's box follows the point's Y.
                    bloque.movBonus = 1
                    For i As Integer = 1 To 30
                        bloque.actualizarBonus()
                    Next
                    Assert.Equal(New Point(390, bloque.puntoBonus.Y), New Point(bloque.cajaBonus.X, bloque.cajaBonus.Y))
                    Assert.True(bloque.puntoBonus.Y > 50)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ComputerPaddleFollowsTheBallWithTheLargerX()
        Using game As New Game()
            ' A one-player match, so player 2 is the computer's paddle, which TimerTeclado_Tick
            ' drives.
            game.Press(Keys.Return)
            game.OnFormThread(
                Sub()
                    Dim player2 As Player = game.Value("player2")
                    ' The paddle stands at Y 200, so it holds still while the ball's Y is 240 to 260.
                    Dim balls As (x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, accel As Double)() =
                        {(600, 150, 500, 500, 0.8), (500, 150, 600, 300, 1.2), (600, 250, 500, 100, 0.7)}
                    ' The paddle follows whichever ball has the larger X. Ball 1 at Y 150 is above
                    ' the paddle and lowers accel from 1.0 to 0.8. Ball 2 at Y 300 is below and
                    ' raises it to 1.2. Ball 1 at Y 250 lies inside the still band, so friction
                    ' takes it to 0.7. That makes a follow step 0.2 and a friction step 0.3.
                    For Each follow In balls
                        player2.punto.Y = 200
                        game.Assign("accel", 1.0, player2)
                        CType(game.Value("bola1"), Bola).punto = New Point(follow.x1, follow.y1)
                        CType(game.Value("bola2"), Bola).punto = New Point(follow.x2, follow.y2)
                        ' The timer's handler is called directly, once, on the form thread, rather
                        ' than waiting for the timer.
                        game.CallForm("TimerTeclado_Tick", Nothing, EventArgs.Empty)
                        ' Compared to 6 decimal places, because results such as 1.0 - 0.2 are not
                        ' exact in floating point.
                        Assert.Equal(follow.accel, CDbl(game.Value("accel", player2)), 6)
                    Next
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DestroyedBlocksRespawnIntoEveryFreeSlot()
        Using game As New Game()
            game.OnFormThread(
                Sub()
                    ' Every block and every bonus is cleared first, and then only block 0's bonus
                    ' is put back out.
                    Dim bloques As Bloque() = game.Value("bloques")
                    For Each bloque As Bloque In bloques
                        bloque.visible = False
                        bloque.bonusvisible = False
                    Next
                    Dim withBonusOut As Bloque = bloques(0)
                    withBonusOut.bonusvisible = True
                    ' 500 direct calls to the second timer's handler take the place of its ticks,
                    ' which is enough for every free slot to be refilled.
                    For i As Integer = 1 To 500
                        game.CallForm("Timer2_Tick", Nothing, EventArgs.Empty)
                    Next
                    ' Slot 0 keeps the same object while its bonus is still out, and every other
                    ' slot must hold a visible block.
                    Assert.Same(withBonusOut, bloques(0))
                    For i As Integer = 1 To bloques.Length - 1
                        Assert.True(bloques(i).visible, "slot " & i & " was not refilled")
                    Next
                End Sub)
        End Using
    End Sub
End Class
