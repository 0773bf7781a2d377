Imports Microsoft.Win32
''' <summary>
''' The user's settings, kept in the current user's registry under Software\LogPlot20. Each Get
''' reads the value and gives the default while it is absent; each Set writes it.
''' </summary>
Public Class Einstellungen
    ''' <summary>
    ''' The hive is part of the path, so Registry.GetValue and Registry.SetValue take
    ''' HKEY_CURRENT_USER from it, and no RegistryKey is opened or kept.
    ''' </summary>
    Const Schlüssel As String = "HKEY_CURRENT_USER\Software\LogPlot20"

    ''' <summary>
    ''' Returns the stored value as it is, for example an Integer for a REG_DWORD, and each Get
    ''' converts it implicitly to its own type.
    ''' </summary>
    Private Function Lesen(name As String, Standard As Object) As Object
        ' GetValue gives Nothing while the key itself is missing.
        Return If(Registry.GetValue(Schlüssel, name, Standard), Standard)
    End Function

    Public Property Bereich1() As Integer
        Get
            Return Lesen("Bereich1", 3)
        End Get
        Set(ByVal Wert As Integer)
            ' SetValue creates the LogPlot20 key on the first write and stores an Integer as a
            ' REG_DWORD.
            Registry.SetValue(Schlüssel, "Bereich1", Wert)
        End Set
    End Property

    Public Property Bereich2() As Integer
        Get
            Return Lesen("Bereich2", 3)
        End Get
        Set(ByVal Wert As Integer)
            Registry.SetValue(Schlüssel, "Bereich2", Wert)
        End Set
    End Property

    Public Property Skala1() As Integer
        Get
            Return Lesen("Skala1", 30000)
        End Get
        Set(ByVal Wert As Integer)
            Registry.SetValue(Schlüssel, "Skala1", Wert)
        End Set
    End Property

    Public Property Skala2() As Integer
        Get
            Return Lesen("Skala2", 30000)
        End Get
        Set(ByVal Wert As Integer)
            Registry.SetValue(Schlüssel, "Skala2", Wert)
        End Set
    End Property

    Public Property Sound() As Boolean
        Get
            ' A Boolean passed to SetValue is stored as its text, True or False, and this
            ' conversion turns that text back into a Boolean.
            Return Lesen("Sound", False)
        End Get
        Set(ByVal Wert As Boolean)
            Registry.SetValue(Schlüssel, "Sound", Wert)
        End Set
    End Property

    Public Property Sprache() As String
        Get
            ' An empty default means no language has been saved yet; after one click on the flag
            ' the tests expect en-GB here.
            Return Lesen("Sprache", "")
        End Get
        Set(ByVal Wert As String)
            Registry.SetValue(Schlüssel, "Sprache", Wert)
        End Set
    End Property

    Public Property Build() As String
        Get
            Return Lesen("Build", "")
        End Get
        Set(ByVal Wert As String)
            Registry.SetValue(Schlüssel, "Build", Wert)
        End Set
    End Property
End Class
