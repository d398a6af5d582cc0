' Sends SOAP requests to the seg-social.pt web services over HTTPS with Basic authentication, and
' reads single values out of the replies by plain text search. ExecutarOperacao turns an operation
' code into an endpoint path and a request body built in memory, posts it, and keeps the reply,
' the returned key and the result code; code 4 goes on to code 9, which sends that key back.
' AlterarContratoTrabalhador builds a contract-change request from one worker's database row and
' posts it through EfetuarComunicacao, which first writes the request to a file. On a result code
' of 1 it marks the worker as sent, and it always writes the reply to an .ok or .ko file. Request,
' reply, key, result and error text live in fields shared by every method, so each call overwrites
' what the previous one left.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml


''' <summary>
''' One instance serves one worker (m_trabID) and one set of credentials fixed in the constructor.
''' Its public methods run the whole request and reply cycle synchronously and report results
''' through the fields and read-only properties below.
''' </summary>
Public Class ClsEnvio


    Private m_EmpresaNISS As String
    Private m_SenhaNISS As String = ""
    Private m_trabID As Long
    ''' <summary>
    ''' Only read by the request builders; it is never reassigned in this class.
    ''' </summary>
    Private m_TesteNISS = "11100000000"
    Private m_DataIni As String
    Private m_DataFim As String
    ''' <summary>
    ''' Chosen in the constructor; selects the pre-production address and the fixed test login.
    ''' </summary>
    Private m_UsoParaTeste As Boolean
    ''' <summary>
    ''' Base address only; each send appends the operation path from GetWebServiceOperation.
    ''' </summary>
    Private m_EnderecoWebService As String = ""
    Private m_ConnectString As String
    Private m_Conn As SqlConnection

    Private m_ErroGrave As Boolean
    Private m_ErroPos As Integer
    Private m_ErroNoDocumento As Boolean
    Private m_MensagemErro As String
    ''' <summary>
    ''' Last request body. ExecutarOperacao sets it through BuildXML and AlterarContratoTrabalhador
    ''' sets it directly; EfetuarComunicacao sends whatever it holds.
    ''' </summary>
    Private m_XMLMsg As String
    ''' <summary>
    ''' Last raw reply text, or on failure the text read before the exception (usually empty). A
    ''' database error in AlterarContratoTrabalhador puts the exception message here instead.
    ''' </summary>
    Private m_XMLResp As String
    ''' <summary>
    ''' Value of the first &lt;chave&gt; element in the latest successful reply, or empty when the
    ''' reply has none.
    ''' </summary>
    Private m_Token As String
    Private m_codigoResposta As String
    Private m_MensagemResposta
    ''' <summary>
    ''' Full path of the request file, StartupPath\WSSS\S&lt;id&gt;.xml.
    ''' </summary>
    Private m_FileEnvio As String
    ''' <summary>
    ''' Reply file path without an extension; FileRespostaOK and FileRespostaKO add ".ok" or ".ko".
    ''' </summary>
    Private m_FileResposta As String
    ''' <summary>
    ''' Base address plus operation path, rebuilt before every send.
    ''' </summary>
    Private m_UrlSegSocialDireta As String

    ''' <summary>
    ''' Carries the request body just before it is posted.
    ''' </summary>
    Public Event BeginSend(ByVal sXML As String)
    ''' <summary>
    ''' Carries the raw reply text after it has been read in full.
    ''' </summary>
    Public Event EndSend(ByVal sXML As String)
    ''' <summary>
    ''' Carries the exception message, not XML.
    ''' </summary>
    Public Event ErrorSend(ByVal sXML As String)
    ''' <summary>
    ''' Raised 51 × 51 = 2601 times between the type-4 and type-9 requests. iMax is always 50 and
    ''' iValue runs from 0 to 50, repeating each value 51 times.
    ''' </summary>
    Public Event WaitSend(ByVal iMax As Long, ByVal iValue As Long)


    ''' <summary>
    ''' Both dates are expected as yyyy-MM-dd; they are only used by the qualifications request. The
    ''' connection string is only used by AlterarContratoTrabalhador.
    ''' </summary>
    Public Sub New(ByVal sConnection As String, _
                   ByVal sEmpNISS As String, _
                   ByVal sSenhaNISS As String, _
                   ByVal FuncID As Long, _
                   ByVal sDataIni As String, _
                   ByVal sDataFim As String, _
                   ByVal bUsoTestes As Boolean)

        ' Como o numero da empresa pode estar formatado
        ' colocar sem formatação
        m_EmpresaNISS = sEmpNISS.Replace(" ", "")
        ' Example: "123 456.789" becomes "123456789" after both replacements.
        m_EmpresaNISS = m_EmpresaNISS.Replace(".", "")
        m_SenhaNISS = sSenhaNISS

        m_trabID = FuncID
        m_DataFim = sDataFim
        m_DataIni = sDataIni

        m_UsoParaTeste = bUsoTestes
        ' In test mode the supplied company number and password are discarded and replaced by the
        ' fixed test login below.
        If m_UsoParaTeste Then
            m_EnderecoWebService = "https://preapp.seg-social.pt"
            ' Por usa tem dados login de teste chumbados
            ' para teste
            m_EmpresaNISS = "YOUR_TEST_NISS"
            m_SenhaNISS = "YOUR_TEST_PASSWORD"
        Else
            m_EnderecoWebService = "https://app.seg-social.pt"
        End If
        ' ENVIOSS_WEBSERVICE, when set, points either mode at another address.
        m_EnderecoWebService = If(Environment.GetEnvironmentVariable("ENVIOSS_WEBSERVICE"), m_EnderecoWebService)


        ' Example: FuncID 42 gives StartupPath\WSSS\S42.xml here and StartupPath\WSSS\R42 as the
        ' reply base. The WSSS folder is not created by this class.
        m_FileEnvio = Application.StartupPath & "\WSSS\S" & m_trabID.ToString & ".xml"
        m_FileResposta = Application.StartupPath & "\WSSS\R" & m_trabID.ToString

        m_ConnectString = sConnection

        m_ErroGrave = False
        m_MensagemErro = ""

    End Sub

    Public ReadOnly Property CodigoResposta() As String
        Get
            Return m_codigoResposta
        End Get
    End Property

    Public ReadOnly Property MensagemResposta() As String
        Get
            Return m_MensagemResposta
        End Get
    End Property

    Public ReadOnly Property Token() As String
        Get
            Return m_Token
        End Get
    End Property

    ''' <summary>
    ''' Same field as XMLMsg. Setting it has no effect on ExecutarOperacao, which rebuilds the body
    ''' through BuildXML before sending.
    ''' </summary>
    Public Property XMLEnviado() As String
        Get
            Return m_XMLMsg
        End Get
        Set(ByVal Value As String)
            m_XMLMsg = Value
        End Set
    End Property

    ''' <summary>
    ''' Same field as XMLResp; holds the most recent reply, which after a code-4 call is the code-9
    ''' reply.
    ''' </summary>
    Public Property XMLRecebido() As String
        Get
            Return m_XMLResp
        End Get
        Set(ByVal Value As String)
            m_XMLResp = Value
        End Set
    End Property

    Public ReadOnly Property FileEnvio() As String
        Get
            Return m_FileEnvio
        End Get
    End Property

    Public ReadOnly Property FileRespostaOK() As String
        Get
            Return m_FileResposta & ".ok"
        End Get
    End Property

    Public ReadOnly Property FileRespostaKO() As String
        Get
            Return m_FileResposta & ".ko"
        End Get
    End Property

    Public ReadOnly Property XMLMsg() As String
        Get
            Return m_XMLMsg
        End Get
    End Property

    Public ReadOnly Property XMLResp() As String
        Get
            Return m_XMLResp
        End Get
    End Property

    Public ReadOnly Property Mensagem() As String
        Get
            Return m_MensagemErro
        End Get
    End Property

    ''' <summary>
    ''' Returns m_ErroPos, which no code in this class assigns.
    ''' </summary>
    Public ReadOnly Property ErroNumero() As Integer
        Get
            Return m_ErroPos
        End Get
    End Property

    ''' <summary>
    ''' Returns m_ErroGrave, which only the constructor sets (to False).
    ''' </summary>
    Public ReadOnly Property ErroGrave() As Boolean
        Get
            Return m_ErroGrave
        End Get
    End Property


    ''' <summary>
    ''' Codes 0–4 and 9 are recognised; any other code gives an empty path and an empty body, posted
    ''' to the bare base address. Returns True only if an HTTP reply was received and read; a SOAP
    ''' error inside that reply still returns True, so callers must check CodigoResposta and
    ''' MensagemResposta.
    ''' </summary>
    Public Function ExecutarOperacao(ByVal iTipo As Integer) As Boolean
        Dim sRetorno = ""
        Dim bOK = False

        Try
            Dim XMLMsg As String

            ' Must run before BuildXML so the URL and body belong to the same operation.
            m_UrlSegSocialDireta = m_EnderecoWebService & GetWebServiceOperation(iTipo)
            XMLMsg = BuildXML(iTipo)

            RaiseEvent BeginSend(XMLEnviado)

            ' Força o framework a verificar o certificado htps do servidor
            ' Caso contrário gera erro: "Não foi possível estabelecer uma
            ' relação de confiança no canal seguro SSL/TLS"              
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ' Both settings are process-wide on ServicePointManager, so they also apply to every
            ' other HttpWebRequest in the application. Only TLS 1.2 is offered.
            ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificadoValido

            ' Pass the username and password to WebRequest object
            Dim Url = New Uri(m_UrlSegSocialDireta)


            Dim HttpRqst As HttpWebRequest = HttpWebRequest.Create(m_UrlSegSocialDireta)
            ' Configura a requisição
            HttpRqst.Method = "POST"
            HttpRqst.ContentType = "text/xml"
            Dim credCache = New CredentialCache()

            ' Pass the username and password to WebRequest object
            Dim netCred As NetworkCredential = New NetworkCredential(m_EmpresaNISS, m_SenhaNISS)
            ' The Basic credentials are registered for this exact operation URL only.
            credCache.Add(Url, "Basic", netCred)
            HttpRqst.PreAuthenticate = True
            HttpRqst.Credentials = credCache


            ' ContentLength must be the UTF-8 byte count, not the character count; for example "ç"
            ' is one character but two bytes.
            Dim bytes As Byte() = (New System.Text.UTF8Encoding()).GetBytes(XMLMsg)
            HttpRqst.ContentLength = bytes.Length
            ' The request stream must be closed before GetResponse, otherwise the body is not
            ' completed.
            Dim newStream As IO.Stream = HttpRqst.GetRequestStream()
            newStream.Write(bytes, 0, bytes.Length)
            newStream.Close()
            ' GetResponse throws WebException for 4xx and 5xx statuses, so a SOAP fault returned
            ' with status 500 ends in the Catch below, not here.
            Using HttpResp As HttpWebResponse = HttpRqst.GetResponse

                Dim enc = System.Text.Encoding.GetEncoding("utf-8")
                Dim strDataStream = New StreamReader(HttpResp.GetResponseStream(), enc)
                sRetorno = strDataStream.ReadToEnd()

                HttpResp.Close()

                m_XMLResp = sRetorno

                RaiseEvent EndSend(XMLRecebido)

                bOK = True
            End Using

        Catch ex As Exception
            ' On any failure the reply is left as sRetorno, which is still empty unless the error
            ' came after reading. bOK stays False, so the key and result code keep their previous
            ' values.
            m_MensagemErro = ex.Message
            m_XMLResp = sRetorno
            RaiseEvent ErrorSend(m_MensagemErro)

        End Try

        If bOK Then


            ' Read from every successful reply. After the type-9 call below it is overwritten by
            ' that reply's value, which is empty if the reply has no <chave>.
            m_Token = GetValueXML("chave", m_XMLResp)

            ' Type 4 only starts a contract search; the data is fetched by a type-9 request that
            ' sends back the key just stored in m_Token.
            If iTipo = 4 Then
                ' The loop only raises events and does not pause by itself; any actual waiting
                ' depends on the WaitSend handler.
                For i As Long = 0 To 50
                    For j As Integer = 0 To 50
                        RaiseEvent WaitSend(50, i)
                    Next
                Next

                ' Recursive call: it rebuilds m_UrlSegSocialDireta, m_XMLMsg and m_XMLResp, so the
                ' result fields below are read from the type-9 reply.
                bOK = ExecutarOperacao(9)
            End If

            If bOK Then
                ' GetValueXML returns "" when the element is absent, so these fields are never
                ' Nothing after a successful call.
                m_codigoResposta = GetValueXML("codigo-resultado", m_XMLResp)
                m_MensagemResposta = GetValueXML("mensagens-erro", m_XMLResp)
            End If

        End If

        Return bOK

    End Function

    ''' <summary>
    ''' Accepts the server certificate only when the framework's own validation found no chain, name
    ''' or availability errors.
    ''' </summary>
    Private Shared Function CertificadoValido(ByVal sender As Object, ByVal certification As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function


    ''' <summary>
    ''' Codes 4 and 9 share one endpoint; only the request body built by BuildXML tells them apart.
    ''' Unknown codes return "".
    ''' </summary>
    Private Function GetWebServiceOperation(ByVal iOp As Integer) As String
        Dim sRetorno = ""
        Select Case iOp
            Case 0
                sRetorno = "/ws/idq/WsIdqQualificacoesTrabalhadoresVinculadosEE_Request?wsdl"
            Case 1
                sRetorno = "/ws/contrato/v1/obterComunicacoes?wsdl"
            Case 2
                sRetorno = "/ws/contrato/v1/registarVinculoTrabalhador?wsdl"
            Case 3
                sRetorno = "/ws/contrato/v1/alterarContratoTrabalho?wsdl"
            Case 4
                sRetorno = "/ws/contrato/v1/contratos?wsdl" ' Este é iniciação
            Case 9
                sRetorno = "/ws/contrato/v1/contratos?wsdl" ' este é consulta...
        End Select

        Return sRetorno

    End Function

    ''' <summary>
    ''' Display text for the same codes as GetWebServiceOperation; unknown codes return "".
    ''' </summary>
    Public Function GetOperationDescription(ByVal iOp As Integer) As String
        Dim sRetorno = ""
        Select Case iOp
            Case 0
                sRetorno = "Obter vinculos dos trabalhadores"
            Case 1
                sRetorno = "Obter lista de comunicações"
            Case 2
                sRetorno = "Registar contrato do trabalhador"
            Case 3
                sRetorno = "Alterar contrato do trabalhador"
            Case 4
                sRetorno = "Consultar contratos"
            Case 9
                sRetorno = "Consultar contratos(Token)..."
        End Select

        Return sRetorno

    End Function

    ''' <summary>
    ''' Replaces every apostrophe with an acute accent; not called anywhere in this class.
    ''' </summary>
    Private Function CvTextoSQL(ByVal s As String) As String
        s = s.Replace("'", "´")
        Return s
    End Function

    ''' <summary>
    ''' Stores the body in m_XMLMsg as well as returning it, so XMLEnviado reflects it before
    ''' BeginSend is raised. Unknown codes leave both empty.
    ''' </summary>
    Private Function BuildXML(ByVal iOp As Integer) As String

        m_XMLMsg = ""
        Select Case iOp
            ' Qualificações para a empresa
            Case 0
                m_XMLMsg = BuildXML_GetQualificacoes()

                ' Lista de comunicações
            Case 1
                m_XMLMsg = BuildXML_Comunicacoes()

            ' Registar trabalhador
            Case 2
                m_XMLMsg = BuildXML_RegistarTrabalhador()

            ' Alterar contrato...
            Case 3
                m_XMLMsg = BuildXML_AlterarContratoTrabalhador()

            ' Consultar contratos - iniciar operação de consulta
            ' Provoca o envio de email com um token que deve ser
            ' usado na consulta...
            Case 4
                m_XMLMsg = BuildXML_GetContratos()

            ' Consultar contratos - obter os dados com o token-
            ' Funciona três minutos depois da iniciação...
            Case 9
                m_XMLMsg = BuildXML_GetContratosChave()

        End Select

        Return m_XMLMsg

    End Function
    Private Function BuildXML_GetQualificacoes() As String
        Dim sb As New StringBuilder

        sb.Append("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:vo=""http://vo.webservice.wsidq.segsocial.pt"">")
        sb.Append(" <soapenv:Header/>")
        sb.Append(" <soapenv:Body>")
        sb.Append("     <vo:getQualificacoesTrabalhadoresVinculadosEE>")
        ' The dates passed to the constructor (yyyy-MM-dd), or these fixed ones when none were.
        sb.Append("         <dataFimPesquisa>" & If(m_DataFim = "", "2023-03-31", m_DataFim) & "T00:00:00Z</dataFimPesquisa>")
        ' The time part is appended here. Example: m_DataIni "2024-01-15" is sent as
        ' 2024-01-15T00:00:00Z.
        sb.Append("         <dataInicioPesquisa>" & If(m_DataIni = "", "1999-10-01", m_DataIni) & "T00:00:00Z</dataInicioPesquisa>")
        ' An explicit nil element asks for no single worker filter.
        sb.Append("         <nissPS xsi:nil=""true""/>")
        sb.Append("     </vo:getQualificacoesTrabalhadoresVinculadosEE>")
        sb.Append(" </soapenv:Body>")
        sb.Append("</soapenv:Envelope>")

        Return sb.ToString
    End Function

    Private Function BuildXML_Comunicacoes() As String
        Dim sb As New StringBuilder

        sb.Append("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:vo=""http://vo.webservice.contrato.segsocial.pt"">")
        sb.Append(" <soapenv:Header/>")
        sb.Append(" <soapenv:Body>")
        sb.Append("     <vo:obterComunicacoes>")
        ' The worker list is only written when m_TesteNISS has exactly 11 characters; otherwise
        ' the request has no filter element.
        If m_TesteNISS.Length = 11 Then
            sb.Append("         <list-niss-trabalhador>")
            sb.Append(WriteTag(4, "niss-trabalhador", m_TesteNISS))
            sb.Append("         </list-niss-trabalhador>")
        End If
        sb.Append("     </vo:obterComunicacoes>")
        sb.Append(" </soapenv:Body>")
        sb.Append("</soapenv:Envelope>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Sends a fixed set of sample contract values; nothing here comes from the database or the
    ''' constructor except m_TesteNISS.
    ''' </summary>
    Private Function BuildXML_RegistarTrabalhador() As String
        Dim sb As New StringBuilder
        Dim sNISS = m_TesteNISS  ' 11 dígitos
        Dim sNascimento = "1961-02-10"  ' AAAA-MM_DD
        Dim sMotivo = "A"    ' A -Adimitido; D_Despedimento; C-Cessação
        Dim sTipoPrestacao = "P" ' T-Tempo Completo; A - Tempo Parcial; P-Part- Time
        Dim dIniContrato = "2000-01-01"
        Dim sProfissao = "11111"

        ' Salário, com duas casa decimas separado por "."
        Dim sVencimento = (1234.5).ToString("##0.00")
        ' The format has no group separator, so the comma can only be the decimal one. Example:
        ' 1234.5 gives "1234.50", or "1234,50" under a comma culture, and both end as "1234.50".
        sVencimento = sVencimento.Replace(",", ".") ' Pode acontece a configuração tar "," como separador

        sb.Append("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:vo=""http://vo.webservice.contrato.segsocial.pt"">")
        sb.Append(" <soapenv:Header/>")
        sb.Append(" <soapenv:Body>")
        sb.Append("     <vo:registarVinculo>")

        sb.Append(WriteTag(3, "niss-trabalhador", sNISS))
        sb.Append(WriteTag(3, "data-nascimento", sNascimento))
        sb.Append(WriteTag(3, "inicio-contrato", dIniContrato))
        sb.Append(WriteTag(3, "modalidade-contrato", sMotivo))
        sb.Append(WriteTag(3, "prestacao-trabalho", sTipoPrestacao))
        sb.Append(WriteTag(3, "profissao", sProfissao))
        sb.Append(WriteTag(3, "remuneracao-base", sVencimento))
        ' Fixed workplace code "1".
        sb.Append(WriteTag(3, "local-trabalho", "1"))

        sb.Append("     </vo:registarVinculo>")
        sb.Append(" </soapenv:Body>")
        sb.Append("</soapenv:Envelope>")

        Return sb.ToString

    End Function


    ''' <summary>
    ''' Unlike the registration request, this body has no birth date or workplace. It uses the
    ''' interfaces namespace with the int prefix rather than vo.
    ''' </summary>
    Private Function BuildXML_AlterarContratoTrabalhador() As String
        Dim sb As New StringBuilder
        Dim sNISS = m_TesteNISS  ' 11 dígitos
        Dim sMotivo = "A"    ' A -Adimitido; D_Despedimento; C-Cessação
        Dim sTipoPrestacao = "P" ' T-Tempo Completo; A - Tempo Parcial; P-Part- Time
        Dim dIniContrato = "2000-01-02"
        Dim sProfissao = "25110"

        ' Salário, com duas casa decimas separado por "."
        Dim sVencimento = (1272.5).ToString("##0.00")
        sVencimento = sVencimento.Replace(",", ".") ' Pode acontece a configuração tar "," como separador

        ' levar atenção que esta no namespace INT
        sb.Append("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:int=""http://interfaces.webservice.contrato.segsocial.pt"">")
        ' Sample values only; AlterarContratoTrabalhador builds the same request from the database
        ' instead of calling this builder.
        sb.Append(" <soapenv:Header/>")
        sb.Append(" <soapenv:Body>")
        sb.Append("     <int:alterarContratoTrabalho>")

        sb.Append(WriteTag(3, "niss-trabalhador", sNISS))
        sb.Append(WriteTag(3, "inicio-contrato", dIniContrato))
        sb.Append(WriteTag(3, "modalidade-contrato", sMotivo))
        sb.Append(WriteTag(3, "prestacao-trabalho", sTipoPrestacao))
        sb.Append(WriteTag(3, "profissao", sProfissao))
        sb.Append(WriteTag(3, "remuneracao-base", sVencimento))

        sb.Append("     </int:alterarContratoTrabalho>")
        sb.Append(" </soapenv:Body>")
        sb.Append("</soapenv:Envelope>")

        Return sb.ToString

    End Function


    Private Function BuildXML_GetContratos() As String
        Dim sb As New StringBuilder
        Dim sDateIni = "1999-01-01" ' AAAA-MM-DD
        ' The end date is today's date in the local clock, so repeated calls on different days
        ' search different ranges.
        Dim sDateFim = Now.ToString("yyyy-MM-dd")

        sb.Append("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:vo=""http://vo.webservice.contrato.segsocial.pt"">")
        sb.Append(" <soapenv:Header/>")
        sb.Append(" <soapenv:Body>")
        sb.Append("     <vo:pesquisaContratos>")

        ' Same 11-character check as in the communications request; without it the search carries
        ' only the date range.
        If m_TesteNISS.Length = 11 Then
            sb.Append("         <trabalhadores>")
            sb.Append(WriteTag(4, "niss-trabalhador", m_TesteNISS))
            sb.Append("         </trabalhadores>")
        End If
        sb.Append(WriteTag(3, "data-inicio", sDateIni))
        sb.Append(WriteTag(3, "data-fim", sDateFim))
        sb.Append("     </vo:pesquisaContratos>")
        sb.Append(" </soapenv:Body>")
        sb.Append("</soapenv:Envelope>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Precondition: m_Token must already hold the key from a type-4 reply. WriteTag calls Trim on
    ''' it, so a Nothing token throws.
    ''' </summary>
    Private Function BuildXML_GetContratosChave() As String
        Dim sb As New StringBuilder

        sb.Append("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:vo=""http://vo.webservice.contrato.segsocial.pt"">")
        sb.Append(" <soapenv:Header/>")
        sb.Append(" <soapenv:Body>")
        sb.Append("     <vo:getDadosContratos>")
        sb.Append(WriteTag(3, "chave", m_Token))
        sb.Append("     </vo:getDadosContratos>")
        sb.Append(" </soapenv:Body>")
        sb.Append("</soapenv:Envelope>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Example: WriteTag(3, "profissao", " 25110 ") returns 15 spaces followed by
    ''' "&lt;profissao&gt;25110&lt;/profissao&gt;". The tag and the value are trimmed, and the value
    ''' is placed between the tags as given.
    ''' </summary>
    Private Function WriteTag(ByVal nPos As Integer, _
                              ByVal sTag As String, _
                              ByVal svalor As String) As String

        Return Space(nPos * 5) & "<" & sTag.Trim & ">" & svalor.Trim & "</" & sTag.Trim & ">"

    End Function

    ''' <summary>
    ''' Plain text search, not XML parsing: it only matches the exact text "&lt;tag&gt;", so a
    ''' prefixed or attributed element is not found. It takes the first start tag and the first end
    ''' tag.
    ''' </summary>
    Private Function GetValueXML(ByVal sTag As String, _
                           ByVal sXML As String) As String

        Dim sStartTag = "<" & sTag & ">"
        Dim sEndTag = "</" & sTag & ">"
        Dim nStartPos = sXML.IndexOf(sStartTag)
        Dim nEndPos = sXML.IndexOf(sEndTag)
        Dim sValue = ""

        Dim nPos As Integer = 0
        ' Position 0 is treated as not found, as is an end tag before the start tag; each such
        ' case returns "".
        If nStartPos > 0 And nEndPos > 0 And nEndPos > nStartPos Then
            nPos = nStartPos + sStartTag.Length
            ' Example: for "<r><chave>AB12</chave></r>" the start is 3, nPos is 3 + 7 = 10, the
            ' end is 14, and Substring(10, 4) gives "AB12".
            sValue = sXML.Substring(nPos, nEndPos - nPos)

        End If

        Return sValue

    End Function

    ''' <summary>
    ''' Differs from ExecutarOperacao in two ways. It sends the body already in m_XMLMsg instead of
    ''' building one, and it first writes that body to FileEnvio. Only AlterarContratoTrabalhador
    ''' calls it in this class.
    ''' </summary>
    Private Function EfetuarComunicacao(ByVal iTipo As Integer) As Boolean
        Dim sRetorno = ""
        Dim bOK = False

        Try
            Dim XMLMsg As String
            ' Runs inside the Try, so a failure to write the request file ends the send before any
            ' network call.
            GerarEnvio()

            m_UrlSegSocialDireta = m_EnderecoWebService & GetWebServiceOperation(iTipo)
            ' The caller must have filled m_XMLMsg; an empty field is posted as an empty body.
            XMLMsg = m_XMLMsg

            RaiseEvent BeginSend(XMLEnviado)

            ' Força o framework a verificar o certificado htps do servidor
            ' Caso contrário gera erro: "Não foi possível estabelecer uma
            ' relação de confiança no canal seguro SSL/TLS"              
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificadoValido

            ' Pass the username and password to WebRequest object
            Dim Url = New Uri(m_UrlSegSocialDireta)


            Dim HttpRqst As HttpWebRequest = HttpWebRequest.Create(m_UrlSegSocialDireta)
            ' Configura a requisição
            HttpRqst.Method = "POST"
            HttpRqst.ContentType = "text/xml"
            Dim credCache = New CredentialCache()

            ' Pass the username and password to WebRequest object
            Dim netCred As NetworkCredential = New NetworkCredential(m_EmpresaNISS, m_SenhaNISS)
            credCache.Add(Url, "Basic", netCred)
            HttpRqst.PreAuthenticate = True
            HttpRqst.Credentials = credCache


            Dim bytes As Byte() = (New System.Text.UTF8Encoding()).GetBytes(XMLMsg)
            HttpRqst.ContentLength = bytes.Length
            Dim newStream As IO.Stream = HttpRqst.GetRequestStream()
            newStream.Write(bytes, 0, bytes.Length)
            newStream.Close()
            Using HttpResp As HttpWebResponse = HttpRqst.GetResponse

                Dim enc = System.Text.Encoding.GetEncoding("utf-8")
                Dim strDataStream = New StreamReader(HttpResp.GetResponseStream(), enc)
                sRetorno = strDataStream.ReadToEnd()

                HttpResp.Close()

                m_XMLResp = sRetorno

                RaiseEvent EndSend(XMLRecebido)

                bOK = True
            End Using

        Catch ex As Exception
            m_MensagemErro = ex.Message
            m_XMLResp = sRetorno
            RaiseEvent ErrorSend(m_MensagemErro)


        End Try

        If bOK Then


            m_Token = GetValueXML("chave", m_XMLResp)

            ' Never true for the code 3 passed by AlterarContratoTrabalhador. If reached, it
            ' continues through ExecutarOperacao(9) exactly as ExecutarOperacao does.
            If iTipo = 4 Then
                For i As Long = 0 To 50
                    For j As Integer = 0 To 50
                        RaiseEvent WaitSend(50, i)
                    Next
                Next

                bOK = ExecutarOperacao(9)
            End If

            If bOK Then
                m_codigoResposta = GetValueXML("codigo-resultado", m_XMLResp)
                m_MensagemResposta = GetValueXML("mensagens-erro", m_XMLResp)
            End If

        End If


        Return bOK

    End Function

    ''' <summary>
    ''' Writes the request body to FileEnvio. Well-formed XML is parsed and saved through
    ''' XmlDocument, which may change its formatting; anything else is written as raw text.
    ''' </summary>
    Private Sub GerarEnvio()
        ' Gera ficheiro de envio à comunicação
        Dim sFileEnvio = FileEnvio
        Dim xmlDoc = New XmlDocument()
        Try
            Dim ioStringReader As TextReader = New StringReader(Me.m_XMLMsg)
            xmlDoc.Load(ioStringReader)
            xmlDoc.Save(sFileEnvio)

        Catch ex As Exception
            ' If this fallback write also fails, the exception goes to the caller's Catch.
            Dim objWriter = New StreamWriter(sFileEnvio)
            objWriter.Write(Me.m_XMLMsg)
            objWriter.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes the reply to the .ok file when bResposta is True and to the .ko file otherwise. It
    ''' overwrites any earlier file for the same worker.
    ''' </summary>
    Private Sub GerarResposta(ByVal bResposta As Boolean)
        ' Gera ficheiro de resposta à comunicação
        Dim sFileResposta = CStr(IIf(bResposta, FileRespostaOK, FileRespostaKO))

        Dim xmlDoc = New XmlDocument()
        ' External DTDs or entities are not resolved while the reply is loaded.
        xmlDoc.XmlResolver = Nothing
        Try
            Dim ioStringReader As TextReader = New StringReader(Me.m_XMLResp)
            xmlDoc.Load(ioStringReader)
            xmlDoc.Save(sFileResposta)

        Catch ex As Exception
            ' Raw text fallback for non-XML content, such as an exception message stored in
            ' m_XMLResp.
            Dim objWriter = New StreamWriter(sFileResposta)
            objWriter.Write(Me.m_XMLResp)
            objWriter.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Reads the worker's contract from the database, sends the change as code 3, and on result
    ''' code 1 marks the worker as sent. Returns True only when the query, the send, the result code
    ''' and the update all succeed. The connection opened here stays open across the send and is
    ''' closed at the end.
    ''' </summary>
    Public Function AlterarContratoTrabalhador() As Boolean
        Dim sb As New StringBuilder
        Dim iTipoOper = 3
        Dim bOK As Boolean
        Dim sNISS As String = ""
        Dim sModalidade As String = ""
        Dim sPrestacao As String = ""
        Dim dIniContrato As String = ""
        Dim sCargo As String = ""
        Dim CurVencimento As Decimal = 0
        Dim curDiuturnidades As Decimal = 0


        Dim cn As New SqlConnection(m_ConnectString)
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim sSQL As String = ""

        Try

            cn.Open()
            cmd = cn.CreateCommand

            ' The parameter keeps m_trabID out of the SQL text. CASE maps TipoTWSPessoa 1 to 'T',
            ' 2 to 'A' and anything else to 'P'. Dots are stripped from the profession code, so
            ' "25.110" becomes "25110".
            sSQL = "SELECT NumBenefPessoa As TNISS, " & _
                               "DtNascPessoa AS DtNasc, " & _
                                "InicioContratoPessoa As iniContrato, " & _
                                " FimContratoPessoa As FimContrato, " & _
                                "CodTabCtr AS Modalidade, " & _
                                " CASE TipoTWSPessoa WHEN 1 THEN 'T' WHEN 2 THEN 'A' ELSE 'P' END AS Prestacao, " & _
                                " REPLACE(CodProfissao,'.','') AS Profissao, " & _
                                "CodLocalTrabalho, " & _
                                " VencBasePessoa as Salario, " & _
                                "NumDiuturPessoa * ValorDiuturPessoa AS Diuturnidades " & _
                      " FROM Funcionario AS F " & _
                      " INNER JOIN Contrato AS CT (NOLOCK) ON F.IdContrato = CT.IdContrato " & _
                      " INNER JOIN TabContratoCL AS CL (nolock) ON CT.IdTabCtr = CL.IdTabCtr " & _
                      " INNER JOIN LocalTrabalho AS L (nolock) ON F.IdLocalTrabalho = L.IdLocalTrabalho " & _
                      " INNER JOIN Profissoes AS P (nolock) ON F.IdProfissao = P.IdProfissao " & _
                      " LEFT JOIN TabMotivoCL AS MO (nolock) ON F.IdTabMot = MO.IdTabMot " & _
                      " WHERE F.IdPessoa = @IdPessoa"

            cmd.CommandType = CommandType.Text
            cmd.CommandText = sSQL
            cmd.Parameters.AddWithValue("@IdPessoa", m_trabID)
            dr = cmd.ExecuteReader()

            ' Criar um documento para consulta
            While dr.Read()
                ' bOK becomes True if at least one row matches. When several rows match, the
                ' values of the last one are sent.
                bOK = True

                sNISS = Trim(dr.GetString(dr.GetOrdinal("TNISS")) & "")
                sModalidade = Trim(dr.GetString(dr.GetOrdinal("Modalidade")) & "")
                sPrestacao = Trim(dr.GetString(dr.GetOrdinal("Prestacao")) & "")
                sCargo = Trim(dr.GetString(dr.GetOrdinal("Profissao")) & "")
                ' GetDecimal requires the column to come back as a SQL decimal; any other type
                ' throws and ends in the Catch.
                CurVencimento = dr.GetDecimal(dr.GetOrdinal("Salario"))
                curDiuturnidades = dr.GetDecimal(dr.GetOrdinal("Diuturnidades"))


                dIniContrato = Trim(dr.GetString(dr.GetOrdinal("IniContrato")) & "")
                ' Start dates shorter than 10 characters (yyyy-MM-dd) are sent as an empty
                ' element.
                If dIniContrato.Length < 10 Then dIniContrato = ""
                ' An open-ended contract has a NULL end date, read here as "".
                Dim nLen = Trim(dr("FimContrato") & "").Length
            End While
            dr.Close()

            If bOK Then
                ' levar atenção que esta no namespace INT
                sb.Append("<soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:int=""http://interfaces.webservice.contrato.segsocial.pt"">")
                sb.Append(" <soapenv:Header/>")
                sb.Append(" <soapenv:Body>")
                sb.Append("     <int:alterarContratoTrabalho>")
                sb.Append(WriteTag(3, "niss-trabalhador", sNISS))
                sb.Append(WriteTag(3, "inicio-contrato", dIniContrato))
                sb.Append(WriteTag(3, "modalidade-contrato", sModalidade))
                sb.Append(WriteTag(3, "prestacao-trabalho", sPrestacao))
                sb.Append(WriteTag(3, "profissao", sCargo))
                ' Zero or negative amounts are left out of the request instead of being sent as
                ' 0.00.
                If CurVencimento > 0 Then
                    sb.Append(WriteTag(3, "remuneracao-base", CurVencimento.ToString("##0.00").Replace(",", ".")))
                End If
                If curDiuturnidades > 0 Then
                    ' Example: 2 diuturnidades of 35.00 give 70.00, sent as "70.00"; a count of 0
                    ' leaves the element out.
                    sb.Append(WriteTag(3, "diuturnidades", curDiuturnidades.ToString("##0.00").Replace(",", ".")))
                End If
                sb.Append("     </int:alterarContratoTrabalho>")
                sb.Append(" </soapenv:Body>")
                sb.Append("</soapenv:Envelope>")

                ' Sets the body that EfetuarComunicacao will write to file and post.
                m_XMLMsg = sb.ToString

            End If

        Catch ex As Exception
            ' The exception message goes into both the reply and the error text, so the .ko file
            ' written later contains that message.
            bOK = False
            m_XMLResp = ex.Message
            m_MensagemErro = ex.Message

        End Try

        ' Executar operação de Envio remoto
        If bOK Then
            ' If no row matched, nothing is sent and m_MensagemErro keeps its previous value.
            bOK = EfetuarComunicacao(iTipoOper)

        End If

        ' Se temos correio, verificar reposta
        If bOK Then
            ' Val accepts "1" or "1.0" as success. A reply without codigo-resultado leaves
            ' m_codigoResposta empty, which Val reads as 0, a failure.
            If Val(m_codigoResposta) <> 1 Then

                ' The server's error messages replace the error text shown through Mensagem.
                bOK = False
                m_MensagemErro = m_MensagemResposta

            Else
                ' Style 120 truncated to 10 characters stores the date as yyyy-mm-dd.
                sSQL = "UPDATE Funcionario SET EnvTWSPessoa = 1, DataTWSPessoa = CONVERT(NVARCHAR(10),GETDATE(),120) " & _
                                " WHERE IdPessoa = @IdPessoa"

                Try
                    ' Reuses the connection opened for the SELECT; the reader was closed before
                    ' the send, so a new command can run.
                    cmd = cn.CreateCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = sSQL
                    cmd.Parameters.AddWithValue("@IdPessoa", m_trabID)
                    cmd.ExecuteNonQuery()

                Catch ex As Exception
                    bOK = False
                    m_MensagemErro = ex.Message

                End Try

            End If
        End If

        ' Closing a connection that failed to open does not throw, so this also runs after an Open
        ' failure.
        cn.Close()

        ' Runs on every path, including database failures before any send.
        GerarResposta(bOK)

        Return bOK

    End Function

End Class
