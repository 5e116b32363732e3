' Stand-in for the DirectX library dx_lib32 (see Tipos.vb): helpers.

Public Class dx_System_Class

    ''' <summary>
    ''' Inside when X &lt;= x &lt; X + Width and Y &lt;= y &lt; Y + Height.
    ''' </summary>
    Public Function MATH_PointInRect(ByVal X As Integer, ByVal Y As Integer, ByVal Rect As GFX_Rect) As Boolean
        Return X >= Rect.X AndAlso X < Rect.X + Rect.Width AndAlso Y >= Rect.Y AndAlso Y < Rect.Y + Rect.Height
    End Function

    ''' <summary>
    ''' Shows the open-file dialog and returns the chosen path, or "" when it is cancelled.
    ''' </summary>
    Public Function DLG_OpenFile(ByVal hWnd As Integer, ByVal Filter As String, ByVal Title As String, ByVal InitialDir As String) As String
        ' Windows hands the focus back to the window that had it when the dialog closes; here no
        ' window manager may do that, so the dialog does.
        Dim Anterior As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(Abierto) Abierto.Focused)
        Using Dialogo As New OpenFileDialog With {.Filter = Filter, .Title = Title, .InitialDirectory = InitialDir}
            Dim Resultado As DialogResult = Dialogo.ShowDialog(Control.FromHandle(New IntPtr(hWnd)))
            If Anterior IsNot Nothing Then Anterior.Focus()
            If Resultado = DialogResult.OK Then Return Dialogo.FileName
        End Using
        Return ""
    End Function
End Class
