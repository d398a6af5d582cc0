''' <summary>
''' Runs a test send through ClsEnvio using the entered identifier and password and the operation
''' chosen in ComboBox1, then shows the returned message, code and token. The ClsEnvio object is
''' held WithEvents, so while ExecutarOperacao runs, its BeginSend, EndSend, ErrorSend and WaitSend
''' events fill the sent and received boxes and the progress label.
''' </summary>
Public Class frmTeste
    Private m_NISS As String
    Private m_senhaNISS As String
    Private m_UrlSegSocialDireta As String
    Private m_UrlOperacaoSS As String
    Private WithEvents ObjComm As ClsEnvio

    Private Sub trataResposta(ByVal s As String)
        MsgBox(s.Replace(Chr(13), vbCrLf))
    End Sub
    Public Sub New()
        InitializeComponent()
        ' Selects the first operation so that a click passes a valid index; this needs at least
        ' one item in the list.
        Me.ComboBox1.SelectedIndex = 0
        Me.ecrTxtNISS.Text = "20000000000"
        Me.ecrTxtPwd.Text = "<SENHA>"
        Me.ecrTxtTrab.Text = "10000000000"
    End Sub

    Private Sub frmTeste_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "teste de envio"

    End Sub


    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Each click builds a new ClsEnvio, and WithEvents moves the handlers to it; the last
        ' argument is the negation of chProd, so a checked box passes False.
        ObjComm = New ClsEnvio("", Me.ecrTxtNISS.Text, Me.ecrTxtPwd.Text, 0, "", "", Not chProd.Checked)
        Me.ecrTxtRecebido.Text = "..."
        Me.ecrTxtEnviado.Text = "..."
        Me.lblCod.Text = "..."
        Me.lblMsg.Text = "..."
        Me.lblMov.Text = "."
        ' Repaints the "..." placeholders before the call, which finishes before the results are
        ' read below.
        Me.Refresh()
        ObjComm.ExecutarOperacao(Me.ComboBox1.SelectedIndex)
        Me.lblMsg.Text = ObjComm.MensagemResposta
        Me.lblCod.Text = ObjComm.CodigoResposta
        Me.TextBox1.Text = ObjComm.Token
    End Sub

    Private Sub ObjComm_BeginSend(ByVal sXML As String) Handles ObjComm.BeginSend
        Me.ecrTxtEnviado.Text = sXML
    End Sub

    Private Sub ObjComm_EndSend(ByVal sXML As String) Handles ObjComm.EndSend
        Me.ecrTxtRecebido.Text = sXML
    End Sub

    ''' <summary>
    ''' An error reply goes to the same box as a normal reply.
    ''' </summary>
    Private Sub ObjComm_ErrorSend(ByVal sXML As String) Handles ObjComm.ErrorSend
        Me.ecrTxtRecebido.Text = sXML
    End Sub

    Private Sub ObjComm_WaitSend(ByVal iMax As Long, ByVal iValue As Long) Handles ObjComm.WaitSend
        ' For example, iValue 3 and iMax 10 show "3/10"; the Refresh lets the label update while
        ' the click handler is still running.
        Me.lblMov.Text = iValue.ToString & "/" & iMax.ToString
        Me.lblMov.Refresh()
    End Sub

    Private Sub chProd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chProd.CheckedChanged
        ' The credential boxes can only be edited while the box is checked; checking it also
        ' resets them, and unchecking keeps their text.
        Me.ecrTxtNISS.Enabled = Me.chProd.Checked
        Me.ecrTxtPwd.Enabled = Me.chProd.Checked
        Me.ecrTxtTrab.Enabled = Me.chProd.Checked
        If Me.chProd.Checked Then
            Me.ecrTxtNISS.Text = "20000000000"
            Me.ecrTxtPwd.Text = "<SENHA>"
            Me.ecrTxtTrab.Text = "10000000000"
        End If
    End Sub

    Private Sub ecrTxtTrab_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ecrTxtTrab.TextChanged

    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

    End Sub
End Class
