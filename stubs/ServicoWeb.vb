' Stand-in for the Segurança Social Direta web service, which these machines cannot reach: an
' HttpListener on 127.0.0.1 that takes the paths and SOAP envelopes that ClsEnvio sends, with Basic
' credentials checked against the company NISS and password pairs it was started with. It checks
' the fields it is sent and keeps in memory what each company has communicated. Every reply carries
' codigo-resultado (1 accepted, 2 refused) and mensagens-erro as plain unprefixed elements.
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml.Linq

Public Class ServicoWeb
    Private Shared ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"

    ' The operations each path of ClsEnvio.GetWebServiceOperation takes.
    Private Shared ReadOnly Operacoes As New Dictionary(Of String, String()) From {
        {"/ws/idq/WsIdqQualificacoesTrabalhadoresVinculadosEE_Request", {"getQualificacoesTrabalhadoresVinculadosEE"}},
        {"/ws/contrato/v1/obterComunicacoes", {"obterComunicacoes"}},
        {"/ws/contrato/v1/registarVinculoTrabalhador", {"registarVinculo"}},
        {"/ws/contrato/v1/alterarContratoTrabalho", {"alterarContratoTrabalho"}},
        {"/ws/contrato/v1/contratos", {"pesquisaContratos", "getDadosContratos"}}}

    ' What each field must look like; "data" is a yyyy-MM-dd date.
    Private Shared ReadOnly Regras As New Dictionary(Of String, String) From {
        {"niss-trabalhador", "^\d{11}$"},
        {"data-nascimento", "data"},
        {"inicio-contrato", "data"},
        {"modalidade-contrato", "^\S+$"},
        {"prestacao-trabalho", "^[TAP]$"},
        {"profissao", "^\d+$"},
        {"remuneracao-base", "^\d+(\.\d+)?$"},
        {"data-inicio", "data"},
        {"data-fim", "data"}}

    Private Class Empresa
        ' Each registration or change, as the fields sent plus "operacao".
        Public Comunicacoes As New List(Of XElement)
        ' chave → data-inicio, data-fim
        Public Pesquisas As New Dictionary(Of String, String())
    End Class

    Private ReadOnly m_Escuta As New HttpListener
    Private ReadOnly m_Senhas As New Dictionary(Of String, String)
    Private ReadOnly m_Empresas As New Dictionary(Of String, Empresa)

    ''' <summary>
    ''' Each pair is "NISS:senha".
    ''' </summary>
    Public Sub New(ByVal iPorta As Integer, ByVal pares As IEnumerable(Of String))
        For Each par In pares
            Dim partes = par.Split(New Char() {":"c}, 2)
            m_Senhas(partes(0)) = partes(1)
            m_Empresas(partes(0)) = New Empresa
        Next
        m_Escuta.Prefixes.Add("http://127.0.0.1:" & iPorta & "/")
    End Sub

    Public Sub Iniciar()
        m_Escuta.Start()
        Dim t As New Thread(Sub()
                                Do
                                    Dim ctx = m_Escuta.GetContext()
                                    Try
                                        Atender(ctx)
                                    Catch ex As Exception
                                        ctx.Response.StatusCode = 500
                                        ctx.Response.Close()
                                    End Try
                                Loop
                            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Atender(ByVal ctx As HttpListenerContext)
        Dim sNISS = ""
        Dim sSenha As String = Nothing
        Dim auth = ctx.Request.Headers("Authorization")
        If auth IsNot Nothing AndAlso auth.StartsWith("Basic ") Then
            Dim partes = Encoding.UTF8.GetString(Convert.FromBase64String(auth.Substring(6))).Split(New Char() {":"c}, 2)
            sNISS = partes(0)
            sSenha = partes.Last()
        End If
        Dim sEsperada As String = Nothing
        If Not m_Senhas.TryGetValue(sNISS, sEsperada) OrElse sEsperada <> sSenha Then
            ctx.Response.StatusCode = 401
            ctx.Response.AddHeader("WWW-Authenticate", "Basic realm=""Seguranca Social Direta""")
            ctx.Response.Close()
            Return
        End If

        Dim pedido = XDocument.Load(ctx.Request.InputStream).Root.Element(Soap + "Body").Elements().First()
        Dim sOperacao = pedido.Name.LocalName
        Dim aceites As String() = Nothing
        If Not Operacoes.TryGetValue(ctx.Request.Url.AbsolutePath, aceites) OrElse Not aceites.Contains(sOperacao) Then
            ctx.Response.StatusCode = 404
            ctx.Response.Close()
            Return
        End If

        Dim resposta = New XElement(sOperacao & "Response")
        Dim erros = Responder(m_Empresas(sNISS), sOperacao, pedido, resposta)
        resposta.AddFirst(New XElement("codigo-resultado", If(erros.Count = 0, 1, 2)), New XElement("mensagens-erro", String.Join("; ", erros)))
        Dim bytes = Encoding.UTF8.GetBytes(New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soapenv", Soap), New XElement(Soap + "Body", resposta)).ToString(SaveOptions.DisableFormatting))
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>
    ''' Does the operation for the company, adding its data to resposta; returns the faults found.
    ''' </summary>
    Private Shared Function Responder(ByVal emp As Empresa, ByVal sOperacao As String, ByVal pedido As XElement, ByVal resposta As XElement) As List(Of String)
        Dim erros As New List(Of String)
        Select Case sOperacao
            Case "registarVinculo", "alterarContratoTrabalho"
                Dim registo = Campos(pedido)
                Dim obrigatorios = If(sOperacao = "registarVinculo", {"niss-trabalhador", "data-nascimento", "inicio-contrato", "modalidade-contrato", "prestacao-trabalho", "profissao", "remuneracao-base"}, {"niss-trabalhador"})
                Verificar(registo, obrigatorios, erros)
                Dim sNISS = CStr(registo.Element("niss-trabalhador"))
                If sOperacao = "registarVinculo" AndAlso emp.Comunicacoes.Any(Function(c) CStr(c.Element("operacao")) = sOperacao AndAlso CStr(c.Element("niss-trabalhador")) = sNISS) Then
                    erros.Add("O trabalhador " & sNISS & " já tem vínculo com a entidade empregadora")
                End If
                If erros.Count = 0 Then
                    registo.Add(New XElement("operacao", sOperacao))
                    emp.Comunicacoes.Add(registo)
                End If
            Case "obterComunicacoes"
                Dim lista = pedido.Descendants("niss-trabalhador").Select(Function(e) e.Value).ToList()
                resposta.Add(New XElement("comunicacoes", emp.Comunicacoes.Where(Function(c) lista.Contains(CStr(c.Element("niss-trabalhador"))))))
            Case "getQualificacoesTrabalhadoresVinculadosEE"
                resposta.Add(New XElement("trabalhadores", emp.Comunicacoes.Where(Function(c) CStr(c.Element("operacao")) = "registarVinculo")))
            Case "pesquisaContratos"
                Dim pesquisa = Campos(pedido)
                Verificar(pesquisa, {"data-inicio", "data-fim"}, erros)
                If erros.Count = 0 Then
                    Dim sChave = Guid.NewGuid().ToString("N")
                    emp.Pesquisas(sChave) = {CStr(pesquisa.Element("data-inicio")), CStr(pesquisa.Element("data-fim"))}
                    resposta.Add(New XElement("chave", sChave))
                End If
            Case "getDadosContratos"
                Dim sChave = CStr(pedido.Element("chave"))
                Dim datas As String() = Nothing
                If sChave Is Nothing OrElse Not emp.Pesquisas.TryGetValue(sChave, datas) Then
                    erros.Add("Chave desconhecida: " & sChave)
                Else
                    resposta.Add(New XElement("chave", sChave), New XElement("contratos", emp.Comunicacoes.Where(
                        Function(c) String.CompareOrdinal(CStr(c.Element("inicio-contrato")), datas(0)) >= 0 AndAlso String.CompareOrdinal(CStr(c.Element("inicio-contrato")), datas(1)) <= 0)))
                End If
        End Select
        Return erros
    End Function

    ''' <summary>
    ''' The request's fields, unprefixed, each value trimmed.
    ''' </summary>
    Private Shared Function Campos(ByVal pedido As XElement) As XElement
        Return New XElement("contrato", pedido.Elements().Select(Function(e) New XElement(e.Name.LocalName, e.Value.Trim())))
    End Function

    ''' <summary>
    ''' Required fields must be there; every field there that has a rule must follow it.
    ''' </summary>
    Private Shared Sub Verificar(ByVal registo As XElement, ByVal obrigatorios As String(), ByVal erros As List(Of String))
        For Each sCampo In obrigatorios.Where(Function(c) registo.Element(c) Is Nothing)
            erros.Add(sCampo & ": em falta")
        Next
        For Each e In registo.Elements().Where(Function(x) Regras.ContainsKey(x.Name.LocalName))
            Dim sRegra = Regras(e.Name.LocalName)
            Dim dt As Date
            If Not If(sRegra = "data", Date.TryParseExact(e.Value, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt), Regex.IsMatch(e.Value, sRegra)) Then
                erros.Add(e.Name.LocalName & ": valor inválido '" & e.Value & "'")
            End If
        Next
    End Sub
End Class
