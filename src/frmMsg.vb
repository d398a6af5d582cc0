''' <summary>
''' Dialog that shows, for one document ID, the sent request from S plus DocID .xml and the reply
''' from R plus DocID .xml, both read as plain text from the application's startup folder. Each file
''' is loaded in its own Try, so a missing or unreadable file only replaces its own box with a
''' placeholder message. The version number is appended to the title.
''' </summary>
Public Class frmMsg
    Private m_FileResposta As String
    Private m_FileEnvio As String

    Public Sub New(DocID As String)
        Dim Ver As String = ""
        ' This call is required by the designer.
        InitializeComponent()

        Dim Version As Version = My.Application.Info.Version
        Ver = Version.Major & "." & Version.Minor & "." & Version.Build
        Version = Nothing
        Ver = Me.Text & " v" & Ver
        Me.Text = Ver
        Label1.Text = "Análise de Pedidos/Resposta na Comunicação "

        lblDoc.Text = "Doc ID = " & vbCrLf & DocID

        m_FileResposta = Application.StartupPath & "\R" & DocID.ToString & ".xml"
        m_FileEnvio = Application.StartupPath & "\S" & DocID.ToString & ".xml"

        Try
            eMsg.LoadFile(m_FileEnvio, RichTextBoxStreamType.PlainText)
        Catch ex As Exception
            eMsg.Text = "Documento s/ informação de Envio"

        End Try

        Try
            eResp.LoadFile(m_FileResposta, RichTextBoxStreamType.PlainText)
        Catch ex As Exception
            eResp.Text = "Documento s/ resposta"
        End Try

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
