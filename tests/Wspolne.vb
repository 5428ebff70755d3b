' Shared by the tests: the stand-in database in its seed state, and one thread that runs the
' program's windows as its own message loop would, answering the modal windows as a user does.
Imports System.Threading

<CollectionDefinition("Program")>
Public Class Program_Kolekcja
    Implements ICollectionFixture(Of Program_Start)
End Class

Public Class Program_Start
    Public Sub New()
        Skrypt_Bazy("reset")
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\JK", False)
        Na_Watku_UI(Sub() Form31.Show())
    End Sub
End Class

Public Module Wspolne

    ''' <summary>
    ''' Texts of the messages the user was shown, in order.
    ''' </summary>
    Public Komunikaty As New List(Of String)
    ''' <summary>
    ''' The file the user picks in the next file dialog; Nothing cancels it.
    ''' </summary>
    Public Plik_Do_Wybrania As String
    ''' <summary>
    ''' Called with each settings window that opens.
    ''' </summary>
    Public Ustawienia_Zmien As Action(Of Form_Opcje)
    Private _Sterownik As Control

    Public Function Katalog_Danych(Plik As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", Plik)
    End Function

    ''' <summary>
    ''' Runs the stand-in SQL Server's script (start, stop, reset).
    ''' </summary>
    Public Sub Skrypt_Bazy(Polecenie As String)
        Dim _Katalog As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(_Katalog, "stubs/SqlServer/start.sh"))
            _Katalog = IO.Path.GetDirectoryName(_Katalog.TrimEnd("/"c))
        Loop
        Using _Proces = Process.Start(New ProcessStartInfo("bash", "stubs/SqlServer/start.sh " & Polecenie) With {.WorkingDirectory = _Katalog, .UseShellExecute = False})
            _Proces.WaitForExit()
            If _Proces.ExitCode <> 0 Then Throw New Exception("start.sh " & Polecenie & ": " & _Proces.ExitCode)
        End Using
    End Sub

    ''' <summary>
    ''' Runs Akcja on the windows' thread and waits for it; its exception comes back here.
    ''' </summary>
    Public Sub Na_Watku_UI(Akcja As Action)
        If _Sterownik Is Nothing Then
            Dim _Gotowy As New ManualResetEvent(False)
            Dim _Watek As New Thread(Sub()
                                         _Sterownik = New Control
                                         _Sterownik.CreateControl()
                                         Dim _Zegar As New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                                         AddHandler _Zegar.Tick, AddressOf Odpowiedz_Oknom
                                         _Gotowy.Set()
                                         Application.Run()
                                     End Sub) With {.IsBackground = True}
            _Watek.SetApartmentState(ApartmentState.STA)
            _Watek.Start()
            _Gotowy.WaitOne()
        End If
        Dim _Blad As Exception = Nothing
        _Sterownik.Invoke(Sub()
                              Try
                                  Akcja()
                              Catch ex As Exception
                                  _Blad = ex
                              End Try
                          End Sub)
        If _Blad IsNot Nothing Then Throw New Exception(_Blad.ToString, _Blad)
    End Sub

    ''' <summary>
    ''' The user's answer to a modal window: a message is read and closed, a file is picked, the
    ''' settings are changed.
    ''' </summary>
    Private Sub Odpowiedz_Oknom(sender As Object, e As EventArgs)
        For Each _Okno As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not _Okno.Visible Then Continue For
            If _Okno.Name = "JK_Komunikat" Then
                Komunikaty.Add(_Okno.Controls("Tekst").Text)
                _Okno.Close()
            ElseIf TypeOf _Okno Is Form_Opcje AndAlso Ustawienia_Zmien IsNot Nothing Then
                Ustawienia_Zmien(_Okno)
                Ustawienia_Zmien = Nothing
            ElseIf TypeOf _Okno.AcceptButton Is Button AndAlso _Okno.Controls.OfType(Of ComboBox).Any(Function(c) c.Text = pOpenFileDialog.FileName) Then
                ' The file dialog: the file name is typed and opened, or the dialog is cancelled.
                If Plik_Do_Wybrania Is Nothing Then
                    CType(_Okno.CancelButton, Button).PerformClick()
                Else
                    _Okno.Controls.OfType(Of ComboBox).First(Function(c) c.Text = pOpenFileDialog.FileName).Text = Plik_Do_Wybrania
                    CType(_Okno.AcceptButton, Button).PerformClick()
                End If
            End If
        Next
    End Sub

End Module

Public Module Wspolne_Siatka

    ''' <summary>
    ''' A left click on a grid cell, or on a column header when Wiersz is -1.
    ''' </summary>
    Public Sub Kliknij(Kolumna As String, Wiersz As Integer)
        Dim _Argumenty As New DataGridViewCellMouseEventArgs(Form31.DGV_Towary.Columns(Kolumna).Index, Wiersz, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
        Dim _Metoda As String = If(Wiersz < 0, "OnColumnHeaderMouseClick", "OnCellMouseClick")
        GetType(DataGridView).GetMethod(_Metoda, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Form31.DGV_Towary, {_Argumenty})
    End Sub

    ''' <summary>
    ''' The user leaves a control, which raises its LostFocus.
    ''' </summary>
    Public Sub Opusc(Kontrolka As Control)
        GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Kontrolka, {EventArgs.Empty})
    End Sub

    Public Function Wiersze() As JK_Module_Towary.Pozycje_Obiekt_Wlasny_Class.Pozycja_Obiekt_Wlasny_Class()
        Return If(___Pozycje_Obiekt_Wlasny_Class.Pozycje_Obiekt_Wlasny, {})
    End Function

End Module
