' Reads company and establishment settings from SAFTv4.txt in a given folder and exposes them as
' read-only properties. The constructor only stores the folder and the code passed to the
' cls2004Criptar check, and sets defaults. Nothing is loaded until ReadFile runs, so properties
' read earlier return those defaults. ReadFile checks each line's security field and maps its
' two-character code onto a field. Setting Sempre before ReadFile accepts every well-formed line
' without the check.
Imports System.IO
Imports System.Text

Public Class ClsRead


    Private m_Empresa As String = ""
    Private m_Morada As String = ""
    Private m_Cidade As String = ""
    Private m_CPostal As String = ""
    Private m_NIF As String = ""
    Private m_Pais As String = "PT"

    Private m_Path As String
    Private m_CSCity As String
    Private m_CSNumero As String
    Private m_AnoCTB As Integer
    Private m_TipoSistema As Integer
    Private m_Estabelecimento As String
    Private m_Mensagem As String
    Private m_Code As String
    Private m_Sempre As Boolean
    Public Property Sempre As Boolean
        Get
            Return m_Sempre
        End Get
        Set(value As Boolean)
            m_Sempre = value
        End Set
    End Property


    Public ReadOnly Property Mensagem As String
        Get
            Return m_Mensagem
        End Get
    End Property

    ''' <summary>
    ''' Path is a folder, and ReadFile appends \SAFTv4.txt to it. AnoCTB starts as the current year
    ''' and Estabelecimento as Sede until codes 99 and 08 override them; Pais is never set by
    ''' ReadFile and stays PT.
    ''' </summary>
    Public Sub New(Path As String, CodFile As String)
        m_Path = Path
        m_Code = CodFile
        m_CSNumero = ""
        m_CSCity = ""
        m_Estabelecimento = "Sede"
        m_TipoSistema = 0
        m_AnoCTB = Now.Year
        m_Sempre = False
    End Sub
    Public ReadOnly Property Empresa As String
        Get
            Return m_Empresa
        End Get
    End Property
    Public ReadOnly Property Morada As String
        Get
            Return m_Morada
        End Get
    End Property
    Public ReadOnly Property CPostal As String
        Get
            ' Twenty spaces are appended, so a caller taking a fixed-width Substring of up to 20
            ' characters does not run past the end.
            Return m_CPostal & Space(20)
        End Get
    End Property
    Public ReadOnly Property NIF As String
        Get
            Return m_NIF
        End Get
    End Property
    Public ReadOnly Property Cidade As String
        Get
            Return m_Cidade
        End Get
    End Property
    Public ReadOnly Property Pais As String
        Get
            Return m_Pais
        End Get
    End Property
    Public ReadOnly Property CSCity As String
        Get
            Return m_CSCity
        End Get
    End Property
    Public ReadOnly Property CSNumero As String
        Get
            Return m_CSNumero
        End Get
    End Property
    Public ReadOnly Property AnoCTB As Integer
        Get
            Return m_AnoCTB
        End Get
    End Property
    Public ReadOnly Property Estabelecimento As String
        Get
            Return m_Estabelecimento
        End Get
    End Property
    Public ReadOnly Property TipoSistema As Integer
        Get
            Return m_TipoSistema
        End Get
    End Property


    ''' <summary>
    ''' Line layout: two-char code, "=" at position 2, ten-char security field at 3-12, one skipped
    ''' char, then the value from 14. Shorter lines are skipped. Returns False with
    ''' Mensagem set after a failed check or an I/O error.
    ''' </summary>
    Public Function ReadFile() As Boolean
        Dim xLine As String = ""
        Dim xFileSAFTv As IO.FileStream = Nothing
        Dim xsrA As System.IO.StreamReader

        Dim xOK As Boolean = True

        Try
            xFileSAFTv = New FileStream(m_Path & "\SAFTv4.txt", FileMode.Open, FileAccess.Read, FileShare.Read)
            xsrA = New StreamReader(xFileSAFTv, Encoding.Default)
            xsrA.BaseStream.Seek(0, SeekOrigin.Begin)

            Dim Cod As String = ""
            Dim Valor As String = ""
            Dim objC As New cls2004Criptar

            ' Lines are handled in file order, so a repeated code keeps the last accepted value,
            ' and fields set before a failed line keep their values.
            Do While xsrA.Peek() > -1
                xLine = xsrA.ReadLine()
                ' Lines shorter than 14 or without "=" as the third character are skipped.
                If xLine.Length < 14 OrElse xLine.Substring(2, 1) <> "=" Then
                    Continue Do
                End If

                Cod = xLine.Substring(0, 2)
                Dim CodSeg As String = xLine.Substring(3, 10)
                ' For 01=ABCDEFGHIJ Empresa X, Cod is 01, CodSeg is ABCDEFGHIJ, the character at
                ' index 13 is skipped and Valor is Empresa X; a 14-character line yields an empty
                ' Valor.
                Valor = xLine.Substring(14)

                objC.DoEncrypta(Valor, m_Code)

                ' Or evaluates both sides, and with Sempre True the comparison is ignored. Unknown
                ' codes pass the check but change nothing.
                If CodSeg = objC.CodigoSeguranca Or m_Sempre Then
                    Select Case Cod
                        Case "01"
                            m_Empresa = Valor.Trim
                        Case "02"
                            m_Morada = Valor.Trim
                        Case "03"
                            m_Cidade = Valor.Trim
                        Case "04"
                            m_CPostal = Valor.Trim
                        Case "05"
                            m_NIF = Valor.Trim
                        Case "06"
                            m_CSCity = Valor.Trim
                        Case "07"
                            m_CSNumero = Valor.Trim
                        Case "08" ' Sede/Numero estabel.=TipoSist(1)+Descricao
                            Valor &= "                         "
                            m_Estabelecimento = Valor.Trim.Substring(1)
                            ' A trimmed value 1Loja Centro gives Estabelecimento Loja Centro and
                            ' TipoSistema 1. The first character is converted to Integer
                            ' implicitly, so a non-digit raises a cast exception that the
                            ' IOException handler does not catch.
                            m_TipoSistema = Valor.Trim.Substring(0, 1)
                        Case "99"
                            ' Implicit conversion to Integer; a non-numeric year throws out of
                            ' ReadFile.
                            m_AnoCTB = Valor.Trim
                    End Select
                Else
                    m_Mensagem = "Valores da Empresa Inválidos."
                    xOK = False
                    ' The first mismatched security field stops reading, and the function returns
                    ' False.
                    Exit Do
                End If
            Loop

        Catch ex As IOException
            m_Mensagem = "ERRO AO ABRIR SAFTv4.txt >" & ex.Message
            xOK = False
        Finally
            If xFileSAFTv IsNot Nothing Then xFileSAFTv.Close()
        End Try

        Return xOK
    End Function
End Class
