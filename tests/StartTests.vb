''' <summary>
''' The window as it starts, and what it rests on: the ML1 line (Datensatz), the settings
''' (Einstellungen) and where a reading lands on the scale.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Builds a fresh window and checks its caption, its background image and the texts expected on
    ''' its first frame.
    ''' </summary>
    <Fact>
    Public Sub Fenster_zeichnet_beim_Start_den_ersten_Rahmen()
        Using f As Hintergrund = Neues_Fenster()
            Assert.Equal("LogPlot 2.0 Build 013", f.Text)
            Assert.NotNull(f.BackgroundImage)
            Dim Bild As Bitmap = Feld(f, "bmp")
            ' The pixel at (300, 200) is expected to be in the scale area, which has no trace or
            ' label there, so it must show the plain background color.
            Assert.Equal(Color.FromArgb(254, 231, 224).ToArgb(), Bild.GetPixel(300, 200).ToArgb())
            Alle_geschrieben("Kanal 1", "Kanal 2", "-,---", "--.--.--", "--:--:--", "Datum / Uhrzeit", "0 %", "LogPlot 2.0", " Build 013", " 10.0", " 5.00", "-10.0", "mV")
        End Using
    End Sub

    <Fact>
    Public Sub Datensatz_zerlegt_die_Zeile_des_ML1()
        Dim DS As New Datensatz
        Assert.Equal("--:--:--", DS.Uhrzeit)
        Assert.Equal("--.--.--", DS.DatumTag)
        Assert.Equal("", DS.Datum)
        Assert.Equal("", DS.MessbereichK1)

        ' The line splits into date, time, a seven-character status group and two signed
        ' five-digit readings. In "1D2A087", 1 gives range " 300mV" and D gives DC for channel 1,
        ' 2 gives " 3 V" and A gives AC for channel 2, and "087" is the battery.
        DS.datenzeile = "16.12.26 14:05:30 1D2A087 +12345 -01234"
        Assert.Equal("16.12.26", DS.Datum)
        Assert.Equal("16.12.26", DS.DatumTag)
        Assert.Equal("14:05:30", DS.Zeit)
        Assert.Equal("14:05:30", DS.Uhrzeit)
        Assert.Equal(1, DS.RangeK1)
        Assert.Equal(" 300mV", DS.MessbereichK1)
        Assert.Equal("DC", DS.K1AC)
        Assert.Equal(2, DS.RangeK2)
        Assert.Equal(" 3 V", DS.MessbereichK2)
        Assert.Equal("AC", DS.K2AC)

        ' A placeholder time is kept as it stands, and status digit 3 selects " 30 V".
        DS.datenzeile = "16.12.26 --:--:-- 3D3D087 +12345 -01234"
        Assert.Equal("--:--:--", DS.Uhrzeit)
        Assert.Equal(" 30 V", DS.MessbereichK1)
    End Sub

    <Fact>
    Public Sub Datensatz_rechnet_Messwerte_Batterie_und_ML2_Bereiche()
        Dim DS As New Datensatz
        DS.datenzeile = "16.12.26 14:05:30 1D2A087 +12345 -01234"
        ' The raw +12345 is scaled by the range: range 1 gives 0.12345, and each higher range
        ' multiplies by ten.
        Assert.Equal(0.12345, DS.MessWertK1(1), 10)
        Assert.Equal(1.2345, DS.MessWertK1(2), 10)
        Assert.Equal(12.345, DS.MessWertK1(3), 10)
        ' The raw -01234 at range 2 reads -0.1234, the same scale as channel 1 at that range.
        Assert.Equal(-0.1234, DS.MessWertK2(2, False), 10)
        ' Battery text maps to a percentage: "087" gives 85, "090" gives 100 and "065" gives 0.
        Assert.Equal(85, DS.Batterie_wert("087"))
        Assert.Equal(100, DS.Batterie_wert("090"))
        Assert.Equal(0, DS.Batterie_wert("065"))
        ' Assigning a number to a range property makes it read back as an ML2 range label: 4 gives
        ' " 100mV", 6 gives " 200 V" and 5 gives " 10 V".
        DS.MessbereichK1 = 4
        DS.MessbereichK2 = 6
        Assert.Equal(" 100mV", DS.MessbereichK1)
        Assert.Equal(" 200 V", DS.MessbereichK2)
        DS.MessbereichK1 = 5
        Assert.Equal(" 10 V", DS.MessbereichK1)
    End Sub

    <Fact>
    Public Sub Einstellungen_geben_Vorgaben_und_behalten_Geschriebenes()
        ' Removes the stored settings so the defaults show. The False argument keeps the call from
        ' failing when the key is absent.
        Registry.CurrentUser.DeleteSubKeyTree("Software\LogPlot20", False)
        Dim E As New Einstellungen
        Assert.Equal(3, E.Bereich1)
        Assert.Equal(3, E.Bereich2)
        Assert.Equal(30000, E.Skala1)
        Assert.Equal(30000, E.Skala2)
        Assert.False(E.Sound)
        Assert.Equal("", E.Sprache)
        Assert.Equal("", E.Build)

        E.Bereich1 = 6
        E.Skala2 = 29998
        E.Sound = True
        E.Sprache = "fr-FR"
        ' A second instance reads back only what was written. Bereich2 was never set, so it keeps
        ' its default of 3.
        Dim Neu As New Einstellungen
        Assert.Equal(6, Neu.Bereich1)
        Assert.Equal(3, Neu.Bereich2)
        Assert.Equal(29998, Neu.Skala2)
        Assert.True(Neu.Sound)
        Assert.Equal("fr-FR", Neu.Sprache)
    End Sub

    <Fact>
    Public Sub Punkte_treffen_die_Skalenstriche_ihres_Wertes()
        Using f As Hintergrund = Neues_Fenster()
            Dim wert As Werte = Feld(f, "wert")
            Dim M As Integer = Messbereich(f)
            ' The counter is passed in the argument array, so any value the called method writes
            ' back can be checked afterward.
            Dim Zähler As Object() = {0}
            ' 10 mV: the top tick (label 10) at y 50, each lower tick 1.5 M px and 5 mV further.
            wert.MesswertK1 = 0.01
            Rufe(f, "Punkte_K1_berechnen", Zähler)
            Assert.Equal(50.0F, wert.LinieK1(0).Y, 2)
            wert.MesswertK1 = -0.005
            Rufe(f, "Punkte_K1_berechnen", Zähler)
            ' -5 mV lies three ticks, or 15 mV, below the 10 mV top tick: 3 × 1.5 M = 4.5 M.
            Assert.Equal(50 + 4.5F * M, wert.LinieK1(0).Y, 2)
            f.RangeK1.Value = 5
            wert.MesswertK1 = 0.5
            Rufe(f, "Punkte_K1_berechnen", Zähler)
            ' With range 5, 0.5 lands one tick below the top.
            Assert.Equal(50 + 1.5F * M, wert.LinieK1(0).Y, 2)
            Assert.Equal(3, Zähler(0))

            ' ML2 mode: the reading's text in its unit; "Over" leaves the point where it was.
            Setze(f, "IsML2", True)
            f.RangeK2.Value = 1
            wert.MesswertK2_ML2 = "50"
            wert.EinheitK2 = "µV"
            Rufe(f, "Punkte_K2_berechnen", Zähler)
            ' 50 µV at ML2 range 1 lands one tick below the top.
            Assert.Equal(50 + 1.5F * M, wert.LinieK2(0).Y, 2)
            wert.MesswertK2_ML2 = "Over"
            wert.EinheitK2 = ""
            Rufe(f, "Punkte_K2_berechnen", Zähler)
            Assert.Equal(50 + 1.5F * M, wert.LinieK2(0).Y, 2)
            ' The two channel 2 calls leave the counter at 3.
            Assert.Equal(3, Zähler(0))
        End Using
    End Sub
End Class
