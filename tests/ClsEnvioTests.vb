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
