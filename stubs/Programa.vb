' Starts a stand-in of stubs/ from the command line and keeps it running until the process ends:
'   sql <porta> <login> <senha> <ficheiro SQLite> <schema T-SQL>   (the SQL Server stand-in)
'   web <porta> <NISS:senha> [<NISS:senha> ...]                   (the web-service stand-in)
Imports System.Threading

Module Programa
    Sub Main(ByVal args As String())
        If args(0) = "sql" Then
            Dim s As New ServidorTds(CInt(args(1)), args(2), args(3), args(4), args(5))
            s.Iniciar()
            Console.WriteLine("SQL Server (stand-in) em 127.0.0.1," & s.Porta)
        Else
            Dim w As New ServicoWeb(CInt(args(1)), args.Skip(2))
            w.Iniciar()
            Console.WriteLine("Segurança Social Direta (stand-in) em http://127.0.0.1:" & args(1))
        End If
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
