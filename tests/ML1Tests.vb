Imports System.Threading

''' <summary>
''' The ML1 logger on the port the user picks: its lines through the program's own joins, and the
''' rules they rest on.
''' </summary>
Public Class ML1Tests

    ''' <summary>
    ''' Each rest keeps the fixed date and time and supplies the range, coupling and battery field
    ''' plus both readings; every line must be accepted.
    ''' </summary>
    Private Sub Zeilen(f As Hintergrund, ParamArray Rest As String())
        For Each Zeile As String In Rest
            Assert.True(Rufe(f, "Daten_auswerten", "#16.12.26 14:05:30 " & Zeile))
        Next
    End Sub

    <Fact>
    Public Sub Zeile_des_Loggers_erscheint_in_Anzeige_und_Kurve()
        Using Leitung As New Pty, f As Hintergrund = Neues_Fenster()
            Port_wählen(f, Leitung.Port)
            Assert.True(f.RangeK1.Visible)
            ' ML1 is expected at 19200 baud, while the ML2 tests expect 115200.
            Assert.Equal(19200, f.SerialPort1.BaudRate)
            f.RangeK1.Value = 4
            ' Channel 1 is range 1, DC: 5000 × 10 µV = 50 mV. Channel 2 is range 2, AC: -1234 ×
            ' 100 µV = -0.1234 V, drawn as -0.123. Battery 087 gives (87 - 70) × 5 = 85 %.
            Empfangen(f, Leitung, "#16.12.26 14:05:30 1D2A087 +05000 -01234" & vbCrLf)
            Alle_geschrieben("50.0", "-0.123", " 300mV", " 3 V", "DC", "AC", " mV", "  V", "16.12.26", "14:05:30", "85 %")
            Dim wert As Werte = Feld(f, "wert")
            ' 50 mV on the 100 mV scale: the tick labelled 50.
            Assert.Equal(50 + 1.5F * Messbereich(f), wert.LinieK1(0).Y, 2)
        End Using
    End Sub

    <Fact>
    Public Sub Zeile_vom_Empfangsthread_wird_im_Fensterthread_verarbeitet()
        ' SerialPort raises DataReceived on a worker thread; the window's controls and bmp are the
        ' UI thread's.
        Using Leitung As New Pty, f As Hintergrund = Neues_Fenster()
            Port_wählen(f, Leitung.Port)
            Leitung.Senden("#16.12.26 14:05:30 1D2A087 +05000 -01234" & vbCrLf)
            ' 40 is the line's length without CR LF, so the whole line is waiting before the
            ' handler runs.
            Warten(Function() f.SerialPort1.BytesToRead >= 40)
            Geschrieben.Clear()
            Dim Fehler As Exception = Nothing
            Dim Empfang As New Thread(Sub()
                                          Try
                                              Rufe(f, "SerialPort_DataReceived", f.SerialPort1, Nothing)
                                          Catch ex As Exception
                                              Fehler = ex
                                          End Try
                                      End Sub)
            ' The check makes direct control access from the worker thread throw, and the
            ' exception lands in Fehler. Finally switches the check off again for the following
            ' tests.
            Control.CheckForIllegalCrossThreadCalls = True
            Try
                Empfang.Start()
                Empfang.Join()
            Finally
                Control.CheckForIllegalCrossThreadCalls = False
            End Try
            Assert.Null(Fehler)
            ' DoEvents pumps the window thread, where the handler's work is expected to run, until
            ' the time is drawn.
            Warten(Function()
                       Application.DoEvents()
                       Return Geschrieben.Contains("14:05:30")
                   End Function)
            Alle_geschrieben("50.0", "-0.123")
        End Using
    End Sub

    <Fact>
    Public Sub Löschlinien_behalten_die_alte_Kurve()
        Dim wert As New Werte
        wert.Linien_initialisieren_K1_K2(600, 400)
        ' After copying and shifting, the erase lines keep 50 and 70 at index 0 and the initial
        ' 200 at index 1. Writing LinieK1(0) afterwards leaves LinieK1_lösch unchanged.
        wert.LinieK1(0).Y = 50
        wert.LinieK2(0).Y = 70
        wert.Lösch_Linien_kopieren()
        wert.Linien_schieben()
        wert.LinieK1(0).Y = 10
        Assert.Equal({50.0F, 200.0F}, wert.LinieK1_lösch.Take(2).Select(Function(p) p.Y))
        Assert.Equal({70.0F, 200.0F}, wert.LinieK2_lösch.Take(2).Select(Function(p) p.Y))
    End Sub

    <Fact>
    Public Sub Kurze_Zeilen_werden_verworfen()
        Using f As Hintergrund = Neues_Fenster()
            ' The last reading has four digits instead of five, so the line is refused and DS
            ' keeps an empty datenzeile rather than a partial record.
            Assert.False(Rufe(f, "Daten_Auswerten_MiniLog1", "#16.12.26 14:05:30 1D2A087 +0500"))
            Assert.Equal("", CType(Feld(f, "DS"), Datensatz).datenzeile)
        End Using
    End Sub

    <Fact>
    Public Sub Bereichswechsel_werden_geglättet()
        Using f As Hintergrund = Neues_Fenster()
            Dim wert As Werte = Feld(f, "wert")
            ' A rise to range 3 clamps that reading and the next to 3.1 V.
            Zeilen(f, "2D2D087 +01000 -01000", "3D3D087 +01000 -01000")
            Assert.Equal(3.1, wert.MesswertK1, 10)
            Assert.Equal(-3.1, wert.MesswertK2, 10)
            Zeilen(f, "3D3D087 +01000 -01000")
            Assert.Equal(3.1, wert.MesswertK1, 10)
            Zeilen(f, "3D3D087 +01000 -01000")
            Assert.Equal(1.0, wert.MesswertK1, 10)
            ' A drop to range 2 scales that reading and the next ones by 4.45, 1.82, 1.355, 1.1775.
            For Each Faktor As Double In {4.45, 1.82, 1.355, 1.1775}
                Zeilen(f, "2D2D087 +01000 -01000")
                Assert.Equal(0.1 * Faktor, wert.MesswertK1, 10)
                Assert.Equal(-0.1 * Faktor, wert.MesswertK2, 10)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Über_dem_Bereich_steht_over()
        ' The limits: 310 mV for " 300mV", 3.3 V for " 3 V", 31 V for " 30 V".
        For Each Fall As String() In {({"1D1D087 +31100 +30900", "309.0"}), ({"2D2D087 +33100 +32900", "3.290"}), ({"3D3D087 +31500 +30900", "30.90"})}
            Using f As Hintergrund = Neues_Fenster()
                ' Three identical lines let the range-change smoothing run out. Channel 1 just
                ' exceeds the limit, at 311 mV, 3.31 V and 31.5 V, and shows over; channel 2 stays
                ' just below it and shows its value.
                Zeilen(f, Fall(0), Fall(0), Fall(0))
                Geschrieben.Clear()
                Rufe(f, "Daten_aufbereiten")
                Alle_geschrieben("over  ", Fall(1))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub Eine_Zeitlinie_je_Viertelminute()
        Using f As Hintergrund = Neues_Fenster()
            For Each Schritt As Integer() In {({14, 0}), ({15, 1}), ({16, 1}), ({20, 1}), ({30, 2})}
                ' Seconds 14, 15, 16, 20 and 30 give 0, 1, 1, 1 and 2 lines: a line is added on
                ' reaching 15 and again on reaching 30, and none for the seconds in between.
                Rufe(f, "Daten_auswerten", $"#16.12.26 14:05:{Schritt(0)} 1D1D087 +01000 +01000")
                Assert.Equal(Schritt(1), Feld(f, "anz_linien"))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Batterie_ist_der_Mittelwert_plus_eins()
        Using f As Hintergrund = Neues_Fenster()
            ' The calls share one window, so each result depends on the values before it: 40 gives
            ' 41, then 41 gives 42, and 42 stays at 42.
            Assert.Equal(41, Rufe(f, "Batterie_berechnen", 40))
            Assert.Equal(42, Rufe(f, "Batterie_berechnen", 41))
            Assert.Equal(42, Rufe(f, "Batterie_berechnen", 42))
        End Using
    End Sub
End Class
