' Stand-in for the DirectX library dx_lib32 (see Tipos.vb): graphics, drawn with System.Drawing
' into a back buffer that Frame shows in the program's window.

Public Class dx_GFX_Class

    ''' <summary>
    ''' Counts the frames shown, so that dx_Input_Class reads one mouse state a frame.
    ''' </summary>
    Friend Shared Frames As Integer

    Private pForm As Form
    Private pBuffer As Bitmap
    Private pGraphics As Graphics
    ' Handles are indices here, counting up from 0 in load order; a freed slot holds Nothing.
    Private pMaps As New List(Of Bitmap)
    Private pRegions As New List(Of Rectangle)
    Private pFonts As New List(Of Font)

    Public Sub Init(ByVal hWnd As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Bpp As Integer, ByVal Windowed As Boolean, ByVal VSync As Boolean)
        pForm = Control.FromHandle(New IntPtr(hWnd))
        If Windowed Then
            pForm.ClientSize = New Size(Width, Height)
            ' The game loop runs inside the form's Load; hiding and showing it maps the window now.
            pForm.Visible = False
            pForm.Visible = True
        End If
        pBuffer = New Bitmap(Width, Height)
        pGraphics = Graphics.FromImage(pBuffer)
        ' Images are stretched without filtering (Blit_Filter.Filter_None).
        pGraphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
    End Sub

    ''' <summary>
    ''' Loads an image file and returns its handle, or -1 when the file can't be read. The two
    ''' flags that ClsVentana passes change nothing here.
    ''' </summary>
    Public Function MAP_Load(ByVal Filename As String, ByVal ColorKey As Integer, Optional ByVal Flag1 As Boolean = False, Optional ByVal Flag2 As Boolean = False) As Integer
        Dim Imagen As Bitmap
        Try
            Using Archivo As New Bitmap(Filename.Replace("\"c, IO.Path.DirectorySeparatorChar))
                Imagen = New Bitmap(Archivo)
            End Using
        Catch ex As Exception
            Return -1
        End Try
        pMaps.Add(Imagen)
        pRegions.Add(Rectangle.Empty)
        Return pMaps.Count - 1
    End Function

    Public Sub MAP_Unload(ByVal Map As Integer)
        Liberar(pMaps, Map)
    End Sub

    Public Sub MAP_GetInfo(ByVal Map As Integer, ByRef Info As GFX_Info)
        Dim Imagen As Bitmap = Mapa(Map)
        Info.Width = If(Imagen Is Nothing, 0, Imagen.Width)
        Info.Height = If(Imagen Is Nothing, 0, Imagen.Height)
    End Sub

    ''' <summary>
    ''' Sets the part of the image that later draws of that map use; an empty rect means the whole.
    ''' </summary>
    Public Sub MAP_SetRegion(ByVal Map As Integer, ByVal Region As GFX_Rect)
        If Mapa(Map) IsNot Nothing Then pRegions(Map) = New Rectangle(Region.X, Region.Y, Region.Width, Region.Height)
    End Sub

    Public Sub DRAW_Map(ByVal Map As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer, ByVal Width As Integer, ByVal Height As Integer)
        DRAW_MapEx(Map, X, Y, Z, Width, Height, 0, Blit_Alpha.Blendop_Color, ARGB_Set(255, 255, 255, 255), Blit_Mirror.Mirror_None, Blit_Filter.Filter_None, False)
    End Sub

    ''' <summary>
    ''' Draws the map's region stretched into Width x Height, with the alpha of Color applied.
    ''' </summary>
    Public Sub DRAW_MapEx(ByVal Map As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Angle As Single, ByVal Alpha As Blit_Alpha, ByVal Color As Integer, ByVal Mirror As Blit_Mirror, ByVal Filter As Blit_Filter, ByVal Flag As Boolean)
        Dim Imagen As Bitmap = Mapa(Map)
        If Imagen Is Nothing Then Return
        Dim Region As Rectangle = pRegions(Map)
        If Region.Width <= 0 OrElse Region.Height <= 0 Then Region = New Rectangle(Point.Empty, Imagen.Size)
        Using Atributos As New ImageAttributes
            Atributos.SetColorMatrix(New ColorMatrix With {.Matrix33 = ((Color >> 24) And &HFF) / 255.0F})
            pGraphics.DrawImage(Imagen, New Rectangle(X, Y, Width, Height), Region.X, Region.Y, Region.Width, Region.Height, GraphicsUnit.Pixel, Atributos)
        End Using
    End Sub

    Public Sub DRAW_Line(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal Z As Integer, ByVal Color As Integer)
        Using Lapiz As New Pen(Drawing.Color.FromArgb(Color))
            pGraphics.DrawLine(Lapiz, X1, Y1, X2, Y2)
        End Using
    End Sub

    Public Sub DRAW_Text(ByVal Font As Integer, ByVal Text As String, ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer, ByVal Color As Integer, ByVal Align As Text_Align)
        Using Pincel As New SolidBrush(Drawing.Color.FromArgb(Color)), Formato As New StringFormat With {.Alignment = {StringAlignment.Center, StringAlignment.Near, StringAlignment.Far}(Align)}
            pGraphics.DrawString(Text, pFonts(Font), Pincel, X, Y, Formato)
        End Using
    End Sub

    Public Function ARGB_Set(ByVal Alpha As Integer, ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer) As Integer
        Return Drawing.Color.FromArgb(Alpha, Red, Green, Blue).ToArgb()
    End Function

    Public Function FONT_LoadSystemFont(ByVal Name As String, ByVal Size As Integer, ByVal Bold As Boolean, ByVal Italic As Boolean, ByVal Underline As Boolean, ByVal Strikeout As Boolean) As Integer
        Dim Estilo As FontStyle = If(Bold, FontStyle.Bold, 0) Or If(Italic, FontStyle.Italic, 0) Or If(Underline, FontStyle.Underline, 0) Or If(Strikeout, FontStyle.Strikeout, 0)
        pFonts.Add(New Font(Name, Size, Estilo))
        Return pFonts.Count - 1
    End Function

    Public Sub FONT_UnloadSystemFont(ByVal Font As Integer)
        Liberar(pFonts, Font)
    End Sub

    ''' <summary>
    ''' Shows the back buffer in the window, lets the window handle its pending events, then clears
    ''' the buffer for the next frame.
    ''' </summary>
    Public Sub Frame()
        Using Pantalla As Graphics = pForm.CreateGraphics()
            Pantalla.DrawImageUnscaled(pBuffer, 0, 0)
        End Using
        Application.DoEvents()
        Frames += 1
        pGraphics.Clear(Drawing.Color.Black)
    End Sub

    ''' <summary>
    ''' Frees a map or a font; a handle that is not loaded, or is already free, is left alone.
    ''' </summary>
    Private Shared Sub Liberar(Of T As IDisposable)(ByVal Lista As List(Of T), ByVal Handle As Integer)
        If Handle >= 0 AndAlso Handle < Lista.Count AndAlso Lista(Handle) IsNot Nothing Then
            Lista(Handle).Dispose()
            Lista(Handle) = Nothing
        End If
    End Sub

    Private Function Mapa(ByVal Map As Integer) As Bitmap
        Return If(Map >= 0 AndAlso Map < pMaps.Count, pMaps(Map), Nothing)
    End Function
End Class
