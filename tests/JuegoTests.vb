' Drives the whole game through its window. Each test starts a Juego, which runs the program and
' reaches it with xdotool, clicking and pressing keys as a user would. It then reads Form1's
' private fields and panels on the game's thread to check the result, and Using ends the game with
' Escape if a test leaves it running. The board has 48 cells, 8 to a row, and it is solved when
' cell i holds tile i, the order that Resuelto spells out.
Imports Xunit

''' <summary>
''' Each job of the game, run in its window as a user runs it.
''' </summary>
Public Class JuegoTests

    Private Shared ReadOnly Resuelto As String = String.Join(",", Enumerable.Range(0, 48))

    Private Shared Function Orden(ByVal Juego As Juego) As String
        ' CuadrosOrdenar holds one tile number for each cell, so joining it gives a string that
        ' can be compared whole.
        Return String.Join(",", CType(Juego.Campo("CuadrosOrdenar"), Integer()))
    End Function

    ''' <summary>
    ''' Puts the board in order but for the pairs of cells given, each holding the other's tile.
    ''' </summary>
    Private Shared Sub Ordenar(ByVal Juego As Juego, ParamArray Cambiadas As Integer())
        ' Campo returns the game's own array, so the writes below change the board itself, and
        ' running them on the game's thread keeps a frame from seeing it half written.
        Dim Tablero As Integer() = Juego.Campo("CuadrosOrdenar")
        Juego.EnJuego(Function()
                          For i As Integer = 0 To 47
                              Tablero(i) = i
                          Next
                          ' Cambiadas is read in pairs: Ordenar(Juego, 5, 6, 46, 47) puts tile 6
                          ' in cell 5, tile 5 in cell 6, tile 47 in cell 46 and tile 46 in cell
                          ' 47.
                          For i As Integer = 0 To Cambiadas.Length - 1 Step 2
                              Tablero(Cambiadas(i)) = Cambiadas(i + 1)
                              Tablero(Cambiadas(i + 1)) = Cambiadas(i)
                          Next
                          Return True
                      End Function)
    End Sub

    ''' <summary>
    ''' The alpha that a panel of the game draws with.
    ''' </summary>
    Private Shared Function AlfaVisible(ByVal Juego As Juego, ByVal Nombre As String) As Integer
        Dim Panel As Global.ClsVentana.ClsVentana = Juego.Panel(Nombre)
        Return Juego.EnJuego(Function() GetType(Global.ClsVentana.ClsVentana).GetField("pAlphaVisu", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Panel))
    End Function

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
            ' Escape ends the thread, disposes the form and leaves oGFX set to Nothing.
            Assert.Null(Juego.Form.GetType().GetField("oGFX", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Juego.Form))
        End Using
    End Sub

    <Fact>
    Public Sub ExitButton_EndsProgram()
        Using Juego As New Juego
            Juego.Clic(960, 735)
            Assert.True(Juego.Terminado())
        End Using
    End Sub

    <Fact>
    Public Sub ChoosePicture_CancelKeepsAll_ChosenFileBecomesPreviewAndOpensPlay()
        Using Juego As New Juego
            ' A focus reduction on the picture button: it draws fainter while the pointer is on it.
            Dim Boton As Global.ClsVentana.ClsVentana = Juego.Panel("oBtnLoadImg")
            Juego.EnJuego(Function()
                              Boton.ModTransparencia = 20
                              Return True
                          End Function)
            ' After Cancel no picture is loaded and the play buttons stay at 80. The pointer is
            ' left on the picture button, so it draws at 255 less 20 percent, 204.
            Juego.ElegirImagen("")
            Assert.False(Juego.Campo("ImagenCargada"))
            Assert.Equal(80, Juego.Panel("oBtnJuego1").Transparencia)
            Assert.Equal(204, AlfaVisible(Juego, "oBtnLoadImg"))

            Juego.NuevaPartida()
            ' NuevaPartida ends with a click at (230, 665), which takes the pointer off the
            ' picture button and brings its alpha back to 255.
            Assert.Equal(255, AlfaVisible(Juego, "oBtnLoadImg"))
            Assert.True(Juego.Campo("ImagenCargada"))
            Assert.Equal(Juego.Campo("imgImagen"), Juego.Panel("oPCT1").Imagen)
            ' The preview shows the loaded picture's handle, and that handle is not -1, the value
            ' MAP_Load returns when it fails.
            Assert.NotEqual(-1L, Juego.Panel("oPCT1").Imagen)
            Assert.Equal(0, Juego.Panel("oBtnJuego1").Transparencia)
            Assert.Equal(0, Juego.Panel("oBtnJuego2").Transparencia)
        End Using
    End Sub

    <Fact>
    Public Sub Play_DoesNothingWithoutPicture_ElseCutsAndShufflesIt()
        Using Juego As New Juego
            ' Both play buttons, clicked with no picture loaded, leave the second menu hidden.
            Juego.Clic(230, 665)
            Juego.Clic(390, 665)
            Assert.False(Juego.Panel("oMenu2").Visible)

            Juego.NuevaPartida()
            Assert.True(Juego.Panel("oMenu2").Visible)
            Assert.False(Juego.Panel("oMenu1").Visible)
            Dim Tile As dx_lib32.GFX_Rect = CType(Juego.Campo("cuadros"), dx_lib32.GFX_Rect())(19)
            ' Cell 19 is column 3, row 2, so with 20 x 20 tiles its rectangle starts at (3 * 20, 2
            ' * 20) = (60, 40).
            Assert.Equal({60, 40, 20, 20}, {Tile.X, Tile.Y, Tile.Width, Tile.Height})
            ' Sorted, the shuffled order must give 0 to 47, so the shuffle only moves tiles and
            ' neither loses nor repeats any.
            Assert.Equal(Resuelto, String.Join(",", Orden(Juego).Split(","c).Select(AddressOf Integer.Parse).OrderBy(Function(n) n)))
        End Using
    End Sub

    <Fact>
    Public Sub Swap_FirstClickMarksCell_SecondSwapsTheCellsUnderThePointer()
        Using Juego As New Juego
            Juego.NuevaPartida()
            Dim Antes As String() = Orden(Juego).Split(","c)
            Dim Tablero As Global.ClsVentana.ClsVentana = Juego.Panel("oPCT2")
            ' The first pixel of cell 19 (column 3, row 2), then the last pixel of cell 0.
            Juego.Clic(Tablero.X + 300, Tablero.Y + 200)
            Assert.Equal(19, Juego.Campo("CuadroSelect"))
            Juego.Clic(Tablero.X + 99, Tablero.Y + 99)
            ' The second click swaps the two cells and clears the mark back to -1.
            Assert.Equal(-1, Juego.Campo("CuadroSelect"))
            Dim Despues As String() = Orden(Juego).Split(","c)
            Assert.Equal({Antes(0), Antes(19)}, {Despues(19), Despues(0)})
            ' Cells 0 and 19 trade tiles, and the other 46 cells keep theirs.
            Assert.Equal(46, Enumerable.Range(0, 48).Count(Function(i) Antes(i) = Despues(i)))
        End Using
    End Sub

    <Fact>
    Public Sub Win_ShowsPanelOnlyWhenEveryTileIsInPlace()
        Using Juego As New Juego
            Juego.NuevaPartida()
            Ordenar(Juego, 5, 6, 46, 47)
            Juego.ClicCelda(5)
            Juego.ClicCelda(6)
            ' With one pair mended, cells 46 and 47 are still swapped, so there is no win yet.
            Assert.False(Juego.Panel("oMenuGanar").Visible)
            Juego.ClicCelda(47)
            Juego.ClicCelda(46)
            Assert.True(Juego.Panel("oMenuGanar").Visible)
            Assert.True(Juego.Panel("oBtnGanar").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub WinButton_ShowsMenu_WhereSecondPlayButtonShowsBoardAsLeft()
        Using Juego As New Juego
            Juego.NuevaPartida()
            Ordenar(Juego, 0, 1)
            Juego.ClicCelda(0)
            Juego.ClicCelda(1)
            ' The win button hides the win panel and the board and shows the first menu again.
            Juego.Clic(512, 497)
            Assert.False(Juego.Panel("oMenuGanar").Visible)
            Assert.False(Juego.Panel("oMenu2").Visible)
            Assert.True(Juego.Panel("oMenu1").Visible)

            Juego.Clic(390, 665)
            Assert.True(Juego.Panel("oMenu2").Visible)
            ' The second play button at (390, 665) goes back to the board, which is still solved,
            ' so no new shuffle has run.
            Assert.Equal(Resuelto, Orden(Juego))
        End Using
    End Sub
End Class
