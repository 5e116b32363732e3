Imports System.Drawing
Imports Xunit

''' <summary>
''' Each job of the game, run in its window as a user runs it.
''' </summary>
Public Class JuegoTests

    <Fact>
    Public Sub Start_ShowsMenuWindow_AndEscapeEndsProgram()
        Using Juego As New Juego
            Assert.Equal(Juego.Titulo, Juego.EnJuego(Function() Juego.Form.Text))
            Assert.Equal(New Size(1024, 768), Juego.EnJuego(Function() Juego.Form.ClientSize))
            Assert.True(Juego.Panel("oMenu1").Visible)
            Assert.False(Juego.Panel("oMenu2").Visible)
            Assert.False(Juego.Panel("oMenuGanar").Visible)

            Juego.Tecla("Escape")
            Assert.True(Juego.Terminado())
            Assert.True(Juego.Form.IsDisposed)
        End Using
    End Sub
End Class
