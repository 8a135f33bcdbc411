Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Utils

    ''' <summary>
    ''' Cifrado TripleDES de textos con una clave: el texto cifrado se guarda en Base64.
    ''' </summary>
    Public Class Simple3Des

        ''' <summary>
        ''' One provider holds the key and IV set in the constructor, and every EncryptData and
        ''' DecryptData call on this instance builds its transforms from it.
        ''' </summary>
        Private _TripleDes As New TripleDESCryptoServiceProvider

        Public Sub New(ByVal key As String)
            ' KeySize and BlockSize are in bits, so \ 8 gives bytes: the default 192-bit key takes
            ' 24 bytes of the hash and the 64-bit block gives an 8-byte IV, which does not depend
            ' on the key.
            _TripleDes.Key = TruncateHash(key, _TripleDes.KeySize \ 8)
            _TripleDes.IV = TruncateHash("", _TripleDes.BlockSize \ 8)
        End Sub

        Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
            ' Hashes the UTF-16 bytes of the text, two per character; ReDim Preserve keeps only
            ' the first length bytes of the 32-byte SHA-256 digest.
            Dim hash As Byte() = New SHA256Managed().ComputeHash(Encoding.Unicode.GetBytes(key))
            ReDim Preserve hash(length - 1)
            Return hash
        End Function

        Public Function EncryptData(ByVal plaintext As String) As String
            Dim datos As Byte() = Encoding.Unicode.GetBytes(plaintext)
            Using ms As New MemoryStream, cs As New CryptoStream(ms, _TripleDes.CreateEncryptor(), CryptoStreamMode.Write)
                cs.Write(datos, 0, datos.Length)
                ' FlushFinalBlock pads and writes the last block before ToArray; e.g. "abc" is 6
                ' bytes, padded to one 8-byte block, which gives 12 Base64 characters.
                cs.FlushFinalBlock()
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        End Function

        ''' <summary>
        ''' Descifra un texto de EncryptData; falla con un texto que no lo sea.
        ''' </summary>
        Public Function DecryptData(ByVal encryptedtext As String) As String
            ' Text that is not Base64 throws here; a wrong key or damaged data can throw at
            ' FlushFinalBlock when the padding does not check.
            Dim datos As Byte() = Convert.FromBase64String(encryptedtext)
            Using ms As New MemoryStream, cs As New CryptoStream(ms, _TripleDes.CreateDecryptor(), CryptoStreamMode.Write)
                cs.Write(datos, 0, datos.Length)
                cs.FlushFinalBlock()
                Return Encoding.Unicode.GetString(ms.ToArray())
            End Using
        End Function

    End Class

End Namespace
