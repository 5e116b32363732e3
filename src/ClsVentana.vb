Imports System.Drawing
Imports dx_lib32

''' <summary>
''' Panel that keeps a screen rectangle (pLoc), an engine image handle and a caption, and draws them
''' through the dx_GFX_Class passed to load. The per-frame order is Input with the current mouse
''' state, then Draw, after load has stored the engine objects that both use.
''' </summary>
Public Class ClsVentana

    Private pGFX As dx_GFX_Class
    Private pSystem As dx_System_Class
    Private pImg As Long
    Private pIsLoad As Boolean
    Private pFont As Long
    Private pFontColor As Int32
    Private pVisible As Boolean = True
    Private pFoco As Boolean
    Private pMouseSobre As Boolean
    Private mouseOld As Mouse_Data
    Private pContenedor As Boolean
    'Estructura que contiene la seccion de las 8 areas de las esquinas y sus tamaños
    Private pAreas(8) As GFX_Rect

    Private pLoc As GFX_Rect   'Coordenadas de la ventanta
    Private pPos As GFX_Rect   'Coordenadas del Padre

    ''' <summary>
    ''' Opacity is stored as 0 to 255, where 255 is opaque; the initializer runs before New, so the
    ''' first Calc_Alpha sees 255.
    ''' </summary>
    Private pAlpha As Integer = 255
    Private pAlphaMod As Integer
    ''' <summary>
    ''' The alpha actually passed to DRAW_MapEx. It is recomputed only by Calc_Alpha.
    ''' </summary>
    Private pAlphaVisu As Integer
    Private pTexto As String
    Enum EnumAlinVer
        Centro
        Superior
        Inferior
    End Enum
    Public AlinHor As Text_Align
    Public AlinVer As EnumAlinVer

#Region "Eventos"
    Public Event Mouse_clic()
