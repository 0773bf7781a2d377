Imports System.Globalization
Imports System.Threading

''' <summary>
''' The ML2 logger on its CP210x bridge: found, connected and shown by the program itself, and the
''' rules of its lines.
''' </summary>
Public Class ML2Tests
    ''' <summary>
    ''' The fields after 0000 are the four channels, and a * before a field marks that channel
    ''' active, here channels 1 and 2. 1612 143005 is day 16, month 12 and 14:30:05, with the year
    ''' taken from the clock.
    ''' </summary>
    Const Zeile As String = "1612 143005 50 0000*0012AB*1FFF00 200000 200000 05A"

    <Fact>
    Public Sub ML2_wird_gefunden_verbunden_und_angezeigt()
        Using Leitung As New Pty, f As Hintergrund = Neues_Fenster()
            ML2_anstecken("SN_TEST1", Leitung.Port)
            ' Calling the timer's handler runs detection once. The port name must come from the
            ' registry entry ML2_anstecken wrote, and the baud rate must be 115200.
            Rufe(f, "Timer1_Tick", f.Timer1, EventArgs.Empty)
            Assert.True(f.SerialPort1.IsOpen)
            Assert.Equal(Leitung.Port, f.SerialPort1.PortName)
            Assert.Equal(115200, f.SerialPort1.BaudRate)
            ' ML2 lines end with LF alone. Here 0012AB is expected to show as 3823 µV and 1FFF00
            ' as -26.1 mV.
            Empfangen(f, Leitung, Zeile & vbLf)
            Alle_geschrieben("3823", "µV", "-26.1", "mV", " 100mV", " 10 V", "DC", "Kanal 1", "Kanal 2", $"16.12.{Now.Year - 2000}", "14:30:05")
            Assert.Equal(0, f.RangeK1.Minimum)
        End Using
    End Sub

    <Fact>
    Public Sub Zeile_ausserhalb_des_Musters_wird_verworfen()
        Using f As Hintergrund = Neues_Fenster()
            Assert.True(Rufe(f, "Daten_Auswerten_MiniLog2", Zeile))
            ' With a channel field missing the line is refused. Afterwards no channel is flagged
            ' active, although the line before had channels 1 and 2 starred.
            Assert.False(Rufe(f, "Daten_Auswerten_MiniLog2", "1612 143005 50 0000*0012AB*1FFF00"))
            Assert.DoesNotContain(True, CType(Feld(f, "ML2KanalAktiv"), Boolean()))
        End Using
    End Sub

    <Fact>
    Public Sub Kanalpaare_speisen_die_Anzeige()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Using f As Hintergrund = Neues_Fenster()
            Dim wert As Werte = Feld(f, "wert")
            Dim DS As Datensatz = Feld(f, "DS")
            ' Channels 2 and 4: channel 4 in its AC form.
            Rufe(f, "Daten_Auswerten_MiniLog2", "1612 143005 50 0000 000000*1FFF00 200000*100400 05A")
            Assert.Equal("-26.1", wert.MesswertK1_ML2)
            Assert.Equal("mV", wert.EinheitK1)
            Assert.Equal("0.10", wert.MesswertK2_ML2)
            Assert.Equal("V", wert.EinheitK2)
            ' Channel 2 feeds K1 and sets K1's range text to the 10 V case.
            Assert.Equal(" 10 V", DS.MessbereichK1)
            ' Channels 1, 2 and 3: the last pair, 2 and 3, wins.
            Rufe(f, "Daten_Auswerten_MiniLog2", "1612 143005 50 0000*0012AB*1FFF00*200100 200000 05A")
            Assert.Equal("-26.1", wert.MesswertK1_ML2)
            Assert.Equal("0.1", wert.MesswertK2_ML2)
            ' One channel alone makes no pair.
            Rufe(f, "Daten_Auswerten_MiniLog2", "1612 143005 50 0000*0012AB 1FFF00 200000 200000 05A")
            ' With no pair, K1 reads Over and its unit is empty.
            Assert.Equal("Over", wert.MesswertK1_ML2)
            Assert.Equal("", wert.EinheitK1)
        End Using
    End Sub

    <Fact>
    Public Sub Berechne_MW_beachtet_Vorzeichen_und_Bereich()
        Using f As Hintergrund = Neues_Fenster()
            ' The same digits give larger values as the range argument grows, while FFFFE and
            ' 80000 give negative values.
            Assert.Equal(-0.0000008, Rufe(f, "Berechne_MW", "FFFFE", 0), 12)
            Assert.Equal(0.0001024, Rufe(f, "Berechne_MW", "00001", 1), 12)
            Assert.Equal(0.1048576, Rufe(f, "Berechne_MW", "00100", 2), 12)
            Assert.Equal(-524287 * 8 / 10000000, Rufe(f, "Berechne_MW", "80000", 0), 12)
        End Using
    End Sub

    <Fact>
    Public Sub Format_Value_ML2_wählt_Einheit_und_Stellen()
        Using f As Hintergrund = Neues_Fenster()
            ' The third argument is fixed at True. The last argument is a unit, and mA turns the
            ' volt units into amp units.
            Dim Format = Function(Wert As Double, Bereich As Byte, Kanal As Integer, Einheit As String) Rufe(f, "Format_Value_ML2", Wert, Bereich, True, Kanal, Einheit)
            ' In range 0, 0.0038 V shows in µV, 0.0123 V in mV and 0.15 V as Over. Range 1 shows
            ' 0.1 in mV and 0.5 in V, range 2 stays in V, and range 3 gives no text.
            Assert.Equal("3823 µV", Format(0.0038232, 0, 1, ""))
            Assert.Equal("12.30 mV", Format(0.0123, 0, 2, ""))
            Assert.Equal("Over", Format(0.15, 0, 1, ""))
            Assert.Equal("100.0 mV", Format(0.1, 1, 1, ""))
            Assert.Equal("0.500 V", Format(0.5, 1, 1, ""))
            Assert.Equal("12.30 V", Format(12.3, 2, 2, ""))
            Assert.Equal("60.0 V", Format(60, 2, 2, ""))
            ' Channels 3 and 4 drop the last digit first.
            Assert.Equal("1.2 mV", Format(0.0012345, 0, 3, ""))
            Assert.Equal("0.12 V", Format(0.12345, 1, 4, ""))
            Assert.Equal("12.3 V", Format(12.345, 2, 3, ""))
            Assert.Equal("3823 µA", Format(0.0038232, 0, 1, "mA"))
            Assert.Equal("", Format(1, 3, 1, ""))
        End Using
    End Sub

    <Fact>
    Public Sub Port_des_ML2_kommt_aus_Treiber_und_Registry()
        ' Deleting the file named by CP210X_DEVICES empties the device list. No ML2 is then found
        ' and the port stays empty until ML2_anstecken writes the list and the registry entry.
        File.Delete(Environment.GetEnvironmentVariable("CP210X_DEVICES"))
        Assert.False(USB_ML2_Connected())
        Assert.Equal("", USB_ML2_GetPort())
        ML2_anstecken("SN_TEST2", "/dev/ttyUSB9")
        Assert.True(USB_ML2_Connected())
        Assert.Equal("/dev/ttyUSB9", USB_ML2_GetPort())
    End Sub
End Class
