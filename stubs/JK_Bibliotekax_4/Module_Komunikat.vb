' Stand-in for the maker's library JK_Bibliotekax_4 (not to be had): the modal message window and the
' status window that lists what a long run does.

Public Module Module_Komunikat

    Public JK_Ikona_Tlo As Integer = 1
    Public JK_Ikona As Integer = 20

    ''' <summary>
    ''' A modal message; "|" in the text is a line break. Zamknij_Po_Sekundach above 0 closes it by
    ''' itself after that many seconds.
    ''' </summary>
    Public Sub JK_Komunikat(Ikona_Tlo As Integer, Ikona As Integer, Optional Tytul As String = "", Optional Tekst As String = "",
                            Optional p5 As Object = Nothing, Optional p6 As Object = Nothing, Optional p7 As Object = Nothing,
                            Optional p8 As Object = Nothing, Optional p9 As Object = Nothing, Optional p10 As Object = Nothing,
                            Optional p11 As Object = Nothing, Optional Zamknij_Po_Sekundach As Integer = 0)
        Using _Okno As New Form With {.Name = "JK_Komunikat", .Text = If(Tytul = "", Application.ProductName, Tytul),
                                      .StartPosition = FormStartPosition.CenterScreen, .Size = New Size(520, 320),
                                      .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
            Dim _Etykieta As New Label With {.Name = "Tekst", .Dock = DockStyle.Fill, .Padding = New Padding(12),
                                             .Text = (If(Tytul = "", "", Tytul & vbCrLf) & Tekst).Replace("|", vbCrLf)}
            Dim _OK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            _Okno.Controls.Add(_Etykieta)
            _Okno.Controls.Add(_OK)
            _Okno.AcceptButton = _OK
            If Zamknij_Po_Sekundach > 0 Then
                Dim _Zegar As New Timer With {.Interval = Zamknij_Po_Sekundach * 1000}
                AddHandler _Zegar.Tick, Sub()
                                            _Zegar.Stop()
                                            _Okno.Close()
                                        End Sub
                _Zegar.Start()
            End If
            _Okno.ShowDialog()
        End Using
    End Sub

End Module

Public Module Module_Status

    Public Form_Status_Status_Blad As Boolean = False
    Private _Okno_Statusu As Form
    Private _Lista As ListBox
    Private _Ostatni As Label

    ''' <summary>
    ''' Shows the status window (made on first use) and adds a line. A leading #S, #Z, #C or #P
    ''' colours the line and is not shown; #C marks an error and shows the whole list.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(Tekst As String)
        If _Okno_Statusu Is Nothing OrElse _Okno_Statusu.IsDisposed Then
            _Okno_Statusu = New Form With {.Name = "Form_Status", .Text = "Status", .Size = New Size(640, 360), .ShowInTaskbar = False}
            _Lista = New ListBox With {.Name = "Lista", .Dock = DockStyle.Fill, .DrawMode = DrawMode.OwnerDrawFixed}
            _Ostatni = New Label With {.Name = "Ostatni", .Dock = DockStyle.Top, .Height = 40}
            AddHandler _Lista.DrawItem, AddressOf Rysuj_Linie
            _Okno_Statusu.Controls.Add(_Lista)
            _Okno_Statusu.Controls.Add(_Ostatni)
        End If
        Dim _Kod As String = Kod_Koloru(Tekst)
        If _Kod = "#C" Then
            Form_Status_Status_Blad = True
            _Lista.Visible = True
        End If
        _Lista.Items.Add(Tekst)
        _Lista.TopIndex = _Lista.Items.Count - 1
        _Ostatni.Text = Tekst.Substring(_Kod.Length)
        If Not _Okno_Statusu.Visible Then _Okno_Statusu.Show()
        Application.DoEvents()
    End Sub

    Private Sub Rysuj_Linie(sender As Object, e As DrawItemEventArgs)
        If e.Index < 0 Then Exit Sub
        Dim _Tekst As String = _Lista.Items(e.Index)
        Dim _Kod As String = Kod_Koloru(_Tekst)
        Dim _Kolor As Color = If(_Kod = "", Color.Black, {Color.Blue, Color.Green, Color.Red, Color.Gray}("SZCP".IndexOf(_Kod(1))))
        e.DrawBackground()
        TextRenderer.DrawText(e.Graphics, _Tekst.Substring(_Kod.Length), e.Font, e.Bounds, _Kolor, TextFormatFlags.Left)
    End Sub

    ' The leading colour code of a line (#S, #Z, #C or #P), or "".
    Private Function Kod_Koloru(Tekst As String) As String
        Return If(Tekst.Length >= 2 AndAlso Tekst(0) = "#"c AndAlso "SZCP".Contains(Tekst(1)), Tekst.Substring(0, 2), "")
    End Function

    ''' <summary>
    ''' Written only while debugging.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis_Debug(Tekst As String)
        Debug.WriteLine(Tekst)
    End Sub

    Public Sub Form_Status_Kasuj_Poprzedne_Statusy()
        If _Lista IsNot Nothing Then _Lista.Items.Clear()
        Form_Status_Status_Blad = False
    End Sub

    ''' <summary>
    ''' Leaves only the latest line in view; an error line brings the list back.
    ''' </summary>
    Public Sub Form_Status_Opis_Ukryj_Liste()
        If _Lista IsNot Nothing Then _Lista.Visible = False
    End Sub

    Public Sub Form_Status_Zamknij_Okno()
        If _Okno_Statusu IsNot Nothing AndAlso Not _Okno_Statusu.IsDisposed Then _Okno_Statusu.Hide()
        If _Lista IsNot Nothing Then _Lista.Visible = True
    End Sub

    ''' <summary>
    ''' An error of a Catch: into the status window when _Bledy_Do_Statusu, else a message.
    ''' </summary>
    Public Sub _Bledy_Obsluga_Komunikatow_Catch(Tekst As String, ex As Exception, Ikona_Tlo As Integer, Ikona As Integer)
        If _Bledy_Do_Statusu Then
            Form_Status_Dodaj_Opis(Tekst & ex.Message)
        Else
            JK_Komunikat(Ikona_Tlo, Ikona, "Błąd", Tekst & ex.Message)
        End If
    End Sub

End Module
