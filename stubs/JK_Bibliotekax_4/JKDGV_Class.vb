' Part of the stand-in for the maker's library JK_Bibliotekax_4 (not to be had): the grid helper that
' shows an array of row objects in a DataGridView, with ticks, a text filter, column menu and editing.
Imports System.Reflection

Public Class JKDGV_Class

    Public Enum DataSource_Type_Enum
        Pozycje_Obiektu_Wlasnego
    End Enum

    ''' <summary>The grid's columns. Made by the program first, filled by the JKDGV_Class constructor.</summary>
    Public Class Kolumny_Class
        Public Kolumny As New List(Of Kolumna_Class)

        Public Class Kolumna_Class
            Public Enum SQL_DataColumn_Typ_Danych_Enum
                Tekst
                Liczba
                Data
            End Enum
            Public SQL_DataColumn_Alias As String
            Public DGV_ColumnHeaderText As String
            ' Never shown and never offered in the grid's menu.
            Public DGV_Zablokuj_Pokazanie_Kolumny As Boolean
            Public DGV_Widoczna As Boolean
            Public DGV_TylkoDoOdczytu As Boolean = True
            Public DGV_WrapMode As Boolean
            Public DGV_Display_Format As String = ""
            Public DGV_CellAlignment As DataGridViewContentAlignment = DataGridViewContentAlignment.NotSet
            Public SQL_DataColumn_Typ_Danych As SQL_DataColumn_Typ_Danych_Enum = SQL_DataColumn_Typ_Danych_Enum.Tekst
            ' The row object's field (Nothing for the grid's own columns) and its type (without Nullable).
            Friend _Pole As FieldInfo
            Friend _Typ As Type

            ''' <summary>Puts the Kolumna's state onto the grid column of the same name, when there is one.</summary>
            Friend Sub Zastosuj(DGV As DataGridView)
                If DGV Is Nothing OrElse Not DGV.Columns.Contains(SQL_DataColumn_Alias) Then Exit Sub
                With DGV.Columns(SQL_DataColumn_Alias)
                    .Visible = DGV_Widoczna And Not DGV_Zablokuj_Pokazanie_Kolumny
                    ' The tick column shows no header text; its Kolumna keeps "Column_CheckBox".
                    .HeaderText = If(SQL_DataColumn_Alias = "Column_CheckBox", "", DGV_ColumnHeaderText)
                    .ReadOnly = DGV_TylkoDoOdczytu
                End With
                ' Mono's AutoSize header height ignores line breaks ("12" & vbNewLine & "ID" shows "12"
                ' only), so the height is set for the shown header with the most lines.
                Dim _Linie = DGV.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible) _
                    .Select(Function(c) c.HeaderText.Split(CChar(vbLf)).Length).DefaultIfEmpty(1).Max
                DGV.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
                DGV.ColumnHeadersHeight = _Linie * DGV.Font.Height + 10
            End Sub
        End Class

        Friend Function Kolumna(_Alias As String) As Kolumna_Class
            Return Kolumny.Find(Function(k) k.SQL_DataColumn_Alias = _Alias)
        End Function

        ''' <summary>
        ''' Changes a column by position: 3rd shown, 8th header text, 10th blocked, 11th read-only,
        ''' 12th data type. The 4th-7th and 9th are not used. Nothing = not given; unknown alias = no-op.
        ''' </summary>
        Public Sub Zmien_Parametry_Kolumny(DGV As DataGridView, _Alias As String, Optional Widoczna As Object = Nothing,
                Optional p4 As Object = Nothing, Optional p5 As Object = Nothing, Optional p6 As Object = Nothing,
                Optional p7 As Object = Nothing, Optional HeaderText As Object = Nothing, Optional p9 As Object = Nothing,
                Optional Zablokuj_Pokazanie As Object = Nothing, Optional TylkoDoOdczytu As Object = Nothing,
                Optional Typ_Danych As Object = Nothing)
            Dim _Kol = Kolumna(_Alias)
            If _Kol Is Nothing Then Exit Sub
            If Widoczna IsNot Nothing Then _Kol.DGV_Widoczna = CBool(Widoczna)
            If HeaderText IsNot Nothing Then _Kol.DGV_ColumnHeaderText = CStr(HeaderText)
            If Zablokuj_Pokazanie IsNot Nothing Then _Kol.DGV_Zablokuj_Pokazanie_Kolumny = CBool(Zablokuj_Pokazanie)
            If TylkoDoOdczytu IsNot Nothing Then _Kol.DGV_TylkoDoOdczytu = CBool(TylkoDoOdczytu)
            If Typ_Danych IsNot Nothing Then _Kol.SQL_DataColumn_Typ_Danych = CType(Typ_Danych, Kolumna_Class.SQL_DataColumn_Typ_Danych_Enum)
            _Kol.Zastosuj(DGV)
        End Sub
    End Class

    ''' <summary>What GetChecked_Dictionary hands back for each ticked row.</summary>
    Public Class JK_Dictionary_DataGridViewRow
        Public Class DataGridViewRow_DataRow_Class
            Public Column_Guid_Value As Guid
        End Class
    End Class

    Private Const _TICK As String = "Column_CheckBox"
    Private Const _ID As String = "Column_ID_AutoIncrement"

    Private _DGV As DataGridView
    Private _Kolumny As Kolumny_Class
    Private _CheckBox_Edycja As CheckBox
    Private _TextBox As TextBox
    Private _CheckBox_AutoSzukanie As CheckBox
    Private _Dane As Array              ' the row objects last given
    Private _Widok As DataView          ' over a DataTable rebuilt from _Dane on every refresh
    Private _Where As String = ""
    Private _Ladowanie As Boolean       ' True while ticks are set in bulk
    Private _Menu As New ContextMenuStrip
    Private _Ukryj_Tylko_Odczyt As Boolean
    Private _EnabledAfterCheck As New List(Of Control)

    ''' <summary>
    ''' Builds one column per public field of Dane's element type, plus the tick column and the row
    ''' number, and binds Dane. The arguments without a name here are accepted and not used.
    ''' </summary>
    Public Sub New(DGV As DataGridView, Kolumny As Kolumny_Class, CheckBox_Edycja As CheckBox, Button_Filtruj As Button,
                   Button_FiltrujKasuj As Button, TextBox As TextBox, CheckBox_AutoSzukanie As CheckBox, Button_Odswiez As Button,
                   p9 As Boolean, p10 As Object, p11 As Object, p12 As Object, p13 As Object, p14 As Object,
                   DataSource_Type As DataSource_Type_Enum, p16 As Object, p17 As String, p18 As String, p19 As String,
                   p20 As Boolean, p21 As Integer, p22 As Object, Dane As Array)
        _DGV = DGV : _Kolumny = Kolumny : _CheckBox_Edycja = CheckBox_Edycja
        _TextBox = TextBox : _CheckBox_AutoSzukanie = CheckBox_AutoSzukanie

        ' The tick column (ticked by this class's own click handler, so read-only for the grid) and the row number.
        _Kolumny.Kolumny.Clear()
        _Kolumny.Kolumny.Add(New Kolumny_Class.Kolumna_Class With {.SQL_DataColumn_Alias = _TICK, .DGV_ColumnHeaderText = _TICK,
                             .DGV_Widoczna = True, ._Typ = GetType(Boolean)})
        _Kolumny.Kolumny.Add(New Kolumny_Class.Kolumna_Class With {.SQL_DataColumn_Alias = _ID, .DGV_ColumnHeaderText = _ID,
                             .DGV_Zablokuj_Pokazanie_Kolumny = True, ._Typ = GetType(Integer)})

        ' Fields by KolejnoscUzyciaPola (none = 0), then by declaration order (metadata token).
        Dim _Pola = Dane.GetType().GetElementType().GetFields(BindingFlags.Public Or BindingFlags.Instance) _
            .OrderBy(Function(f) If(CType(Attribute.GetCustomAttribute(f, GetType(KolejnoscUzyciaPola)), KolejnoscUzyciaPola)?.Kolejnosc, 0)) _
            .ThenBy(Function(f) f.MetadataToken)
        For Each _Pole In _Pola
            ' A field without the attribute gets the attribute's defaults: hidden, read-only.
            Dim _Atr = If(CType(Attribute.GetCustomAttribute(_Pole, GetType(Attribute_Parametry_Struktury)), Attribute_Parametry_Struktury),
                          New Attribute_Parametry_Struktury)
            Dim _Typ = If(Nullable.GetUnderlyingType(_Pole.FieldType), _Pole.FieldType)
            Dim _Kol As New Kolumny_Class.Kolumna_Class With {
                .SQL_DataColumn_Alias = _Pole.Name, .DGV_ColumnHeaderText = If(_Atr.DGV_ColumnHeaderText, _Pole.Name),
                .DGV_Widoczna = _Atr.DGV_DomyslnieWidoczna, .DGV_Zablokuj_Pokazanie_Kolumny = _Atr.DGV_Zablokuj_Pokazanie_Kolumny,
                .DGV_TylkoDoOdczytu = _Atr.DGV_TylkoDoOdczytu, .DGV_WrapMode = _Atr.DGV_WrapMode,
                .DGV_Display_Format = If(_Atr.DGV_Display_Format, ""), .DGV_CellAlignment = _Atr.DGV_CellAlignment,
                ._Pole = _Pole, ._Typ = _Typ}
            _Kolumny.Kolumny.Add(_Kol)
        Next

        ' The grid's own columns, bound by name.
        _DGV.AutoGenerateColumns = False
        ' Mono paints no cell text in rows lower than the font height + 5 (the program's grid has 16).
        _DGV.RowTemplate.Height = Math.Max(_DGV.RowTemplate.Height, _DGV.Font.Height + 5)
        _DGV.DataSource = Nothing
        _DGV.Columns.Clear()
        For Each _Kol In _Kolumny.Kolumny
            Dim _Kolumna As DataGridViewColumn = If(_Kol._Typ Is GetType(Boolean), New DataGridViewCheckBoxColumn, New DataGridViewTextBoxColumn)
            _Kolumna.Name = _Kol.SQL_DataColumn_Alias
            _Kolumna.DataPropertyName = _Kol.SQL_DataColumn_Alias
            _Kolumna.DefaultCellStyle.Format = _Kol.DGV_Display_Format
            _Kolumna.DefaultCellStyle.Alignment = _Kol.DGV_CellAlignment
            If _Kol.DGV_WrapMode Then _Kolumna.DefaultCellStyle.WrapMode = DataGridViewTriState.True
            If _Kol.SQL_DataColumn_Alias = _TICK Then _Kolumna.Width = 30
            _DGV.Columns.Add(_Kolumna)
            _Kol.Zastosuj(_DGV)
        Next

        AddHandler _DGV.CellMouseClick, AddressOf DGV_CellMouseClick
        AddHandler _DGV.ColumnHeaderMouseClick, AddressOf DGV_ColumnHeaderMouseClick
        AddHandler _DGV.DataError, Sub(s, e) e.ThrowException = False
        ' Cells are edited only while CheckBox_Edycja is Checked. Mono starts an edit on a keystroke
        ' even in EditProgrammatically mode, so the edit is refused in CellBeginEdit instead.
        _DGV.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        AddHandler _DGV.CellBeginEdit, Sub(s, e) e.Cancel = Not _CheckBox_Edycja.Checked
        AddHandler _TextBox.TextChanged, Sub() If _CheckBox_AutoSzukanie.Checked Then Filtruj()
        AddHandler Button_Filtruj.Click, Sub() Filtruj()
        AddHandler Button_FiltrujKasuj.Click, Sub()
                                                  _TextBox.Text = ""
                                                  Filtruj()
                                              End Sub
        AddHandler Button_Odswiez.Click, Sub() Odswiez_DGV(False, Nothing)
        AddHandler _Menu.Opening, Sub() Menu_Buduj()
        Menu_Buduj()
        _DGV.ContextMenuStrip = _Menu

        Odswiez_DGV(True, Dane)
    End Sub

    ''' <summary>A DataView RowFilter expression applied with the text filter, e.g. " TowarID &lt;= 0 ".</summary>
    Public Property DataSource_Where As String
        Get
            Return _Where
        End Get
        Set(value As String)
            _Where = If(value, "")
            Filtruj()
        End Set
    End Property

    Public Sub Ukryj_Kolumne(_Alias As String)
        Ustaw_Widocznosc(_Alias, False)
    End Sub

    ''' <summary>A blocked column stays hidden.</summary>
    Public Sub Pokaz_Kolumne(_Alias As String)
        Ustaw_Widocznosc(_Alias, True)
    End Sub

    Private Sub Ustaw_Widocznosc(_Alias As String, Widoczna As Boolean)
        Dim _Kol = _Kolumny.Kolumna(_Alias)
        If _Kol Is Nothing Then Exit Sub
        _Kol.DGV_Widoczna = Widoczna
        _Kol.Zastosuj(_DGV)
    End Sub

    ''' <summary>Sets the grid header and the Kolumna's DGV_ColumnHeaderText.</summary>
    Public Sub Ustaw_HeaderText_Kolumny(_Alias As String, Tekst As String)
        Dim _Kol = _Kolumny.Kolumna(_Alias)
        If _Kol Is Nothing Then Exit Sub
        _Kol.DGV_ColumnHeaderText = Tekst
        _Kol.Zastosuj(_DGV)
    End Sub

    Public Sub Ukryj_Menu_Tylko_Odczyt_Danych()
        _Ukryj_Tylko_Odczyt = True
        Menu_Buduj()
    End Sub

    ''' <summary>The control is Enabled only while at least one shown row is ticked.</summary>
    Public Sub Dodaj_Control_Do_EnabledAfterCheck(Kontrolka As Control)
        _EnabledAfterCheck.Add(Kontrolka)
        Ustaw_EnabledAfterCheck()
    End Sub

    ''' <summary>
    ''' Nowe = True: Dane (Nothing = no rows) becomes the rows. Nowe = False with Dane Nothing: the
    ''' current objects are read again. Ticks are kept by the objects' GUID; the filter is applied.
    ''' </summary>
    Public Sub Odswiez_DGV(Nowe As Boolean, Dane As Array)
        If Nowe OrElse Dane IsNot Nothing Then _Dane = Dane
        Dim _Zaznaczone As New HashSet(Of Guid)
        If _Widok IsNot Nothing Then
            For Each _Wiersz As DataRow In _Widok.Table.Rows
                If CBool(_Wiersz(_TICK)) AndAlso Not IsDBNull(_Wiersz("GUID")) Then _Zaznaczone.Add(CType(_Wiersz("GUID"), Guid))
            Next
        End If

        ' Field columns are of type Object: the grid hands typed text over as it is (Mono raises no
        ' CellParsing) and ColumnChanging turns it into the field's type.
        Dim _Tabela As New DataTable
        For Each _Kol In _Kolumny.Kolumny
            _Tabela.Columns.Add(_Kol.SQL_DataColumn_Alias, If(_Kol._Pole Is Nothing, _Kol._Typ, GetType(Object)))
        Next
        Dim _Nr As Integer = 0
        If _Dane IsNot Nothing Then
            For Each _Obiekt In _Dane
                If _Obiekt Is Nothing Then Continue For
                _Nr += 1
                Dim _Wiersz = _Tabela.NewRow
                For Each _Kol In _Kolumny.Kolumny
                    If _Kol._Pole IsNot Nothing Then _Wiersz(_Kol.SQL_DataColumn_Alias) = If(_Kol._Pole.GetValue(_Obiekt), DBNull.Value)
                Next
                _Wiersz(_ID) = _Nr
                _Wiersz(_TICK) = Not IsDBNull(_Wiersz("GUID")) AndAlso _Zaznaczone.Contains(CType(_Wiersz("GUID"), Guid))
                _Tabela.Rows.Add(_Wiersz)
            Next
        End If
        _Tabela.AcceptChanges()
        AddHandler _Tabela.ColumnChanging, AddressOf Tabela_ColumnChanging
        AddHandler _Tabela.ColumnChanged, AddressOf Tabela_ColumnChanged

        ' A new view keeps the grid's sort.
        Dim _Sort = If(_Widok Is Nothing, "", _Widok.Sort)
        _Widok = New DataView(_Tabela) With {.AllowNew = False, .Sort = _Sort}
        _DGV.DataSource = _Widok
        Filtruj()
    End Sub

    ''' <summary>The ticked rows that pass the filter; key = row number, value carries the object's GUID.</summary>
    Public Function GetChecked_Dictionary() As Dictionary(Of Integer, JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class)
        Dim _Wynik As New Dictionary(Of Integer, JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class)
        If _Widok Is Nothing Then Return _Wynik
        For Each _Wiersz As DataRowView In _Widok
            If CBool(_Wiersz(_TICK)) Then
                _Wynik(CInt(_Wiersz(_ID))) = New JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class With {
                    .Column_Guid_Value = If(IsDBNull(_Wiersz("GUID")), Guid.Empty, CType(_Wiersz("GUID"), Guid))}
            End If
        Next
        Return _Wynik
    End Function

    ''' <summary>
    ''' RowFilter = DataSource_Where AND the text filter. A row passes the text filter when any shown
    ''' column's displayed text contains the typed text (case-insensitive); the passing rows are
    ''' listed by row number.
    ''' </summary>
    Private Sub Filtruj()
        If _Widok Is Nothing Then Exit Sub
        Dim _Warunek As String = If(_Where.Trim = "", "", "(" & _Where & ")")
        Dim _Szukaj As String = _TextBox.Text.Trim
        If _Szukaj <> "" Then
            Dim _Kol_Widoczne = _Kolumny.Kolumny.Where(Function(k) k.SQL_DataColumn_Alias <> _TICK AndAlso _DGV.Columns(k.SQL_DataColumn_Alias).Visible).ToList
            Dim _Numery As New List(Of String) From {"0"}    ' numbers start at 1, so 0 keeps IN () valid
            For Each _Wiersz As DataRow In _Widok.Table.Rows
                For Each _Kol In _Kol_Widoczne
                    Dim _Wartosc = _Wiersz(_Kol.SQL_DataColumn_Alias)
                    Dim _Tekst As String = If(TypeOf _Wartosc Is IFormattable AndAlso _Kol.DGV_Display_Format <> "",
                        DirectCast(_Wartosc, IFormattable).ToString(_Kol.DGV_Display_Format, Nothing), Convert.ToString(_Wartosc))
                    If _Tekst.IndexOf(_Szukaj, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                        _Numery.Add(CStr(_Wiersz(_ID)))
                        Exit For
                    End If
                Next
            Next
            _Warunek &= If(_Warunek = "", "", " AND ") & _ID & " IN (" & String.Join(",", _Numery) & ")"
        End If
        _Widok.RowFilter = _Warunek
        Ustaw_EnabledAfterCheck()
    End Sub

    Private Sub Ustaw_EnabledAfterCheck()
        Dim _Jest As Boolean = _Widok IsNot Nothing AndAlso _Widok.Cast(Of DataRowView).Any(Function(r) CBool(r(_TICK)))
        For Each _Kontrolka In _EnabledAfterCheck
            _Kontrolka.Enabled = _Jest
        Next
    End Sub

    ''' <summary>One checkable item per column that is not blocked (show/hide), then "Tylko odczyt danych".</summary>
    Private Sub Menu_Buduj()
        _Menu.Items.Clear()
        For Each _Kol In _Kolumny.Kolumny.Where(Function(k) Not k.DGV_Zablokuj_Pokazanie_Kolumny AndAlso k.SQL_DataColumn_Alias <> _TICK)
            Dim _Alias = _Kol.SQL_DataColumn_Alias
            Dim _Pozycja As New ToolStripMenuItem(_Kol.DGV_ColumnHeaderText.Replace(vbCr, " ").Replace(vbLf, "")) With {.Checked = _Kol.DGV_Widoczna}
            AddHandler _Pozycja.Click, Sub()
                                           If _Pozycja.Checked Then Ukryj_Kolumne(_Alias) Else Pokaz_Kolumne(_Alias)
                                       End Sub
            _Menu.Items.Add(_Pozycja)
        Next
        If _Ukryj_Tylko_Odczyt Then Exit Sub
        _Menu.Items.Add(New ToolStripSeparator)
        Dim _Odczyt As New ToolStripMenuItem("Tylko odczyt danych") With {.Checked = Not _CheckBox_Edycja.Checked}
        AddHandler _Odczyt.Click, Sub() _CheckBox_Edycja.Checked = Not _CheckBox_Edycja.Checked
        _Menu.Items.Add(_Odczyt)
    End Sub

    ''' <summary>A click in a cell of the tick column ticks or unticks the row.</summary>
    Private Sub DGV_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse e.Button <> MouseButtons.Left OrElse _DGV.Columns(e.ColumnIndex).Name <> _TICK Then Exit Sub
        Dim _Wiersz = DirectCast(_DGV.Rows(e.RowIndex).DataBoundItem, DataRowView).Row
        _Wiersz(_TICK) = Not CBool(_Wiersz(_TICK))
    End Sub

    ''' <summary>A click on the tick column's header ticks all shown rows, or unticks them when all were ticked.</summary>
    Private Sub DGV_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
        If e.ColumnIndex < 0 OrElse e.Button <> MouseButtons.Left OrElse _DGV.Columns(e.ColumnIndex).Name <> _TICK Then Exit Sub
        Dim _Wiersze = _Widok.Cast(Of DataRowView).Select(Function(r) r.Row).ToList
        Dim _Wszystkie As Boolean = _Wiersze.All(Function(r) CBool(r(_TICK)))
        _Ladowanie = True
        For Each _Wiersz In _Wiersze
            _Wiersz(_TICK) = Not _Wszystkie
        Next
        _Ladowanie = False
        Ustaw_EnabledAfterCheck()
    End Sub

    ''' <summary>
    ''' A value put into a field column (e.g. the text typed in a cell) becomes a value of the field's
    ''' type (an Object field: of its current value's type); when it cannot, the cell keeps its value.
    ''' </summary>
    Private Sub Tabela_ColumnChanging(sender As Object, e As DataColumnChangeEventArgs)
        Dim _Kol = _Kolumny.Kolumna(e.Column.ColumnName)
        If _Kol Is Nothing OrElse _Kol._Pole Is Nothing Then Exit Sub
        Dim _Stara = e.Row(e.Column)
        Dim _Typ = _Kol._Pole.FieldType
        If _Typ Is GetType(Object) AndAlso Not IsDBNull(_Stara) Then _Typ = _Stara.GetType
        Try
            e.ProposedValue = If(Konwertuj(e.ProposedValue, _Typ), DBNull.Value)
        Catch
            e.ProposedValue = _Stara
        End Try
    End Sub

    ''' <summary>A changed cell is written into the field of the object(s) with the row's GUID.</summary>
    Private Sub Tabela_ColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        If e.Column.ColumnName = _TICK Then
            If Not _Ladowanie Then Ustaw_EnabledAfterCheck()
            Exit Sub
        End If
        Dim _Kol = _Kolumny.Kolumna(e.Column.ColumnName)
        If _Kol Is Nothing OrElse _Kol._Pole Is Nothing OrElse _Dane Is Nothing Then Exit Sub
        For Each _Obiekt In _Dane
            If _Obiekt IsNot Nothing AndAlso Equals(_Obiekt.GUID, e.Row("GUID")) Then
                _Kol._Pole.SetValue(_Obiekt, Konwertuj(e.ProposedValue, _Kol._Pole.FieldType))
            End If
        Next
    End Sub

    ''' <summary>Value to type Typ (Nullable and enums included); DBNull and blank text give Nothing.</summary>
    Private Shared Function Konwertuj(Wartosc As Object, Typ As Type) As Object
        If Wartosc Is Nothing OrElse IsDBNull(Wartosc) Then Return Nothing
        Dim _Typ = If(Nullable.GetUnderlyingType(Typ), Typ)
        If _Typ Is GetType(Object) OrElse _Typ.IsInstanceOfType(Wartosc) Then Return Wartosc
        If TypeOf Wartosc Is String Then
            Dim _Tekst = CStr(Wartosc).Trim
            If _Tekst = "" Then Return Nothing
            If _Typ.IsEnum Then Return [Enum].Parse(_Typ, _Tekst, True)
            If _Typ Is GetType(Guid) Then Return New Guid(_Tekst)
            ' Formatted numbers ("1 234,5000") carry spaces as group separators.
            If _Typ.IsPrimitive OrElse _Typ Is GetType(Decimal) Then Wartosc = _Tekst.Replace(" ", "").Replace(ChrW(160), "")
        ElseIf _Typ.IsEnum Then
            Return [Enum].ToObject(_Typ, Wartosc)
        End If
        Return CTypeDynamic(Wartosc, _Typ)
    End Function

End Class
