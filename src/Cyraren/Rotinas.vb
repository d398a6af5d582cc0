' Shared helpers build SQL literal text, convert dates and numbers, round VAT, pad text for
' fixed-width output, decode stored passwords and read or edit key=value connection strings. The
' functions hold no state. ValMoeda builds on ValSQL, and the connection-string readers share one
' pattern: find the upper-cased key, then cut up to the next semicolon. Text literals are quoted
' after apostrophes are replaced by an acute accent, which CVReverteSQL undoes. TestaLigacao and
' CampoExistetabela query SQL Server directly and turn failures into False.
Option Explicit On

Namespace Cyraren
Public Module Rotinas
    '----------------------------------------------------------------------------------+
    ' Caminho Definido no Registo
    '----------------------------------------------------------------------------------+
    Public Function Path() As String
        Return My.Application.Info.DirectoryPath
    End Function

    '----------------------------------------------------------------------------------+
    ' Converte uma hora no formato Texto sql
    '----------------------------------------------------------------------------------+
    Public Function CVHoraTextoSQL(ByVal dt As Date) As String
        Dim sHora As String

        ' Wraps the 24-hour time in single quotes, so 14:05 becomes '14:05', ready to place inside
        ' SQL text.
        sHora = "'" & dt.ToString("HH:mm") & "'"
        Return sHora
    End Function
    '----------------------------------------------------------------------------------+
    ' Converte uma hora no formato Texto 
    '----------------------------------------------------------------------------------+
    Public Function CVHoraTexto(ByVal dt As Date) As String
        Dim sHora As String

        sHora = dt.ToString("HH:mm")
        Return sHora
    End Function

    '----------------------------------------------------------------------------------+
    ' Converte um campo data no formato Texto para data
    '----------------------------------------------------------------------------------+
    Public Function CVTextoData(ByVal sData As String) As Date
        Dim d As Date

        ' Blank or whitespace-only input falls back to today's date in yyyy-MM-dd form.
        If Len(Trim(sData)) = 0 Then
            sData = Today.ToString("yyyy-MM-dd")
        End If
        ' A dash at position 5 means year-first text (yyyy-MM-dd). Any other text is read as
        ' day-first (dd-MM-yyyy): the day comes from the left two characters, the month from
        ' positions 4–5 and the year from the right four.
        If Mid(sData, 5, 1) = "-" Then
            ' Val gives 0 for non-numeric parts, and DateSerial rolls an out-of-range month or day
            ' into neighbouring months instead of failing.
            d = DateSerial(Val(Left(sData, 4)), Val(Mid(sData, 6, 2)), Val(Right(sData, 2)))
        Else
            d = DateSerial(Val(Right(sData, 4)), Val(Mid(sData, 4, 2)), Val(Left(sData, 2)))
        End If
        Return d
    End Function

    Public Function InverteData(ByVal dt As String) As String
        Dim d As String

        ' Switches between year-first and day-first text using the same dash-at-position-5 test as
        ' CVTextoData, so applying it twice restores the layout. The output separators are always
        ' dashes.
        If Mid(dt, 5, 1) = "-" Then
            d = Right(dt, 2) & "-" & Mid(dt, 6, 2) & "-" & Left(dt, 4)
        Else
            d = Right(dt, 4) & "-" & Mid(dt, 4, 2) & "-" & Left(dt, 2)
        End If
        Return d
    End Function
    '----------------------------------------------------------------------------------+
    ' Converte uma data no formato Texto sql
    '----------------------------------------------------------------------------------+
    Public Function CVDataTextoSQL(ByVal dt As Date) As String
        Dim sDataI As String

        sDataI = "'" & dt.ToString("yyyy-MM-dd") & "'"
        Return sDataI
    End Function

    '----------------------------------------------------------------------------------+
    ' Valor SQL
    '----------------------------------------------------------------------------------+
    Public Function ValSQL(ByVal sNumero As String) As Decimal
        Dim dValor As Decimal, sDec As String

        ' Formatting 1 as "0.0" in the current culture shows the local decimal separator, so
        ' character 1 of sDec is "," or "." depending on locale.
        sDec = 1.ToString("0.0")
        ' Commas and dots are both mapped to the local separator before CDec parses with the
        ' current culture, so "12,5" and "12.5" both give 12.5.
        sNumero = sNumero.Replace(",", sDec.Substring(1, 1))
        sNumero = sNumero.Replace(".", sDec.Substring(1, 1))
        dValor = CDec(sNumero)
        Return dValor
    End Function
    '----------------------------------------------------------------------------------+
    ' Valor arrendondado
    '----------------------------------------------------------------------------------+
    Public Function ValMoeda(ByVal sNumero As String, ByVal nDec As Short) As Decimal
        ' Math.Round on a Decimal uses banker's rounding by default, so 2.345 with 2 decimals
        ' gives 2.34 while 2.355 gives 2.36.
        Return Math.Round(ValSQL(sNumero), nDec)
    End Function


    '----------------------------------------------------------------------------------+
    ' Converte um numero no formato SQL
    '----------------------------------------------------------------------------------+
    Public Function ConverteNumeroSQL(ByVal Num As String) As String
        ' Only commas change, so "12,5" becomes "12.5" for SQL numeric text, and dots pass through
        ' untouched.
        Num = Num.Replace(",", ".")
        Return Num
    End Function

    '----------------------------------------------------------------------------------+
    ' Converte um campo no formato Texto sql
    '----------------------------------------------------------------------------------+
    Public Function CVTextoSQL(ByVal sCampo As String) As String
        ' Apostrophes become an acute accent rather than being doubled, so the value cannot close
        ' the quoted literal.
        sCampo = sCampo.Replace("'", "´")
        Return "'" & sCampo & "'"
    End Function

    '----------------------------------------------------------------------------------+
    ' Converte um campo no formato Texto sql - valor parametrizavel
    '----------------------------------------------------------------------------------+
    Public Function CVTextoLeftSQL(ByVal Campo As String, ByVal iLen As Short) As String
        ' Truncation happens before the one-for-one replacement, so the quoted result is at most
        ' iLen + 2 characters.
        Campo = Left(Campo, iLen)
        Campo = Campo.Replace("'", "´")
        Return "'" & Campo & "'"
    End Function
    '----------------------------------------------------------------------------------+
    ' Reverte um campo no formato Texto 
    '----------------------------------------------------------------------------------+
    Public Function CVReverteSQL(ByRef Campo As String) As String

        ' Campo is ByRef, so the caller's variable also gets the apostrophes back.
        Campo = Campo.Replace("´", "'")
        Return Campo & ""
    End Function
    '----------------------------------------------------------------------------------+
    ' Calcula o valor do IVA - Retorna o valor do IVA
    '----------------------------------------------------------------------------------+
    Public Function CalculoIva(ByVal IsentoIva As Boolean, ByVal Incidencia As Decimal, ByVal nTxIva As Decimal, ByVal nCasasDec As Integer) As Decimal
        Dim nRes As Decimal

        ' nTxIva is a fraction, not a percentage. For example, 10.5 at 0.23 with 2 decimals gives
        ' 2.415, scaled to 241.5, which rounds to 242 and returns 2.42.
        If IsentoIva = False Then
            'Calculo do iva
            nRes = Incidencia * nTxIva
            'Fazer os arredondamentos do iva
            Dim nResAux As Decimal = nRes * 10 ^ nCasasDec
            Dim nfnaux As Decimal = Int(nResAux)
            ' Halves always go up because Int floors: 241.5 becomes 242, and -241.5 becomes -241.
            If (nResAux - nfnaux) >= 0.5 Then nfnaux += 1
            nRes = nfnaux / 10 ^ nCasasDec
        Else
            nRes = 0
        End If
        Return nRes

    End Function
    '----------------------------------------------------------------------------------+
    ' Calcula o valor do IVA INCLUIDO - Retorna o valor do IVA
    '----------------------------------------------------------------------------------+
    Public Function CalculoIvaInc(ByVal IsentoIva As Boolean, ByVal Incidencia As Decimal, ByVal nTxIva As Double, ByVal nCasasDec As Integer) As Decimal
        Dim nRes As Decimal, nbase As Decimal

        If IsentoIva = False Then
            'iva inc
            nbase = Incidencia / (1 + nTxIva)
            nRes = Incidencia - nbase
            'Fazer os arredondamentos do iva
            Dim nResAux As Decimal = nRes * 10 ^ nCasasDec
            Dim nfnaux As Decimal = Int(nResAux)
            ' Uses the same half-up rounding as CalculoIva, for example 231.15 becomes 231 and
            ' 231.5 becomes 232.
            If (nResAux - nfnaux) >= 0.5 Then nfnaux += 1
            nRes = nfnaux / 10 ^ nCasasDec
        Else
            nRes = 0
        End If
        Return nRes

    End Function
    '----------------------------------------------------------------------------------+
    ' Aplica Espaços a esquerda (a string com espacos depois)
    '----------------------------------------------------------------------------------+
    Public Function LeftPad(ByVal ImpCampo As String, ByVal Espacos As Integer) As String
        Dim sImp As String

        ' Trims, pads with spaces on the right and cuts to Espacos, so "ab" in 5 gives "ab   " and
        ' longer text loses its right end.
        sImp = Left(Trim(ImpCampo) & Space(Espacos), Espacos)
        Return sImp
    End Function
    '----------------------------------------------------------------------------------+
    ' Aplica Espaços a direita (a string com espacos antes)
    '----------------------------------------------------------------------------------+
    Public Function RightPad(ByVal ImpCampo As String, ByVal Espacos As Integer) As String
        Dim sImp As String

        ' Pads on the left and keeps the rightmost Espacos characters, so "ab" in 5 gives "   ab"
        ' and longer text loses its left end.
        sImp = Right(Space(Espacos) & Trim(ImpCampo), Espacos)
        Return sImp
    End Function
    '----------------------------------------------------------------------------------+
    ' Centra um Texto
    '----------------------------------------------------------------------------------+
    Public Function CenterPad(ByVal ImpCampo As String, ByVal Espacos As Integer) As String
        Dim sImp As String, nLen As Integer, nEsq As Integer

        nLen = Len(Trim(ImpCampo))
        ' An odd leftover space goes to the right: "ab" in 5 gives nEsq 1 and " ab  ". Text longer
        ' than Espacos keeps only its leftmost characters.
        nEsq = ((Espacos - nLen) \ 2)
        If nLen > Espacos Then
            sImp = Mid(Trim(ImpCampo), 1, Espacos)
        Else
            sImp = Mid(Space(nEsq) & Trim(ImpCampo) & Space(Espacos), 1, Espacos)
        End If
        Return sImp
    End Function
    '----------------------------------------------------------------------------------+
    ' Desencriptar Senha
    '----------------------------------------------------------------------------------+
    Public Function DescodificarSenha(ByVal Senha As String) As String
        Dim nChars As Short
        Dim aux As String
        Dim cCr As New Cls2001Criptar
        Dim cCr1 As New cls0000Criptar
        Dim sOR As String

        sOR = Senha
        ' Only values prefixed by [SS] and longer than four characters are decoded, and any other
        ' input is returned unchanged.
        If Len(Senha) > 4 AndAlso Mid(Senha, 1, 4) = "[SS]" Then
            Senha = Mid(Senha, 5)
            Dim bMantem = True
            ' Tries Cls2001Criptar first, then cls0000Criptar with the same fixed key. If neither
            ' reports Valido, the result is an empty string.
            cCr.DoDescrypta(Senha, "sa")
            If cCr.Valido = False Then
                cCr1.DoDescrypta(Senha, "sa")
                If cCr1.Valido Then
                    Senha = cCr1.Texto
                Else
                    bMantem = False
                End If
            Else
                Senha = cCr.Texto
            End If
            If bMantem Then
                ' The decrypted text starts with a two-digit number whose value mod 7 is the
                ' shift. The first two and last two characters are dropped, and each remaining
                ' character code is raised by the shift, so a prefix of 09 gives shift 2 and turns
                ' 'a' into 'c'.
                nChars = CShort(Val(Left(Senha, 2)) Mod 7)
                aux = Mid(Senha, 3, Len(Senha) - 4)

                Senha = ""
                For k As Short = 1 To Len(aux)
                    Senha = Senha & Chr(Asc(Mid(aux, k, 1)) + nChars)
                Next
            Else
                Senha = ""
            End If
            sOR = Senha
        End If
        Return sOR
    End Function
    '------------------------------------------------------------+
    ' Confirmar se a protecção é especial (codigos -1 e -2)
    '------------------------------------------------------------+
    Public Function HaspEspecial(ByVal ID As Integer) As Boolean
        ' True only for the four listed values; any other ID, including 0, gives False.
        Return (ID = 1079312338 Or ID = 774074755 Or ID = 1776788123 Or ID = 627859935)
    End Function
    '------------------------------------------------------------+
    ' Retirar todos os espaços de uma string
    '------------------------------------------------------------+
    Public Function RetirarEspacos(ByVal s As String) As String
        Dim strEspacoNormal As String = s
        ' Removes only the space character, so tabs and other whitespace remain.
        Dim strSemEspacos As String = strEspacoNormal.Replace(" ", "")
        Return strSemEspacos
    End Function
    '------------------------------------------------------------+
    ' Inserir nome da BD numa connection
    '------------------------------------------------------------+
    Public Function InserirDATABASE(ByVal sconn As String, ByVal sdataBase As String) As String
        Dim nPosDB As Short, nPosPtv As Short
        Dim sres As String = ""

        Try
            sres = ""
            ' The key is found case-insensitively because both sides are upper-cased. InStr
            ' returns a 1-based position, or 0 when the key is absent.
            nPosDB = CShort(InStr(1, UCase(sconn), UCase("DATABASE="), CompareMethod.Binary))
            If nPosDB > 0 Then
                ' Everything from the next semicolon onwards is kept, so
                ' "Server=a;Database=x;UID=u" with "y" gives "Server=a;DATABASE=y;UID=u", with the
                ' key rewritten in upper case.
                nPosPtv = CShort(InStr(nPosDB + Len(UCase("DATABASE=")), sconn, ";", CompareMethod.Binary))
                If nPosPtv > 0 Then
                    sres = Mid(sconn, 1, nPosDB - 1) & "DATABASE=" & sdataBase & Mid(sconn, nPosPtv)
                Else
                    sres = Mid(sconn, 1, nPosDB - 1) & "DATABASE=" & sdataBase & ""
                End If
            Else
                'Nao existe database
                sres = Trim(sconn)
                ' When the key is absent, a semicolon is added if needed and the key is appended,
                ' so "Server=a" becomes "Server=a;DATABASE=y". An empty sconn makes Mid throw,
                ' giving "".
                If Mid(sres, Len(sres), 1) <> ";" Then sres = sres & ";"
                sres = sres & "DATABASE=" & sdataBase & ""
            End If
        Catch ex As Exception
            ' Any failure, including CShort overflowing on positions past 32767, gives an empty
            ' string.
            sres = ""
        End Try
        Return sres
    End Function
    '------------------------------------------------------------+
    ' Ler dados de ligação
    '------------------------------------------------------------+
    Public Function LerDadosLigacao(ByVal sconn As String, ByRef Servidor As String, ByRef BaseDados As String, ByRef User As String, ByRef Pwd As String) As Boolean
        Dim nPosDB As Short, nPosPtv As Short
        Dim sres As String = ""

        ' Outputs are cleared first, so keys that are not found come back empty while the function
        ' still returns True.
        User = ""
        Servidor = ""
        BaseDados = ""
        Pwd = ""
        sres = sconn
        Try
            'servidor
            nPosDB = CShort(InStr(1, UCase(sres), UCase("SERVER="), CompareMethod.Binary))
            If nPosDB > 0 Then
                ' The semicolon search starts at the key itself, and the offsets 7, 4 and 9 are
                ' the lengths of "SERVER=", "UID=" and "DATABASE=". For example,
                ' "Server=s1;Database=d" gives Servidor "s1".
                nPosPtv = CShort(InStr(nPosDB, sres, ";", CompareMethod.Binary))
                If nPosPtv > 0 Then
                    Servidor = Mid(sres, nPosDB + 7, nPosPtv - nPosDB - 7)
                Else
                    Servidor = Mid(sres, nPosDB + 7)
                End If
            End If
            'Utilizador
            nPosDB = CShort(InStr(1, UCase(sres), UCase("UID="), CompareMethod.Binary))
            If nPosDB > 0 Then
                nPosPtv = CShort(InStr(nPosDB, sres, ";", CompareMethod.Binary))
                If nPosPtv > 0 Then
                    User = Mid(sres, nPosDB + 4, nPosPtv - nPosDB - 4)
                Else
                    User = Mid(sres, nPosDB + 4)
                End If
            End If
            'Password
            nPosDB = CShort(InStr(1, UCase(sres), UCase("PWD="), CompareMethod.Binary))
            If nPosDB > 0 Then
                nPosPtv = CShort(InStr(nPosDB, sres, ";", CompareMethod.Binary))
                If nPosPtv > 0 Then
                    Pwd = Mid(sres, nPosDB + 4, nPosPtv - nPosDB - 4)
                Else
                    Pwd = Mid(sres, nPosDB + 4)
                End If
            End If
            'BaseDados
            nPosDB = CShort(InStr(1, UCase(sres), UCase("DATABASE="), CompareMethod.Binary))
            If nPosDB > 0 Then
                nPosPtv = CShort(InStr(nPosDB, sres, ";", CompareMethod.Binary))
                If nPosPtv > 0 Then
                    BaseDados = Mid(sres, nPosDB + 9, nPosPtv - nPosDB - 9)
                Else
                    BaseDados = Mid(sres, nPosDB + 9)
                End If
            End If
            ' False is returned only when an exception occurs, such as a position overflowing
            ' Short.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '------------------------------------------------------------+
    ' Ler obter valor da connection
    '------------------------------------------------------------+
    Public Function GetKeyConnection(ByVal Key As String, ByVal sConnStr As String, ByRef KeyValue As String) As Boolean
        Dim nPosDB As Short, nPosPtv As Short, n As Integer
        Dim sres As String = sConnStr
        ' n is the key length plus the equals sign, so "Server" gives 7 and the value starts just
        ' after "Server=". A key that is found returns True even when its value is empty.
        n = Key.Length + 1
        KeyValue = ""
        Key = Key & "="
        Try
            nPosDB = CShort(InStr(1, sres.ToUpper, Key.ToUpper, CompareMethod.Binary))
            If nPosDB > 0 Then
                nPosPtv = CShort(InStr(nPosDB, sres, ";", CompareMethod.Binary))
                If nPosPtv > 0 Then
                    KeyValue = Mid(sres, nPosDB + n, nPosPtv - nPosDB - (n))
                Else
                    KeyValue = Mid(sres, nPosDB + n)
                End If
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    '------------------------------------------------------------+
    ' Testar ligação com a connection recebida
    '------------------------------------------------------------+
    Public Function TestaLigacao(ByVal sconn As String) As Boolean
        Dim oConn As New SqlClient.SqlConnection(sconn)
        Dim bOk As Boolean

        Try
            ' Opening and closing is the whole test, and any exception from Open turns into False.
            oConn.Open()
            oConn.Close()
            bOk = True
        Catch ex As Exception
            bOk = False
        End Try
        Return bOk
    End Function

    '------------------------------------------------------------+
    ' Calcula o numero de casas a considerar no formato numerico
    '------------------------------------------------------------+
    Public Function nCasasDecimais(ByRef sFormato As String) As Short
        Dim nRes As Short = 0, nPos As Short = 0

        ' Counts the characters after the first dot, so "#,##0.00" gives 2 and a format without a
        ' dot gives 0.
        nPos = CShort(InStr(1, sFormato, ".", CompareMethod.Binary))
        If nPos <> 0 Then
            nRes = CShort(Len(sFormato) - nPos)
        End If
        Return nRes
    End Function

    ''' <summary>
    ''' Runs SELECT TOP 1 table.column on the caller's connection, which must already be open. Only
    ''' a SqlException counts as the column being absent, so other errors, such as
    ''' InvalidOperationException on a closed connection, reach the caller.
    ''' </summary>
    Public Function CampoExistetabela(ByVal Campo As String, ByVal Tabela As String, ByVal oConn As SqlClient.SqlConnection) As Boolean
        Dim oCmdAux As New SqlClient.SqlCommand
        Dim bres As Boolean = True

        Try
            With oCmdAux
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & Tabela & "." & Campo & " FROM " & Tabela
                .Connection = oConn
                ' The scalar is discarded because only whether the query runs matters, so an empty
                ' table still gives True.
                .ExecuteScalar()
            End With
        Catch ex As SqlClient.SqlException
            bres = False
        End Try
        Return bres
    End Function

End Module
End Namespace
