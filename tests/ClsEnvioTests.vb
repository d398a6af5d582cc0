Public Class ClsEnvioTests
    ''' <summary>
    ''' The sender as Arranque builds it for one employee, with its earlier files removed.
    ''' </summary>
    Private Shared Function Envio(ByVal nId As Long) As ClsEnvio
        IniciarWeb()
        Dim oE As New ClsEnvio(Ligacao(), NISS, SenhaNISS, nId, "pasta", "ficheiro", False)
        PrepararEnvio(oE)
        Return oE
    End Function

    <Fact>
    Public Sub AlterarContrato_Aceite_MarcaOFuncionario()
        Dim oE = Envio(42)
        Assert.True(oE.AlterarContratoTrabalhador())
        Dim sEnviado = File.ReadAllText(oE.FileEnvio)
        Assert.Contains("<profissao>25110</profissao>", sEnviado)
        Assert.Contains("<prestacao-trabalho>A</prestacao-trabalho>", sEnviado)
        Assert.Contains("<remuneracao-base>1272.50</remuneracao-base>", sEnviado)
        Assert.Contains("<diuturnidades>75.00</diuturnidades>", sEnviado)
        Assert.True(File.Exists(oE.FileRespostaOK))
        Assert.Equal(1D, Consultar(Marcado, 42))
        Assert.Equal(Today.ToString("yyyy-MM-dd"), Consultar("SELECT DataTWSPessoa FROM Funcionario WHERE IdPessoa = @IdPessoa", 42))
    End Sub

    <Fact>
    Public Sub ExecutarOperacao_PesquisasLevamAsDatasEONISS()
        IniciarWeb()
        Dim oE As New ClsEnvio("", "", "", 0, "2020-01-01", "2020-12-31", True)
        Dim sEnviados = ""
        AddHandler oE.BeginSend, Sub(s) sEnviados &= s
        Assert.True(oE.ExecutarOperacao(0))
        Assert.True(oE.ExecutarOperacao(4))
        Assert.Contains("<dataFimPesquisa>2020-12-31T00:00:00Z</dataFimPesquisa>", sEnviados)
        Assert.Contains("<dataInicioPesquisa>2020-01-01T00:00:00Z</dataInicioPesquisa>", sEnviados)
        Assert.Contains("<niss-trabalhador>11100000000</niss-trabalhador>", sEnviados)
    End Sub

    <Fact>
    Public Sub AlterarContrato_Recusado_GuardaAMensagem()
        Dim oE = Envio(43)
        Assert.False(oE.AlterarContratoTrabalhador())
        Assert.Equal("inicio-contrato: valor inválido ''", oE.Mensagem)
        Assert.Contains("<niss-trabalhador>12345678903</niss-trabalhador>", File.ReadAllText(oE.FileEnvio))
        Assert.True(File.Exists(oE.FileRespostaKO))
        Assert.Equal(0D, Consultar(Marcado, 43))
    End Sub

    <Fact>
    Public Sub AlterarContrato_SemFuncionario_NadaEnvia()
        Dim oE = Envio(99)
        Assert.False(oE.AlterarContratoTrabalhador())
        Assert.False(File.Exists(oE.FileEnvio))
        Assert.Equal("", File.ReadAllText(oE.FileRespostaKO))
    End Sub
End Class
