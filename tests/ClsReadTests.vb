Imports System.Text

Public Class ClsReadTests
    ''' <summary>
    ''' Linha builds a line in the form "code=security code value", where the security code comes
    ''' from encrypting the value with key "CHAVE", the same key that Ler hands to ClsRead.
    ''' </summary>
    Private Shared Function Linha(ByVal sCod As String, ByVal sValor As String) As String
        Dim c As New cls2004Criptar
        c.DoEncrypta(sValor, "CHAVE")
        Return sCod & "=" & c.CodigoSeguranca & " " & sValor
    End Function

    Private Shared Function Ler(ParamArray linhas As String()) As ClsRead
        ' Each call gets a new folder under the temp path, so every test reads only its own
        ' SAFTv4.txt.
        Dim sPasta = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sPasta)
        File.WriteAllLines(Path.Combine(sPasta, "SAFTv4.txt"), linhas, Encoding.Default)
        Return New ClsRead(sPasta, "CHAVE")
    End Function

    <Fact>
    Public Sub ReadFile_GuardaOsValoresComCodigoCerto()
        ' A line without "=" is skipped. The trailing space of the "01" value is trimmed. The
        ' leading digit of "1Filial Porto" becomes TipoSistema = 1, and the rest becomes
        ' Estabelecimento.
        Dim r = Ler(Linha("01", "Empresa Lda "), "comentario", Linha("08", "1Filial Porto"), Linha("99", "2023"))
        Assert.True(r.ReadFile())
        Assert.Equal("Empresa Lda", r.Empresa)
        Assert.Equal(1, r.TipoSistema)
        Assert.Equal("Filial Porto", r.Estabelecimento)
        Assert.Equal(2023, r.AnoCTB)
    End Sub

    <Fact>
    Public Sub ReadFile_ParaNoPrimeiroCodigoErrado()
        ' The "02" line's code does not match its value, so reading stops there. Empresa keeps its
        ' value, and Cidade from the later "03" line is never set.
        Dim r = Ler(Linha("01", "Empresa Lda"), "02=0000000000 Rua Falsa", Linha("03", "Lisboa"))
        Assert.False(r.ReadFile())
        Assert.Equal("Valores da Empresa Inválidos.", r.Mensagem)
        Assert.Equal("Empresa Lda", r.Empresa)
        Assert.Equal("", r.Cidade)

        ' This folder is never created, so opening the file fails.
        Dim semFicheiro As New ClsRead(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")), "CHAVE")
        Assert.False(semFicheiro.ReadFile())
        Assert.StartsWith("ERRO AO ABRIR SAFTv4.txt", semFicheiro.Mensagem)
    End Sub
End Class
