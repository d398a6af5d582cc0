''' <summary>
''' Reads the command-line arguments and picks one of three outcomes. With no arguments it opens a
''' connection-test form. With a matching first argument and at least 12 arguments it builds a SQL
''' Server connection string, decrypts the user's password, clears earlier exchange files and opens
''' the sending form modally. Otherwise it shows an error box. Arguments are positional: indexes 1–5
''' feed the connection, 6–11 the sending job and 12 an optional zip file, and any exception that
''' escapes is shown in a message box whose title carries the version.
''' </summary>
Module Arranque

    <STAThread>
    Public Sub Main()
        Dim isTeste As Boolean = False
        Dim mV As String = ""
        Dim oAr As New ArrayList
        Dim sOK As Boolean = False

        Dim ver As Version = My.Application.Info.Version
        ' Builds a three-part version such as 2.1.7, which every message-box title uses.
        mV = ver.Major & "." & ver.Minor & "." & ver.Build
        ver = Nothing
        Try
            For i As Integer = 0 To My.Application.CommandLineArgs.Count - 1
                oAr.Add(My.Application.CommandLineArgs.Item(i))
            Next
            If oAr.Count < 1 Then
                ' Apresentar o Teste de ligação
                isTeste = True
            ElseIf oAr(0) <> "v23.WSSS.SS" Then
                ' Reached when the first argument differs from the fixed token, so no connection
                ' is built and no form opens.
                MsgBox(My.Application.Info.ProductName & " - Acesso não autorizado.", MsgBoxStyle.Critical, "Cyraren - Envio de Guias v" & mV)
            ElseIf oAr.Count >= 12 Then
                ' a 12ª é facultativa 
                sOK = True
            Else
                Dim s As String = ""
                For i As Integer = 0 To oAr.Count - 1
                    s = s & " " & oAr(i)
                Next
                MsgBox(My.Application.Info.ProductName & " - Parametros incompletos(" & oAr.Count.ToString & ").", MsgBoxStyle.Critical, "Cyraren - Envio de Guias v" & mV)
            End If
            If sOK Then
                Dim csb As SqlClient.SqlConnectionStringBuilder = New SqlClient.SqlConnectionStringBuilder
                ' SERVER
                csb("SERVER") = oAr(1)
                ' DATABASE
                csb("DATABASE") = oAr(2)
                ' UID
                csb("UID") = oAr(3)
                ' The first four characters of argument 4 are dropped, and a shorter value makes
                ' Substring throw, which leaves the password empty.
                Try
                    ' PWD
                    csb("PWD") = oAr(4).ToString.Substring(4)
                Catch x As Exception
                    csb("PWD") = ""
                End Try
                ' Connect Timeout
                csb("Connect Timeout") = oAr(5)

                Dim USR As String = oAr(6)
                ' Argument 7 is decrypted with the user name as key, and GetSenhaCry returns an
                ' empty string when decryption is not valid.
                Dim PWD As String = GetSenhaCry(USR, oAr(7))

                ' These are implicit conversions, so a non-numeric argument 8 or 9 throws and the
                ' outer Catch reports it.
                Dim nID As Integer = oAr(8)
                Dim ID As Long = CLng(oAr(9))
                Dim FolderGeral As String = oAr(10)
                Dim Ficheiro As String = oAr(11)
                Dim FicheiroZip As String = ""
                If oAr.Count > 12 Then
                    FicheiroZip = oAr(12)
                End If

                Dim csbString As String = csb.ConnectionString

                Dim oE As ClsEnvio = New ClsEnvio(csbString, USR, PWD, ID, FolderGeral, Ficheiro, isTeste)

                ' Must run before the form opens so that send and response files left by an
                ' earlier run are removed.
                PrepararEnvio(oE)
                ' passar parametros para a classe/form de envio
                Dim form As New frmSend(oE, FicheiroZip, nID)
                form.ShowDialog()
            Else
                If isTeste Then
                    Dim frm As New frmTeste

                    frm.ShowDialog()
                End If
            End If

        Catch ex As Exception
            MsgBox("MAIN (Erro):" & ex.Message, MsgBoxStyle.Critical, "Cyraren - Envio de Guias v" & mV)
        End Try

    End Sub


    Public Sub PrepararEnvio(ByVal ObjE As ClsEnvio)
        Dim FOK = ObjE.FileRespostaOK
        Dim FKO = ObjE.FileRespostaKO
        Dim FileP = ObjE.FileEnvio

        Try
            ' Creates the WSSS folder under the program directory, and the error raised when it
            ' already exists is ignored.
            MkDir(Application.StartupPath & "\WSSS")
        Catch e As Exception
        End Try

        Try
            ' Each delete has its own Try so that one failure, such as a locked file, does not
            ' skip the others.
            IO.File.Delete(FileP)
        Catch e As Exception
        End Try
        Try
            IO.File.Delete(FKO)
        Catch e As Exception
        End Try
        Try
            IO.File.Delete(FOK)
        Catch e As Exception
        End Try
    End Sub
    Public Function GetSenhaCry(ByVal sChave As String, ByVal sEncript As String) As String
        Dim C As New cls2004Criptar
        Dim Res As String = ""

        C.DoDescrypta(sEncript, sChave)
        ' When decryption is not valid the result stays an empty string rather than partial text.
        If C.Valido Then
            Res = C.Texto
        End If
        Return Res
    End Function
End Module
