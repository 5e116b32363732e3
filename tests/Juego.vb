''' <summary>
''' The game, started as its user starts it (My.Application's Main, on a thread of its own) in the
''' X display that the tests run in. Mouse and keys reach its window through that display with
''' xdotool; Form1's private fields are read by reflection from inside its running loop.
''' </summary>
Friend Class Juego
    Implements IDisposable

    Public Const Titulo As String = "Armar la imagen"
    Private ReadOnly Hilo As Thread
    Public ReadOnly Form As Form1
    Private ReadOnly Ventana As String

    Public Sub New()
        Dim Main As MethodInfo = GetType(Form1).Assembly.GetType("ClsVentana.My.MyApplication").GetMethod("Main", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
        Hilo = New Thread(Sub() Main.Invoke(Nothing, {New String() {}}))
        Hilo.SetApartmentState(ApartmentState.STA)
        Hilo.Start()
        Ventana = BuscarVentana(Titulo)
        ' A game that a test has ended may still stand in OpenForms, closed.
        Form = Application.OpenForms.OfType(Of Form1)().Single(Function(Abierto) Not Abierto.IsDisposed)
        ' The window shows before Form1_Load has set the screens up; CuadroSelectOld is the last
        ' field it sets before its loop.
        For i As Integer = 1 To 100
            If Campo("CuadroSelectOld") = -1 Then Return
            Thread.Sleep(100)
        Next
    End Sub

    ''' <summary>
    ''' Runs on the game's thread, between two frames.
    ''' </summary>
    Public Function EnJuego(Of T)(ByVal Funcion As Func(Of T)) As T
        Return Form.Invoke(Funcion)
    End Function

    Public Function Campo(ByVal Nombre As String) As Object
        Return EnJuego(Function() GetType(Form1).GetField(Nombre, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form))
    End Function

    ''' <summary>
    ''' A panel of Form1 (its WithEvents fields are stored under a leading underscore).
    ''' </summary>
    Public Function Panel(ByVal Nombre As String) As Global.ClsVentana.ClsVentana
        Return Campo("_" & Nombre)
    End Function

    Public Sub Clic(ByVal X As Integer, ByVal Y As Integer)
        Xdo($"mousemove --window {Ventana} {X} {Y} click 1")
        Esperar()
    End Sub

    Public Sub Tecla(ByVal Nombre As String)
        Xdo($"mousemove --window {Ventana} 5 5 key {Nombre}")
    End Sub

    ''' <summary>
    ''' The picture button, then the open-file dialog: a path typed and accepted, or Cancel.
    ''' </summary>
    Public Sub ElegirImagen(ByVal Ruta As String)
        Xdo($"mousemove --window {Ventana} 130 665 click 1")
        Dim Dialogo As String = BuscarVentana("Abrir imagen")
        ' Sent to the dialog's own windows: with no window manager here, the game window may
        ' stay above the dialog.
        If Ruta = "" Then
            Xdo($"click --window {BuscarVentana("Cancel")} 1")
        Else
            Xdo($"type --window {Dialogo} --delay 20 {Ruta}")
            Xdo($"key --window {Dialogo} Return")
        End If
        Esperar()
    End Sub

    ''' <summary>
    ''' A 160 x 120 picture chosen, then the play button: 48 tiles of 20 x 20.
    ''' </summary>
    Public Sub NuevaPartida()
        Dim Ruta As String = IO.Path.Combine(IO.Path.GetTempPath(), "armar-prueba.png")
        Using Imagen As New Bitmap(160, 120)
            Imagen.Save(Ruta, Imaging.ImageFormat.Png)
        End Using
        ElegirImagen(Ruta)
        Clic(230, 665)
    End Sub

    ''' <summary>
    ''' Clicks the board cell (0 to 47) in its middle.
    ''' </summary>
    Public Sub ClicCelda(ByVal Celda As Integer)
        Dim Tablero As Global.ClsVentana.ClsVentana = Panel("oPCT2")
        Clic(Tablero.X + (Celda Mod 8) * 100 + 50, Tablero.Y + (Celda \ 8) * 100 + 50)
    End Sub

    Public Function Terminado() As Boolean
        Return Hilo.Join(TimeSpan.FromSeconds(15))
    End Function

    ''' <summary>
    ''' Lets the window take what xdotool sent, and the loop run a few frames after it, unless the
    ''' game ended.
    ''' </summary>
    Private Sub Esperar()
        If Hilo.Join(500) Then Return
        For i As Integer = 1 To 3
            EnJuego(Function() True)
        Next
    End Sub

    Private Shared Function BuscarVentana(ByVal Nombre As String) As String
        For i As Integer = 1 To 200
            Dim Encontrada As String = Xdo($"search --onlyvisible --name ""^{Nombre}$""")
            If Encontrada <> "" Then Return Encontrada.Split(ControlChars.Lf)(0)
            Thread.Sleep(100)
        Next
        Throw New TimeoutException(Nombre)
    End Function

    Private Shared Function Xdo(ByVal Argumentos As String) As String
        Using Proceso As Process = Process.Start(New ProcessStartInfo("xdotool", Argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Salida As String = Proceso.StandardOutput.ReadToEnd()
            Proceso.WaitForExit()
            Return Salida.Trim()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Hilo.IsAlive Then
            Tecla("Escape")
            Terminado()
        End If
    End Sub
End Class
