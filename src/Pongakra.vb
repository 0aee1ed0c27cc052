' Runs a two-paddle Pong-style game with breakable blocks on a form, drawing and playing sound
' through dx_lib32. The Load handler sets up graphics and audio and calls inicializar to build
' textures, paddles, balls and the block grid. It then stays in a render loop that draws whichever
' screen the pantalla string names until Render turns False. Timers drive everything else:
' TimerTeclado reads keys and steers the paddles, TimerJuego moves balls, checks collisions and
' scrolls the backgrounds, Timer1 runs the start countdown and match clock, and Timer2 respawns
' cleared blocks. liberar unloads what inicializar created, so every return to the menu calls
' liberar and then inicializar.
Imports dx_lib32

Friend Class Pongakra
	Inherits System.Windows.Forms.Form
	' ------------------------ ATRIBUTOS ------------------------'
	Private Const TIEMPO_JUEGO As Integer = 100
	Private Graphics As dx_GFX_Class
	Private GameInput As dx_Input_Class = New dx_Input_ClassClass
	Private syst As dx_System_Class = New dx_System_ClassClass
	Private Audio As dx_Sound_Class

	''' <summary>
	''' Holds the result of Graphics.Init and keeps the render loop in Load running; FormClosed sets
	''' it False so that loop ends.
	''' </summary>
	Private Render As Boolean 'variable de control del juego 
	Private TextFont As Integer
	Private TextFont1 As Integer
	Private TextFont2 As Integer
	Private TextFont3 As Integer
	Private colour As Integer 'color del tiempo
	Private colour1 As Integer 'color de los numeros del nivel
	Private colour2 As Integer 'color de los scores
	Private colour3 As Integer 'color del texto go
	Private Sample As Integer 'sampler de Musica
	Private choqueJ As Integer 'musica de choque de jugador
	Private choqueB As Integer 'ssonido de choque de bloque
	Private choqueP As Integer 'sonido de choque pared
	Private start1 As Integer 'musica count down 1 2 3
	Private start2 As Integer 'musica count down 0
	''' <summary>
	''' True while the pre-match countdown runs; Balls and collisions stay frozen until Timer1
	''' clears it.
	''' </summary>
	Private contadorInicial As Boolean
	''' <summary>
	''' Countdown step set to 4 by inicializar and lowered by Timer1: nothing is shown at 4, the
	''' digit at 3, 2 and 1, "¡GO!" at 0, and at -1 the countdown ends.
	''' </summary>
	Private contini As Integer
	Private TextureInicio As Integer 'imagen menu principal
	Private fondo0 As Integer 'imagen borde superior
	Private fondo1 As Integer 'imagen fondo central
	Private fondo2 As Integer 'imagen fondo ultimo periddico
	Private fondo3 As Integer 'imagen penultimo periodico
	Private modfondo As Integer = 1
	Private cursor1 As Integer 'imagen del cursor
	Private about As Integer   'creditos
	Private fin1 As Integer    'imagen fin empate
	Private fin2 As Integer    'imagen fin jugador 2 gana
	Private fin3 As Integer    'imagen fin jugador 1 gana
	Private foco As Integer    'imagen foco

	Private player1 As Player
	Private player2 As Player
	Private bola1 As Bola
	Private bola2 As Bola
	''' <summary>
	''' 24 slots, indexes 0 to 23, laid out as four columns of six by inicializar and refilled by
	''' Timer2_Tick.
	''' </summary>
	Private bloques(23) As Bloque
	Private colisionador As Colision
	''' <summary>
	''' Screen state read by the render loop and every timer; the code uses "inicio", "juego1",
	''' "juego2", "about" and "fin".
	''' </summary>
	Private pantalla As String
	''' <summary>
	''' Menu cursor position; on Enter only the Y values 330, 370, 405 and 440 lead anywhere.
	''' </summary>
	Private puntocursor As Point
	Private tiempo As Integer
	Private angulo As Double = 0 'angulo de rotacion de los fosos
	''' <summary>
	''' Step added to angulo on each keyboard tick; its sign flips once angulo passes 50 or -50.
	''' </summary>
	Private modang As Double = 0.5
	Private Random As New System.Random 'generador de numeros aleatorios
	''' <summary>
	''' Form-level index shared as the loop or slot variable by the render loop, inicializar,
	''' liberar and Timer2_Tick.
	''' </summary>
	Private i As Integer
	Private x As Integer
	Private numero As Integer 'numero aleatorio para los bloques
	''' <summary>
	''' x1 and x2 are the horizontal offsets of fondo3 and fondo2, moved on every TimerJuego tick.
	''' </summary>
	Private x1 As Integer
	Private x2 As Integer
	''' <summary>
	''' Phase in degrees for the fondo2 sway, stepping by 3 and wrapping below 360.
	''' </summary>
	Private alfa As Double = 0

	' --------------- FIN  ACABAMOS CON ATRIBUTOS --------------'

	Private Sub Pongakra_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Graphics = New dx_GFX_ClassClass
		GameInput.Init(Me.Handle.ToInt32)
		syst = New dx_System_ClassClass

		' 800 by 700 window; the bottom 100 px, from Y 600, hold the clock and scores.
		Render = Graphics.Init(Me.Handle.ToInt32, 800, 700, 32, True, False, False, 60)

		' The loop below keeps Load running until the form closes, so the form is shown here
		' before drawing starts.
		Show()
		pantalla = "inicio"
		puntocursor.X = 160
		puntocursor.Y = 330

		Audio = New dx_Sound_ClassClass
		Audio.Init(Me.Handle.ToInt32, 16)
		Sample = Audio.MUSIC_Load(My.Application.Info.DirectoryPath & "\MusicaPongakra\theme.mp3")
		choqueJ = Audio.SOUND_Load(My.Application.Info.DirectoryPath & "\MusicaPongakra\choqueJ.wav")
		choqueB = Audio.SOUND_Load(My.Application.Info.DirectoryPath & "\MusicaPongakra\choqueB.wav")
		choqueP = Audio.SOUND_Load(My.Application.Info.DirectoryPath & "\MusicaPongakra\choqueP.wav")
		start1 = Audio.MUSIC_Load(My.Application.Info.DirectoryPath & _
			"\MusicaPongakra\start1.mp3")
		start2 = Audio.MUSIC_Load(My.Application.Info.DirectoryPath & _
			"\MusicaPongakra\start2.mp3")
		' Needs Graphics already initialised, since every texture and font is loaded through it.
		inicializar()

		' The theme plays looped (True) on Sound_Buffer1, the same buffer Timer1 later uses for
		' the countdown clips.
		Audio.MUSIC_Play(Sample, Sound_Buffer.Sound_Buffer1, True)

		While Render


			' Each pass draws only the current screen; the timers change pantalla between passes.
			Select Case pantalla
				Case "inicio" 'acciones por defecto menu principal
					Graphics.DRAW_Map(TextureInicio, 0, 0, 0, 0, 0)
					Graphics.DRAW_Map(cursor1, puntocursor.X, puntocursor.Y, 0, 0, 0)

				Case "juego1" '###########JUEGO 1#############
					''''''fondo JUEGO 1 y 2
					Graphics.DRAW_Map(fondo1, 0, 0, 0, 0, 0)
					Graphics.DRAW_Map(fondo2, x2, 110, 0, 0, 0)
					Graphics.DRAW_Map(fondo3, x1, 0, 0, 0, 0)

					'''''''''Player1
					Graphics.DRAW_Map(player1.playerIMG, player1.punto.X, player1.punto.Y, 0, 0, 0)
					''''''''PLayer2
					Graphics.DRAW_Map(player2.playerIMG, player2.punto.X, player2.punto.Y, 0, 0, 0)

					''''''PINTAR LA BOLA 1 y 2
					Graphics.DRAW_Map(bola1.bolaIMG, bola1.punto.X, bola1.punto.Y, 0, 0, 0)
					Graphics.DRAW_Map(bola2.bolaIMG, bola2.punto.X, bola2.punto.Y, 0, 0, 0)


					''''''''Pinta cada bloque 
					For i = 0 To bloques.Length - 1
						' A hidden block is skipped, but its bonus is still drawn because
						' bonusvisible is checked on its own. animar advances once per rendered
						' frame while anim is above 0.
						If bloques(i).visible Then
							Graphics.DRAW_Map(bloques(i).bloqueIMG, bloques(i).punto.X, bloques(i).punto.Y, 0, 0, 0)
							If bloques(i).anim > 0 Then
								bloques(i).animar()
							End If
						End If
						If bloques(i).bonusvisible Then
							Graphics.DRAW_Map(bloques(i).bonusIMG, bloques(i).puntoBonus.X, bloques(i).puntoBonus.Y, 0, 0, 0)
						End If
					Next


					''''''FONDO SUPERIOR
					Graphics.DRAW_Map(fondo0, 0, 600, 0, 0, 0)

					''''''TIEMPO
					Graphics.DRAW_Text(TextFont1, tiempo, 350, 620, 0, colour, dx_lib32.Text_Align.Align_Left)
					Graphics.DRAW_Text(TextFont, "Score " & CStr(player1.score), 5, 650, 0, colour2, dx_lib32.Text_Align.Align_Left)
					Graphics.DRAW_Text(TextFont, "Score " & CStr(player2.score), 650, 650, 0, colour2, dx_lib32.Text_Align.Align_Left)


					' The two spotlights use angulo and -angulo, so they swing in opposite
					' directions.
					Graphics.DRAW_MapEx(foco, 200, 580, 0, 0, 0, angulo, dx_lib32.Blit_Alpha.Blit_None, -1, Blit_Mirror.Blit_None, Blit_Filter.Blit_None, True)
					Graphics.DRAW_MapEx(foco, 600, 580, 0, 0, 0, -angulo, dx_lib32.Blit_Alpha.Blit_None, -1, Blit_Mirror.Blit_None, Blit_Filter.Blit_None, True)

					' With contini at 2 this draws "2"; at 0 it draws "¡GO!"; at 4 nothing, since
					' Timer1 has not ticked yet.
					If (contadorInicial) Then
						If (contini <> 4) Then
							If (contini = 0) Then
								Graphics.DRAW_Text(TextFont3, "¡GO!", 90, 220, 0, colour3, dx_lib32.Text_Align.Align_Left)
							Else
								Graphics.DRAW_Text(TextFont3, contini, 300, 250, 0, colour3, dx_lib32.Text_Align.Align_Left)
							End If
						End If
					End If

				' Drawn exactly like juego1; the two modes differ only in how TimerTeclado steers
				' the paddles.
				Case "juego2" '##################juego 2
					''''''' fondo
					Graphics.DRAW_Map(fondo1, 0, 0, 0, 0, 0)
					Graphics.DRAW_Map(fondo2, x2, 110, 0, 0, 0)
					Graphics.DRAW_Map(fondo3, x1, 0, 0, 0, 0)

					'''''''''Player1
					Graphics.DRAW_Map(player1.playerIMG, player1.punto.X, player1.punto.Y, 0, 0, 0)
					''''''''PLayer2
					Graphics.DRAW_Map(player2.playerIMG, player2.punto.X, player2.punto.Y, 0, 0, 0)

					''''''PINTAR LA BOLA 1 y 2
					Graphics.DRAW_Map(bola1.bolaIMG, bola1.punto.X, bola1.punto.Y, 0, 0, 0)
					Graphics.DRAW_Map(bola2.bolaIMG, bola2.punto.X, bola2.punto.Y, 0, 0, 0)

					'''''Pinta cada bloque
					For i = 0 To bloques.Length - 1
						If bloques(i).visible Then
							Graphics.DRAW_Map(bloques(i).bloqueIMG, bloques(i).punto.X, bloques(i).punto.Y, 0, 0, 0)
							If bloques(i).anim > 0 Then
								bloques(i).animar()
							End If
						End If
						If bloques(i).bonusvisible Then
							Graphics.DRAW_Map(bloques(i).bonusIMG, bloques(i).puntoBonus.X, bloques(i).puntoBonus.Y, 0, 0, 0)
						End If
					Next


					''''''FONDO SUPERIOR
					Graphics.DRAW_Map(fondo0, 0, 600, 0, 0, 0)

					'''''INFROMACION
					Graphics.DRAW_Text(TextFont1, tiempo, 350, 620, 0, colour, dx_lib32.Text_Align.Align_Left)
					Graphics.DRAW_Text(TextFont, "Score " & CStr(player1.score), 5, 650, 0, colour2, dx_lib32.Text_Align.Align_Left)
					Graphics.DRAW_Text(TextFont, "Score " & CStr(player2.score), 650, 650, 0, colour2, dx_lib32.Text_Align.Align_Left)
					Graphics.DRAW_MapEx(foco, 200, 580, 0, 0, 0, angulo, dx_lib32.Blit_Alpha.Blit_None, -1, Blit_Mirror.Blit_None, Blit_Filter.Blit_None, True)
					Graphics.DRAW_MapEx(foco, 600, 580, 0, 0, 0, -angulo, dx_lib32.Blit_Alpha.Blit_None, -1, Blit_Mirror.Blit_None, Blit_Filter.Blit_None, True)

					If (contadorInicial) Then
						If (contini <> 4) Then
							If (contini = 0) Then
								Graphics.DRAW_Text(TextFont3, "¡GO!", 90, 220, 0, colour3, dx_lib32.Text_Align.Align_Left)
							Else
								Graphics.DRAW_Text(TextFont3, contini, 300, 250, 0, colour3, dx_lib32.Text_Align.Align_Left)
							End If
						End If
					End If

				Case "about" 'ACCIONES PARA CUANDO SEA EL ABOUT
					Graphics.DRAW_Map(about, 0, 0, 0, 0, 0)

				Case "fin" ' acciones cuando termina
					' fin3 is shown when player 1 leads, fin2 when player 2 leads, and fin1 on a
					' tie.
					If (player1.score > player2.score) Then
						Graphics.DRAW_Map(fin3, 0, 0, 0, 0, 0)
					ElseIf (player1.score < player2.score) Then
						Graphics.DRAW_Map(fin2, 0, 0, 0, 0, 0)
					Else
						Graphics.DRAW_Map(fin1, 0, 0, 0, 0, 0)
					End If
					' On the end screen the scores move to the top corners, over the result image
					' chosen above.
					Graphics.DRAW_Text(TextFont, "Score " & CStr(player1.score), 5, 5, 0, colour2, dx_lib32.Text_Align.Align_Left)
					Graphics.DRAW_Text(TextFont, "Score " & CStr(player2.score), 640, 5, 0, colour2, dx_lib32.Text_Align.Align_Left)

			End Select


			'Actualiza pantalla
			Graphics.Frame(0, 0, True)

		End While

	End Sub

	Private Sub Pongakra_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		' liberar runs while Graphics and its handles still exist; Render = False then lets the
		' loop in Load finish.
		liberar()
		Render = False
		Graphics.Terminate()
		Audio.MUSIC_Unload(Sample)
		Audio.Terminate()

		Graphics = Nothing 'Borra la variable de la memoria
		GameInput = Nothing
		Audio = Nothing
	End Sub
	' -------------- TIMERS INICIO Y FIN -----------------
