''' <summary>
''' Computes a fixed pixel layout from left to right. A plot area 540 px wide starts at x 0,
''' followed by a panel, a scale, a second panel and a second scale, then a display area that fills
''' the rest of an 808 px width. Each position getter builds on the ones before it, so changing
''' Plottbreite, Panelbreite or Skalabreite shifts everything to its right. The two Versatz values
''' are only held here and feed no computed position.
''' </summary>
Public Class Koordinaten
    Private versatz1, versatz2 As Integer
    ' Werte in Pixel
    Public ReadOnly Property X1() As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property Y1() As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property Plottbreite() As Integer
        Get
            Return 540
        End Get

    End Property

    ''' <summary>
    ''' With Y1 at 0 this is 566; Y1 is taken off once at the top and once at the bottom.
    ''' </summary>
    Public ReadOnly Property Plotthöhe() As Integer
        Get
            Return 566 - 2 * Y1
        End Get

    End Property


    Public ReadOnly Property Panelbreite() As Integer
        Get
            Return 20 + 6
        End Get

    End Property

    Public ReadOnly Property Skalabreite() As Integer
        Get
            Return 20 + 15
        End Get

    End Property

    Public ReadOnly Property Panel1X1() As Integer
        Get
            Return Plottbreite

        End Get
    End Property

    Public ReadOnly Property Scala1X1() As Integer
        Get
            Return Panel1X1() + Panelbreite

        End Get
    End Property
    Public ReadOnly Property Panel2X1() As Integer
        Get
            Return Scala1X1() + Skalabreite

        End Get
    End Property
    Public ReadOnly Property Scala2X1() As Integer
        Get
            Return Panel2X1() + Panelbreite

        End Get
    End Property
    Public ReadOnly Property AnzeigeX1() As Integer
        Get
            Return Scala2X1() + Skalabreite

        End Get
    End Property
    Public ReadOnly Property AnzeigeBreite() As Integer
        Get
            ' The width runs to 808 minus a 13 px margin: AnzeigeX1 is 662 (540+26+35+26+35), so
            ' the width is 133.
            Return 808 - AnzeigeX1() - 13

        End Get
    End Property
    Public ReadOnly Property SchriftK1X1() As Integer
        Get
            Return Scala1X1() + 6

        End Get
    End Property

    Public ReadOnly Property SchriftY1(ByVal Delta As Double) As Double
        Get
            ' This is the midpoint between Y1 and Delta, so with Y1 at 0 a Delta of 80 gives 40.
            Return Y1() + ((Delta - Y1()) / 2)

        End Get
    End Property
    Public ReadOnly Property LinieK1X1() As Double
        Get
            ' This equals Scala1X1 plus 3, that is 569; LinieK2X1 is likewise Scala2X1 plus 3,
            ' that is 630.
            Return Plottbreite() + Panelbreite() + 3

        End Get
    End Property

    Public ReadOnly Property SchriftK2X1() As Integer
        Get
            Return Scala2X1() + 6

        End Get
    End Property
    Public ReadOnly Property LinieK2X1() As Double
        Get
            Return Plottbreite() + (2 * Panelbreite()) + Skalabreite() + 3
        End Get
    End Property
    Public Property Versatz_Skala1() As Integer
        Get
            Return versatz1
        End Get
        Set(ByVal Wert As Integer)
            versatz1 = Wert
        End Set
    End Property
    Public Property Versatz_Skala2() As Integer
        Get
            Return versatz2
        End Get
        Set(ByVal Wert As Integer)
            versatz2 = Wert
        End Set
    End Property
    Public ReadOnly Property SchreiberMitte() As Integer
        Get
            ' CInt rounds half to even, which matters only if Plotthöhe becomes odd; 566 gives
            ' 283.
            Return CInt(Plotthöhe() / 2)

        End Get
    End Property
    ''' <summary>
    ''' The parameters shadow the Y1 and Plotthöhe properties, so the passed values are used; for
    ''' (0, 566) the result is 566/7 - 1, about 79.86.
    ''' </summary>
    Default Public ReadOnly Property DeltaWert1Wert2(ByVal Y1 As Integer, ByVal Plotthöhe As Integer) As Double
        Get
            Return Math.Abs(Y1 - (Plotthöhe / 7)) - 1

        End Get
    End Property

End Class
