''' <summary>
''' Progress dialog that runs one contract change through a ClsEnvio object. Load shows the
''' operation's description and optional notes and starts Timer1. The first tick disables the timer
''' and calls AlterarContratoTrabalhador, so the call runs once, after the form is displayed. On
''' False, the object's Mensagem is shown with a close button; on True, the form closes.
''' </summary>
Public Class frmSend
    Private sTitulo As String
    Private m_ObjEnvio As ClsEnvio
    Private m_Operacao As Integer
    Private m_notas As String

    Public Sub New(ObjE As ClsEnvio, sNotas As String, iOp As Integer)
        InitializeComponent()

        Dim Version As Version = My.Application.Info.Version
        sTitulo = "Envio de dados p/ Seguração Social - v" & Version.Major & "." & Version.Minor & "." & Version.Build
        Version = Nothing
        m_ObjEnvio = ObjE
        m_Operacao = iOp
        m_notas = sNotas
    End Sub

    Private Sub frmSend_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Me.Text = sTitulo
        lblMsg.Text = "Aguarde um momento por favor..."
        lblOperacao.Text = m_ObjEnvio.GetOperationDescription(m_Operacao) & IIf(m_notas.Length > 0, " - " & m_notas, "")
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        If Not m_ObjEnvio.AlterarContratoTrabalhador Then
            lblMsg.Text = m_ObjEnvio.Mensagem
            btn_Close.Visible = True
        Else
            Me.Close()
        End If


    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs)

    End Sub
End Class
