Imports dx_lib32
Imports System

''' <summary>
''' Runs the whole game inside its Load handler. Screens are ClsVentana objects: oMenu1 is the menu
''' with the picker and play buttons, oMenu2 holds the puzzle board, and oMenuGanar is the win
''' panel; click handlers at the end of the class switch which one is visible.
''' </summary>
Public Class Form1

    ' Declaración Objeto Direct-X
    Private oGFX As dx_GFX_Class
    Private oInput As dx_Input_Class
    Private oSystem As dx_System_Class

    ''' <summary>
    ''' The loop in Form1_Load runs while this is True; the Escape key or the exit button handler
    ''' sets it False.
    ''' </summary>
    Private MainLoop As Boolean     ' Bucle principal
    ' Textos
    Private lImpact As Long         ' Fuente de letra

    'Imagenes cargadas
    Private ImagenCargada As Boolean
    Private imgFondo1 As Long       ' Imagen del fondo
    Private imgMenu1 As Long        ' Imagen del menu
    Private imgBtnImagen As Long    ' imagen del boton "Cargar imagen"
    Private imgBtnAceptar As Long   ' Imagen del boton
    Private imgBtnCancelar As Long  ' imagen del boton
    Private imgBtnJugar As Long     ' imagen del boton
    Private imgImagen As Long       ' imagen a cargar
    Private imgSelect As Long       ' imagen a cargar
    Private imgGanar As Long        ' imagen a cargar
    Private imgNegro As Long        ' imagen de la colision en negro

    'Figuras
    Private cuadros(47) As GFX_Rect
    ''' <summary>
    ''' Maps each board cell to the original tile drawn there; cell i shows tile CuadrosOrdenar(i),
    ''' and the puzzle is solved when every entry equals its own index.
    ''' </summary>
    Private CuadrosOrdenar(47) As Integer
    ''' <summary>
    ''' -1 means no tile is picked yet; otherwise it holds the board cell (0 to 47) that gets the
    ''' selection overlay.
    ''' </summary>
    Private CuadroSelect As Integer
    ''' <summary>
    ''' Holds the first pick only for the moment of a swap; it is reset to -1 right after.
    ''' </summary>
    Private CuadroSelectOld As Integer
    Public DebugTexto As String

    ' Declaracion de objetos Visuales
    Private WithEvents oEscena As ClsVentana
    Private WithEvents oMenu1 As ClsVentana
    Private WithEvents oMenu2 As ClsVentana
    Private WithEvents oMenuGanar As ClsVentana
    Private WithEvents oPCT1 As ClsVentana
    Private WithEvents oPCT2 As ClsVentana
    Private WithEvents oBtnSalir As ClsVentana
    Private WithEvents oBtnLoadImg As ClsVentana
    Private WithEvents oBtnJuego1 As ClsVentana
    Private WithEvents oBtnJuego2 As ClsVentana
    Private WithEvents oBtnGanar As ClsVentana


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        oGFX = New dx_GFX_Class
        oInput = New dx_Input_Class
        oSystem = New dx_System_Class

        'Inicio Controles
        oEscena = New ClsVentana
        oMenu1 = New ClsVentana
        oMenu2 = New ClsVentana
        oMenuGanar = New ClsVentana
        oPCT1 = New ClsVentana
        oPCT2 = New ClsVentana
        oBtnSalir = New ClsVentana
        oBtnLoadImg = New ClsVentana
        oBtnJuego1 = New ClsVentana
        oBtnJuego2 = New ClsVentana
        oBtnGanar = New ClsVentana

        ' ********* Inicializar  DirectX *********
        'Iniciar DirectX
        Call oGFX.Init(Me.Handle.ToInt32, 1024, 768, 16, True, False)
        'Iniciar Input
        Call oInput.Init(Me.Handle.ToInt32)
        'Iniciar Font 
        lImpact = oGFX.FONT_LoadSystemFont("Lucida Console", 12, False, False, False, False)
        'Cargar Imagenes
        imgNegro = oGFX.MAP_Load(My.Application.Info.DirectoryPath & "\negro.png", 0)
        ' Each interface image is loaded from the application folder once; the handle is kept so
        ' the code after the loop can unload it.
        imgMenu1 = oGFX.MAP_Load(My.Application.Info.DirectoryPath & "\menu1.png", 0)
        imgGanar = oGFX.MAP_Load(My.Application.Info.DirectoryPath & "\imgGanar.png", 0)
        imgBtnImagen = oGFX.MAP_Load(My.Application.Info.DirectoryPath & "\btnimagen.png", 0)
        imgFondo1 = oGFX.MAP_Load(My.Application.Info.DirectoryPath & "\fondo1.png", 0)
        imgSelect = oGFX.MAP_Load(My.Application.Info.DirectoryPath & "\select.png", 0)
        imgBtnAceptar = oGFX.MAP_Load(My.Application.Info.DirectoryPath & "\imgaceptar.png", 0)
        imgBtnCancelar = oGFX.MAP_Load(My.Application.Info.DirectoryPath & "\btncancelar.png", 0)
        imgBtnJugar = oGFX.MAP_Load(My.Application.Info.DirectoryPath & "\btnjugar.png", 0)

        ' ********* Inicio: Programa Principal
        MainLoop = True

        'Cargando Controles
        oEscena.load(oGFX, oSystem, imgFondo1, 1024, 768, 0, 0)
        ' Both screens use the same background and rectangle; only the visibility flags set in the
        ' click handlers tell them apart.
        oMenu1.load(oGFX, oSystem, imgMenu1, 920, 700, 10, 10)
        oMenu2.load(oGFX, oSystem, imgMenu1, 920, 700, 10, 10)
        ' The X of 312 is (1024 - 400) / 2, which centres the 400-wide panel horizontally on the
        ' 1024-wide screen.
        oMenuGanar.load(oGFX, oSystem, imgGanar, 400, 300, 312, 232)
        oBtnGanar.load(oGFX, oSystem, imgBtnAceptar, 120, 50, 140, 240)
        ' oPCT1 and oPCT2 share the 800x600 rectangle at (60, 20), which is exactly 8 by 6 board
        ' cells of 100 pixels each.
        oPCT1.load(oGFX, oSystem, imgImagen, 800, 600, 60, 20)
        oPCT2.load(oGFX, oSystem, imgMenu1, 800, 600, 60, 20)
        oBtnLoadImg.load(oGFX, oSystem, imgBtnImagen, 120, 50, 60, 630)
        oBtnJuego1.load(oGFX, oSystem, imgBtnJugar, 120, 50, 190, 630)
        oBtnJuego2.load(oGFX, oSystem, imgBtnJugar, 120, 50, 320, 630)
        oBtnSalir.load(oGFX, oSystem, imgBtnCancelar, 120, 50, 900, 710)

        'Agregando Botones
        oMenu1.Add_Child(oBtnLoadImg)
        oMenu1.Add_Child(oPCT1)
        oMenu1.Add_Child(oBtnJuego1)
        oMenu1.Add_Child(oBtnJuego2)
        oMenu2.Add_Child(oPCT2)
        oMenuGanar.Add_Child(oBtnGanar)
        oMenu2.Visible = False
        oMenuGanar.Visible = False
        oBtnJuego1.Transparencia = 80 ' hasta que no haya una imagen cargada
        oBtnJuego2.Transparencia = 80 ' hasta que no haya una imagen cargada
        ' Neither value is a cell index at start, so the first click on the board only picks a
        ' tile.
        CuadroSelect = -1
        CuadroSelectOld = -1


        ' Because this loop runs inside Load, the handler does not return until the game ends.
        ' Each pass checks Escape, draws every control, passes the mouse state to the clickable
        ' ones, then shows the frame.
        While (MainLoop)

            ' Controles del juego
            If (oInput.Key_Hit(Key_Const.KEY_ESCAPE)) Then MainLoop = False


            'Draw
            oEscena.Draw()
            oMenu1.Draw()
            oMenu2.Draw()
            oPCT1.Draw()
            oPCT2.Draw()
            oPCT2.Input(oInput.Mouse)

            oBtnLoadImg.Draw()
            oBtnLoadImg.Input(oInput.Mouse)
            oBtnJuego1.Draw()
            oBtnJuego1.Input(oInput.Mouse)
            oBtnJuego2.Draw()
            oBtnJuego2.Input(oInput.Mouse)

            ' The tiles are drawn after oPCT2 so the shuffled picture is painted over the board's
            ' background.
            If oPCT2.Visible = True Then
                Draw_Cuadros()
            End If
            ' The win panel and its button are drawn after the board, so in call order they come
            ' after the tiles.
            oMenuGanar.Draw(-3)

            oBtnGanar.Draw(-3)
            oBtnGanar.Input(oInput.Mouse)

            oBtnSalir.Draw()
            oBtnSalir.Input(oInput.Mouse)

            Call oGFX.Frame()                    ' Presentar en Pantalla

        End While ' Fin bucle



        ' Fonts and images are released only after the loop ends, because every frame draws with
        ' them.
        Call oGFX.FONT_UnloadSystemFont(lImpact)
        Call oGFX.MAP_Unload(imgMenu1)
        Call oGFX.MAP_Unload(imgFondo1)
        Call oGFX.MAP_Unload(imgImagen)
        Call oGFX.MAP_Unload(imgBtnImagen)
        Call oGFX.MAP_Unload(imgBtnAceptar)
        Call oGFX.MAP_Unload(imgBtnCancelar)
        Call oGFX.MAP_Unload(imgBtnJugar)
        Call oGFX.MAP_Unload(imgSelect)
        Call oGFX.MAP_Unload(imgGanar)
        Call oGFX.MAP_Unload(imgNegro)
        oEscena = Nothing
        oMenu1 = Nothing
        oMenu2 = Nothing
        oMenuGanar = Nothing
        oPCT1 = Nothing
        oPCT2 = Nothing
        oBtnSalir = Nothing
        oBtnLoadImg = Nothing
        oBtnJuego1 = Nothing
        oBtnJuego2 = Nothing
        oBtnGanar = Nothing
        oSystem = Nothing
        oInput = Nothing
        oGFX = Nothing

        Me.Close() ' Cerrar programa

    End Sub

    ''' <summary>
    ''' Each board cell (c, f) takes the source rectangle of the tile it currently holds. For
    ''' example, with oPCT2 at (60, 20), cell 10 (c = 2, f = 1) is drawn at (260, 120) using
    ''' cuadros(CuadrosOrdenar(10)), in a 100x100 cell.
    ''' </summary>
    Private Sub Draw_Cuadros()
        Dim f As Integer
        Dim c As Integer

        For f = 0 To 5
            For c = 0 To 7
                Call oGFX.MAP_SetRegion(oPCT1.Imagen, cuadros(CuadrosOrdenar(c + f * 8)))
                Call oGFX.DRAW_Map(oPCT1.Imagen, c * 100 + oPCT2.X, f * 100 + oPCT2.Y, 0, 100, 100)
                If CuadroSelect = c + f * 8 Then
                    ' The selection image is drawn over the picked cell only, after that cell's
                    ' tile.
                    Call oGFX.DRAW_Map(imgSelect, c * 100 + oPCT2.X, f * 100 + oPCT2.Y, 0, 100, 100)
                End If
            Next c
        Next f

        ' Nine vertical lines (offsets 0 to 800) and seven horizontal lines (offsets 0 to 600)
        ' outline all 48 cells, including the outer border.
        For c = 0 To 8
            Call oGFX.DRAW_Line(c * 100 + oPCT2.X, oPCT2.Y, c * 100 + oPCT2.X, oPCT2.Y + 600, -2, oGFX.ARGB_Set(255, 0, 0, 0))
        Next
        For f = 0 To 6
            Call oGFX.DRAW_Line(oPCT2.X, f * 100 + oPCT2.Y, oPCT2.X + 800, f * 100 + oPCT2.Y, -2, oGFX.ARGB_Set(255, 0, 0, 0))
        Next



    End Sub


    ''' <summary>
    ''' Needs an image already set on oPCT1. The image is divided into 48 source rectangles in
    ''' row-major order, so tile k sits at column k Mod 8 and row k \ 8. For a 1024x768 picture each
    ''' tile is 128x128, and tile 19 (c = 3, f = 2) starts at (384, 256).
    ''' </summary>
    Private Sub Calcular_cuadros()
        '-------------------------------------------
        ' Procedimiento Calcular_cuadros
        ' Identifica cada cuadro de la imagen 
        '-------------------------------------------
        Dim info As New GFX_Info
        Dim alto As Integer
        Dim ancho As Integer
        Dim f As Integer
        Dim c As Integer
        Call oGFX.MAP_GetInfo(oPCT1.Imagen, info)

        ancho = info.Width / 8
        alto = info.Height / 6
        For f = 0 To 5
            For c = 0 To 7
                cuadros(c + f * 8).X = c * ancho
                cuadros(c + f * 8).Width = ancho
                cuadros(c + f * 8).Y = f * alto
                cuadros(c + f * 8).Height = alto
            Next c
        Next f

        ' Mezclar
        Barajar_Cuadros()
    End Sub

    ''' <summary>
    ''' Builds a random order by drawing each position's tile from a shrinking pool in aux, filling
    ''' CuadrosOrdenar from 47 down to 0.
    ''' </summary>
    Private Sub Barajar_Cuadros()
        ' Seeds Rnd from the system timer, so each game gets a different order.
        Randomize()
        Dim i As Integer
        Dim r As Integer
        Dim aux(47) As Integer

        ' Iniciar el arreglo auxiliar en orden
        For i = 0 To 47
            aux(i) = i
        Next i

        ' Crear un elemento nuevo a partir de los que quedan en cada iteraccion
        For i = 47 To 0 Step -1
            ' Rnd is in [0, 1), so r ranges from 0 to i - 1 and never picks the value still in
            ' slot i. At i = 0 the range collapses to r = 0, which takes the last value left.
            r = Int(Rnd() * i)
            CuadrosOrdenar(i) = aux(r)
            ' Actualizar los arreglos: copiar en el aux los valores que quedan en el 47, sustituir el elemento usado con -1
            aux(r) = aux(i)
            ' Moving the value from slot i into the used slot r keeps all unused values in slots 0
            ' to i - 1, the only range drawn from afterwards.
            aux(i) = -1
        Next i
        ' Checks that every position received a tile index.
        For i = 0 To 47
            If CuadrosOrdenar(i) = -1 Then MsgBox("Error")
        Next

    End Sub

    Private Sub oBtnSalir_EventHandler() Handles oBtnSalir.Mouse_clic
        MainLoop = False
    End Sub

    ''' <summary>
    ''' Only a non-empty path changes anything, so cancelling the dialog keeps the current image and
    ''' button state.
    ''' </summary>
    Private Sub oBtnLoadImg_EventHandler() Handles oBtnLoadImg.Mouse_clic
        Dim direc As String
        direc = oSystem.DLG_OpenFile(0, "Todos los archivos de imagen|*.bmp;*.gif;*.jpg;*.png", "Abrir imagen", My.Computer.FileSystem.SpecialDirectories.MyPictures)
        If direc <> "" Then
            ' The picture chosen before is freed; the code after the loop frees the last one.
            If ImagenCargada Then Call oGFX.MAP_Unload(imgImagen)
            imgImagen = oGFX.MAP_Load(direc, 0)
            ' The chosen picture becomes oPCT1's image, which Calcular_cuadros and Draw_Cuadros
            ' read tile regions from.
            oPCT1.Imagen = imgImagen
            ImagenCargada = True
            oBtnJuego1.Transparencia = 0
            oBtnJuego2.Transparencia = 0

        End If

    End Sub

    ''' <summary>
    ''' Each press cuts and reshuffles the picture again and clears any half-finished pick before
    ''' switching to the board screen.
    ''' </summary>
    Private Sub oBtnJuego1_EventHandler() Handles oBtnJuego1.Mouse_clic
        If ImagenCargada = True Then
            Call Calcular_cuadros()
            CuadroSelect = -1
            CuadroSelectOld = -1
            oMenu1.Visible = False
            oMenu2.Visible = True
        End If
    End Sub

    Private Sub oBtnJuego2_EventHandler() Handles oBtnJuego2.Mouse_clic
        If ImagenCargada = True Then
            CuadroSelect = -1
            CuadroSelectOld = -1
            oMenu1.Visible = False
            oMenu2.Visible = True
        End If
    End Sub

    Private Sub oPCT2_EventHandler() Handles oPCT2.Mouse_clic
        ' Al hacer Clic en el Picture del Juego
        Dim temp As Integer
        ' Converts the mouse position into a board cell. For example, mouse (375, 250) with the
        ' board at (60, 20) gives c = Int(3.15) = 3 and f = Int(2.3) = 2, which is cell 19.
        Dim c As Integer = Int((oInput.Mouse.X - oPCT2.X) / 100)
        Dim f As Integer = Int((oInput.Mouse.Y - oPCT2.Y) / 100)

        ' The first click only records a cell. The second click swaps the two cells' tiles and
        ' clears both picks; clicking the same cell twice swaps it with itself.
        If CuadroSelect = -1 Then
            CuadroSelect = c + f * 8
        Else
            CuadroSelectOld = CuadroSelect
            CuadroSelect = c + f * 8
            temp = CuadrosOrdenar(CuadroSelect)
            CuadrosOrdenar(CuadroSelect) = CuadrosOrdenar(CuadroSelectOld)
            CuadrosOrdenar(CuadroSelectOld) = temp
            CuadroSelect = -1
            CuadroSelectOld = -1

            ' Stops at the first cell that holds the wrong tile. The win panel is shown only if
            ' the loop reaches i = 47 with every earlier cell and cell 47 in place.
            For i = 0 To 47
                If CuadrosOrdenar(i) <> i Then Exit For
                If i = 47 Then
                    oMenuGanar.Visible = True

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns to the menu; the board stays solved until the play button reshuffles it.
    ''' </summary>
    Private Sub oBtnGanar_EventHandler() Handles oBtnGanar.Mouse_clic
        oMenuGanar.Visible = False
        oMenu1.Visible = True
        oMenu2.Visible = False

    End Sub
End Class
