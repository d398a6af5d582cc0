Imports System.Diagnostics

Public Class ArranqueTests
    <Fact>
    Public Sub GetSenhaCry_DecifraComAChaveCertaENadaComOutra()
        Dim c As New cls2004Criptar
        c.DoEncrypta("senhaSS", NISS)
        Assert.Equal("senhaSS", GetSenhaCry(NISS, c.Texto))
        Assert.Equal("", GetSenhaCry("99999999999", c.Texto))
        Assert.Equal("", GetSenhaCry(NISS, "nao e base64"))
    End Sub

    <Fact>
    Public Sub Programa_ComTokenEDozeArgumentos_EnviaMarcaEFecha()
        IniciarWeb()
        Dim c As New cls2004Criptar
        c.DoEncrypta(SenhaNISS, NISS)
        Dim args = {"v23.WSSS.SS", "127.0.0.1," & PortaSql, "PAYROLL", "sa", "xxxxsegredo", "5", NISS, c.Texto, "3", "41", "pasta", "ficheiro"}
        If Directory.Exists(Pasta & "\WSSS") Then Directory.Delete(Pasta & "\WSSS", True)
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Pasta, "EnvioSS.exe") & """ " & String.Join(" ", args)) With {.UseShellExecute = False}
        Using p = Process.Start(info)
            Assert.True(p.WaitForExit(60000), "a janela de envio não fechou sozinha")
        End Using
        Assert.True(File.Exists(Pasta & "\WSSS\S41.xml"))
        Assert.True(File.Exists(Pasta & "\WSSS\R41.ok"))
        Assert.Equal(1D, Consultar(Marcado, 41))
    End Sub
End Class
