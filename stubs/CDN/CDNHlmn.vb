' Plain stand-in for the ERP's COM API (the host program, not to be had), working on the company database through the SQL Server stand-in.
' CDNHlmn: warehouse documents (PW 303 / RW 304), their elements, deliveries and element attributes.

Namespace CDNHlmn

    ''' <summary>A list whose AddNew makes, keeps and returns a new entry, as the ERP's collections do.</summary>
    Public Class Kolekcja(Of T)
        Friend ReadOnly Lista As New List(Of T)
        Private ReadOnly _Nowy As Func(Of T)
        Friend Sub New(Nowy As Func(Of T))
            _Nowy = Nowy
        End Sub
        Public Function AddNew() As T
            Dim _x As T = _Nowy()
            Lista.Add(_x)
            Return _x
        End Function
    End Class

    ''' <summary>CDN.DokumentyHaMag: each document added here is written by its session's Save.</summary>
    Public Class DokumentyHaMag
        Inherits Kolekcja(Of DokumentHaMag)
        Friend Sub New(Sesja As CDNBase.SessionClass)
            MyBase.New(Function() New DokumentHaMag(Sesja))
        End Sub
    End Class

    Public Class DokumentHaMag
        Friend ReadOnly Sesja As CDNBase.SessionClass
        Friend Zapisany As Boolean
        Public Property Rodzaj As Integer
        Public Property TypDokumentu As Integer
        Public Property DataDok As Date
        Public Property Podmiot As Object
        Public Property MagazynZrodlowy As Object
        Public Property NumerPelny As String = ""
        Public ReadOnly Property Elementy As Kolekcja(Of ElementHaMag)

        Friend Sub New(_Sesja As CDNBase.SessionClass)
            Sesja = _Sesja
            Sesja.Dokumenty.Add(Me)
            Elementy = New Kolekcja(Of ElementHaMag)(Function() New ElementHaMag(Me))
        End Sub

        ''' <summary>
        ''' Writes the document and its elements; returns its NumerPelny. Numbered per type and year
        ''' of DataDok: the highest Trn_NumerNr so far + 1.
        ''' </summary>
        Friend Function Zapisz(_Tr As SqlTransaction) As String
            Dim _Od As New Date(DataDok.Year, 1, 1)
            Dim _Nr As Integer = Wykonaj(_Tr, "SELECT COALESCE(MAX(Trn_NumerNr), 0) + 1 FROM cdn.TraNag WHERE Trn_Typ = @Typ AND Trn_DataDok >= @Od AND Trn_DataDok < @Do",
                                         "@Typ", TypDokumentu, "@Od", _Od, "@Do", _Od.AddYears(1))
            Dim _Numer As String = If(TypDokumentu = 303, "PW", If(TypDokumentu = 304, "RW", CStr(TypDokumentu))) & "/" & _Nr & "/" & DataDok.Year
            Dim _TrNId As Integer = Wykonaj(_Tr, "INSERT INTO cdn.TraNag (Trn_Typ, Trn_Rodzaj, Trn_NumerNr, Trn_NumerPelny, Trn_DataDok, Trn_Bufor, Trn_PodmiotID, Trn_MagZrdId) " &
                                            "VALUES (@Typ, @Rodzaj, @Nr, @Numer, @Data, 0, @Podmiot, @Mag) RETURNING Trn_TrNID",
                                            "@Typ", TypDokumentu, "@Rodzaj", Rodzaj, "@Nr", _Nr, "@Numer", _Numer, "@Data", DataDok.Date,
                                            "@Podmiot", IdRekordu(Podmiot), "@Mag", IdRekordu(MagazynZrodlowy))
            For _Lp As Integer = 1 To Elementy.Lista.Count
                Elementy.Lista(_Lp - 1).Zapisz(_Tr, _TrNId, _Lp)
            Next
            Return _Numer
        End Function
    End Class

    Public Class ElementHaMag
        Friend ReadOnly Dokument As DokumentHaMag
        Friend TwrId As Integer
        Private _TowarKod As String
        Public Property IloscJM As Double
        Public Property JM As String
        Public Property CenaWWD As Decimal
        Public ReadOnly Property Dostawy As DostawyElemHaMag
        Public ReadOnly Property Atrybuty As Kolekcja(Of ElementAtrybutClass)

        Friend Sub New(_Dokument As DokumentHaMag)
            Dokument = _Dokument
            Dostawy = New DostawyElemHaMag(Me)
            Atrybuty = New Kolekcja(Of ElementAtrybutClass)(Function() New ElementAtrybutClass(Dokument.Sesja.Polaczenie))
        End Sub

        ''' <summary>The setter looks the item up by Twr_Kod (throws when there is none) and takes its unit.</summary>
        Public Property TowarKod As String
            Get
                Return _TowarKod
            End Get
            Set(value As String)
                Dim _W As DataRow = Wiersz(Dokument.Sesja.Polaczenie, "SELECT Twr_TwrId, Twr_Kod, Twr_JM FROM cdn.Towary WHERE Twr_Kod = @Kod",
                                           "towaru o kodzie '" & value & "'", "@Kod", value)
                TwrId = _W(0) : _TowarKod = _W(1) : JM = "" & _W(2)
            End Set
        End Property

        ''' <summary>Non-zero for goods, which go by deliveries. The database knows no services, so every item set counts.</summary>
        Public ReadOnly Property CzyMoznaDostawy As Integer
            Get
                Return If(TwrId > 0, 1, 0)
            End Get
        End Property

        ''' <summary>
        ''' Issue (RW): loads the item's deliveries with stock left in the document's source warehouse,
        ''' each at Ilosc 0, for the caller to choose from. A receipt makes its own with Dostawy.AddNew.
        ''' </summary>
        Public Sub UstawDostawy()
            If Dokument.TypDokumentu <> 304 Then Return
            For Each _W As DataRow In Tabela(Dokument.Sesja.Polaczenie, "SELECT TsD_TrSIdDost FROM cdn.Dostawy WHERE TsD_TwrId = @Twr AND TsD_MagId = @Mag AND TsD_Ilosc > 0 ORDER BY TsD_TrSIdDost",
                                             "@Twr", TwrId, "@Mag", IdRekordu(Dokument.MagazynZrodlowy)).Rows
                Dostawy.Lista.Add(New DostawaElemClass With {.IdDostawy = _W(0)})
            Next
        End Sub

        ''' <summary>Drops the loaded deliveries left at Ilosc 0; the chosen ones and the new ones stay.</summary>
        Public Sub UsunDostawy()
            Dostawy.Lista.RemoveAll(Function(d) d.IdDostawy > 0 AndAlso d.Ilosc = 0)
        End Sub

        ''' <summary>A new delivery for a receipt: slot N gets the N-th attribute that goes onto deliveries.</summary>
        Friend Function NowaDostawa() As DostawaElemClass
            Dim _D As New DostawaElemClass
            Dim _Def As DataTable = Tabela(Dokument.Sesja.Polaczenie, "SELECT DeA_DeAId FROM cdn.DefAtrybuty WHERE DeA_CzyPrzenosicNaDostawy = 1 ORDER BY DeA_DeAId")
            For _n As Integer = 1 To Math.Min(10, _Def.Rows.Count)
                _D.Cecha(_n, "_DeAId") = _Def.Rows(_n - 1)(0)
            Next
            Return _D
        End Function

        Friend Sub Zapisz(_Tr As SqlTransaction, TrNId As Integer, Lp As Integer)
            Dim _TrEId As Integer = Wykonaj(_Tr, "INSERT INTO cdn.TraElem (TrE_TrNId, TrE_Lp, TrE_TwrId, TrE_TwrKod, TrE_Ilosc, TrE_JM, TrE_Cena) " &
                                            "VALUES (@TrN, @Lp, @Twr, @Kod, @Ilosc, @JM, @Cena) RETURNING TrE_TrEID",
                                            "@TrN", TrNId, "@Lp", Lp, "@Twr", TwrId, "@Kod", _TowarKod, "@Ilosc", IloscJM, "@JM", JM, "@Cena", CenaWWD)
            For Each _D In Dostawy.Lista
                If _D.IdDostawy = 0 Then
                    ' Receipt: a new delivery with the element's quantity and price, and its features.
                    Dim _Dost As Integer = Wykonaj(_Tr, "INSERT INTO cdn.Dostawy (TsD_TwrId, TsD_MagId, TsD_TrNId, TsD_TrEId, TsD_Ilosc, TsD_Cena, TsD_Data) " &
                                                   "VALUES (@Twr, @Mag, @TrN, @TrE, @Ilosc, @Cena, @Data) RETURNING TsD_TrSIdDost",
                                                   "@Twr", TwrId, "@Mag", IdRekordu(Dokument.MagazynZrodlowy), "@TrN", TrNId, "@TrE", _TrEId,
                                                   "@Ilosc", IloscJM, "@Cena", CenaWWD, "@Data", Dokument.DataDok.Date)
                    For _n As Integer = 1 To 10
                        Dim _DeAId As Integer = _D.Cecha(_n, "_DeAId")
                        Dim _Wartosc As String = "" & _D.Cecha(_n, "_Wartosc")
                        Dim _Data As Date = _D.Cecha(_n, "_WartoscD")
                        If _Wartosc = "" AndAlso _Data <> Nothing Then _Wartosc = _Data.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                        If _DeAId > 0 AndAlso _Wartosc <> "" Then
                            Wykonaj(_Tr, "INSERT INTO cdn.DostawyCechy (TDC_TrSIdDost, TDC_DeAId, TDC_Wartosc) VALUES (@Dost, @DeA, @Wartosc)",
                                    "@Dost", _Dost, "@DeA", _DeAId, "@Wartosc", _Wartosc)
                        End If
                    Next
                ElseIf _D.Ilosc <> 0 Then
                    ' Issue: what is taken from which delivery; the delivery's stock goes down by as much.
                    Wykonaj(_Tr, "INSERT INTO cdn.TraSElem (TrS_TrEId, TrS_TrSIdDost, TrS_Ilosc) VALUES (@TrE, @Dost, @Ilosc)",
                            "@TrE", _TrEId, "@Dost", _D.IdDostawy, "@Ilosc", _D.Ilosc)
                    Wykonaj(_Tr, "UPDATE cdn.Dostawy SET TsD_Ilosc = TsD_Ilosc - @Ilosc WHERE TsD_TrSIdDost = @Dost", "@Ilosc", _D.Ilosc, "@Dost", _D.IdDostawy)
                End If
            Next
            For Each _A In Atrybuty.Lista
                Wykonaj(_Tr, "INSERT INTO cdn.TraElemAtr (TEA_TrEId, TEA_DeAId, TEA_Wartosc) VALUES (@TrE, @DeA, @Wartosc)",
                        "@TrE", _TrEId, "@DeA", _A.DeAId, "@Wartosc", _A.Wartosc)
            Next
        End Sub
    End Class

    ''' <summary>The element's deliveries: AddNew makes a new one (receipt), Item finds a loaded one (issue).</summary>
    Public Class DostawyElemHaMag
        Inherits Kolekcja(Of DostawaElemClass)
        Private ReadOnly _Element As ElementHaMag

        Friend Sub New(Element As ElementHaMag)
            MyBase.New(Function() Element.NowaDostawa())
            _Element = Element
        End Sub

        ''' <summary>The loaded delivery that matches the caller's filter on cdn.Dostawy (e.g. " TsD_TrSIdDost = 5"); throws when there is none.</summary>
        Public Function Item(Filtr As String) As DostawaElemClass
            Dim _Id As List(Of Integer) = Tabela(_Element.Dokument.Sesja.Polaczenie, "SELECT TsD_TrSIdDost FROM cdn.Dostawy WHERE TsD_TwrId = @Twr AND (" & Filtr & ")",
                                                 "@Twr", _Element.TwrId).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToList()
            Dim _D As DostawaElemClass = Lista.FirstOrDefault(Function(d) _Id.Contains(d.IdDostawy))
            If _D Is Nothing Then Throw New InvalidOperationException("Nie znaleziono dostawy towaru " & _Element.TowarKod & ": " & Filtr & ".")
            Return _D
        End Function
    End Class

    ''' <summary>
    ''' A delivery of an element. The caller reads the slots by name through reflection, so they are
    ''' properties: CechaN_DeAId (attribute of slot N, 0 = none), CechaN_Wartosc (text), CechaN_WartoscD (date).
    ''' </summary>
    Public Class DostawaElemClass
        ''' <summary>The delivery taken from (issue); 0 for a new delivery (receipt).</summary>
        Friend IdDostawy As Integer
        Public Property Ilosc As Double
        Public Property Cecha1_DeAId As Integer
        Public Property Cecha2_DeAId As Integer
        Public Property Cecha3_DeAId As Integer
        Public Property Cecha4_DeAId As Integer
        Public Property Cecha5_DeAId As Integer
        Public Property Cecha6_DeAId As Integer
        Public Property Cecha7_DeAId As Integer
        Public Property Cecha8_DeAId As Integer
        Public Property Cecha9_DeAId As Integer
        Public Property Cecha10_DeAId As Integer
        Public Property Cecha1_Wartosc As String
        Public Property Cecha2_Wartosc As String
        Public Property Cecha3_Wartosc As String
        Public Property Cecha4_Wartosc As String
        Public Property Cecha5_Wartosc As String
        Public Property Cecha6_Wartosc As String
        Public Property Cecha7_Wartosc As String
        Public Property Cecha8_Wartosc As String
        Public Property Cecha9_Wartosc As String
        Public Property Cecha10_Wartosc As String
        Public Property Cecha1_WartoscD As Date
        Public Property Cecha2_WartoscD As Date
        Public Property Cecha3_WartoscD As Date
        Public Property Cecha4_WartoscD As Date
        Public Property Cecha5_WartoscD As Date
        Public Property Cecha6_WartoscD As Date
        Public Property Cecha7_WartoscD As Date
        Public Property Cecha8_WartoscD As Date
        Public Property Cecha9_WartoscD As Date
        Public Property Cecha10_WartoscD As Date

        ''' <summary>Slot N's property by name, e.g. Cecha(2, "_WartoscD") is Cecha2_WartoscD.</summary>
        Friend Property Cecha(N As Integer, Pole As String) As Object
            Get
                Return CallByName(Me, "Cecha" & N & Pole, CallType.Get)
            End Get
            Set(value As Object)
                CallByName(Me, "Cecha" & N & Pole, CallType.Let, value)
            End Set
        End Property
    End Class

    ''' <summary>An attribute definition from cdn.DefAtrybuty. Format: 1 text, 2 number, 3 list, 4 date.</summary>
    Public Class DefAtrybutClass
        Public Property ID As Integer
        Public Property Kod As String
        Public Property Nazwa As String
        Public Property Format As Integer
    End Class

    Public Class ElementAtrybutClass
        Private ReadOnly _Polaczenie As String
        Private _DeAId As Integer
        Public Property DefAtrybut As DefAtrybutClass
        Public Property Wartosc As String

        Friend Sub New(Polaczenie As String)
            _Polaczenie = Polaczenie
        End Sub

        ''' <summary>The setter loads the definition (DefAtrybut); throws when there is none.</summary>
        Public Property DeAId As Integer
            Get
                Return _DeAId
            End Get
            Set(value As Integer)
                Dim _W As DataRow = Wiersz(_Polaczenie, "SELECT DeA_DeAId, DeA_Kod, DeA_Nazwa, DeA_Format FROM cdn.DefAtrybuty WHERE DeA_DeAId = @Id",
                                           "atrybutu o ID " & value, "@Id", value)
                DefAtrybut = New DefAtrybutClass With {.ID = _W(0), .Kod = "" & _W(1), .Nazwa = "" & _W(2), .Format = _W(3)}
                _DeAId = value
            End Set
        End Property
    End Class

End Namespace
