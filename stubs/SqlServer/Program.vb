' Stand-in SQL Server: a small TDS listener handing each statement to PostgreSQL.
' Main reads the settings and the seed spellings, then serves each client on its own thread.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading

Module Program
    ''' <summary>PostgreSQL connection string without Database.</summary>
    Public PgConn As String
    ''' <summary>Identifier spellings from the seed's CREATE TABLE statements, looked up ignoring case.</summary>
    Public SeedNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ' Argument: the folder holding SqlServer.ini and seed/ (default: the current folder).
    Sub Main(args As String())
        Dim dir = If(args.Length > 0, args(0), ".")
        Dim cfg As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each line In File.ReadAllLines(Path.Combine(dir, "SqlServer.ini"))
            Dim i = line.IndexOf("="c)
            If i > 0 AndAlso Not line.StartsWith(";") Then cfg(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
        Next
        Dim adres = If(Environment.GetEnvironmentVariable("JK_SQL_ADRES"), cfg("Adres"))
        Dim port = CInt(If(Environment.GetEnvironmentVariable("JK_SQL_PORT"), cfg("Port")))
        PgConn = If(Environment.GetEnvironmentVariable("JK_SQL_PG"), cfg("PostgreSQL"))
        Dim seed = If(Environment.GetEnvironmentVariable("JK_SQL_SEED"), Path.Combine(dir, "seed"))
        If Directory.Exists(seed) Then
            For Each f In Directory.GetFiles(seed, "*.sql")
                For Each m As Match In Regex.Matches(File.ReadAllText(f), "CREATE\s+TABLE\b[^;]*", RegexOptions.IgnoreCase)
                    AddNames(SeedNames, m.Value)
                Next
            Next
        End If
        System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance)

        Dim listener As New TcpListener(IPAddress.Parse(adres), port)
        listener.Start()
        Console.WriteLine($"SqlServer stand-in on {adres}:{port} -> {PgConn}")
        Dim spid = 50
        Do
            Dim client = listener.AcceptTcpClient()
            spid += 1
            Dim s As New Session(client, spid)
            Dim t As New Thread(AddressOf s.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ''' <summary>Adds each identifier of sql (not in string literals or -- comments) to names; the first spelling wins.</summary>
    Sub AddNames(names As Dictionary(Of String, String), sql As String)
        sql = Regex.Replace(sql, "'(?:[^']|'')*'|--[^\n]*", " ")
        For Each m As Match In Regex.Matches(sql, "[\p{L}_][\p{L}\p{N}_$#]*")
            names.TryAdd(m.Value, m.Value)
        Next
    End Sub
End Module
