' Stand-in for three gaps of Mono 6.8's System.IO.Ports.SerialPort, and for nothing else. It starts
' LogPlot20.exe, unchanged, after patching with Harmony: (1) the ReceivedBytesThreshold setter,
' which throws, keeps the value instead; (2) SerialPortStream.SetSignal, which throws on a
' pseudo-terminal for want of modem lines, is skipped; (3) after SerialPort.Open a background thread
' raises DataReceived, which Mono never raises, on itself, a thread other than the one that opened
' the port, as .NET does, while the port is open and new bytes, at least ReceivedBytesThreshold of
' them, wait.
Imports System.IO
Imports System.IO.Ports
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports HarmonyLib

Public Module Starter
    Private ReadOnly Schwellen As New ConditionalWeakTable(Of SerialPort, StrongBox(Of Integer))

    <STAThread()>
    Sub Main(args As String())
        Lücken_schließen()
        ToolTipAutoPop.Lücke_schließen()
        Dim h As New Harmony("serial-launcher-events")
        h.Patch(AccessTools.Method(GetType(SerialPort), "Open"), postfix:=New HarmonyMethod(GetType(Starter), NameOf(Nach_Open)))
        Dim Programm As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogPlot20.exe"))
        Programm.EntryPoint.Invoke(Nothing, New Object() {args})
    End Sub

    ''' <summary>
    ''' Gaps (1) and (2); the tests, which raise DataReceived themselves, take only these.
    ''' </summary>
    Public Sub Lücken_schließen()
        Dim h As New Harmony("serial-launcher")
        h.Patch(AccessTools.PropertySetter(GetType(SerialPort), "ReceivedBytesThreshold"), New HarmonyMethod(GetType(Starter), NameOf(Schwelle_setzen)))
        h.Patch(AccessTools.Method("System.IO.Ports.SerialPortStream:SetSignal"), New HarmonyMethod(GetType(Starter), NameOf(Überspringen)))
    End Sub

    Private Function Schwelle_setzen(__instance As SerialPort, value As Integer) As Boolean
        If value <= 0 Then Throw New ArgumentOutOfRangeException("value")
        Schwellen.GetOrCreateValue(__instance).Value = value
        Return False
    End Function

    Private Function Überspringen() As Boolean
        Return False
    End Function

    Private Sub Nach_Open(__instance As SerialPort)
        Dim Port As SerialPort = __instance
        Dim Strom As Stream = Port.BaseStream
        Dim Melden As MethodInfo = AccessTools.Method(GetType(SerialPort), "OnDataReceived", {GetType(SerialDataReceivedEventArgs)})
        Dim Ereignis = CType(AccessTools.Constructor(GetType(SerialDataReceivedEventArgs), {GetType(SerialData)}).Invoke({SerialData.Chars}), SerialDataReceivedEventArgs)
        Dim Beobachter As New Thread(
            Sub()
                Dim Gemeldet As Integer = 0
                Try
                    ' Ends when the port closes or is opened anew (then another thread takes over).
                    Do While Port.IsOpen AndAlso Port.BaseStream Is Strom
                        Dim Wartend As Integer = Port.BytesToRead
                        Dim Schwelle As Integer = 1
                        Dim Wert As StrongBox(Of Integer) = Nothing
                        If Schwellen.TryGetValue(Port, Wert) Then Schwelle = Wert.Value
                        If Wartend >= Schwelle AndAlso Wartend <> Gemeldet Then
                            Melden.Invoke(Port, {Ereignis})
                            Gemeldet = Port.BytesToRead
                        ElseIf Wartend < Gemeldet Then
                            Gemeldet = Wartend
                        End If
                        Thread.Sleep(10)
                    Loop
                Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
                End Try
            End Sub)
        Beobachter.IsBackground = True
        Beobachter.Start()
    End Sub
End Module
