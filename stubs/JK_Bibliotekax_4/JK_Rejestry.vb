' Stand-in for the maker's library JK_Bibliotekax_4 (not to be had): the program's settings, their
' defaults and the user's registry where their values are kept.

''' <summary>
''' The settings a program registers with a default value; the settings window lists them.
''' </summary>
Public Class MyApp_Par_Dodatkowe_Class
    Public Class Parametr
        Public Nazwa As String
        Public Wartosc_Domyslna As String
        Public Grupa As String
    End Class

    Public ReadOnly Lista As New List(Of Parametr)

    ''' <summary>
    ''' Registers a setting; registering a name again replaces its default and group.
    ''' </summary>
    Public Sub AddNew(Nazwa As String, Wartosc_Domyslna As String, Optional Grupa As String = "")
        Dim _Parametr As Parametr = Znajdz(Nazwa)
        If _Parametr Is Nothing Then
            _Parametr = New Parametr With {.Nazwa = Nazwa}
            Lista.Add(_Parametr)
        End If
        _Parametr.Wartosc_Domyslna = Wartosc_Domyslna
        _Parametr.Grupa = Grupa
    End Sub

    Public Function Znajdz(Nazwa As String) As Parametr
        Return Lista.Find(Function(p) String.Equals(p.Nazwa, Nazwa, StringComparison.OrdinalIgnoreCase))
    End Function
End Class

Public Module JK_Rejestry

    Public MyApp_Par_Dodatkowe As New MyApp_Par_Dodatkowe_Class

    ''' <summary>
    ''' The program's key in the user's registry (on Mono a folder of files under $HOME).
    ''' </summary>
    Private Function Klucz() As Microsoft.Win32.RegistryKey
        Return Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\JK\" & Application.ProductName)
    End Function

    ''' <summary>
    ''' The stored value of a setting, else its registered default, else "".
    ''' </summary>
    Public Function Rejestr_Odczytaj(Nazwa As String, Optional Pokaz_Blad As Boolean = True) As Object
        Using _Klucz = Klucz()
            Dim _Wartosc As Object = _Klucz.GetValue(Nazwa)
            If _Wartosc IsNot Nothing Then Return _Wartosc
        End Using
        Dim _Parametr = MyApp_Par_Dodatkowe.Znajdz(Nazwa)
        Return If(_Parametr Is Nothing, "", _Parametr.Wartosc_Domyslna)
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As Object, Optional Pokaz_Blad As Boolean = True)
        Using _Klucz = Klucz()
            _Klucz.SetValue(Nazwa, "" & Wartosc)
        End Using
    End Sub

    ''' <summary>
    ''' Like Rejestr_Odczytaj, and writes the value to the registry when it was not stored yet.
    ''' </summary>
    Public Function Rejestr_Odczytaj_DopiszJakNieMa(Nazwa As String) As Object
        Dim _Wartosc As Object = Rejestr_Odczytaj(Nazwa)
        Using _Klucz = Klucz()
            If _Klucz.GetValue(Nazwa) Is Nothing Then _Klucz.SetValue(Nazwa, "" & _Wartosc)
        End Using
        Return _Wartosc
    End Function

End Module
