''' <summary>
''' What the user does on the running window: range, offset, language, sound, port unlock, drag,
''' close and start again.
''' </summary>
Public Class BedienungTests
    ''' <summary>
    ''' The leading # is the character Datensatz drops. Range digit 1 on both channels counts 10 µV
    ''' steps, so each +01000 reading is 10 mV, with DC coupling and battery 087.
    ''' </summary>
    Const ML1_Zeile As String = "#16.12.26 14:05:30 1D1D087 +01000 +01000"

    <Fact>
    Public Sub Bereich_ändert_Feld_und_Skala()
        Using f As Hintergrund = Neues_Fenster()
            ' The spin values 4 and 6 are expected to read 100 mV and 10 V, and the drawn scales
            ' to run from -100 to 100 mV and from -10.0 to 10.0 V.
            f.RangeK1.Value = 4
            f.RangeK2.Value = 6
            ' Cleared so that only the texts Daten_aufbereiten draws are checked.
            Geschrieben.Clear()
            Rufe(f, "Daten_aufbereiten")
            Assert.Equal("100 mV", f.TextBox1.Text)
            Assert.Equal("10 V", f.TextBox2.Text)
            Alle_geschrieben(" 100", " 50.0", "-100", "mV", " 10.0", "-10.0", " V")
        End Using
    End Sub

    <Fact>
    Public Sub Ohne_ML2_reicht_der_Bereich_nur_bis_10_mV()
        Using f As Hintergrund = Neues_Fenster()
            ' Value 0 shows 10 µV before any line arrives. One ML1 line raises the minimum to 3,
            ' which pulls the value up to 10 mV, and an ML2 line with IsML2 set lowers the minimum
            ' to 0 again.
            f.RangeK1.Value = 0
            Assert.Equal("10 µV", f.TextBox1.Text)
            Rufe(f, "Daten_auswerten", ML1_Zeile)
            Assert.Equal(3, f.RangeK1.Value)
            Assert.Equal(3, f.RangeK1.Minimum)
            Assert.Equal("10 mV", f.TextBox1.Text)
            Setze(f, "IsML2", True)
            Rufe(f, "Daten_auswerten", "1612 143005 50 0000*0012AB*1FFF00 200000 200000 05A")
            Assert.Equal(0, f.RangeK1.Minimum)
        End Using
    End Sub

    <Fact>
    Public Sub Verschiebung_rückt_Beschriftung_und_Kurve()
        Using f As Hintergrund = Neues_Fenster()
            Dim wert As Werte = Feld(f, "wert")
            ' An Object() given to the ParamArray becomes the argument array itself, so any value
            ' Invoke writes back lands in Zähler(0).
            Dim Zähler As Object() = {0}
            Rufe(f, "Punkte_K1_berechnen", Zähler)
            Dim Mitte As Single = wert.LinieK1(0).Y
            ' This is two steps above the centre 30000. At the default 10 mV range each step moves
            ' the labels by 5, so they run from 20.0 down to 0.00, and the curve point moves down
            ' the screen by Versatz_Skala1.
            f.VerschiebungK1.Value = 30002
            Geschrieben.Clear()
            Rufe(f, "Daten_aufbereiten")
            Alle_geschrieben(" 20.0", " 15.0", " 10.0", " 5.00", " 0.00")
            Assert.Equal(Mitte + CType(Feld(f, "position"), Koordinaten).Versatz_Skala1, wert.LinieK1(0).Y, 2)
            Assert.True(wert.LinieK1(0).Y > Mitte)
        End Using
    End Sub

    <Fact>
    Public Sub Skala_anpassen_zentriert_und_sucht_den_Mittelwert()
        Using f As Hintergrund = Neues_Fenster()
            f.VerschiebungK1.Value = 30005
            f.VerschiebungK2.Value = 29990
            ' Offsets on both sides of the centre, 30005 and 29990, return to 30000 for a reading
            ' of 0.
            Rufe(f, "Skala_K1_anpassen", 0.0, CByte(3))
            Rufe(f, "Skala_K2_anpassen", 0.0, CByte(3))
            Assert.Equal(30000, f.VerschiebungK1.Value)
            Assert.Equal(30000, f.VerschiebungK2.Value)
            ' 10 mV steps the centre label by 5: 23 stops at 25 and steps back to 20.
            Rufe(f, "Skala_K1_anpassen", 23.0, CByte(3))
            Rufe(f, "Skala_K2_anpassen", 23.0, CByte(3))
            Assert.Equal(30004, f.VerschiebungK1.Value)
            ' Index 2 holds the centre label, and the four steps of 5 at offset 30004 make it
            ' 20.0.
            Assert.Equal(20.0, CType(Feld(f, "BeschriftungK1"), Double())(2))
            Assert.Equal(30004, f.VerschiebungK2.Value)
        End Using
    End Sub

    <Fact>
    Public Sub Fahne_wechselt_die_Sprache_im_Kreis()
        Using f As Hintergrund = Neues_Fenster()
            ' Each click moves the language one step through a cycle of three: from the German
            ' default to English, then French, then German again. Tooltips and drawn headings
            ' follow.
            Rufe(f, "PictureBox1_Click", f.PictureBox1, EventArgs.Empty)
            Assert.Equal("Range 1", f.Label2.Text)
            Assert.Equal("Change language", f.ToolTip1.GetToolTip(f.PictureBox1))
            Assert.Equal("Range of channel 1", f.ToolTip1.GetToolTip(f.RangeK1))
            Geschrieben.Clear()
            Rufe(f, "Daten_aufbereiten")
            Alle_geschrieben("Channel 1", "Channel 2", "Date / Time")
            Rufe(f, "PictureBox1_Click", f.PictureBox1, EventArgs.Empty)
            Assert.Equal("Plage 1", f.Label2.Text)
            Rufe(f, "PictureBox1_Click", f.PictureBox1, EventArgs.Empty)
            Assert.Equal("Bereich 1", f.Label2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Lautsprecher_schaltet_den_Ton()
        Using Leitung As New Pty, f As Hintergrund = Neues_Fenster()
            Port_wählen(f, Leitung.Port)
            ' One click turns the sound on. For a received line, the test then expects stderr to
            ' name sndPlaySound with the Tap.lan path, and after a second click it expects no such
            ' line.
            Rufe(f, "PictureBox2_Click", f.PictureBox2, EventArgs.Empty)
            Assert.Equal("Klicken, um den Ton auszuschalten", f.ToolTip1.GetToolTip(f.PictureBox2))
            Dim Ausgabe As String = Fehlerausgabe(Sub() Empfangen(f, Leitung, ML1_Zeile & vbCrLf))
            Assert.Matches("sndPlaySound .*\\Tap\.lan 1", Ausgabe)
            Rufe(f, "PictureBox2_Click", f.PictureBox2, EventArgs.Empty)
            Assert.Equal("Klicken, um den Ton einzuschalten", f.ToolTip1.GetToolTip(f.PictureBox2))
            Assert.DoesNotContain("sndPlaySound", Fehlerausgabe(Sub() Empfangen(f, Leitung, ML1_Zeile & vbCrLf)))
        End Using
    End Sub

    <Fact>
    Public Sub Doppelklick_am_Port_gibt_die_Liste_frei()
        Using Leitung As New Pty, f As Hintergrund = Neues_Fenster()
            Port_wählen(f, Leitung.Port)
            f.cmb_com.Enabled = False
            ' Where the double-click lands decides the outcome. At x 500 the open port and the
            ' locked list stay as they are; at x 700 the port closes and the list is unlocked.
            Rufe(f, "Hintergrund_MouseDoubleClick", f, New MouseEventArgs(MouseButtons.Left, 2, 500, 530, 0))
            Assert.True(f.SerialPort1.IsOpen)
            Assert.False(f.cmb_com.Enabled)
            Rufe(f, "Hintergrund_MouseDoubleClick", f, New MouseEventArgs(MouseButtons.Left, 2, 700, 530, 0))
            Assert.False(f.SerialPort1.IsOpen)
            Assert.True(f.cmb_com.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Ziehen_mit_links_verschiebt_das_Fenster()
        Using f As Hintergrund = Neues_Fenster()
            Dim Links As Integer = f.Left
            Dim Oben As Integer = f.Top
            ' The cursor moves by +20, -10 between a move without a button and one with the left
            ' button, and the window is expected to move by the same amount.
            Cursor.Position = New Point(300, 300)
            Rufe(f, "Hintergrund_MouseMove", f, New MouseEventArgs(MouseButtons.None, 0, 10, 10, 0))
            Cursor.Position = New Point(320, 290)
            Rufe(f, "Hintergrund_MouseMove", f, New MouseEventArgs(MouseButtons.Left, 0, 30, 0, 0))
            Assert.Equal(Links + 20, f.Left)
            Assert.Equal(Oben - 10, f.Top)
        End Using
    End Sub

    <Fact>
    Public Sub Nach_dem_Schließen_starten_Sprache_und_Bereiche_wie_zuletzt()
        ' The window is not in a Using block because disposing it is the step under test. Disposal
        ' must save the ranges, sound and language, and a window created without Neues_Fenster,
        ' and so without the registry reset, then reads them back.
        Dim f As Hintergrund = Neues_Fenster()
        f.RangeK1.Value = 5
        f.RangeK2.Value = 6
        Rufe(f, "PictureBox1_Click", f.PictureBox1, EventArgs.Empty)
        Rufe(f, "PictureBox2_Click", f.PictureBox2, EventArgs.Empty)
        ' Pb_Cancel_Click disposes the window (Hintergrund_Disposed), then ends the program.
        f.Dispose()
        Dim Gespeichert As New Einstellungen
        Assert.Equal(5, Gespeichert.Bereich1)
        Assert.Equal(6, Gespeichert.Bereich2)
        Assert.True(Gespeichert.Sound)
        Assert.Equal("en-GB", Gespeichert.Sprache)
        Using Neu As New Hintergrund
            Neu.Show()
            Assert.Equal(5, Neu.RangeK1.Value)
            Assert.Equal("1 V", Neu.TextBox1.Text)
            Assert.Equal("10 V", Neu.TextBox2.Text)
            Assert.Equal("Range 1", Neu.Label2.Text)
        End Using
    End Sub
End Class
