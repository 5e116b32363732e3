' Stand-in for the DirectX library dx_lib32 (see Tipos.vb): mouse and keyboard, read from the
' window's own events.

Public Class dx_Input_Class

    Private WithEvents pForm As Form
    Private pPos As Point
    Private pBoton As Boolean
    ''' <summary>
    ''' A left press since the last frame's state was read, so that a click that starts and ends
    ''' between two frames still reads as down for one frame.
    ''' </summary>
    Private pPulsado As Boolean
    Private pEstado As Mouse_Data
    Private pFrame As Integer = -1
    Private pTeclas As New List(Of Keys)

    Public Sub Init(ByVal hWnd As Integer)
        pForm = Control.FromHandle(New IntPtr(hWnd))
    End Sub

    ''' <summary>
    ''' The pointer in the window's client coordinates and the left button, one state a frame.
    ''' </summary>
    Public ReadOnly Property Mouse As Mouse_Data
        Get
            If pFrame <> dx_GFX_Class.Frames Then
                pFrame = dx_GFX_Class.Frames
                pEstado.X = pPos.X
                pEstado.Y = pPos.Y
                pEstado.Left_Button = pBoton Or pPulsado
                pPulsado = False
            End If
            Return pEstado
        End Get
    End Property

    ''' <summary>
    ''' True once for each press of the key in the window.
    ''' </summary>
    Public Function Key_Hit(ByVal Key As Key_Const) As Boolean
        Return pTeclas.Remove(Key)
    End Function

    Private Sub pForm_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pForm.MouseMove, pForm.MouseDown, pForm.MouseUp
        pPos = e.Location
    End Sub

    Private Sub pForm_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pForm.MouseDown
        If e.Button = MouseButtons.Left Then
            pBoton = True
            pPulsado = True
        End If
    End Sub

    Private Sub pForm_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pForm.MouseUp
        If e.Button = MouseButtons.Left Then pBoton = False
    End Sub

    Private Sub pForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles pForm.KeyDown
        pTeclas.Add(e.KeyCode)
    End Sub
End Class
