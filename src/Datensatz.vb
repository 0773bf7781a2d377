''' <summary>
''' One line of the ML1 logger, without its first character, for example
''' "16.12.26 14:05:30 1D2A087 +12345 -01234": date, time (or "--:--:--" while the logger's clock is
''' unset), range and coupling of both channels, battery in tenths of a volt, and both readings as a
''' sign and five digits in steps of the range. ML2 mode sets the range, coupling, date and time
''' texts itself.
''' </summary>
Public Class Datensatz
    Private zeile As String = ""
    Private dat As String = ""
    Private zeit_zeile As String = ""
    Private bereich1, bereich2 As Integer
    Private ac1 As String = ""
    Private ac2 As String = ""
    Private tag As String = "--.--.--"
    Private uhr As String = "--:--:--"

    Public Property datenzeile() As String
        Get
            Return zeile
        End Get
        Set(ByVal Wert As String)
            zeile = Wert
            dat = Mid(Wert, 1, 8)
            zeit_zeile = Mid(Wert, 10, 8)
            tag = dat
            uhr = zeit_zeile
            bereich1 = RangeK1
            bereich2 = RangeK2
            K1AC = Kopplung(Mid(Wert, 20, 1))
            K2AC = Kopplung(Mid(Wert, 22, 1))
        End Set
    End Property

    Private Function Kopplung(Zeichen As String) As String
        If Zeichen = "A" Then Return "AC"
        Return "DC"
    End Function

    ''' <summary>
    ''' Range digit of the line: 1 = 300 mV, 2 = 3 V, 3 = 30 V.
    ''' </summary>
    Public ReadOnly Property RangeK1() As Integer
        Get
            Return Val(Mid(zeile, 19, 1))
        End Get
    End Property

    Public ReadOnly Property RangeK2() As Integer
        Get
            Return Val(Mid(zeile, 21, 1))
        End Get
    End Property

    ''' <summary>
    ''' The range as the readout shows it. ML1 ranges are 1 to 3; ML2 mode sets 4 to 6.
    ''' </summary>
    Public Property MessbereichK1() As String
        Get
            Return Bereichstext(bereich1)
        End Get
        Set(ByVal Wert As String)
            bereich1 = CInt(Wert)
        End Set
    End Property

    Public Property MessbereichK2() As String
        Get
            Return Bereichstext(bereich2)
        End Get
        Set(ByVal Wert As String)
            bereich2 = CInt(Wert)
        End Set
    End Property

    Private Function Bereichstext(Bereich As Integer) As String
        Select Case Bereich
            Case 1
                Return " 300mV"
            Case 2
                Return " 3 V"
            Case 3
                Return " 30 V"
            Case 4
                Return " 100mV"
            Case 5
                Return " 10 V"
            Case 6
                Return " 200 V"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' The reading in volts: range 1 counts 10 µV, range 2 100 µV and range 3 1 mV steps, so
    ''' "+12345" in range 1 is 0.12345 V.
    ''' </summary>
    Public Function MessWertK1(range As Integer) As Double
        Return Val(Mid(zeile, 27, 6)) * 10 ^ (range - 6)
    End Function

    Public Function MessWertK2(range As Integer, IsML2 As Boolean) As Double
        Return Val(Mid(zeile, 34, 6)) * 10 ^ (range - 6)
    End Function

    ''' <summary>
    ''' Battery voltage in tenths of a volt to percent: 7.0 V is 0, 9.0 V is 100, never below 0.
    ''' </summary>
    Public Function Batterie_wert(Spannung As String) As Integer
        Return Math.Max(0, (Val(Spannung) - 70) * 5)
    End Function

    Public ReadOnly Property Datum() As String
        Get
            Return dat
        End Get
    End Property

    Public ReadOnly Property Zeit() As String
        Get
            Return zeit_zeile
        End Get
    End Property

    Public Property DatumTag() As String
        Get
            Return tag
        End Get
        Set(ByVal Wert As String)
            tag = Wert
        End Set
    End Property

    Public Property Uhrzeit() As String
        Get
            Return uhr
        End Get
        Set(ByVal Wert As String)
            uhr = Wert
        End Set
    End Property

    Public Property K1AC() As String
        Get
            Return ac1
        End Get
        Set(ByVal Wert As String)
            ac1 = Wert
        End Set
    End Property

    Public Property K2AC() As String
        Get
            Return ac2
        End Get
        Set(ByVal Wert As String)
            ac2 = Wert
        End Set
    End Property
End Class