#Region "Timers Inicio Fin"


	Private Sub TimerTeclado_Tick(ByVal sender As System.Object, _
	ByVal e As System.EventArgs) Handles TimerTeclado.Tick

		Select Case pantalla
			Case "inicio"
				If (GameInput.Key_Press <> 0) Then 'hay tecla presionada?
					' DESCENDER CURSOR
					If (GameInput.Key_Hit(dx_lib32.Key_Const.DIK_DOWN)) Then
						ClasesCursor.cursorAbajo(puntocursor)
					ElseIf (GameInput.Key_Hit(dx_lib32.Key_Const.DIK_UP)) Then
						ClasesCursor.cursorArriba(puntocursor)
					ElseIf (GameInput.Key_Hit(dx_lib32.Key_Const.DIK_RETURN)) Then
						' Enter acts on the exact cursor Y: 330 starts juego1, 370 starts juego2,
						' 405 shows the credits and 440 closes the form. Both match modes reset
						' tiempo and start Timer1 for countdown and clock and Timer2 for block
						' respawns.
						If (puntocursor.Y = 330) Then
							pantalla = "juego1"
							tiempo = TIEMPO_JUEGO
							Timer1.Enabled = True
							Timer1.Start()
							Timer2.Enabled = True
							Timer2.Start()
						ElseIf (puntocursor.Y = 370) Then
							pantalla = "juego2"
							tiempo = TIEMPO_JUEGO
							Timer1.Enabled = True
							Timer1.Start()
							Timer2.Enabled = True
							Timer2.Start()
						ElseIf (puntocursor.Y = 405) Then
							pantalla = "about"
						ElseIf (puntocursor.Y = 440) Then
							Me.Close()
						End If
					End If
				End If


			Case "about"
				' Enter on the credits screen goes back to the menu without reloading anything.
				If (GameInput.Key_Hit(dx_lib32.Key_Const.DIK_RETURN)) Then
					pantalla = "inicio"
				End If
			Case "juego1" '  primera forma de juego
				'''''Angulo de Giro Espiral
				If (angulo < -50) Then
					modang = 0.5
				ElseIf (angulo > 50) Then
					modang = -0.5
				End If
				angulo = angulo + modang

				' Paddles are also updated on each TimerJuego tick.
				player1.actualizar()
				player2.actualizar()
				' One key acts per tick, checked in the order down, up, Escape; with no key down
				' player1 stops.
				If (GameInput.Key_Press <> 0) Then
					If (GameInput.Key(dx_lib32.Key_Const.DIK_DOWN)) Then
						player1.irAbajo()
					ElseIf (GameInput.Key(dx_lib32.Key_Const.DIK_UP)) Then
						player1.irArriba()
					ElseIf (GameInput.Key(dx_lib32.Key_Const.DIK_ESCAPE)) Then
						' Escape unloads and rebuilds all game objects before returning to the
						' menu, which also resets the countdown to 4.
						liberar()
						inicializar()
						pantalla = "inicio"
					End If
				Else
					player1.sinMov()
				End If
				' In juego1 player2 is computer-steered and follows whichever ball has the larger
				' X. With player2 at Y 200 it moves up for a ball above Y 240, down below Y 260,
				' and stops in between.
				If (bola1.punto.X > bola2.punto.X) Then
					If (bola1.punto.Y < player2.punto.Y + 40) Then
						player2.irArriba()
					ElseIf (bola1.punto.Y > player2.punto.Y + 60) Then
						player2.irAbajo()
					Else
						player2.sinMov()
					End If
				Else
					If (bola2.punto.Y < player2.punto.Y + 40) Then
						player2.irArriba()
					ElseIf (bola2.punto.Y > player2.punto.Y + 60) Then
						player2.irAbajo()
					Else
						player2.sinMov()
					End If
				End If
			Case "juego2" '  segunda forma de juego
				'''''Angulo de Giro Espiral
				If (angulo < -50) Then
					modang = 0.5
				ElseIf (angulo > 50) Then
					modang = -0.5
				End If
				angulo = angulo + modang

				player1.actualizar()
				player2.actualizar()
				' In juego2 the arrow keys steer player2 and Z and A steer player1 down and up;
				' each paddle stops when none of its own keys is down. This mode checks no Escape
				' key.
				If (GameInput.Key_Press And (GameInput.Key(dx_lib32.Key_Const.DIK_DOWN) Or GameInput.Key(dx_lib32.Key_Const.DIK_UP))) Then 'PLAYER2
					If (GameInput.Key(dx_lib32.Key_Const.DIK_DOWN)) Then
						player2.irAbajo()
					ElseIf (GameInput.Key(dx_lib32.Key_Const.DIK_UP)) Then
						player2.irArriba()
					End If
				Else
					player2.sinMov()
				End If

				If (GameInput.Key_Press And (GameInput.Key(dx_lib32.Key_Const.DIK_Z) Or GameInput.Key(dx_lib32.Key_Const.DIK_A))) Then 'PLAYER1
					If (GameInput.Key(dx_lib32.Key_Const.DIK_Z)) Then
						player1.irAbajo()
					ElseIf (GameInput.Key(dx_lib32.Key_Const.DIK_A)) Then
						player1.irArriba()
					End If
				Else
					player1.sinMov()
				End If
			Case "fin" ' acciones cuando termina
				' Enter on the end screen rebuilds everything and returns to the menu.
				If (GameInput.Key_Hit(dx_lib32.Key_Const.DIK_RETURN)) Then
					liberar()
					inicializar()
					pantalla = "inicio"
				End If
		End Select
	End Sub


	Private Sub TimerJuego_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerJuego.Tick

		Select Case pantalla
			Case "juego1" ' primer juego
				player1.actualizar()
				player2.actualizar()
				' Paddles keep moving during the countdown, but balls, collisions and bonus
				' movement wait for it to end.
				If (Not contadorInicial) Then
					bola1.actualizar()
					bola2.actualizar()
					' Each ball is tested separately against both paddles and every block slot.
					colisionador.CalcularColision(player1, player2, bola1, bloques)
					colisionador.CalcularColision(player1, player2, bola2, bloques)
					For i = 0 To bloques.Length - 1 'animacion bonus
						If (bloques(i).bonusvisible) Then
							bloques(i).actualizarBonus()
						End If
					Next
				End If
			Case "juego2"
				player1.actualizar()
				player2.actualizar()
				If (Not contadorInicial) Then
					bola1.actualizar()
					bola2.actualizar()
					colisionador.CalcularColision(player1, player2, bola1, bloques)
					colisionador.CalcularColision(player1, player2, bola2, bloques)
					For i = 0 To bloques.Length - 1 'animacion bonus
						If (bloques(i).bonusvisible) Then
							bloques(i).actualizarBonus()
						End If
					Next
				End If
		End Select

		'''''Movimiento Hipocicloide 
		alfa = (alfa + 3) Mod 360
		Dim movimiento As Double
		movimiento = (Math.Sin((alfa * 3.14) / 180)) * 2
		x2 = x2 + movimiento
		x1 = x1 + 2
		' From -2200 at 2 px per tick x1 reaches 0 after 1100 ticks; the next tick gives 2, which
		' is above 0, so it wraps to -2200.
		If (x1 > 0) Then
			x1 = -2200
		End If


	End Sub


	Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
		'''''''''' Accion para contador inicial
		If (contadorInicial) Then
			contini = contini - 1
			' From 4 the ticks give 3, 2, 1 with start1 and 0 with start2; the tick that reaches
			' -1 ends the countdown, so the clock starts one tick after "¡GO!".
			If (contini = 3) Then
				Audio.MUSIC_Play(start1, Sound_Buffer.Sound_Buffer1, False)
			ElseIf (contini = 2) Then
				Audio.MUSIC_Play(start1, Sound_Buffer.Sound_Buffer1, False)
			ElseIf (contini = 1) Then
				Audio.MUSIC_Play(start1, Sound_Buffer.Sound_Buffer1, False)
			ElseIf (contini = 0) Then
				Audio.MUSIC_Play(start2, Sound_Buffer.Sound_Buffer1, False)
			End If
			If (contini = -1) Then
				contadorInicial = False
			End If
		Else
			' At 0 the match ends and both timers stop. In the last ten ticks the clock colour
			' alternates: 10 gives the first value, 9 the second, 8 the first again.
			tiempo = tiempo - 1
			If (tiempo = 0) Then
				pantalla = "fin"
				Timer1.Stop()
				Timer1.Enabled = False
				Timer2.Stop()
				Timer2.Enabled = False
			ElseIf (tiempo < 11) Then
				If (tiempo Mod 2 = 0) Then
					colour = &HFFFFFFFF
				Else
					colour = &HFFFF0000
				End If

			End If
		End If

	End Sub


