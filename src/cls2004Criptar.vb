Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Reversible encryption keyed by a key string. DoEncrypta gives Texto (Base64 of IV, AES cipher
''' text and an HMAC over both) and CodigoSeguranca, ten characters derived from the value and the
''' key. DoDescrypta gives back the plain text with Valido True, or Valido False and an empty Texto
''' when the HMAC shows the text was not made by this class with that key.
''' </summary>
Public Class cls2004Criptar
    Private m_Texto As String = ""
    Private m_Valido As Boolean
    Private m_CodigoSeguranca As String = ""

    ''' <summary>
    ''' Mixed into the keys, so the classes that differ only here do not read each other's texts.
    ''' </summary>
    Protected Overridable ReadOnly Property Versao As String
        Get
            Return "2004"
        End Get
    End Property

    Public ReadOnly Property Texto As String
        Get
            Return m_Texto
        End Get
    End Property

    Public ReadOnly Property Valido As Boolean
        Get
            Return m_Valido
        End Get
    End Property

    Public ReadOnly Property CodigoSeguranca As String
        Get
            Return m_CodigoSeguranca
        End Get
    End Property

    ' Bytes 0-31 are the AES key, 32-63 the HMAC key.
    Private Function Chaves(ByVal sChave As String) As Byte()
        Using h As SHA512 = SHA512.Create()
            Return h.ComputeHash(Encoding.UTF8.GetBytes(Versao & ":" & sChave))
        End Using
    End Function

    Private Function Assinar(ByVal k As Byte(), ByVal dados As Byte()) As Byte()
        Using h As New HMACSHA256(k.Skip(32).ToArray())
            Return h.ComputeHash(dados)
        End Using
    End Function

    Public Sub DoEncrypta(ByVal sTexto As String, ByVal sChave As String)
        Dim k = Chaves(sChave)
        Using aes As Aes = Aes.Create()
            aes.Key = k.Take(32).ToArray()
            aes.GenerateIV()
            Dim plano = Encoding.UTF8.GetBytes(sTexto)
            Dim dados = aes.IV.Concat(aes.CreateEncryptor().TransformFinalBlock(plano, 0, plano.Length)).ToArray()
            m_Texto = Convert.ToBase64String(dados.Concat(Assinar(k, dados)).ToArray())
        End Using
        m_CodigoSeguranca = BitConverter.ToString(Assinar(k, Encoding.UTF8.GetBytes(sTexto))).Replace("-", "").Substring(0, 10)
        m_Valido = True
    End Sub

    Public Sub DoDescrypta(ByVal sTexto As String, ByVal sChave As String)
        m_Texto = ""
        m_Valido = False
        Dim k = Chaves(sChave)
        Try
            Dim tudo = Convert.FromBase64String(sTexto)
            If tudo.Length < 64 Then Return
            Dim dados = tudo.Take(tudo.Length - 32).ToArray()
            If Not Assinar(k, dados).SequenceEqual(tudo.Skip(dados.Length)) Then Return
            Using aes As Aes = Aes.Create()
                aes.Key = k.Take(32).ToArray()
                aes.IV = dados.Take(16).ToArray()
                m_Texto = Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(dados, 16, dados.Length - 16))
            End Using
            m_Valido = True
        Catch ex As FormatException
        End Try
    End Sub
End Class

''' <summary>
''' The same encryption as cls2004Criptar under its own constant.
''' </summary>
Public Class Cls2001Criptar
    Inherits cls2004Criptar

    Protected Overrides ReadOnly Property Versao As String
        Get
            Return "2001"
        End Get
    End Property
End Class

''' <summary>
''' The same encryption as cls2004Criptar under its own constant.
''' </summary>
Public Class cls0000Criptar
    Inherits cls2004Criptar

    Protected Overrides ReadOnly Property Versao As String
        Get
            Return "0000"
        End Get
    End Property
End Class
