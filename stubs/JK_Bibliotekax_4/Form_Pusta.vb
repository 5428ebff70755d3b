' Stand-in for the maker's library JK_Bibliotekax_4 (not to be had): the base window of the
' program, with the company list, the options control, the status bar and the settings window.

Public Class Form_Pusta
    Inherits Form

    Public WithEvents TSCB_Wielofirmowosc As New ToolStripComboBox With {.Name = "TSCB_Wielofirmowosc", .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
    Public TSL_Status As New ToolStripStatusLabel With {.Name = "TSL_Status", .Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Public TS_ProgressBar As New ToolStripProgressBar With {.Name = "TS_ProgressBar", .Style = ProgressBarStyle.Marquee, .Visible = False}
    ''' <summary>
    ''' Opens the settings window.
    ''' </summary>
    Public WithEvents _Form_Opcje As New Button With {.Name = "_Form_Opcje", .Text = "...", .Size = New Size(22, 20), .FlatStyle = FlatStyle.Flat}

    Public Sub New()
        Dim _Pasek As New ToolStrip With {.Name = "TS_Firma", .Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        _Pasek.Items.Add(New ToolStripLabel("Firma:"))
        _Pasek.Items.Add(TSCB_Wielofirmowosc)
        Dim _Status As New StatusStrip With {.Name = "SS_Status"}
        _Status.Items.Add(TSL_Status)
        _Status.Items.Add(TS_ProgressBar)
        Controls.Add(_Form_Opcje)
        Controls.Add(_Pasek)
        Controls.Add(_Status)
        _Form_Opcje.BringToFront()
    End Sub

    Private Sub _Form_Opcje_Click(sender As Object, e As EventArgs) Handles _Form_Opcje.Click
        Using _Okno As New Form_Opcje
            _Okno.ShowDialog(Me)
        End Using
    End Sub

End Class

''' <summary>
''' Lists the settings registered with MyApp_Par_Dodatkowe; a changed value is written where
''' Rejestr_Odczytaj reads it.
''' </summary>
Public Class Form_Opcje
    Inherits Form

    Public ReadOnly DGV_Opcje As New DataGridView With {.Name = "DGV_Opcje", .Dock = DockStyle.Fill, .AllowUserToAddRows = False,
                                                          .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
                                                          .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Public WithEvents Button_Zapisz As New Button With {.Name = "Button_Zapisz", .Text = "Zapisz", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Opcje"
        Size = New Size(760, 480)
        StartPosition = FormStartPosition.CenterParent
        DGV_Opcje.Columns.Add("Grupa", "Grupa")
        DGV_Opcje.Columns.Add("Nazwa", "Nazwa")
        DGV_Opcje.Columns.Add("Wartosc", "Wartość")
        DGV_Opcje.Columns("Grupa").ReadOnly = True
        DGV_Opcje.Columns("Nazwa").ReadOnly = True
        For Each _Parametr In MyApp_Par_Dodatkowe.Lista.OrderBy(Function(p) p.Grupa)
            DGV_Opcje.Rows.Add(_Parametr.Grupa, _Parametr.Nazwa, "" & Rejestr_Odczytaj(_Parametr.Nazwa))
        Next
        Controls.Add(DGV_Opcje)
        Controls.Add(Button_Zapisz)
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        DGV_Opcje.EndEdit()
        For Each _Wiersz As DataGridViewRow In DGV_Opcje.Rows
            If "" & _Wiersz.Cells("Wartosc").Value <> "" & Rejestr_Odczytaj(_Wiersz.Cells("Nazwa").Value) Then
                Rejestr_Zapisz(_Wiersz.Cells("Nazwa").Value, "" & _Wiersz.Cells("Wartosc").Value)
            End If
        Next
        Close()
    End Sub

End Class
