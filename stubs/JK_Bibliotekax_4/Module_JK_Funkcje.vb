' Stand-in for the maker's library JK_Bibliotekax_4 (not to be had): small helpers the program calls.
Imports System.Drawing.Imaging

Public Module Module_JK_Funkcje

    ''' <summary>
    ''' Does nothing; the program puts it where a branch has nothing to do.
    ''' </summary>
    Public Sub oo()
    End Sub

    ''' <summary>
    ''' A date from a Date, or from text as yyyy-MM-dd or in the current culture.
    ''' </summary>
    Public Function JK_Data_Parse(Wartosc As Object) As Date
        If TypeOf Wartosc Is Date Then Return Wartosc
        Dim _Data As Date
        If Date.TryParseExact(("" & Wartosc).Trim, {"yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, _Data) Then Return _Data
        Return CDate(Wartosc)
    End Function

    Public Class JK_Reduktor_Pamieci
        Public Shared Sub JK_Redukuj_Pamiec()
            GC.Collect()
        End Sub
    End Class

    ''' <summary>
    ''' Writes a JPEG copy of Folder &amp; Nazwa as Folder_Tymczasowy &amp; "_" &amp; Nazwa, lowering the
    ''' quality by Postep percent at a time until it is no larger than Docelowy_Rozmiar bytes.
    ''' </summary>
    Public Sub JK_Kompresuj_Zdjecie(Folder As String, Nazwa As String, Folder_Tymczasowy As String, Rozmiar As Integer, Docelowy_Rozmiar As Integer, Postep As Integer)
        Using _Zdjecie As New Bitmap(Folder & Nazwa)
            Dim _Jakosc As Long = 100
            Do
                _Jakosc = Math.Max(1, _Jakosc - Math.Max(1, Postep))
                Zapisz_Jpeg(_Zdjecie, Folder_Tymczasowy & "_" & Nazwa, _Jakosc)
            Loop While _Jakosc > 1 AndAlso New IO.FileInfo(Folder_Tymczasowy & "_" & Nazwa).Length > Docelowy_Rozmiar
        End Using
    End Sub

    ''' <summary>
    ''' Writes a copy of Folder &amp; Nazwa scaled into Szerokosc x Wysokosc (keeping its proportions,
    ''' or exactly those sizes when Oba_Wymiary) as Folder_Tymczasowy &amp; "_" &amp; Nazwa.
    ''' </summary>
    Public Sub JK_Kompresuj_Zdjecie_Do_Wymiarow(Folder As String, Nazwa As String, Folder_Tymczasowy As String, Rozmiar As Integer,
                                                Szerokosc As Integer, Wysokosc As Integer, Oba_Wymiary As Boolean, Postep As Integer)
        Using _Zdjecie As New Bitmap(Folder & Nazwa)
            Dim _Skala As Double = Math.Min(Szerokosc / _Zdjecie.Width, Wysokosc / _Zdjecie.Height)
            Dim _Rozmiar As Size = If(Oba_Wymiary, New Size(Szerokosc, Wysokosc), New Size(Math.Max(1, CInt(_Zdjecie.Width * _Skala)), Math.Max(1, CInt(_Zdjecie.Height * _Skala))))
            Using _Mniejsze As New Bitmap(_Zdjecie, _Rozmiar)
                Zapisz_Jpeg(_Mniejsze, Folder_Tymczasowy & "_" & Nazwa, 100 - Postep)
            End Using
        End Using
    End Sub

    Private Sub Zapisz_Jpeg(Zdjecie As Image, Plik As String, Jakosc As Long)
        Dim _Koder As ImageCodecInfo = ImageCodecInfo.GetImageEncoders.First(Function(k) k.FormatID = ImageFormat.Jpeg.Guid)
        Using _Parametry As New EncoderParameters(1)
            _Parametry.Param(0) = New EncoderParameter(Encoder.Quality, Jakosc)
            Zdjecie.Save(Plik, _Koder, _Parametry)
        End Using
    End Sub

End Module
