Imports System.Security.Cryptography
Imports System.Text

' Encrypts the firm login lines of up.txt (see mainFormFirm.Firm_Login) with AES under a fixed key
' and IV held as byte arrays; the result is Base64 text.
Namespace PasswordEncoder

    Public Class pwdEncode

        ''' <summary>
        ''' The key is 32 bytes, so the Aes instance works with a 256-bit key. EncryptWithByteArray
        ''' and DecryptWithByteArray both use it, so text saved by one can only be read back with
        ''' the same key.
        ''' </summary>
        Private ReadOnly key As Byte() = {&H86, &H47, &H5B, &H71, &HFD, &H4E, &HB6, &HE1, &H2B, &HD7, &H4A, &H1F, &H5E, &H4B, &HE3, &H2D,
                                          &H7F, &H5E, &H5D, &H8A, &H8D, &H12, &H7E, &H7, &H79, &HF0, &HC5, &HC9, &H27, &HCD, &H9D, &HDF}
        ''' <summary>
        ''' The IV is 16 bytes, one AES block. It is the same on every call, so the same text always
        ''' encrypts to the same Base64 string.
        ''' </summary>
        Private ReadOnly iv As Byte() = {&H4, &HF, &H9D, &H5F, &H21, &H2E, &H3, &H31, &H97, &HA6, &H13, &H94, &HD3, &HD, &H37, &H8}

        Public Function EncryptWithByteArray(text As String) As String
            ' Aes.Create defaults to CBC with PKCS7 padding, so output is padded to whole blocks.
            ' For example, 5 UTF-8 bytes become 16 bytes, which is 24 Base64 characters.
            Using alg As Aes = Aes.Create(), encryptor As ICryptoTransform = alg.CreateEncryptor(key, iv)
                Dim data As Byte() = Encoding.UTF8.GetBytes(text)
                Return Convert.ToBase64String(encryptor.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

        Public Function DecryptWithByteArray(text As String) As String
            Using alg As Aes = Aes.Create(), decryptor As ICryptoTransform = alg.CreateDecryptor(key, iv)
                ' Input that is not Base64 throws FormatException here. Bytes that were not made
                ' under this key and IV fail the padding check in TransformFinalBlock.
                Dim data As Byte() = Convert.FromBase64String(text)
                Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Function

    End Class

End Namespace
