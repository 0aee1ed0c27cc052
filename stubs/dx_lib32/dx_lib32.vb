' Stand-in for dx_lib32, the DirectX graphics, input and sound library for Windows that the game
' is written against and that cannot be had here. It holds only the members the game calls:
' drawing goes to the form through System.Drawing, keys come from the form's own key events, and
' with no sound device a played sound is written to standard output.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace dx_lib32

    Public Structure GFX_Rect
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
    End Structure

    Public Enum Text_Align
        Align_Left
    End Enum

    Public Enum Blit_Alpha
        Blit_None
    End Enum

    Public Enum Blit_Mirror
        Blit_None
    End Enum

    Public Enum Blit_Filter
        Blit_None
    End Enum

    Public Enum Sound_Buffer
        Sound_Buffer1
    End Enum

    ' DirectInput's keyboard scan codes.
    Public Enum Key_Const
        DIK_ESCAPE = &H1
        DIK_RETURN = &H1C
        DIK_A = &H1E
        DIK_Z = &H2C
        DIK_UP = &HC8
        DIK_DOWN = &HD0
    End Enum

    Public Class dx_GFX_Class
        Private form As Form
        Private buffer As Bitmap
        Private canvas As Graphics
        ' The images and fonts loaded, by handle.
        Private loaded As New Dictionary(Of Integer, IDisposable)
        Private nextHandle As Integer = 1
        Private frameTime As Integer
        Private clock As Stopwatch = Stopwatch.StartNew()

        ''' <summary>
        ''' Only width, height and refreshRate are used. bpp, windowed, tripleBuffer and vSync are
        ''' ignored, so the picture is always drawn into an ordinary window, where dx_lib32 sets up
        ''' the DirectX display these arguments ask for.
        ''' </summary>
        Public Function Init(ByVal hWnd As Integer, ByVal width As Integer, ByVal height As Integer, ByVal bpp As Integer, ByVal windowed As Boolean, ByVal tripleBuffer As Boolean, ByVal vSync As Boolean, ByVal refreshRate As Integer) As Boolean
            form = CType(Control.FromHandle(New IntPtr(hWnd)), Form)
            form.ClientSize = New Size(width, height)
            buffer = New Bitmap(width, height)
            canvas = Graphics.FromImage(buffer)
            frameTime = 1000 \ refreshRate
            ' A form shown from inside its own Load is not put on screen under Mono until it is
            ' hidden and shown again.
            form.Hide()
            form.Show()
            Return True
        End Function

        Private Function Keep(ByVal resource As IDisposable) As Integer
            loaded(nextHandle) = resource
            nextHandle += 1
            Return nextHandle - 1
        End Function

        ' The image or font behind a handle, or Nothing.
        Private Function Find(ByVal handle As Integer) As IDisposable
            Dim resource As IDisposable = Nothing
            loaded.TryGetValue(handle, resource)
            Return resource
        End Function

        ' 0, unknown and already freed handles are passed over.
        Private Sub Free(ByVal handle As Integer)
            If loaded.ContainsKey(handle) Then
                loaded(handle).Dispose()
                loaded.Remove(handle)
            End If
        End Sub

        ''' <summary>
        ''' colorKey, loadInMemory and mipmaps are ignored, so no colour of the image turns
        ''' transparent, unlike dx_lib32, which treats the colour key as transparent.
        ''' </summary>
        Public Function MAP_Load(ByVal path As String, ByVal colorKey As Integer, ByVal loadInMemory As Boolean, ByVal mipmaps As Boolean) As Integer
            Return Keep(New Bitmap(path.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        End Function

        Public Sub MAP_Unload(ByVal map As Integer)
            Free(map)
        End Sub

        Public Sub DRAW_Map(ByVal map As Integer, ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal width As Integer, ByVal height As Integer)
            DRAW_MapEx(map, x, y, z, width, height, 0, Blit_Alpha.Blit_None, -1, Blit_Mirror.Blit_None, Blit_Filter.Blit_None, False)
        End Sub

        ''' <summary>
        ''' z, alpha, color, mirror and filter are ignored. Images therefore stack in call order and
        ''' are never blended, tinted or mirrored as they would be in dx_lib32; only position, size,
        ''' angle and center take effect.
        ''' </summary>
        Public Sub DRAW_MapEx(ByVal map As Integer, ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal width As Integer, ByVal height As Integer, ByVal angle As Double, ByVal alpha As Blit_Alpha, ByVal color As Integer, ByVal mirror As Blit_Mirror, ByVal filter As Blit_Filter, ByVal center As Boolean)
            Dim image As Bitmap = TryCast(Find(map), Bitmap)
            If image Is Nothing Then Return
            If width = 0 Then width = image.Width
            If height = 0 Then height = image.Height
            Dim state As GraphicsState = canvas.Save()
            canvas.TranslateTransform(x, y)
            If center Then canvas.TranslateTransform(width / 2, height / 2)
            canvas.RotateTransform(CSng(angle))
            If center Then canvas.TranslateTransform(-width / 2, -height / 2)
            canvas.DrawImage(image, 0, 0, width, height)
            canvas.Restore(state)
        End Sub

        Public Function FONT_LoadSystemFont(ByVal name As String, ByVal size As Integer, ByVal bold As Boolean, ByVal italic As Boolean, ByVal underline As Boolean, ByVal strikeout As Boolean) As Integer
            Dim style As FontStyle = If(bold, FontStyle.Bold, 0) Or If(italic, FontStyle.Italic, 0) Or _
                If(underline, FontStyle.Underline, 0) Or If(strikeout, FontStyle.Strikeout, 0)
            Return Keep(New Font(name, size, style))
        End Function

        Public Sub FONT_UnloadSystemFont(ByVal font As Integer)
            Free(font)
        End Sub

        Public Sub DRAW_Text(ByVal font As Integer, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal color As Integer, ByVal align As Text_Align)
            Dim textFont As Font = TryCast(Find(font), Font)
            If textFont Is Nothing Then Return
            Using brush As New SolidBrush(System.Drawing.Color.FromArgb(color))
                canvas.DrawString(text, textFont, brush, x, y)
            End Using
        End Sub

        ' Puts the finished picture on the window, starts the next one on the given colour, lets
        ' the form handle its messages and holds the pace to the refresh rate given to Init.
        Public Sub Frame(ByVal backColor As Integer, ByVal z As Integer, ByVal vSync As Boolean)
            Using screen As Graphics = form.CreateGraphics()
                screen.DrawImageUnscaled(buffer, 0, 0)
            End Using
            canvas.Clear(System.Drawing.Color.FromArgb(backColor))
            Application.DoEvents()
            Dim wait As Integer = frameTime - CInt(clock.ElapsedMilliseconds)
            If wait > 0 Then Threading.Thread.Sleep(wait)
            clock.Restart()
        End Sub

        Public Sub Terminate()
            For Each resource As IDisposable In loaded.Values
                resource.Dispose()
            Next
            loaded.Clear()
            canvas.Dispose()
            buffer.Dispose()
        End Sub
    End Class

    Public Class dx_GFX_ClassClass
        Inherits dx_GFX_Class
    End Class

    Public Class dx_Input_Class
        Private held As New HashSet(Of Integer)
        Private hits As New HashSet(Of Integer)

        Public Sub Init(ByVal hWnd As Integer)
            Dim form As Control = Control.FromHandle(New IntPtr(hWnd))
            AddHandler form.KeyDown, AddressOf OnKeyDown
            AddHandler form.KeyUp, AddressOf OnKeyUp
        End Sub

        ''' <summary>
        ''' Only these six keys get their DirectInput code. Any other key becomes the negative of
        ''' its Keys value, so Key and Key_Hit are always False for any other DIK constant, where
        ''' DirectInput reports every key.
        ''' </summary>
        Private Shared Function ScanCode(ByVal key As Keys) As Integer
            Select Case key
                Case Keys.Escape : Return Key_Const.DIK_ESCAPE
                Case Keys.Return : Return Key_Const.DIK_RETURN
                Case Keys.A : Return Key_Const.DIK_A
                Case Keys.Z : Return Key_Const.DIK_Z
                Case Keys.Up : Return Key_Const.DIK_UP
                Case Keys.Down : Return Key_Const.DIK_DOWN
            End Select
            Return -key
        End Function

        Private Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            Dim code As Integer = ScanCode(e.KeyCode)
            If held.Add(code) Then hits.Add(code)
        End Sub

        Private Sub OnKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            Dim code As Integer = ScanCode(e.KeyCode)
            held.Remove(code)
            hits.Remove(code)
        End Sub

        ' The number of keys held down.
        Public Function Key_Press() As Integer
            Return held.Count
        End Function

        Public Function Key(ByVal k As Key_Const) As Boolean
            Return held.Contains(k)
        End Function

        ' True once for each press of a key, while it is held.
        Public Function Key_Hit(ByVal k As Key_Const) As Boolean
            Return hits.Remove(k)
        End Function
    End Class

    Public Class dx_Input_ClassClass
        Inherits dx_Input_Class
    End Class

    Public Class dx_Sound_Class
        Private files As New Dictionary(Of Integer, String)

        Public Sub Init(ByVal hWnd As Integer, ByVal channels As Integer)
        End Sub

        Public Function MUSIC_Load(ByVal path As String) As Integer
            files(files.Count + 1) = path
            Return files.Count
        End Function

        Public Function SOUND_Load(ByVal path As String) As Integer
            Return MUSIC_Load(path)
        End Function

        Public Sub MUSIC_Play(ByVal music As Integer, ByVal buffer As Sound_Buffer, ByVal looped As Boolean)
            Console.WriteLine("play " & files(music) & If(looped, " (looping)", ""))
        End Sub

        Public Sub SOUND_Play(ByVal sound As Integer, ByVal channel As Integer, ByVal looped As Boolean)
            MUSIC_Play(sound, Sound_Buffer.Sound_Buffer1, looped)
        End Sub

        ''' <summary>
        ''' Unloading does nothing here, and the path stays kept under its handle.
        ''' </summary>
        Public Sub MUSIC_Unload(ByVal music As Integer)
        End Sub

        Public Sub Terminate()
        End Sub
    End Class

    Public Class dx_Sound_ClassClass
        Inherits dx_Sound_Class
    End Class

    Public Class dx_System_Class
        Private random As New Random

        ' A whole number between the two bounds, both included, in either order.
        Public Function MATH_Rand(ByVal bound1 As Integer, ByVal bound2 As Integer) As Integer
            Return random.Next(Math.Min(bound1, bound2), Math.Max(bound1, bound2) + 1)
        End Function

        Public Function MATH_IntersectRect(ByVal rect1 As GFX_Rect, ByVal rect2 As GFX_Rect) As Boolean
            Return rect1.X < rect2.X + rect2.Width AndAlso rect2.X < rect1.X + rect1.Width AndAlso _
                rect1.Y < rect2.Y + rect2.Height AndAlso rect2.Y < rect1.Y + rect1.Height
        End Function

        Public Function MATH_PointInRect(ByVal x As Integer, ByVal y As Integer, ByVal rect As GFX_Rect) As Boolean
            Return x >= rect.X AndAlso x < rect.X + rect.Width AndAlso y >= rect.Y AndAlso y < rect.Y + rect.Height
        End Function
    End Class

    Public Class dx_System_ClassClass
        Inherits dx_System_Class
    End Class

End Namespace