#End Region
#Region "Propiedades"
    Public Property Visible() As Boolean
        Set(ByVal Value As Boolean)
            pVisible = Value
            ' Children live at indices 1 to pNumChild; slot 0 of Child is never filled.
            For a As Integer = 1 To pNumChild
                Child(a).Visible = Value
            Next
        End Set
        Get
            Return pVisible
        End Get
    End Property
    Public Property Foco As Boolean
        Set(value As Boolean)
            pFoco = value
            Calc_Alpha()
        End Set
        Get
            Return pFoco
        End Get
    End Property
    Public Property Transparencia As Integer
        Set(value As Integer)
            ' Maps a percentage to inverted alpha. For example, 40 gives 255 - 102 = 153, and
            ' anything outside 0 to 100 is clamped to 0 or 255.
            pAlpha = Saturar(value * -2.55 + 255, 0, 255) 'Convertimos Valores de 0 a 100 a valores de 0 a 255
            Calc_Alpha()
        End Set
        Get
            ' Inverse of the setter: 153 gives 100 - 60 = 40.
            Return 100 - (pAlpha * 100 / 255)
        End Get
    End Property
    Public Property ModTransparencia As Integer
        Set(value As Integer)
            ' Percentage to an alpha reduction: 20 gives 51.
            pAlphaMod = Saturar(255 * value / 100, 0, 255) 'Convertimos Valores de 0 a 100 a valores de 0 a 255
            Calc_Alpha()
        End Set
        Get
            Return pAlphaMod * 100 / 255
        End Get
    End Property
    ''' <summary>
    ''' Texto o Cadena que tiene la Ventana
    ''' </summary>
    ''' <value>Object</value>
    ''' <returns>Texto</returns>
    Public Property Texto() As Object
        Set(value As Object)
            pTexto = value
        End Set
        Get
            Return pTexto
        End Get
    End Property
    ''' <summary>
    ''' Color del Texto de la Ventana
    ''' </summary>
    ''' <value>Color en Int32 (GetRGB)</value>
    ''' <returns>Int32</returns>
    ''' <remarks>Devuelve un Int32 (GfxColor)</remarks>
    Public Property FontColor() As Object
        Set(value As Object)
            ' The Object value is converted implicitly to Int32, so a value that cannot be
            ' converted throws at assignment.
            pFontColor = value
        End Set
        Get
            Return pFontColor
        End Get
    End Property
    Public Property X() As Integer
        Set(value As Integer)
            pLoc.X = value
        End Set
        Get
            Return pLoc.X
        End Get
    End Property
    Public Property Y() As Integer
        Set(value As Integer)
            pLoc.Y = value
        End Set
        Get
            Return pLoc.Y
        End Get
    End Property
    Public Property Imagen As Long
        Set(value As Long)
            pImg = value
        End Set
        Get
            Return pImg
        End Get
    End Property
#End Region
#Region "Funciones Privadas"
    ''' <summary>
    ''' Defaults to 0 to 100, but every caller here passes 0 and 255.
    ''' </summary>
    Private Function Saturar(ByVal Valor As Integer, Optional ByVal Min As Integer = 0, Optional ByVal Max As Integer = 100) As Integer

        If Valor < Min Then
            Valor = Min
        End If
        If Valor > Max Then
            Valor = Max
        End If

        Return Valor

    End Function
    Private Sub Calc_Alpha()
        If pFoco Then
            ' Focus subtracts the reduction from the base alpha. With pAlpha 153 and pAlphaMod 51,
            ' the panel draws at 102, never below 0.
            pAlphaVisu = Saturar(pAlpha - pAlphaMod, 0, 255)
        Else
            pAlphaVisu = pAlpha
        End If
    End Sub
    Private Sub Calc_Pos_Texto()

    End Sub
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Establece los Valores del objeto
    ''' </summary>
    ''' <param name="nGFX">Objeto GFX del Motor</param>
    ''' <param name="nSystem">Objeto System del Motor</param>
    ''' <param name="nImagen">Ruta de la imagen o un Número de Imagen (Map_ID) </param>
    ''' <param name="nWidth">Ancho del Imagen</param>
    ''' <param name="nHeight">Alto del Imagen</param>
    ''' <param name="nX">Posición horizontal de inical</param>
    ''' <param name="nY">Posición vertical de inical</param>
    Public Sub load(ByRef nGFX As dx_GFX_Class, ByRef nSystem As dx_System_Class, ByVal nImagen As String, ByVal nWidth As Integer, ByVal nHeight As Integer, Optional ByVal nX As Integer = 0, Optional ByVal nY As Integer = 0)
        'Asignación de punteros y Posiciones
        pGFX = nGFX
        pSystem = nSystem
        pLoc.X = nX
        pLoc.Y = nY
        pPos.X = nX
        pPos.Y = nY

        'Si se utiliza una imagen 
        If IsNumeric(nImagen) Then
            ' A numeric string is taken as an already loaded map ID, and pIsLoad stays False in
            ' this branch.
            pImg = nImagen
            'Si no se usa una imagen sino un fichero
        ElseIf nImagen <> "" Then
            ' Loads the file through the engine; an empty nImagen skips both branches and leaves
            ' pImg as it was.
            pImg = pGFX.MAP_Load(nImagen, 0, True, False)
            'La imagen se ha cargado correctamente
            If pImg >= 0 Then
                pIsLoad = True
            End If
        End If
        pLoc.Width = nWidth
        pLoc.Height = nHeight
    End Sub
    ''' <summary>
    ''' Dibuja el Objeto en el Backbuffer del Motor
    ''' </summary>
    ''' <param name="nZ">Capa Z</param>
    Public Sub Draw(Optional ByVal nZ As Integer = 0)
        If pVisible = True Then

            If Not pContenedor Then

                'Calculamos las nuevas posicion y tamaño del marco
                Dim ptrLoc As GFX_Rect

                ' Shrinks the frame by the insets. With X 10, Width 100, left inset 4 and right
                ' inset 6, it draws at X 14 with width 90.
                ptrLoc.X = pLoc.X + pAreas(8).Width
                ptrLoc.Y = pLoc.Y + pAreas(5).Height

                ptrLoc.Width = pLoc.Width - pAreas(8).Width - pAreas(6).Width
                ptrLoc.Height = pLoc.Height - pAreas(5).Height - pAreas(7).Height

                'Dibujado del Marco
                pGFX.DRAW_MapEx(pImg, ptrLoc.X, ptrLoc.Y, nZ, ptrLoc.Width, ptrLoc.Height, 0, Blit_Alpha.Blendop_Color, pGFX.ARGB_Set(pAlphaVisu, 255, 255, 255), Blit_Mirror.Mirror_None, Blit_Filter.Filter_None, False)

                If pTexto <> "" Then
                    ' The caption is placed in the frame: AlinHor anchors it at the left edge, the
                    ' centre or the right edge, and AlinVer starts it at the top, middle or bottom.
                    Dim TextoX As Integer = ptrLoc.X + ptrLoc.Width \ 2
                    Dim TextoY As Integer = ptrLoc.Y + ptrLoc.Height \ 2
                    If AlinHor = Text_Align.Align_Left Then TextoX = ptrLoc.X
                    If AlinHor = Text_Align.Align_Right Then TextoX = ptrLoc.X + ptrLoc.Width
                    If AlinVer = EnumAlinVer.Superior Then TextoY = ptrLoc.Y
                    If AlinVer = EnumAlinVer.Inferior Then TextoY = ptrLoc.Y + ptrLoc.Height
                    pGFX.DRAW_Text(pFont, pTexto, TextoX, TextoY, nZ, pFontColor, AlinHor)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Pasar los valores de Entrada Mouse, Teclado al Objeto
    ''' </summary>
    Public Sub Input(ByVal mouse As Mouse_Data)

        '[Evento = Mouse_clic] - clic del Mouse
        If pSystem.MATH_PointInRect(mouse.X, mouse.Y, pLoc) And pVisible = True Then
            pMouseSobre = True
            Foco = True

            'Comprobamos los eventos del mouse
            If mouseOld.Left_Button = False And mouse.Left_Button Then
                RaiseEvent Mouse_clic()
            End If
        Else
            pMouseSobre = False
            Foco = False
        End If


        'Obtenemos los Valores para posteriores comparaciones
        mouseOld = mouse

    End Sub

#End Region

#Region "Objetos Inyectados (Child)"
    Private pNumChild As Integer

    Private Child(0) As ClsVentana
    Private ListDraw(0) As Int32
    Sub New()

        'Recalcular el Alpha y el AlfalModificado
        Calc_Alpha()
    End Sub
    ''' <summary>
    ''' Añadir un objeto Child (Se mueve con el objeto Padre) a la Ventana
    ''' </summary>
    ''' <param name="nVentana">Objeto Ventana</param>
    Public Sub Add_Child(ByRef nVentana As ClsVentana)
        'Redimensionamos la lista
        pNumChild = pNumChild + 1

        ' Grows the array by one and keeps the existing children; index pNumChild then holds the
        ' new one.
        ReDim Preserve Child(pNumChild)

        Child(pNumChild) = nVentana
        ' Converts the child's coordinates from parent-relative to absolute once, here. For
        ' example, child X 5 under parent X 100 becomes 105, and adding the same child twice
        ' applies the offset twice.
        Child(pNumChild).X = Child(pNumChild).X + pLoc.X
        Child(pNumChild).Y = Child(pNumChild).Y + pLoc.Y
    End Sub
#End Region
End Class
