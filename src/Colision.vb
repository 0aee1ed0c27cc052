' Resolves one ball's collisions each frame against the top and bottom walls, both paddles and an
' array of blocks, turning them into direction changes, scores and Pongakra notifications.
' CalcularColision first calls ColocarPuntos to rebuild, from current positions, four edge probes
' on the ball plus the paddle face points and rectangles. It then tests the walls, then a paddle
' hit or a missed ball, then every block and its bonus. Only seg keeps its value between calls;
' the point fields are overwritten each time.
Imports dx_lib32

Public Class Colision

    'Variables globales del sistema y los diferentes rectangulos que serviran para identificar las diferentes hitboxes
    Private Sys As dx_lib32.dx_System_Class = New dx_lib32.dx_System_ClassClass
    Private Bola1 As Point  'Izquierda
    Private Bola2 As Point  'Arriba
    Private Bola3 As Point  'Derecha
    Private Bola4 As Point  'Abajo
    ''' <summary>
    ''' p1A and p1B are the top and bottom of player 1's right face (its X plus 19); p2A and p2B are
    ''' the top and bottom of player 2's left face (its own X).
    ''' </summary>
    Private p1A As Point
    Private p1B As Point
    Private p2A As Point
    Private p2B As Point

    ''' <summary>
    ''' Paddle hitboxes, 20 by 100, rebuilt on each call and used only for catching bonuses.
    ''' </summary>
    Private player1c As GFX_Rect
    Private player2c As GFX_Rect

    ''' <summary>
    ''' Only the Y of techo1 and suelo1 is read, so the ball is kept between Y 10 and 590.
    ''' </summary>
    Private techo1 As Point
    Private techo2 As Point
    Private suelo1 As Point
    Private suelo2 As Point

    'Constructor, asigna los puntos de las planchas superior e inferior
    Public Sub New()
        Me.techo1.X = 0
        Me.techo1.Y = 10
        Me.techo2.X = 800
        Me.techo2.Y = 10
        Me.suelo1.X = 0
        Me.suelo1.Y = 590
        Me.suelo2.X = 800
        Me.suelo2.Y = 590
    End Sub

    ''' <summary>
    ''' Kept across calls; while it is False, a wall contact bounces the ball and skips the
    ''' correction branch below.
    ''' </summary>
    Private seg As Boolean = False

    'Sub de Detección de colisiones en la ejecución de la partida
    Public Sub CalcularColision(ByVal player1 As Player, ByVal player2 As Player, ByRef bola As Bola, ByVal bloques() As Bloque)

        Dim cod As Boolean = True
        Dim s As Integer

        ColocarPuntos(bola.punto, player1.punto, player2.punto)

        ' The bottom probe is tested against the floor and the top probe against the ceiling; for
        ' example, Bola4.Y 592 exceeds 590.
        If Bola4.Y > Me.suelo1.Y Or Bola2.Y < Me.techo1.Y Then
            If Me.seg = False Then
                Pongakra.choquePared()
                bola.cambioVertical()
                cod = False
            End If
            If cod = True Then
                If Me.seg And Bola4.Y + bola.movy > Me.suelo1.Y Or Bola2.Y + bola.movy < Me.techo1.Y Then
                    If Bola4.Y > Me.suelo1.Y Then
                        ' Pushes the ball back by its overshoot; for example, Bola4.Y 595 gives
                        ' cambioSeguro(-5).
                        bola.cambioSeguro(-(Bola4.Y - Me.suelo1.Y))
                    End If
                    If Bola2.Y < Me.techo1.Y Then
                        bola.cambioSeguro(Bola4.Y - Me.techo1.Y)
                    End If
                    Me.seg = False
                Else
                    Me.seg = True
                End If
            End If

        End If

        ' The paddle zone is a 10-pixel band around each face: with player 1 at X 5 the face is at
        ' 24, so Bola1.X must lie strictly between 19 and 29.
        If (Bola1.X > p1A.X - 5 And Bola1.X < p1A.X + 5) Or (Bola3.X < p2A.X + 5 And Bola3.X > p2A.X - 5) Then

            ' The left probe must be within the paddle's 100-pixel height and already past its
            ' face, so the bounce only triggers once the probe has crossed the face.
            If Bola1.Y > p1A.Y And Bola1.Y < p1B.Y And Bola1.X < p1A.X Then

                ' Edge hits also steer the ball: the top 30 pixels add -3 to movy and the bottom
                ' 30 add 3. For example, a paddle at Y 270 spans 270 to 370, so the steering zones
                ' are below 300 and above 340; the middle only reverses X.
                If Bola1.Y < p1A.Y + 30 Then
                    bola.cambioHorizontalEspecial(-3)
                ElseIf Bola1.Y > p1B.Y - 30 Then
                    bola.cambioHorizontalEspecial(3)
                Else
                    bola.cambioHorizontal()
                End If
                Pongakra.choqueJugador()
                ' Records who touched the ball last; block points and the bonus direction are
                ' credited to this player.
                bola.last = 1

            End If

            If Bola3.Y > p2A.Y And Bola3.Y < p2B.Y And Bola3.X > p2A.X Then

                If Bola3.Y < p2A.Y + 30 Then
                    bola.cambioHorizontalEspecial(-3)
                ElseIf Bola3.Y > p2B.Y - 30 Then
                    bola.cambioHorizontalEspecial(3)
                Else
                    bola.cambioHorizontal()
                End If
                Pongakra.choqueJugador()
                bola.last = 2

            End If

        ElseIf (Bola1.X < p1A.X - 50) Then

            player2.score += 2
            bola.reinicio()

        ElseIf (Bola3.X > p2A.X + 50) Then

            player1.score += 2
            bola.reinicio()

        End If

        'Repasa los bloques uno a uno a ver si choca con alguno esta linea. Una colision es detectada cuando una esquina de la bola
        'otra el espacio interno del bloque
        For s = 0 To bloques.Length - 1

            ' A released bonus is caught by whichever paddle rectangle it overlaps, with player 1
            ' checked first, for 3 points; drifting outside X 0 to 820 removes it with no score.
            If bloques(s).bonusvisible = True Then

                If Sys.MATH_IntersectRect(Me.player1c, bloques(s).cajaBonus) Then
                    bloques(s).destruirBonus()
                    player1.score += 3
                ElseIf Sys.MATH_IntersectRect(Me.player2c, bloques(s).cajaBonus) Then
                    bloques(s).destruirBonus()
                    player2.score += 3
                ElseIf (bloques(s).cajaBonus.X < 0) Or (bloques(s).cajaBonus.X > 820) Then
                    bloques(s).destruirBonus()
                End If

            End If

            ' Blocks still playing their destruction animation have anim above 0 and are skipped,
            ' so one block cannot score twice.
            If bloques(s).visible = True And bloques(s).anim = 0 Then

                ' Probes are tried in the order left, top, right, bottom, and the first one inside
                ' the block wins, so a block takes at most one hit per call; side probes reverse
                ' X, while top and bottom probes reverse Y.
                If Sys.MATH_PointInRect(Bola1.X, Bola1.Y, bloques(s).caja) Then

                    Pongakra.choqueBloque()
                    bloques(s).destruir()
                    bola.cambioHorizontal()
                    ' If last is neither 1 nor 2, as before any paddle contact, the block is
                    ' destroyed with no points and its bonus never becomes visible.
                    If bola.last = 1 Then
                        player1.score += 1
                        If bloques(s).tieneBonus = True Then
                            bloques(s).bonusvisible = True
                            ' movBonus -1 sends the bonus left toward player 1, who broke the
                            ' block; +1 sends it right toward player 2.
                            bloques(s).movBonus = -1
                        End If
                    ElseIf bola.last = 2 Then
                        player2.score += 1
                        If bloques(s).tieneBonus = True Then
                            bloques(s).bonusvisible = True
                            bloques(s).movBonus = 1
                        End If
                    End If

                ElseIf Sys.MATH_PointInRect(Bola2.X, Bola2.Y, bloques(s).caja) Then

                    Pongakra.choqueBloque()
                    bloques(s).destruir()
                    bola.cambioVertical()
                    If bola.last = 1 Then
                        player1.score += 1
                        If bloques(s).tieneBonus = True Then
                            bloques(s).bonusvisible = True
                            bloques(s).movBonus = -1
                        End If
                    ElseIf bola.last = 2 Then
                        player2.score += 1
                        If bloques(s).tieneBonus = True Then
                            bloques(s).bonusvisible = True
                            bloques(s).movBonus = 1
                        End If
                    End If

                ElseIf Sys.MATH_PointInRect(Bola3.X, Bola3.Y, bloques(s).caja) Then

                    Pongakra.choqueBloque()
                    bloques(s).destruir()
                    bola.cambioHorizontal()
                    If bola.last = 1 Then
                        player1.score += 1
                        If bloques(s).tieneBonus = True Then
                            bloques(s).bonusvisible = True
                            bloques(s).movBonus = -1
                        End If
                    ElseIf bola.last = 2 Then
                        player2.score += 1
                        If bloques(s).tieneBonus = True Then
                            bloques(s).bonusvisible = True
                            bloques(s).movBonus = 1
                        End If
                    End If

                ElseIf Sys.MATH_PointInRect(Bola4.X, Bola4.Y, bloques(s).caja) Then

                    Pongakra.choqueBloque()
                    bloques(s).destruir()
                    bola.cambioVertical()
                    If bola.last = 1 Then
                        player1.score += 1
                        If bloques(s).tieneBonus = True Then
                            bloques(s).bonusvisible = True
                            bloques(s).movBonus = -1
                        End If
                    ElseIf bola.last = 2 Then
                        player2.score += 1
                        If bloques(s).tieneBonus = True Then
                            bloques(s).bonusvisible = True
                            bloques(s).movBonus = 1
                        End If
                    End If

                End If

            End If

        Next

    End Sub

    'Metodo para configurar los puntos y los rectangulos para detectar dichas colisiones
    Private Sub ColocarPuntos(ByVal puntobola As Point, ByVal puntop1 As Point, ByVal puntop2 As Point)


        ' The ball is treated as a 20-pixel square, with each probe 1 pixel inside an edge
        ' midpoint: punto (100,200) gives left (101,210), top (110,201), right (119,210) and
        ' bottom (110,219).
        Bola1.X = puntobola.X + 1
        Bola1.Y = puntobola.Y + 10

        Bola2.X = puntobola.X + 10
        Bola2.Y = puntobola.Y + 1

        Bola3.X = puntobola.X + 19
        Bola3.Y = puntobola.Y + 10

        Bola4.X = puntobola.X + 10
        Bola4.Y = puntobola.Y + 19

        p1A.X = puntop1.X + 19
        p1A.Y = puntop1.Y

        p1B.X = puntop1.X + 19
        p1B.Y = puntop1.Y + 100

        p2A.X = puntop2.X
        p2A.Y = puntop2.Y

        p2B.X = puntop2.X
        p2B.Y = puntop2.Y + 100

        Me.player1c.X = puntop1.X
        Me.player1c.Y = puntop1.Y

        Me.player2c.X = puntop2.X
        Me.player2c.Y = puntop2.Y

        Me.player1c.Width = 20
        Me.player1c.Height = 100

        Me.player2c.Width = 20
        Me.player2c.Height = 100

    End Sub

End Class
