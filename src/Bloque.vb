Imports dx_lib32

Public Class Bloque

    'Instancia de las variables necesarias para la funcionalidad de la clase
    Public bloqueIMG As Integer
    Public imgalt2 As Integer
    Public imgalt3 As Integer
    Public punto As Point
    Public caja As GFX_Rect
    Public visible As Boolean
    Public anim As Integer
    Private rutaalt As String
    Private rutaalt1 As String

    Public puntoBonus As Point
    Public cajaBonus As GFX_Rect
    Public tieneBonus As Boolean = False
    Public bonusvisible As Boolean
    Public bonusIMG As Integer

    Public movBonus As Integer

    Private alfa As Double


    'Constructor, carga la primera imagen y configura las cajas y le otorga un punto
    Public Sub New(ByVal graphics As dx_lib32.dx_GFX_Class, ByVal ruta As String, ByVal x As Integer, ByVal y As Integer)

        Me.bloqueIMG = graphics.MAP_Load(My.Application.Info.DirectoryPath & ruta, 0, True, False)

        ' Builds the alternate image paths by putting a digit before a four-character extension,
        ' e.g. "\bloque.png" gives "\bloque2.png" here and "\bloque3.png" below.
        Me.rutaalt = ruta.Remove(ruta.Length - 4)
        Me.rutaalt = rutaalt & "2" & ruta.Remove(0, rutaalt.Length)
        Me.rutaalt1 = ruta.Remove(ruta.Length - 4)
        Me.rutaalt1 = rutaalt1 & "3" & ruta.Remove(0, rutaalt1.Length)

        Me.imgalt2 = graphics.MAP_Load(My.Application.Info.DirectoryPath & rutaalt, 0, True, False)
        Me.imgalt3 = graphics.MAP_Load(My.Application.Info.DirectoryPath & rutaalt1, 0, True, False)

        Me.punto = New Point
        Me.punto.X = x
        Me.punto.Y = y

        Me.caja = New GFX_Rect
        Me.caja.X = punto.X
        Me.caja.Y = punto.Y
        Me.caja.Width = 20
        Me.caja.Height = 100

        Me.visible = True
        Me.anim = 0
        Me.bonusvisible = False

        Me.alfa = 0

    End Sub

    'Cambia al estado de destruido, eliminado las cajas y cambiando la visibilidad
    Public Sub destruir()

        ' A zero-sized box cannot contain any ball point, so the block stops colliding while it
        ' animates; anim = 1 starts the animation.
        Me.anim = 1
        Me.caja.X = 0
        Me.caja.Y = 0
        Me.caja.Width = 0
        Me.caja.Height = 0

    End Sub

    'Animacion de la destruccion de un bloque, segun el modulo y los frames va variando la imagen etc..
    Public Sub animar()

        ' Advances one frame per call: the image switches at frames 30 and 60, and after 75 the
        ' block hides and anim returns to 0.
        If Me.anim >= 1 And Me.anim <= 75 Then
            Me.anim += 1

            If Me.anim = 30 Then
                Me.bloqueIMG = Me.imgalt2
            ElseIf Me.anim = 60 Then
                Me.bloqueIMG = Me.imgalt3
            ElseIf Me.anim > 75 Then
                Me.visible = False
                Me.anim = 0
                ' While the bonus is still on screen the release waits for destruirBonus.
                If Me.bonusvisible = False Then
                    Pongakra.liberarBloque(Me)
                End If
               
            End If
        End If

    End Sub

    'Crea el bonus seteando las cajas y le otorga un punto
    Public Sub crearBonus(ByVal graphics As dx_lib32.dx_GFX_Class, ByVal ruta As String)

        Me.bonusIMG = graphics.MAP_Load(My.Application.Info.DirectoryPath & ruta, 0, True, False)
        Me.bonusvisible = False
        Me.tieneBonus = True


        Me.puntoBonus = New Point
        Me.puntoBonus.X = Me.punto.X
        ' The bonus stays hidden until the block is hit; it starts 50 pixels below the block's
        ' top, halfway down its 100-pixel height.
        Me.puntoBonus.Y = Me.punto.Y + 50

        Me.cajaBonus = New GFX_Rect
        Me.cajaBonus.X = Me.puntoBonus.X
        Me.cajaBonus.Y = Me.puntoBonus.Y
        Me.cajaBonus.Width = 20
        Me.cajaBonus.Height = 20

    End Sub

    'Actualiza el bonus para darle movimiento(sube y baja) y avanza sobre el eje x indefinidamente
    Public Sub actualizarBonus()

        ' alfa advances 3 degrees per call, so the bob repeats every 120 calls and cambio stays
        ' within -2..2, e.g. alfa 30 gives about 1.
        Me.alfa = (Me.alfa + 3) Mod 360

        Dim cambio As Double

        cambio = Math.Sin(Me.alfa * 3.14 / 180) * 2

        Me.puntoBonus.X += Me.movBonus
        Me.cajaBonus.X += Me.movBonus

        Me.puntoBonus.Y += cambio
        Me.cajaBonus.Y += cambio

    End Sub

    'Destruye el bonus activando su estado en no visible
    Public Sub destruirBonus()

        Me.bonusvisible = False
        Pongakra.liberarBloque(Me)

    End Sub

End Class
