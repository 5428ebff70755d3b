' Stand-in for the maker's library JK_Bibliotekax_4 (not to be had): the connection at start, the
' licence (demo only, since the licence server's stand-in always refuses), the company list and the
' login to the ERP.

Public Module JK_Globalne

    Public _Bledy_Do_Statusu As Boolean = False
    Public _Wymus_Pobranie_Licencji As Boolean = False
    Public _Czy_Wersja_Demo As Boolean = True
    Public _Licencja_WersjaNr As Integer = 0
    ''' <summary>
    ''' Demo positions used so far, kept in the configuration database across starts.
    ''' </summary>
    Public _Licencja_Ile_Pozycji_DEMO As Integer = 0
    Public _Serwer As String
    Public _Serwer_User As String
    Public _Serwer_Haslo As String
    Public _Serwer_Integrated_Security As Boolean
    Public JK_OPT_Login As CDNBase.LoginClass
    Public JK_OPT_Sesja As CDNBase.SessionClass

    ''' <summary>
    ''' Connects to the ERP's configuration database and asks for the licence. Form.Tag is True on
    ''' a working connection; otherwise the user is told why and it is False.
    ''' </summary>
    Public Sub Ustal_Connection(Form As Form, Moduly As String)
        MyApp_Par_Dodatkowe.AddNew("Serwer SQL", "127.0.0.1,1433", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Serwer SQL użytkownik", "sa", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Serwer SQL hasło", "", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Serwer SQL logowanie Windows (1/0)", "0", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Baza konfiguracyjna Optimy", "KNF_Konfiguracja", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Operator Optimy", "ADMIN", "Połączenie")
        MyApp_Par_Dodatkowe.AddNew("Hasło operatora Optimy", "", "Połączenie")
        _Serwer = Rejestr_Odczytaj("Serwer SQL")
        _Serwer_User = Rejestr_Odczytaj("Serwer SQL użytkownik")
        _Serwer_Haslo = Rejestr_Odczytaj("Serwer SQL hasło")
        _Serwer_Integrated_Security = (Rejestr_Odczytaj("Serwer SQL logowanie Windows (1/0)") = "1")
        Try
            Connection_Konfiguracja.Close()
            Connection_Konfiguracja = New SqlClient.SqlConnection(Polaczenie_Do_Bazy(Rejestr_Odczytaj("Baza konfiguracyjna Optimy")))
            Connection_Konfiguracja.Open()
            _Czy_Wersja_Demo = Not Pobierz_Licencje(Moduly)
            _Licencja_Ile_Pozycji_DEMO = Licencja_Odczytaj_Ile_Pozycji_DEMO()
            Form.Tag = True
        Catch ex As Exception
            JK_Komunikat(JK_Ikona_Tlo, JK_Ikona, "Brak połączenia z serwerem SQL", "Nie mogę połączyć się z serwerem " & _Serwer & "||" & ex.Message & "||Program zostanie zamknięty.")
            Form.Tag = False
        End Try
    End Sub

    ''' <summary>
    ''' Stand-in for the licence server: it always refuses, so the program runs as a demo.
    ''' </summary>
    Private Function Pobierz_Licencje(Moduly As String) As Boolean
        _Licencja_WersjaNr = 0
        Return False
    End Function

    ''' <summary>
    ''' Fills the toolbar's company list from the configuration database and selects the first
    ''' company, which raises SelectedIndexChanged.
    ''' </summary>
    Public Sub JK_OPT_Wielofirmowosc(Form As Form_Pusta)
        Form.TSCB_Wielofirmowosc.Items.Clear()
        For Each _Wiersz As DataRow In Tabela_Zapytanie(Connection_Konfiguracja, "SELECT Baz_Nazwa, Baz_NazwaBazy FROM cdn.Bazy ORDER BY Baz_BazId").Rows
            Form.TSCB_Wielofirmowosc.Items.Add(New Firma_Class With {.Nazwa = "" & _Wiersz(0), .value = "" & _Wiersz(1)})
        Next
        If Form.TSCB_Wielofirmowosc.Items.Count > 0 Then Form.TSCB_Wielofirmowosc.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' A company of the list: shows its name; value is its database.
    ''' </summary>
    Public Class Firma_Class
        Public Nazwa As String
        Public value As String
        Public Overrides Function ToString() As String
            Return Nazwa
        End Function
    End Class

    ''' <summary>
    ''' Logs into the ERP for the company selected in Combo as the configured operator and sets
    ''' Login (the program passes JK_OPT_Login) and JK_OPT_Sesja.
    ''' </summary>
    Public Function JK_CDN_Logowanie_OPT(Moduly As String, Combo As ToolStripComboBox, Aplikacja As CDNBase.ApplicationClass, ByRef Login As CDNBase.LoginClass,
                                         Optional p5 As Boolean = False, Optional p6 As Object = Nothing, Optional p7 As Boolean = False) As Boolean
        Try
            Login = Aplikacja.Login(Rejestr_Odczytaj("Operator Optimy"), Rejestr_Odczytaj("Hasło operatora Optimy"), Combo.SelectedItem.ToString, Polaczenie_Do_Bazy(Combo.SelectedItem.value))
            JK_OPT_Sesja = Login.CreateSession
            Return True
        Catch ex As Exception
            JK_Komunikat(JK_Ikona_Tlo, JK_Ikona, "Błąd logowania do Optimy", ex.Message)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie()
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
    End Sub

End Module

Public Module JK_Komunikacja

    ''' <summary>
    ''' Positions a demo may write, in all.
    ''' </summary>
    Public Const Licencja_Limit_Pozycji_DEMO As Integer = 20

    ''' <summary>
    ''' True while generation is allowed: a licence, or a demo with positions left.
    ''' </summary>
    Public Function _Czy_Wersja_Ograniczona() As Boolean
        Return Not _Czy_Wersja_Ograniczona_Przekroczona(True)
    End Function

    ''' <summary>
    ''' True, with a message when Pokaz, once a demo has used up its positions.
    ''' </summary>
    Public Function _Czy_Wersja_Ograniczona_Przekroczona(Pokaz As Boolean) As Boolean
        If Not _Czy_Wersja_Demo OrElse _Licencja_Ile_Pozycji_DEMO < Licencja_Limit_Pozycji_DEMO Then Return False
        If Pokaz Then JK_Komunikat(JK_Ikona_Tlo, JK_Ikona, "Wersja demonstracyjna", "Wykorzystano limit " & Licencja_Limit_Pozycji_DEMO & " pozycji wersji demonstracyjnej.||Skontaktuj się z dostawcą programu.")
        Return True
    End Function

    ''' <summary>
    ''' Adds Ile positions to the demo's count kept in the configuration database.
    ''' </summary>
    Public Sub JK_Komunikacja_Zapisz_Zmiany_Licencja_Ile_Pozycji_DEMO(p As Integer, Ile As Integer)
        _Licencja_Ile_Pozycji_DEMO = Licencja_Odczytaj_Ile_Pozycji_DEMO() + Ile
        JK_CFG_Parametr_Zapisz_Wartosc("Licencja_Ile_Pozycji_DEMO " & Application.ProductName, _Licencja_Ile_Pozycji_DEMO, "*")
    End Sub

    Friend Function Licencja_Odczytaj_Ile_Pozycji_DEMO() As Integer
        Return CInt("0" & JK_CFG_Parametr_Odczytaj_Wartosci("*", 0, "Licencja_Ile_Pozycji_DEMO " & Application.ProductName)(0)(1))
    End Function

End Module
