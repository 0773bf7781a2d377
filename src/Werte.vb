''' <summary>
''' Holds one snapshot of readings for two channels: units, values as numbers and as text, AC/DC
''' mode, date, time and battery level. It also holds the point arrays used to draw both curves.
''' These arrays are public and changed in place. Linien_initialisieren_K1_K2 lays them out,
''' Lösch_Linien_kopieren saves the current curves into the lösch copies, and Linien_schieben moves
''' each Y value one slot older so the caller can write the newest reading at index 0. Setting the
''' time also sets the seconds field.
''' </summary>
Public Class Werte
    ''' <summary>
    ''' This is an upper bound, not a count: each curve array holds 260 points, indices 0 to 259.
    ''' </summary>
    Const anz_punkte As Integer = 259
    Private einheit1, einheit2 As String
    Private batt As Integer
    Private VoltK1, VoltK2 As Double
    Private VoltK1_ML2, VoltK2_ML2 As String
    Private dat, zeit As String
    Private K1_ac_dc, K2_ac_dc As String
    Public LinieK1(anz_punkte) As PointF
    Public LinieK2(anz_punkte) As PointF
    Public LinieK1_lösch(anz_punkte) As PointF
    Public LinieK2_lösch(anz_punkte) As PointF
    Public Loch(28) As Point
    Private sek As Integer

    Public Property EinheitK1() As String
        Get
            Return einheit1
        End Get
        Set(ByVal Wert As String)
            einheit1 = Wert
        End Set

    End Property

    Public Property EinheitK2() As String
        Get
            Return einheit2
        End Get
        Set(ByVal Wert As String)
            einheit2 = Wert
        End Set

    End Property
    Public Property Batterie() As Integer
        Get
            Return batt
        End Get
        Set(ByVal Wert As Integer)
            ' Snaps to the nearest multiple of 5 by trying -1, -2, +2 and +1 in turn, so 73
            ' becomes 75 and 72 becomes 70. Only the upper limit of 100 is enforced.
            If Not Wert Mod 5 = 0 Then
                If (Wert - 1) Mod 5 = 0 Then
                    batt = Wert - 1

                ElseIf (Wert - 2) Mod 5 = 0 Then
                    batt = Wert - 2
                ElseIf (Wert + 2) Mod 5 = 0 Then
                    batt = Wert + 2
                ElseIf (Wert + 1) Mod 5 = 0 Then
                    batt = Wert + 1

                End If
            Else
                batt = Wert
            End If
            If batt > 100 Then batt = 100
        End Set

    End Property
    Public Property MesswertK1() As Double
        Get
            Return VoltK1

        End Get
        Set(ByVal Wert As Double)
            VoltK1 = Wert
        End Set

    End Property
    Public Property MesswertK2() As Double
        Get
            Return VoltK2
        End Get
        Set(ByVal Wert As Double)
            VoltK2 = Wert
        End Set

    End Property
    Public Property MesswertK1_ML2() As String
        Get
            Return VoltK1_ML2

        End Get
        Set(ByVal Wert As String)
            VoltK1_ML2 = Wert
        End Set

    End Property
    Public Property MesswertK2_ML2() As String
        Get
            Return VoltK2_ML2

        End Get
        Set(ByVal Wert As String)
            VoltK2_ML2 = Wert
        End Set

    End Property
    Public Property Datum() As String
        Get
            Return dat
        End Get
        Set(ByVal Wert As String)
            dat = Wert

        End Set

    End Property
    Public Property Time() As String
        Get
            Return zeit
        End Get
        Set(ByVal Wert As String)
            Try
                zeit = Wert
                ' Expects the seconds at characters 6 and 7, as in 12:34:56. A shorter or
                ' non-numeric string throws, and the exception is caught with zeit already updated
                ' and sek left as it was.
                Sekunde = Wert.Substring(6, 2)

            Catch ex As Exception

            End Try
        End Set

    End Property
    Public Property Sekunde() As String
        Get
            Return sek
        End Get
        Set(ByVal Wert As String)
            ' The value is stored as an Integer, so the getter converts it back to String;
            ' non-numeric text makes CInt throw.
            sek = CInt(Wert)

        End Set

    End Property
    Public Property K1ACDC() As String
        Get
            Return K1_ac_dc
        End Get
        Set(ByVal Wert As String)
            K1_ac_dc = Wert
        End Set

    End Property
    Public Property K2ACDC() As String
        Get
            Return K2_ac_dc
        End Get
        Set(ByVal Wert As String)
            K2_ac_dc = Wert
        End Set

    End Property
    ''' <summary>
    ''' The holes along the top of the paper, 20 px apart, so that Löcher_schieben's 0 to 18 px
    ''' shift snaps back without a jump.
    ''' </summary>
    Public Sub Löcher_Initialisieren()
        For i As Integer = 0 To 28
            ' Places 29 holes from x 5 to x 565, all at y 4.
            Loch(i) = New Point(5 + 20 * i, 4)
        Next
    End Sub
    ''' <summary>
    ''' Both curves flat at half the height, index 0 (the newest point) at x and every older one
    ''' 2 px further left.
    ''' </summary>
    Public Sub Linien_initialisieren_K1_K2(x As Integer, höhe As Integer)
        For i As Integer = 0 To anz_punkte
            ' With 2 px spacing, the 260 points span 518 px to the left of x.
            LinieK1(i) = New PointF(x - 2 * i, höhe / 2)
            LinieK2(i) = New PointF(x - 2 * i, höhe / 2)
        Next
    End Sub
    Public Sub Lösch_Linien_kopieren()
        ' Copies the points, so the lösch arrays keep this curve while Linien_schieben moves the
        ' live ones.
        Array.Copy(LinieK1, LinieK1_lösch, LinieK1.Length)
        Array.Copy(LinieK2, LinieK2_lösch, LinieK2.Length)
    End Sub
    Public Sub Linien_schieben()
        Dim z As Short
        ' Walks down from the oldest slot so each Y is read before it is overwritten. Only Y moves
        ' and X stays fixed; index 0 keeps its old value until the caller sets the newest reading.
        For z = anz_punkte To 1 Step -1
            LinieK1(z).Y = LinieK1(z - 1).Y
            LinieK2(z).Y = LinieK2(z - 1).Y
        Next
    End Sub
End Class