#End Region
	' ------------- FIN TIMERS INICIO Y FIN ----------------

	' --------------------- CUSTOMS ----------------------
#Region "customs functions"
	Private Sub inicializar()
		TextureInicio = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\pongakra.png"), 0, True, False)
		fondo1 = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\fondo.png"), 0, True, False)
		fondo0 = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\fondo1.png"), 0, True, False)
		fondo2 = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\fondo2.png"), 0, True, False)
		fondo3 = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\fondo3.png"), 0, True, False)
		cursor1 = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\cursor.png"), 0, True, False)
		about = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\about.png"), 0, True, False)
		fin1 = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\fin1.png"), 0, True, False)
		fin2 = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\fin2.png"), 0, True, False)
		fin3 = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\fin3.png"), 0, True, False)
		foco = Graphics.MAP_Load((My.Application.Info.DirectoryPath & "\ImagenesPongarka\foco.png"), 0, True, False)

		' Resets the clock colour, which the final-seconds flashing may have left on the second
		' value.
		colour = &HFFFFFFFF
		colour2 = &HFF10FF10
		colour3 = &HFFFF0000
		x1 = -2200
		x2 = -80

		' The number passed tells each Player and Bola object which of the two it is.
		player1 = New Player(Graphics, "\ImagenesPongarka\player1.png", 1)
		player2 = New Player(Graphics, "\ImagenesPongarka\player2.png", 2)
		bola1 = New Bola(Graphics, "\ImagenesPongarka\bola.png", 1)
		bola2 = New Bola(Graphics, "\ImagenesPongarka\bola.png", 2)

		TextFont = Graphics.FONT_LoadSystemFont("Lucida Console", _
			20, True, False, False, False)
		TextFont1 = Graphics.FONT_LoadSystemFont("Lucida Console", _
			55, True, False, False, False)
		TextFont2 = Graphics.FONT_LoadSystemFont("Lucida Console", _
			50, True, False, False, False)
		TextFont3 = Graphics.FONT_LoadSystemFont("Lucida Console", _
			200, True, False, False, False)
		' Random.Next(1, 4) yields 1, 2 or 3 and picks texture bloque1 to bloque3; only texture 1
		' also gets a bonus. Columns sit at X 360, 380, 400 and 420.
		For i = 0 To bloques.Length - 1
			x = Random.Next(1, 4)
			If (i < 6) Then
				' The six blocks of a group stand 100 px apart. Block 14, for example, gets 400 and
				' (14 - 12) * 100 = 200.
				bloques(i) = New Bloque(Graphics, "\ImagenesPongarka\bloque" & x & ".png", 360, i * 100)
			ElseIf (i >= 6 And i < 12) Then
				bloques(i) = New Bloque(Graphics, "\ImagenesPongarka\bloque" & x & ".png", 380, (i - 6) * 100)
			ElseIf (i >= 12 And i < 18) Then
				bloques(i) = New Bloque(Graphics, "\ImagenesPongarka\bloque" & x & ".png", 400, (i - 12) * 100)
			Else
				bloques(i) = New Bloque(Graphics, "\ImagenesPongarka\bloque" & x & ".png", 420, (i - 18) * 100)
			End If
			If (x = 1) Then
				bloques(i).crearBonus(Graphics, "\ImagenesPongarka\bonusV.png")
			End If
		Next
		colisionador = New Colision()
		' Interval in milliseconds between block-respawn attempts.
		Timer2.Interval = 350
		' Rearms the countdown so each new match starts with 3, 2, 1, GO.
		contini = 4
		contadorInicial = True
	End Sub
	Private Sub liberar()
		' Reads handles from every object inicializar created, so it must only run after
		' inicializar.
		Graphics.MAP_Unload(TextureInicio)
		Graphics.MAP_Unload(fondo0)
		Graphics.MAP_Unload(fondo3)
		Graphics.MAP_Unload(fondo1)
		Graphics.MAP_Unload(fondo2)
		Graphics.MAP_Unload(cursor1)
		Graphics.MAP_Unload(about)
		Graphics.MAP_Unload(fin1)
		Graphics.MAP_Unload(fin2)
		Graphics.MAP_Unload(fin3)
		Graphics.MAP_Unload(foco)
		Graphics.FONT_UnloadSystemFont(TextFont)
		Graphics.FONT_UnloadSystemFont(TextFont1)
		Graphics.FONT_UnloadSystemFont(TextFont2)
		Graphics.FONT_UnloadSystemFont(TextFont3)
		Graphics.MAP_Unload(player1.playerIMG)
		player1 = Nothing
		Graphics.MAP_Unload(player2.playerIMG)
		player2 = Nothing
		Graphics.MAP_Unload(bola1.bolaIMG)
		bola1 = Nothing
		Graphics.MAP_Unload(bola2.bolaIMG)
		bola2 = Nothing
		' Each slot unloads its main, alternate and bonus images before the slot is cleared.
		For i = 0 To bloques.Length - 1
			Graphics.MAP_Unload(bloques(i).bloqueIMG)
			Graphics.MAP_Unload(bloques(i).imgalt2)
			Graphics.MAP_Unload(bloques(i).imgalt3)
			Graphics.MAP_Unload(bloques(i).bonusIMG)
			bloques(i) = Nothing
		Next
		colisionador = Nothing
		' Stops the clock so it stays idle on the menu; choosing a mode starts it again.
		Timer1.Stop()
		Timer1.Enabled = False
	End Sub

	''' <summary>
	''' Unloads the four images of one block through this form's Graphics object.
	''' </summary>
	Public Sub liberarBloque(ByVal bloque As Bloque)
		Graphics.MAP_Unload(bloque.bloqueIMG)
		Graphics.MAP_Unload(bloque.imgalt2)
		Graphics.MAP_Unload(bloque.imgalt3)
		Graphics.MAP_Unload(bloque.bonusIMG)
		bloque = Nothing
	End Sub

	''' <summary>
	''' Each tick picks one random slot and refills it only when both its block and its bonus are
	''' gone.
	''' </summary>
	Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
		Dim respawn As Boolean = False
		Do While respawn = False
			respawn = True
			' MATH_Rand's result is cast to Integer and used directly as a slot index.
			i = CInt(syst.MATH_Rand(bloques.Length - 1, 0))
			If (Not bloques(i).visible And Not bloques(i).bonusvisible) Then
				x = CInt(syst.MATH_Rand(2, 1))
				If (i < 6) Then
					' The new block takes the same column X and Y that inicializar gives that
					' slot; texture 1 again comes with a bonus.
					bloques(i) = New Bloque(Graphics, "\ImagenesPongarka\bloque" & x & ".png", 360, i * 100)
				ElseIf (i >= 6 And i < 12) Then
					bloques(i) = New Bloque(Graphics, "\ImagenesPongarka\bloque" & x & ".png", 380, (i - 6) * 100)
				ElseIf (i >= 12 And i < 18) Then
					bloques(i) = New Bloque(Graphics, "\ImagenesPongarka\bloque" & x & ".png", 400, (i - 12) * 100)
				Else
					bloques(i) = New Bloque(Graphics, "\ImagenesPongarka\bloque" & x & ".png", 420, (i - 18) * 100)
				End If
				If (x = 1) Then
					bloques(i).crearBonus(Graphics, "\ImagenesPongarka\bonusV.png")
				End If
				respawn = True
			End If
		Loop

	End Sub

	''' <summary>
	''' Plays the player-hit clip loaded in Load, without looping.
	''' </summary>
	Public Sub choqueJugador()
		Audio.SOUND_Play(choqueJ, -1, False)
	End Sub
	''' <summary>
	''' Plays the block-hit clip loaded in Load, without looping.
	''' </summary>
	Public Sub choqueBloque()
		Audio.SOUND_Play(choqueB, -1, False)
	End Sub
	''' <summary>
	''' Plays the wall-hit clip loaded in Load, without looping.
	''' </summary>
	Public Sub choquePared()
		Audio.SOUND_Play(choqueP, -1, False)
	End Sub
#End Region
	' ------------------ FIN CUSTOMS --------------------


End Class
