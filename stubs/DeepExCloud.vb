' Stand-in for DeepExCloud, the maker's cloud licence service: every connection is refused, whatever the settings.
Imports System.Security.Cryptography
Imports System.Text

Namespace DeepExCloud

    Public Class CloudServiceWrapper

        ''' <summary>Encrypts the saved login fields.</summary>
        Public ReadOnly aes As New AesStringCipher

        ''' <summary>
        ''' Answers as the service does, encrypted with aes: "ERROR|code|message". The stand-in has no
        ''' service behind it, so the answer is always a refusal.
        ''' </summary>
        Public Function Connect(userName As String, password As String, activationCode As String) As String
            Return aes.EncryptToString("ERROR|REFUSED|The licence service is not available: the licence was refused.")
        End Function

    End Class

    ''' <summary>AES (CBC, random IV stored in front of the cipher text) to and from Base64 text.</summary>
    Public Class AesStringCipher
        Private ReadOnly key As Byte()

        Public Sub New()
            Using kdf As New Rfc2898DeriveBytes("stand-in cloud wrapper", Encoding.ASCII.GetBytes("stubsalt"), 1000)
                key = kdf.GetBytes(32)
            End Using
        End Sub

        Public Function EncryptToString(plain As String) As String
            Using alg As Aes = Aes.Create()
                alg.Key = key
                alg.GenerateIV()
                Using enc = alg.CreateEncryptor()
                    Dim data = Encoding.UTF8.GetBytes(If(plain, ""))
                    Dim cipher = enc.TransformFinalBlock(data, 0, data.Length)
                    Dim all(alg.IV.Length + cipher.Length - 1) As Byte
                    Buffer.BlockCopy(alg.IV, 0, all, 0, alg.IV.Length)
                    Buffer.BlockCopy(cipher, 0, all, alg.IV.Length, cipher.Length)
                    Return Convert.ToBase64String(all)
                End Using
            End Using
        End Function

        Public Function DecryptString(cipherText As String) As String
            Dim all = Convert.FromBase64String(cipherText)
            Using alg As Aes = Aes.Create()
                alg.Key = key
                Dim iv(15) As Byte
                Buffer.BlockCopy(all, 0, iv, 0, 16)
                alg.IV = iv
                Using dec = alg.CreateDecryptor()
                    Return Encoding.UTF8.GetString(dec.TransformFinalBlock(all, 16, all.Length - 16))
                End Using
            End Using
        End Function
    End Class

End Namespace
