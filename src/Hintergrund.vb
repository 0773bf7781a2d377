' Reads measurement lines from a serial logger, turns each into two channel readings, a battery
' level, a date and a time, and draws them on a borderless form as a scrolling two-channel chart
' with scales, a readout panel and time markers. SerialPort_DataReceived moves each event onto the
' UI thread and reads one line. Daten_auswerten passes it to the parser chosen by IsML2, and
' Daten_aufbereiten places the newest points, calls Zeichnen and copies the off-screen bitmap bmp
' to the window. The drawing helpers share the Graphics zeichenfläche that Zeichnen recreates over
' bmp each frame, so they rely on Zeichnen having run once; Load does this before any line
' arrives.
Imports System.Math
Imports System.IO.Ports
Imports Microsoft.Win32
Imports System.Globalization
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices

Public Class Hintergrund

    ''' <summary>
    ''' The layout coordinates, such as X1, Y1, Plottbreite, Scala1X1 and AnzeigeX1, are read from
    ''' position. The offset fields Versatz_Skala1 and Versatz_Skala2 are written by the offset and
    ''' range handlers, and Punkt_setzen adds them to each new point.
    ''' </summary>
    Dim position As New Koordinaten
    ''' <summary>
    ''' The parsers write range codes, range texts, time and date strings into DS, and both readout
    ''' painters draw those fields back.
    ''' </summary>
    Dim DS As New Datensatz
    ''' <summary>
    ''' Holds the current readings, units, battery, date and time, the two curve point arrays
    ''' LinieK1 and LinieK2 and the hole positions. The parsers write it and the drawing methods
    ''' read it.
    ''' </summary>
    Dim wert As New Werte

    ''' <summary>
    ''' Shown in the window title and at the foot of both readouts.
    ''' </summary>
    Const Build As String = "013"

    '-----------------------------------------------------------------------
    '   Achtung Abhängigkeiten zwischen Bereichen und Range (Ende)
    '       Hier wird kontrolliert ob Messwerte im richtigen Bereich
    '       liegen und nicht als Fehler angezeigt werden.
    '-----------------------------------------------------------------------

    Const range1_max As Double = 310 'Werte gehen bis 305
    ''' <summary>
    ''' Upper limits used by Messwerte_schreiben for the older logger. range1_max is compared with
    ''' the reading in mV for the 300 mV range, range3_max with volts for the 30 V range, and
    ''' range2_max with volts for any other range text. A reading above its limit is shown as
    ''' "over".
    ''' </summary>
    Const range2_max As Double = 3.3
    Const range3_max As Double = 31
    Const range_mik_max As Double = 110
    Const range_low_max As Double = 11
    Const range_high_max As Double = 110

    '-----------------------------------------------------------------------
    '   Achtung Abhängigkeiten zwischen Bereichen und Range (Anfang)
    '-----------------------------------------------------------------------

    Const anz As Short = 19

    Private portname As String = ""
    ''' <summary>
    ''' Chooses the parser in Daten_auswerten, the readout painter in Zeichnen and the trackbar
    ''' minimum, and decides whether Punkt_setzen takes the reading from text. ComChange and the
    ''' port combo set it.
    ''' </summary>
    Private IsML2 As Boolean
    ''' <summary>
    ''' The four pens draw the paired dark and light lines that give each panel in
    ''' Hintergrund_zeichnen its sunken edge.
    ''' </summary>
    Private LSchatten As New Pen(Color.DarkGray, 1)
    Private LSchatten2 As New Pen(Color.Gray, 1)
    Private RSchatten As New Pen(Color.White, 1)
    Private RSchatten2 As New Pen(Color.Beige, 1)

    ''' <summary>
    ''' Two-pixel pen for the scale ticks and for the half-step guide lines in the label methods.
    ''' </summary>
    Private stift As New Pen(Color.LightGray, 2)

    ''' <summary>
    ''' Label values for the five scale ticks, with index 0 at the top. The range handlers write
    ''' plus and minus the factor, plus and minus half of it, and 0; the offset handlers add the
    ''' shifted centre to all five.
    ''' </summary>
    Private BeschriftungK1(6) As Double
    Private BeschriftungK2(6) As Double
    ''' <summary>
    ''' Full-scale number of the chosen range step in that step's own unit, for example 10 for the
    ''' "10 mV" step. Punkt_setzen divides the reading by it, and every label is a multiple of it.
    ''' </summary>
    Private faktork1 As Double
    Private faktork2 As Double
    ''' <summary>
    ''' Graphics over bmp. Zeichnen disposes and recreates it each frame, and Senkrechte_init, which
    ''' the parsers call between frames, still draws with the previous one.
    ''' </summary>
    Private zeichenfläche As Graphics
    ''' <summary>
    ''' Localized captions for the channel and range headers, refreshed by Sprache_Fahne_wählen
    ''' whenever the language changes.
    ''' </summary>
    Private ausgabe_kanal, ausgabe_bereich As String
    ''' <summary>
    ''' DataReceived sets it to True just before parsing an accepted line and back to False after
    ''' the frame for that line is drawn.
    ''' </summary>
    Private daten_kommen As Boolean = True   'Diese Variable wird vor jedem Start einer neuen
    ''' <summary>
    ''' Off-screen frame. Zeichnen paints every layer into it, and Daten_aufbereiten copies it both
    ''' to the window and into BackgroundImage, so a plain repaint still shows the last frame.
    ''' </summary>
    Private bmp As New Bitmap(My.Resources.Laufzeit)    'Datenaufbereitung neu Initialisiert. Sie soll verhindern, daß "Hochzeitsgrafiken" entstehen

    Private anz_linien As Integer       'Wieviele Linien sind senkrecht auf dem Bildschirm ?
    Private Senk_Linien_X() As Integer  'Merker für diese Linien Y1 ist konstant.( = oberer Rand)
    Private Senk_Zeit() As String       'Merker für die Uhrzeiten zum Aufbau der senkrechten Linien
    ''' <summary>
    ''' Range codes read from DS for the current line of the older logger. alt_range_k1 and
    ''' alt_range_k2 keep the previous line's codes so that a change of range can be detected.
    ''' </summary>
    Private range_k1, range_k2 As Integer
    Private alt_range_k1, alt_range_k2 As Short
    ''' <summary>
    ''' start and ende are performance-counter stamps about one line apart. diff is the snapped
    ''' packet interval in ms and stays 0 until first measured. Bearbeitungszeit is the time the last
    ''' DataReceived call took, in ms.
    ''' </summary>
    Private start, ende, freq, diff, Bearbeitungszeit As Long
    ''' <summary>
    ''' Last client-area mouse position, written by the move and double-click handlers.
    ''' </summary>
    Private mouse_x As Integer
    Private mouse_y As Integer
    ''' <summary>
    ''' The last line read by DataReceived, kept for the parse that follows.
    ''' </summary>
    Private daten As String
    ''' <summary>
    ''' Correction state of the older-logger parser. ab_k counts lines after a switch down into
    ''' range 2, auf_k counts lines after a switch up into range 3, and faktor_k keeps the shrinking
    ''' multiplier from line to line.
    ''' </summary>
    Private auf_k1 As Integer
    Private ab_k1 As Integer
    Private faktor_k1 As Double
    Private auf_k2 As Integer
    Private ab_k2 As Integer
    Private faktor_k2 As Double
    ''' <summary>
    ''' Latch that lets Senkrechte_init run once per 15-second mark. It is set when a vertical line
    ''' is added and cleared at seconds 5, 20, 35 and 50.
    ''' </summary>
    Private senk_init As Boolean
    ''' <summary>
    ''' Brushes for the plot area fill, for the dark panel fill and its black text, and for the
    ''' white scale strips and footer text.
    ''' </summary>
    Private ZeichnenBrush As New SolidBrush(Color.FromArgb(254, 231, 224))
    Private FührungBrush As New SolidBrush(Color.Black)
    Private ScalaBrush As New SolidBrush(Color.White)
    ''' <summary>
    ''' Holds up to 20 battery readings for the running mean in Batterie_berechnen, using indices 0
    ''' to 19.
    ''' </summary>
    Private batterie(19) As Integer
    ''' <summary>
    ''' Click sound flag. Load sets it off on each start, Sound_Change toggles it and
    ''' Hintergrund_Disposed copies it into the settings.
    ''' </summary>
    Private sound As Boolean
    Private sprache As CultureInfo
    ''' <summary>
    ''' Language index: 1, 2 or 3 for the three cultures. It is 0 before the saved culture has been
    ''' read and again after the third culture was shown by a click.
    ''' </summary>
    Private sprache_i As Byte
    Private alt_beschriftungk1 As Double
    Private alt_beschriftungk2 As Double
    Private zähler_Versch_K1 As Integer
    ''' <summary>
    ''' Settings object. Load reads the ranges, offsets and language from it; Sprache_Fahne_wählen
    ''' writes the language, and Hintergrund_Disposed writes the trackbars and the sound flag.
    ''' </summary>
    Private Personalisierung As New Einstellungen
    ''' <summary>
    ''' Active flags for logger channels 1 to 4, using indices 1 to 4. They are cleared and then set
    ''' again from the star marks of every second-logger line.
    ''' </summary>
    Private ML2KanalAktiv(4) As Boolean
    ''' <summary>
    ''' ML2Connect reflects the last result of FindML2PortName. ML2Selected means the logger entry
    ''' is chosen, which makes ComChange use ML2PortName and makes Timer1_Tick watch the connection.
    ''' </summary>
    Private ML2Connect As Boolean = False
    Private ML2Selected As Boolean = False
    Private ML2ConIndex As Integer
    ''' <summary>
    ''' Resolved by the combo drop-down while empty, and again by Timer1_Tick when no data arrive.
    ''' </summary>
    Private ML2PortName As String
    Private manualoverride As Boolean = False
    ''' <summary>
    ''' Set by every DataReceived call that reaches the UI thread and cleared by Timer1_Tick, which
    ''' treats a tick that finds it still cleared as lost data.
    ''' </summary>
    Private IncomingData As Boolean
    Private IsHack As Boolean = False
    ''' <summary>
    ''' Screen scale relative to 96 dpi. The box fonts and the scale label fonts are divided by it.
    ''' </summary>
    Private DPIFaktor As Double

    ''' <summary>
    ''' The performance counter times the interval between lines (diff) and how long each
    ''' DataReceived call takes (Bearbeitungszeit). QueryPerformanceFrequency gives counts per
    ''' second for converting both to ms.
    ''' </summary>
    Private Declare Auto Function QueryPerformanceCounter Lib "Kernel32.dll" (ByRef performanceCount As Long) As Boolean
    Private Declare Auto Function QueryPerformanceFrequency Lib "Kernel32.dll" (ByRef frequency As Long) As Boolean
    ''' <summary>
    ''' Plays the click file. The flags come from sndplaysoundconstants, and this class passes only
    ''' Async, so the handler does not wait for the sound.
    ''' </summary>
    Private Declare Auto Function sndPlaySound Lib "Winmm.dll" (ByVal path As String, ByVal fusound As sndplaysoundconstants) As Boolean

    ''' <summary>
    ''' On dispose, the trackbar positions and the sound flag are copied into Personalisierung and
    ''' the port is closed. Pb_Cancel_Click leads here through Me.Dispose.
    ''' </summary>
    Private Sub Hintergrund_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        With Personalisierung
            .Bereich1 = Convert.ToInt32(RangeK1.Value)
            .Bereich2 = Convert.ToInt32(RangeK2.Value)
            .Skala1 = Convert.ToInt32(VerschiebungK1.Value)
            .Skala2 = Convert.ToInt32(VerschiebungK2.Value)
            .Sound = sound
        End With
        SerialPort1.Close()
        SerialPort1.Dispose()
    End Sub

    ''' <summary>
    ''' Scales for DPI, sets language, window position, saved ranges and offsets, tooltips, holes
    ''' and curves, draws the first frame and starts Timer1. No port is opened here.
    ''' </summary>
    Private Sub Hintergrund_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' Display-Faktor für hohe Auflösungen
        DPIFaktor = Math.Round(Me.Get_DPI / 96, 2)
        If (DPIFaktor = 0) Then
            DPIFaktor = 1
        End If
        'Tooltip global einstellen
        ToolTip1.ShowAlways = True
        ' ShowAlways lets tips appear even when the borderless form is not the active window.
        ToolTip1.SetToolTip(Me.cmb_com, My.Resources.String9 & " " & My.Resources.String2)
        ToolTip1.SetToolTip(Me.txt_com, My.Resources.String9 & " " & My.Resources.String2)
        ' Schriftgrößen skalieren
        If (DPIFaktor <> 1) Then
            TextBox1.Font = New Font(TextBox1.Font.Name, TextBox1.Font.Size / DPIFaktor)
            TextBox2.Font = New Font(TextBox2.Font.Name, TextBox2.Font.Size / DPIFaktor)
            txt_com.Font = New Font(txt_com.Font.Name, txt_com.Font.Size / DPIFaktor)
            cmb_com.Font = New Font(cmb_com.Font.Name, cmb_com.Font.Size / DPIFaktor)
        End If

        ' ML2Connect stays False until FindML2PortName finds the logger.
        ML2Connect = False
        ' Setzen der Modellbezeichnung
        txt_com.Text = "MiniLog2"
        ' Grundsätzliche Annahme, überschreib wenn prüffunktion nichts ergab
        ML2Selected = True

        ' Must run before the With block so that ausgabe_bereich holds its caption when Label2 and
        ' Label3 get their text.
        Sprache_Fahne_wählen()
        Dim Randfrei As Rectangle
        With Me
            .FormBorderStyle = Windows.Forms.FormBorderStyle.None
            ' Centres the form in the primary working area. For example, a 1024-wide area and an
            ' 800-wide form give Left 112.
            Randfrei = Screen.PrimaryScreen.WorkingArea
            .Left = (Randfrei.Width - Me.Width) / 2
            .Top = (Randfrei.Height - Me.Height) / 2
            .RangeK1.Value = Personalisierung.Bereich1
            .RangeK2.Value = Personalisierung.Bereich2
            ' Centres the offset control over its scale column: Left = Scala1X1 + (Skalabreite + 4
            ' - Width) / 2.
            .VerschiebungK1.Left = position.Scala1X1 + (position.Skalabreite + 4 - VerschiebungK1.Width) / 2
            .VerschiebungK1.Value = Personalisierung.Skala1
            .VerschiebungK2.Left = position.Scala2X1 + (position.Skalabreite + 4 - VerschiebungK2.Width) / 2
            .VerschiebungK2.Value = Personalisierung.Skala2
            ' Ab hier immer Build-Nr-Änderung bei jeder neuen Version anpassen
            Personalisierung.Build = Build
            .Text = "LogPlot 2.0 " & "Build " & Personalisierung.Build
            .Label2.Text = ausgabe_bereich & " 1"
            .Label3.Text = ausgabe_bereich & " 2"
            ' sound is set to False here, so the first branch below always picks the "off" icon.
            ' The saved Sound value is written on dispose but not read in Load.
            sound = False
            If sound = False Then
                ToolTip1.SetToolTip(PictureBox2, My.Resources.String13)
                PictureBox2.Image = My.Resources.Sound1_aus
            Else
                ToolTip1.SetToolTip(PictureBox2, My.Resources.String12)
                PictureBox2.Image = My.Resources.Sound1_ein
            End If
            .ToolTip1.SetToolTip(VerschiebungK1, My.Resources.String6)
            .ToolTip1.SetToolTip(VerschiebungK2, My.Resources.String7)
            .ToolTip1.SetToolTip(Pb_Cancel, My.Resources.String8)
            If .cmb_com.Enabled = True Then
                .ToolTip1.SetToolTip(cmb_com, My.Resources.String10 & " " & My.Resources.String2)
            Else
                .ToolTip1.SetToolTip(cmb_com, My.Resources.String9 & " " & My.Resources.String2)
            End If

            .ToolTip1.SetToolTip(TextBox1, My.Resources.String4)
            .ToolTip1.SetToolTip(RangeK1, My.Resources.String4)
            .ToolTip1.SetToolTip(TextBox2, My.Resources.String5)
            .ToolTip1.SetToolTip(RangeK2, My.Resources.String5)

            .Pb_Cancel.Image = My.Resources.Beenden
            ' Hide leaves the form invisible after Load. ComChange calls Show when opening a port
            ' fails.
            .Hide()
        End With
        ' The hole and curve arrays must exist before the range handlers and Daten_aufbereiten
        ' below use them for drawing.
        wert.Löcher_Initialisieren()
        ' The curve is the plot width minus 21 px wide, and the form height is passed as the
        ' second argument.
        Call wert.Linien_initialisieren_K1_K2(position.Plottbreite - 21, Height)
        ' Runs the range handlers again now that the form is set up; the saved range may equal
        ' the designer's value, which raises no ValueChanged.
        RangeK1_ValueChanged(RangeK1, EventArgs.Empty)
        RangeK2_ValueChanged(RangeK2, EventArgs.Empty)
        ' Starts the connection watch in Timer1_Tick.
        Timer1.Enabled = True
        ' Draws the first frame with no port open. Punkt_setzen succeeds because IsML2 is still
        ' False, so Punktzähler becomes 1 and Zeichnen creates zeichenfläche.
        Call Daten_aufbereiten()

    End Sub

    ''' <summary>
    ''' Picks the culture, shows its flag, points My.Resources at it and refreshes every tooltip and
    ''' caption, so the UI text switches language at once.
    ''' </summary>
    Private Sub Sprache_Fahne_wählen()

        'Sprache nur bei erster Meßreihe lesen, sonst immer wieder andere Flagge
        Dim Kultur As String = ""

        ' With sprache_i at 0 the culture comes from the settings, and an empty one means de-DE. A
        ' culture other than the three leaves sprache_i at 0 and the flag unchanged, but it is
        ' still applied below.
        If sprache_i = 0 Then
            Kultur = Personalisierung.Sprache
            If Kultur = "" Then Kultur = "de-DE"
            Select Case Kultur
                Case "de-DE"
                    sprache_i = 1
                Case "en-GB"
                    sprache_i = 2
                Case "fr-FR"
                    sprache_i = 3
            End Select
        Else
            ' Otherwise sprache_i decides, so the saved culture is read only until a click has set
            ' the index.
            Select Case sprache_i
                Case 1
                    Kultur = "de-DE"
                Case 2
                    Kultur = "en-GB"
                Case 3
                    Kultur = "fr-FR"
            End Select
        End If

        Select Case Kultur
            Case "de-DE"
                PictureBox1.Image = My.Resources.GER1
            Case "en-GB"
                PictureBox1.Image = My.Resources.UK1
            Case "fr-FR"
                PictureBox1.Image = My.Resources.FRA1
        End Select

        ' The culture name becomes a specific culture. My.Resources.Culture makes later resource
        ' reads use it, and the name is written back into Personalisierung.
        sprache = System.Globalization.CultureInfo.CreateSpecificCulture(Kultur)
        Personalisierung.Sprache = Kultur
        My.Resources.Culture = sprache

        ToolTip1.SetToolTip(RangeK1, My.Resources.String4)
        ToolTip1.SetToolTip(RangeK2, My.Resources.String5)
        ToolTip1.SetToolTip(VerschiebungK1, My.Resources.String6)
        ToolTip1.SetToolTip(VerschiebungK2, My.Resources.String7)
        ToolTip1.SetToolTip(PictureBox1, My.Resources.String15)
        ToolTip1.SetToolTip(Pb_Cancel, My.Resources.String8)
        ToolTip1.SetToolTip(TextBox1, My.Resources.String4)
        ToolTip1.SetToolTip(RangeK1, My.Resources.String4)
        ToolTip1.SetToolTip(TextBox2, My.Resources.String5)
        ToolTip1.SetToolTip(RangeK2, My.Resources.String5)
        If cmb_com.Enabled = True Then
            ToolTip1.SetToolTip(cmb_com, My.Resources.String10 & " " & My.Resources.String2)
        Else
            ToolTip1.SetToolTip(cmb_com, My.Resources.String9 & " " & My.Resources.String2)
        End If
        If sound = False Then
            ToolTip1.SetToolTip(PictureBox2, My.Resources.String13)
        Else
            ToolTip1.SetToolTip(PictureBox2, My.Resources.String12)
        End If
        ' The header captions are refreshed here; Label2 and Label3 show the range caption
        ' followed by the channel number.
        ausgabe_bereich = My.Resources.String1
        ausgabe_kanal = My.Resources.String3
        Label2.Text = ausgabe_bereich & " 1"
        Label3.Text = ausgabe_bereich & " 2"
    End Sub

    ''' <summary>
    ''' Counts 1, 2, 3. After fr-FR is shown it drops to 0, so the next click gives 1 and de-DE
    ''' again; Mod 3 gives 1 too when fr-FR came from the settings and left sprache_i at 3.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox1.Click
        sprache_i = sprache_i Mod 3 + 1
        Sprache_Fahne_wählen()
        If sprache_i >= 3 Then sprache_i = 0
        ' The combo tooltip is set to the disabled-state text whatever cmb_com.Enabled is.
        ToolTip1.SetToolTip(cmb_com, My.Resources.String9 & " " & My.Resources.String2)
    End Sub

    ''' <summary>
    ''' Asks the USB helper functions whether the logger is present and returns its port name, or an
    ''' empty string. ML2Connect records the outcome.
    ''' </summary>
    Private Function FindML2PortName() As String
        Dim result As String = ""
        ML2Connect = False

        If USB_ML2_Connected() Then
            result = USB_ML2_GetPort()
            ML2Connect = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Lists only ports that open right now. Each name is tried on SerialPort1, busy or missing
    ''' ports throw and are skipped, and the logger's port is listed under the model label instead
    ''' of its name.
    ''' </summary>
    Private Sub FillComCombo()
        Dim name As String
        cmb_com.Items.Clear()
        cmb_com.Text = ""
        txt_com.Text = ""

        For Each name In My.Computer.Ports.SerialPortNames  'Alle COM-Ports aufzählen
            Try
                ' Closing first lets the same port object try the next name. The last name tried
                ' stays in PortName after the loop.
                SerialPort1.Close()
                SerialPort1.PortName = name
                SerialPort1.Open()
                If name <> ML2PortName Then
                    cmb_com.Items.Add(name)
                Else
                    cmb_com.Items.Add("MiniLog2")
                End If
            Catch ex As Exception
            End Try
        Next
        SerialPort1.Close()
    End Sub

    ''' <summary>
    ''' Reopens SerialPort1 for the chosen device. The logger runs on ML2PortName at 115200 baud,
    ''' 8N1 ASCII with RTS handshake; any other port is taken from txt_com at 19200 baud with DTR
    ''' and RTS on and RTS plus XOn/XOff handshake.
    ''' </summary>
    Private Sub ComChange()
        Static Fehlversuche As Integer = 0

        If SerialPort1.IsOpen Then
            ' Bytes still buffered are read and dropped before the port is closed.
            SerialPort1.ReadExisting()
            SerialPort1.Close()
        End If

        If ML2Selected Then
            SerialPort1.PortName = ML2PortName

            SerialPort1.DataBits = 8
            SerialPort1.StopBits = IO.Ports.StopBits.One
            SerialPort1.Encoding = System.Text.Encoding.ASCII
            SerialPort1.Parity = System.IO.Ports.Parity.None
            SerialPort1.ReadTimeout = 10000
            SerialPort1.ReadBufferSize = 393216
            SerialPort1.BaudRate = 115200
            SerialPort1.Handshake = System.IO.Ports.Handshake.RequestToSend
            IsML2 = True
        Else
            ' This branch leaves DataBits, StopBits, Parity, Encoding, ReadTimeout and the buffer
            ' size at whatever values were last set.
            SerialPort1.PortName = txt_com.Text
            IsML2 = False
            SerialPort1.BaudRate = 19200
            SerialPort1.DtrEnable = True
            SerialPort1.RtsEnable = True
            SerialPort1.Handshake = IO.Ports.Handshake.RequestToSendXOnXOff
        End If

        If SerialPort1.IsOpen = False Then
            Try
                ' DataReceived then fires once 30 bytes are waiting; the handler itself goes on
                ' only when more than 30 are waiting.
                SerialPort1.ReceivedBytesThreshold = 30
                SerialPort1.Open()
                ' The channel labels, range trackbars and range boxes become visible only after a
                ' successful open.
                Label2.Visible = True
                Label3.Visible = True
                RangeK1.Visible = True
                RangeK2.Visible = True

                TextBox1.Visible = True
                TextBox2.Visible = True
                Fehlversuche = 0
            Catch ex As Exception
                ' Fehlversuche is Static. The message shows only on the first failure in a row and
                ' rearms after a successful open.
                Fehlversuche += 1
                If Fehlversuche = 1 Then
                    MsgBox(My.Resources.String14 & " " & SerialPort1.PortName & " " & My.Resources.String14a & vbNewLine, MsgBoxStyle.Information, "LogPlot 2.0")
                End If
                ' Makes the hidden form visible even though no port is open, so the user can pick
                ' another one.
                Me.Show()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The logger port is looked up only while ML2PortName is empty; Timer1_Tick refreshes it
    ''' later.
    ''' </summary>
    Private Sub cmb_com_DropDown(sender As Object, e As System.EventArgs) Handles cmb_com.DropDown
        If ML2PortName = "" Then ML2PortName = FindML2PortName()
        FillComCombo()
    End Sub

    ''' <summary>
    ''' txt_com is briefly enabled to change its text and then disabled again. Choosing the model
    ''' label sets IsML2 and ML2Selected, and any other entry clears both before ComChange reopens
    ''' the port.
    ''' </summary>
    Private Sub cmb_COM_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmb_com.SelectedIndexChanged
        txt_com.Enabled = True
        txt_com.Text = ""
        txt_com.Enabled = False
        IsML2 = False
        ML2Selected = False
        ' The item text is the port name, except for the logger entry, whose real port is
        ' ML2PortName.
        txt_com.Text = CStr(cmb_com.SelectedItem)
        If txt_com.Text = "MiniLog2" Then
            IsML2 = True
            ML2Selected = True
        End If

        ComChange()
    End Sub

    ''' <summary>
    ''' Reads LogPixels from the user's desktop key. A missing key makes GetValue throw and yields
    ''' 96; a missing value converts to 0.
    ''' </summary>
    Private Function Get_DPI() As Integer
        Dim Schlüssel As RegistryKey
        Dim dpi As Integer
        Try
            Schlüssel = Registry.CurrentUser.OpenSubKey("Control Panel\Desktop")
            dpi = Schlüssel.GetValue("LogPixels")
        Catch ex As Exception
            dpi = 96
        End Try
        Get_DPI = dpi
    End Function

    ''' <summary>
    ''' Raised for SerialPort1 on a thread other than the UI thread; that call hands itself on to the
    ''' UI thread and returns, and by then the port may have closed. Durchlauf counts accepted lines
    ''' from 0 to 4. When a call starts with Durchlauf 3, the counter is stored in ende. After the
    ''' line is read with Durchlauf 2, it is stored in start. So the two stamps lie about one line
    ''' interval apart. On the fourth line diff is recomputed and Durchlauf starts again at 0.
    ''' </summary>
    Private Sub SerialPort_DataReceived(sender As System.Object, e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        Static Durchlauf As Integer
        Dim Startlaufzeit, Endlaufzeit, Frequenz As Long

        If InvokeRequired Then
            BeginInvoke(New SerialDataReceivedEventHandler(AddressOf SerialPort_DataReceived), sender, e)
            Exit Sub
        End If
        ' This flag is set even when too few bytes are waiting and no line is read below;
        ' Timer1_Tick only needs proof that the port still delivers.
        IncomingData = True
        QueryPerformanceCounter(Startlaufzeit)

        If Durchlauf = 3 Then
            QueryPerformanceCounter(ende)
        End If

        ' More than 30 bytes must be waiting. Smaller chunks leave the call and stay buffered for
        ' a later event. A failed ReadLine leaves the call too.
        If SerialPort1.IsOpen AndAlso SerialPort1.BytesToRead > 30 Then
            Try
                ' ReadLine waits for a line end up to ReadTimeout, which ComChange sets to 10 s
                ' for the logger.
                daten = SerialPort1.ReadLine
            Catch ex As Exception
                Exit Sub
            End Try
        Else
            Exit Sub
        End If

        'Take the start measurement
        If Durchlauf = 2 Then
            QueryPerformanceCounter(start)
        End If

        ' Lines shorter than 36 characters are dropped without advancing Durchlauf.
        If daten.Length >= 36 Then
            If Durchlauf < 4 Then Durchlauf = Durchlauf + 1
            daten_kommen = True
            ' When the parser returns False, for example for a line that fails the shape test, the
            ' call ends without drawing or timing.
            If Daten_auswerten(daten) Then
                If sound Then
                    ' Once diff has been measured at 100 ms or less, clicks are limited to one per
                    ' 5,000,000 ticks, which is 0.5 s. With diff at 0 or above 100, every accepted
                    ' line clicks.
                    If diff <= 100 AndAlso diff <> 0 Then
                        Static letzter_Klick As Long
                        If letzter_Klick = 0 Then letzter_Klick = DateTime.Now.Ticks
                        Dim akt As Long
                        Dim rest As Long
                        akt = DateTime.Now.Ticks
                        rest = Abs(akt - letzter_Klick)
                        If rest >= 5000000 Then
                            ' The click file is looked up next to the program and played
                            ' asynchronously.
                            sndPlaySound(Application.StartupPath & "\Tap.lan", sndplaysoundconstants.Async)
                            letzter_Klick = DateTime.Now.Ticks
                        End If
                    Else
                        sndPlaySound(Application.StartupPath & "\Tap.lan", sndplaysoundconstants.Async)
                    End If

                End If

                Daten_aufbereiten()

                ' Cleared once the frame for this line has been drawn.
                daten_kommen = False
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        'Laufzeit zwischen zwei Datensätzen bestimmen
        Dim Laufzeit_neu As Boolean
        ' Laufzeit_neu is True only for the first measurement, when both stamps are taken and diff
        ' is still 0. After that, diff is recomputed only on the fourth line.
        If start = 0 OrElse ende = 0 OrElse diff <> 0 Then
            Laufzeit_neu = False
        Else
            Laufzeit_neu = True
        End If
        If Laufzeit_neu Or Durchlauf > 3 Then
            QueryPerformanceFrequency(freq)
            'Laufzeit muss ungefaehr immer 100 ms sein.
            diff = CLng(Math.Abs((start - ende) / freq) * 1000)
            'runden auf 100, 500 oder 1000
            If diff > 50 And diff < 300 Then diff = 100
            If diff > 300 And diff < 750 Then diff = 500
            If diff > 750 And diff < 1200 Then diff = 1000
        End If

        ' Restarts the cycle so that the stamps are taken again over the next lines.
        If Durchlauf = 4 Then Durchlauf = 0

        QueryPerformanceCounter(Endlaufzeit)
        QueryPerformanceFrequency(Frequenz)
        ' Bearbeitungszeit is how long this call took in ms. Linien_zeichnen compares it with diff.
        Bearbeitungszeit = CLng(Math.Abs((Endlaufzeit - Startlaufzeit) / Frequenz) * 1000)


    End Sub

    ''' <summary>
    ''' Drags the borderless form: on each move with the left button down, it shifts by the change
    ''' in screen coordinates since the previous move event. The old position is stored on every
    ''' move, so a drag starts without a jump.
    ''' </summary>
    Private Sub Hintergrund_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Static alte_position_x As Integer
        Static alte_position_y As Integer
        'sichert die NEUE position der maus in neue_position
        Dim neue_position_x As Integer = Control.MousePosition.X
        Dim neue_position_y As Integer = Control.MousePosition.Y
        mouse_x = e.Location.X 'Übergibt die x-Position der Maus 
        mouse_y = e.Location.Y 'Übergibt die y-Position der Maus 

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.Left += (neue_position_x - alte_position_x)
            Me.Top += (neue_position_y - alte_position_y)
        End If
        'sichert die ALTE position der maus in alte_position_x bzw. alte_position_y
        alte_position_x = neue_position_x
        alte_position_y = neue_position_y
    End Sub

    ''' <summary>
    ''' A double-click inside x 601 to 799, y 516 to 549 of the client area closes the port and
    ''' enables the combo so that another port can be chosen.
    ''' </summary>
    Private Sub Hintergrund_MouseDoubleClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        mouse_x = e.X
        mouse_y = e.Y

        If mouse_x > 600 And mouse_x < 800 And mouse_y > 515 And mouse_y < 550 Then
            SerialPort1.Close()
            cmb_com.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' A focused offset control loses its frame and becomes 2 px narrower while moving 1 px right,
    ''' so its centre stays put. The other offset control gets its frame back at width 18, centred
    ''' on its scale.
    ''' </summary>
    Private Sub VerschiebungK1_GotFocus(sender As Object, e As System.EventArgs) Handles VerschiebungK1.GotFocus
        If VerschiebungK1.BorderStyle = BorderStyle.Fixed3D Then
            VerschiebungK1.Width -= 2
            VerschiebungK1.Left += 1
            VerschiebungK1.BorderStyle = BorderStyle.None
        End If
        If VerschiebungK2.BorderStyle <> BorderStyle.Fixed3D Then
            With VerschiebungK2
                .BorderStyle = BorderStyle.Fixed3D
                .Width = 18
                .Left = position.Scala2X1 + (position.Skalabreite + 4 - VerschiebungK2.Width) / 2
            End With
        End If
    End Sub

    Private Sub VerschiebungK2_GotFocus(sender As Object, e As System.EventArgs) Handles VerschiebungK2.GotFocus
        If VerschiebungK2.BorderStyle = BorderStyle.Fixed3D Then
            VerschiebungK2.Width -= 2
            VerschiebungK2.Left += 1
            VerschiebungK2.BorderStyle = BorderStyle.None
        End If
        If VerschiebungK1.BorderStyle <> BorderStyle.Fixed3D Then
            With VerschiebungK1
                .BorderStyle = BorderStyle.Fixed3D
                .Width = 18
                .Left = position.Scala1X1 + (position.Skalabreite + 4 - VerschiebungK1.Width) / 2
            End With
        End If
    End Sub

    ''' <summary>
    ''' Offset 30000 is the centre; each step shifts all five labels by half the factor. For
    ''' example, with faktork1 10 and Value 30004, Versatz is 4 and the labels read 30, 25, 20, 15
    ''' and 10.
    ''' </summary>
    Private Sub VerschiebungK1_ValueChanged(sender As System.Object, e As System.EventArgs) Handles VerschiebungK1.ValueChanged
        Dim Versatz As Integer
        Versatz = Convert.ToInt32(VerschiebungK1.Value - 30000)
        BeschriftungK1(0) = (1 + (Versatz / 2)) * faktork1
        BeschriftungK1(1) = (0.5 + (Versatz / 2)) * faktork1
        BeschriftungK1(2) = (0 + (Versatz / 2)) * faktork1
        BeschriftungK1(3) = (-0.5 + (Versatz / 2)) * faktork1
        BeschriftungK1(4) = (-1 + (Versatz / 2)) * faktork1

        ' Punkt_setzen adds Versatz_Skala1 directly to Y, and tick i sits at 50 + 1.5 * i *
        ' Messbereich. So the curve stays on the shifted labels when this product equals 1.5 *
        ' Versatz * Messbereich.
        position.Versatz_Skala1 = CInt(Versatz * 1.5 * position(position.Y1, position.Plotthöhe))
    End Sub

    ''' <summary>
    ''' Same scheme for channel 2, using faktork2, BeschriftungK2 and Versatz_Skala2.
    ''' </summary>
    Private Sub VerschiebungK2_ValueChanged(sender As System.Object, e As System.EventArgs) Handles VerschiebungK2.ValueChanged
        Dim Versatz As Integer
        Versatz = Convert.ToInt32(VerschiebungK2.Value - 30000)
        BeschriftungK2(0) = (1 + (Versatz / 2)) * faktork2
        BeschriftungK2(1) = (0.5 + (Versatz / 2)) * faktork2
        BeschriftungK2(2) = (0 + (Versatz / 2)) * faktork2
        BeschriftungK2(3) = (-0.5 + (Versatz / 2)) * faktork2
        BeschriftungK2(4) = (-1 + (Versatz / 2)) * faktork2
        position.Versatz_Skala2 = CInt(Versatz * 1.5 * position(position.Y1, position.Plotthöhe))
    End Sub

    ''' <summary>
    ''' Maps trackbar step 0 to 6 to the range text, unit and factor, resets the labels and removes
    ''' any offset. For example, step 3 gives "10 mV", factor 10 and labels 10, 5, 0, -5 and -10.
    ''' </summary>
    Private Sub RangeK1_ValueChanged(sender As System.Object, e As System.EventArgs) Handles RangeK1.ValueChanged
        'Prüfung für ML2, an Hardware des OL kann Messbereich ausgewählt werden und die Messwerte sind trotzdem OK
        'mit Software kann dies nicht nachvollzogen werden, deshalb setzen wir den Messbereich um damit die Grafik
        'wiedergeben zu können.

        If (Not IsML2) AndAlso (RangeK1.Value <= RangeK1.Minimum) Then RangeK1.Value = RangeK1.Minimum

        ' A step outside 0 to 6 leaves the text, unit and factor unchanged, and the labels are
        ' rebuilt from the old factor.
        Select Case RangeK1.Value
            Case 0
                TextBox1.Text = "10 µV"
                wert.EinheitK1 = "µV"
                faktork1 = 10
            Case 1
                TextBox1.Text = "100 µV"
                wert.EinheitK1 = "µV"
                faktork1 = 100
            Case 2
                TextBox1.Text = "1 mV"
                wert.EinheitK1 = "mV"
                faktork1 = 1
            Case 3
                TextBox1.Text = "10 mV"
                wert.EinheitK1 = "mV"
                faktork1 = 10
            Case 4
                TextBox1.Text = "100 mV"
                wert.EinheitK1 = "mV"
                faktork1 = 100
            Case 5
                TextBox1.Text = "1 V"
                wert.EinheitK1 = "V"
                faktork1 = 1
            Case 6
                TextBox1.Text = "10 V"
                wert.EinheitK1 = "V"
                faktork1 = 10
        End Select
        BeschriftungK1(0) = ((1) * faktork1)
        BeschriftungK1(1) = ((0.5) * faktork1)
        BeschriftungK1(2) = ((0) * faktork1)
        BeschriftungK1(3) = ((-0.5) * faktork1)
        BeschriftungK1(4) = ((-1) * faktork1)
        position.Versatz_Skala1 = 0
        ' With 0, Skala_K1_anpassen only recentres the offset to 30000 and records the range. If
        ' the offset was off centre, this fires VerschiebungK1_ValueChanged, which rewrites the
        ' labels with offset 0.
        Skala_K1_anpassen(0, RangeK1.Value)
    End Sub

    ''' <summary>
    ''' Channel 2 twin of RangeK1_ValueChanged, writing TextBox2, wert.EinheitK2, faktork2 and
    ''' BeschriftungK2.
    ''' </summary>
    Private Sub RangeK2_ValueChanged(sender As System.Object, e As System.EventArgs) Handles RangeK2.ValueChanged
        'Prüfung für ML2, an Hardware des OL kann Messbereich ausgewählt werden und die Messwerte sind trotzdem OK
        'mit Software kann dies nicht nachvollzogen werden, deshalb setzen wir den Messbereich um damit die Grafik
        'wiedergeben zu können.
        If (Not IsML2) AndAlso (RangeK2.Value <= RangeK2.Minimum) Then RangeK2.Value = RangeK2.Minimum

        Select Case RangeK2.Value
            Case 0
                TextBox2.Text = "10 µV"
                wert.EinheitK2 = "µV"
                faktork2 = 10
            Case 1
                TextBox2.Text = "100 µV"
                wert.EinheitK2 = "µV"
                faktork2 = 100
            Case 2
                TextBox2.Text = "1 mV"
                wert.EinheitK2 = "mV"
                faktork2 = 1
            Case 3
                TextBox2.Text = "10 mV"
                wert.EinheitK2 = "mV"
                faktork2 = 10
            Case 4
                TextBox2.Text = "100 mV"
                wert.EinheitK2 = "mV"
                faktork2 = 100
            Case 5
                TextBox2.Text = "1 V"
                wert.EinheitK2 = "V"
                faktork2 = 1
            Case 6
                TextBox2.Text = "10 V"
                wert.EinheitK2 = "V"
                faktork2 = 10
        End Select
        BeschriftungK2(0) = ((1) * faktork2)
        BeschriftungK2(1) = ((0.5) * faktork2)
        BeschriftungK2(2) = ((0) * faktork2)
        BeschriftungK2(3) = ((-0.5) * faktork2)
        BeschriftungK2(4) = ((-1) * faktork2)
        position.Versatz_Skala2 = 0
        Skala_K2_anpassen(0, RangeK2.Value) 'Wenn Bereich verändert, dann Versatz rausnehmen und Messwert wieder auf Grundstand
    End Sub

    ''' <summary>
    ''' Recentres the offset at 30000. With a positive alt_Skala it then steps up until the centre
    ''' label exceeds alt_Skala and steps back once, so the centre label ends at the largest value
    ''' not above alt_Skala. The range handlers pass 0, so only the recentring runs for them.
    ''' </summary>
    Private Sub Skala_K1_anpassen(alt_Skala As Double, bereich As Byte) 'verschiebung wird hier NICHT gestartet; es werden nur die  BEREICHSÄNDERUNGEN durchgeführt, durch das Rausziehen des Versatzes
        Static alter_Bereich As Byte
        ' Setting the value fires VerschiebungK1_ValueChanged, which rewrites BeschriftungK1. The
        ' loops below read the new centre label only through that handler.
        VerschiebungK1.Value = 30000
        Dim bs As Double
        If alt_Skala > 0 Then
            bs = BeschriftungK1(2)
            ' These conversions bring alt_Skala into the unit of the new range; for example, at
            ' step 6 values of 100 and more are divided by 1000. Values above 1,000,000 are
            ' divided by 1000 as well.
            If Abs(alt_Skala) >= 100 And bereich = 6 Then alt_Skala = alt_Skala / 1000
            If (Abs(alt_Skala) <= 1 Or Abs(alt_Skala) >= 2) And bereich = 5 And alter_Bereich = 4 Then alt_Skala = alt_Skala * 1000
            If alt_Skala > 1000000 Then alt_Skala = alt_Skala / 1000
            ' Example with factor 10 and alt_Skala 23: values 30001 to 30005 give centre labels 5
            ' to 25. At 25 the loop stops, and the step back leaves 30004 with centre 20.
            Do Until bs > alt_Skala OrElse VerschiebungK1.Value = VerschiebungK1.Maximum
                VerschiebungK1.Value += 1
                bs = BeschriftungK1(2)
            Loop
            VerschiebungK1.Value -= 1
        ElseIf alt_Skala < 0 Then
            bs = BeschriftungK1(2)

            If Abs(alt_Skala) >= 100 And bereich = 6 Then alt_Skala = alt_Skala / 1000
            If Abs(alt_Skala) <= 1 And bereich = 5 And alter_Bereich = 4 Then alt_Skala *= 1000 ' sonst stimmt die Verschiebung nicht vom Bereich 4 auf 5
            If Abs(alt_Skala) >= 2 And bereich = 5 And alter_Bereich = 6 Then alt_Skala *= 1000 ' sonst stimmt die Verschiebung nicht vom Bereich 6 auf 5
            If alt_Skala > 1000000 Then alt_Skala = alt_Skala / 1000
            ' A negative target steps the offset down while the centre label is still above
            ' alt_Skala.
            Do While bs > alt_Skala OrElse VerschiebungK1.Value = VerschiebungK1.Maximum
                VerschiebungK1.Value -= 1
                bs = BeschriftungK1(2)
            Loop
        End If
        ' Remembers this range so the next call can apply its conversions from range 4 to 5 and
        ' from 6 to 5.
        alter_Bereich = bereich
    End Sub

    ''' <summary>
    ''' Channel 2 version of Skala_K1_anpassen, with its own Static alter_Bereich and the same unit
    ''' conversions.
    ''' </summary>
    Private Sub Skala_K2_anpassen(alt_Skala As Double, bereich As Byte) 'verschiebung wird hier NICHT gestartet; es werden nur die  BEREICHSÄNDERUNGEN durchgeführt, durch das Rausziehen des Versatzes
        Static alter_Bereich As Byte
        VerschiebungK2.Value = 30000
        Dim bs As Double
        If alt_Skala > 0 Then
            bs = BeschriftungK2(2)
            If Abs(alt_Skala) >= 100 And bereich = 6 Then alt_Skala = alt_Skala / 1000
            If Abs(alt_Skala) <= 1 And bereich = 5 And alter_Bereich = 4 Then alt_Skala *= 1000 ' sonst stimmt die Verschiebung nicht vom Bereich 4 auf 5
            If Abs(alt_Skala) >= 2 And bereich = 5 And alter_Bereich = 6 Then alt_Skala *= 1000 ' sonst stimmt die Verschiebung nicht vom Bereich 6 auf 5
            If alt_Skala > 1000000 Then alt_Skala = alt_Skala / 1000
            Do Until bs > alt_Skala OrElse VerschiebungK2.Value = VerschiebungK2.Maximum
                VerschiebungK2.Value += 1
                bs = BeschriftungK2(2)
            Loop
            VerschiebungK2.Value -= 1
        ElseIf alt_Skala < 0 Then
            bs = BeschriftungK2(2)
            If Abs(alt_Skala) >= 100 And bereich = 6 Then alt_Skala = alt_Skala / 1000
            If Abs(alt_Skala) <= 1 And bereich = 5 And alter_Bereich = 4 Then alt_Skala *= 1000 ' sonst stimmt die Verschiebung nicht vom Bereich 4 auf 5
            If Abs(alt_Skala) >= 2 And bereich = 5 And alter_Bereich = 6 Then alt_Skala *= 1000 ' sonst stimmt die Verschiebung nicht vom Bereich 6 auf 5
            If alt_Skala > 1000000 Then alt_Skala = alt_Skala / 1000
            Do While bs <= alt_Skala OrElse VerschiebungK2.Value = VerschiebungK2.Maximum
                VerschiebungK2.Value -= 1
                bs = BeschriftungK2(2)
            Loop
            VerschiebungK2.Value += 1
        End If
        alter_Bereich = bereich
    End Sub

    ''' <summary>
    ''' Shows the channel 1 range box in bold Arial at its current size and restores both offset
    ''' controls to the framed, centred form. DoEvents and Update let the change paint at once.
    ''' </summary>
    Private Sub RangeK1_GotFocus(sender As Object, e As System.EventArgs) Handles RangeK1.GotFocus
        Application.DoEvents()
        TextBox1.Font = New Drawing.Font("Arial", TextBox1.Font.SizeInPoints,
                                              FontStyle.Bold)
        If VerschiebungK2.BorderStyle <> BorderStyle.Fixed3D Then
            With VerschiebungK2
                .BorderStyle = BorderStyle.Fixed3D
                .Width = 18
                .Left = position.Scala2X1 + (position.Skalabreite + 4 - VerschiebungK2.Width) / 2
            End With
        End If
        If VerschiebungK1.BorderStyle <> BorderStyle.Fixed3D Then
            With VerschiebungK1
                .BorderStyle = BorderStyle.Fixed3D
                .Width = 18
                .Left = position.Scala1X1 + (position.Skalabreite + 4 - VerschiebungK1.Width) / 2
            End With
        End If
        Me.Update()
    End Sub

    ''' <summary>
    ''' Returns the range box to regular Arial at the same size.
    ''' </summary>
    Private Sub RangeK1_LostFocus(sender As Object, e As System.EventArgs) Handles RangeK1.LostFocus
        TextBox1.Font = New Drawing.Font("Arial", TextBox1.Font.SizeInPoints, FontStyle.Regular)
    End Sub

    Private Sub RangeK2_GotFocus(sender As Object, e As System.EventArgs) Handles RangeK2.GotFocus
        TextBox2.Font = New Drawing.Font("Arial", TextBox2.Font.SizeInPoints, FontStyle.Bold)
        If VerschiebungK2.BorderStyle <> BorderStyle.Fixed3D Then
            With VerschiebungK2
                .BorderStyle = BorderStyle.Fixed3D
                .Width = 18
                .Left = position.Scala2X1 + (position.Skalabreite + 4 - VerschiebungK2.Width) / 2
            End With
        End If

        If VerschiebungK1.BorderStyle <> BorderStyle.Fixed3D Then
            With VerschiebungK1
                .BorderStyle = BorderStyle.Fixed3D
                .Width = 18
                .Left = position.Scala1X1 + (position.Skalabreite + 4 - VerschiebungK1.Width) / 2
            End With
        End If
    End Sub

    Private Sub RangeK2_LostFocus(sender As Object, e As System.EventArgs) Handles RangeK2.LostFocus
        TextBox2.Font = New Drawing.Font("Arial", TextBox2.Font.SizeInPoints, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Parses a line of the older logger. It skips the first character, reads readings and range
    ''' codes through DS, corrects the lines after a range switch, updates the battery every 5 s and
    ''' sets date, time and the 15-second markers. It returns False only for lines shorter than 36
    ''' characters.
    ''' </summary>
    Private Function Daten_Auswerten_MiniLog1(eingang As String) As Boolean
        Static Batteriezeit As Long
        Static Batterie_alt As Integer
        Dim jetzt As Long
        Dim batteriespannung As String
        If eingang.Length < 36 Then Return False
        ' Everything after the first character. The battery text is the three characters at offset
        ' 22 of this rest.
        DS.datenzeile = eingang.Substring(1, eingang.Length - 1)
        batteriespannung = DS.datenzeile.Substring(22, 3)
        range_k1 = DS.RangeK1
        range_k2 = DS.RangeK2
        wert.MesswertK1 = DS.MessWertK1(range_k1)
        'Eventuelle Korrekturen eines Messfehlers
        If range_k1 = 1 Then
            wert.EinheitK1 = " mV"
        Else
            wert.EinheitK1 = "  V"
        End If
        'Korrektur beim Wechsel auf niedrigeren Bereich
        If diff <= 400 Then
            If range_k1 = 2 Then
                If range_k1 < alt_range_k1 Then ab_k1 = ab_k1 + 1
            End If
        End If
        ' The nine lines after a switch down are multiplied by 4.45, 1.82 and 1.355, after which
        ' the excess over 1 halves on each line: 1.1775, 1.08875, 1.044375, 1.0221875, 1.01109375
        ' and 1.005546875. At 10 the counter resets.
        If ab_k1 > 0 And ab_k1 < 10 Then
            Select Case ab_k1
                Case 1
                    wert.MesswertK1 *= 4.45
                Case 2
                    wert.MesswertK1 *= 1.82
                Case 3
                    faktor_k1 = 1.355
                    wert.MesswertK1 *= faktor_k1
                Case Else
                    faktor_k1 = ((faktor_k1 - 1) / 2) + 1
                    wert.MesswertK1 *= faktor_k1
            End Select
            ab_k1 = ab_k1 + 1
        End If
        If ab_k1 = 10 Then
            ab_k1 = 0
        End If
        'Korrektur beim Wechsel auf höheren Bereich
        If diff <= 400 Then
            If range_k1 = 3 Then
                If range_k1 > alt_range_k1 Then auf_k1 = auf_k1 + 1
            End If
        End If
        If auf_k1 > 0 And auf_k1 < 3 Then
            If auf_k1 <= 2 Then
                If wert.MesswertK1 > 0 Then wert.MesswertK1 = 3.1
                If wert.MesswertK1 < 0 Then wert.MesswertK1 = -3.1
            End If
            auf_k1 = auf_k1 + 1
        End If
        If auf_k1 > 2 Then auf_k1 = 0

        ' Channel 2 gets the same correction sequence with its own counters, ab_k2, auf_k2 and
        ' faktor_k2.
        wert.MesswertK2 = DS.MessWertK2(range_k2, False)
        If range_k2 = 1 Then
            wert.EinheitK2 = " mV"
        Else
            wert.EinheitK2 = "  V"
        End If

        'Korrektur beim Wechsel auf niedrigeren Bereich
        If diff <= 400 Then
            If range_k2 = 2 Then
                If range_k2 < alt_range_k2 Then ab_k2 = ab_k2 + 1
            End If
        End If
        If ab_k2 > 0 And ab_k2 < 10 Then
            Select Case ab_k2
                Case 1
                    wert.MesswertK2 *= 4.45
                Case 2
                    wert.MesswertK2 *= 1.82
                Case 3
                    faktor_k2 = 1.355
                    wert.MesswertK2 *= faktor_k2
                Case Else
                    faktor_k2 = ((faktor_k2 - 1) / 2) + 1
                    wert.MesswertK2 *= faktor_k2
            End Select
            ab_k2 = ab_k2 + 1
        End If
        If ab_k2 = 10 Then
            ab_k2 = 0
        End If

        'Korrektur beim Wechsel auf höheren Bereich
        If diff <= 400 Then
            If range_k2 = 3 Then
                If range_k2 > alt_range_k2 Then auf_k2 = auf_k2 + 1
            End If
        End If
        If auf_k2 > 0 And auf_k2 < 3 Then
            If auf_k2 <= 2 Then
                If wert.MesswertK2 > 0 Then wert.MesswertK2 = 3.1
                If wert.MesswertK2 < 0 Then wert.MesswertK2 = -3.1
            End If
            auf_k2 = auf_k2 + 1
        End If
        If auf_k2 > 2 Then auf_k2 = 0

        ' The first call seeds the clock. A battery update runs on the first line (Batterie_alt is
        ' 0) and then each time 50,000,000 ticks, which is 5 s, have passed.
        If Batteriezeit = 0 Then Batteriezeit = DateTime.Now.Ticks
        jetzt = DateTime.Now.Ticks
        If Math.Abs(jetzt - Batteriezeit) >= 50000000 Or Batterie_alt = 0 Then
            Dim spannung As Integer
            spannung = Batterie_berechnen(DS.Batterie_wert(batteriespannung))
            ' A new mean is accepted unless it is more than 3 below the value last shown. With an
            ' old value of 80, a new 77 is accepted, but a new 76 keeps 80.
            If Batterie_alt <= spannung + 3 Then
                wert.Batterie = spannung
                Batterie_alt = spannung
            Else : wert.Batterie = Batterie_alt
            End If
            Batteriezeit = jetzt
        End If
        wert.Datum = DS.Datum
        wert.Time = DS.Zeit
        Dim sekunde As Integer
        sekunde = wert.Sekunde
        ' Many lines share the same second, so senk_init stops a second vertical line from being
        ' added in the same 15-second mark. Seconds 5, 20, 35 and 50 rearm it.
        If sekunde Mod 15 = 0 AndAlso Not senk_init Then
            Call Senkrechte_init()
            senk_init = True
        End If
        If sekunde = 5 Or sekunde = 20 Or sekunde = 35 Or sekunde = 50 Then senk_init = False

        ' These are saved after all the checks, so the next line compares against this line's
        ' ranges.
        alt_range_k1 = range_k1
        alt_range_k2 = range_k2

        Return True
    End Function

    ''' <summary>
    ''' Parses a line of the second logger. It checks the line's shape, splits it into fields at
    ''' spaces and stars, builds the time, and decodes four channel fields and the battery. It then
    ''' maps the active channels to the two display channels and formats their texts. It returns
    ''' False when the shape test fails.
    ''' </summary>
    Private Function Daten_Auswerten_MiniLog2(eingang As String) As Boolean
        Static time1 As Date

        Dim Batteriespannung As String
        Dim Jahr As String = Now.Year
        Dim Monat As String = 0
        Dim Tag As String = 0
        Dim Stunde As Integer = 0
        Dim Minute As Integer = 0
        Dim Sekunde As Integer = 0
        Dim Millisekunde As Integer = 0
        Dim K1Messbereich As String = ""
        Dim K2Messbereich As String = ""
        Dim K3Messbereich As String = ""
        Dim K4Messbereich As String = ""
        Dim K1Messbereich_int As Integer = 0
        Dim K2Messbereich_int As Integer = 0
        Dim K3Messbereich_int As Integer = 0
        Dim K4Messbereich_int As Integer = 0
        Dim MwK1 As Double = 0
        Dim MwK2 As Double = 0
        Dim MwK3 As Double = 0
        Dim MwK4 As Double = 0
        Dim DatumObj As Date
        Dim Datumstreifen As String = ""
        Dim Felder(8) As String
        Dim Valid As Boolean = False
        Dim Leerposition1, Sternposition, Trennposition, Endposition As Int16
        Dim NaechstesLeer, NaechsterStern As Int16

        ' The flags are cleared for each line, so only channels starred in this line count as
        ' active.
        ML2KanalAktiv(1) = False
        ML2KanalAktiv(2) = False
        ML2KanalAktiv(3) = False
        ML2KanalAktiv(4) = False

        ' The added leading space gives the split loop a delimiter at position 0 on its first
        ' pass.
        If eingang.StartsWith(" ") = False Then eingang = " " & eingang
        Dim prüfstring As String = "???? ?????? ?? ????????????????????????????????????"
        Dim prüfstring2 As String = "???? ?????? ?? ?????????????????????????????????????"
        ' Like treats each ? as exactly one character, so the trimmed line must match the field
        ' widths. The two patterns differ by one trailing character, and the padded line must also
        ' be shorter than 60 characters.
        If eingang.Length < 60 And (eingang.Trim Like prüfstring Or eingang.Trim Like prüfstring2) Then
            Dim index As Int16 = 0
            'Achtung  Trim löscht evtl. trennende Leerzeichen zwischen den Feldern, deshalb muss der erste Eintrag darauf geprüft sein
            Do
                ' Each pass cuts one field from the front: the next space or star after position 0
                ' ends the field, and the rest keeps that delimiter for the next pass.
                Leerposition1 = eingang.IndexOf(" ")
                Sternposition = eingang.IndexOf("*")
                Trennposition = 0
                Endposition = 0
                If Leerposition1 <> -1 And Sternposition <> -1 Then
                    If Leerposition1 < Sternposition Then
                        Trennposition = Leerposition1
                    Else
                        Trennposition = Sternposition
                    End If
                End If
                NaechstesLeer = eingang.IndexOf(" ", Trennposition + 1)
                NaechsterStern = eingang.IndexOf("*", Trennposition + 1)
                If NaechstesLeer < NaechsterStern And NaechstesLeer <> -1 Or NaechsterStern = -1 Then Endposition = NaechstesLeer
                If NaechsterStern < NaechstesLeer And NaechsterStern <> -1 Or NaechstesLeer = -1 Then Endposition = NaechsterStern
                ' Endposition is used as a length. This works because the remaining text always
                ' begins with a delimiter (the added space on the first pass), so Trennposition is
                ' 0 on every pass.
                Felder(index) = eingang.Substring(Trennposition, Endposition).Trim
                eingang = eingang.Substring(Endposition)
                index += 1
            Loop Until eingang.Length < 5
            ' The text left once fewer than 5 characters remain becomes the last field.
            Felder(index) = eingang.Trim
            ' Field layout as read below: Felder(0) day and month as DDMM, Felder(1) HHMMSS,
            ' Felder(2) two digits added as milliseconds, Felder(3) kept in Datumstreifen, Felder(4)
            ' to Felder(7) the four channels, Felder(8) the battery in hex. A field of the wrong
            ' length leaves its parts at 0.
            Valid = True
        Else
            Return Valid
        End If

        'Datumspruefung
        If Felder(0).Length = 4 Then
            Tag = Felder(0).Substring(0, 2)
            Monat = Felder(0).Substring(2, 2)
        End If
        If Felder(1).Length = 6 Then
            Stunde = CInt(Felder(1).Substring(0, 2))
            Minute = CInt(Felder(1).Substring(2, 2))
            Sekunde = CInt(Felder(1).Substring(4, 2))
        End If
        If Felder(2).Length = 2 Then
            Millisekunde = CInt(Felder(2))
        End If
        ' The year is taken from the PC clock, because the line carries only day and month.
        Try
            ' Wenn durch irgendeinen Fehler ein falscher Wert übergeben wird
            ' kann er nicht in new date konvertiert werden, deshalb diese Abfangroutine:
            DatumObj = DateSerial(Jahr, Monat, Tag) & " " & TimeSerial(Stunde, Minute, Sekunde)
            DatumObj = DatumObj.AddMilliseconds(Millisekunde)
            time1 = DatumObj
        Catch ex As Exception
        End Try

        Datumstreifen = Felder(3)
        ' A leading star marks an active channel and is removed before the range digit is read.
        If Felder(4).StartsWith("*") Then
            ML2KanalAktiv(1) = True
            Felder(4) = Felder(4).Replace("*", "")
        End If
        K1Messbereich = Felder(4)
        If Felder(5).StartsWith("*") Then
            ML2KanalAktiv(2) = True
            Felder(5) = Felder(5).Replace("*", "")
        End If
        K2Messbereich = Felder(5)
        If Felder(6).StartsWith("*") Then
            ML2KanalAktiv(3) = True
            Felder(6) = Felder(6).Replace("*", "")
        End If
        K3Messbereich = Felder(6)
        If Felder(7).StartsWith("*") Then
            ML2KanalAktiv(4) = True
            Felder(7) = Felder(7).Replace("*", "")
        End If
        K4Messbereich = Felder(7)
        'Felder(8) enthält die Batteriespannung
        Batteriespannung = Val("&H" & Felder(8))

        ' The first character is the range digit, 0 to 2, converted to Integer on assignment; the
        ' rest is the hex reading passed to Berechne_MW.
        K1Messbereich_int = K1Messbereich.Substring(0, 1)
        K1Messbereich = K1Messbereich.Substring(1)
        K2Messbereich_int = K2Messbereich.Substring(0, 1)
        K2Messbereich = K2Messbereich.Substring(1)
        K3Messbereich_int = K3Messbereich.Substring(0, 1)
        K3Messbereich = K3Messbereich.Substring(1)
        K4Messbereich_int = K4Messbereich.Substring(0, 1)
        K4Messbereich = K4Messbereich.Substring(1)

        'Berechnung der Messwerte
        MwK1 = Berechne_MW(K1Messbereich, K1Messbereich_int)
        MwK2 = Berechne_MW(K2Messbereich, K2Messbereich_int)
        MwK3 = Berechne_MW(K3Messbereich, K3Messbereich_int)
        MwK4 = Berechne_MW(K4Messbereich, K4Messbereich_int)

        ' The first active channel feeds display channel 1 and a later active one feeds display
        ' channel 2; range digits 0, 1 and 2 become range codes 4, 5 and 6. For example, with
        ' channels 2 and 3 starred, K1 comes from channel 2 and K2 from channel 3.
        If ML2KanalAktiv(1) Then
            If K1Messbereich_int = 0 Then DS.MessbereichK1 = 4
            If K1Messbereich_int = 1 Then DS.MessbereichK1 = 5
            If K1Messbereich_int = 2 Then DS.MessbereichK1 = 6
            If ML2KanalAktiv(2) Then
                If K2Messbereich_int = 0 Then DS.MessbereichK2 = 4
                If K2Messbereich_int = 1 Then DS.MessbereichK2 = 5
                If K2Messbereich_int = 2 Then DS.MessbereichK2 = 6
            ElseIf ML2KanalAktiv(3) Then
                If K3Messbereich_int = 0 Then DS.MessbereichK2 = 4
                If K3Messbereich_int = 1 Then DS.MessbereichK2 = 5
                If K3Messbereich_int = 2 Then DS.MessbereichK2 = 6
            End If
        ElseIf ML2KanalAktiv(2) Then
            If K2Messbereich_int = 0 Then DS.MessbereichK1 = 4
            If K2Messbereich_int = 1 Then DS.MessbereichK1 = 5
            If K2Messbereich_int = 2 Then DS.MessbereichK1 = 6
            If ML2KanalAktiv(4) Then
                If K4Messbereich_int = 0 Then DS.MessbereichK2 = 4
                If K4Messbereich_int = 1 Then DS.MessbereichK2 = 5
                If K4Messbereich_int = 2 Then DS.MessbereichK2 = 6
            ElseIf ML2KanalAktiv(3) Then
                If K3Messbereich_int = 0 Then DS.MessbereichK2 = 4
                If K3Messbereich_int = 1 Then DS.MessbereichK2 = 5
                If K3Messbereich_int = 2 Then DS.MessbereichK2 = 6
            End If
        ElseIf ML2KanalAktiv(3) Then
            If K3Messbereich_int = 0 Then DS.MessbereichK1 = 4
            If K3Messbereich_int = 1 Then DS.MessbereichK1 = 5
            If K3Messbereich_int = 2 Then DS.MessbereichK1 = 6
            If ML2KanalAktiv(4) Then
                If K4Messbereich_int = 0 Then DS.MessbereichK2 = 4
                If K4Messbereich_int = 1 Then DS.MessbereichK2 = 5
                If K4Messbereich_int = 2 Then DS.MessbereichK2 = 6
            End If
        ElseIf ML2KanalAktiv(4) Then
            If K4Messbereich_int = 0 Then DS.MessbereichK1 = 4
            If K4Messbereich_int = 1 Then DS.MessbereichK1 = 5
            If K4Messbereich_int = 2 Then DS.MessbereichK1 = 6
        End If
        'ergibt einen Messfehler in der Anzeige
        Dim StrK1MesswertML2 As String
        ' "Over" is the starting text for both display channels and stays when none of the pairs
        ' below is active.
        StrK1MesswertML2 = "Over"
        Dim StrK2MesswertML2 As String
        StrK2MesswertML2 = "Over"
        ' Later pairs overwrite earlier ones. With channels 1, 2 and 3 starred, the test for
        ' channels 2 and 3 runs last, so its texts are the ones shown.
        If ML2KanalAktiv(1) And ML2KanalAktiv(2) Then
            StrK1MesswertML2 = Format_Value_ML2(MwK1, K1Messbereich_int, True, 1)
            StrK2MesswertML2 = Format_Value_ML2(MwK2, K2Messbereich_int, True, 2)
        End If
        If ML2KanalAktiv(1) And ML2KanalAktiv(3) Then
            StrK1MesswertML2 = Format_Value_ML2(MwK1, K1Messbereich_int, True, 1)
            StrK2MesswertML2 = Format_Value_ML2(MwK3, K3Messbereich_int, True, 3)
        End If
        If ML2KanalAktiv(2) And ML2KanalAktiv(3) Then
            StrK1MesswertML2 = Format_Value_ML2(MwK2, K2Messbereich_int, True, 2)
            StrK2MesswertML2 = Format_Value_ML2(MwK3, K3Messbereich_int, True, 3)
        End If
        If ML2KanalAktiv(2) And ML2KanalAktiv(4) Then
            StrK1MesswertML2 = Format_Value_ML2(MwK2, K2Messbereich_int, True, 2)
            StrK2MesswertML2 = Format_Value_ML2(MwK4, K4Messbereich_int, True, 4)
        End If
        If ML2KanalAktiv(3) And ML2KanalAktiv(4) Then
            StrK1MesswertML2 = Format_Value_ML2(MwK3, K3Messbereich_int, True, 3)
            StrK2MesswertML2 = Format_Value_ML2(MwK4, K4Messbereich_int, True, 4)
        End If
        ' The formatted text is "number unit". It is split at the first space into
        ' wert.MesswertK1_ML2 and wert.EinheitK1, and Punkt_setzen parses it back.
        If StrK1MesswertML2 = "Over" Then
            wert.MesswertK1_ML2 = StrK1MesswertML2
            wert.EinheitK1 = ""
        Else
            wert.MesswertK1_ML2 = StrK1MesswertML2.Substring(0, StrK1MesswertML2.IndexOf(" "))
            wert.EinheitK1 = StrK1MesswertML2.Substring(StrK1MesswertML2.IndexOf(" ") + 1)
        End If
        If StrK2MesswertML2 = "Over" Then
            wert.MesswertK2_ML2 = StrK2MesswertML2
            wert.EinheitK2 = ""
        Else
            wert.MesswertK2_ML2 = StrK2MesswertML2.Substring(0, StrK2MesswertML2.IndexOf(" "))
            wert.EinheitK2 = StrK2MesswertML2.Substring(StrK2MesswertML2.IndexOf(" ") + 1)
        End If

        ' ToLongTimeString follows the current culture. DatumTag is day and month with two digits
        ' each, followed by the year minus 2000, unpadded.
        DS.Uhrzeit = time1.ToLongTimeString
        DS.DatumTag = Format(time1.Day, "#00") & "." & Format(time1.Month, "#00") & "." & time1.Year - 2000
        wert.Datum = DS.DatumTag
        wert.Time = DS.Uhrzeit
        Dim aktSekunde As Integer
        ' The two characters after the last colon are the seconds, even when a suffix follows the
        ' time.
        aktSekunde = DS.Uhrzeit.Substring(DS.Uhrzeit.LastIndexOf(":") + 1, 2)
        If aktSekunde Mod 15 = 0 AndAlso Not senk_init Then
            Call Senkrechte_init()
            senk_init = True
        End If
        If aktSekunde = 5 Or aktSekunde = 20 Or aktSekunde = 35 Or aktSekunde = 50 Then senk_init = False
        ' Felder(8) is read as hex, so for example "4B" gives 75; the value passes through a
        ' String before it reaches wert.Batterie.
        wert.Batterie = Batteriespannung
        Return Valid
    End Function

    ''' <summary>
    ''' Converts a hex reading to volts. In a five-digit field a first digit of 8 to F makes the
    ''' value negative by subtracting &amp;HFFFFF, so FFFFE gives -1. Range 0 then scales by 8,
    ''' range 1 by 1024 and others by 4096, and the result is divided by 10,000,000. For example,
    ''' 00100 at range 1 gives 256 * 1024 / 10^7 = 0.0262144.
    ''' </summary>
    Private Function Berechne_MW(wert As String, Range As Integer) As Double
        Dim berechnet As Double
        If CDbl("&H" & wert.Substring(0, 1)) < 8 Then
            berechnet = CDbl("&H" & wert)
        Else
            berechnet = CDbl("&H" & wert) - &HFFFFF
        End If

        If Range = 0 Then
            berechnet = berechnet * 8
        ElseIf Range = 1 Then
            berechnet = berechnet * 1024
        Else
            berechnet = berechnet * 4096
        End If
        berechnet = berechnet / 10000000
        Return berechnet
    End Function

    ''' <summary>
    ''' Dispatches on IsML2. For the older logger, range steps below 3 are lifted first, which fires
    ''' the range handlers and resets the labels, and the Minimum is then locked at 3.
    ''' </summary>
    Private Function Daten_auswerten(eingang As String) As Boolean

        Dim valid As Boolean = False
        If IsML2 = False Then
            If RangeK1.Value < 3 Then RangeK1.Value = 3
            If RangeK2.Value < 3 Then RangeK2.Value = 3
            RangeK1.Minimum = 3
            RangeK2.Minimum = 3
            valid = Daten_Auswerten_MiniLog1(eingang)
        Else
            ' The second logger unlocks steps 0 to 2, the microvolt and 1 mV steps.
            RangeK1.Minimum = 0
            RangeK2.Minimum = 0
            valid = Daten_Auswerten_MiniLog2(eingang)
        End If
        Return valid
    End Function

    ''' <summary>
    ''' Draws a frame when the port is closed or 38 bytes or fewer are waiting. With more waiting,
    ''' it reads and parses one more line itself and calls itself again, so a backlog is drained
    ''' first. Lines read this way update wert, but only the reading present at the end becomes a
    ''' plotted point.
    ''' </summary>
    Private Sub Daten_aufbereiten()
        Static Punktzähler As Integer
        Static Bildzähler As Integer

        If SerialPort1.IsOpen = False _
            OrElse SerialPort1.BytesToRead <= 38 Then

            ' Punktzähler counts channel 1 points and is never reset, so Zeichnen draws from the
            ' first point on.
            Punkte_K1_berechnen(Punktzähler)
            Punkte_K2_berechnen(Punktzähler)
            Call Zeichnen(Punktzähler)
            ' The window Graphics is released right after bmp has been copied to it at X1, Y1.
            Using Fenster As Graphics = Me.CreateGraphics
                Fenster.DrawImage(bmp, position.X1, position.Y1)
            End Using


            ' At a 100 ms interval the background copy is renewed only every 20th frame, about
            ' every 2 s; otherwise every frame. A new Bitmap is made so that later drawing into
            ' bmp leaves the background unchanged; the copy it replaces is released.
            If diff = 100 Then
                Bildzähler = Bildzähler + 1
                If Bildzähler = 20 Then
                    If BackgroundImage IsNot Nothing Then BackgroundImage.Dispose()
                    BackgroundImage = New Bitmap(bmp)
                    Bildzähler = 0
                End If
            Else
                If BackgroundImage IsNot Nothing Then BackgroundImage.Dispose()
                BackgroundImage = New Bitmap(bmp)
            End If
        Else
            ' While Punktzähler is still 0 the background copy is refreshed during the backlog
            ' reads, because no frame has been drawn yet.
            If Punktzähler = 0 Then
                If BackgroundImage IsNot Nothing Then BackgroundImage.Dispose()
                BackgroundImage = New Bitmap(bmp)
            End If
            ' The parser's result is ignored here. ReadLine can wait up to the port's ReadTimeout,
            ' and the recursion ends once 38 bytes or fewer are waiting.
            Daten_auswerten(SerialPort1.ReadLine)
            Daten_aufbereiten()
        End If
    End Sub

    ''' <summary>
    ''' Collects readings in batterie and returns the rounded mean of its first anzahl entries plus
    ''' one. For example, 40, 41 and 42 give 41 + 1 = 42. anzahl stops growing at 20; after that the
    ''' oldest entry is shifted out.
    ''' </summary>
    Private Function Batterie_berechnen(wert As Integer)
        Static anzahl As Integer
        Dim batsum As Integer
        ' Until 20 readings exist, anzahl grows and the mean covers only those. After that the
        ' array shifts left by one and the newest reading goes into slot 19.
        If anzahl < 20 Then
            batterie(anzahl) = wert
            anzahl += 1
        Else
            For i As Int16 = 1 To 19
                batterie(i - 1) = batterie(i)
            Next
            batterie(19) = wert
        End If

        'Summe der Batteriewerte bilden um Mittelwert zu erstellen
        For i As Int16 = 0 To anzahl - 1
            batsum += batterie(i)
        Next
        ' Math.Round rounds halves to even: a mean of 40.5 plus 1 gives 41.5, which rounds to 42,
        ' and a mean of 41.5 plus 1 gives 42.5, which also rounds to 42.
        Batterie_berechnen = CInt(Math.Round(batsum / anzahl + 1, 0))
    End Function

    ''' <summary>
    ''' Puts the newest channel 1 reading into wert.LinieK1(0).Y and counts it in Punktzähler.
    ''' </summary>
    Private Sub Punkte_K1_berechnen(ByRef Punktzähler As Integer)
        If Punkt_setzen(wert.LinieK1, wert.MesswertK1, wert.MesswertK1_ML2, wert.EinheitK1, RangeK1.Value, faktork1, position.Versatz_Skala1) Then Punktzähler += 1
    End Sub

    ''' <summary>
    ''' The channel 2 point is set without being counted, so Punktzähler follows channel 1 only.
    ''' </summary>
    Private Sub Punkte_K2_berechnen(ByRef Punktzähler As Integer)
        Punkt_setzen(wert.LinieK2, wert.MesswertK2, wert.MesswertK2_ML2, wert.EinheitK2, RangeK2.Value, faktork2, position.Versatz_Skala2)
    End Sub

    ''' <summary>
    ''' Sets the newest point of a curve from the reading in volts, or in ML2 mode from the text of
    ''' the reading in its unit; "Over" or no number leaves the point where it was and gives False.
    ''' Steps 0 and 1 of the range count in µV, 2 to 4 in mV and 5 and 6 in V, as the labels do. The
    ''' centre label stands at 50 + 3 * Messbereich px and each tick, 1.5 * Messbereich px lower, is
    ''' faktor / 2 less; Versatz moves the curve with the offset.
    ''' </summary>
    Private Function Punkt_setzen(Linie() As PointF, volt As Double, Text_ML2 As String, Einheit As String, stufe As Integer, faktor As Double, Versatz As Integer) As Boolean
        ' TryParse reads the text in the current culture, the same culture Format used when the
        ' text was made.
        If IsML2 Then
            If Not Double.TryParse(Text_ML2, volt) Then Return False
            volt *= Einheit_in_Volt(Einheit)
        End If
        ' For example, at step 3 (10 mV) a reading of 0.0042 V becomes 4.2 after multiplying by
        ' 1000, and Y = 50 + 3M - 4.2 * 3M / 10 + Versatz: 0.42 of the way from the centre tick at
        ' 50 + 3M up toward the top tick at 50.
        Select Case stufe
            Case 0, 1
                volt *= 1000000
            Case 2 To 4
                volt *= 1000
        End Select
        ' The same indexer value the label methods use for tick spacing, so points and ticks share
        ' one scale.
        Dim Messbereich As Integer = Math.Abs(CInt(position(position.Y1, Me.Height)))
        Linie(0).Y = 50 + 3 * Messbereich - volt * 3 * Messbereich / faktor + Versatz
        Return True
    End Function

    ''' <summary>
    ''' Only an exact "µV" or "mV" scales the value; any other text, including "V", gives 1. It is
    ''' called only in ML2 mode, where the units come unpadded from Format_Value_ML2.
    ''' </summary>
    Private Function Einheit_in_Volt(Einheit As String) As Double
        Select Case Einheit
            Case "µV"
                Return 0.000001
            Case "mV"
                Return 0.001
        End Select
        Return 1
    End Function

    ''' <summary>
    ''' Battery symbol in the readout, filled in proportion to wert.Batterie (0 to 100), with the
    ''' percentage beside it. Zeichnen clips it to x 665 to 795, y 348 to 408.
    ''' </summary>
    Private Sub Batterie_zeichnen()
        ' The fill width is (60 - 3) * Batterie / 100: 57 px at 100 %, and 28 px at 50 %, since
        ' CInt rounds 28.5 to the even 28.
        Dim Rahmen As New Rectangle(position.AnzeigeX1 + 10, 364, 60, 24)
        With zeichenfläche
            .DrawRectangle(Pens.White, Rahmen)
            .FillRectangle(Brushes.White, Rahmen.Right + 1, Rahmen.Top + 7, 4, 10)
            .FillRectangle(New SolidBrush(Color.FromArgb(147, 183, 156)), Rahmen.Left + 2, Rahmen.Top + 2, CInt((Rahmen.Width - 3) * wert.Batterie / 100), Rahmen.Height - 3)
            .DrawString(wert.Batterie & " %", New Font("Arial", 16, FontStyle.Bold, GraphicsUnit.Pixel), ScalaBrush, Rahmen.Right + 8, Rahmen.Top + 3)
        End With
    End Sub

    ''' <summary>
    ''' Builds one frame in bmp, layer by layer: panels, moving holes, dashed horizontals, both
    ''' scales, the device-specific readout, battery, curves with markers, then vertical time lines.
    ''' Each layer sets its own clip, and nothing is drawn while aufruf is 0.
    ''' </summary>
    Private Sub Zeichnen(aufruf As Integer)
        Static aufruf_zeichnen As Integer
        If aufruf >= 1 Then    'Begonnen wird die Aufbereitung der Daten bei 1
            ' aufruf_zeichnen runs 1 to 9 and then 0, giving Löcher_schieben a shift of 2 to 18 px
            ' that jumps back to 0 every tenth frame.
            aufruf_zeichnen = aufruf_zeichnen + 1
            If aufruf_zeichnen > 9 Then
                aufruf_zeichnen = 0
            End If
            ' The previous frame's Graphics has served Senkrechte_init until now.
            If zeichenfläche IsNot Nothing Then zeichenfläche.Dispose()
            zeichenfläche = Graphics.FromImage(bmp)

            ' High-quality modes are set anew each frame; Linien_zeichnen may lower the
            ' interpolation later in the same frame.
            zeichenfläche.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            zeichenfläche.InterpolationMode = Drawing2D.InterpolationMode.High
            zeichenfläche.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

            ' The background is painted with the whole form as clip. Holes, dashes and scales then
            ' get x 2 to 666.
            Dim Ausschnitt As New Rectangle(0, 0, Me.Width, Me.Height) 'hier den Zeichenbereich einstellen
            zeichenfläche.SetClip(Ausschnitt, Drawing2D.CombineMode.Replace)
            Call Hintergrund_zeichnen() '   Hintergrund zeichnen
            Ausschnitt = New Rectangle(2, 2, 665, Me.Height)
            zeichenfläche.SetClip(Ausschnitt, Drawing2D.CombineMode.Replace)
            Call Löcher_schieben(aufruf_zeichnen)
            Call Waagerechte_init()
            Call BeschriftungSkala1()
            Call BeschriftungSkala2()
            ' Both branches clip the readout to x 665 to 796, y 0 to 406, and the curves to the
            ' plot below a 13 px top band; only the readout painter differs.
            If IsML2 = False Then
                Ausschnitt = New Rectangle(665, 0, 132, 407)
                zeichenfläche.SetClip(Ausschnitt, Drawing2D.CombineMode.Replace)
                Call Messwerte_schreiben() '   Gerätetypabhängig
                Ausschnitt = New Rectangle(665, 348, 130, 60)
                zeichenfläche.SetClip(Ausschnitt, Drawing2D.CombineMode.Replace)

                Call Batterie_zeichnen() '  Immer abhängig vom gewählten Bereich und daher hier.
                Ausschnitt = New Rectangle(2, 13, 663, Me.Height - 33)
                zeichenfläche.SetClip(Ausschnitt)
                Call Linien_zeichnen()

            Else
                Ausschnitt = New Rectangle(665, 0, 132, 407)
                zeichenfläche.SetClip(Ausschnitt, Drawing2D.CombineMode.Replace)
                Call Messwerte_schreiben_ML2() '   Gerätetypabhängig
                Ausschnitt = New Rectangle(665, 348, 130, 60)
                zeichenfläche.SetClip(Ausschnitt, Drawing2D.CombineMode.Replace)

                Call Batterie_zeichnen() '  Immer abhängig vom gewählten Bereich und daher hier.
                Ausschnitt = New Rectangle(2, 13, 663, Me.Height - 33)
                zeichenfläche.SetClip(Ausschnitt)
                Call Linien_zeichnen()

            End If

            If anz_linien <> 0 Then
                For x As Int16 = 0 To anz_linien - 1 'für alle senkrechten 
                    Senk_Linien_X(x) -= 2 'Linie um 2 Pixel verschieben
                    For y As Int16 = 30 To 540 Step 15
                        zeichenfläche.DrawLine(Pens.DarkGray, Senk_Linien_X(x), y, Senk_Linien_X(x), y + 4)
                    Next y
                    'Hier wird für alle Linien für mehr als 1 Sec Aufzeichnungszeit die Uhrzeit festgelegt
                    If diff = 1000 AndAlso (x Mod 4 = 0 Or x = 0) Then
                        zeichenfläche.DrawString(Senk_Zeit(x), New Drawing.Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel), Brushes.Gray, Senk_Linien_X(x) - 27, 12)
                    ElseIf diff = 100 Or diff = 500 Then
                        zeichenfläche.DrawString(Senk_Zeit(x), New Drawing.Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel), Brushes.Gray, Senk_Linien_X(x) - 27, 12)
                    End If
                Next x
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paints the fixed parts of the frame: the plot fill, two dark panels with white scale strips,
    ''' the readout panel, sunken edges from the four shadow pens and two caption strings. It draws
    ''' on zeichenfläche, so it needs a frame started by Zeichnen.
    ''' </summary>
    Public Sub Hintergrund_zeichnen()
        Dim Rechteck As Rectangle
        With zeichenfläche
            .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            .FillRectangle(ZeichnenBrush, position.X1, position.Y1, position.Plottbreite, position.Plotthöhe)

            .FillRectangle(FührungBrush, position.Panel1X1, position.Y1, position.Panelbreite, position.Plotthöhe)
            .FillRectangle(ScalaBrush, position.Scala1X1, position.Y1, position.Skalabreite + 3, position.Plotthöhe)

            .FillRectangle(FührungBrush, position.Panel2X1, position.Y1, position.Panelbreite, position.Plotthöhe)
            .FillRectangle(ScalaBrush, position.Scala2X1, position.Y1, position.Skalabreite + 3, position.Plotthöhe)

            .FillRectangle(FührungBrush, position.AnzeigeX1, position.Y1, Me.Width - position.AnzeigeX1 - position.X1 - 2, position.Plotthöhe)

            .DrawLine(LSchatten, position.X1, position.Y1, Me.Width - position.X1 - 1, position.Y1)
            .DrawLine(LSchatten2, position.X1 + 1, position.Y1 + 1, Me.Width - position.X1 - 2, position.Y1 + 1)

            .DrawLine(LSchatten, position.X1, position.Y1, position.X1, position.Plotthöhe + position.Y1 - 1)
            .DrawLine(LSchatten2, position.X1 + 1, position.Y1 + 1, position.X1 + 1, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(RSchatten, position.Plottbreite, position.Y1, position.Plottbreite, position.Plotthöhe + position.Y1 - 2)
            .DrawLine(RSchatten2, position.Plottbreite - 1, position.Y1 + 1, position.Plottbreite - 1, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(LSchatten, position.Plottbreite + 1, position.Y1, position.Plottbreite + 1, position.Plotthöhe + position.Y1 - 1)
            .DrawLine(LSchatten2, position.Plottbreite + 2, position.Y1 + 1, position.Plottbreite + 2, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(RSchatten, position.Plottbreite + position.Panelbreite, position.Y1, position.Plottbreite + position.Panelbreite, position.Plotthöhe + position.Y1 - 2)
            .DrawLine(RSchatten2, position.Plottbreite + position.Panelbreite - 1, position.Y1 + 1, position.Plottbreite + position.Panelbreite - 1, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(LSchatten, position.Plottbreite + 1 + position.Panelbreite, position.Y1, position.Plottbreite + 1 + position.Panelbreite, position.Plotthöhe + position.Y1 - 1)
            .DrawLine(LSchatten2, position.Plottbreite + 2 + position.Panelbreite, position.Y1 + 1, position.Plottbreite + 2 + position.Panelbreite, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(RSchatten, position.Plottbreite + position.Panelbreite + position.Skalabreite, position.Y1, position.Plottbreite + position.Panelbreite + position.Skalabreite, position.Plotthöhe + position.Y1 - 2)
            .DrawLine(RSchatten2, position.Plottbreite + position.Panelbreite + position.Skalabreite - 1, position.Y1 + 1, position.Plottbreite + position.Panelbreite + position.Skalabreite - 1, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(LSchatten, position.Plottbreite + 1 + position.Panelbreite + position.Skalabreite, position.Y1, position.Plottbreite + 1 + position.Panelbreite + position.Skalabreite, position.Plotthöhe + position.Y1 - 1)
            .DrawLine(LSchatten2, position.Plottbreite + 2 + position.Panelbreite + position.Skalabreite, position.Y1 + 1, position.Plottbreite + 2 + position.Panelbreite + position.Skalabreite, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(RSchatten, position.Plottbreite + 2 * position.Panelbreite + position.Skalabreite, position.Y1, position.Plottbreite + 2 * position.Panelbreite + position.Skalabreite, position.Plotthöhe + position.Y1 - 2)
            .DrawLine(RSchatten2, position.Plottbreite + 2 * position.Panelbreite + position.Skalabreite - 1, position.Y1 + 1, position.Plottbreite + 2 * position.Panelbreite + position.Skalabreite - 1, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(LSchatten, position.Plottbreite + 1 + 2 * position.Panelbreite + position.Skalabreite, position.Y1, position.Plottbreite + 1 + 2 * position.Panelbreite + position.Skalabreite, position.Plotthöhe + position.Y1 - 1)
            .DrawLine(LSchatten2, position.Plottbreite + 2 + 2 * position.Panelbreite + position.Skalabreite, position.Y1 + 1, position.Plottbreite + 2 + 2 * position.Panelbreite + position.Skalabreite, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(RSchatten, position.Plottbreite + 2 * position.Panelbreite + 2 * position.Skalabreite, position.Y1, position.Plottbreite + 2 * position.Panelbreite + 2 * position.Skalabreite, position.Plotthöhe + position.Y1 - 2)
            .DrawLine(RSchatten2, position.Plottbreite + 2 * position.Panelbreite + 2 * position.Skalabreite - 1, position.Y1 + 1, position.Plottbreite + 2 * position.Panelbreite + 2 * position.Skalabreite - 1, position.Plotthöhe + position.Y1 - 2)

            Rechteck = New Drawing.Rectangle(position.AnzeigeX1 + 28, position.Y1 + 40, 105, 18)
            Dim stringformat As New System.Drawing.StringFormat
            stringformat.Alignment = StringAlignment.Near
            stringformat.LineAlignment = StringAlignment.Center
            .DrawString("elektronik", New Drawing.Font("Arial", 20, FontStyle.Bold, GraphicsUnit.Pixel), Brushes.White, Rechteck, stringformat)
            .DrawString(" melsalin", New Drawing.Font("Arial", 20, FontStyle.Bold, GraphicsUnit.Pixel), Brushes.White, position.AnzeigeX1, position.Y1 + 22)
            .DrawLine(LSchatten, position.Plottbreite + 1 + 2 * position.Panelbreite + 2 * position.Skalabreite, position.Y1, position.Plottbreite + 1 + 2 * position.Panelbreite + 2 * position.Skalabreite, position.Plotthöhe + position.Y1 - 1)
            .DrawLine(LSchatten2, position.Plottbreite + 2 + 2 * position.Panelbreite + 2 * position.Skalabreite, position.Y1 + 1, position.Plottbreite + 2 + 2 * position.Panelbreite + 2 * position.Skalabreite, position.Plotthöhe + position.Y1 - 2)

            .DrawLine(LSchatten2, Me.Width - position.X1 - 1, position.Y1, Me.Width - position.X1 - 1, Me.Height - position.Y1 - 1)
            .DrawLine(LSchatten, Me.Width - position.X1 - 2, position.Y1 + 1, Me.Width - position.X1 - 2, Me.Height - position.Y1 - 2)

            .DrawLine(LSchatten2, position.X1, position.Plotthöhe + position.Y1 - 1, Me.Width - position.X1 - 1, position.Plotthöhe + position.Y1 - 1)
            .DrawLine(LSchatten, position.X1 + 1, position.Plotthöhe + position.Y1 - 2, Me.Width - position.X1 - 2, position.Plotthöhe + position.Y1 - 2)
        End With
    End Sub

    ''' <summary>
    ''' Draws 29 holes from wert.Loch, shifted left by 2 * iLöcher, each as a circle and as a slot
    ''' 543 px lower, clipped to the plot interior. The clip is reset to the whole form afterwards.
    ''' </summary>
    Private Sub Löcher_schieben(iLöcher As Integer)
        Dim löcher As Integer
        With zeichenfläche
            Dim Ausschnitt As Rectangle = New Rectangle(position.X1 + 2, position.Y1 + 2, position.Plottbreite - 2, position.Plotthöhe - 4)
            .SetClip(New Region(Ausschnitt), Drawing2D.CombineMode.Replace)
            For löcher = 0 To 28
                zeichenfläche.DrawEllipse(Pens.Gray, wert.Loch(löcher).X - iLöcher * 2, wert.Loch(löcher).Y, 6, 6)
                Call Langloch(wert.Loch(löcher).X - iLöcher * 2, wert.Loch(löcher).Y + 543, Pens.Gray)
            Next
            Ausschnitt = New Rectangle(0, 0, Me.Width, Me.Height)
            .SetClip(New Region(Ausschnitt), Drawing2D.CombineMode.Replace)
        End With
    End Sub

    ''' <summary>
    ''' Outlines a slot 6 px wide: arcs at the top (y to y+6) and bottom (y+5 to y+11), joined by
    ''' straight sides from y+2 to y+7.
    ''' </summary>
    Private Sub Langloch(x As Integer, y As Integer, pen As Pen)
        With zeichenfläche

            ' Halbkreis oben
            .DrawArc(pen, x, y, 6, 6, 180, 180)

            ' Gerade linie
            .DrawLine(pen, x, y + 2, x, y + 7)

            ' Halbkreis unten
            .DrawArc(pen, x, y + 5, 6, 6, 0, 180)

            ' Gerade linie
            .DrawLine(pen, x + 6, y + 2, x + 6, y + 7)
        End With
    End Sub

    ''' <summary>
    ''' Draws seven dashed horizontal lines, Versch apart, that creep 2 px left per frame. The
    ''' Static initialisers run on the first call only, so later changes to position or the form
    ''' height do not move these lines.
    ''' </summary>
    Private Sub Waagerechte_init()
        Dim linien As Integer
        Dim LS As Pen
        Dim x As Integer
        Static Versch As Short = Math.Abs(CInt(position(position.Y1, Me.Height)))
        Static AkXStart As Integer = position.X1 'Anfangspunkt für Waagrechte
        Static akYStart As Integer = CInt(position.SchriftY1(Versch)) + 8
        Static SchritteH As Short ' Waagerechten sind immer die gleichen strichlängen von y1 bis yn bekannt da nur bewegt wird
        LS = New Pen(Color.LightGray, 1)
        ' SchritteH runs 1 to 6 and shifts the 3 px dashes by 0 to 10 px. After six frames the 12
        ' px dash period has passed and the pattern repeats without a jump.
        SchritteH += 1
        With zeichenfläche
            Dim Ausschnitt As Rectangle = New Rectangle(position.X1 + 2, position.Y1 + 25, position.Plottbreite - 2, position.Plotthöhe - 45)
            .SetClip(New Region(Ausschnitt), Drawing2D.CombineMode.Replace)
            For linien = 0 To 6
                ' The dashes start 2 px inside the left edge and run 12 px past the plot width, so
                ' the shifted pattern still fills the right end.
                For x = AkXStart + 2 To position.Plottbreite + 12 Step 12
                    .DrawLine(LS, x - (SchritteH - 1) * 2, akYStart + linien * Versch, x - (SchritteH - 1) * 2 + 3, akYStart + linien * Versch)
                Next
            Next
            If SchritteH = 6 Then SchritteH = 0
            Ausschnitt = New Rectangle(0, 0, Me.Width, Me.Height)
            .SetClip(New Region(Ausschnitt), Drawing2D.CombineMode.Replace)
        End With
    End Sub


    ''' <summary>
    ''' Channel 1 scale labels; all the work is done in BeschriftungSkala1_1V.
    ''' </summary>
    Private Sub BeschriftungSkala1()
        Call BeschriftungSkala1_1V()
    End Sub

    '   U-Text für ML2
    Private Sub BeschriftungSkala1_1V()
        ' einheit is Static, so the unit chosen in one frame decides the corrections applied in
        ' the next.
        Static einheit As String = " "
        Dim BeschriftungsBrush1 As New SolidBrush(Color.Blue) ' Brush dunkelblau
        Dim Werte1(4) As Double
        Dim Messbereich1 As Integer
        Dim wertfont1 As Drawing.Font

        Try
            ' The tick spacing unit, taken from the same indexer as in Punkt_setzen.
            Messbereich1 = Math.Abs(CInt(position(position.Y1, Me.Height)))
            wertfont1 = New Font("Arial", CInt(10 / DPIFaktor), FontStyle.Bold)

            For i As Int16 = 0 To 4
                'Beschriftung wird übernommen und wenn nötig verändert
                Werte1(i) = BeschriftungK1(i)
            Next i
            ' Only the bottom label decides the unit. At 1,000,000 or more, all labels are divided
            ' by 1,000,000 and shown in V. At 1000 or more they are divided by 1000 and the unit
            ' is corrected from the previous frame's. Otherwise the last two characters of
            ' TextBox1 are used.
            If Math.Abs(Werte1(4)) >= 1000000 Then 'ab hier 1000000 pro range
                einheit = " V"                        'auf "V" umstellen
                For i As Int16 = 0 To 4
                    Werte1(i) = Werte1(i) / 1000000
                    If Math.Abs(Werte1(i)) < 10 Then
                        Werte1(i) = Math.Round(Werte1(i), 2)
                    ElseIf Math.Abs(Werte1(i)) < 100 Then
                        Werte1(i) = Math.Round(Werte1(i), 1)
                    ElseIf Math.Abs(Werte1(i)) < 1000 Then
                        Werte1(i) = Math.Round(Werte1(i), 0)
                    End If
                Next i
            ElseIf Math.Abs(Werte1(4)) >= 1000 Then
                For i As Int16 = 0 To 4
                    Werte1(i) = Werte1(i) / 1000
                    If Math.Abs(Werte1(i)) < 10 Then
                        Werte1(i) = Math.Round(Werte1(i), 2)
                    ElseIf Math.Abs(Werte1(i)) < 100 Then
                        Werte1(i) = Math.Round(Werte1(i), 2)
                    ElseIf Math.Abs(Werte1(i)) < 1000 Then
                        Werte1(i) = Math.Round(Werte1(i), 0)
                    End If
                Next i
                If einheit = " V" And Math.Abs(Werte1(4)) < 1000 Then einheit = "mV"
                ' Example: at "10 mV" with Versatz 400, the bottom label is (-1 + 200) * 10 =
                ' 1990, which becomes 1.99 after dividing by 1000. The last unit was "mV", the box
                ' says mV and 1.99 is at least 1, so the unit becomes " V".
                If einheit = "mV" And TextBox1.Text.Contains("mV") And Math.Abs(Werte1(4)) >= 1 Then einheit = " V"
                If einheit = "mV" And Math.Abs(Werte1(4)) >= 1000 Then einheit = " V"     'bei 23000 mV  /1000 =23V
                If einheit = "µV" And Math.Abs(Werte1(4)) >= 1 Then einheit = "mV"    'bei 2300 µV  1 mV
            Else
                einheit = TextBox1.Text.Substring(TextBox1.Text.Length - 2, 2)               'ansonsten die Einheit der Textbox einsetzen
            End If


            With zeichenfläche
                .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                For i As Int16 = 0 To 4
                    ' Tick i sits at y = 50 + 1.5 * i * Messbereich1, with a short mark and a
                    ' guide line half a step lower across the scale.
                    .DrawLine(stift, CInt(position.LinieK1X1), CInt(i * (1.5 * Messbereich1) + 50), CInt(position.LinieK1X1 + 4), CInt(i * (1.5 * Messbereich1) + 50))
                    .DrawLine(stift, CInt(position.LinieK1X1), CInt(i * (1.5 * Messbereich1) + 50 + (1.5 * Messbereich1 / 2)),
                                      CInt(position.LinieK1X1 + position.Skalabreite - 4), CInt(i * (1.5 * Messbereich1) + 50 + (1.5 * Messbereich1 / 2))) ' Führungslinie im Plot
                    Dim Werte As String
                    ' Values under 10 get two decimals, under 100 one, and larger ones none. Short
                    ' texts are padded with spaces so that digits line up, and negative labels are
                    ' drawn 1 px further right, without the extra leading space.
                    If Math.Abs(Werte1(i)) < 10 Then
                        Werte = Format(Werte1(i), "##0.00")
                    ElseIf Math.Abs(Werte1(i)) < 100 Then
                        Werte = Format(Werte1(i), "##0.0")
                    Else
                        Werte = Format(Werte1(i), "##0")
                    End If

                    If BeschriftungK1(i) >= 0 Then
                        'Alignment wird aufgebaut
                        If Werte.Length = 1 Then
                            Werte = "  " & Werte
                        ElseIf Werte.Length = 2 Then
                            Werte = " " & Werte
                        End If
                        .DrawString(" " & Werte, wertfont1, BeschriftungsBrush1,
                                    CInt(position.LinieK1X1 + 2), CInt(i * (1.5 * Messbereich1) + 50) - 8)
                    Else
                        If Werte.Length = 2 Then
                            Werte = "  " & Werte 'Zahl und Einheit ausrichten
                        ElseIf Werte.Length = 3 Then
                            Werte = " " & Werte 'Zahl und Einheit ausrichten
                        End If
                        .DrawString(Werte, wertfont1, BeschriftungsBrush1,
                                    CInt(position.LinieK1X1 + 3), CInt(i * (1.5 * Messbereich1) + 50) - 8)
                    End If
                Next i
                ' The unit is drawn above the scale at y 17.
                .DrawString(einheit, wertfont1, BeschriftungsBrush1, (position.SchriftK1X1 + 3), 17)
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Channel 2 scale labels; BeschriftungSkala2_1V repeats the channel 1 logic with TextBox2,
    ''' BeschriftungK2 and red text.
    ''' </summary>
    Private Sub BeschriftungSkala2()
        Call BeschriftungSkala2_1V()
    End Sub

    '   U-Text für ML2
    Private Sub BeschriftungSkala2_1V()
        ' Channel 2 keeps its own Static unit, separate from channel 1.
        Static einheit As String = ""
        Dim BeschriftungsBrush2 As New SolidBrush(Color.Red)
        Dim Werte2(4) As Double
        Dim Messbereich2 As Integer
        Dim wertfont2 As Drawing.Font

        Try
            Messbereich2 = Math.Abs(CInt(position(position.Y1, Me.Height)))

            wertfont2 = New Font("Arial", CInt(10 / DPIFaktor), FontStyle.Bold)
            For i As Int16 = 0 To 4
                'Beschriftung wird übernommen und wenn nötig verändert
                Werte2(i) = BeschriftungK2(i)
            Next i
            If Math.Abs(Werte2(4)) >= 1000000 Then 'ab hier 1000000 pro range
                einheit = " V"                        'auf "V" umstellen
                For i As Int16 = 0 To 4
                    Werte2(i) = Werte2(i) / 1000000
                    If Math.Abs(Werte2(i)) < 10 Then
                        Werte2(i) = Math.Round(Werte2(i), 2)
                    ElseIf Math.Abs(Werte2(i)) < 100 Then
                        Werte2(i) = Math.Round(Werte2(i), 1)
                    ElseIf Math.Abs(Werte2(i)) < 1000 Then
                        Werte2(i) = Math.Round(Werte2(i), 0)
                    End If
                Next i
            ElseIf Math.Abs(Werte2(4)) >= 1000 Then
                For i As Int16 = 0 To 4
                    Werte2(i) = Werte2(i) / 1000
                    If Math.Abs(Werte2(i)) < 10 Then
                        Werte2(i) = Math.Round(Werte2(i), 2)
                    ElseIf Math.Abs(Werte2(i)) < 100 Then
                        Werte2(i) = Math.Round(Werte2(i), 2)
                    ElseIf Math.Abs(Werte2(i)) < 1000 Then
                        Werte2(i) = Math.Round(Werte2(i), 0)
                    End If
                Next i
                If einheit = " V" And Math.Abs(Werte2(4)) < 1000 Then einheit = "mV"
                If einheit = "mV" And TextBox2.Text.Contains("mV") And Math.Abs(Werte2(4)) >= 1 Then einheit = " V"
                If einheit = "mV" And Math.Abs(Werte2(4)) >= 1000 Then einheit = " V"     'bei 23000 mV  /1000 =23V
                If einheit = "µV" And Math.Abs(Werte2(4)) >= 1 Then einheit = "mV"    'bei 2300 µV  1 mV
            Else
                einheit = TextBox2.Text.Substring(TextBox2.Text.Length - 2, 2)               'ansonsten die Einheit der Textbox einsetzen
            End If

            With zeichenfläche
                For i As Int16 = 0 To 4
                    .DrawLine(stift, CInt(position.LinieK2X1), CInt(i * (1.5 * Messbereich2) + 50), CInt(position.LinieK2X1 + 4), CInt(i * (1.5 * Messbereich2) + 50))
                    .DrawLine(stift, CInt(position.LinieK2X1), CInt(i * (1.5 * Messbereich2) + 50 + (1.5 * Messbereich2 / 2)),
                              CInt(position.LinieK2X1 + position.Skalabreite - 4), CInt(i * (1.5 * Messbereich2) + 50 + (1.5 * Messbereich2 / 2))) ' Führungslinie im Plot
                    Dim Werte As String
                    If Math.Abs(Werte2(i)) < 10 Then
                        Werte = Format(Werte2(i), "##0.00")
                    ElseIf Math.Abs(Werte2(i)) < 100 Then
                        Werte = Format(Werte2(i), "##0.0")
                    Else
                        Werte = Format(Werte2(i), "##0")
                    End If
                    If BeschriftungK2(i) >= 0 Then
                        'Alignment wird aufgebaut
                        If Werte.Length = 1 Then
                            Werte = "  " & Werte
                        ElseIf Werte.Length = 2 Then
                            Werte = " " & Werte
                        End If
                        .DrawString(" " & Werte, wertfont2, BeschriftungsBrush2,
                                    CInt(position.LinieK2X1 + 2), CInt(i * (1.5 * Messbereich2) + 50) - 8)
                    Else
                        If Werte.Length = 2 Then
                            Werte = "  " & Werte 'Zahl und Einheit ausrichten
                        ElseIf Werte.Length = 3 Then
                            Werte = " " & Werte 'Zahl und Einheit ausrichten
                        End If
                        .DrawString(Werte, wertfont2, BeschriftungsBrush2,
                                    CInt(position.LinieK2X1 + 3), CInt(i * (1.5 * Messbereich2) + 50) - 8)
                    End If
                Next i
                .DrawString(einheit, wertfont2, BeschriftungsBrush2, position.SchriftK2X1 + 3, 17)
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Readout for the second logger: for both display channels a caption, range code, AC/DC mark,
    ''' unit and right-aligned value, then date, time and footer.
    ''' </summary>
    Private Sub Messwerte_schreiben_ML2()
        Dim BrushK1 As New SolidBrush(Color.FromArgb(147, 183, 156)) 'ML1 original 928C75
        Dim BrushK1ML2 As New SolidBrush(Color.DodgerBlue)
        Dim BrushK2ML2 As New SolidBrush(Color.Red)
        Dim LCDFont1ML2 As Font = New Font("Digital Readout Thick Upright", 40, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim StatusFont As Font = New Font("Arial", 18, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim MessbereichFont As Font = New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim MessbereichFont2 As Font = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim UFont As Drawing.Font = New Font("Arial", 22, FontStyle.Regular, GraphicsUnit.Pixel)

        Dim strVScale1 As String = ""
        Dim strVScale2 As String = ""
        Dim Pos_K1_ML2 As Integer = 0
        Dim Pos_K2_ML2 As Integer = 0
        Dim sf As StringFormat
        sf = New StringFormat
        sf.Alignment = StringAlignment.Far
        sf.LineAlignment = StringAlignment.Near

        ' Channels 1 and 2 are marked DC, and 3 and 4 AC. A display channel without an active
        ' source keeps the mark it had before.
        If ML2KanalAktiv(1) Then
            DS.K1AC = "DC"
            If ML2KanalAktiv(2) Then
                DS.K2AC = "DC"
            ElseIf ML2KanalAktiv(3) Or ML2KanalAktiv(4) Then
                DS.K2AC = "AC"
            End If
        ElseIf ML2KanalAktiv(2) Then
            DS.K1AC = "DC"
            If ML2KanalAktiv(3) Or ML2KanalAktiv(4) Then
                DS.K2AC = "AC"
            End If
        ElseIf ML2KanalAktiv(3) Then
            DS.K1AC = "AC"
            If ML2KanalAktiv(4) Then
                DS.K2AC = "AC"
            End If
        End If

        With zeichenfläche
            ' Channels 1 and 3 are captioned 1, and channels 2 and 4 are captioned 2.
            If ML2KanalAktiv(1) Or ML2KanalAktiv(3) Then
                .DrawString(ausgabe_kanal & " 1", StatusFont, BrushK1ML2, position.AnzeigeX1 + 5, position.Y1 + 40 + 25)
            Else
                .DrawString(ausgabe_kanal & " 2", StatusFont, BrushK1ML2, position.AnzeigeX1 + 5, position.Y1 + 40 + 25)
            End If
            Dim MW1Rect As New Rectangle(position.AnzeigeX1 + 6, position.Y1 + 76 + 25, position.AnzeigeBreite - 9, 35)
            .FillRectangle(BrushK1, position.AnzeigeX1 + 5, position.Y1 + 60 + 25, position.AnzeigeBreite - 5, 55)
            .DrawString(DS.MessbereichK1, MessbereichFont2, FührungBrush, position.AnzeigeX1 + 10, position.Y1 + 60 + 25 + 1)
            .DrawString(DS.K1AC, MessbereichFont, FührungBrush, position.AnzeigeX1 + position.AnzeigeBreite - 55, position.Y1 + 60 + 25 + 1)
            .DrawString(wert.EinheitK1, MessbereichFont, FührungBrush, position.AnzeigeX1 + position.AnzeigeBreite - 25, position.Y1 + 60 + 25 + 1)

            ' sf aligns the value to the right edge of MW1Rect, so no width estimate is needed
            ' here.
            .DrawString(wert.MesswertK1_ML2, LCDFont1ML2, FührungBrush, MW1Rect, sf)
            If ML2KanalAktiv(2) Or ML2KanalAktiv(4) Then
                .DrawString(ausgabe_kanal & " 2", StatusFont, BrushK2ML2, position.AnzeigeX1 + 5, position.Y1 + 80 + 55 + 25)
            Else
                .DrawString(ausgabe_kanal & " 1", StatusFont, BrushK2ML2, position.AnzeigeX1 + 5, position.Y1 + 80 + 55 + 25)
            End If
            Dim MW2Rect As New Rectangle(position.AnzeigeX1 + 6, position.Y1 + 116 + 55 + 25, position.AnzeigeBreite - 9, 35)
            .FillRectangle(BrushK1, position.AnzeigeX1 + 5, position.Y1 + 100 + 55 + 25, position.AnzeigeBreite - 5, 55)
            .DrawString(DS.MessbereichK2, MessbereichFont2, FührungBrush, position.AnzeigeX1 + 10, position.Y1 + 100 + 55 + 1 + 25)
            .DrawString(DS.K2AC, MessbereichFont, FührungBrush, position.AnzeigeX1 + position.AnzeigeBreite - 55, position.Y1 + 100 + 55 + 1 + 25)
            .DrawString(wert.EinheitK2, MessbereichFont, FührungBrush, position.AnzeigeX1 + position.AnzeigeBreite - 25, position.Y1 + 100 + 55 + 1 + 25)

            .DrawString(wert.MesswertK2_ML2, LCDFont1ML2, FührungBrush, MW2Rect, sf)


            .DrawString(My.Resources.String11, New Drawing.Font("Arial", 16, FontStyle.Bold, GraphicsUnit.Pixel), ScalaBrush, position.AnzeigeX1 + 4, position.Y1 + 10 + 80 + 165 + 25 - 20)
            .FillRectangle(BrushK1, position.AnzeigeX1 + 5, position.Y1 + 10 + 80 + 165 + 25, position.AnzeigeBreite - 5, 28)
            .DrawString(DS.DatumTag, UFont, FührungBrush, position.AnzeigeX1 + 21, position.Y1 + 120 + 137.5 + 25)
            .FillRectangle(BrushK1, position.AnzeigeX1 + 5, position.Y1 + 10 + 80 + 165 + 25 + 36, position.AnzeigeBreite - 5, 28)

            Dim Zeitteile() As String

            ' Only the part before the first space is shown, which drops a suffix of the long time
            ' format.
            If DS.Uhrzeit.Contains(" ") Then
                Zeitteile = DS.Uhrzeit.Split(" ")
            Else
                ReDim Zeitteile(1)
                Zeitteile(0) = DS.Uhrzeit
            End If
            .DrawString(Zeitteile(0), UFont, FührungBrush, position.AnzeigeX1 + 21, position.Y1 + 140 + 137.5 + 25 + 15)

            ' The footer clip, x 666 to 795 and y 540 to 559, lets the name and build appear below
            ' the readout area. The readout clip is restored afterwards.
            Dim Rechteck As Rectangle = New Rectangle(666, 540, 130, 20)
            .SetClip(Rechteck, Drawing2D.CombineMode.Replace)
            .DrawString("LogPlot 2.0", MessbereichFont2, ScalaBrush, position.AnzeigeX1 + 13, 543)

            .DrawString(" Build " & Build, New Drawing.Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Pixel), ScalaBrush, position.AnzeigeX1 + 80, 546)
            Rechteck = New Rectangle(665, 0, 132, 407)
            .SetClip(Rechteck, Drawing2D.CombineMode.Replace)
        End With
        ' Made anew for every frame, so released with it.
        For Each Mittel As IDisposable In New IDisposable() {BrushK1, BrushK1ML2, BrushK2ML2, LCDFont1ML2, StatusFont, MessbereichFont, MessbereichFont2, UFont, sf}
            Mittel.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Turns volts into "number unit" text for the given range and channel. For channels 1 and 2,
    ''' range 0 gives whole µV below 10,000 µV, mV with two decimals below 100 mV, and "Over" beyond
    ''' that. Range 1 gives mV below 0.2 V and V with three decimals above it; range 2 gives two
    ''' decimals below 50 and one above. Any other range gives empty text.
    ''' </summary>
    Private Function Format_Value_ML2(dWert As Double, Range As Byte, IsML2 As Boolean, kanal As Integer, Optional Einheit As String = "") As String
        Dim Result As String = ""
        Dim WertNachKomma As Long
        Dim strEinheit As String
        'falls eine Einheit übergeben wurde wird diese benutzt, ansonsten wird V genommen
        If IsNothing(Einheit) = False AndAlso Einheit.Contains("A") Then
            strEinheit = "A"
        Else
            strEinheit = "V"
        End If
        If kanal < 3 Then
            If Range = 0 Then
                ' For example, 0.0123456 V becomes 12346 µV, which is not under 10,000, so the
                ' text is 12.35 mV.
                WertNachKomma = Math.Round(dWert * 1000000)
                If Abs(WertNachKomma) < 10000 Then
                    Result = WertNachKomma & " µ" & strEinheit.Trim
                Else
                    Dim w1 As Double = Math.Abs(Math.Round(dWert * 1000, 5))
                    If w1 < 100 Then
                        Result = Format(dWert * 1000, "##,##0.00") & " " & "m" & strEinheit.Trim
                    Else
                        Result = "Over"
                    End If
                End If
            End If
            If Range = 1 Then
                If Math.Abs(dWert) < 0.2 Then
                    Result = Format(dWert * 1000, "##,##0.0") & " " & "m" & strEinheit.Trim
                Else
                    Result = Format(dWert, "##,##0.000") & " " & strEinheit
                End If
            End If
            If Range = 2 Then
                If Math.Abs(dWert) < 50 Then
                    Result = Format(dWert, "##,##0.00") & " " & strEinheit
                Else
                    Result = Format(dWert, "##,##0.0") & " " & strEinheit
                End If
            End If
        Else
            ' Channels 3 and 4 drop the last digit before formatting. At range 0, 0.0012367 V
            ' gives 1237, then 1230, then "1.2 mV"; at range 1, 1.23456 V gives 12346, then 12340,
            ' then "1.23 V".
            Dim Temp As Double
            If Range = 0 Then
                Temp = dWert * 1000000
                Temp = (Math.Round(Temp) \ 10) * 10
                Temp /= 1000
                Result = Format(Temp, "##0.0") & " " & "m" & strEinheit
            End If
            If Range = 1 Then
                Temp = dWert * 10000
                Temp = (Math.Round(Temp) \ 10) * 10
                Temp /= 10000
                Result = Format(Temp, "##0.00") & " " & strEinheit
            End If
            If Range = 2 Then
                Temp = dWert * 10000
                Temp = (Math.Round(Temp) \ 10) * 10
                Temp /= 10000
                Result = Format(Temp, "##0.0") & " " & strEinheit
            End If
        End If
        Format_Value_ML2 = Result
    End Function

    ''' <summary>
    ''' Readout for the older logger: for both display channels a caption, range text, AC/DC mark,
    ''' unit and value placed by estimated text width, then date, time and footer.
    ''' </summary>
    Private Sub Messwerte_schreiben() 'Textausgabe 
        Dim Sollwert_K2 As String
        Dim Sollwert_K1 As String

        Dim BrushK1 As New SolidBrush(Color.FromArgb(147, 183, 156)) 'ML1 original 928C75
        Dim BrushK1ML2 As New SolidBrush(Color.DodgerBlue)
        Dim BrushK2ML2 As New SolidBrush(Color.Red)
        Dim LCDFont1ML2 As Font = New Font("Digital Readout Thick Upright", 40, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim StatusFont As Font = New Font("Arial", 18, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim MessbereichFont As Font = New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim MessbereichFont2 As Font = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim UFont As Drawing.Font = New Font("Arial", 22, FontStyle.Regular, GraphicsUnit.Pixel)

        With zeichenfläche
            .DrawString(ausgabe_kanal & " 1", StatusFont, BrushK1ML2, position.AnzeigeX1 + 5, position.Y1 + 40 + 25)
            .FillRectangle(BrushK1, position.AnzeigeX1 + 5, position.Y1 + 60 + 25, position.AnzeigeBreite - 5, 55)
            .DrawString(DS.MessbereichK1, MessbereichFont2, FührungBrush, position.AnzeigeX1 + 10, position.Y1 + 60 + 25 + 1)
            .DrawString(DS.K1AC, MessbereichFont, FührungBrush, position.AnzeigeX1 + position.AnzeigeBreite - 55, position.Y1 + 60 + 25 + 1)
            .DrawString(wert.EinheitK1, MessbereichFont, FührungBrush, position.AnzeigeX1 + position.AnzeigeBreite - 25, position.Y1 + 60 + 25 + 1)

            'werte vor dem Ausdrucken bearbeiten; die range-Werte entstammen minilog-Firm
            If DS.MessbereichK1 = " 300mV" Then
                If wert.MesswertK1 * 1000 > range1_max Then
                    Sollwert_K1 = "over  "
                Else
                    Sollwert_K1 = Format(wert.MesswertK1 * 1000, "##0.0")
                End If
            ElseIf DS.MessbereichK1 = " 30 V" Then
                If wert.MesswertK1 > range3_max Then
                    Sollwert_K1 = "over  "
                Else
                    Sollwert_K1 = Format(wert.MesswertK1, "##0.00")
                End If
            Else
                If wert.MesswertK1 > range2_max Then
                    Sollwert_K1 = "over  "
                Else
                    Sollwert_K1 = Format(wert.MesswertK1, "##0.000")
                End If
            End If

            ' The right alignment is estimated at 23 px per character, back from the readout's
            ' right edge, plus nudges by unit and length. For example, "123.4" in mV lands at
            ' AnzeigeX1 + AnzeigeBreite - 115 + 14 + 10.
            Dim WertX As Integer 'Ausrichtung nach Einheit verändern
            If wert.EinheitK1.Contains("m") Then
                If wert.MesswertK1 >= 0 Then
                    WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K1.Length * 23) + 14
                Else
                    WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K1.Length * 23) + 14
                End If
                Select Case Sollwert_K1.Length
                    Case 3
                        WertX = WertX + 2
                    Case 4
                        WertX = WertX + 6
                    Case 5
                        WertX = WertX + 10
                    Case 6
                        WertX = WertX + 14
                    Case Else
                        WertX = WertX - 5
                End Select
            Else
                If DS.MessbereichK1.Contains("30") Then
                    If wert.MesswertK1 >= 0 Then
                        WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K1.Length * 23) + 19
                    Else
                        WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K1.Length * 23) + 1 + 19
                    End If
                    If Sollwert_K1.Length = 5 Then WertX = WertX + 4
                Else
                    If wert.MesswertK1 >= 0 Then
                        WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K1.Length * 23) + 23
                    Else
                        WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K1.Length * 23) + 4 + 23
                    End If
                End If
            End If

            ' When the time text contains a double dash, the value is replaced by a dash
            ' placeholder.
            If DS.Uhrzeit.Contains("--") Then Sollwert_K1 = "-,---"
            .DrawString(Sollwert_K1, LCDFont1ML2, FührungBrush, WertX, 101)
            'K2
            .DrawString(ausgabe_kanal & " 2", StatusFont, BrushK2ML2, position.AnzeigeX1 + 5, position.Y1 + 80 + 55 + 25)
            .FillRectangle(BrushK1, position.AnzeigeX1 + 5, position.Y1 + 100 + 55 + 25, position.AnzeigeBreite - 5, 55)
            .DrawString(DS.MessbereichK2, MessbereichFont2, FührungBrush, position.AnzeigeX1 + 10, position.Y1 + 100 + 55 + 1 + 25)
            .DrawString(DS.K2AC, MessbereichFont, FührungBrush, position.AnzeigeX1 + position.AnzeigeBreite - 55, position.Y1 + 100 + 55 + 1 + 25)
            .DrawString(wert.EinheitK2, MessbereichFont, FührungBrush, position.AnzeigeX1 + position.AnzeigeBreite - 25, position.Y1 + 100 + 55 + 1 + 25)

            If DS.MessbereichK2 = " 300mV" Then
                If wert.MesswertK2 * 1000 > range1_max Then
                    Sollwert_K2 = "over  "
                Else
                    Sollwert_K2 = Format(wert.MesswertK2 * 1000, "##0.0")
                End If
            ElseIf DS.MessbereichK2 = " 30 V" Then
                If wert.MesswertK2 > range3_max Then
                    Sollwert_K2 = "over  "
                Else
                    Sollwert_K2 = Format(wert.MesswertK2, "##0.00")
                End If
            Else
                If wert.MesswertK2 > range2_max Then
                    Sollwert_K2 = "over  "
                Else
                    Sollwert_K2 = Format(wert.MesswertK2, "##0.000")
                End If
            End If
            'Ausrichtung nach Einheit verändern
            If wert.EinheitK2.Contains("m") Then
                If wert.MesswertK2 >= 0 Then
                    WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K2.Length * 23) + 14
                Else
                    WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K2.Length * 23) + 14
                End If
                Select Case Sollwert_K2.Length
                    Case 3
                        WertX = WertX + 2
                    Case 4
                        WertX = WertX + 6
                    Case 5
                        WertX = WertX + 10
                    Case 6
                        WertX = WertX + 14
                    Case Else
                        WertX = WertX - 5
                End Select
            Else
                If DS.MessbereichK2.Contains("30") Then
                    If wert.MesswertK2 >= 0 Then
                        WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K2.Length * 23) + 19
                    Else
                        WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K2.Length * 23) + 1 + 19
                    End If
                    If Sollwert_K2.Length = 5 Then WertX = WertX + 4
                Else
                    If wert.MesswertK2 >= 0 Then
                        WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K2.Length * 23) + 23
                    Else
                        WertX = position.AnzeigeX1 + (position.AnzeigeBreite - Sollwert_K2.Length * 23) + 4 + 23
                    End If
                End If
            End If

            If DS.Uhrzeit.Contains("--") Then Sollwert_K2 = "-,---"
            ' The two values are drawn at the fixed heights 101 and 196, not at heights derived
            ' from position.
            .DrawString(Sollwert_K2, LCDFont1ML2, FührungBrush, WertX, 196)

            .DrawString(My.Resources.String11, New Drawing.Font("Arial", 16, FontStyle.Bold, GraphicsUnit.Pixel), ScalaBrush, position.AnzeigeX1 + 4, position.Y1 + 10 + 80 + 165 + 25 - 20)
            .FillRectangle(BrushK1, position.AnzeigeX1 + 5, position.Y1 + 10 + 80 + 165 + 25, position.AnzeigeBreite - 5, 28)
            .DrawString(DS.DatumTag, UFont, FührungBrush, position.AnzeigeX1 + 21, position.Y1 + 120 + 137.5 + 25)
            .FillRectangle(BrushK1, position.AnzeigeX1 + 5, position.Y1 + 10 + 80 + 165 + 25 + 36, position.AnzeigeBreite - 5, 28)
            ' This readout shows the whole time string, suffix included, unlike the ML2 readout.
            .DrawString(DS.Uhrzeit, UFont, FührungBrush, position.AnzeigeX1 + 21, position.Y1 + 140 + 137.5 + 25 + 15)

            Dim Rechteck As Rectangle = New Rectangle(666, 540, 130, 20)
            .SetClip(Rechteck, Drawing2D.CombineMode.Replace)
            .DrawString("LogPlot 2.0", MessbereichFont2, ScalaBrush, position.AnzeigeX1 + 13, 543)

            .DrawString(" Build " & Build, New Drawing.Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Pixel), ScalaBrush, position.AnzeigeX1 + 80, 546)
        End With
        ' Made anew for every frame, so released with it.
        For Each Mittel As IDisposable In New IDisposable() {BrushK1, BrushK1ML2, BrushK2ML2, LCDFont1ML2, StatusFont, MessbereichFont, MessbereichFont2, UFont}
            Mittel.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' When the last line took less time than the packet interval (Bearbeitungszeit &lt; diff),
    ''' interpolation drops to Default. Otherwise the High setting from Zeichnen stays.
    ''' </summary>
    Private Sub Linien_zeichnen()
        Dim pen1 As New Pen(Color.Blue, 2)
        Dim pen2 As New Pen(Color.Red, 2)
        If Bearbeitungszeit < diff Then
            zeichenfläche.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            zeichenfläche.InterpolationMode = Drawing2D.InterpolationMode.Default
        End If

        With zeichenfläche
            ' The curves are updated once per frame, just before they are drawn.
            wert.Linien_schieben()
            .DrawLines(pen1, wert.LinieK1)
            .DrawLines(pen2, wert.LinieK2)

            ' The clip opens to the whole form from X1, Y1 on, so the markers are drawn even where
            ' they reach past the plot.
            Dim Ausschnitt As Rectangle = New Rectangle(position.X1, position.Y1, Me.Width, Me.Height) 'hier den Zeichenbereich einstellen
            .SetClip(New Region(Ausschnitt), Drawing2D.CombineMode.Replace)
            Call Zeiger_K1_Zeichnen()
            Call Zeiger_K2_Zeichnen()
        End With
    End Sub

    ''' <summary>
    ''' Draws the blue marker at the newest channel 1 point: a gradient bar to PX+15, a wedge from
    ''' PX+15 to PX+53 and a silver line to PX+69.
    ''' </summary>
    Private Sub Zeiger_K1_Zeichnen()
        Dim V_Schwarz() As Color = {Color.LightGray, Color.Gray, Color.Silver}
        Dim v_tuer As Drawing2D.GraphicsPath

        v_tuer = New Drawing2D.GraphicsPath
        Dim v_rahmen As Drawing2D.GraphicsPath
        v_rahmen = New Drawing2D.GraphicsPath

        Dim v_blau() As Color = {Color.SkyBlue, Color.Blue, Color.MidnightBlue}
        With zeichenfläche
            Dim PX As Integer = wert.LinieK1(0).X
            Dim PY As Integer = wert.LinieK1(0).Y
            ' A PY below 14 is drawn at 16 and one above 541 at 540, so the marker stays within
            ' the drawn band.
            If PY - 12 < 2 Then
                PY = 16
            End If
            If PY + 12 > 540 + 13 Then
                PY = 540
            End If
            With v_rahmen
                .AddLine(PX, PY + 1, PX + 3, PY - 2)
                .AddLine(PX + 3, PY - 2, PX + 15, PY - 2)
                .AddLine(PX + 15, PY - 2, PX + 15, PY - 5)
                .AddLine(PX + 15, PY - 5, PX + 3, PY - 5)
                .AddLine(PX + 3, PY - 5, PX - 3, PY + 1)
            End With
            Dim v_grau_path As New Drawing2D.PathGradientBrush(v_rahmen)
            v_grau_path.CenterColor = Color.Black
            v_grau_path.SurroundColors = V_Schwarz
            .FillPath(v_grau_path, v_rahmen)

            With v_tuer
                .AddLine(PX + 15, PY - 6, PX + 53, PY - 19)
                .AddLine(PX + 53, PY - 19, PX + 53, PY + 10)
                .AddLine(PX + 53, PY + 10, PX + 15, PY - 3)
            End With
            .DrawLine(Pens.Silver, PX + 52, PY, PX + 69, PY)

            Dim v_tuer_path As New Drawing2D.PathGradientBrush(v_tuer)
            v_tuer_path.CenterColor = Color.DodgerBlue
            v_tuer_path.SurroundColors = v_blau
            .FillPath(v_tuer_path, v_tuer)
            ' The brushes and paths made for this frame are released here.
            For Each Mittel As IDisposable In New IDisposable() {v_grau_path, v_tuer_path, v_rahmen, v_tuer}
                Mittel.Dispose()
            Next
        End With
    End Sub


    ''' <summary>
    ''' Red marker for channel 2. Its bar runs to PX+76 and its wedge to PX+114, right of the
    ''' channel 1 wedge, so both stay visible at the same height.
    ''' </summary>
    Private Sub Zeiger_K2_Zeichnen()
        Dim V_Schwarz() As Color = {Color.LightGray, Color.Gray, Color.Silver}
        Dim v_tuer As Drawing2D.GraphicsPath

        v_tuer = New Drawing2D.GraphicsPath
        Dim v_rahmen As Drawing2D.GraphicsPath
        v_rahmen = New Drawing2D.GraphicsPath

        Dim v_rot() As Color = {Color.MistyRose, Color.Red, Color.Maroon}
        With zeichenfläche
            Dim PX As Integer = wert.LinieK2(0).X
            Dim PY As Integer = wert.LinieK2(0).Y
            If PY - 12 < 2 Then
                PY = 16
            End If
            If PY + 12 > 540 + 13 Then
                PY = 540
            End If

            With v_rahmen
                .AddLine(PX, PY + 1, PX + 3, PY - 2)
                .AddLine(PX + 3, PY - 2, PX + 76, PY - 2)
                .AddLine(PX + 76, PY - 2, PX + 76, PY - 5)
                .AddLine(PX + 76, PY - 5, PX + 3, PY - 5)
                .AddLine(PX + 3, PY - 5, PX - 3, PY + 1)
            End With
            Dim v_grau_path As New Drawing2D.PathGradientBrush(v_rahmen)
            v_grau_path.CenterColor = Color.Black
            v_grau_path.SurroundColors = V_Schwarz
            .FillPath(v_grau_path, v_rahmen)

            With v_tuer
                .AddLine(PX + 76, PY - 6, PX + 114, PY - 19)
                .AddLine(PX + 114, PY - 19, PX + 114, PY + 10)
                .AddLine(PX + 114, PY + 10, PX + 76, PY - 3)
            End With
            'tür_linie
            .DrawLine(Pens.Silver, PX + 114, PY, PX + 131, PY)
            Dim v_tuer_path As New Drawing2D.PathGradientBrush(v_tuer)
            v_tuer_path.CenterColor = Color.OrangeRed
            v_tuer_path.SurroundColors = v_rot
            .FillPath(v_tuer_path, v_tuer)
            For Each Mittel As IDisposable In New IDisposable() {v_grau_path, v_tuer_path, v_rahmen, v_tuer}
                Mittel.Dispose()
            Next
        End With
    End Sub

    ''' <summary>
    ''' Adds a vertical time line at the newest point's x, with the time cut at its first space;
    ''' Zeichnen then moves and redraws it each frame. A line past the left edge is removed the next
    ''' time this method runs, one line per call.
    ''' </summary>
    Private Sub Senkrechte_init()

        anz_linien += 1
        ReDim Preserve Senk_Linien_X(anz_linien - 1)
        ReDim Preserve Senk_Zeit(anz_linien - 1)
        Senk_Linien_X(anz_linien - 1) = wert.LinieK1(0).X
        Dim zeit As String = wert.Time
        If wert.Time.Contains(" ") Then zeit = wert.Time.Substring(0, wert.Time.IndexOf(" "))
        Senk_Zeit(anz_linien - 1) = zeit


        zeichenfläche.DrawLine(Pens.Black, Senk_Linien_X(anz_linien - 1), 30, Senk_Linien_X(anz_linien - 1), 30 + 540)

        ' At 100 or 500 ms every new line gets its time text here; otherwise only every fourth
        ' line does (anz_linien Mod 4 = 0).
        If diff = 100 Or diff = 500 Then
            Dim Zeitteile() As String
            If Senk_Zeit(anz_linien - 1).Contains(" ") Then
                Zeitteile = Senk_Zeit(anz_linien - 1).Split(" ")
            Else
                ReDim Zeitteile(1)
                Zeitteile(0) = Senk_Zeit(anz_linien - 1)
            End If
            zeichenfläche.DrawString(Zeitteile(0), New Drawing.Font("Arial", 10), Brushes.Gray, Senk_Linien_X(anz_linien - 1), 5)
        Else
            Dim Zeitteile() As String
            If Senk_Zeit(anz_linien - 1).Contains(" ") Then
                Zeitteile = Senk_Zeit(anz_linien - 1).Split(" ")
            Else
                ReDim Zeitteile(1)
                Zeitteile(0) = Senk_Zeit(anz_linien - 1)
            End If
            If anz_linien Mod 4 = 0 Then zeichenfläche.DrawString(Zeitteile(0), New Drawing.Font("Arial", 10), FührungBrush, Senk_Linien_X(anz_linien - 1), 5)
        End If

        'Die Linie ganz links wird gelöscht, wenn sie den Rand erreicht hat:
        'alle nach links verschieben, anzahl_linien um eins vermindern,
        'Senk_Linien_X um eins vermindern

        If Senk_Linien_X(0) < 0 Then
            ' Both arrays shift together, so each x stays paired with its time before the last
            ' slot is cut off.
            For i As Integer = 0 To anz_linien - 2
                Senk_Linien_X(i) = Senk_Linien_X(i + 1)
                Senk_Zeit(i) = Senk_Zeit(i + 1)
            Next
            anz_linien = anz_linien - 1
            ReDim Preserve Senk_Linien_X(anz_linien - 1)
            ReDim Preserve Senk_Zeit(anz_linien - 1)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the sound flag and swaps the icon and tooltip to match.
    ''' </summary>
    Private Sub Sound_Change()
        If sound = True Then
            sound = False
            PictureBox2.Image = My.Resources.Sound1_aus
            ToolTip1.SetToolTip(PictureBox2, My.Resources.String13)
        Else
            sound = True
            PictureBox2.Image = My.Resources.Sound1_ein
            ToolTip1.SetToolTip(PictureBox2, My.Resources.String12)
        End If
        PictureBox2.Update()

    End Sub
    '#############################################################################################
    '=============================================================================================
    Private Sub PictureBox2_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox2.Click
        Sound_Change()
    End Sub

    ''' <summary>
    ''' Closes the port and disposes the form, which runs Hintergrund_Disposed, then ends the
    ''' process with End even when one of these steps threw.
    ''' </summary>
    Private Sub Pb_Cancel_Click(sender As System.Object, e As System.EventArgs) Handles Pb_Cancel.Click
        Try
            SerialPort1.Close()
            SerialPort1.Dispose()
            Me.Dispose()
        Catch ex As Exception

        End Try
        End
    End Sub

    ''' <summary>
    ''' Acts only while the logger entry is chosen and the logger is present. If any DataReceived
    ''' ran since the last tick, it just clears the mark. Otherwise it closes the port, looks the
    ''' port up again and reopens it through ComChange when it is found.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Dim CP_Connect As Boolean = False
        If ML2Selected Then CP_Connect = USB_ML2_Connected()

        If CP_Connect Then
            If IncomingData = True Then
                IncomingData = False
            Else
                ' Daten kommen nicht, Port erneut Checken
                Try
                    SerialPort1.Close()
                Catch ex As Exception
                End Try
                ML2PortName = FindML2PortName()
                If ML2PortName <> "" Then
                    ComChange()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Flag values for sndPlaySound, combinable with Or. This class passes only Async.
    ''' </summary>
    <Flags()>
    Public Enum sndplaysoundconstants As Integer
        Sync = 0
        Async = 1
        NoDefault = 2
        Memory = 4
        [Loop] = 8
        NoStop = 16
    End Enum
End Class
