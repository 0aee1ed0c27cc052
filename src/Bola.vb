Public Class Bola

    'Instancia de variables necesarias para el comportamiento de la bola
    Public bolaIMG As Integer
    Public punto As Point
    Private movx As Double
    Public movy As Double
    ''' <summary>
    ''' Player who last touched the ball; it is 0 until a paddle hit, and block hits score for
    ''' nobody while it is 0.
    ''' </summary>
    Public last As Integer

    Private player As Integer

    'Constructor de la clase bola, hay que determinar cual es su propietario
    Public Sub New(ByVal graphics As dx_lib32.dx_GFX_Class, ByVal ruta As String, ByVal p As Integer)

        Me.bolaIMG = graphics.MAP_Load(My.Application.Info.DirectoryPath & ruta, 0, True, False)

        Me.punto = New Point
        Me.player = p

        ' Player 1's ball starts left of centre heading left toward paddle 1, and player 2's
        ' mirrors it. Any other p leaves the ball still at 0,0.
        If Me.player = 1 Then
            Me.punto.X = 300
            Me.punto.Y = 300
            Me.movx = -4
            Me.movy = 2
        ElseIf Me.player = 2 Then
            Me.punto.X = 500
            Me.punto.Y = 300
            Me.movx = 4
            Me.movy = 2
        End If

    End Sub

    'Metodo para actualizar el punto de la bola
    Public Sub actualizar()

        Me.punto.X = Me.punto.X + Me.movx
        Me.punto.Y = Me.punto.Y + Me.movy

    End Sub

    'Invierte el movimiento vertical
    Public Sub cambioVertical()

        Me.movy = -Me.movy

    End Sub

    'Invierte el movimiento horizontal
    Public Sub cambioHorizontal()

        Me.movx = -Me.movx

    End Sub

    'Especial, un cambio horizontal con cambio en la velocidad para dar mas efectividad al juego
    Public Sub cambioHorizontalEspecial(ByVal cambio As Double)

        Me.movx = -Me.movx
        ' movy has no limit, so repeated edge hits keep adding, e.g. 2 - 3 - 3 gives -4.
        Me.movy += cambio

    End Sub

    'Cambio para que la bola no se quede pillada en las esquinas
    Public Sub cambioSeguro(ByVal cambio As Double)

        Me.punto.Y += cambio

    End Sub

    Public Sub reinicio()

        ' These start values must match the constructor.
        If Me.player = 1 Then
            Me.punto.X = 300
            Me.punto.Y = 300
            Me.movx = -4
            Me.movy = 2
        ElseIf Me.player = 2 Then
            Me.punto.X = 500
            Me.punto.Y = 300
            Me.movx = 4
            Me.movy = 2
        End If
    End Sub


End Class
