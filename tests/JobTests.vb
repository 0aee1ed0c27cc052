<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One test for each job of the game, played through the keys on the running program.
Public Class JobTests
    Private Const MenuColour As Integer = &H1F3F8F, CursorColour As Integer = &HFFD700

    <Fact>
    Public Sub Start()
        Using game As New Game()
            Assert.Equal(New Size(800, 700), game.Form.ClientSize)
            Assert.Equal(New Point(160, 330), game.Value("puntocursor"))
            Assert.Equal(MenuColour, game.Pixel(400, 100))
            Assert.Equal(CursorColour, game.Pixel(170, 340))
            Assert.Contains("theme.mp3 (looping)", game.Output.ToString())
        End Using
    End Sub
End Class
