' Plain stand-in for the ERP's COM API (the host program, not to be had), working on the company database through the SQL Server stand-in.
' CDNBase: login, sessions, the counterparty and warehouse look-ups, and the SQL helpers of the stand-in.

''' <summary>
''' SQL helpers. Values always go in as parameters, given as pairs of name and value (Nothing = NULL).
''' The company database is PostgreSQL behind the SQL Server stand-in, which passes statements on
''' unchanged; so an insert returns its new serial id with RETURNING.
''' </summary>
Friend Module Baza
    Private Function Polecenie(_Pol As SqlConnection, _Tr As SqlTransaction, Sql As String, Parametry() As Object) As SqlCommand
        Dim _Cmd As New SqlCommand(Sql, _Pol, _Tr)
        For _i As Integer = 0 To Parametry.Length - 2 Step 2
            _Cmd.Parameters.AddWithValue(CStr(Parametry(_i)), If(Parametry(_i + 1), DBNull.Value))
        Next
        Return _Cmd
    End Function

    ''' <summary>Runs a query on a connection of its own and returns its rows.</summary>
    Friend Function Tabela(Polaczenie As String, Sql As String, ParamArray Parametry() As Object) As DataTable
        Dim _Wynik As New DataTable
        Using _Pol As New SqlConnection(Polaczenie), _Ad As New SqlDataAdapter(Polecenie(_Pol, Nothing, Sql, Parametry))
            _Ad.Fill(_Wynik)
        End Using
        Return _Wynik
    End Function

    ''' <summary>The first row of a query, or an exception naming what was looked for, as the ERP throws.</summary>
    Friend Function Wiersz(Polaczenie As String, Sql As String, Czego As String, ParamArray Parametry() As Object) As DataRow
        Dim _T As DataTable = Tabela(Polaczenie, Sql, Parametry)
        If _T.Rows.Count = 0 Then Throw New InvalidOperationException("Nie znaleziono " & Czego & ".")
        Return _T.Rows(0)
    End Function

    ''' <summary>Runs a statement inside the transaction; returns the first value of its result (the id of RETURNING), if any.</summary>
    Friend Function Wykonaj(_Tr As SqlTransaction, Sql As String, ParamArray Parametry() As Object) As Object
        Using _Cmd As SqlCommand = Polecenie(_Tr.Connection, _Tr, Sql, Parametry)
            Return _Cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>ID of a record object (Kontrahent, Magazyn), Nothing when none is set.</summary>
    Friend Function IdRekordu(Rekord As Object) As Object
        Return If(Rekord Is Nothing, Nothing, Rekord.ID)
    End Function
End Module

Namespace CDNBase

    Public Class ApplicationClass
        ''' <summary>Polaczenie is the SqlClient connection string of the company database: opened once here to check it (throws when it fails), then kept.</summary>
        Public Function Login([Operator] As String, Haslo As String, Firma As String, Polaczenie As String) As LoginClass
            Using _Pol As New SqlConnection(Polaczenie)
                _Pol.Open()
            End Using
            Return New LoginClass([Operator], Firma, Polaczenie)
        End Function
    End Class

    Public Class LoginClass
        Friend ReadOnly Polaczenie As String
        Public ReadOnly Property [Operator] As String
        Public ReadOnly Property Firma As String

        Friend Sub New(_Operator As String, _Firma As String, _Polaczenie As String)
            [Operator] = _Operator : Firma = _Firma : Polaczenie = _Polaczenie
        End Sub

        Public Function CreateSession() As SessionClass
            Return New SessionClass(Polaczenie)
        End Function
    End Class

    Public Class SessionClass
        Friend ReadOnly Polaczenie As String
        ''' <summary>Every document added through this session's DokumentyHaMag.</summary>
        Friend ReadOnly Dokumenty As New List(Of CDNHlmn.DokumentHaMag)

        Friend Sub New(_Polaczenie As String)
            Polaczenie = _Polaczenie
        End Sub

        Public Function CreateObject(Nazwa As String) As Object
            Select Case Nazwa.ToUpperInvariant()
                Case "CDN.DOKUMENTYHAMAG" : Return New CDNHlmn.DokumentyHaMag(Me)
                Case "CDN.KONTRAHENCI" : Return New Kontrahenci(Polaczenie)
                Case "CDN.MAGAZYNY" : Return New Magazyny(Polaczenie)
                Case Else : Throw New NotSupportedException("Obiekt " & Nazwa & " nie jest obsługiwany.")
            End Select
        End Function

        ''' <summary>
        ''' Writes the session's documents not saved yet in one transaction, then gives each its NumerPelny.
        ''' On an error the transaction is rolled back (by its Dispose) and the exception goes on to the caller.
        ''' A document without elements is not written.
        ''' </summary>
        Public Sub Save()
            Dim _Nowe As List(Of CDNHlmn.DokumentHaMag) = Dokumenty.Where(Function(d) Not d.Zapisany AndAlso d.Elementy.Lista.Count > 0).ToList()
            If _Nowe.Count = 0 Then Return
            Dim _Numery As New List(Of String)
            Using _Pol As New SqlConnection(Polaczenie)
                _Pol.Open()
                Using _Tr As SqlTransaction = _Pol.BeginTransaction()
                    For Each _Dok In _Nowe
                        _Numery.Add(_Dok.Zapisz(_Tr))
                    Next
                    _Tr.Commit()
                End Using
            End Using
            For _i As Integer = 0 To _Nowe.Count - 1
                _Nowe(_i).NumerPelny = _Numery(_i)
                _Nowe(_i).Zapisany = True
            Next
        End Sub
    End Class

    Public Class Kontrahent
        Public Property ID As Integer
        Public Property Kod As String
        Public Property Nazwa As String
    End Class

    Public Class Magazyn
        Public Property ID As Integer
        Public Property Symbol As String
        Public Property Nazwa As String
    End Class

    ''' <summary>CDN.Kontrahenci: Item takes a filter on cdn.Kontrahenci, used as the caller wrote it.</summary>
    Public Class Kontrahenci
        Private ReadOnly _Polaczenie As String
        Friend Sub New(Polaczenie As String)
            _Polaczenie = Polaczenie
        End Sub
        Public Function Item(Filtr As String) As Kontrahent
            Dim _W As DataRow = Wiersz(_Polaczenie, "SELECT KnT_KnTID, KnT_Kod, KnT_Nazwa1 FROM cdn.Kontrahenci WHERE " & Filtr, "kontrahenta: " & Filtr)
            Return New Kontrahent With {.ID = _W(0), .Kod = "" & _W(1), .Nazwa = "" & _W(2)}
        End Function
    End Class

    ''' <summary>CDN.Magazyny: Item takes a filter on cdn.Magazyny, used as the caller wrote it.</summary>
    Public Class Magazyny
        Private ReadOnly _Polaczenie As String
        Friend Sub New(Polaczenie As String)
            _Polaczenie = Polaczenie
        End Sub
        Public Function Item(Filtr As String) As Magazyn
            Dim _W As DataRow = Wiersz(_Polaczenie, "SELECT Mag_MagID, Mag_Symbol, Mag_Nazwa FROM cdn.Magazyny WHERE " & Filtr, "magazynu: " & Filtr)
            Return New Magazyn With {.ID = _W(0), .Symbol = "" & _W(1), .Nazwa = "" & _W(2)}
        End Function
    End Class

End Namespace
