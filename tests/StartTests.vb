' The start: the window opens on the first company with the action panel and the grid's columns; the
' settings window changes what the next start shows.
<Collection("Program")>
Public Class StartTests

    <Fact>
    Public Sub Okno_Otwiera_Pierwsza_Firme_Z_Panelem_Dzialan_I_Kolumnami()
        ' Na_Watku_UI runs this on the shared STA thread and rethrows any assertion failure here,
        ' wrapped with its full text.
        Na_Watku_UI(
            Sub()
                Assert.Equal({"Firma Demo", "Druga Firma"}, Form31.TSCB_Wielofirmowosc.Items.Cast(Of Object).Select(Function(f) f.ToString))
                Assert.Equal(0, Form31.TSCB_Wielofirmowosc.SelectedIndex)
                ' Check boxes are identified by their caption and every other control by its name,
                ' so the expected list fixes both the labels and the order of the controls in
                ' Panel1.
                Dim _Panel = Form31.Panel1.Controls.Cast(Of Control).Select(Function(c) c.GetType.Name & ":" & If(TypeOf c Is JK_CheckBox, c.Text, c.Name)).ToArray
                Assert.Equal({"JK_CheckBox:Atrybut: LOT", "JK_TextBox:JK_Atr_Wartosc_1",
                              "JK_CheckBox:Atrybut: TERMIN WAŻNOŚCI", "JK_DateTime:JK_Atr_Wartosc_2",
                              "JK_CheckBox:Atrybut: WERSJA", "JK_ComboBox:JK_Atr_Wartosc_3",
                              "JK_CheckBox:Atrybut: DOSTAWA", "JK_TextBox:JK_Atr_Wartosc_4",
                              "JK_CheckBox:Kopiuj dane między kolumnami: z / do", "JK_ComboBox:JK_KopiujDane_Z", "JK_ComboBox:JK_KopiujDane_Do"}, _Panel)
                Dim _Wersje = CType(Form31.Panel1.Controls("JK_Atr_Wartosc_3"), ComboBox)
                Assert.Equal({"A", "B", "C"}, _Wersje.Items.Cast(Of DataRowView).Select(Function(r) r("DAE_Wartosc").ToString))
                ' Hidden columns and columns with empty headers are dropped, and header line
                ' breaks become spaces so two-line headers compare as one string.
                Dim _Kolumny = Form31.DGV_Towary.Columns.Cast(Of DataGridViewColumn).Where(Function(k) k.Visible).
                    OrderBy(Function(k) k.DisplayIndex).Select(Function(k) k.HeaderText.Replace(vbCrLf, " ").Replace(vbLf, " ")).Where(Function(t) t <> "").ToArray
                Assert.Equal({"Dokument dostawy", "Magazyn", "Kod towaru", "Ilość", "JM", "Cena zakupu",
                              "LOT Wartość", "TERMIN WAŻNOŚCI Wartość", "WERSJA Wartość", "DOSTAWA Wartość"}, _Kolumny)
                Assert.Equal(0, Form31.DGV_Towary.Rows.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub Zmiana_Ustawienia_W_Oknie_Opcji_Pokazuje_Atrybut_Przy_Nastepnym_Starcie()
        Na_Watku_UI(
            Sub()
                ' This must be set before the click, because the timer in Odpowiedz_Oknom calls it
                ' once the settings window is visible and then clears it.
                Ustawienia_Zmien = Sub(Okno)
                                       ' First throws if no row carries this name, which fails the
                                       ' test.
                                       Dim _Wiersz = Okno.DGV_Opcje.Rows.Cast(Of DataGridViewRow).First(Function(w) w.Cells("Nazwa").Value = "Kod atrybutu kolumna 5")
                                       _Wiersz.Cells("Wartosc").Value = "NR.SERII"
                                       Okno.Button_Zapisz.PerformClick()
                                   End Sub
                Form31._Form_Opcje.PerformClick()
                Assert.Equal("NR.SERII", Rejestr_Odczytaj("Kod atrybutu kolumna 5"))
                ' The next start: the default instance is made anew.
                Form31.Close()
                ' Clearing the default instance makes the next access build a new form, so the
                ' panel is created again from the saved setting.
                Form31 = Nothing
                Form31.Show()
                Assert.Equal("Atrybut: NR.SERII", Form31.Panel1.Controls("JK_CheckBox_Atr_5").Text)
                ' The setting is put back and a fresh window opened, so later tests in the shared
                ' collection do not see NR.SERII.
                Rejestr_Zapisz("Kod atrybutu kolumna 5", "BRAK")
                Form31.Close()
                Form31 = Nothing
                Form31.Show()
            End Sub)
    End Sub

End Class
