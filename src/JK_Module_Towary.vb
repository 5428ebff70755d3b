' Imports delivery lines for goods from an Excel sheet into an in-memory list, and prepares the
' product grid and the options panel for up to ten configured attributes. Wczytaj_XLS first calls
' Pokaz_Ukryj_Kol_ATR for slots 1 to 10. That call reads each attribute code from the registry,
' relabels or hides that slot's grid columns and returns a piece of the header-to-field map.
' Wczytaj___XLS then opens the file named in pOpenFileDialog, reads sheet Arkusz2 and fills
' ___Pozycje_Obiekt_Wlasny_Class with one row object per sheet row. Ustaw_Dzialania and
' Ustaw_Dzialania_Pozostale stack option controls down Form31.Panel1 and wire their LostFocus
' events to Zapisz_Ustawienia, which stores each value per selected company.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.JK_CFG
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.JK_Rejestry
Imports System.Data.OleDb

''' <summary>
''' Everything here is module level, so the grid wrapper, its column definitions, the imported list
''' and the current row are single shared instances for the whole program.
''' </summary>
Public Module JK_Module_Towary

    ''' <summary>
    ''' Grid wrapper for Form31.DGV_Towary. Pokaz_Ukryj_Kol_ATR hides, shows and relabels attribute
    ''' columns through it by column name, so it has to be assigned before that method runs.
    ''' </summary>
    Public JKDGV_Towary As JK_Bibliotekax_4.JKDGV_Class
    ''' <summary>
    ''' Column definitions for the same grid. Ustaw_Dzialania_Pozostale walks its Kolumny to build
    ''' the copy-source list, and Pokaz_Ukryj_Kol_ATR changes entries by name, such as Atr3_Kod.
    ''' </summary>
    Public JKDGV_Towary_Kolumny_Class As New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class
    ''' <summary>
    ''' The imported rows. Wczytaj___XLS replaces this with a fresh list at the start of each decode
    ''' and sets it to Nothing when decoding fails, so code reading it after a failed load must
    ''' allow for Nothing.
    ''' </summary>
    Public ___Pozycje_Obiekt_Wlasny_Class As New Pozycje_Obiekt_Wlasny_Class
    ''' <summary>
    ''' The row being filled during the import. A new instance is made for each sheet row and handed
    ''' to AddNew, so after a load it still refers to the last row added.
    ''' </summary>
    Public ___Pozycja_Obiekt_Wlasny_Class As New Pozycje_Obiekt_Wlasny_Class.Pozycja_Obiekt_Wlasny_Class
    Dim czy_blad As Boolean = False
    ''' <summary>
    ''' Unit written to JM when a mapped Twr_JM cell is blank; when no Twr_JM column is mapped at
    ''' all, JM stays Nothing instead.
    ''' </summary>
    Public Domyslna_JM As String

    ''' <summary>
    ''' Growable list of sheet rows, kept as an array. Items are found by their GUID, which AddNew
    ''' guarantees is not empty. The look-ups give a list never filled an empty array (upper bound
    ''' -1), so there is no empty slot to read.
    ''' </summary>
    Public Class Pozycje_Obiekt_Wlasny_Class

        ''' <summary>
        ''' Nothing until the first AddNew. Every stored element is a real object, because AddNew
        ''' reads the argument's GUID before storing it, and a Nothing argument throws there.
        ''' </summary>
        Public Pozycje_Obiekt_Wlasny() As Pozycja_Obiekt_Wlasny_Class

        Public Function Lenght() As Integer
            ' Before the first add the array is Nothing, so this reports 0 instead of throwing;
            ' after the last removal it is an empty array and Count is also 0.
            If IsNothing(Pozycje_Obiekt_Wlasny) Then Return 0
            Return Pozycje_Obiekt_Wlasny.Count
        End Function
        ''' <summary>
        ''' Grows the array by exactly one slot per call and puts the item in that last slot. Each
        ''' call copies the whole array, so adding n rows copies about n²/2 references in total.
        ''' </summary>
        Public Sub AddNew(Pozycja_Obiekt_Wlasny As Pozycja_Obiekt_Wlasny_Class)
            If IsNothing(Pozycje_Obiekt_Wlasny) Then
                ' ReDim to upper bound 0 gives length 1 on the first add.
                ReDim Preserve Pozycje_Obiekt_Wlasny(0)
            Else
                ' ReDim to upper bound Length gives one more slot, for example length 3 becomes 4,
                ' with the existing items kept by Preserve.
                ReDim Preserve Pozycje_Obiekt_Wlasny(Pozycje_Obiekt_Wlasny.Length)
            End If
            ' Nothing converts to Guid.Empty here, so an item without a GUID gets a fresh one,
            ' while an item that already carries one keeps it. Adding the same item twice
            ' therefore stores two entries with one GUID, and the look-ups below only ever reach
            ' the first.
            If Pozycja_Obiekt_Wlasny.GUID = Nothing Then Pozycja_Obiekt_Wlasny.GUID = Guid.NewGuid
            Pozycje_Obiekt_Wlasny(Pozycje_Obiekt_Wlasny.Length - 1) = Pozycja_Obiekt_Wlasny
        End Sub
        ''' <summary>
        ''' Returns the first item whose GUID matches, or Nothing when none does or the list is
        ''' still empty.
        ''' </summary>
        Public Function Oddaj_Pozycja_Obiekt_Wlasny_By_GUID(GUID As Guid) As Pozycja_Obiekt_Wlasny_Class
            If IsNothing(Pozycje_Obiekt_Wlasny) Then ReDim Preserve Pozycje_Obiekt_Wlasny(-1)
            Return Array.Find(Pozycje_Obiekt_Wlasny, Function(s) s.GUID = GUID)
        End Function
        ''' <summary>
        ''' Linear search for the zero-based position of the first match, or -1 when none matches.
        ''' For items A, B, C, the GUID of C gives 2.
        ''' </summary>
        Public Function Pozycja_Obiekt_Wlasny_Oddaj_By_GUID_ret_Index(GUID As Guid) As Integer
            Dim zwrot As Integer = -1
            If IsNothing(Pozycje_Obiekt_Wlasny) Then ReDim Preserve Pozycje_Obiekt_Wlasny(-1)
            Dim _Index As Integer
            For _Index = 0 To Pozycje_Obiekt_Wlasny.Length - 1
                If Pozycje_Obiekt_Wlasny(_Index).GUID = GUID Then
                    zwrot = _Index
                    Exit For
                End If
            Next
            Return zwrot
        End Function
        ''' <summary>
        ''' Puts the given object in the position of the first match, and does nothing when no item
        ''' matches. The slot then holds whatever GUID the new object carries; if that differs, the
        ''' old GUID no longer finds anything.
        ''' </summary>
        Public Sub Pozycja_Obiekt_Wlasny_Aktualizuj_By_GUID(GUID As Guid, _Pozycja_Obiekt_Wlasny As Pozycja_Obiekt_Wlasny_Class)
            If IsNothing(Pozycje_Obiekt_Wlasny) Then ReDim Preserve Pozycje_Obiekt_Wlasny(-1)
            Dim _Index As Integer
            For _Index = 0 To Pozycje_Obiekt_Wlasny.Length - 1
                If Pozycje_Obiekt_Wlasny(_Index).GUID = GUID Then
                    Pozycje_Obiekt_Wlasny(_Index) = _Pozycja_Obiekt_Wlasny
                    Exit For
                End If
            Next
        End Sub
        ''' <summary>
        ''' Removes by copying into a List, dropping the first entry equal to the object found by
        ''' GUID, and copying back. An unknown GUID finds Nothing, which equals no stored entry, so
        ''' the contents stay the same. Removing the last entry leaves an empty array, not Nothing.
        ''' </summary>
        Public Sub Remove_By_GUID(GUID As Guid)
            If Not IsNothing(Pozycje_Obiekt_Wlasny) Then
                Dim List As List(Of Pozycja_Obiekt_Wlasny_Class) = Pozycje_Obiekt_Wlasny.ToList()
                List.Remove(Oddaj_Pozycja_Obiekt_Wlasny_By_GUID(GUID))
                Pozycje_Obiekt_Wlasny = List.ToArray()
            End If
        End Sub
        ''' <summary>
        ''' One sheet row. The import writes the code, delivery document, warehouse, quantity,
        ''' price, delivery id, unit, name and the ten AtrN_Wartosc values; every other field keeps
        ''' its default. Each field's attribute carries its grid settings, such as header text and
        ''' display format, all with order 0.
        ''' </summary>
        Public Class Pozycja_Obiekt_Wlasny_Class
            ''' <summary>
            ''' The key for every look-up in the list class. It stays Guid.Empty until AddNew
            ''' assigns one, and is blocked from being shown as a grid column.
            ''' </summary>
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="GUID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public GUID As Guid
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Dokument dostawy", DGV_DomyslnieWidoczna:=True)> Public Dokument_Dostawy As String
            ''' <summary>
            ''' Nullable so a row can have no document date; the import never sets it, so imported
            ''' rows hold Nothing here.
            ''' </summary>
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Data dokumentu", DGV_DomyslnieWidoczna:=False, DGV_Display_Format:="yyyy-MM-dd")> Public Data_Dokumentu As DateTime?
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Magazyn", DGV_DomyslnieWidoczna:=True)> Public Magazyn As String
            ''' <summary>
            ''' Filled with CInt from the sheet column headed TwZ_TrSIdDost, which the map sends to
            ''' IDDOST. An empty or non-numeric cell fails the whole import.
            ''' </summary>
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="TsD_TrSIdDost")> Public TsD_TrSIdDost As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="TowarID")> Public TowarID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Kod towaru", DGV_DomyslnieWidoczna:=True)> Public KodTowaru As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Nazwa As String
            ''' <summary>
            ''' Stays 0 when the sheet has no Ilość column, since a Double starts at 0.
            ''' </summary>
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Ilość", DGV_DomyslnieWidoczna:=True, DGV_Display_Format:="### ### ##0.0000", DGV_CellAlignment:=DataGridViewContentAlignment.MiddleRight)> Public Ilosc As Double
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="JM", DGV_DomyslnieWidoczna:=True)> Public JM As String
            ''' <summary>
            ''' Declared with no type, so it is an Object. It is Nothing until the import boxes a
            ''' Double into it, not 0 as Ilosc would be.
            ''' </summary>
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Cena zakupu", DGV_DomyslnieWidoczna:=True, DGV_Display_Format:="### ### ##0.0000", DGV_CellAlignment:=DataGridViewContentAlignment.MiddleRight)> Public Cena_Zakupu
            ''' <summary>
            ''' The Atr_N_ fields have an underscore before the number, run from 1 to 20, and are
            ''' separate from the AtrN_ group below. The column names that Pokaz_Ukryj_Kol_ATR
            ''' builds, such as Atr3_Kod, match only the AtrN_ group.
            ''' </summary>
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_1_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_1_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_1_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_1_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_2_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_2_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_2_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_2_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_3_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_3_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_3_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_3_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_4_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_4_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_4_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_4_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_5_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_5_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_5_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_5_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_6_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_6_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_6_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_6_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_7_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_7_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_7_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_7_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_8_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_8_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_8_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_8_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_9_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_9_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_9_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_9_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_10_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_10_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_10_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_10_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_11_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_11_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_11_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_11_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_12_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_12_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_12_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_12_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_13_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_13_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_13_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_13_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_14_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_14_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_14_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_14_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_15_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_15_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_15_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_15_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_16_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_16_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_16_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_16_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_17_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_17_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_17_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_17_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_18_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_18_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_18_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_18_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_19_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_19_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_19_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_19_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_20_Definicja", DGV_Zablokuj_Pokazanie_Kolumny:=True, DGV_DomyslnieWidoczna:=False)> Public Atr_20_Definicja As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr_20_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr_20_Wartosc As String
            ''' <summary>
            ''' Six fields per attribute slot 1 to 10: AtrN_ID, _Cecha, _Format, _Kod, _Nazwa and
            ''' _Wartosc. Pokaz_Ukryj_Kol_ATR finds their columns by building these names from the
            ''' slot number, so renaming a field breaks that look-up.
            ''' </summary>
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr1_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr1_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr1_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr1_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr1_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr1_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr1_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr1_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr1_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr1_Nazwa As String
            ''' <summary>
            ''' Editable in the grid, unlike the rest of this slot. The import writes the sheet
            ''' value for attribute 1 here, even though the map names the target ATR1_NAZWA.
            ''' </summary>
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr1_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr1_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr2_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr2_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr2_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr2_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr2_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr2_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr2_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr2_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr2_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr2_Nazwa As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr2_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr2_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr3_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr3_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr3_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr3_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr3_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr3_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr3_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr3_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr3_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr3_Nazwa As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr3_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr3_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr4_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr4_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr4_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr4_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr4_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr4_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr4_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr4_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr4_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr4_Nazwa As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr4_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr4_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr5_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr5_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr5_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr5_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr5_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr5_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr5_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr5_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr5_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr5_Nazwa As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr5_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr5_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr6_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr6_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr6_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr6_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr6_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr6_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr6_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr6_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr6_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr6_Nazwa As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr6_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr6_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr7_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr7_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr7_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr7_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr7_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr7_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr7_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr7_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr7_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr7_Nazwa As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr7_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr7_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr8_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr8_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr8_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr8_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr8_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr8_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr8_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr8_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr8_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr8_Nazwa As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr8_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr8_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr9_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr9_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr9_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr9_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr9_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr9_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr9_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr9_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr9_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr9_Nazwa As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr9_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr9_Wartosc As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr10_ID", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr10_ID As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr10_Cecha", DGV_DomyslnieWidoczna:=False)> Public Atr10_Cecha As _Tak_Nie
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr10_Format", DGV_Zablokuj_Pokazanie_Kolumny:=True)> Public Atr10_Format As Integer
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr10_Kod", DGV_DomyslnieWidoczna:=False)> Public Atr10_Kod As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr10_Nazwa", DGV_DomyslnieWidoczna:=False, DGV_WrapMode:=True)> Public Atr10_Nazwa As String
            <JK_Bibliotekax_4.JK_Struktury.KolejnoscUzyciaPola(Kolejnosc:=0)> <Attribute_Parametry_Struktury(DGV_ColumnHeaderText:="Atr10_Wartosc", DGV_TylkoDoOdczytu:=False, DGV_DomyslnieWidoczna:=True)> Public Atr10_Wartosc As String
        End Class

    End Class

    ''' <summary>
    ''' Reads one worksheet of the chosen file and turns every data row into a row object in
    ''' ___Pozycje_Obiekt_Wlasny_Class. kolumny is a caret-separated list of header~target pairs,
    ''' for example KOD~Kod^Magazyn~Magazyn, and headers match regardless of case. With Czy_Test
    ''' set, the result is True only when the sheet had at least one row, and decode errors show no
    ''' message. A decode error empties the list to Nothing and returns False. An error while
    ''' opening the file shows a message even in test mode and also returns False.
    ''' </summary>
    Private Function Wczytaj___XLS(nazwa_arkusza As String, kolumny As String, Optional Czy_Test As Boolean = False) As Boolean

        Dim zwrot As Boolean = False
        ' The save button is turned off before reading starts, and no path in this function turns
        ' it back on.
        Form31.Button_Zapisz.Enabled = False
        Form31.TS_ProgressBar.Visible = True

        ' The adapter fills this in one go, so all rows are in memory before any decoding begins.
        Dim data_temp As New DataTable

        ' The block is skipped only when the file name is literally one of the two filter
        ' patterns; any other file name is opened.
        If Not pOpenFileDialog.FileName = "*.xls" And Not pOpenFileDialog.FileName = "*.xlsx" Then
            Form31.TS_ProgressBar.Visible = True
            Try

                ' ACE OLE DB provider reading the workbook as Excel 12.0. HDR=YES makes the first
                ' sheet row supply the column names that the map below is matched against, so that
                ' row never becomes a data row.
                Dim strConnStr As String = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                                          "Data Source=" & pOpenFileDialog.FileName & ";" & _
                                          "Extended Properties='Excel 12.0;HDR=YES';"

                ' A worksheet is addressed as a table by its name followed by $ in brackets.
                ' Wczytaj_XLS passes Arkusz2, so a workbook without that sheet fails here and
                ' lands in the outer Catch.
                Dim strSQL As String = "SELECT * FROM [" & nazwa_arkusza & "$]"
                Dim objConn As OleDbConnection = New OleDbConnection(strConnStr)
                objConn.Open()
                Dim objCmd As OleDbCommand = New OleDbCommand(strSQL, objConn)
                Dim objAdapter1 As OleDbDataAdapter = New OleDbDataAdapter(objCmd)
                Try
                    objAdapter1.Fill(data_temp)
                Finally
                    ' data_temp is a disconnected copy, so the file connection is released before
                    ' any row is decoded, and also when Fill throws.
                    objAdapter1.Dispose()
                    objCmd.Dispose()
                    objConn.Close()
                    objConn.Dispose()
                End Try

                ' Maps an upper-cased sheet header to an upper-cased target name.
                Dim _Dictionary As New Dictionary(Of String, String)

                ' The whole list is upper-cased before splitting, so both headers and target names
                ' compare in upper case; that is why the Select below tests upper-case strings.
                ' For example, Dokument Dostawy Numer~Dokument_Dostawy gives the key DOKUMENT
                ' DOSTAWY NUMER and the value DOKUMENT_DOSTAWY.
                For Each str As String In kolumny.Trim.ToUpper.Split("^")
                    Dim tab() As String

                    tab = str.Split("~")
                    ' Each piece must contain a ~, or tab(1) throws. A header listed twice makes
                    ' Add throw; both errors end in the outer Catch. Dots become # because the OLE
                    ' DB Excel reader reports a dot in a header as #.
                    _Dictionary.Add(tab(0).Replace(".", "#"), tab(1))
                Next

                oo()

                Dim wart As Boolean
                Dim _kolumna_SQL_Rejestr_Nazwa As String
                Dim wart_temp As String

                wart = False

                Try

                    _kolumna_SQL_Rejestr_Nazwa = ""
                    ' A fresh list for each load, so rows from an earlier file never remain.
                    ___Pozycje_Obiekt_Wlasny_Class = New Pozycje_Obiekt_Wlasny_Class
                    Dim __Lp As Integer
                    ' One row object is created and added for every sheet row, even when none of
                    ' its columns is mapped, so the list length equals the number of data rows.
                    For Each row As DataRow In data_temp.Rows
                        ___Pozycja_Obiekt_Wlasny_Class = New Pozycje_Obiekt_Wlasny_Class.Pozycja_Obiekt_Wlasny_Class
                        For Each column As DataColumn In data_temp.Columns
                            ' Columns whose header is not in the map are skipped without error.
                            If _Dictionary.ContainsKey(column.ColumnName.ToUpper) Then
                                _Dictionary.TryGetValue(column.ColumnName.ToUpper, _kolumna_SQL_Rejestr_Nazwa)
                                ' Appending an empty string turns DBNull from a blank cell into an
                                ' empty string before trimming, so blank cells give empty text
                                ' instead of an exception.
                                wart_temp = (row.Item(column.ColumnName) & "").Trim
                                ' Dispatch is on the target name from the map, not on the sheet
                                ' header. For example, the header Ilość arrives as key ILOŚĆ and
                                ' selects the ILOSC case.
                                Select Case _kolumna_SQL_Rejestr_Nazwa.ToUpper
                                    Case "KOD"
                                        ___Pozycja_Obiekt_Wlasny_Class.KodTowaru = wart_temp
                                    Case "DOKUMENT_DOSTAWY"
                                        ___Pozycja_Obiekt_Wlasny_Class.Dokument_Dostawy = wart_temp
                                    Case "MAGAZYN"
                                        ___Pozycja_Obiekt_Wlasny_Class.Magazyn = wart_temp
                                    Case "ILOSC"
                                        ' The dot becomes a comma before CDbl, which parses with
                                        ' the current culture, so this fits a culture that uses a
                                        ' comma as the decimal separator: 12.5 in the sheet
                                        ' becomes 12,5 and reads as 12.5. An empty cell makes CDbl
                                        ' throw, which the inner Catch turns into a failed import.
                                        ___Pozycja_Obiekt_Wlasny_Class.Ilosc = CDbl(wart_temp.Replace(".", ","))

                                    Case "CENA_ZAKUPU"
                                        ' Same conversion as Ilosc; the Double is boxed into the
                                        ' untyped field.
                                        ___Pozycja_Obiekt_Wlasny_Class.Cena_Zakupu = CDbl(wart_temp.Replace(".", ","))
                                    Case "IDDOST"
                                        ' CInt throws on empty or non-numeric text, and that fails
                                        ' the whole import.
                                        ___Pozycja_Obiekt_Wlasny_Class.TsD_TrSIdDost = CInt(wart_temp)

                                    ' The map gives ATRn_NAZWA for the column headed with
                                    ' attribute n's code, and the cell text goes to that slot's
                                    ' Wartosc field. For example, slot 3 with code ABC contributes
                                    ' ABC~ATR3_NAZWA, so a sheet column headed ABC fills
                                    ' Atr3_Wartosc.
                                    Case "ATR1_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr1_Wartosc = wart_temp
                                    Case "ATR2_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr2_Wartosc = wart_temp
                                    Case "ATR3_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr3_Wartosc = wart_temp
                                    Case "ATR4_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr4_Wartosc = wart_temp
                                    Case "ATR5_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr5_Wartosc = wart_temp

                                    Case "ATR6_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr6_Wartosc = wart_temp
                                    Case "ATR7_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr7_Wartosc = wart_temp
                                    Case "ATR8_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr8_Wartosc = wart_temp
                                    Case "ATR9_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr9_Wartosc = wart_temp
                                    Case "ATR10_NAZWA"
                                        ___Pozycja_Obiekt_Wlasny_Class.Atr10_Wartosc = wart_temp


                                    ' The map that Wczytaj_XLS builds contains no Twr_ target
                                    ' names, so on that path the Twr_ cases are not reached. When
                                    ' they are, a blank unit cell falls back to Domyslna_JM.
                                    Case "Twr_JM".ToUpper
                                        If Not wart_temp = "" Then
                                            ___Pozycja_Obiekt_Wlasny_Class.JM = wart_temp
                                        Else
                                            ___Pozycja_Obiekt_Wlasny_Class.JM = Domyslna_JM
                                        End If
                                    Case "Twr_StawkaVAT".ToUpper
                                        If wart_temp = "ZW" Then

                                        ElseIf wart_temp = "NP" Then

                                        End If
                                    Case "Twr_TwrTyp".ToUpper, "Twr_TwrProdukt".ToUpper

                                    Case "Twr_Kod".ToUpper
                                        ' Same destination as KOD. If both columns are mapped,
                                        ' whichever comes later in the sheet's column order wins.
                                        ___Pozycja_Obiekt_Wlasny_Class.KodTowaru = wart_temp
                                    Case "TWR_GRUPA".ToUpper

                                    Case "Twr_NAZWA".ToUpper
                                        ' The only place Nazwa is filled, so with the Wczytaj_XLS
                                        ' map it stays Nothing.
                                        ___Pozycja_Obiekt_Wlasny_Class.Nazwa = wart_temp
                                    Case "Twr_EAN".ToUpper

                                    Case "Twr_CENA".ToUpper

                                    Case "Twr_OPIS".ToUpper

                                    Case "Twr_KATEGORIA".ToUpper

                                    Case "Twr_PRODUCENT".ToUpper

                                    Case "Twr_KodDostawcy".ToUpper

                                    Case Else
                                        oo()
                                End Select
                            End If

                        Next

                        ' AddNew gives the new row a fresh GUID, because its GUID is still
                        ' Guid.Empty.
                        ___Pozycje_Obiekt_Wlasny_Class.AddNew(___Pozycja_Obiekt_Wlasny_Class)

                        __Lp = __Lp + 1
                        ' Real division equals integer division only for multiples of 10, so
                        ' pending window messages are processed every tenth row. At row 20, 20/10
                        ' = 2 and 20\10 = 2; at row 25 they are 2.5 and 2.
                        If __Lp / 10 = __Lp \ 10 Then Application.DoEvents()

                        ' Records that at least one row was read; only the test-mode result
                        ' depends on it.
                        wart = True
                    Next
                    ' Example: an empty sheet returns False in test mode and True otherwise.
                    zwrot = IIf(Czy_Test, wart, True)
                    Return zwrot
                Catch ex As Exception
                    Form31.TS_ProgressBar.Visible = False
                    ' In test mode the failure is silent, and the False result is the only signal.
                    If Czy_Test = False Then JK_Komunikat(JK_Ikona_Tlo, JK_Ikona, "Błąd dekodowania danych pliku XLS", ex.Message)
                    ' Dropping the partly filled list means no reader of it sees half a sheet.
                    ___Pozycje_Obiekt_Wlasny_Class = Nothing
                    zwrot = False
                    Return zwrot
                End Try

            Catch ex As Exception
                ' Reached for errors outside decoding, such as opening the file, a missing sheet
                ' or a malformed map. The message shows even in test mode.
                Form31.TS_ProgressBar.Visible = False
                JK_Komunikat(JK_Ikona_Tlo, JK_Ikona, "Błąd", ex.Message)
            End Try

            Form31.TS_ProgressBar.Visible = False
        End If
        ' Still False here when the file name was one of the patterns or the outer Catch ran.
        Return zwrot
    End Function
    ''' <summary>
    ''' Adds the option controls for attribute slot _Atr_LP to Form31.Panel1: a checkbox named
    ''' JK_CheckBox_Atr_N and, below it, a value editor named JK_Atr_Wartosc_N whose kind follows
    ''' the attribute's DeA_Format. The code comes from the registry entry Kod atrybutu kolumna N.
    ''' BRAK, or a code with no row in cdn.DefAtrybuty, adds nothing. Each added control saves
    ''' itself through Zapisz_Ustawienia when it loses focus, and the result is always an empty
    ''' string.
    ''' </summary>
    Public Function Ustaw_Dzialania(_Atr_LP As Integer) As String
        ' Trimmed and upper-cased, so brak in any case means no attribute for this slot.
        Dim _Atr_Kod As String = Rejestr_Odczytaj("Kod atrybutu kolumna " & _Atr_LP, False).ToString.Trim.ToUpper
        If _Atr_Kod = "BRAK" Then Return ""

        ' Single quotes are doubled so a code containing one stays inside the SQL string literal.
        Dim __DataTable As DataTable = Tabela_Select("*", "cdn.DefAtrybuty", " Dea_Kod = '" & _Atr_Kod.Replace("'", "''") & "' ")
        If __DataTable.Rows.Count > 0 Then

            Dim Wol_Y As Integer = 0
            ' Controls are stacked: the next one goes 5 pixels under the bottom of the last
            ' control in the panel's collection, so the layout relies on controls being added in
            ' display order. Example: a last control at Y 40 with height 24 gives Y 69; an empty
            ' panel starts at 0.
            If Form31.Panel1.Controls.Count > 0 Then
                Wol_Y = Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Location.Y + Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Height + 5
            End If
            Dim JK_CheckBox As New JK_Bibliotekax_4.JK_CheckBox
            JK_CheckBox.AutoSize = True
            JK_CheckBox.BackColor = System.Drawing.Color.Transparent
            JK_CheckBox.Checked = False
            JK_CheckBox.Label_Text = "Atrybut: " & _Atr_Kod
            JK_CheckBox.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
            ' The name is the key Zapisz_Ustawienia saves this checkbox's state under.
            JK_CheckBox.Name = "JK_CheckBox_Atr_" & _Atr_LP
            JK_CheckBox.Size = New System.Drawing.Size(319, 24)
            JK_CheckBox.Location = New System.Drawing.Point(15, Wol_Y)
            Form31.Panel1.Controls.Add(JK_CheckBox)
            AddHandler JK_CheckBox.LostFocus_CheckBox, AddressOf Zapisz_Ustawienia
            ' Recomputed from the checkbox just added, with a 3 pixel gap, so the editor sits
            ' directly under its checkbox, indented to x 43.
            Wol_Y = Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Location.Y + Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Height + 3
            ' Taken from the first matching attribute row. Formats 1 and 2 get a text box, 3 a
            ' list of allowed values, 4 a date picker, and any other value leaves only the
            ' checkbox.
            Dim __DeA_Format = __DataTable.Rows(0).Item("DeA_Format")
            If __DeA_Format = 1 OrElse __DeA_Format = 2 Then

                Dim JK_TextBox As New JK_Bibliotekax_4.JK_TextBox
                JK_TextBox.AutoSize = True
                JK_TextBox.BackColor = System.Drawing.Color.Transparent
                JK_TextBox.Text = ""

                JK_TextBox.Czy_Wartosc_Wymagana = False
                JK_TextBox.Pokaz_Ramke = True
                JK_TextBox.Text_Typ_Email = False
                JK_TextBox.Validated_PictureBox_Visible = False
                JK_TextBox.Name = "JK_Atr_Wartosc_" & _Atr_LP
                JK_TextBox.Size = New System.Drawing.Size(291, 26)
                JK_TextBox.Location = New System.Drawing.Point(43, Wol_Y)
                Form31.Panel1.Controls.Add(JK_TextBox)
                AddHandler JK_TextBox.LostFocus_TextBox, AddressOf Zapisz_Ustawienia

            ElseIf __DeA_Format = 3 Then

                Dim JK_ComboBox As New JK_Bibliotekax_4.JK_ComboBox
                JK_ComboBox.AutoSize = True
                JK_ComboBox.BackColor = System.Drawing.Color.Transparent
                JK_ComboBox.Text = ""

                JK_ComboBox.Czy_Wartosc_Wymagana = False
                JK_ComboBox.Text_Typ_Email = False
                JK_ComboBox.Validated_PictureBox_Visible = False
                JK_ComboBox.Name = "JK_Atr_Wartosc_" & _Atr_LP
                JK_ComboBox.Size = New System.Drawing.Size(291, 26)
                JK_ComboBox.Location = New System.Drawing.Point(43, Wol_Y)
                JK_ComboBox.DisplayMember = "DAE_Wartosc"
                JK_ComboBox.ValueMember = "DAE_DAEId"
                ' Loaded from the cdn.DefAtrElem rows whose DAE_DeAId equals this attribute's
                ' DeA_DeAId. The combo shows DAE_Wartosc and its value is DAE_DAEId, but
                ' Zapisz_Ustawienia stores the shown text.
                JK_ComboBox.DataSource = Tabela_Select("DAE_DAEId, DAE_Wartosc", "cdn.DefAtrElem", " DAE_DeAId = " & __DataTable.Rows(0).Item("DeA_DeAId"))
                Form31.Panel1.Controls.Add(JK_ComboBox)
                AddHandler JK_ComboBox.LostFocus_ComboBox, AddressOf Zapisz_Ustawienia
            ElseIf __DeA_Format = 4 Then

                Dim JK_DateTime As New JK_Bibliotekax_4.JK_DateTime
                JK_DateTime.AutoSize = True
                JK_DateTime.BackColor = System.Drawing.Color.Transparent
                JK_DateTime.Text = ""
                JK_DateTime.Name = "JK_Atr_Wartosc_" & _Atr_LP
                JK_DateTime.Size = New System.Drawing.Size(291, 26)
                JK_DateTime.Location = New System.Drawing.Point(43, Wol_Y)

                JK_DateTime.CustomFormat = "yyyy-MM-dd"
                ' Starts at the current date and shows only the date, in the same yyyy-MM-dd form
                ' Zapisz_Ustawienia writes.
                JK_DateTime.Value = Now
                JK_DateTime.Pokaz_Czas = False
                Form31.Panel1.Controls.Add(JK_DateTime)
                ' Uses the plain LostFocus event, while the other editors use the library's own
                ' LostFocus_ events.
                AddHandler JK_DateTime.LostFocus, AddressOf Zapisz_Ustawienia
            End If

        End If
        Return ""
    End Function
    ''' <summary>
    ''' Adds a copy-between-columns option: a checkbox and two combo boxes, from and to, listing the
    ''' grid columns that can take part. The list is built as a SQL query of literal rows, one per
    ''' qualifying column, and run on the database, so both combos bind to a DataTable with __Kod as
    ''' display text and __Alias as value. When no column qualifies, nothing is added.
    ''' </summary>
    Public Sub Ustaw_Dzialania_Pozostale()
        Dim KOD As String = ""

        Dim JestCosDoKopiowania As Boolean = False
        ' Walks the column definitions in stored order, which becomes the order of the combo
        ' entries.
        For Each kol As JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class In JKDGV_Towary_Kolumny_Class.Kolumny
            If kol.DGV_Zablokuj_Pokazanie_Kolumny = False Then
                ' And binds tighter than Or. A column qualifies when it is not blocked, its header
                ' is not Column_CheckBox, and its alias either contains Atr and _Wartosc but none
                ' of _Nazwa, _Kod, _ID, _Cecha and _Format, or contains no Atr at all. Matching is
                ' case-sensitive. Examples: Atr3_Wartosc and KodTowaru qualify, Atr3_Kod does not.
                ' The flag is recomputed for each column, not accumulated.
                JestCosDoKopiowania = (InStr(kol.SQL_DataColumn_Alias, "Atr", CompareMethod.Binary) > 0 And InStr(kol.SQL_DataColumn_Alias, "_Wartosc", CompareMethod.Binary) > 0 And InStr(kol.SQL_DataColumn_Alias, "_Nazwa", CompareMethod.Binary) = 0 And InStr(kol.SQL_DataColumn_Alias, "_Kod", CompareMethod.Binary) = 0 And InStr(kol.SQL_DataColumn_Alias, "_ID", CompareMethod.Binary) = 0 And InStr(kol.SQL_DataColumn_Alias, "_Cecha", CompareMethod.Binary) = 0 And InStr(kol.SQL_DataColumn_Alias, "_Format", CompareMethod.Binary) = 0 Or InStr(kol.SQL_DataColumn_Alias, "Atr", CompareMethod.Binary) = 0) And Not kol.DGV_ColumnHeaderText = "Column_CheckBox"
                ' Header line breaks become spaces and quotes are doubled so each header and alias
                ' stays a valid string literal. Each qualifying column appends one union ALL
                ' select of its header as __Kod and its alias as __Alias.
                If JestCosDoKopiowania Then KOD = KOD & " union ALL select '" & kol.DGV_ColumnHeaderText.Replace(vbNewLine, " ").Replace(vbCr, "").Replace(vbLf, "").Replace("'", "''") & "' as __Kod, '" & kol.SQL_DataColumn_Alias.Replace("'", "''") & "' as __Alias "
            End If
        Next
        ' Mid is 1-based and the prefix is 11 characters long, so Mid(KOD, 11) keeps the text from
        ' the prefix's final space onward. " union ALL select 'A' ..." becomes " select 'A' ...",
        ' a query whose first select has no union in front.
        If Mid(KOD, 1, Len(" union ALL ")) = " union ALL " Then KOD = Mid(KOD, Len(" union ALL "))
        ' Empty means no column qualified, so no controls are added.
        If Not KOD.Trim = "" Then
            Dim Wol_Y As Integer = 0
            If Form31.Panel1.Controls.Count > 0 Then
                Wol_Y = Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Location.Y + Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Height + 5
            End If
            Dim JK_CheckBox As New JK_Bibliotekax_4.JK_CheckBox
            JK_CheckBox.AutoSize = True
            JK_CheckBox.BackColor = System.Drawing.Color.Transparent
            JK_CheckBox.Checked = False
            JK_CheckBox.Label_Text = "Kopiuj dane między kolumnami: z / do"
            JK_CheckBox.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
            ' The keys the checkbox and both combos save under are their names.
            JK_CheckBox.Name = "JK_CheckBox_KopiujDane"
            JK_CheckBox.Size = New System.Drawing.Size(319, 24)
            JK_CheckBox.Location = New System.Drawing.Point(15, Wol_Y)
            Form31.Panel1.Controls.Add(JK_CheckBox)
            AddHandler JK_CheckBox.LostFocus_CheckBox, AddressOf Zapisz_Ustawienia

            ' Run once and shared by both combos, so they list the same columns in the same order.
            Dim DataTable_Kolumny As DataTable = Tabela_WykonajPolecenie_ExecuteReader(KOD)

            Wol_Y = Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Location.Y + Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Height + 3

            Dim JK_ComboBox As New JK_Bibliotekax_4.JK_ComboBox
            JK_ComboBox.AutoSize = True
            JK_ComboBox.BackColor = System.Drawing.Color.Transparent
            JK_ComboBox.Text = ""
            JK_ComboBox.Czy_Wartosc_Wymagana = False
            JK_ComboBox.Text_Typ_Email = False
            JK_ComboBox.Validated_PictureBox_Visible = False
            ' The chosen source column's text is saved under this name.
            JK_ComboBox.Name = "JK_KopiujDane_Z"
            JK_ComboBox.Size = New System.Drawing.Size(291, 26)
            JK_ComboBox.Location = New System.Drawing.Point(43, Wol_Y)
            JK_ComboBox.DisplayMember = "__Kod"
            JK_ComboBox.ValueMember = "__Alias"
            JK_ComboBox.DataSource = DataTable_Kolumny
            Form31.Panel1.Controls.Add(JK_ComboBox)
            AddHandler JK_ComboBox.LostFocus_ComboBox, AddressOf Zapisz_Ustawienia

            ' Placed 3 pixels under the first combo.
            Wol_Y = Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Location.Y + Form31.Panel1.Controls(Form31.Panel1.Controls.Count - 1).Height + 3
            Dim JK_ComboBox_2 As New JK_Bibliotekax_4.JK_ComboBox
            JK_ComboBox_2.AutoSize = True
            JK_ComboBox_2.BackColor = System.Drawing.Color.Transparent
            JK_ComboBox_2.Text = ""
            JK_ComboBox_2.Czy_Wartosc_Wymagana = False
            JK_ComboBox_2.Text_Typ_Email = False
            JK_ComboBox_2.Validated_PictureBox_Visible = False
            ' The chosen target column's text is saved under this name.
            JK_ComboBox_2.Name = "JK_KopiujDane_Do"
            JK_ComboBox_2.Size = New System.Drawing.Size(291, 26)
            JK_ComboBox_2.Location = New System.Drawing.Point(43, Wol_Y)
            JK_ComboBox_2.DisplayMember = "__Kod"
            JK_ComboBox_2.ValueMember = "__Alias"
            JK_ComboBox_2.DataSource = DataTable_Kolumny
            Form31.Panel1.Controls.Add(JK_ComboBox_2)
            AddHandler JK_ComboBox_2.LostFocus_ComboBox, AddressOf Zapisz_Ustawienia


        End If
    End Sub
    ''' <summary>
    ''' Keeps a caret-separated list of checked checkbox names in the Ustawienia działań setting of
    ''' the selected company. The sender's name is added when it is checked and missing, and removed
    ''' when it is unchecked and present. The sender must be a JK_CheckBox, or the cast throws.
    ''' </summary>
    Private Sub Dzialania_Zapisz(sender As Object, e As EventArgs)
        Dim ccb As JK_Bibliotekax_4.JK_CheckBox = CType(sender, JK_Bibliotekax_4.JK_CheckBox)
        ' The first row's second item of the read result holds the whole current list.
        Dim Rejestr_Text As String = JK_CFG_Parametr_Odczytaj_Wartosci(Form31.TSCB_Wielofirmowosc.SelectedItem.value, JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Operator_Domyslny, "Ustawienia działań")(0)(1)
        If ccb.Checked And InStr(Rejestr_Text, ccb.Name, CompareMethod.Binary) = 0 Then 'Jeżeli checkbox jest zaznaczony i nie ma na liście nazwy tego checkboxą
            ' Appending to an empty list gives ^Name, whose leading caret is stripped below,
            ' leaving Name.
            Rejestr_Text = Rejestr_Text & "^" & ccb.Name

        ElseIf ccb.Checked = False And InStr(Rejestr_Text, ccb.Name, CompareMethod.Binary) > 0 Then  'Jeżeli checkbox nie jest zaznaczony i jest na liście nazwy tego checkboxą
            ' Removing a name leaves a double caret that is collapsed: A^B^C without B becomes
            ' A^^C and then A^C; without A it becomes ^B^C, and the leading caret is stripped
            ' below. Spaces are removed from the whole list as well.
            Rejestr_Text = Rejestr_Text.Replace(ccb.Name, "").Replace(" ", "").Replace("^^", "^")

        End If
        Rejestr_Text = Rejestr_Text.Trim()
        ' Strips at most one leading caret.
        If Mid(Rejestr_Text, 1, 1) = "^" Then Rejestr_Text = Mid(Rejestr_Text, 2)
        ' Written back for the same company and setting type it was read from.
        JK_CFG_Parametr_Zapisz_Wartosc("Ustawienia działań", Rejestr_Text, Form31.TSCB_Wielofirmowosc.SelectedItem.value, , , , , , , JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Operator_Domyslny)
    End Sub
    ''' <summary>
    ''' Saves a control's value under the control's name, for the company selected in
    ''' TSCB_Wielofirmowosc, with the type Ustaw_Dane_Opcji_Dzialan reads back.
    ''' </summary>
    Private Sub Zapisz_Ustawienia(sender As System.Object, e As System.EventArgs)
        ' Text and combo boxes save their displayed text, and the empty-string prefix turns
        ' Nothing into an empty value. For a combo this is the shown text, not SelectedValue.
        If TypeOf sender Is JK_Bibliotekax_4.JK_TextBox Then
            JK_CFG_Parametr_Zapisz_Wartosc(sender.name, "" & sender.text, Form31.TSCB_Wielofirmowosc.SelectedItem.value, , , , , , , JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS)
        ElseIf TypeOf sender Is JK_Bibliotekax_4.JK_ComboBox Or TypeOf sender Is ComboBox Then
            JK_CFG_Parametr_Zapisz_Wartosc(sender.name, "" & sender.text, Form31.TSCB_Wielofirmowosc.SelectedItem.value, , , , , , , JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS)
        ElseIf TypeOf sender Is JK_Bibliotekax_4.JK_DateTime Then
            Dim JK_DateTime As JK_Bibliotekax_4.JK_DateTime = CType(sender, JK_Bibliotekax_4.JK_DateTime)
            ' Dates are saved as yyyy-MM-dd twice under the same name: to the registry through
            ' Rejestr_Zapisz and to the configuration store.
            Rejestr_Zapisz(sender.Name, Format(JK_DateTime.Value, "yyyy-MM-dd"), False)
            JK_CFG_Parametr_Zapisz_Wartosc(sender.name, Format(JK_DateTime.Value, "yyyy-MM-dd"), Form31.TSCB_Wielofirmowosc.SelectedItem.value, , , , , , , JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS)
        ElseIf TypeOf sender Is JK_Bibliotekax_4.JK_CheckBox Then
            Dim JK_CheckBox As JK_Bibliotekax_4.JK_CheckBox = CType(sender, JK_Bibliotekax_4.JK_CheckBox)
            ' Checkboxes store 1 or 0. A sender of any other type saves nothing.
            JK_CFG_Parametr_Zapisz_Wartosc(sender.name, IIf(JK_CheckBox.Checked, "1", "0"), Form31.TSCB_Wielofirmowosc.SelectedItem.value, , , , , , , JK_Struktury.MyApp_CFG_Parametry_Class.MyApp_CFG_Parametry_Enum_Typ.Ustawienia_XLS)
        End If

    End Sub
    ''' <summary>
    ''' Sets up the grid columns for attribute slot _Atr_LP and returns that slot's piece of the
    ''' import map, using the registry entry Ustaw_Dzialania also reads. With BRAK the slot's
    ''' columns are hidden or marked BRAK, and the result is empty. With a known code the columns
    ''' get headers from cdn.DefAtrybuty, Wartosc is shown, and the result is ^CODE~AtrN_Nazwa. An
    ''' unknown code changes nothing and returns Nothing, which concatenates as empty text.
    ''' </summary>
    Public Function Pokaz_Ukryj_Kol_ATR(_Atr_LP As Integer) As String
        Dim _Atr_Kod As String = Rejestr_Odczytaj("Kod atrybutu kolumna " & _Atr_LP, False).ToString.Trim.ToUpper
        If _Atr_Kod = "BRAK" Then
            ' Each column is found by a name built from the slot number, for example Atr4_Kod for
            ' slot 4. ID and Format are only marked, not hidden.
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_ID",,,, , , "BRAK")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Format",,,, , , "BRAK")
            JKDGV_Towary.Ukryj_Kolumne("Atr" & _Atr_LP & "_Cecha")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Cecha",,,, , , "BRAK")
            JKDGV_Towary.Ukryj_Kolumne("Atr" & _Atr_LP & "_Kod")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Kod",,,, , , "BRAK")
            JKDGV_Towary.Ukryj_Kolumne("Atr" & _Atr_LP & "_Nazwa")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Nazwa",,,, , , "BRAK")
            JKDGV_Towary.Ukryj_Kolumne("Atr" & _Atr_LP & "_Wartosc")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Wartosc",,,,,,,, True)

            Return ""
        End If

        Dim __DataTable As DataTable = Tabela_Select("*", "cdn.DefAtrybuty", " Dea_Kod = '" & _Atr_Kod.Replace("'", "''") & "' ")
        If __DataTable.Rows.Count > 0 Then
            ' Headers are two lines: the value from the attribute definition, a line break, then a
            ' label such as ID. The column definition and the live grid header are both set, so
            ' the two stay in step.
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_ID",,,, , , , __DataTable.Rows(0).Item("DeA_DeAId") & vbNewLine & "ID")
            JKDGV_Towary.Ustaw_HeaderText_Kolumny("Atr" & _Atr_LP & "_ID", __DataTable.Rows(0).Item("DeA_DeAId") & vbNewLine & "ID")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Format",,,, , , , __DataTable.Rows(0).Item("DeA_Format") & vbNewLine & "Typ")
            JKDGV_Towary.Ustaw_HeaderText_Kolumny("Atr" & _Atr_LP & "_Format", __DataTable.Rows(0).Item("DeA_Format") & vbNewLine & "Typ")

            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Cecha",,,, , , , __DataTable.Rows(0).Item("DeA_CzyPrzenosicNaDostawy") & vbNewLine & "Cecha",, False)
            JKDGV_Towary.Ustaw_HeaderText_Kolumny("Atr" & _Atr_LP & "_Cecha", __DataTable.Rows(0).Item("DeA_CzyPrzenosicNaDostawy") & vbNewLine & "Cecha")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Kod",,,, , , , , , False)
            ' The Kod, Nazwa and Wartosc headers show the attribute code above their label.
            JKDGV_Towary.Ustaw_HeaderText_Kolumny("Atr" & _Atr_LP & "_Kod", _Atr_Kod & vbNewLine & "Kod")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Nazwa",,,, , , , , , False)
            JKDGV_Towary.Ustaw_HeaderText_Kolumny("Atr" & _Atr_LP & "_Nazwa", _Atr_Kod & vbNewLine & "Nazwa")
            JKDGV_Towary_Kolumny_Class.Zmien_Parametry_Kolumny(Form31.DGV_Towary, "Atr" & _Atr_LP & "_Wartosc",,,, , , , , , False)
            JKDGV_Towary.Ustaw_HeaderText_Kolumny("Atr" & _Atr_LP & "_Wartosc", _Atr_Kod & vbNewLine & "Wartość")
            ' Only the Wartosc column is made visible; Kod and Nazwa keep whatever visibility they
            ' had.
            JKDGV_Towary.Pokaz_Kolumne("Atr" & _Atr_LP & "_Wartosc")
            ' Example: slot 3 with code ABC returns ^ABC~Atr3_Nazwa, telling the import that a
            ' sheet column headed ABC belongs to slot 3.
            Return ("^" & _Atr_Kod & "~Atr" & _Atr_LP & "_Nazwa")
        Else
            ' Exit Function leaves the String result at Nothing.
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Builds the fixed header-to-target map, appends one pair for each configured attribute slot 1
    ''' to 10, and runs the import on sheet Arkusz2. Before the file is read, the calls to
    ''' Pokaz_Ukryj_Kol_ATR also reconfigure the attribute grid columns.
    ''' </summary>
    Public Function Wczytaj_XLS(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim dane As String = ""

        ' The map starts with a pair rather than a caret, so each appended piece can begin with ^.
        ' Left-hand headers must equal the sheet's header row after upper-casing; without a column
        ' headed Cena Zakupu, for example, the price stays Nothing.
        dane = "KOD~Kod"
        dane = dane & "^Dokument Dostawy Numer~Dokument_Dostawy"
        dane = dane & "^Magazyn~Magazyn"
        dane = dane & "^Ilość~Ilosc"
        dane = dane & "^Cena Zakupu~Cena_Zakupu"
        ' The sheet heads the delivery id column TwZ_TrSIdDost, and its value ends up in
        ' TsD_TrSIdDost.
        dane = dane & "^TwZ_TrSIdDost~IdDost"
        dane = dane & Pokaz_Ukryj_Kol_ATR(1)
        dane = dane & Pokaz_Ukryj_Kol_ATR(2)
        dane = dane & Pokaz_Ukryj_Kol_ATR(3)
        dane = dane & Pokaz_Ukryj_Kol_ATR(4)
        dane = dane & Pokaz_Ukryj_Kol_ATR(5)
        dane = dane & Pokaz_Ukryj_Kol_ATR(6)
        dane = dane & Pokaz_Ukryj_Kol_ATR(7)
        dane = dane & Pokaz_Ukryj_Kol_ATR(8)
        dane = dane & Pokaz_Ukryj_Kol_ATR(9)
        dane = dane & Pokaz_Ukryj_Kol_ATR(10)
        ' The sheet name is fixed, so the data has to be on a sheet called Arkusz2.
        Return Wczytaj___XLS("Arkusz2", dane, Czy_Test)
    End Function
    ''' <summary>
    ''' Wczytaj___XLS opens this dialog's FileName but never shows the dialog, so the file must be
    ''' chosen before Wczytaj_XLS is called.
    ''' </summary>
    Public pOpenFileDialog As New OpenFileDialog()

End Module
