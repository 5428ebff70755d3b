' Reads goods rows from a spreadsheet into a grid, matches them to items in the CDN goods tables,
' lets the user fill or copy attribute values across checked rows, and posts checked rows to pairs
' of warehouse documents through CDN COM objects. Data moves from Wczytaj_PLIK and
' Dekodowanie_Dokumentu into the shared container ___Pozycje_Obiekt_Wlasny_Class. The grid wrapper
' JKDGV_Towary displays that container, and Button_WykonajDzialania_Click and Button_Zapisz_Click
' read rows back from it by GUID. Form31_Load must build the grid before any handler uses
' JKDGV_Towary, and the _load flag mutes Checked_Event while saved settings are pushed into
' controls. Three helpers attach picture or PDF files to an item as binary data, first resizing or
' recompressing images when that is enabled.
Imports JK_Bibliotekax_4
Imports System.IO

''' <summary>
''' Handlers here run on the UI thread and call Application.DoEvents inside long loops, so queued
''' clicks on other buttons can run while an import, action run or save is still in progress.
''' </summary>
Public Class Form31
    Inherits JK_Bibliotekax_4.Form_Pusta
    ''' <summary>
    ''' While True, the Checked_Event handler returns at once. Form31_Load and the company change set
    ''' it around code-driven control updates.
    ''' </summary>
    Dim _load As Boolean = True

    ''' <summary>
    ''' Public and starting at 0, this is the format number that Wczytaj_PLIK passes to
    ''' Dekodowanie_Dokumentu.
    ''' </summary>
    Public _Wybrany_Format As Integer = 0

    Public GrupaID As Integer   'do towarów nowych
    Public GrupaNazwa As String
    Public Cena_Pierwotna As String
    Public Stawka_VAT As String
    Dim pT_KNT_Dostawca As New DataTable

    ''' <summary>
    ''' When True, Button_Zapisz_Click skips its own login and uses JK_OPT_Login as it already
    ''' stands. The logout at the end of that handler still runs, because it follows _PoloczonoOK,
    ''' which is then set True.
    ''' </summary>
    Public _Czy_Wiele_Towarow As Boolean
    ''' <summary>
    ''' Turns on image recompression in the three attachment helpers. Each helper sets it back to
    ''' False, and stores "0" under JK_Form_KomprsjaZdjec_, when _Licencja_WersjaNr is below 1.
    ''' </summary>
    Dim KompresujZdjecia As Boolean = False
    Dim TextBox_Przedrostek_Nazy_Pliku As String
    ''' <summary>
    ''' Late bound. Dodaj_Atrybut_Binarny reads its Format, which must be 5, and its id, and assigns
    ''' it as the DefAtrybut of the new item attribute.
    ''' </summary>
    Dim _ATR_Zdjecie As Object
    ''' <summary>
    ''' Holds the item attribute added most recently by Dodaj_Atrybut_Binarny. Because it is a
    ''' field, it still points at that attribute after the call returns.
    ''' </summary>
    Dim Atrybut1 As CDNTwrb1.TwrAtrybut
    Dim _sciezka_do_foto As String
    Dim czy_jako_Atr As String
    Dim _czy_to_PDF As Boolean
    ''' <summary>
    ''' Compressed copies are read back from _Folder_tymczasowy_foto1 &amp; "_" &amp; file name. For
    ''' example, a folder T\ and photo.jpg give T\_photo.jpg.
    ''' </summary>
    Dim _Folder_tymczasowy_foto1 As String
    ''' <summary>
    ''' Percent tolerance. In weight mode a file is recompressed only when it is larger than
    ''' NumericUpDown_WielkoscwBajtach by more than this percent. The value is also passed on to
    ''' both compression routines.
    ''' </summary>
    Dim NumericUpDown_Postep_Kompresji As Integer
    ''' <summary>
    ''' Target file size in bytes for weight mode. The threshold compared against it is this value
    ''' raised by NumericUpDown_Postep_Kompresji percent and rounded by CInt.
    ''' </summary>
    Dim NumericUpDown_WielkoscwBajtach As Integer
    ''' <summary>
    ''' NumericUpDown_Wysokosc and NumericUpDown_Szerokosc are the pixel limits for dimension mode,
    ''' tested against the bitmap's Height and Width before any resize.
    ''' </summary>
    Dim NumericUpDown_Wysokosc As Integer
    Dim NumericUpDown_Szerokosc As Integer
    ''' <summary>
    ''' Passed straight to JK_Kompresuj_Zdjecie_Do_Wymiarow. The attachment helpers do not test it
    ''' themselves.
    ''' </summary>
    Dim RadioButton_ObaWymiaryDocelowe As Boolean
    ''' <summary>
    ''' RadioButton_ObaWymiary and RadioButton_JedenWymiar choose what triggers a resize. With the
    ''' first, width and height must both exceed the limits. With the second, either one exceeding
    ''' is enough.
    ''' </summary>
    Dim RadioButton_ObaWymiary As Boolean
    ''' <summary>
    ''' RadioButton_Wymiary and RadioButton_Waga are tested independently. If both are True, the
    ''' weight pass runs after the dimension pass, measures the original file, and its path wins. If
    ''' neither is True, new_sciezka stays empty.
    ''' </summary>
    Dim RadioButton_Wymiary As Boolean
    Dim RadioButton_Waga As Boolean
    Dim RadioButton_JedenWymiar As Boolean

    ''' <summary>
    ''' Registers the form's extra parameters, each with the default shown. Form31_Load,
    ''' Dekodowanie_Dokumentu and Button_Zapisz_Click read three of them back by these exact names,
    ''' so a key renamed here must also be renamed at those reads.
    ''' </summary>
    Sub New()

        MyBase.New()
        InitializeComponent()

        MyApp_Par_Dodatkowe.AddNew("Wymagane moduły Optimy <KB;KB+;HA;HA+;KP;KH;KH+>", "KB;HA+")
        MyApp_Par_Dodatkowe.AddNew("Domyślna JM dla nowych towarów", "SZT", "Towar")
        ' Dekodowanie_Dokumentu strips spaces from this default and upper-cases it, giving
        ' "TWR_KOD=KODTOWARU". That is the only search key its Select Case handles.
        MyApp_Par_Dodatkowe.AddNew("Pola do oszukania towaru w Optimie", "Twr_Kod=KodTowaru", "Towar")
        ' Button_Zapisz_Click reads this as the number of lines per document pair. A value of 0
        ' opens a pair only on the first row, so every checked row goes into one pair.
        MyApp_Par_Dodatkowe.AddNew("Ile pozycji max w jednym dokumencie", "100")
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny z ID dostawy", "TwZ_TrSIdDost", "Ustawienia kolumn XLS")
        ' The ten column entries default to attribute codes for columns 1 to 4 and "BRAK" for
        ' columns 5 to 10. "BRAK" is the same literal that ukryjAtrybuty passes and that
        ' Button_Wczytaj_Click tests against column headers.
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 1", "LOT", "Ustawienia kolumn XLS")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 2", "TERMIN WAŻNOŚCI", "Ustawienia kolumn XLS")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 3", "WERSJA", "Ustawienia kolumn XLS")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 4", "DOSTAWA", "Ustawienia kolumn XLS")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 5", "BRAK", "Ustawienia kolumn XLS")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 6", "BRAK", "Ustawienia kolumn XLS")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 7", "BRAK", "Ustawienia kolumn XLS")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 8", "BRAK", "Ustawienia kolumn XLS")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 9", "BRAK", "Ustawienia kolumn XLS")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu kolumna 10", "BRAK", "Ustawienia kolumn XLS")

        ' Both switches are set before Ustal_Connection, so they already hold while it runs.
        _Bledy_Do_Statusu = True
        _Wymus_Pobranie_Licencji = True
        ' Ustal_Connection is asked for modules "KB;KP" and reports its result through Me.Tag. A
        ' False Tag ends the whole process with End before the form is ever shown.
        Ustal_Connection(Me, "KB;KP")
        If Me.Tag = False Then
            End
        End If

        'zmiany firmy
        AddHandler TSCB_Wielofirmowosc.SelectedIndexChanged, AddressOf TSCB_WielofirmowoscSelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Builds the form in a fixed order: the action controls in Panel1, then the grid, then
    ''' attribute column visibility, then saved option values. Each step uses objects that an
    ''' earlier step creates.
    ''' </summary>
    Private Sub Form31_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        _Czy_Wersja_Demo = _Czy_Wersja_Demo
        _Licencja_WersjaNr = _Licencja_WersjaNr
        JK_OPT_Wielofirmowosc(Me)
        ' Button_Zapisz starts disabled. Ustaw_Grid then hands it, together with
        ' Button_WykonajDzialania, to the grid wrapper's Dodaj_Control_Do_EnabledAfterCheck list.
        Button_Zapisz.Enabled = False
        ' The default JM comes from the parameter registered in the constructor. ToString turns
        ' whatever Rejestr_Odczytaj returns into text.
        Domyslna_JM = Rejestr_Odczytaj("Domyślna JM dla nowych towarów").ToString

        ' Panel1 is emptied first, so it holds only the controls the ten calls below add, in the
        ' order they add them. Button_WykonajDzialania_Click relies on that order: each action
        ' checkbox must be followed directly by its value control.
        Panel1.Controls.Clear()
        Ustaw_Dzialania(1)
        Ustaw_Dzialania(2)
        Ustaw_Dzialania(3)
        Ustaw_Dzialania(4)
        Ustaw_Dzialania(5)
        Ustaw_Dzialania(6)
        Ustaw_Dzialania(7)
        Ustaw_Dzialania(8)
        Ustaw_Dzialania(9)
        Ustaw_Dzialania(10)

        ' Ustaw_Grid runs with _load False. It must run before ukryjAtrybuty, which calls
        ' JKDGV_Towary, and JKDGV_Towary is created in Ustaw_Grid.
        _load = False

        Ustaw_Grid()
        ukryjAtrybuty()
        Pokaz_Ukryj_Kol_ATR(1)
        Pokaz_Ukryj_Kol_ATR(2)
        Pokaz_Ukryj_Kol_ATR(3)
        Pokaz_Ukryj_Kol_ATR(4)
        Pokaz_Ukryj_Kol_ATR(5)
        Pokaz_Ukryj_Kol_ATR(6)
        Pokaz_Ukryj_Kol_ATR(7)
        Pokaz_Ukryj_Kol_ATR(8)
        Pokaz_Ukryj_Kol_ATR(9)
        Pokaz_Ukryj_Kol_ATR(10)

        ' _load is True again while Ustaw_Dzialania_Pozostale and Ustaw_Dane_Opcji_Dzialan set
        ' control values, so any Checked_Event they raise returns at once. It is cleared
        ' afterwards so that user clicks take effect.
        _load = True

        Ustaw_Dzialania_Pozostale()

        Ustaw_Dane_Opcji_Dzialan()
        _load = False

        ' The status label is shown empty here, so later handlers only need to set its Text.
        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

    ''' <summary>
    ''' Hides the definition and value columns of attribute slots 1 to 20 and passes "BRAK" for
    ''' each. Pokaz_Ukryj_Kol_ATR, which Form31_Load calls right after this, covers slots 1 to 10
    ''' only.
    ''' </summary>
    Private Sub ukryjAtrybuty()
        For _ix_Col_Name As Integer = 1 To 20
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(DGV_Towary, "Atr_" & _ix_Col_Name & "_Definicja", False, , , , , "BRAK", , True)
            JKDGV_Towary.Ukryj_Kolumne("Atr_" & _ix_Col_Name & "_Definicja")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(DGV_Towary, "Atr_" & _ix_Col_Name & "_Wartosc", False, , , , , "BRAK", , True)
            JKDGV_Towary.Ukryj_Kolumne("Atr_" & _ix_Col_Name & "_Wartosc")

        Next
    End Sub

    ''' <summary>
    ''' Creates JKDGV_Towary over DGV_Towary with the row class as its data source type. The
    ''' container holds one blank row only while the wrapper's constructor runs. Right after, the
    ''' list becomes an empty array, so the grid starts with no rows.
    ''' </summary>
    Private Sub Ustaw_Grid()

        ReDim ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny(0)
        ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny(0) = New Pozycje_Obiekt_Wlasny_Class.Pozycja_Obiekt_Wlasny_Class
        ' The wrapper is given the filter buttons, TextBox2 as the filter text, Button_Odswiez,
        ' CheckBox_EditOnGrid, and a CheckBox created inside this call with Checked set to True.
        JKDGV_Towary = New JK_Bibliotekax_4.JKDGV_Class(DGV_Towary, JKDGV_Towary_Kolumny_Class, CheckBox_EditOnGrid, Button_Towary_Filtruj, _
            Button_Towary_FiltrujKasuj, TextBox2, New CheckBox With {.Name = "CheckBox_AutoSzukanie", .Checked = True}, _
           Button_Odswiez, True, Nothing, Nothing, Nothing, Nothing, Nothing, JKDGV_Class.DataSource_Type_Enum.Pozycje_Obiektu_Wlasnego, Nothing, _
            "", "", "", False, -1, Nothing, ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny)
        ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny = New Pozycje_Obiekt_Wlasny_Class.Pozycja_Obiekt_Wlasny_Class() {}

        ' Nazwa is typed as Tekst. The auto-increment and GUID columns get False in the same
        ' argument position that ukryjAtrybuty uses for the attribute columns.
        JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(DGV_Towary, "Nazwa", , , False, , , , , , , JKDGV_Class.Kolumny_Class.Kolumna_Class.SQL_DataColumn_Typ_Danych_Enum.Tekst)
        JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(DGV_Towary, "Column_ID_AutoIncrement", False)
        JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(DGV_Towary, "GUID", False)

        JKDGV_Towary.Ukryj_Menu_Tylko_Odczyt_Danych()
        JKDGV_Towary.Dodaj_Control_Do_EnabledAfterCheck(Button_Zapisz)
        JKDGV_Towary.Dodaj_Control_Do_EnabledAfterCheck(Button_WykonajDzialania)
        ' Refreshing with the empty array shows zero rows. Button_Wczytaj_Click fills the
        ' container and refreshes the grid again later.
        JKDGV_Towary.Odswiez_DGV(True, ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny)

    End Sub

    ''' <summary>
    ''' Posts checked rows as pairs of warehouse documents. Each row becomes one line on _mag_doc
    ''' and one on _mag_Zds_doc at the same price, and a pair is saved every "Ile pozycji max w
    ''' jednym dokumencie" lines. Nothing happens unless JK_Komunikacja._Czy_Wersja_Ograniczona
    ''' returns True.
    ''' </summary>
    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Dim _Tak As Boolean = JK_Komunikacja._Czy_Wersja_Ograniczona()

        If _Tak = True Then

            Dim _PoloczonoOK As Boolean

            If _Czy_Wiele_Towarow = True Then
                _PoloczonoOK = True
            Else
                ' The login asks for modules "KB;HA" and the company chosen in
                ' TSCB_Wielofirmowosc. If it fails, the handler skips straight to its end, where
                ' no logout is made.
                _PoloczonoOK = JK_CDN_Logowanie_OPT("KB;HA", TSCB_Wielofirmowosc, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False)
            End If

            Dim _Ktory As Integer = 0
            If _PoloczonoOK = True Then
                Try
                    ' The checked rows arrive as grid rows carrying GUIDs. Each row object is
                    ' looked up in the shared container by that GUID, so the grid and the
                    ' container must be in step.
                    Dim _dict_Checked As Dictionary(Of Integer, JKDGV_Class.JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class) = JKDGV_Towary.GetChecked_Dictionary
                    TSL_Status.Visible = True

                    'Sprawdzam magazyn
                    Dim _Magazyn As String = ""
                    ' All checked rows must share one warehouse, and blank warehouses are ignored.
                    ' Rows with M1, blank, M1 end with _Magazyn = M1. Rows with M1 then M2 show a
                    ' message, log out and leave before any document is built.
                    For Each _DGV_Selected In _dict_Checked
                        ___Pozycja_Obiekt_Wlasny_Class = ___Pozycje_Obiekt_Wlasny_Class.Oddaj_Pozycja_Obiekt_Wlasny_By_GUID(_DGV_Selected.Value.Column_Guid_Value)
                        If _Magazyn.Trim <> "" And ___Pozycja_Obiekt_Wlasny_Class.Magazyn.Trim <> "" And _Magazyn.Trim <> ___Pozycja_Obiekt_Wlasny_Class.Magazyn.Trim Then
                            Module_Komunikat.JK_Komunikat(1, 20, , "||Zaznaczono różne magazyny!||Przerywam generowanie dokumentów!")
                            If _PoloczonoOK = True Then
                                Wylogowanie()
                            End If
                            Exit Sub
                        ElseIf _Magazyn.Trim = "" Then
                            _Magazyn = ___Pozycja_Obiekt_Wlasny_Class.Magazyn.Trim
                        End If
                    Next

                    ' These first sessions and documents are replaced on the first loop pass,
                    ' because _il_pozycji starts at 0. They are saved only if the loop never runs.
                    Dim _mag_Session As Object = JK_OPT_Login.CreateSession
                    Dim _mag_Zds_Session As Object = JK_OPT_Login.CreateSession

                    Dim _mag As CDNHlmn.DokumentyHaMag = _mag_Session.CreateObject("CDN.DokumentyHaMag")
                    Dim _mag_Zds As CDNHlmn.DokumentyHaMag = _mag_Zds_Session.CreateObject("CDN.DokumentyHaMag")

                    Dim _mag_doc As CDNHlmn.DokumentHaMag = _mag.AddNew
                    Dim _mag_Zds_doc As CDNHlmn.DokumentHaMag = _mag_Zds.AddNew

                    Dim _il_pozycji As Integer = 0
                    ' The limit is the stored text, trimmed and converted to Integer. Text that is
                    ' not a number throws into the Catch below before any document is built.
                    Dim _ile_pozycji As Integer = Rejestr_Odczytaj("Ile pozycji max w jednym dokumencie").ToString.Trim

                    Form_Status_Opis_Ukryj_Liste()

                    ' Batching example: with a limit of 100 and 250 checked rows, pass 1 opens a
                    ' pair. Pass 101 finds _il_pozycji = 100, saves that pair and opens a new one,
                    ' and pass 201 does the same. The last 50 lines are saved after the loop,
                    ' three pairs in all.
                    For Each _DGV_Selected In _dict_Checked

                        If (_il_pozycji = _ile_pozycji Or _il_pozycji = 0) Then
                            'Zapisuje dokument RW/PW
                            If _il_pozycji > 0 Then
                                Form_Status_Dodaj_Opis("#SZapisuję dokumenty RW/PW...")
                                TSL_Status.Text = "Zapisuję dokumenty RW/PW..."
                                ' The first document's session is saved before the second's. Each
                                ' NumerPelny is read only after its own session's Save.
                                _mag_Session.Save()

                                Form_Status_Dodaj_Opis("#ZZapisano dokument: " & _mag_doc.NumerPelny)
                                TSL_Status.Text = "Zapisano dokument: " & _mag_doc.NumerPelny
                                _mag_Zds_Session.Save()


                                Form_Status_Dodaj_Opis("#ZZapisano dokument: " & _mag_Zds_doc.NumerPelny)
                                TSL_Status.Text = "Zapisano dokument: " & _mag_Zds_doc.NumerPelny

                                JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                            End If

                            'tworzenie nowego dokumentu

                            _mag_Session = JK_OPT_Login.CreateSession
                            _mag_Zds_Session = JK_OPT_Login.CreateSession

                            _mag = _mag_Session.CreateObject("CDN.DokumentyHaMag")
                            _mag_Zds = _mag_Zds_Session.CreateObject("CDN.DokumentyHaMag")

                            _mag_doc = _mag.AddNew
                            ' _mag_doc gets type 304 and _mag_Zds_doc gets type 303; each Rodzaj
                            ' here is its type number times 1000. Both documents are dated Now,
                            ' take contractor KnT_KnTID = 1, and use the single warehouse found
                            ' above as MagazynZrodlowy.
                            _mag_doc.Rodzaj = 304000
                            _mag_doc.TypDokumentu = 304
                            _mag_doc.DataDok = Now
                            _mag_doc.Podmiot = _mag_Session.CreateObject("CDN.Kontrahenci").Item("KnT_KnTID = 1")
                            ' Quotes in the warehouse symbol are doubled, so a symbol A'B gives
                            ' the filter Mag_Symbol = 'A''B'.
                            _mag_doc.MagazynZrodlowy = _mag_Session.CreateObject("CDN.Magazyny").Item("Mag_Symbol = '" & _Magazyn.Replace("'", "''") & "'")

                            _mag_Zds_doc = _mag_Zds.AddNew
                            _mag_Zds_doc.Rodzaj = 303000
                            _mag_Zds_doc.TypDokumentu = 303
                            _mag_Zds_doc.DataDok = Now
                            _mag_Zds_doc.Podmiot = _mag_Zds_Session.CreateObject("CDN.Kontrahenci").Item("KnT_KnTID = 1")
                            _mag_Zds_doc.MagazynZrodlowy = _mag_Zds_Session.CreateObject("CDN.Magazyny").Item("Mag_Symbol = '" & _Magazyn.Replace("'", "''") & "'")

                            ' Setting the count to 0 here, then adding 1 just below, makes the row
                            ' that opened the pair its first line.
                            _il_pozycji = 0
                        End If

                        _il_pozycji += 1

                        ' The licence limit is checked on each row after the counter moves.
                        ' Leaving here skips the current row but still reaches the saves after the
                        ' loop, so the lines added so far are saved.
                        If _Czy_Wersja_Ograniczona_Przekroczona(True) Then
                            Exit For
                        End If

                        ' The row is fetched again by GUID into ___Pozycja_Obiekt_Wlasny_Class.
                        ' That is a shared field, which Dekodowanie_Dokumentu also assigns.
                        ___Pozycja_Obiekt_Wlasny_Class = ___Pozycje_Obiekt_Wlasny_Class.Oddaj_Pozycja_Obiekt_Wlasny_By_GUID(_DGV_Selected.Value.Column_Guid_Value)

                        ' _Ktory counts finished rows, so the third of ten rows shows "( 3 z 10 )
                        ' Zapisuję towar: " followed by its code.
                        Form_Status_Dodaj_Opis("( " & (_Ktory + 1) & " z " & _dict_Checked.Count & " ) Zapisuję towar: " & ___Pozycja_Obiekt_Wlasny_Class.KodTowaru)
                        TSL_Status.Text = "( " & (_Ktory + 1) & " z " & _dict_Checked.Count & " ) Zapisuję towar: " & ___Pozycja_Obiekt_Wlasny_Class.KodTowaru

                        'Rozchód wewnętrzny
                        Dim _mag_rwe_dok_Pozycja As CDNHlmn.ElementHaMag = _mag_doc.Elementy.AddNew()
                        _mag_rwe_dok_Pozycja.IloscJM = ___Pozycja_Obiekt_Wlasny_Class.Ilosc
                        _mag_rwe_dok_Pozycja.TowarKod = ___Pozycja_Obiekt_Wlasny_Class.KodTowaru
                        _mag_rwe_dok_Pozycja.JM = ___Pozycja_Obiekt_Wlasny_Class.JM
                        ' CDec turns Cena_Zakupu into a Decimal. A value that cannot be converted
                        ' throws into the Catch, which ends the whole save, including the pair
                        ' still open.
                        _mag_rwe_dok_Pozycja.CenaWWD = CDec(___Pozycja_Obiekt_Wlasny_Class.Cena_Zakupu)

                        Dim _dostawa As CDNHlmn.DostawaElemClass
                        'Dodaję Dokumt dostawy (tu PW - do dokumentu RW)
                        If ___Pozycja_Obiekt_Wlasny_Class.TsD_TrSIdDost <> 0 Then
                            If _mag_rwe_dok_Pozycja.CzyMoznaDostawy <> 0 Then
                                _mag_rwe_dok_Pozycja.UstawDostawy()
                                _dostawa = _mag_rwe_dok_Pozycja.Dostawy.Item(" TsD_TrSIdDost = " & ___Pozycja_Obiekt_Wlasny_Class.TsD_TrSIdDost)
                                _dostawa.Ilosc = ___Pozycja_Obiekt_Wlasny_Class.Ilosc
                                _mag_rwe_dok_Pozycja.UsunDostawy()
                            End If
                        End If

                        'przychód wewnętrzny

                        Dim _mag_pwe_dok_Pozycja As CDNHlmn.ElementHaMag = _mag_Zds_doc.Elementy.AddNew()
                        _mag_pwe_dok_Pozycja.TowarKod = ___Pozycja_Obiekt_Wlasny_Class.KodTowaru
                        _mag_pwe_dok_Pozycja.IloscJM = ___Pozycja_Obiekt_Wlasny_Class.Ilosc
                        _mag_pwe_dok_Pozycja.JM = ___Pozycja_Obiekt_Wlasny_Class.JM
                        ' The second line copies CenaWWD from the first line, not from the row, so
                        ' both documents carry the same converted price.
                        _mag_pwe_dok_Pozycja.CenaWWD = _mag_rwe_dok_Pozycja.CenaWWD


                        ' Delivery features: for each of the ten features of the new delivery
                        ' record, its attribute definition ID is read by reflection and matched
                        ' against the row's Atr1_ID to Atr10_ID. The matching row value is then
                        ' written into that feature.
                        If _mag_pwe_dok_Pozycja.CzyMoznaDostawy <> 0 Then
                            _mag_pwe_dok_Pozycja.UstawDostawy()
                            Dim _dost As CDNHlmn.DostawaElemClass
                            _dost = _mag_pwe_dok_Pozycja.Dostawy.AddNew

                            Dim _Cecha_DeAId As Object

                            For _ix_Col_Name As Integer = 1 To 10

                                ' GetProperty returns Nothing for a missing CechaN_DeAId, and
                                ' calling GetValue on Nothing throws, which ends the whole save in
                                ' the Catch. The loop therefore needs the delivery class to expose
                                ' Cecha1 to Cecha10.
                                _Cecha_DeAId = _dost.GetType.GetProperty("Cecha" & _ix_Col_Name & "_DeAId").GetValue(_dost, Nothing)

                                ' A feature whose DeAId is 0 has no attribute bound to it and is
                                ' skipped.
                                If _Cecha_DeAId > 0 Then

                                    ' The inner loop does not stop at the first match. If two row
                                    ' slots share an ID, the feature keeps the later slot's value.
                                    For _ix_Col_Name_Atr As Integer = 1 To 10
                                        If _Cecha_DeAId = ___Pozycja_Obiekt_Wlasny_Class.GetType.GetField("Atr" & _ix_Col_Name_Atr & "_ID").GetValue(___Pozycja_Obiekt_Wlasny_Class) Then
                                            Dim _atr_War As Object = ___Pozycja_Obiekt_Wlasny_Class.GetType.GetField("Atr" & _ix_Col_Name_Atr & "_Wartosc").GetValue(___Pozycja_Obiekt_Wlasny_Class)
                                            Dim _formatATR As Object = ___Pozycja_Obiekt_Wlasny_Class.GetType.GetField("Atr" & _ix_Col_Name_Atr & "_Format").GetValue(___Pozycja_Obiekt_Wlasny_Class)

                                            ' The row's own Atr_Format decides the conversion.
                                            ' Formats 1 and 3 copy the value unchanged. Format 2
                                            ' replaces each comma with a dot, so 12,5 becomes
                                            ' 12.5. Format 4 parses a non-blank value with
                                            ' JK_Data_Parse into CechaN_WartoscD. Any other format
                                            ' writes nothing.
                                            If _formatATR = 1 Or _formatATR = 3 Then
                                                'purplebox zwykły ... 1 zwykły tekst
                                                'zwykły tekst zawsze do cechy TEKST 
                                                Select Case _ix_Col_Name
                                                    Case 1
                                                        _dost.Cecha1_Wartosc = _atr_War
                                                    Case 2
                                                        _dost.Cecha2_Wartosc = _atr_War
                                                    Case 3
                                                        _dost.Cecha3_Wartosc = _atr_War
                                                    Case 4
                                                        _dost.Cecha4_Wartosc = _atr_War
                                                    Case 5
                                                        _dost.Cecha5_Wartosc = _atr_War
                                                    Case 6
                                                        _dost.Cecha6_Wartosc = _atr_War
                                                    Case 7
                                                        _dost.Cecha7_Wartosc = _atr_War
                                                    Case 8
                                                        _dost.Cecha8_Wartosc = _atr_War
                                                    Case 9
                                                        _dost.Cecha9_Wartosc = _atr_War
                                                    Case 10
                                                        _dost.Cecha10_Wartosc = _atr_War
                                                End Select
                                            ElseIf _formatATR = 2 Then 'lista kodowana > LKO... (numeric)
                                                Select Case _ix_Col_Name
                                                    Case 1
                                                        _dost.Cecha1_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                    Case 2
                                                        _dost.Cecha2_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                    Case 3
                                                        _dost.Cecha3_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                    Case 4
                                                        _dost.Cecha4_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                    Case 5
                                                        _dost.Cecha5_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                    Case 6
                                                        _dost.Cecha6_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                    Case 7
                                                        _dost.Cecha7_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                    Case 8
                                                        _dost.Cecha8_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                    Case 9
                                                        _dost.Cecha9_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                    Case 10
                                                        _dost.Cecha10_Wartosc = _atr_War.ToString.Replace(",", ".")
                                                End Select
                                            ElseIf _formatATR = 4 Then
                                                'data .... 4 Data
                                                If ("" & _atr_War).Trim <> "" Then
                                                    _atr_War = JK_Data_Parse(_atr_War)
                                                    Select Case _ix_Col_Name
                                                        Case 1
                                                            _dost.Cecha1_WartoscD = _atr_War
                                                        Case 2
                                                            _dost.Cecha2_WartoscD = _atr_War
                                                        Case 3
                                                            _dost.Cecha3_WartoscD = _atr_War
                                                        Case 4
                                                            _dost.Cecha4_WartoscD = _atr_War
                                                        Case 5
                                                            _dost.Cecha5_WartoscD = _atr_War
                                                        Case 6
                                                            _dost.Cecha6_WartoscD = _atr_War
                                                        Case 7
                                                            _dost.Cecha7_WartoscD = _atr_War
                                                        Case 8
                                                            _dost.Cecha8_WartoscD = _atr_War
                                                        Case 9
                                                            _dost.Cecha9_WartoscD = _atr_War
                                                        Case 10
                                                            _dost.Cecha10_WartoscD = _atr_War
                                                    End Select
                                                End If
                                            End If

                                        End If


                                    Next
                                End If

                            Next
                            _mag_pwe_dok_Pozycja.UsunDostawy()
                        End If

                        ' Line attributes: each row slot whose _Cecha is 0 and whose _ID is not 0
                        ' becomes an attribute on the second document's line. Slots with a
                        ' non-zero _Cecha are never added here; only the feature loop above can
                        ' write them, and only when a delivery feature carries their ID.
                        For _ix_Col_Name As Integer = 1 To 10

                            Dim _Atr_Cecha As Object = ___Pozycja_Obiekt_Wlasny_Class.GetType.GetField("Atr" & _ix_Col_Name & "_Cecha").GetValue(___Pozycja_Obiekt_Wlasny_Class)

                            ' These comparisons are late bound on Object, so _Cecha and _ID values
                            ' of any numeric type compare with 0 as numbers.
                            If _Atr_Cecha = 0 Then
                                Dim _Atr_ID As Object = ___Pozycja_Obiekt_Wlasny_Class.GetType.GetField("Atr" & _ix_Col_Name & "_ID").GetValue(___Pozycja_Obiekt_Wlasny_Class)

                                If _Atr_ID <> 0 Then
                                    Dim _Atr_Wartosc As Object = ___Pozycja_Obiekt_Wlasny_Class.GetType.GetField("Atr" & _ix_Col_Name & "_Wartosc").GetValue(___Pozycja_Obiekt_Wlasny_Class)
                                    Dim _Atr As CDNHlmn.ElementAtrybutClass = _mag_pwe_dok_Pozycja.Atrybuty.AddNew()

                                    _Atr.DeAId = _Atr_ID

                                    ' Unlike the feature loop, this format comes from the
                                    ' attribute definition (DefAtrybut.Format) rather than the
                                    ' row's Atr_Format field, so the two can differ for the same
                                    ' attribute.
                                    Dim _format As Object = _Atr.DefAtrybut.Format


                                    ' OrElse tests format 3 only when the format is not 1.
                                    ' Concatenating with "" turns a Nothing value into an empty
                                    ' string.
                                    If _format = 1 OrElse _format = 3 Then
                                        'purplebox zwykły ... 1 zwykły tekst
                                        _Atr.Wartosc = "" & _Atr_Wartosc
                                        'zwykły tekst zawsze do cechy TEKST 

                                    ElseIf _format = 2 Then 'lista kodowana > LKO... (numeric)
                                        ' Format 2 example: "3,75" is stored as "3.75".
                                        _Atr.Wartosc = ("" & _Atr_Wartosc).Replace(",", ".")
                                    ElseIf _format = 4 Then
                                        'data .... 4 Data
                                        _Atr.Wartosc = Format("" & _Atr_Wartosc, "yyyy-MM-dd")
                                    Else
                                        'Ustawia cechy
                                        oo()
                                    End If
                                Else
                                    oo()
                                End If
                            End If
                        Next

                        ' _Ktory drives both the status text and the licence report after the Try.
                        ' _Licencja_Ile_Pozycji_DEMO is raised in step with it.
                        _Ktory += 1
                        _Licencja_Ile_Pozycji_DEMO += 1

                        ' DoEvents keeps the window painting between rows, and it also lets other
                        ' queued clicks run in the middle of the save.
                        Application.DoEvents()
                        JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

                    Next

                    Form_Status_Dodaj_Opis("#SZapisuję dokumenty RW/PW...")
                    TSL_Status.Text = "Zapisuję dokumenty RW/PW..."
                    ' The final pair holds the lines added since the last batch save. With fewer
                    ' rows than the limit, it is the only pair.
                    _mag_Session.Save()

                    Form_Status_Dodaj_Opis("#ZZapisano dokument: " & _mag_doc.NumerPelny)
                    TSL_Status.Text = "Zapisano dokument: " & _mag_doc.NumerPelny
                    _mag_Zds_Session.Save()


                    Form_Status_Dodaj_Opis("#ZZapisano dokument: " & _mag_Zds_doc.NumerPelny)
                    TSL_Status.Text = "Zapisano dokument: " & _mag_Zds_doc.NumerPelny

                    'czyszczenie globalnej sesji
                    JK_OPT_Sesja = JK_OPT_Login.CreateSession
                    JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()


                Catch ex As Exception
                    ' Any exception in the loop or the saves lands here. Pairs saved earlier stay
                    ' saved; the open pair is not saved.
                    _Bledy_Obsluga_Komunikatow_Catch("#CBłąd! ", ex, 1, 20)

                End Try

                ' The licence count is reported even when the Catch ran, covering the rows added
                ' before the error.
                If _Ktory > 0 Then
                    JK_Komunikacja_Zapisz_Zmiany_Licencja_Ile_Pozycji_DEMO(1, _Ktory)
                End If

                ' Here Odswiez_DGV gets False, while the loading paths pass True.
                If Not IsNothing(JKDGV_Towary) Then
                    JKDGV_Towary.Odswiez_DGV(False, ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny)
                End If

            End If

            ' The logout follows _PoloczonoOK, which is also True when _Czy_Wiele_Towarow skipped
            ' the login, so that path logs out too.
            If _PoloczonoOK = True Then
                Wylogowanie()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Starts an import from scratch. A new empty container replaces the old rows, and Wczytaj_PLIK
    ''' reads and decodes the file into it. Attribute metadata taken from the grid's column headers
    ''' is then copied onto every row before the grid is refreshed.
    ''' </summary>
    Private Sub Button_Wczytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj.Click
        Form_Status_Kasuj_Poprzedne_Statusy()
        ___Pozycje_Obiekt_Wlasny_Class = New Pozycje_Obiekt_Wlasny_Class

        Wczytaj_PLIK()
        ' A failed decode sets the container to Nothing; it becomes an empty list again.
        If IsNothing(___Pozycje_Obiekt_Wlasny_Class) Then ___Pozycje_Obiekt_Wlasny_Class = New Pozycje_Obiekt_Wlasny_Class

        ' Every row receives the same values. This applies to each grid column whose alias
        ' contains "Atr" and one of _ID, _Cecha, _Format, _Kod or _Nazwa, and whose header is not
        ' "BRAK". The first segment of that header is written into the row field named exactly
        ' like the alias.
        If Not IsNothing(___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny) Then
            For ___ix_Wiersz As Integer = 0 To ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny.Length - 1
                Dim ___Pozycja_Obiekt_Wlasny_Class_Wiersz = ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny(___ix_Wiersz)
                For ___ix_Kolumny As Integer = 0 To JKDGV_Towary_Kolumny_Class.Kolumny.Count - 1
                    Dim ___kolumna = JKDGV_Towary_Kolumny_Class.Kolumny(___ix_Kolumny)


                    If InStr(___kolumna.SQL_DataColumn_Alias, "Atr") > 0 _
                        And InStr(___kolumna.SQL_DataColumn_Alias, "_ID") > 0 _
                        And ___kolumna.DGV_ColumnHeaderText <> "BRAK" Then

                        ' ID, Cecha and Format go through CInt; Kod and Nazwa stay as text. A
                        ' header of "15", then a line break, then a title yields 15. A non-numeric
                        ' header makes CInt throw, and a missing field makes GetField return
                        ' Nothing, so SetValue throws; neither is caught here.
                        ___Pozycja_Obiekt_Wlasny_Class_Wiersz.GetType.GetField(___kolumna.SQL_DataColumn_Alias).SetValue(___Pozycja_Obiekt_Wlasny_Class_Wiersz, CInt(___kolumna.DGV_ColumnHeaderText.Split(vbCrLf)(0)))
                    End If

                    If InStr(___kolumna.SQL_DataColumn_Alias, "Atr") > 0 _
                        And InStr(___kolumna.SQL_DataColumn_Alias, "_Cecha") > 0 _
                        And ___kolumna.DGV_ColumnHeaderText <> "BRAK" Then

                        ___Pozycja_Obiekt_Wlasny_Class_Wiersz.GetType.GetField(___kolumna.SQL_DataColumn_Alias).SetValue(___Pozycja_Obiekt_Wlasny_Class_Wiersz, CInt(___kolumna.DGV_ColumnHeaderText.Split(vbCrLf)(0)))
                    End If


                    If InStr(___kolumna.SQL_DataColumn_Alias, "Atr") > 0 _
                        And InStr(___kolumna.SQL_DataColumn_Alias, "_Format") > 0 _
                        And ___kolumna.DGV_ColumnHeaderText <> "BRAK" Then
                        ___Pozycja_Obiekt_Wlasny_Class_Wiersz.GetType.GetField(___kolumna.SQL_DataColumn_Alias).SetValue(___Pozycja_Obiekt_Wlasny_Class_Wiersz, CInt(___kolumna.DGV_ColumnHeaderText.Split(vbCrLf)(0)))
                    End If

                    If InStr(___kolumna.SQL_DataColumn_Alias, "Atr") > 0 _
                        And InStr(___kolumna.SQL_DataColumn_Alias, "_Kod") > 0 _
                        And ___kolumna.DGV_ColumnHeaderText <> "BRAK" Then
                        ___Pozycja_Obiekt_Wlasny_Class_Wiersz.GetType.GetField(___kolumna.SQL_DataColumn_Alias).SetValue(___Pozycja_Obiekt_Wlasny_Class_Wiersz, ___kolumna.DGV_ColumnHeaderText.Split(vbCrLf)(0))
                    End If

                    If InStr(___kolumna.SQL_DataColumn_Alias, "Atr") > 0 _
                        And InStr(___kolumna.SQL_DataColumn_Alias, "_Nazwa") > 0 _
                        And ___kolumna.DGV_ColumnHeaderText <> "BRAK" Then
                        ___Pozycja_Obiekt_Wlasny_Class_Wiersz.GetType.GetField(___kolumna.SQL_DataColumn_Alias).SetValue(___Pozycja_Obiekt_Wlasny_Class_Wiersz, ___kolumna.DGV_ColumnHeaderText.Split(vbCrLf)(0))
                    End If

                    oo()
                Next
                ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny(___ix_Wiersz) = ___Pozycja_Obiekt_Wlasny_Class_Wiersz
            Next
        End If

        JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
        If Not IsNothing(JKDGV_Towary) Then
            JKDGV_Towary.Odswiez_DGV(True, ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny)
        End If

    End Sub

    ''' <summary>
    ''' Applies the actions set in Panel1 to every checked row. Ticked attribute checkboxes write
    ''' their value control's content into the row's Atr?_Wartosc field, and a ticked
    ''' JK_CheckBox_KopiujDane copies one row field into another. Each row is written back by GUID,
    ''' and the grid is refreshed once at the end.
    ''' </summary>
    Private Sub Button_WykonajDzialania_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_WykonajDzialania.Click
        ' The flag is cleared before the run. At the end the status window is closed only if
        ' nothing set Form_Status_Status_Blad to True during this run.
        Form_Status_Status_Blad = False
        TSL_Status.Visible = True
        TS_ProgressBar.Visible = True

        Form_Status_Dodaj_Opis("Rozpoczynam aktualizację towarów...")
        TSL_Status.Text = "Rozpoczynam aktualizację towarów..."
        Application.DoEvents()
        Form_Status_Opis_Ukryj_Liste()

        Dim _dict_Checked As Dictionary(Of Integer, JKDGV_Class.JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class) = JKDGV_Towary.GetChecked_Dictionary

        ' Each checked row is handled in its own Try, so a failing row is reported and the loop
        ' moves on to the next one.
        For Each _DGV_Selected In _dict_Checked
            Dim _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class As Pozycje_Obiekt_Wlasny_Class.Pozycja_Obiekt_Wlasny_Class = ___Pozycje_Obiekt_Wlasny_Class.Oddaj_Pozycja_Obiekt_Wlasny_By_GUID(_DGV_Selected.Value.Column_Guid_Value)
            Try
                Form_Status_Dodaj_Opis("Aktualizuję towar: [" & _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.KodTowaru & "] " & _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.Nazwa)
                TSL_Status.Text = "Aktualizuję towar: [" & _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.KodTowaru & "] " & _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.Nazwa


                ' Controls are visited by index because each action checkbox pairs with the
                ' control right after it, and KopiujDane with the next two. Reordering Panel1
                ' changes which value goes where, and a checkbox in the last position makes the
                ' index lookup throw.
                For _ix_cntrl As Integer = 0 To Panel1.Controls.Count - 1
                    Dim _cntrl As Control = Panel1.Controls(_ix_cntrl)

                    If TypeOf _cntrl Is JK_CheckBox Then

                        Dim _JK_CheckBox As JK_CheckBox = TryCast(_cntrl, JK_CheckBox)
                        ' The checkbox name must be JK_CheckBox_Atr_ followed by the slot number;
                        ' for example, JK_CheckBox_Atr_3 writes Atr3_Wartosc. Text box and combo
                        ' values are copied as shown, a date is stored as yyyy-MM-dd text, and any
                        ' other value control is ignored.
                        If Mid(_JK_CheckBox.Name, 1, Len("JK_CheckBox_Atr")) = "JK_CheckBox_Atr" And _JK_CheckBox.Checked = True Then

                            Dim _cntrl_danych As Control = Panel1.Controls(_ix_cntrl + 1)

                            If TypeOf _cntrl_danych Is JK_TextBox Then

                                Dim _JK_TextBox As JK_TextBox = TryCast(_cntrl_danych, JK_TextBox)

                                _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.GetType.GetField("Atr" & _cntrl.Name.Replace("JK_CheckBox_Atr_", "") & "_Wartosc").SetValue(_Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class, _JK_TextBox.Text)

                            ElseIf TypeOf _cntrl_danych Is JK_ComboBox Then
                                Dim _JK_ComboBox As JK_ComboBox = TryCast(_cntrl_danych, JK_ComboBox)

                                _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.GetType.GetField("Atr" & _cntrl.Name.Replace("JK_CheckBox_Atr_", "") & "_Wartosc").SetValue(_Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class, _JK_ComboBox.Text)

                            ElseIf TypeOf _cntrl_danych Is JK_DateTime Then
                                Dim _JK_DateTime As JK_DateTime = TryCast(_cntrl_danych, JK_DateTime)

                                _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.GetType.GetField("Atr" & _cntrl.Name.Replace("JK_CheckBox_Atr_", "") & "_Wartosc").SetValue(_Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class, Format(_JK_DateTime.Value, "yyyy-MM-dd"))

                            Else
                                oo()
                            End If

                        ElseIf _cntrl.Name = "JK_CheckBox_KopiujDane" And _JK_CheckBox.Checked = True Then

                            ' DirectCast throws if the two controls after JK_CheckBox_KopiujDane
                            ' are not combos. The per-row Catch then skips the remaining controls
                            ' and the Pozycja_Obiekt_Wlasny_Aktualizuj_By_GUID call for that row.
                            Dim _JK_ComboBox_Wartosc As JK_ComboBox = DirectCast(Panel1.Controls(_ix_cntrl + 1), JK_ComboBox)
                            Dim _JK_ComboBox_Shema As JK_ComboBox = DirectCast(Panel1.Controls(_ix_cntrl + 2), JK_ComboBox)
                            ' SelectedValue of both combos must be a public field name on the row
                            ' class. A date target is known by its field's type, so an empty one
                            ' is filled too.
                            Dim _Temp_Wartosc = _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.GetType.GetField(_JK_ComboBox_Wartosc.SelectedValue).GetValue(_Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class)
                            If TypeOf _Temp_Wartosc Is Date Then
                                _Temp_Wartosc = Format(_Temp_Wartosc, "yyyy-MM-dd")
                            ElseIf _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.GetType.GetField(_JK_ComboBox_Shema.SelectedValue).FieldType Is GetType(Date?) Then
                                ' CDate on a source value that is blank or not a date throws into
                                ' the per-row Catch.
                                _Temp_Wartosc = CDate(_Temp_Wartosc)
                            End If
                            _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class.GetType.GetField(_JK_ComboBox_Shema.SelectedValue).SetValue(_Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class, _Temp_Wartosc)
                        Else
                            oo()
                        End If

                    Else
                        oo()
                    End If
                Next

                ' Changes are written back through the container's GUID update, and the grid
                ' refresh after the loop displays them.
                ___Pozycje_Obiekt_Wlasny_Class.Pozycja_Obiekt_Wlasny_Aktualizuj_By_GUID(_DGV_Selected.Value.Column_Guid_Value, _Temp_Pozycje_Obiekt_Wlasny_Class_Pozycja_Obiekt_Wlasny_Class)
            Catch ex As Exception
                _Bledy_Obsluga_Komunikatow_Catch("#CBłąd aktualizacji towaru", ex, 1, 20)
            End Try

        Next

        If Not IsNothing(JKDGV_Towary) Then
            JKDGV_Towary.Odswiez_DGV(True, ___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny)
        End If

        Form_Status_Dodaj_Opis("Koniec Aktualizacji towarów.")
        TSL_Status.Text = "Koniec Aktualizacji towarów."
        TS_ProgressBar.Visible = False

        If Form_Status_Status_Blad = False Then
            Form_Status_Zamknij_Okno()
        End If
    End Sub

    ''' <summary>
    ''' Unticks every JK_CheckBox in Panel1, including JK_CheckBox_KopiujDane. The next action run
    ''' does nothing until boxes are ticked again.
    ''' </summary>
    Private Sub Button_Clear_Dzialania_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Clear_Dzialania.Click
        For Each _cntrl As Control In Panel1.Controls
            If TypeOf _cntrl Is JK_CheckBox Then
                Dim _JK_CheckBox As JK_CheckBox = TryCast(_cntrl, JK_CheckBox)
                _JK_CheckBox.Checked = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the SQL connection for the company picked in TSCB_Wielofirmowosc. The selected
    ''' item's value is used as the database name on the same server, with the same authentication
    ''' mode. After the new connection and command exist, the status and message tables and the
    ''' saved action options are reloaded for that company.
    ''' </summary>
    Private Sub TSCB_WielofirmowoscSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Example: server S, database D and integrated security give "Data Source=S;Initial
        ' Catalog=D;Integrated Security=True". IIf evaluates both branches, but only the chosen
        ' one enters the string.
        Dim conn_string As String = "Data Source=" & _Serwer & ";" & "Initial Catalog=" & TSCB_Wielofirmowosc.SelectedItem.value & _
            ";" & IIf(_Serwer_Integrated_Security = True, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString

        ' Errors on Close are swallowed, so the switch goes on when the old connection is already
        ' closed or broken. If Open then fails, the exception leaves this handler with the old
        ' connection closed.
        Try
            Connection_Baza.Close()
        Catch ex As Exception

        End Try

        Connection_Baza = New System.Data.SqlClient.SqlConnection(conn_string)
        Connection_Baza.Open()

        ' The shared command is recreated on the new connection with a 15-second timeout, so it no
        ' longer runs against the previous company's database.
        Tabela_WykonajPolecenie_Baza_Command = New System.Data.SqlClient.SqlCommand
        Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
        Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
        Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text

        Tabeal_STAT()
        Tabeal_Komunikaty()


        ' The previous _load value is kept and restored. A switch made during Form31_Load
        ' therefore leaves the flag as Load expects, and option values loaded here do not trigger
        ' Checked_Event actions.
        Dim _load_temp As Boolean = _load

        _load = True
        Ustaw_Dane_Opcji_Dzialan()
        _load = _load_temp
    End Sub

    ''' <summary>
    ''' Asks for a spreadsheet, hands it to JK_Module_Towary.Wczytaj_XLS, and then maps the rows in
    ''' ___Pozycje_Obiekt_Wlasny_Class with Dekodowanie_Dokumentu. Button_Zapisz is disabled and
    ''' relabelled first. Errors from reading or mapping appear in a message box and the status bar
    ''' and are not rethrown.
    ''' </summary>
    Public Sub Wczytaj_PLIK()
        Button_Zapisz.Text = "Rozpocznij import"
        Button_Zapisz.Enabled = False

        Dim TextEncoding_temp As System.Text.Encoding = System.Text.Encoding.UTF8

        Dim fileakcept As String = "Plik XML|*.xml"
        Dim DomyslnePliki As String = "*.xml"
        Dim _Wybrano_XLS As Boolean = False

        ' The Excel filters replace the XML ones set above, and "*.xlsx" becomes the preset file
        ' name.
        _Wybrano_XLS = True
        fileakcept = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        DomyslnePliki = "*.xlsx"

        pOpenFileDialog.Filter = fileakcept
        pOpenFileDialog.FileName = DomyslnePliki

        pOpenFileDialog.ShowDialog()
        Me.Refresh()
        ' The preset name doubles as the cancel test. If FileName still equals "*.xlsx" after the
        ' dialog, nothing was picked and the method returns without touching the container.
        If Not (pOpenFileDialog.FileName = DomyslnePliki) Then

            Dim file_temp As String
            TSL_Status.Visible = True
            TSL_Status.Text = "Wczytywanie danych..."
            TS_ProgressBar.Visible = True
            Application.DoEvents()

            file_temp = ""

            Try
                TSL_Status.Visible = True
                TSL_Status.Text = "Wczytywanie danych..."
                TS_ProgressBar.Visible = True
                Application.DoEvents()
                If _Wybrano_XLS = True Then
                    oo()
                    JK_Module_Towary.Wczytaj_XLS(pOpenFileDialog.FileName)
                Else
                    Dim Plik As System.IO.StreamReader = New System.IO.StreamReader(pOpenFileDialog.FileName, TextEncoding_temp)
                    file_temp = Plik.ReadToEnd
                    file_temp = file_temp.Replace("&amp;", " ")
                    Plik.Close()
                End If


                ' Decoding works on the shared container that Button_Wczytaj_Click has just
                ' replaced, not on a value returned by Wczytaj_XLS.
                Dekodowanie_Dokumentu(___Pozycje_Obiekt_Wlasny_Class, _Wybrany_Format, True)
            Catch ex As Exception
                TSL_Status.Text = "Błąd odczytu pliku. Może wybrany jest zły typ pliku?"
                TS_ProgressBar.Visible = False
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(1, 20, , "Błąd odczytu pliku XML||Może wybrany jest zły typ pliku? ||" & ex.Message)
                Button_Zapisz.Text = "Rozpocznij import"

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Matches each imported row to an item in the CDN goods tables and fills TowarID, Nazwa, JM
    ''' and the delivery document date. All goods, plus the non-buffer documents in the needed
    ''' number range, are loaded once into DataViews. Each row is then matched by changing
    ''' RowFilter, so the database is queried twice in total rather than once per row.
    ''' </summary>
    Public Sub Dekodowanie_Dokumentu(ByVal _pTowary As Pozycje_Obiekt_Wlasny_Class, ByVal _Wybrany_Format As Integer, ByVal DGV_Pozycje_Visible As Boolean)
        Dim _ixRow As Integer
        TSL_Status.Text = "Mapowanie towarów..."
        TS_ProgressBar.Visible = True
        Application.DoEvents()


        Dim Sql_Where As String = " (CDN.TwrGrupy.TwG_GIDTyp = - 16) "


        ' The rule list is the stored text with spaces removed, upper-cased and split on ";". An
        ' empty setting gives one empty entry, which falls to Case Else and adds no condition.
        Dim _Kolejnosc_Szukania As String() = ("" & Rejestr_Odczytaj("Pola do oszukania towaru w Optimie")).Replace(" ", "").Trim.ToUpper.Split(";")
        Dim _sql_Where As New Text.StringBuilder
        Dim _sql_Display As New Text.StringBuilder

        ' CDN.TwrEan and CDN.TwrJMZ are right-joined onto the goods, so an item appears once per
        ' EAN row, or once with nulls when it has none. The CASE columns return a converter of 1
        ' when the EAN unit equals the item's base unit.
        Dim Towary As DataTable = Tabela_Select("Twr_TwrID, Twr_Flaga, Twr_Stawka, Twr_Nazwa, Twr_KodDostawcy, Twr_NumerKat, Twr_Kod, Twr_TwGGIDNumer, '[' + CDN.TwrGrupy.TwG_Kod + '] ' + CDN.TwrGrupy.TwG_Nazwa as nazwa, Twr_EAN, Twr_JM, TwE_EAN, TwE_JM, case when Twr_JM = Twe_JM then 1 else CDN.TwrJMZ.TwJZ_JMPrzelicznikL end as TwJZ_JMPrzelicznikL, case when Twr_JM = Twe_JM then 1 else CDN.TwrJMZ.TwJZ_JMPrzelicznikM end as TwJZ_JMPrzelicznikM  ", _
        "CDN.TwrJMZ RIGHT OUTER JOIN CDN.TwrEan ON CDN.TwrJMZ.TwJZ_JM = CDN.TwrEan.TwE_JM AND CDN.TwrJMZ.TwJZ_TwrId = CDN.TwrEan.TwE_TwrId RIGHT OUTER JOIN CDN.Towary INNER JOIN CDN.TwrGrupy ON CDN.Towary.Twr_TwGGIDNumer = CDN.TwrGrupy.TwG_GIDNumer ON CDN.TwrEan.TwE_TwrId = CDN.Towary.Twr_TwrId" _
        , Sql_Where)

        Dim Towary_DataView As New DataView(Towary)

        Dim Min_Dokument As String = "ZZZZZZZZZZZZZZZZ"
        Dim Max_Dokument As String = ""

        For _ix As Integer = 0 To _pTowary.Pozycje_Obiekt_Wlasny.Length - 1
            ' After this loop Min_Dokument holds the smallest delivery document number and
            ' Max_Dokument the largest, compared as plain strings. For "A/2" and "A/5" they end up
            ' as "A/2" and "A/5". The filter below loads the documents between the two.
            If Min_Dokument > _pTowary.Pozycje_Obiekt_Wlasny(_ix).Dokument_Dostawy Then
                Min_Dokument = _pTowary.Pozycje_Obiekt_Wlasny(_ix).Dokument_Dostawy
            End If
            If Max_Dokument < _pTowary.Pozycje_Obiekt_Wlasny(_ix).Dokument_Dostawy Then
                Max_Dokument = _pTowary.Pozycje_Obiekt_Wlasny(_ix).Dokument_Dostawy
            End If
        Next


        ' Only documents with Trn_Bufor = 0 inside the string range are loaded. A row with no
        ' document number pulls Min_Dokument down to Nothing, which "" & turns into '', so the
        ' range then starts from the lowest number. With no rows at all, the range runs from
        ' 'ZZZZZZZZZZZZZZZZ' to '' and loads nothing.
        Dim atr_trn As DataTable = Tabela_Select("Trn_DataDok, Trn_NumerPelny", "cdn.TraNag", " Trn_Bufor = 0  and (trn_numerpelny >= '" & ("" & Min_Dokument).Replace("'", "''") & "' and trn_numerpelny <= '" & ("" & Max_Dokument).Replace("'", "''") & "' ) ")
        Dim atr_trn_DataView As New DataView(atr_trn)
        atr_trn_DataView.Sort = "Trn_NumerPelny"

        For _ix As Integer = 0 To _pTowary.Pozycje_Obiekt_Wlasny.Length - 1
            TSL_Status.Text = "Mapowanie towarów (" & _ix + 1 & " z " & _pTowary.Pozycje_Obiekt_Wlasny.Length & ")..."

            ' _ix / 20 = _ix \ 20 holds only for multiples of 20, such as 0, 20 and 40, so the UI
            ' gets a DoEvents every 20 rows. For example, 21 / 20 = 1.05 but 21 \ 20 = 1.
            If _ix / 20 = _ix \ 20 Then
                Application.DoEvents()
            End If

            ' Both builders are reused for every row and must be cleared first; otherwise the
            ' previous row's conditions would be or-ed into this one.
            _sql_Where.Clear()
            _sql_Display.Clear()

            For _ixRow = 0 To _Kolejnosc_Szukania.Length - 1

                Select Case _Kolejnosc_Szukania(_ixRow)
                    Case "TWR_KOD=KODTOWARU"
                        If (_pTowary.Pozycje_Obiekt_Wlasny(_ix).KodTowaru & "").Trim <> "" Then
                            ' Each rule adds " or (condition) ", so a code AB'1 becomes " or
                            ' (Twr_Kod = 'AB''1' ) ". A blank code adds no condition but still
                            ' adds a line to the text shown in the duplicate warning.
                            _sql_Where.Append(" or (Twr_Kod = '" & (_pTowary.Pozycje_Obiekt_Wlasny(_ix).KodTowaru & "").Trim.Replace("'", "''") & "' ) ")
                        End If

                        _sql_Display.Append(vbCrLf & "Twr_Kod = KodTowaru (" & (_pTowary.Pozycje_Obiekt_Wlasny(_ix).KodTowaru & "").Trim & ")")


                    Case Else
                        oo()
                End Select

            Next

            ' Mid from position 4 drops the leading " or", turning " or (A)  or (B)" into " (A)
            ' or (B)". When no rule added anything, the filter is empty and shows every goods row.
            ' A row with a blank code then reaches the several-items branch whenever the table
            ' holds more than one item.
            If Mid(_sql_Where.ToString, 1, 3) = " or" Then
                Towary_DataView.RowFilter = Mid(_sql_Where.ToString, 4)
            Else
                Towary_DataView.RowFilter = _sql_Where.ToString
            End If

            ' The filter is logged before the count is read, so every row's lookup is logged,
            ' including rows with no match.
            Form_Status_Dodaj_Opis_Debug("filtr odszukiwania towarów: " & _sql_Where.ToString)

            ' With no match the row keeps the values it had from the file, and its TowarID is not
            ' set.
            If Towary_DataView.Count = 0 Then

            Else
                ' The goods table is joined to CDN.TwrEan, so one item with several EAN rows shows
                ' up more than once here; items are therefore counted by Twr_TwrID. When several
                ' items match, only JM is taken from the first match. TowarID, Nazwa and
                ' Data_Dokumentu keep whatever the file gave them.
                If Towary_DataView.ToTable(True, "Twr_TwrID").Rows.Count > 1 Then
                    Dim _sb_Zdublowane_dane As New Text.StringBuilder
                    For Each _row As DataRowView In Towary_DataView
                        _sb_Zdublowane_dane.Append(_row("Twr_Kod") & ", ")
                    Next
                    ' The warning lists Twr_Kod for each matching goods row. Since there is one
                    ' row per EAN, the same code can appear several times.
                    Module_Komunikat.JK_Komunikat(2, 17, , "||" &
                        "Znalazłem więcej niż jeden pasujący towar!" & "|" &
                        "Użyję towaru odszukanego jako pierwszy!" & "|" &
                        "Sprawdź poprawność odszukania towaru!" & "||" &
                        _sql_Display.ToString & "||" &
                        "Zdublowane dane znalezione w kartotekach (kod towaru):" & "|" &
                        _sb_Zdublowane_dane.ToString, , , , , , 123, , 5
                        )

                Else

                    ___Pozycja_Obiekt_Wlasny_Class = _pTowary.Pozycje_Obiekt_Wlasny(_ix)
                    ' TowarID is set only when one item matches. The skip-existing filter shows rows
                    ' with TowarID <= 0.
                    ___Pozycja_Obiekt_Wlasny_Class.TowarID = Towary_DataView(0)("Twr_TwrID") & ""
                    'Podstawiam nazwę towaru z optimy
                    ___Pozycja_Obiekt_Wlasny_Class.Nazwa = Towary_DataView(0)("Twr_Nazwa") & ""
                    'Podstawiam JM z tabeli towarów
                    ___Pozycja_Obiekt_Wlasny_Class.JM = Towary_DataView(0)("Twr_JM") & ""

                    ' The delivery date is looked up by exact document number among the preloaded
                    ' documents. An unknown number leaves Data_Dokumentu unchanged.
                    If Not IsNothing(___Pozycja_Obiekt_Wlasny_Class.Dokument_Dostawy) Then
                        atr_trn_DataView.RowFilter = " Trn_NumerPelny = '" & ___Pozycja_Obiekt_Wlasny_Class.Dokument_Dostawy.Replace("'", "''") & "' "
                        If atr_trn_DataView.Count > 0 Then
                            ___Pozycja_Obiekt_Wlasny_Class.Data_Dokumentu = atr_trn_DataView(0)("Trn_DataDok")
                        End If
                    End If

                    _pTowary.Pozycje_Obiekt_Wlasny(_ix) = ___Pozycja_Obiekt_Wlasny_Class
                End If

                _pTowary.Pozycje_Obiekt_Wlasny(_ix).JM = Towary_DataView(0)("Twr_JM") & ""
            End If

            If _ix / 20 = _ix \ 20 Then
                My.Application.DoEvents()
            End If
        Next

        JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
        Application.DoEvents()

        TSL_Status.Text = "Podstawienie wartości razem z pliku..."
        Application.DoEvents()


    End Sub
    ''' <summary>
    ''' Fills each control in Panel1 with its value saved under the Ustawienia_XLS settings of the
    ''' company selected in TSCB_Wielofirmowosc, keyed by the control's Name. Element (0)(1) of the
    ''' returned multi-value set is the one used. Both callers set _load to True around this, so
    ''' checkbox events stay silent.
    ''' </summary>
    Private Sub Ustaw_Dane_Opcji_Dzialan()
        For Each _Control_kol_ATR_Definicja As Windows.Forms.Control In Panel1.Controls
            Dim _czytaj As String
            If TypeOf _Control_kol_ATR_Definicja Is JK_TextBox Then
                _Control_kol_ATR_Definicja.Text = JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS, _Control_kol_ATR_Definicja.Name, JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Wartosc_Wielowartosciowy)(0)(1)
            ElseIf TypeOf _Control_kol_ATR_Definicja Is JK_TextBox Then
                _Control_kol_ATR_Definicja.Text = Rejestr_Odczytaj_DopiszJakNieMa(_Control_kol_ATR_Definicja.Name)
                _Control_kol_ATR_Definicja.Text = JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS, _Control_kol_ATR_Definicja.Name, JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Wartosc_Wielowartosciowy)(0)(1)
            ElseIf TypeOf _Control_kol_ATR_Definicja Is JK_ComboBox Then
                Dim _ComboBox_Rejestr As JK_ComboBox = TryCast(_Control_kol_ATR_Definicja, JK_ComboBox)
                _czytaj = ""
                _czytaj = JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS, _Control_kol_ATR_Definicja.Name, JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Wartosc_Wielowartosciowy)(0)(1)
                ' A blank saved value selects the first entry rather than clearing the combo. Any
                ' other value is set as Text.
                If _czytaj.Trim = "" Then
                    _ComboBox_Rejestr.SelectedIndex = 0
                Else
                    _ComboBox_Rejestr.Text = _czytaj
                End If
            ElseIf TypeOf _Control_kol_ATR_Definicja Is JK_DateTime Then
                Dim _DateTime As JK_DateTime = TryCast(_Control_kol_ATR_Definicja, JK_DateTime)
                ' When nothing is stored, the date defaults to today formatted as yyyy-MM-dd.
                ' CDate then turns the stored text back into a date.
                _DateTime.Value = CDate(JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS, _Control_kol_ATR_Definicja.Name, JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Wartosc_Wielowartosciowy, , , , , Format(Now, "yyyy-MM-dd"))(0)(1))
            ElseIf TypeOf _Control_kol_ATR_Definicja Is JK_CheckBox Then

                Dim _CheckBox_Rejestr As JK_CheckBox = TryCast(_Control_kol_ATR_Definicja, JK_CheckBox)
                ' Checkboxes are stored as "0" or "1", with "0" as the default; only exactly "1"
                ' ticks the box.
                _CheckBox_Rejestr.Checked = IIf(JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci(TSCB_Wielofirmowosc.SelectedItem.value, JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS, _Control_kol_ATR_Definicja.Name, JK_CFG.JK_CFG_Parametr_Odczytaj_Wartosci_ParametrTyp_Enum.Wartosc_Wielowartosciowy, , , , , "0")(0)(1) = "1", True, False)

            Else
                oo()
                'nic
            End If
        Next
    End Sub

    ''' <summary>
    ''' Attaches one file to an item as a link with WBazie 0 and FileMode 1, reusing an existing
    ''' binary record with the same file name when one is found. Existence is decided by exceptions:
    ''' a successful lookup means the item already has the attachment, so nothing is added. The new
    ''' link is only added to the item's Zalaczniki collection; nothing here saves the session that
    ''' owns _Towar_CDNTwrb1_ITowar.
    ''' </summary>
    Private Sub Dodaj_Link_Binarny(ByRef _Towar_CDNTwrb1_ITowar As CDNTwrb1.ITowar, _
                           ByVal _sciezka_do_foto As String, ByVal _prefiks_nazwy_foto As String, ByVal _nazwa_foto As String, _
                           ByVal _TagLink As String, ByVal _TagAlt As String, ByVal _TagRel As Integer, ByVal _TagTitle As String, _
                           ByVal _czy_to_PDF As Boolean)
        Try


            Dim new_sciezka As String = ""
            Dim _DABID As Integer = 0
            Dim _rozmiarzalacznika As Integer = 0
            Try
                Try

                    Dim _Zalaczniki_Tabela_Instancja As CDNTwrb1.DaneBinarneLinkClass
                    Dim _Zalaczniki_Dane_Binarne_instancja As CDNTwrb1.DanaBinarna
                    Dim _Istnieje_Towar As Boolean = True
                    Dim _Istnieje_Zalacznik As Boolean = True
                    Try

                        ' The attachment is searched for by prefix plus name, while the file on
                        ' disk is opened by name alone. _prefiks_nazwy_foto only shapes the stored
                        ' names.
                        Dim _Zalaczniki_Dane_Binarne_Towar As Object = _Towar_CDNTwrb1_ITowar.Zalaczniki.Item("DBL_NazwaPliku = '" & (_prefiks_nazwy_foto & _nazwa_foto).Replace("'", "''") & "'")

                    Catch ex As Exception
                        _Istnieje_Towar = False
                        Try

                            ' When the item has no such attachment, a binary record with the same
                            ' prefixed file name is looked up in the item's session. If one is
                            ' found, it supplies _DABID and the size, and no new record is
                            ' created.
                            _Zalaczniki_Dane_Binarne_instancja = _Towar_CDNTwrb1_ITowar.Session.CreateObject("CDN.DaneBinarne").item("DAB_NazwaPliku = '" & (_prefiks_nazwy_foto & _nazwa_foto).Replace("'", "''") & "'")
                            _DABID = _Zalaczniki_Dane_Binarne_instancja.ID
                            _rozmiarzalacznika = _Zalaczniki_Dane_Binarne_instancja.RozmiarWartosci

                        Catch exc As Exception
                            _Istnieje_Zalacznik = False
                        End Try

                    End Try


                    If _Istnieje_Towar = True Then
                        Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia (jest już dodane): " & _sciezka_do_foto & _prefiks_nazwy_foto & _nazwa_foto)
                    Else
                        If _Istnieje_Zalacznik = False Then

                            ' File preparation, the same in all three helpers: PDFs and
                            ' uncompressed images are used from _sciezka_do_foto as they are. With
                            ' compression on, a licence below 1 turns it off and saves that
                            ' setting; otherwise the image may be resized or recompressed into the
                            ' temporary folder. Opening and closing a FileStream on the chosen
                            ' file checks that it can be opened before any record is made.
                            If _czy_to_PDF = False Then
                                If KompresujZdjecia = True And _Licencja_WersjaNr < 1 Then
                                    Form_Status_Dodaj_Opis("#C      Kompresja zdjęć jest dostępna od wersji PLUS 1. Ty posiadasz wersję STANDARD." & vbCrLf & "Wyłączam kompresję zdjęć!")
                                    JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("JK_Form_KomprsjaZdjec_", "0", , , , , , , , JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS)
                                    KompresujZdjecia = False
                                    new_sciezka = _sciezka_do_foto
                                    Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                    _Zalaczniki_Folder.Close()
                                ElseIf KompresujZdjecia = True And _Licencja_WersjaNr >= 1 Then

                                    If RadioButton_Wymiary = True Then
                                        Dim newImage_coFotka1 As System.Drawing.Image

                                        newImage_coFotka1 = New System.Drawing.Bitmap(_sciezka_do_foto & _nazwa_foto)

                                        ' The extension is everything from the last dot,
                                        ' upper-cased, so photo.Jpg and photo.JPG both qualify. A
                                        ' name without a dot makes Mid throw, which the outer
                                        ' Catch reports.
                                        Dim _format_pilku As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                        ' Example with limits 800 x 600 and an image of 1000 x
                                        ' 500. With RadioButton_ObaWymiary it is not resized,
                                        ' because 500 is not above 600. With
                                        ' RadioButton_JedenWymiar it is resized, because 1000 is
                                        ' above 800.
                                        If (((newImage_coFotka1.Width > NumericUpDown_Szerokosc And newImage_coFotka1.Height > NumericUpDown_Wysokosc And RadioButton_ObaWymiary = True) Or _
                                                ((newImage_coFotka1.Width > NumericUpDown_Szerokosc Or newImage_coFotka1.Height > NumericUpDown_Wysokosc) And RadioButton_JedenWymiar = True)) And _
                                                (_format_pilku = ".JPG" Or _format_pilku = ".PNG" Or _format_pilku = ".BMP")) Then

                                            ' Disposing the bitmap before compressing releases its
                                            ' hold on the source file.
                                            newImage_coFotka1.Dispose()

                                            JK_Kompresuj_Zdjecie_Do_Wymiarow(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto1, 0, NumericUpDown_Szerokosc, NumericUpDown_Wysokosc, RadioButton_ObaWymiaryDocelowe, NumericUpDown_Postep_Kompresji)
                                            new_sciezka = _Folder_tymczasowy_foto1 & "_"
                                            Dim _Zalaczniki_Folder As New FileStream(_Folder_tymczasowy_foto1 & "_" & _nazwa_foto, FileMode.Open)
                                            _Zalaczniki_Folder.Close()
                                            JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                                        Else
                                            Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & newImage_coFotka1.Width & " na " & newImage_coFotka1.Height)
                                            newImage_coFotka1.Dispose()
                                            new_sciezka = _sciezka_do_foto
                                            Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                            _Zalaczniki_Folder.Close()
                                        End If

                                    End If

                                    If RadioButton_Waga = True Then

                                        Dim _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                        Dim _ile_B As Integer = _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow.Length
                                        _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow.Close()
                                        _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow.Dispose()

                                        Dim _format_pilku As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                        ' Weight threshold example: a 200000-byte target with a 10
                                        ' percent tolerance gives 220000. A 250000-byte JPG is
                                        ' recompressed, while a 210000-byte one is added
                                        ' unchanged.
                                        If _ile_B > CInt(NumericUpDown_WielkoscwBajtach * (1 + NumericUpDown_Postep_Kompresji / 100)) And (_format_pilku = ".JPG" Or _format_pilku = ".PNG" Or _format_pilku = ".BMP") Then
                                            JK_Kompresuj_Zdjecie(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto1, _ile_B, NumericUpDown_WielkoscwBajtach, NumericUpDown_Postep_Kompresji)
                                            new_sciezka = _Folder_tymczasowy_foto1 & "_"
                                            Dim _Zalaczniki_Folder As New FileStream(_Folder_tymczasowy_foto1 & "_" & _nazwa_foto, FileMode.Open)
                                            _Zalaczniki_Folder.Close()
                                            JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                                        Else
                                            Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & _ile_B)
                                            new_sciezka = _sciezka_do_foto
                                            Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                            _Zalaczniki_Folder.Close()
                                        End If

                                    End If

                                Else
                                    new_sciezka = _sciezka_do_foto
                                    Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                    _Zalaczniki_Folder.Close()
                                End If
                            Else
                                new_sciezka = _sciezka_do_foto
                                Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                _Zalaczniki_Folder.Close()
                            End If

                            ' The binary record is created and saved in its own new session, so
                            ' its ID exists before the link is filled on the item.
                            Dim _Zalacznik_Sesja As Object = JK_OPT_Login.CreateSession

                            Dim _Zalaczniki_Dane_Binarne As CDNTwrb1.DanaBinarna = _Zalacznik_Sesja.CreateObject("CDN.DaneBinarne").Addnew

                            ' DodajPlik2 reads new_sciezka & _nazwa_foto, which is the compressed
                            ' copy or the original depending on the branch taken above.
                            _Zalaczniki_Dane_Binarne.DodajPlik2(new_sciezka & _nazwa_foto, CDNTwrb1.KompresjaPlikuEnum.KompresjaPlikuEnum_Welt_Enum)
                            _Zalaczniki_Dane_Binarne.MagazynDanych = 1
                            _Zalaczniki_Dane_Binarne.Nazwa = _nazwa_foto
                            _Zalaczniki_Dane_Binarne.NazwaPliku = _nazwa_foto
                            _Zalaczniki_Dane_Binarne.Sciezka = new_sciezka & _nazwa_foto
                            _rozmiarzalacznika = _Zalaczniki_Dane_Binarne.Rozmiar
                            _Zalacznik_Sesja.save()
                            _DABID = _Zalaczniki_Dane_Binarne.ID
                            oo()

                        End If

                        _Zalaczniki_Tabela_Instancja = _Towar_CDNTwrb1_ITowar.Zalaczniki.AddNew

                        _Zalaczniki_Tabela_Instancja.Sciezka = new_sciezka & _prefiks_nazwy_foto & _nazwa_foto
                        _Zalaczniki_Tabela_Instancja.LocalFileName = _prefiks_nazwy_foto & _nazwa_foto
                        _Zalaczniki_Tabela_Instancja.NazwaPliku = _prefiks_nazwy_foto & _nazwa_foto
                        _Zalaczniki_Tabela_Instancja.WBazie = 0 ' 1=wbazie/0=nie | Tworzę jako Not Nothing - bez tego blok kasuje 
                        _Zalaczniki_Tabela_Instancja.FileMode = 1 '1=Dodanie/Edycja
                        _Zalaczniki_Tabela_Instancja.Typ = 4
                        _Zalaczniki_Tabela_Instancja.DABID = _DABID
                        _Zalaczniki_Tabela_Instancja.TagLink = _TagLink
                        _Zalaczniki_Tabela_Instancja.TagAlt = _TagAlt
                        _Zalaczniki_Tabela_Instancja.TagRel = _TagRel
                        _Zalaczniki_Tabela_Instancja.TagTitle = _TagTitle
                        ' Files larger than 500000 bytes get ESklep 0 and smaller ones get 1. When
                        ' an existing record was reused, its RozmiarWartosci is the size tested.
                        _Zalaczniki_Tabela_Instancja.ESklep = IIf(_rozmiarzalacznika > 500000, 0, 1)

                        Form_Status_Dodaj_Opis("     Dodano zdjęcie: " & new_sciezka & _nazwa_foto)


                    End If
                    oo()

                Catch ex As Exception
                    Form_Status_Dodaj_Opis("#C     Towar: " & _Towar_CDNTwrb1_ITowar.Kod & " (nr.kat => " & _Towar_CDNTwrb1_ITowar.NumerKat & ") - Błąd pobierania zdjęcia! " & new_sciezka & _nazwa_foto & vbCrLf & vbCrLf & ex.Message)
                End Try

            Catch ex As Exception
                Form_Status_Dodaj_Opis("#C     Błąd dodawania danej binarnej atrybutu ! " & vbCrLf & vbCrLf & ex.Message)
            End Try

        Catch ex As Exception
            Form_Status_Dodaj_Opis("#C     Błąd dodawania atrybutu ! " & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores a file as the value of the binary item attribute _ATR_Zdjecie and also links it in
    ''' the item's Zalaczniki with WBazie 1. The attribute definition must have Format 5. An
    ''' existing binary value with the same name, for this attribute and item, is found by SQL and
    ''' skipped.
    ''' </summary>
    Private Sub Dodaj_Atrybut_Binarny(ByRef _Towar_CDNTwrb1_ITowar As CDNTwrb1.ITowar, _
                           ByVal _sciezka_do_foto As String, ByVal _prefiks_nazwy_foto As String, ByVal _nazwa_foto As String, _
                           ByVal _czy_to_PDF As Boolean)
        Try

            Dim new_sciezka As String = ""

            Dim _Zalaczniki_Dane_Binarne_Folder As DataTable
            Dim _rozmiarzalacznika As Integer
            Dim _DABID As Integer

            If _ATR_Zdjecie.Format = 5 Then

                ' The check joins DaneBinarne to TwrAtrybuty by DABID and compares the prefixed
                ' name with both DAB_NazwaPliku and DAB_Nazwa.
                _Zalaczniki_Dane_Binarne_Folder = Tabela_Select("DAB_DABID", "CDN.DaneBinarne INNER JOIN CDN.TwrAtrybuty ON CDN.DaneBinarne.DAB_DABID = CDN.TwrAtrybuty.TwA_DABID", _
                                        "TwA_DeAId = " & _ATR_Zdjecie.id & " and TwA_TwrId = " & _Towar_CDNTwrb1_ITowar.ID & " and (DAB_NazwaPliku = '" & (_prefiks_nazwy_foto & _nazwa_foto).Replace("'", "''") & "' or DAB_Nazwa = '" & (_prefiks_nazwy_foto & _nazwa_foto).Replace("'", "''") & "')")


                If _Zalaczniki_Dane_Binarne_Folder.Rows.Count > 0 Then
                    Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _prefiks_nazwy_foto & _nazwa_foto & " ; plik już dodany jako atrybut.")
                Else
                    ' The attribute is added to the item before the file is processed. It stays in
                    ' the collection even if preparing the file fails, and its DABID then stays 0.
                    Atrybut1 = _Towar_CDNTwrb1_ITowar.Atrybuty.AddNew
                    Atrybut1.DefAtrybut = _ATR_Zdjecie
                    Atrybut1.ESklep = 1

                    _rozmiarzalacznika = 0
                    _DABID = 0
                    Try
                        Try

                            If _czy_to_PDF = False Then

                                If KompresujZdjecia = True And _Licencja_WersjaNr < 1 Then
                                    Form_Status_Dodaj_Opis("#C      Kompresja zdjęć jest dostępna od wersji PLUS 1. Ty posiadasz wersję STANDARD." & vbCrLf & "Wyłączam kompresję zdjęć!")
                                    JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("JK_Form_KomprsjaZdjec_", "0", , , , , , , , JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS)
                                    KompresujZdjecia = False
                                    new_sciezka = _sciezka_do_foto
                                    Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                    _Zalaczniki_Folder.Close()

                                ElseIf KompresujZdjecia = True And _Licencja_WersjaNr >= 1 Then

                                    If RadioButton_Wymiary = True Then
                                        Dim newImage_coFotka1 As System.Drawing.Image

                                        newImage_coFotka1 = New System.Drawing.Bitmap(_sciezka_do_foto & _nazwa_foto)

                                        Dim _format_pilku As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                        If (((newImage_coFotka1.Width > NumericUpDown_Szerokosc And newImage_coFotka1.Height > NumericUpDown_Wysokosc And RadioButton_ObaWymiary = True) Or _
                                                ((newImage_coFotka1.Width > NumericUpDown_Szerokosc Or newImage_coFotka1.Height > NumericUpDown_Wysokosc) And RadioButton_JedenWymiar = True)) And _
                                                (_format_pilku = ".JPG" Or _format_pilku = ".PNG" Or _format_pilku = ".BMP")) Then

                                            JK_Kompresuj_Zdjecie_Do_Wymiarow(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto1, 0, NumericUpDown_Szerokosc, NumericUpDown_Wysokosc, RadioButton_ObaWymiaryDocelowe, NumericUpDown_Postep_Kompresji)
                                            newImage_coFotka1.Dispose()
                                            new_sciezka = _Folder_tymczasowy_foto1 & "_"
                                            Dim _Zalaczniki_Folder As New FileStream(_Folder_tymczasowy_foto1 & "_" & _nazwa_foto, FileMode.Open)
                                            _Zalaczniki_Folder.Close()
                                            JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

                                        Else
                                            Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & newImage_coFotka1.Width & " na " & newImage_coFotka1.Height)
                                            newImage_coFotka1.Dispose()
                                            new_sciezka = _sciezka_do_foto
                                            Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                            _Zalaczniki_Folder.Close()
                                        End If
                                    End If

                                    If RadioButton_Waga = True Then

                                        Dim _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                        Dim _ile_B As Integer = _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow.Length
                                        _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow.Close()
                                        _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow.Dispose()

                                        Dim _format_pilku As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                        If _ile_B > CInt(NumericUpDown_WielkoscwBajtach * (1 + NumericUpDown_Postep_Kompresji / 100)) And (_format_pilku = ".JPG" Or _format_pilku = ".PNG" Or _format_pilku = ".BMP") Then
                                            JK_Kompresuj_Zdjecie(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto1, _ile_B, NumericUpDown_WielkoscwBajtach, NumericUpDown_Postep_Kompresji)
                                            new_sciezka = _Folder_tymczasowy_foto1 & "_"
                                            Dim _Zalaczniki_Folder As New FileStream(_Folder_tymczasowy_foto1 & "_" & _nazwa_foto, FileMode.Open)
                                            _Zalaczniki_Folder.Close()
                                            JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                                        Else
                                            Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & _ile_B)
                                            new_sciezka = _sciezka_do_foto
                                            Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                            _Zalaczniki_Folder.Close()
                                        End If

                                    End If
                                Else
                                    new_sciezka = _sciezka_do_foto
                                    Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                    _Zalaczniki_Folder.Close()
                                End If

                            Else
                                new_sciezka = _sciezka_do_foto
                                Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                _Zalaczniki_Folder.Close()
                            End If

                            Dim _Zalacznik_Sesja As Object = JK_OPT_Login.CreateSession

                            Dim _Zalaczniki_Dane_Binarne As CDNTwrb1.DanaBinarna = _Zalacznik_Sesja.CreateObject("CDN.DaneBinarne").Addnew

                            _Zalaczniki_Dane_Binarne.DodajPlik2(new_sciezka & _nazwa_foto, CDNTwrb1.KompresjaPlikuEnum.KompresjaPlikuEnum_Welt_Enum)
                            _Zalaczniki_Dane_Binarne.MagazynDanych = 1
                            _Zalaczniki_Dane_Binarne.Nazwa = _nazwa_foto
                            _Zalaczniki_Dane_Binarne.NazwaPliku = _nazwa_foto
                            _Zalaczniki_Dane_Binarne.Sciezka = new_sciezka & _prefiks_nazwy_foto & _nazwa_foto

                            _rozmiarzalacznika = _Zalaczniki_Dane_Binarne.Rozmiar
                            _Zalacznik_Sesja.save()
                            _DABID = _Zalaczniki_Dane_Binarne.ID
                            oo()
                            ' DABID is set here and again after the Try blocks. An error after the
                            ' record was saved therefore still leaves the attribute pointing at
                            ' that record.
                            Atrybut1.DABID = _DABID

                            Dim Atrybut_Zdjecie_Binarny_Link As CDNTwrb1.DaneBinarneLinkClass = _Towar_CDNTwrb1_ITowar.Zalaczniki.AddNew()

                            ' FileMode 2 and WBazie 1 differ from the link made by
                            ' Dodaj_Link_Binarny, which uses 1 and 0.
                            Atrybut_Zdjecie_Binarny_Link.FileMode = 2
                            Atrybut_Zdjecie_Binarny_Link.TwrID = _Towar_CDNTwrb1_ITowar.ID
                            Atrybut_Zdjecie_Binarny_Link.NazwaPliku = _prefiks_nazwy_foto & _nazwa_foto
                            Atrybut_Zdjecie_Binarny_Link.LocalFileName = _prefiks_nazwy_foto & _nazwa_foto
                            Atrybut_Zdjecie_Binarny_Link.Sciezka = new_sciezka & _prefiks_nazwy_foto & _nazwa_foto
                            Atrybut_Zdjecie_Binarny_Link.Typ = 4
                            Atrybut_Zdjecie_Binarny_Link.WBazie = 1
                            Atrybut_Zdjecie_Binarny_Link.DABID = _DABID
                            Atrybut_Zdjecie_Binarny_Link.ESklep = IIf(_rozmiarzalacznika > 500000, 0, 1)
                            Form_Status_Dodaj_Opis("     Dodano zdjęcie: " & new_sciezka & _prefiks_nazwy_foto & _nazwa_foto)


                        Catch ex As Exception
                            Form_Status_Dodaj_Opis("#C     Towar: " & _Towar_CDNTwrb1_ITowar.Kod & " (nr.kat => " & _Towar_CDNTwrb1_ITowar.NumerKat & ") - Błąd pobierania zdjęcia! " & new_sciezka & _nazwa_foto & vbCrLf & vbCrLf & ex.Message)
                        End Try
                    Catch ex As Exception
                        Form_Status_Dodaj_Opis("#C     Błąd dodawania danej binarnej atrybutu ! " & vbCrLf & vbCrLf & ex.Message)
                    End Try
                    Atrybut1.DABID = _DABID
                End If
            Else
                Form_Status_Dodaj_Opis("#C     Zły format atrybutu ! ")
            End If

        Catch ex As Exception
            Form_Status_Dodaj_Opis("#C     Błąd dodawania atrybutu ! " & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a file as an item attachment held in the database (WBazie 1), through a new binary
    ''' record. Unlike Dodaj_Link_Binarny, it decides whether the file exists with one SQL query on
    ''' CDN.DaneBinarneLinki for this item and prefixed file name. It never reuses a binary record
    ''' found by name.
    ''' </summary>
    Private Sub Dodaj_Zalacznik_Binarny(ByRef _Towar_CDNTwrb1_ITowar As CDNTwrb1.ITowar, _
                           ByVal _sciezka_do_foto As String, ByVal _prefiks_nazwy_foto As String, ByVal _nazwa_foto As String, _
                           ByVal _czy_to_PDF As Boolean)
        Try

            Dim new_sciezka As String = ""

            Dim _Zalaczniki_Dane_Binarne_Folder As DataTable = Tabela_Select("DBL_DBLID", _
                                    "CDN.DaneBinarneLinki", _
                                     "DBL_TwrID = " & _Towar_CDNTwrb1_ITowar.ID & " and (DBL_NazwaPliku = '" & (_prefiks_nazwy_foto & _nazwa_foto).Replace("'", "''") & "' )")

            If _Zalaczniki_Dane_Binarne_Folder.Rows.Count > 0 Then
                Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _prefiks_nazwy_foto & _nazwa_foto & " ; plik już dodany.")
            Else

                Dim _rozmiarzalacznika As Integer = 0
                Dim _DABID As Integer = 0
                Try
                    Try


                        ' File preparation follows the same branches and thresholds as in
                        ' Dodaj_Link_Binarny.
                        If _czy_to_PDF = False Then
                            If KompresujZdjecia = True And _Licencja_WersjaNr < 1 Then
                                Form_Status_Dodaj_Opis("#C      Kompresja zdjęć jest dostępna od wersji PLUS 1. Ty posiadasz wersję STANDARD." & vbCrLf & "Wyłączam kompresję zdjęć!")
                                JK_CFG.JK_CFG_Parametr_Zapisz_Wartosc("JK_Form_KomprsjaZdjec_", "0", , , , , , , , JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS)
                                KompresujZdjecia = False
                                new_sciezka = _sciezka_do_foto
                                Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                _Zalaczniki_Folder.Close()

                            ElseIf KompresujZdjecia = True And _Licencja_WersjaNr >= 1 Then

                                If RadioButton_Wymiary = True Then
                                    Dim newImage_coFotka1 As System.Drawing.Image

                                    newImage_coFotka1 = New System.Drawing.Bitmap(_sciezka_do_foto & _nazwa_foto)

                                    Dim _format_pilku As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                    If (((newImage_coFotka1.Width > NumericUpDown_Szerokosc And newImage_coFotka1.Height > NumericUpDown_Wysokosc And RadioButton_ObaWymiary = True) Or _
                                            ((newImage_coFotka1.Width > NumericUpDown_Szerokosc Or newImage_coFotka1.Height > NumericUpDown_Wysokosc) And RadioButton_JedenWymiar = True)) And _
                                            (_format_pilku = ".JPG" Or _format_pilku = ".PNG" Or _format_pilku = ".BMP")) Then

                                        JK_Kompresuj_Zdjecie_Do_Wymiarow(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto1, 0, NumericUpDown_Szerokosc, NumericUpDown_Wysokosc, RadioButton_ObaWymiaryDocelowe, NumericUpDown_Postep_Kompresji)
                                        newImage_coFotka1.Dispose()
                                        new_sciezka = _Folder_tymczasowy_foto1 & "_"
                                        Dim _Zalaczniki_Folder As New FileStream(_Folder_tymczasowy_foto1 & "_" & _nazwa_foto, FileMode.Open)
                                        _Zalaczniki_Folder.Close()
                                        JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

                                    Else
                                        Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & newImage_coFotka1.Width & " na " & newImage_coFotka1.Height)
                                        newImage_coFotka1.Dispose()
                                        new_sciezka = _sciezka_do_foto
                                        Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                        _Zalaczniki_Folder.Close()
                                    End If
                                End If

                                If RadioButton_Waga = True Then

                                    Dim _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                    Dim _ile_B As Integer = _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow.Length
                                    _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow.Close()
                                    _Zalaczniki_Folder_Sprawdz_Rozmiar_Plikow.Dispose()

                                    Dim _format_pilku As String = Mid(_nazwa_foto, InStrRev(_nazwa_foto, ".")).ToUpper

                                    If _ile_B > CInt(NumericUpDown_WielkoscwBajtach * (1 + NumericUpDown_Postep_Kompresji / 100)) And (_format_pilku = ".JPG" Or _format_pilku = ".PNG" Or _format_pilku = ".BMP") Then
                                        JK_Kompresuj_Zdjecie(_sciezka_do_foto, _nazwa_foto, _Folder_tymczasowy_foto1, _ile_B, NumericUpDown_WielkoscwBajtach, NumericUpDown_Postep_Kompresji)
                                        new_sciezka = _Folder_tymczasowy_foto1 & "_"
                                        Dim _Zalaczniki_Folder As New FileStream(_Folder_tymczasowy_foto1 & "_" & _nazwa_foto, FileMode.Open)
                                        _Zalaczniki_Folder.Close()
                                        JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                                    Else
                                        Form_Status_Dodaj_Opis("#P     Pomijam plik zdjęcia " & _sciezka_do_foto & _nazwa_foto & " wielkość pliku:" & _ile_B)
                                        new_sciezka = _sciezka_do_foto
                                        Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                        _Zalaczniki_Folder.Close()
                                    End If

                                End If

                            Else
                                new_sciezka = _sciezka_do_foto
                                Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                                _Zalaczniki_Folder.Close()
                            End If

                        Else
                            new_sciezka = _sciezka_do_foto
                            Dim _Zalaczniki_Folder As New FileStream(_sciezka_do_foto & _nazwa_foto, FileMode.Open)
                            _Zalaczniki_Folder.Close()
                        End If

                        ' The binary record is saved in a fresh session first, so its ID exists
                        ' when the link on the item is filled.
                        Dim _Zalacznik_Sesja As Object = JK_OPT_Login.CreateSession

                        Dim _Zalaczniki_Dane_Binarne As CDNTwrb1.DanaBinarna = _Zalacznik_Sesja.CreateObject("CDN.DaneBinarne").Addnew

                        _Zalaczniki_Dane_Binarne.DodajPlik2(new_sciezka & _nazwa_foto, CDNTwrb1.KompresjaPlikuEnum.KompresjaPlikuEnum_Welt_Enum)
                        _Zalaczniki_Dane_Binarne.MagazynDanych = 1
                        _Zalaczniki_Dane_Binarne.Nazwa = _nazwa_foto
                        _Zalaczniki_Dane_Binarne.NazwaPliku = _nazwa_foto
                        _Zalaczniki_Dane_Binarne.Sciezka = new_sciezka & _prefiks_nazwy_foto & _nazwa_foto
                        _rozmiarzalacznika = _Zalaczniki_Dane_Binarne.Rozmiar
                        _Zalacznik_Sesja.save()
                        _DABID = _Zalaczniki_Dane_Binarne.ID
                        oo()


                        Dim Zalacznik_Binarny_Link As CDNTwrb1.DaneBinarneLinkClass = _Towar_CDNTwrb1_ITowar.Zalaczniki.AddNew()

                        Zalacznik_Binarny_Link.FileMode = 2
                        Zalacznik_Binarny_Link.TwrID = _Towar_CDNTwrb1_ITowar.ID
                        Zalacznik_Binarny_Link.NazwaPliku = _prefiks_nazwy_foto & _nazwa_foto
                        Zalacznik_Binarny_Link.LocalFileName = _prefiks_nazwy_foto & _nazwa_foto
                        Zalacznik_Binarny_Link.Sciezka = new_sciezka & _prefiks_nazwy_foto & _nazwa_foto
                        Zalacznik_Binarny_Link.Typ = 4
                        Zalacznik_Binarny_Link.WBazie = 1
                        Zalacznik_Binarny_Link.DABID = _DABID
                        ' ESklep follows the same 500000-byte rule as in the other two helpers.
                        Zalacznik_Binarny_Link.ESklep = IIf(_rozmiarzalacznika > 500000, 0, 1)

                        Form_Status_Dodaj_Opis("     Dodano zdjęcie: " & new_sciezka & _prefiks_nazwy_foto & _nazwa_foto)

                    Catch ex As Exception
                        Form_Status_Dodaj_Opis("#C     Towar: " & _Towar_CDNTwrb1_ITowar.Kod & " (nr.kat => " & _Towar_CDNTwrb1_ITowar.NumerKat & ") - Błąd pobierania zdjęcia! " & new_sciezka & _prefiks_nazwy_foto & _nazwa_foto & vbCrLf & vbCrLf & ex.Message)
                    End Try
                Catch ex As Exception
                    Form_Status_Dodaj_Opis("#C     Błąd dodawania danej binarnej atrybutu ! " & vbCrLf & vbCrLf & ex.Message)
                End Try

            End If

        Catch ex As Exception
            Form_Status_Dodaj_Opis("#C     Błąd dodawania atrybutu ! " & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ticking the box limits the grid to rows that Dekodowanie_Dokumentu did not match to a single
    ''' item. Unticking removes the filter.
    ''' </summary>
    Private Sub JK_CheckBox_Pomijaj_W_Optimie_Checked_Event(ByVal e As System.EventArgs) Handles JK_CheckBox_Pomijaj_W_Optimie.Checked_Event
        If _load Then Exit Sub
        ' Nothing happens while JKDGV_Towary is Nothing, which is the case before Ustaw_Grid has
        ' run.
        If Not IsNothing(JKDGV_Towary) Then
            If JK_CheckBox_Pomijaj_W_Optimie.Checked = True Then
                JKDGV_Towary.DataSource_Where = " TowarID <= 0 "
            Else
                JKDGV_Towary.DataSource_Where = ""
            End If

            JKDGV_Towary.Odswiez_DGV(False, Nothing)
        End If
    End Sub

    Private Sub Button_Wczytaj_Z_Optimy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj_Z_Optimy.Click

    End Sub

End Class
