' Test helper: starts the SQL Server stand-in of stubs/ once, with the payroll schema and the rows
' of Dados.sql, and a fresh web-service stand-in whenever a test asks, on 127.0.0.1.
Imports System.Net
Imports System.Net.Sockets
Imports EnvioSS.Stubs
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Servidores
    Public Const NISS As String = "12345678901"
    Public Const SenhaNISS As String = "senhaSS"
    Public Const Marcado As String = "SELECT EnvTWSPessoa FROM Funcionario WHERE IdPessoa = @IdPessoa"
    Private ReadOnly m_Sql As New Lazy(Of ServidorTds)(AddressOf IniciarSql)

    Public ReadOnly Property Pasta As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    Public ReadOnly Property PortaSql As Integer
        Get
            Return m_Sql.Value.Porta
        End Get
    End Property

    Public Function Ligacao(Optional ByVal sSenha As String = "segredo") As String
        Return "SERVER=127.0.0.1," & PortaSql & ";DATABASE=PAYROLL;UID=sa;PWD=" & sSenha & ";Connect Timeout=5"
    End Function

    Private Function IniciarSql() As ServidorTds
        Dim sFicheiro = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Dim s As New ServidorTds(0, "sa", "segredo", sFicheiro, Path.Combine(Pasta, "Esquema.sql"))
        Using cn As New SqliteConnection("Data Source=" & sFicheiro), cmd As New SqliteCommand(File.ReadAllText(Path.Combine(Pasta, "Dados.sql")), cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        s.Iniciar()
        Return s
    End Function

    ''' <summary>
    ''' A web-service stand-in that knows the company and the test mode's pair, with ClsEnvio
    ''' pointed at it through ENVIOSS_WEBSERVICE.
    ''' </summary>
    Public Function IniciarWeb() As String
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim porta = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim web As New ServicoWeb(porta, {NISS & ":" & SenhaNISS, "YOUR_TEST_NISS:YOUR_TEST_PASSWORD"})
        web.Iniciar()
        Dim sEndereco = "http://127.0.0.1:" & porta
        Environment.SetEnvironmentVariable("ENVIOSS_WEBSERVICE", sEndereco)
        Return sEndereco
    End Function

    Public Function Consultar(ByVal sSQL As String, ByVal nId As Integer) As Object
        Using cn As New SqlClient.SqlConnection(Ligacao()), cmd = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = sSQL
            cmd.Parameters.AddWithValue("@IdPessoa", nId)
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Module
