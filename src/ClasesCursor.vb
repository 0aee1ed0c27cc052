''' <summary>
''' Moves a menu cursor, passed by reference, around a fixed cycle of four rows at Y 330, 370, 405
''' and 440, and sets each row's own X along with the new Y. Moving up wraps from 330 to 440, and
''' moving down wraps from 440 to 330; any other Y leaves the point unchanged.
''' </summary>
Public Class ClasesCursor

    'Movimientos del cursor por el menu (aunque lo llamo menu no hay menu, es un pingon simplemente)
    Public Shared Sub cursorArriba(ByRef puntocursor As Point)

        If (puntocursor.Y = 330) Then
            puntocursor.X = 330
            puntocursor.Y = 440
        ElseIf (puntocursor.Y = 370) Then
            puntocursor.X = 160
            puntocursor.Y = 330
        ElseIf (puntocursor.Y = 405) Then
            puntocursor.X = 270
            puntocursor.Y = 370
        ElseIf (puntocursor.Y = 440) Then
            puntocursor.X = 320
            puntocursor.Y = 405
        End If


    End Sub

    ''' <summary>
    ''' Mirror of cursorArriba; for example, Y 370 becomes Y 405 with X 320.
    ''' </summary>
    Public Shared Sub cursorAbajo(ByRef puntocursor As Point)

        If (puntocursor.Y = 330) Then
            puntocursor.X = 270
            puntocursor.Y = 370
        ElseIf (puntocursor.Y = 370) Then
            puntocursor.X = 320
            puntocursor.Y = 405
        ElseIf (puntocursor.Y = 405) Then
            puntocursor.X = 330
            puntocursor.Y = 440
        ElseIf (puntocursor.Y = 440) Then
            puntocursor.X = 160
            puntocursor.Y = 330
        End If


    End Sub

End Class
