''' <summary>
''' AES encryption of the link and result values (key LinkKey) and of the payment API parameters
''' (keys GroundPayAESKey and GroundPayAES256Key), all from web.config. Each output is the random
''' IV followed by the cipher text, in Base64.
''' </summary>
Public Class ProjectTools
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProjectTools))

    ''' <summary>URL-safe Base64, so the value goes into a query string as it is.</summary>
    Public Shared Function Encrypt(sText As String) As String
        Dim sCipher As String = AesEncrypt(sText, GetKey(Utils.GetConfigKey("LinkKey", ""), 32))
        Return sCipher.Replace("+", "-").Replace("/", "_").TrimEnd("="c)
    End Function

    ''' <summary>Returns "" for a value that does not decrypt.</summary>
    Public Shared Function Decrypt(sText As String) As String
        Try
            Dim sCipher As String = Utils.ObjectToString(sText).Trim().Replace("-", "+").Replace("_", "/")
            sCipher = sCipher.PadRight(sCipher.Length + (4 - sCipher.Length Mod 4) Mod 4, "="c)
            Return AesDecrypt(sCipher, GetKey(Utils.GetConfigKey("LinkKey", ""), 32))
        Catch ex As Exception
            log.Warn("Decrypt failed: " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' AES-128 with the given key, or GroundPayAESKey when it is "". bEncrypt True encrypts, False
    ''' decrypts.
    ''' </summary>
    Public Shared Function EncryptParamsDataByAES(sText As String, sKey As String, bEncrypt As Boolean) As String
        If sKey = "" Then
            sKey = Utils.GetConfigKey("GroundPayAESKey", "")
        End If
        Return If(bEncrypt, AesEncrypt(sText, GetKey(sKey, 16)), AesDecrypt(sText, GetKey(sKey, 16)))
    End Function

    ''' <summary>As EncryptParamsDataByAES, with AES-256 and GroundPayAES256Key.</summary>
    Public Shared Function EncryptParamsDataByAES256(sText As String, sKey As String, bEncrypt As Boolean) As String
        If sKey = "" Then
            sKey = Utils.GetConfigKey("GroundPayAES256Key", "")
        End If
        Return If(bEncrypt, AesEncrypt(sText, GetKey(sKey, 32)), AesDecrypt(sText, GetKey(sKey, 32)))
    End Function

    Private Shared Function GetKey(sKey As String, iLength As Integer) As Byte()
        Using sha As SHA256 = SHA256.Create()
            Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(sKey))
            Array.Resize(hash, iLength)
            Return hash
        End Using
    End Function

    Private Shared Function AesEncrypt(sText As String, key As Byte()) As String
        Using aes As Aes = Aes.Create()
            aes.Key = key
            aes.GenerateIV()
            Using ms As New MemoryStream()
                ms.Write(aes.IV, 0, aes.IV.Length)
                Using cs As New CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write)
                    Dim data As Byte() = Encoding.UTF8.GetBytes(Utils.ObjectToString(sText))
                    cs.Write(data, 0, data.Length)
                End Using
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        End Using
    End Function

    Private Shared Function AesDecrypt(sCipher As String, key As Byte()) As String
        Dim data As Byte() = Convert.FromBase64String(sCipher)
        Using aes As Aes = Aes.Create()
            aes.Key = key
            Dim iv(15) As Byte
            Array.Copy(data, iv, 16)
            aes.IV = iv
            Using decryptor = aes.CreateDecryptor()
                Dim plain As Byte() = decryptor.TransformFinalBlock(data, 16, data.Length - 16)
                Return Encoding.UTF8.GetString(plain)
            End Using
        End Using
    End Function
End Class
