' Stand-in for the maker's library JK_Bibliotekax_4 (not to be had): parameters stored per company,
' type and name in the configuration database (table JK_CFG_Parametry of the seed).

Public Module JK_CFG

    Public Enum JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum
        Wartosc = 0
        Wartosc_Wielowartosciowy = 1
    End Enum

    Public Sub JK_CFG_Parametr_Zapisz_Wartosc(Nazwa As String, Wartosc As String, Optional Firma As String = "",
                                             Optional p4 As Object = Nothing, Optional p5 As Object = Nothing, Optional p6 As Object = Nothing,
                                             Optional p7 As Object = Nothing, Optional p8 As Object = Nothing, Optional p9 As Object = Nothing,
                                             Optional Typ As JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ = 0)
        Dim _Parametry() As Object = {"@Firma", "" & Firma, "@Typ", CInt(Typ), "@Nazwa", Nazwa, "@Wartosc", "" & Wartosc}
        Dim _Zmienione As DataTable = Tabela_Zapytanie(Connection_Konfiguracja,
            "UPDATE JK_CFG_Parametry SET Wartosc = @Wartosc WHERE Firma = @Firma AND Typ = @Typ AND Nazwa = @Nazwa RETURNING Nazwa", _Parametry)
        If _Zmienione.Rows.Count = 0 Then
            Tabela_Zapytanie(Connection_Konfiguracja, "INSERT INTO JK_CFG_Parametry (Firma, Typ, Nazwa, Wartosc) VALUES (@Firma, @Typ, @Nazwa, @Wartosc)", _Parametry)
        End If
    End Sub

    ''' <summary>
    ''' Rows of {name, value}; with nothing stored, one row holding the default.
    ''' </summary>
    Public Function JK_CFG_Parametr_Odczytaj_Wartosci(Firma As String, Typ As JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ, Nazwa As String,
                                                      Optional ParametrTyp As JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum = 0,
                                                      Optional p5 As Object = Nothing, Optional p6 As Object = Nothing, Optional p7 As Object = Nothing,
                                                      Optional p8 As Object = Nothing, Optional Domyslna As String = "") As List(Of String())
        Dim _Tabela As DataTable = Tabela_Zapytanie(Connection_Konfiguracja,
            "SELECT Nazwa, Wartosc FROM JK_CFG_Parametry WHERE Firma = @Firma AND Typ = @Typ AND Nazwa = @Nazwa",
            "@Firma", "" & Firma, "@Typ", CInt(Typ), "@Nazwa", Nazwa)
        Dim _Wiersze As New List(Of String())
        For Each _Wiersz As DataRow In _Tabela.Rows
            _Wiersze.Add({"" & _Wiersz(0), "" & _Wiersz(1)})
        Next
        If _Wiersze.Count = 0 Then _Wiersze.Add({Nazwa, "" & Domyslna})
        Return _Wiersze
    End Function

End Module
