' The action panel on the ticked rows, clearing it, and its values kept per company.
<Collection("Program")>
Public Class DzialaniaTests

    Private Shared Function Panel(Nazwa As String) As Control
        ' The ControlCollection string indexer returns Nothing for an unknown name, so a misspelt
        ' name fails only at the cast or the member access that follows.
        Return Form31.Panel1.Controls(Nazwa)
    End Function

    ''' <summary>
    ''' Loads the example sheet and ticks the given rows.
    ''' </summary>
    Private Shared Sub Wczytaj_I_Zaznacz(ParamArray Numery() As Integer)
        ArkuszTests.Otworz_Plik("dostawa.xlsx")
        For Each _Numer In Numery
            Kliknij("Column_CheckBox", _Numer)
        Next
        ' Unticking the panel after loading means each test starts with no action selected,
        ' whatever values earlier tests left in it.
        Form31.Button_Clear_Dzialania.PerformClick()
    End Sub

    <Fact>
    Public Sub Wykonaj_Dzialania_Zapisuje_Wartosci_I_Kopiuje_Kolumne_Na_Zaznaczonych()
        Na_Watku_UI(
            Sub()
                Wczytaj_I_Zaznacz(0, 1)
                CType(Panel("JK_CheckBox_Atr_1"), JK_CheckBox).Checked = True
                Panel("JK_Atr_Wartosc_1").Text = "NOWY"
                CType(Panel("JK_CheckBox_Atr_2"), JK_CheckBox).Checked = True
                CType(Panel("JK_Atr_Wartosc_2"), JK_DateTime).Value = #5/6/2028#
                CType(Panel("JK_CheckBox_Atr_3"), JK_CheckBox).Checked = True
                Panel("JK_Atr_Wartosc_3").Text = "C"
                ' Atr4 gets a value but its box is not ticked, so this value is not written; the
                ' column copy fills Atr4 instead.
                Panel("JK_Atr_Wartosc_4").Text = "nie do zapisu"
                CType(Panel("JK_CheckBox_KopiujDane"), JK_CheckBox).Checked = True
                Panel("JK_KopiujDane_Z").Text = "Kod towaru"
                ' "DOSTAWA Wartość" resolves to the Atr4 column, which is why Atr4 ends up holding
                ' the goods code.
                Panel("JK_KopiujDane_Do").Text = "DOSTAWA Wartość"
                Form31.Button_WykonajDzialania.PerformClick()

                Dim _W = Wiersze()
                ' The date is written into the row as yyyy-MM-dd text.
                Assert.Equal({"NOWY", "2028-05-06", "C", "TOW1"}, {_W(0).Atr1_Wartosc, _W(0).Atr2_Wartosc, _W(0).Atr3_Wartosc, _W(0).Atr4_Wartosc})
                Assert.Equal({"NOWY", "2028-05-06", "C", "TOW2"}, {_W(1).Atr1_Wartosc, _W(1).Atr2_Wartosc, _W(1).Atr3_Wartosc, _W(1).Atr4_Wartosc})
                ' Row 2 was not ticked, so it keeps the values it loaded.
                Assert.Equal({"L-003", "A", ""}, {_W(2).Atr1_Wartosc, _W(2).Atr3_Wartosc, _W(2).Atr4_Wartosc})
                ' The grid shows the new value as well as the row object.
                Assert.Equal("NOWY", Form31.DGV_Towary.Rows(1).Cells("Atr1_Wartosc").Value)
                Assert.False(Form_Status_Status_Blad)

                ' wyczyść działania unticks the panel and leaves its values.
                Form31.Button_Clear_Dzialania.PerformClick()
                ' The panel's tick boxes are all cleared, while its text values stay.
                Assert.All(Form31.Panel1.Controls.OfType(Of JK_CheckBox), Sub(c) Assert.False(c.Checked))
                Assert.Equal({"NOWY", "C"}, {Panel("JK_Atr_Wartosc_1").Text, Panel("JK_Atr_Wartosc_3").Text})
                ' With nothing ticked in the panel, running the actions changes no row, and Atr4
                ' does not pick up the value "nie do zapisu".
                Form31.Button_WykonajDzialania.PerformClick()
                Assert.Equal("TOW1", Wiersze()(0).Atr4_Wartosc)
            End Sub)
    End Sub

    <Fact>
    Public Sub Kopiowanie_Do_Pustej_I_Do_Daty_A_Bledny_Wiersz_Nie_Zatrzymuje_Innych()
        Na_Watku_UI(
            Sub()
                Wczytaj_I_Zaznacz(2, 3, 4)
                CType(Panel("JK_CheckBox_KopiujDane"), JK_CheckBox).Checked = True
                ' Into an empty text column (the last row has no LOT), a date as yyyy-MM-dd.
                Panel("JK_KopiujDane_Z").Text = "Data dokumentu"
                Panel("JK_KopiujDane_Do").Text = "LOT Wartość"
                Form31.Button_WykonajDzialania.PerformClick()
                ' Each ticked row copies its own document date, including the last row, whose LOT
                ' was empty.
                Assert.Equal({"2026-11-20", "2026-11-02", "2026-11-02"}, Wiersze().Skip(2).Select(Function(w) w.Atr1_Wartosc))

                ' Text into the date column: a row whose text is no date fails alone.
                Wiersze()(3).Atr4_Wartosc = "2027-04-05"
                Wiersze()(4).Atr4_Wartosc = "2027-06-07"
                Panel("JK_KopiujDane_Z").Text = "DOSTAWA Wartość"
                Panel("JK_KopiujDane_Do").Text = "Data dokumentu"
                Form31.Button_WykonajDzialania.PerformClick()
                Assert.True(Form_Status_Status_Blad)
                Assert.Equal({#11/20/2026#, #4/5/2027#, #6/7/2027#}, Wiersze().Skip(2).Select(Function(w) w.Data_Dokumentu.Value))

                ' Into a column the sheet never filled: the second item matched no good.
                ArkuszTests.Otworz_Plik("nieznany.xlsx")
                ' Row 1 is the item that matched no goods, so its Nazwa was never filled and
                ' receives the copied code.
                Kliknij("Column_CheckBox", 1)
                CType(Panel("JK_CheckBox_KopiujDane"), JK_CheckBox).Checked = True
                Panel("JK_KopiujDane_Z").Text = "Kod towaru"
                Panel("JK_KopiujDane_Do").Text = "Nazwa"
                Form31.Button_WykonajDzialania.PerformClick()
                Assert.Equal("NIEMA", Wiersze()(1).Nazwa)
            End Sub)
    End Sub

    <Fact>
    Public Sub Wartosci_Panelu_Wracaja_Dla_Swojej_Firmy_I_Po_Starcie()
        Na_Watku_UI(
            Sub()
                Panel("JK_Atr_Wartosc_1").Text = "PARTIA-7"
                ' The value is stored when the control is left, and the registry keeps the date as
                ' yyyy-MM-dd text.
                Opusc(Panel("JK_Atr_Wartosc_1"))
                CType(Panel("JK_Atr_Wartosc_2"), JK_DateTime).Value = #3/4/2029#
                Opusc(Panel("JK_Atr_Wartosc_2"))
                CType(Panel("JK_CheckBox_Atr_3"), JK_CheckBox).Checked = True
                Opusc(Panel("JK_CheckBox_Atr_3"))
                Assert.Equal("2029-03-04", Rejestr_Odczytaj("JK_Atr_Wartosc_2"))

                ' The second company has its own values and its own goods.
                Form31.TSCB_Wielofirmowosc.SelectedIndex = 1
                Assert.Equal("", Panel("JK_Atr_Wartosc_1").Text)
                Assert.False(CType(Panel("JK_CheckBox_Atr_3"), JK_CheckBox).Checked)
                ArkuszTests.Otworz_Plik("dostawa.xlsx")
                Assert.Equal("Śruba M6 (druga firma)", Wiersze()(0).Nazwa)

                ' Switching back restores the first company's stored values.
                Form31.TSCB_Wielofirmowosc.SelectedIndex = 0
                Assert.Equal("PARTIA-7", Panel("JK_Atr_Wartosc_1").Text)
                ' The next start.
                Form31.Close()
                ' Setting the default instance to Nothing makes Show build a new form, which has
                ' to read the values back from the registry.
                Form31 = Nothing
                Form31.Show()
                Assert.Equal("PARTIA-7", Panel("JK_Atr_Wartosc_1").Text)
                Assert.Equal(#3/4/2029#, CType(Panel("JK_Atr_Wartosc_2"), JK_DateTime).Value.Date)
                Assert.True(CType(Panel("JK_CheckBox_Atr_3"), JK_CheckBox).Checked)
                ' Unticking and leaving the box stores the cleared tick, so later tests start with
                ' it off.
                CType(Panel("JK_CheckBox_Atr_3"), JK_CheckBox).Checked = False
                Opusc(Panel("JK_CheckBox_Atr_3"))
            End Sub)
    End Sub

End Class
