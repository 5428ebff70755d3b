' Opening a delivery sheet and the grid: the sheet lands in the grid, matched to the ERP's goods.
<Collection("Program")>
Public Class ArkuszTests

    ''' <summary>
    ''' Clicks "Otwórz plik" and picks the file in the dialog (Nothing cancels it).
    ''' </summary>
    Public Shared Sub Otworz_Plik(Plik As String)
        ' Clearing the collected messages first means Komunikaty(0) in the tests refers to a
        ' message from this click and not from an earlier load.
        Komunikaty.Clear()
        ' The path must be set before the click below, because the click opens the dialog that
        ' picks it; a file name is resolved inside the test data directory.
        Plik_Do_Wybrania = If(Plik Is Nothing, Nothing, Katalog_Danych(Plik))
        Form31.Button_Wczytaj.PerformClick()
    End Sub

    <Fact>
    Public Sub Arkusz_Dostawy_Trafia_Do_Listy_Dopasowany_Do_Towarow()
        Na_Watku_UI(
            Sub()
                Otworz_Plik("dostawa.xlsx")
                Assert.Empty(Komunikaty)
                ' The sheet has five data rows and the grid has five rows, so rows for the same
                ' goods code are not merged.
                Assert.Equal(5, Form31.DGV_Towary.Rows.Count)
                Dim _W = Wiersze()
                ' TOW1 and TOW2 each appear twice and stay in sheet order, so every sheet row
                ' becomes its own position.
                Assert.Equal({"TOW1", "TOW2", "TOW3", "TOW1", "TOW2"}, _W.Select(Function(w) w.KodTowaru))
                ' The quantities 1.5 and 12.5 come through unchanged, so quantities are read as
                ' fractions and not rounded.
                Assert.Equal({2, 1.5, 12.5, 1, 3}, _W.Select(Function(w) w.Ilosc))
                Assert.Equal(45.5, _W(0).Cena_Zakupu)
                Assert.Equal(1, _W(0).TowarID)
                Assert.Equal("Kawa ziarnista 1 kg", _W(0).Nazwa)
                Assert.Equal("kg", _W(1).JM)
                ' The first and third rows carry different document dates, so the date is read for
                ' each row rather than once per sheet.
                Assert.Equal(#11/2/2026#, _W(0).Data_Dokumentu.Value)
                Assert.Equal(#11/20/2026#, _W(2).Data_Dokumentu.Value)
                Assert.Equal(1, _W(0).TsD_TrSIdDost)
                Assert.Equal({"L-001", "A", "1"}, {_W(0).Atr1_Wartosc, _W(0).Atr3_Wartosc, _W(0).Atr4_Wartosc})
                ' Atr2 is compared through CDate because it is stored as text that must parse as a
                ' date.
                Assert.Equal(#1/31/2027#, CDate(_W(0).Atr2_Wartosc))
                ' The attribute fields come from the column headers.
                Assert.Equal({1, 2, 3, 4}, {_W(0).Atr1_ID, _W(0).Atr2_ID, _W(0).Atr3_ID, _W(0).Atr4_ID})
                ' The formats do not follow the ID order (Atr2 has format 4 and Atr4 has format
                ' 2), so each format belongs to its attribute and not to its column position.
                Assert.Equal({1, 4, 3, 2}, {_W(0).Atr1_Format, _W(0).Atr2_Format, _W(0).Atr3_Format, _W(0).Atr4_Format})
                ' The Cecha flag is set for each attribute: the first two are Tak and the third is
                ' Nie.
                Assert.Equal({_Tak_Nie.Tak, _Tak_Nie.Tak, _Tak_Nie.Nie}, {_W(1).Atr1_Cecha, _W(1).Atr2_Cecha, _W(1).Atr3_Cecha})
                ' These values are checked on the last row to show that rows after the first also
                ' get the attribute's code and name.
                Assert.Equal({"LOT", "TERMIN WAŻNOŚCI"}, {_W(4).Atr1_Kod, _W(4).Atr2_Nazwa})
                ' A fifth attribute with no matching header keeps ID 0.
                Assert.Equal(0, _W(0).Atr5_ID)
            End Sub)
    End Sub

    <Fact>
    Public Sub Blad_Arkusza_Daje_Komunikat_I_Pusta_Liste()
        Na_Watku_UI(
            Sub()
                Otworz_Plik("zla_ilosc.xlsx")
                ' A quantity that fails to decode rejects the whole sheet, leaving the list and
                ' the grid empty instead of partly loaded.
                Assert.Contains("Błąd dekodowania danych pliku XLS", Komunikaty(0))
                Assert.Empty(Wiersze())
                Assert.Equal(0, Form31.DGV_Towary.Rows.Count)

                Otworz_Plik("bez_arkusza.xlsx")
                ' A file without the expected sheet also gives an empty list rather than reading
                ' some other sheet.
                Assert.Contains("Nie znaleziono arkusza 'Arkusz2'", Komunikaty(0))
                Assert.Empty(Wiersze())

                ' Cancelling gives no message and loads nothing.
                Otworz_Plik(Nothing)
                Assert.Empty(Komunikaty)
                Assert.Empty(Wiersze())
                ' Looking up a row in the empty list finds none and leaves it empty.
                Assert.Null(___Pozycje_Obiekt_Wlasny_Class.Oddaj_Pozycja_Obiekt_Wlasny_By_GUID(Guid.NewGuid))
                Assert.Equal(-1, ___Pozycje_Obiekt_Wlasny_Class.Pozycja_Obiekt_Wlasny_Oddaj_By_GUID_ret_Index(Guid.NewGuid))
                Assert.Equal(0, ___Pozycje_Obiekt_Wlasny_Class.Lenght)
            End Sub)
    End Sub

    <Fact>
    Public Sub Naglowek_Z_Kropka_Trafia_Do_Atrybutu()
        Na_Watku_UI(
            Sub()
                ' Column 5 is mapped to an attribute code that contains a dot, and the Finally
                ' block restores the setting so later tests in the shared collection never inherit
                ' it, even if loading throws.
                Rejestr_Zapisz("Kod atrybutu kolumna 5", "NR.SERII")
                Try
                    Otworz_Plik("kropka.xlsx")
                Finally
                    Rejestr_Zapisz("Kod atrybutu kolumna 5", "BRAK")
                End Try
                ' This is checked after the setting is restored, so the row keeps what it read at
                ' load time.
                Assert.Equal("S-77", Wiersze()(0).Atr5_Wartosc)
                Assert.Equal(5, Wiersze()(0).Atr5_ID)
            End Sub)
    End Sub

    <Fact>
    Public Sub Towar_O_Dwoch_EAN_Jest_Jednym_Towarem()
        Na_Watku_UI(
            Sub()
                ' The goods on the second row have two EANs, yet matching gives one TowarID and
                ' one unit rather than a duplicate or an error.
                Otworz_Plik("dubel.xlsx")
                Assert.Empty(Komunikaty)
                Dim _Mleko = Wiersze()(1)
                Assert.Equal(4, _Mleko.TowarID)
                Assert.Equal("szt", _Mleko.JM)
                Assert.Equal(1, Wiersze()(0).TowarID)
            End Sub)
    End Sub

    <Fact>
    Public Sub Siatka_Zaznacza_Filtruje_I_Zachowuje_Zaznaczenia()
        Na_Watku_UI(
            Sub()
                Otworz_Plik("dostawa.xlsx")
                ' Save stays disabled until some row is ticked.
                Assert.False(Form31.Button_Zapisz.Enabled)
                ' Index -1 clicks the column header, which ticks all five rows.
                Kliknij("Column_CheckBox", -1)
                Assert.Equal(5, JKDGV_Towary.GetChecked_Dictionary.Count)
                Assert.True(Form31.Button_Zapisz.Enabled And Form31.Button_WykonajDzialania.Enabled)
                ' The lowercase filter still finds TOW3, so the filter ignores case; while
                ' filtered, the checked set holds only the visible row.
                Form31.TextBox2.Text = "tow3"
                Assert.Equal(1, Form31.DGV_Towary.Rows.Count)
                Assert.Equal(Wiersze()(2).GUID, JKDGV_Towary.GetChecked_Dictionary.Values.Single.Column_Guid_Value)
                ' Clearing the filter brings all five rows back.
                Form31.Button_Towary_FiltrujKasuj.PerformClick()
                Assert.Equal(5, Form31.DGV_Towary.Rows.Count)
                Kliknij("Column_CheckBox", 0)
                ' After row 0 is unticked and the grid is refreshed, the other four ticks are
                ' still there; they are compared by GUID.
                Form31.Button_Odswiez.PerformClick()
                Assert.Equal(Wiersze().Skip(1).Select(Function(w) w.GUID), JKDGV_Towary.GetChecked_Dictionary.Values.Select(Function(v) v.Column_Guid_Value))
                ' Two header clicks leave nothing ticked, and the action button turns off once the
                ' selection is empty.
                Kliknij("Column_CheckBox", -1)
                Kliknij("Column_CheckBox", -1)
                Assert.Empty(JKDGV_Towary.GetChecked_Dictionary)
                Assert.False(Form31.Button_WykonajDzialania.Enabled)
                ' An edited cell lands in the row object.
                Form31.DGV_Towary.Rows(1).Cells("Atr1_Wartosc").Value = "L-XYZ"
                Assert.Equal("L-XYZ", Wiersze()(1).Atr1_Wartosc)
            End Sub)
    End Sub

End Class
