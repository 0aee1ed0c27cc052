Public Class Player

    'Propiedad para determinar la maxima velocidad alcanzable por el jugador
    Private Const ACCEL_MAX As Double = 4.5

    'Variable de aceleracion del jugador
    Private accel As Double = 0

    'Propiedades que tambien podrian ser privadas pero no he visto la necesidad, como el punto o la imagen propia
    'del jugador. 
    Public punto As Point
    Public playerIMG As Integer

    Private num As Integer
    Public score As Integer

    'Constructor de la clase jugador, necesita saber que numero de jugador eres
    Public Sub New(ByVal graphics As dx_lib32.dx_GFX_Class, ByVal ruta As String, ByVal num As Integer)

        Me.playerIMG = graphics.MAP_Load(My.Application.Info.DirectoryPath & ruta, 0, True, False)
        Me.punto = New Point

        ' Any num other than 1 or 2 leaves the paddle at 0,0.
        If num = 1 Then
            Me.punto.X = 5
            Me.punto.Y = 270
        ElseIf num = 2 Then
            Me.punto.X = 775
            Me.punto.Y = 270
        End If

        score = 0
    End Sub

    'Metodos de movimientos del jugador, utiliza el sistema de aceleracion con limite y decremento
    'Para determinar los diferentes movimientos del jugador
    Public Sub irArriba()

        ' This caps speed in pixels per frame, and steps of 0.2 can pass it by one step, e.g. -4.4
        ' becomes -4.6.
        If Me.accel > -ACCEL_MAX Then
            Me.accel -= 0.2
        End If

    End Sub

    Public Sub irAbajo()

        If Me.accel < ACCEL_MAX Then
            Me.accel += 0.2
        End If

    End Sub

    'Metodo salvaguarda para evitar que el pingon se salga fuera del campo de juego
    Public Sub actualizar()

        ' 490 plus the 100-pixel height puts the paddle's bottom on the floor line at 590.
        If Me.punto.Y < 10 Then
            If Me.accel < 0 Then
                Me.accel = 0
                Me.punto.Y = 10
            End If
        ElseIf Me.punto.Y > 490 Then
            If Me.accel > 0 Then
                Me.accel = 0
                Me.punto.Y = 490
            End If
        Else
            ' Y is an Integer, so the fractional speed is rounded on each step.
            Me.punto.Y += Me.accel
        End If

    End Sub

    'Metodo de detencion paulatina del jugador en cuanto este deja de apretar los botones de movimientos
    'Similar a un viscosidad o un rozamiento del terreno
    Public Sub sinMov()

        ' Friction takes 0.3 off per frame while speed is above 0.4, then speed snaps to 0, so
        ' full speed 4.5 stops in about 15 frames.
        If Me.accel > 0 Then
            If (Me.accel / 2) > 0.2 Then
                Me.accel -= 0.3
            Else
                Me.accel = 0
            End If
        ElseIf Me.accel < 0 Then
            If (-Me.accel / 2) > 0.2 Then
                Me.accel += 0.3
            Else
                Me.accel = 0
            End If
        End If

    End Sub

End Class
