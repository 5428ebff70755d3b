' Generating documents: RW/PW pairs for the ticked rows through the ERP's stand-in, within the demo licence.
<Collection("Program")>
Public Class DokumentyTests

    ''' <summary>
    ''' Reads the first column of the first row and converts it implicitly to Integer; a query that
    ''' returns no rows fails on Rows(0).
    ''' </summary>
    Private Shared Function Liczba(Sql As String) As Integer
        Return Tabela_Zapytanie(Connection_Baza, Sql).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Loads a sheet, ticks every row, sets the batch size and the demo positions used, and clicks
    ''' "Generuj dokumenty".
    ''' </summary>
    Private Shared Sub Generuj(Plik As String, Ile_W_Dokumencie As Integer, Uzyte_Pozycje_DEMO As Integer)
        ArkuszTests.Otworz_Plik(Plik)
        Kliknij("Column_CheckBox", -1)
        Rejestr_Zapisz("Ile pozycji max w jednym dokumencie", Ile_W_Dokumencie)
        JK_Komunikacja_Zapisz_Zmiany_Licencja_Ile_Pozycji_DEMO(1, 0)
        ' Passes the difference between the wanted count and the current field, so the counter is
        ' set to the wanted count whatever earlier tests left: wanting 19 while the field holds 5
        ' passes 14.
        JK_Komunikacja_Zapisz_Zmiany_Licencja_Ile_Pozycji_DEMO(1, Uzyte_Pozycje_DEMO - _Licencja_Ile_Pozycji_DEMO)
        ' Clearing old status lines lets the test scan the status list for this run's entries
        ' only.
        Form_Status_Kasuj_Poprzedne_Statusy()
        Komunikaty.Clear()
        Form31.Button_Zapisz.PerformClick()
    End Sub

    <Fact>
    Public Sub Generuj_Dokumenty_Zapisuje_Pary_RW_PW_W_Paczkach()
        Na_Watku_UI(
            Sub()
                ' The highest document ID before the run separates new documents from old ones;
                ' coalesce gives 0 when the table is empty.
                Dim _Ostatni As Integer = Liczba("SELECT coalesce(max(Trn_TrNID), 0) FROM cdn.TraNag")
                ' Delivery 1 stock before the run, used to check how much the RW draws from it.
                Dim _Dostawa_1 As Integer = Liczba("SELECT TsD_Ilosc FROM cdn.Dostawy WHERE TsD_TrSIdDost = 1")
                ' A batch size of 2 over five rows gives batches of 2, 2 and 1, each saved as an
                ' RW and a PW, so six headers are expected.
                Generuj("dostawa.xlsx", 2, 0)
                Dim _Dokumenty = Tabela_Zapytanie(Connection_Baza, "SELECT Trn_TrNID, Trn_Typ, Trn_NumerPelny, Trn_MagZrdId, Trn_PodmiotID, Trn_DataDok FROM cdn.TraNag WHERE Trn_TrNID > @Id ORDER BY Trn_TrNID", "@Id", _Ostatni)
                Assert.Equal(6, _Dokumenty.Rows.Count)
                Assert.All(_Dokumenty.Rows.Cast(Of DataRow), Sub(d)
                                                                  Assert.Equal({1, 1, Today}, {d("Trn_MagZrdId"), d("Trn_PodmiotID"), d("Trn_DataDok")})
                                                                  ' Type 304 must be numbered RW and any other type
                                                                  ' PW, in the form prefix/number/current year.
                                                                  Assert.Matches("^" & If(d("Trn_Typ") = 304, "RW", "PW") & "/\d+/" & Today.Year & "$", d("Trn_NumerPelny"))
                                                              End Sub)
                Dim _Numery As List(Of String) = _Dokumenty.Rows.Cast(Of DataRow).Select(Function(d) "Zapisano dokument: " & CStr(d("Trn_NumerPelny"))).ToList
                Dim _Status As New List(Of String)
                For Each _Linia As String In CType(Application.OpenForms("Form_Status").Controls("Lista"), ListBox).Items
                    ' Status lines begin with a two-character marker ("#Z" here); Substring(2)
                    ' removes it so the lines can be compared with the expected texts.
                    If _Linia.StartsWith("#ZZapisano") Then _Status.Add(_Linia.Substring(2))
                Next
                Assert.Equal(_Numery, _Status)
                ' The status bar shows the last saved document.
                Assert.Equal(_Numery(5), Form31.TSL_Status.Text)
                ' Five positions were generated from a count of 0, so the counter is now 5.
                Assert.Equal(5, _Licencja_Ile_Pozycji_DEMO)

                ' Pairs of 2, 2 and 1 elements, with code, quantity, unit and price.
                Dim _Elementy = Tabela_Zapytanie(Connection_Baza, "SELECT TrE_TrNId, TrE_TwrKod, TrE_Ilosc, TrE_JM, TrE_Cena FROM cdn.TraElem WHERE TrE_TrNId > @Id ORDER BY TrE_TrEID", "@Id", _Ostatni)
                ' Grouping the elements by header gives 2, 2, 2, 2, 1, 1: each RW and its PW carry
                ' the same rows of a batch.
                Assert.Equal({2, 2, 2, 2, 1, 1}, _Elementy.Rows.Cast(Of DataRow).GroupBy(Function(e) e("TrE_TrNId")).Select(Function(g) g.Count))
                ' The price renders as "45,5", so this assertion depends on a culture that uses a
                ' decimal comma.
                Assert.Equal({"TOW1", "2", "szt", "45,5"}, {_Elementy.Rows(0)("TrE_TwrKod"), CDbl(_Elementy.Rows(0)("TrE_Ilosc")).ToString, _Elementy.Rows(0)("TrE_JM"), CDbl(_Elementy.Rows(0)("TrE_Cena")).ToString})

                ' The RW takes each row's delivery; the PW's new delivery carries the features.
                Assert.Equal(5, Liczba("SELECT count(*) FROM cdn.TraSElem JOIN cdn.TraElem ON TrS_TrEId = TrE_TrEID WHERE TrE_TrNId > " & _Ostatni))
                ' Sheet rows 0 and 3 are TOW1 with quantities 2 and 1, and both draw on delivery
                ' 1, so its stock drops by 3.
                Assert.Equal(_Dostawa_1 - 2 - 1, Liczba("SELECT TsD_Ilosc FROM cdn.Dostawy WHERE TsD_TrSIdDost = 1"))
                ' Rows(1) is the first PW, which holds the first batch of sheet rows 0 and 1.
                Dim _Cechy = Tabela_Zapytanie(Connection_Baza, "SELECT TDC_DeAId, TDC_Wartosc FROM cdn.DostawyCechy JOIN cdn.Dostawy ON TDC_TrSIdDost = TsD_TrSIdDost WHERE TsD_TrNId = @Pw ORDER BY TDC_TDCId", "@Pw", _Dokumenty.Rows(1)("Trn_TrNID"))
                ' The delivery features hold attributes 1 and 2, with the date as yyyy-MM-dd text;
                ' attributes 3 and 4 are stored on the elements instead.
                Assert.Equal({"1:L-001", "2:2027-01-31", "1:L-002", "2:2027-03-31"}, _Cechy.Rows.Cast(Of DataRow).Select(Function(c) c(0) & ":" & c(1)))
                Dim _Atrybuty = Tabela_Zapytanie(Connection_Baza, "SELECT TEA_DeAId, TEA_Wartosc FROM cdn.TraElemAtr JOIN cdn.TraElem ON TEA_TrEId = TrE_TrEID WHERE TrE_TrNId = @Pw ORDER BY TEA_TEAId", "@Pw", _Dokumenty.Rows(1)("Trn_TrNID"))
                Assert.Equal({"3:A", "4:1", "3:B", "4:2"}, _Atrybuty.Rows.Cast(Of DataRow).Select(Function(c) c(0) & ":" & c(1)))
                Assert.Null(JK_OPT_Login)
            End Sub)
    End Sub

    <Fact>
    Public Sub Rozne_Magazyny_Lub_Nieznany_Towar_Nie_Zapisuja_Niczego()
        Na_Watku_UI(
            Sub()
                Dim _Przed As Integer = Liczba("SELECT count(*) FROM cdn.TraNag")
                Generuj("dwa_magazyny.xlsx", 100, 0)
                ' Rows from different warehouses stop the run with a single message before
                ' anything is saved.
                Assert.Contains("Zaznaczono różne magazyny!", Komunikaty.Single)
                Generuj("nieznany.xlsx", 100, 0)
                Dim _Status = CType(Application.OpenForms("Form_Status").Controls("Lista"), ListBox).Items.Cast(Of String)
                ' An unknown goods code ends as an error line marked "#C" in the status list and
                ' names the code.
                Assert.Contains(_Status, Function(l) l.StartsWith("#CBłąd! ") And l.Contains("NIEMA"))
                ' Neither failed run added a header.
                Assert.Equal(_Przed, Liczba("SELECT count(*) FROM cdn.TraNag"))
                Assert.Null(JK_OPT_Login)

                ' A blank warehouse differs from none: one pair in the filled one.
                Dim _Ostatni As Integer = Liczba("SELECT max(Trn_TrNID) FROM cdn.TraNag")
                ' A blank warehouse cell is not counted as a different warehouse: both documents
                ' of the pair go to warehouse 1.
                Generuj("pusty_magazyn.xlsx", 100, 0)
                Assert.Empty(Komunikaty)
                Dim _Magazyny = Tabela_Zapytanie(Connection_Baza, "SELECT Trn_MagZrdId FROM cdn.TraNag WHERE Trn_TrNID > @Id", "@Id", _Ostatni)
                Assert.Equal({1, 1}, _Magazyny.Rows.Cast(Of DataRow).Select(Function(d) CInt(d(0))))
            End Sub)
    End Sub

    <Fact>
    Public Sub Wersja_Demo_Konczy_Generowanie_Po_Limicie_Pozycji()
        Na_Watku_UI(
            Sub()
                Dim _Przed As Integer = Liczba("SELECT count(*) FROM cdn.TraElem")
                ' Starting at 19 of 20, only one position fits; it produces one RW element and one
                ' PW element, which is why the count rises by 2.
                Generuj("dostawa.xlsx", 100, 19)
                Assert.Contains("Wykorzystano limit 20 pozycji", Komunikaty.Single)
                Assert.Equal(_Przed + 2, Liczba("SELECT count(*) FROM cdn.TraElem"))
                Assert.Equal(20, _Licencja_Ile_Pozycji_DEMO)
                ' The count is kept: the next run does not start.
                Komunikaty.Clear()
                ' The rows are still ticked, but the counter stays at 20, so the second click
                ' saves nothing.
                Form31.Button_Zapisz.PerformClick()
                Assert.Contains("Wykorzystano limit 20 pozycji", Komunikaty.Single)
                Assert.Equal(_Przed + 2, Liczba("SELECT count(*) FROM cdn.TraElem"))
            End Sub)
    End Sub

End Class
