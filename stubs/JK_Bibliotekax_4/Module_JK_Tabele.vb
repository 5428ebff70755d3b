' Stand-in for the maker's library JK_Bibliotekax_4 (not to be had): the connections to the ERP's
' configuration database and to the selected company's database, and the queries run on them.
Imports System.Data.SqlClient

Public Module Module_JK_Tabele

    ''' <summary>
    ''' The selected company's database; the program opens it when the company changes.
    ''' </summary>
    Public Connection_Baza As New SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As New SqlCommand
    ''' <summary>
    ''' The ERP's configuration database (companies, stored parameters, the licence counter).
    ''' </summary>
    Public Connection_Konfiguracja As New SqlConnection

    ''' <summary>
    ''' Connection string of a database on the configured server.
    ''' </summary>
    Public Function Polaczenie_Do_Bazy(Baza As String) As String
        Return "Data Source=" & _Serwer & ";Initial Catalog=" & Baza & ";" &
            If(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo)
    End Function

    ''' <summary>
    ''' Runs a query on a connection; the parameters are given as name, value pairs.
    ''' </summary>
    Public Function Tabela_Zapytanie(Polaczenie As SqlConnection, Sql As String, ParamArray Parametry() As Object) As DataTable
        Using _Command As New SqlCommand(Sql, Polaczenie)
            For _ix As Integer = 0 To Parametry.Length - 2 Step 2
                _Command.Parameters.AddWithValue(Parametry(_ix), If(Parametry(_ix + 1), DBNull.Value))
            Next
            Dim _Tabela As New DataTable
            Using _Adapter As New SqlDataAdapter(_Command)
                _Adapter.Fill(_Tabela)
            End Using
            Return _Tabela
        End Using
    End Function

    ''' <summary>
    ''' SELECT Kolumny FROM Tabela [WHERE Warunek] on the company database.
    ''' </summary>
    Public Function Tabela_Select(Kolumny As String, Tabela As String, Optional Warunek As String = "") As DataTable
        Return Tabela_WykonajPolecenie_ExecuteReader("SELECT " & Kolumny & " FROM " & Tabela & If(("" & Warunek).Trim = "", "", " WHERE " & Warunek))
    End Function

    Public Function Tabela_WykonajPolecenie_ExecuteReader(Sql As String) As DataTable
        Return Tabela_Zapytanie(Connection_Baza, Sql)
    End Function

    ''' <summary>
    ''' Records this program's use in the company database.
    ''' </summary>
    Public Sub Tabeal_STAT()
        Tabela_Zapytanie(Connection_Baza, "CREATE TABLE IF NOT EXISTS JK_STAT (STAT_Program varchar(100), STAT_Uzytkownik varchar(100), STAT_Data timestamp)")
        Tabela_Zapytanie(Connection_Baza, "INSERT INTO JK_STAT (STAT_Program, STAT_Uzytkownik, STAT_Data) VALUES (@Program, @Uzytkownik, @Data)",
                         "@Program", Application.ProductName, "@Uzytkownik", Environment.UserName, "@Data", Now)
    End Sub

    ''' <summary>
    ''' Makes sure the library's table of messages exists in the company database.
    ''' </summary>
    Public Sub Tabeal_Komunikaty()
        Tabela_Zapytanie(Connection_Baza, "CREATE TABLE IF NOT EXISTS JK_Komunikaty (Kom_Program varchar(100), Kom_Tekst varchar(4000), Kom_Data timestamp)")
    End Sub

End Module
