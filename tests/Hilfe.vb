Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports HarmonyLib

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the window as the program creates it, from the default settings, with
''' Mono's serial gaps closed by the launcher's stand-in and every text it draws recorded.
''' </summary>
Public Module Hilfe
    Public ReadOnly Geschrieben As New List(Of String)
    Private Gepatcht As Boolean

    Public Function Neues_Fenster() As Hintergrund
        If Not Gepatcht Then
            SerialLauncher.Starter.Lücken_schließen()
            Dim h As New Harmony("tests")
            For Each m As MethodInfo In GetType(Graphics).GetMethods().Where(Function(x) x.Name = "DrawString")
                h.Patch(m, New HarmonyMethod(GetType(Hilfe), NameOf(Merken)))
            Next
            Gepatcht = True
        End If
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Registry.CurrentUser.DeleteSubKeyTree("Software\LogPlot20", False)
        Geschrieben.Clear()
        Dim f As New Hintergrund
        f.Show()
        Return f
    End Function

    Private Sub Merken(__args As Object())
        Geschrieben.Add(CStr(__args(0)))
    End Sub

    Public Function Rufe(Objekt As Object, Name As String, ParamArray Argumente As Object()) As Object
        Return Objekt.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Objekt, Argumente)
    End Function

    Public Function Feld(Objekt As Object, Name As String) As Object
        Return Objekt.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Objekt)
    End Function

    Public Sub Setze(Objekt As Object, Name As String, Wert As Object)
        Objekt.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Objekt, Wert)
    End Sub

    ''' <summary>
    ''' Pixels between two scale ticks' halves, as BeschriftungSkala1_1V takes them.
    ''' </summary>
    Public Function Messbereich(f As Hintergrund) As Integer
        Return Math.Abs(CInt(CType(Feld(f, "position"), Koordinaten)(0, f.Height)))
    End Function

    Public Sub Warten(Bedingung As Func(Of Boolean))
        Dim Ende As Date = Now.AddSeconds(5)
        Do Until Bedingung() OrElse Now > Ende
            Thread.Sleep(20)
        Loop
        Assert.True(Bedingung())
    End Sub

    Public Sub Alle_geschrieben(ParamArray Texte As String())
        For Each Text As String In Texte
            Assert.Contains(Text, Geschrieben)
        Next
    End Sub

    ''' <summary>
    ''' Opens the port that the user picks in the list, as cmb_COM_SelectedIndexChanged does.
    ''' </summary>
    Public Sub Port_wählen(f As Hintergrund, Port As String)
        f.cmb_com.Items.Add(Port)
        f.cmb_com.SelectedItem = Port
        Assert.True(f.SerialPort1.IsOpen)
    End Sub

    ''' <summary>
    ''' Sends a line to the open port and runs the program's DataReceived handler once it waits.
    ''' </summary>
    Public Sub Empfangen(f As Hintergrund, Leitung As Pty, Zeile As String)
        Leitung.Senden(Zeile)
        Warten(Function() f.SerialPort1.BytesToRead >= Zeile.Length)
        Geschrieben.Clear()
        Rufe(f, "SerialPort_DataReceived", f.SerialPort1, Nothing)
    End Sub

    Private Declare Function dup Lib "libc" (fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (alt As Integer, neu As Integer) As Integer

    ''' <summary>
    ''' What native code writes on stderr while Aktion runs.
    ''' </summary>
    Public Function Fehlerausgabe(Aktion As Action) As String
        Dim Datei As String = Path.GetTempFileName()
        Using Strom As New FileStream(Datei, FileMode.Open, FileAccess.Write)
            Dim Alt As Integer = dup(2)
            dup2(Strom.SafeFileHandle.DangerousGetHandle().ToInt32(), 2)
            Try
                Aktion()
            Finally
                dup2(Alt, 2)
            End Try
        End Using
        Return File.ReadAllText(Datei)
    End Function

    ''' <summary>
    ''' Plugs in an ML2 as the logger stand-in does: a device line in the CP210x stand-in's list
    ''' and its serial number's PortName in the registry.
    ''' </summary>
    Public Sub ML2_anstecken(Seriennummer As String, Port As String)
        File.WriteAllText(Environment.GetEnvironmentVariable("CP210X_DEVICES"), "CP2102 USB to UART" & vbTab & "0001" & vbLf & "MiniLog2 test" & vbTab & Seriennummer & vbLf)
        Using Schlüssel As RegistryKey = Registry.LocalMachine.CreateSubKey("System\CurrentControlSet\Enum\USB\VID_10C4&PID_83E3\" & Seriennummer & "\Device Parameters")
            Schlüssel.SetValue("PortName", Port)
        End Using
    End Sub
End Module

''' <summary>
''' A serial line: socat joins two pseudo-terminals; the program opens Port, the test writes to the
''' other end.
''' </summary>
Public Class Pty
    Implements IDisposable
    Public ReadOnly Port As String
    Private ReadOnly Socat As Process
    Private ReadOnly Leitung As FileStream

    Public Sub New()
        Dim Ordner As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Ordner)
        Port = Path.Combine(Ordner, "port")
        Dim Gegenstelle As String = Path.Combine(Ordner, "feed")
        Socat = Process.Start("socat", $"pty,link={Port},raw,echo=0 pty,link={Gegenstelle},raw,echo=0")
        Warten(Function() File.Exists(Port) AndAlso File.Exists(Gegenstelle))
        Leitung = New FileStream(Gegenstelle, FileMode.Open, FileAccess.Write)
    End Sub

    Public Sub Senden(Text As String)
        Dim Bytes As Byte() = Text.Select(Function(c) CByte(AscW(c) And &HFF)).ToArray()
        Leitung.Write(Bytes, 0, Bytes.Length)
        Leitung.Flush()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Leitung.Dispose()
        Socat.Kill()
    End Sub
End Class
