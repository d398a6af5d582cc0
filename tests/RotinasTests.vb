Imports EnvioSS.Cyraren

Public Class RotinasTests
    Private Shared Function Cifrar(ByVal c As cls2004Criptar, ByVal sTexto As String) As String
        c.DoEncrypta(sTexto, "sa")
        Return "[SS]" & c.Texto
    End Function

    <Fact>
    Public Sub DescodificarSenha_TentaCls2001DepoisCls0000()
        ' "03" shifts each character by 3 and the last two characters are dropped.
        Assert.Equal("def", Rotinas.DescodificarSenha(Cifrar(New Cls2001Criptar, "03abcXY")))
        Dim s0000 = Cifrar(New cls0000Criptar, "03abcXY")
        Assert.Equal("def", Rotinas.DescodificarSenha(s0000))
        ' The fallback is a real branch: Cls2001Criptar does not read cls0000Criptar's text.
        Dim c As New Cls2001Criptar
        c.DoDescrypta(s0000.Substring(4), "sa")
        Assert.False(c.Valido)
        ' Text encrypted by cls2004Criptar is read by neither class and gives "". Input without
        ' the prefix comes back unchanged.
        Assert.Equal("", Rotinas.DescodificarSenha(Cifrar(New cls2004Criptar, "03abcXY")))
        Assert.Equal("semPrefixo", Rotinas.DescodificarSenha("semPrefixo"))
    End Sub

    <Fact>
    Public Sub Datas()
        ' CVTextoData accepts both year-month-day with dashes and day/month/year with slashes.
        ' Blank input gives today's date.
        Assert.Equal(#3/7/2024#, Rotinas.CVTextoData("2024-03-07"))
        Assert.Equal(#12/25/2024#, Rotinas.CVTextoData("25/12/2024"))
        Assert.Equal(Today, Rotinas.CVTextoData(" "))
        ' The output always uses "-", whichever separator came in.
        Assert.Equal("07-03-2024", Rotinas.InverteData("2024-03-07"))
        Assert.Equal("2024-03-07", Rotinas.InverteData("07/03/2024"))
        ' The date literal is quoted and drops the time. The hour literal uses the 24-hour clock,
        ' so 2:05 PM becomes '14:05'.
        Assert.Equal("'2024-03-07'", Rotinas.CVDataTextoSQL(#3/7/2024 2:05:00 PM#))
        Assert.Equal("'14:05'", Rotinas.CVHoraTextoSQL(#3/7/2024 2:05:00 PM#))
    End Sub

    <Fact>
    Public Sub TextoENumerosSQL()
        ' A single quote is replaced by "´" rather than doubled. The left cut counts source
        ' characters, so "O'Neil" cut to 3 gives "O´N".
        Assert.Equal("'O´Neil'", Rotinas.CVTextoSQL("O'Neil"))
        Assert.Equal("'O´N'", Rotinas.CVTextoLeftSQL("O'Neil", 3))
        ' CVReverteSQL returns the restored text and also changes the variable passed in, as the
        ' next assertion on s shows.
        Dim s = "O´Neil"
        Assert.Equal("O'Neil", Rotinas.CVReverteSQL(s))
        Assert.Equal("O'Neil", s)
        ' ValSQL accepts either comma or point as the decimal separator. ConverteNumeroSQL always
        ' writes a point.
        Assert.Equal(12.5D, Rotinas.ValSQL("12,5"))
        Assert.Equal(12.5D, Rotinas.ValSQL("12.5"))
        Assert.Equal("1.5", Rotinas.ConverteNumeroSQL("1,5"))
        ' This counts the digits after the point in a format mask: "#,##0.00" gives 2.
        Assert.Equal(2, Rotinas.nCasasDecimais("#,##0.00"))
        ' ValMoeda rounds halves to even.
        Assert.Equal(0.12D, Rotinas.ValMoeda("0.125", 2))
        ' Rounded as the exact decimal, not as the binary double just below it.
        Assert.Equal(1.02D, Rotinas.ValMoeda("1,015", 2))
    End Sub

    <Fact>
    Public Sub ArredondamentoDoIva()
        ' CalculoIva rounds halves up.
        Assert.Equal(0.13D, Rotinas.CalculoIva(False, 1D, 0.125D, 2))
        ' With the first argument True, the result is 0 even for 100 at 0.23.
        Assert.Equal(0D, Rotinas.CalculoIva(True, 100D, 0.23D, 2))
        ' CalculoIvaInc takes the VAT out of an amount that already includes it: 123 - 123/1.23 =
        ' 23. For 0.05, 0.05 - 0.05/1.23 ≈ 0.0093, which rounds to 0.01.
        Assert.Equal(23D, Rotinas.CalculoIvaInc(False, 123D, 0.23, 2))
        Assert.Equal(0.01D, Rotinas.CalculoIvaInc(False, 0.05D, 0.23, 2))
    End Sub

    <Fact>
    Public Sub Alinhamentos()
        ' LeftPad trims, then pads on the right. RightPad keeps the rightmost characters, while
        ' CenterPad keeps the leftmost when the text is too long and puts the odd space on the
        ' right. RetirarEspacos removes inner spaces too.
        Assert.Equal("ab  ", Rotinas.LeftPad(" ab ", 4))
        Assert.Equal("cdef", Rotinas.RightPad("abcdef", 4))
        Assert.Equal(" ab  ", Rotinas.CenterPad("ab", 5))
        Assert.Equal("abcd", Rotinas.CenterPad("abcdef", 4))
        Assert.Equal("abc", Rotinas.RetirarEspacos(" a b c "))
    End Sub

    <Fact>
    Public Sub CadeiasDeLigacao()
        ' The DATABASE key is matched without regard to case, replaced where it stands and written
        ' in capitals. It is appended when absent, and an empty string stays empty.
        Assert.Equal("SERVER=x;DATABASE=b;UID=u", Rotinas.InserirDATABASE("SERVER=x;Database=a;UID=u", "b"))
        Assert.Equal("SERVER=x;DATABASE=b", Rotinas.InserirDATABASE("SERVER=x", "b"))
        Assert.Equal("", Rotinas.InserirDATABASE("", "b"))
        Dim sServidor = "", sBase = "", sUser = "", sPwd = ""
        Assert.True(Rotinas.LerDadosLigacao("SERVER=s;DATABASE=d;UID=u;PWD=p", sServidor, sBase, sUser, sPwd))
        Assert.Equal({"s", "d", "u", "p"}, {sServidor, sBase, sUser, sPwd})
        Dim sValor = ""
        ' Key names match without regard to case, and a missing key returns False.
        Assert.True(Rotinas.GetKeyConnection("uid", "SERVER=s;UID=u;PWD=p", sValor))
        Assert.Equal("u", sValor)
        Assert.False(Rotinas.GetKeyConnection("DATABASE", "SERVER=s", sValor))
    End Sub

    <Fact>
    Public Sub TestaLigacao_SenhaCertaEErrada()
        Assert.True(Rotinas.TestaLigacao(Ligacao()))
        ' A wrong password returns False and does not throw.
        Assert.False(Rotinas.TestaLigacao(Ligacao("errada")))
    End Sub

    <Fact>
    Public Sub CampoExistetabela_ColunaETabela()
        Using cn As New SqlClient.SqlConnection(Ligacao())
            cn.Open()
            ' The column is looked up in the named table, so an unknown column and an unknown
            ' table both give False.
            Assert.True(Rotinas.CampoExistetabela("VencBasePessoa", "Funcionario", cn))
            Assert.False(Rotinas.CampoExistetabela("NaoExiste", "Funcionario", cn))
            Assert.False(Rotinas.CampoExistetabela("IdPessoa", "NaoExiste", cn))
        End Using
    End Sub
End Class
