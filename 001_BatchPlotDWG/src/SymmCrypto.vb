Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Symmetric encryption of short texts. Key and IV are taken from the MD5 of the key text, so e
''' gives the same result for the same text and key; the result is hexadecimal, so it can name a
''' settings key.
''' </summary>
Public Class SymmCrypto
    Public Enum SymmProvEnum
        DES
    End Enum

    Private ReadOnly m_oAlgorithm As SymmetricAlgorithm

    Public Sub New(ByVal NetSelected As SymmProvEnum)
        Select Case NetSelected
            Case SymmProvEnum.DES
                m_oAlgorithm = New DESCryptoServiceProvider
        End Select
    End Sub

    Private Function Transform(ByVal bInput() As Byte, ByVal sKey As String, ByVal bEncrypt As Boolean) As Byte()
        Dim bHash() As Byte
        Using oMD5 As New MD5CryptoServiceProvider
            bHash = oMD5.ComputeHash(Encoding.UTF8.GetBytes(sKey))
        End Using
        Dim iSize As Integer = m_oAlgorithm.BlockSize \ 8
        Dim bKey(m_oAlgorithm.KeySize \ 8 - 1) As Byte
        Dim bIV(iSize - 1) As Byte
        Array.Copy(bHash, bKey, bKey.Length)
        Array.Copy(bHash, bHash.Length - iSize, bIV, 0, iSize)
        Using oTransform As ICryptoTransform = If(bEncrypt, m_oAlgorithm.CreateEncryptor(bKey, bIV), m_oAlgorithm.CreateDecryptor(bKey, bIV))
            Return oTransform.TransformFinalBlock(bInput, 0, bInput.Length)
        End Using
    End Function

    Public Function e(ByVal Source As String, ByVal Key As String) As String
        Dim sb As New StringBuilder
        For Each b As Byte In Transform(Encoding.UTF8.GetBytes(Source), Key, True)
            sb.Append(b.ToString("X2"))
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' An empty text gives an empty text; a text that is no output of e throws.
    ''' </summary>
    Public Function d(ByVal Source As String, ByVal Key As String) As String
        If Source = "" Then Return ""
        Dim bInput(Source.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bInput.Length - 1
            bInput(i) = Convert.ToByte(Source.Substring(i * 2, 2), 16)
        Next
        Return Encoding.UTF8.GetString(Transform(bInput, Key, False))
    End Function
End Class
