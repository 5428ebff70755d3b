' Replacement for the Excel OLE DB provider (Microsoft.ACE.OLEDB.12.0), because Mono has none.
' Declared in namespace JK_Aktualizacja_Cech, so these classes win over Imports System.Data.OleDb.
' Reads the sheet named in "SELECT * FROM [name$]" from the connection string's Data Source with
' ExcelDataReader (.xlsx and .xls); HDR=YES: the first row gives the column names.
Public Class OleDbConnection
    Public ReadOnly Plik As String

    Public Sub New(connStr As String)
        Plik = Text.RegularExpressions.Regex.Match(connStr, "Data Source=([^;]*)", Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value.Trim
    End Sub

    Public Sub Open()
        ' Only checks that the file exists and throws FileNotFoundException, while the real
        ' OleDbConnection.Open throws OleDbException when the provider cannot open the source.
        If Not File.Exists(Plik) Then Throw New FileNotFoundException("Could not find file '" & Plik & "'.", Plik)
    End Sub

    ''' <summary>
    ''' Empty here, as is Dispose, while the real Close releases the provider connection; Fill opens
    ''' the file itself.
    ''' </summary>
    Public Sub Close()
    End Sub

    Public Sub Dispose()
    End Sub
End Class

Public Class OleDbCommand
    Public ReadOnly Sql As String, Polaczenie As OleDbConnection

    Public Sub New(sql As String, conn As OleDbConnection)
        Me.Sql = sql : Polaczenie = conn
    End Sub

    Public Sub Dispose()
    End Sub
End Class

Public Class OleDbDataAdapter
    Private ReadOnly _Cmd As OleDbCommand

    Public Sub New(cmd As OleDbCommand)
        _Cmd = cmd
    End Sub

    ''' <summary>Fills the table with the sheet's rows (empty rows skipped); returns the row count.</summary>
    Public Function Fill(tabela As DataTable) As Integer
        Dim _Arkusz As String = Text.RegularExpressions.Regex.Match(_Cmd.Sql, "\[(.*)\$\]").Groups(1).Value
        Using _Strumien As New FileStream(_Cmd.Polaczenie.Plik, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
              _Czytnik As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateReader(_Strumien)
            Do Until String.Equals(_Czytnik.Name, _Arkusz, StringComparison.OrdinalIgnoreCase)
                If Not _Czytnik.NextResult() Then Throw New InvalidOperationException("Nie znaleziono arkusza '" & _Arkusz & "' w pliku " & Path.GetFileName(_Cmd.Polaczenie.Plik) & ".")
            Loop
            Dim _Kolumny As DataColumn() = Nothing, _Ile As Integer = 0
            While _Czytnik.Read()
                Dim _Wiersz(_Czytnik.FieldCount - 1) As Object, _Pusty As Boolean = True
                For i As Integer = 0 To _Wiersz.Length - 1
                    Dim _W As Object = _Czytnik.GetValue(i)
                    If _W Is Nothing OrElse "".Equals(_W) Then
                        _W = DBNull.Value
                    ElseIf Not (TypeOf _W Is String OrElse TypeOf _W Is Date OrElse TypeOf _W Is Boolean) Then
                        _W = Convert.ToDouble(_W)
                    End If
                    _Wiersz(i) = _W : _Pusty = _Pusty And _W Is DBNull.Value
                Next
                If _Pusty Then Continue While
                If _Kolumny Is Nothing Then
                    ReDim _Kolumny(_Wiersz.Length - 1)
                    For i As Integer = 0 To _Wiersz.Length - 1
                        Dim _Nazwa As String = If(_Wiersz(i) Is DBNull.Value, "F" & (i + 1), CStr(_Wiersz(i)).Replace(".", "#"))
                        ' Columns are always of type Object, while the ACE provider gives typed
                        ' columns.
                        _Kolumny(i) = If(tabela.Columns(_Nazwa), tabela.Columns.Add(_Nazwa, GetType(Object)))
                    Next
                Else
                    Dim _R As DataRow = tabela.NewRow()
                    For i As Integer = 0 To Math.Min(_Wiersz.Length, _Kolumny.Length) - 1
                        _R(_Kolumny(i)) = _Wiersz(i)
                    Next
                    tabela.Rows.Add(_R) : _Ile += 1
                End If
            End While
            Return _Ile
        End Using
    End Function

    Public Sub Dispose()
    End Sub
End Class
