' Unit tests for the panel class on its own: each test builds panels through Panel, then passes
' hand-made Mouse_Data states to Input, one call for each frame, or links and hides panels, and
' checks the event count or the positions and visibility that result.
Imports dx_lib32
Imports Xunit

''' <summary>
''' The panel class as Form1 uses it: a 100 x 50 rectangle at (10, 20) over an image already loaded.
''' </summary>
Public Class ClsVentanaTests

    Private Shared Function Panel(ByVal X As Integer, ByVal Y As Integer) As Global.ClsVentana.ClsVentana
        Dim Nuevo As New Global.ClsVentana.ClsVentana
        Nuevo.load(New dx_GFX_Class, New dx_System_Class, 0, 100, 50, X, Y)
        Return Nuevo
    End Function

    Private Shared Function Raton(ByVal X As Integer, ByVal Y As Integer, ByVal Boton As Boolean) As Mouse_Data
        Return New Mouse_Data With {.X = X, .Y = Y, .Left_Button = Boton}
    End Function

    <Fact>
    Public Sub Input_RaisesMouseClicOnNewPressInsideWhileVisible()
        Dim Boton As Global.ClsVentana.ClsVentana = Panel(10, 20)
        Dim Clics As Integer
        AddHandler Boton.Mouse_clic, Sub() Clics += 1

        ' A press held over two calls counts once, so the event fires on the change from up to
        ' down and not for as long as the button stays down.
        Boton.Input(Raton(50, 40, True))
        Boton.Input(Raton(50, 40, True))
        Assert.Equal(1, Clics)
        Boton.Input(Raton(50, 40, False))
        ' Released, then pressed at x 5, left of the panel's x 10, so the press is outside and
        ' raises nothing.
        Boton.Input(Raton(5, 40, True))
        Assert.Equal(1, Clics)
        ' While the panel is hidden, even a fresh press inside raises nothing.
        Boton.Visible = False
        Boton.Input(Raton(50, 40, False))
        Boton.Input(Raton(50, 40, True))
        Assert.Equal(1, Clics)
        Boton.Visible = True
        Boton.Input(Raton(50, 40, False))
        ' (10, 20) is the panel's own top-left corner, and it counts as inside.
        Boton.Input(Raton(10, 20, True))
        Assert.Equal(2, Clics)
    End Sub

    <Fact>
    Public Sub Add_Child_MovesChildByParent_AndVisibleReachesIt()
        Dim Padre As Global.ClsVentana.ClsVentana = Panel(10, 20)
        Dim Hijo As Global.ClsVentana.ClsVentana = Panel(5, 7)
        Padre.Add_Child(Hijo)
        ' The child's position is added to the parent's: (5, 7) plus (10, 20) gives (15, 27).
        Assert.Equal({15, 27}, {Hijo.X, Hijo.Y})
        Padre.Visible = False
        Assert.False(Hijo.Visible)
        Padre.Visible = True
        Assert.True(Hijo.Visible)
    End Sub
End Class
