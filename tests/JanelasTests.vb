Public Class JanelasTests
    <Fact>
    Public Sub FrmMsg_MostraEnvioERespostaOuOsTextosDeFalta()
        File.WriteAllText(Application.StartupPath & "\S77.xml", "<pedido/>")
        File.WriteAllText(Application.StartupPath & "\R77.xml", "<resposta/>")
        Using frm As New frmMsg("77")
            Assert.Equal("<pedido/>", frm.eMsg.Text.Trim())
            Assert.Equal("<resposta/>", frm.eResp.Text.Trim())
        End Using
        ' No S78 or R78 file is written here, so both boxes show their notices instead.
        Using frm As New frmMsg("78")
            Assert.Equal("Documento s/ informação de Envio", frm.eMsg.Text)
            Assert.Equal("Documento s/ resposta", frm.eResp.Text)
        End Using
    End Sub

    ''' <summary>
    ''' The index is picked before the click, so the click sends that operation.
    ''' </summary>
    Private Shared Sub Enviar(ByVal frm As frmTeste, ByVal iOperacao As Integer)
        frm.ComboBox1.SelectedIndex = iOperacao
        frm.Button1.PerformClick()
    End Sub

    <Fact>
    Public Sub FrmTeste_EnviaCadaOperacao()
        IniciarWeb()
        Using frm As New frmTeste
            frm.Show()
            For Each i In {2, 3, 0, 1, 4}
                Enviar(frm, i)
                Assert.Equal("1", frm.lblCod.Text)
                Assert.Contains("Response><codigo-resultado>1<", frm.ecrTxtRecebido.Text)
            Next
            ' 4 got a chave and went on to 9 with it, which gives the contracts recorded by 2 and 3.
            Assert.Contains("<chave>" & frm.TextBox1.Text & "</chave>", frm.ecrTxtEnviado.Text)
            Assert.Matches("^[0-9a-f]{32}$", frm.TextBox1.Text)
            Assert.Equal("50/50", frm.lblMov.Text)
            Assert.Contains("<operacao>registarVinculo</operacao>", frm.ecrTxtRecebido.Text)
            Assert.Contains("<operacao>alterarContratoTrabalho</operacao>", frm.ecrTxtRecebido.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FrmTeste_RecusaVinculoRepetidoECredenciaisErradas()
        IniciarWeb()
        Using frm As New frmTeste
            frm.Show()
            Enviar(frm, 2)
            ' Sending operation 2 a second time in the same window is refused with result code 2.
            Enviar(frm, 2)
            Assert.Equal("2", frm.lblCod.Text)
            Assert.Contains("já tem vínculo", frm.lblMsg.Text)
            ' Production mode sends the NISS and password typed in the window, unknown here.
            frm.chProd.Checked = True
            Enviar(frm, 0)
            Assert.Contains("401", frm.ecrTxtRecebido.Text)
            Assert.Equal("", frm.lblCod.Text)
        End Using
    End Sub
End Class
