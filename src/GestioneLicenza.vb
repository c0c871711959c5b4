Public Class GestioneLicenza

    Public Shared Sub GenerateNewLicense(ByRef PrivateLicense As String, ByRef PublicLicense As String)

        ' Create a new RSACryptoServiceProvider with a new key pair.
        Dim EncrKey As New System.Security.Cryptography.RSACryptoServiceProvider

        ' Export the public key to a string that can be saved to a text-file or to client
        PublicLicense = Convert.ToBase64String(EncrKey.ExportCspBlob(False))

        ' Export the private key to a string that can be saved to a text-file or to client
        PrivateLicense = Convert.ToBase64String(EncrKey.ExportCspBlob(True))
        EncrKey.Clear()
    End Sub

    ' Encrypt a string using public key and return a byte array.
    Private Shared Function EncryptMessage(ByVal strOriginalMessage As String, ByVal certTxt As String) As Byte()
        ' Create a new RSACryptoServiceProvider to encrypt the string.

        Dim objRSA As New System.Security.Cryptography.RSACryptoServiceProvider
        Try
            ' Import the public key.
            objRSA.ImportCspBlob(Convert.FromBase64String(certTxt))

            ' Convert the original string to an ASCII encoded byte array.
            Dim aryOriginalMessage As Byte() = System.Text.Encoding.ASCII.GetBytes(strOriginalMessage)

            ' Encrypt the ASCII encoded byte array using Encrypt 
            ' (OAEP padding is not available on this operating system).
            Dim aryEncrypted As Byte() = objRSA.Encrypt(aryOriginalMessage, False)

            ' Return the encrypted byte array.
            Return aryEncrypted
        Catch
        Finally
            ' Clear the provider to release the keys.
            If Not objRSA Is Nothing Then
                objRSA.Clear()
            End If
        End Try
        Return Nothing
    End Function

    ' Decrypt a string using a private key and return an array of bytes.
    Private Shared Function DecryptMessage(ByVal strEncrypted As String, ByVal certTxt As String) As Byte()
        ' Create a new RSACryptoServiceProvider to decrypt the string.
        Dim objRSA As New System.Security.Cryptography.RSACryptoServiceProvider
        Try
            ' Import the private key. 
            objRSA.ImportCspBlob(Convert.FromBase64String(certTxt))


            ' Convert the encrypted string to a byte array.
            Dim aryEncrypted As Byte() = Convert.FromBase64String(strEncrypted)

            ' Decrypt the bytes.
            Dim aryDecrypted As Byte() = objRSA.Decrypt(aryEncrypted, False)

            Return aryDecrypted

        Catch
        Finally
            ' Clear the provider to release the keys.
            If Not objRSA Is Nothing Then
                objRSA.Clear()
            End If
        End Try
        Return Nothing
    End Function

    Private Shared Function EncryptStringToBytes_AES(ByVal plainText As String, ByVal Key() As Byte, ByVal IV() As Byte) As Byte()
        ' Check arguments.
        If IsEmptyValue(plainText) Then
            Throw New ArgumentException("plaintext")
        End If
        If IsEmptyValue(Key) Then
            Throw New ArgumentException("Key")
        End If
        If IsEmptyValue(IV) Then
            Throw New ArgumentException("IV")
        End If
        ' Declare the stream used to encrypt to an in memory
        ' array of bytes.
        Dim msEncrypt As System.IO.MemoryStream = Nothing
        ' Declare the CryptoStream used to encrypt the data.
        Dim csEncrypt As System.Security.Cryptography.CryptoStream = Nothing
        ' Declare the StreamWriter used to write data to the
        ' CryptoStream.
        Dim swEncrypt As System.IO.StreamWriter = Nothing

        ' Declare the byte array used to hold the encrypted data.
        Dim encrypted() As Byte = Nothing
        ' Declare the RijndaelManaged object
        ' used to encrypt the data.
        Dim aesAlg As System.Security.Cryptography.RijndaelManaged = Nothing

        Try
            ' Create an RijndaelManaged object
            ' with the specified Key and IV.
            aesAlg = New System.Security.Cryptography.RijndaelManaged
            aesAlg.Key = Key
            aesAlg.IV = IV

            ' Create an encrytor to perform the stream transform.
            Dim encryptor As System.Security.Cryptography.ICryptoTransform = aesAlg.CreateEncryptor(aesAlg.Key, aesAlg.IV)
            ' Create the streams used for encryption.
            msEncrypt = New System.IO.MemoryStream()
            csEncrypt = New System.Security.Cryptography.CryptoStream(msEncrypt, encryptor, System.Security.Cryptography.CryptoStreamMode.Write)
            swEncrypt = New System.IO.StreamWriter(csEncrypt)
            'Write all data to the stream.
            swEncrypt.Write(plainText)

        Finally
            ' Clean things up.

            ' Close the streams.
            If Not swEncrypt Is Nothing Then
                swEncrypt.Close()
            End If
            If Not csEncrypt Is Nothing Then
                csEncrypt.Close()
            End If
            If Not msEncrypt Is Nothing Then
                msEncrypt.Close()
            End If
            ' Clear the RijndaelManaged object.
            If Not aesAlg Is Nothing Then
                aesAlg.Clear()
            End If
        End Try

        ' Return the encrypted bytes from the memory stream.
        Return msEncrypt.ToArray()
    End Function

    ' Decrypt a Message to a String
    Private Shared Function DecryptStringFromBytes_AES(ByVal cipherText() As Byte, ByVal Key() As Byte, ByVal IV() As Byte) As String
        ' Check arguments.
        If IsEmptyValue(cipherText) Then
            Throw New ArgumentException("cipherText")
        End If
        If IsEmptyValue(Key) Then
            Throw New ArgumentException("Key")
        End If
        If IsEmptyValue(IV) Then
            Throw New ArgumentException("IV")
        End If
        ' Declare the stream used to decrypt to an in memory
        ' array of bytes.
        Dim msDecrypt As System.IO.MemoryStream = Nothing
        ' Declare the RijndaelManaged object
        ' used to decrypt the data.
        Dim aesAlg As System.Security.Cryptography.RijndaelManaged = Nothing
        ' Declare the CryptoStream used to decrypt the data.
        Dim csDecrypt As System.Security.Cryptography.CryptoStream = Nothing
        ' Declare the StreamReader used to read the stream.
        Dim srDecrypt As System.IO.StreamReader = Nothing


        ' Declare the string used to hold
        ' the decrypted text.
        Dim plaintext As String = Nothing

        Try

            ' Create an RijndaelManaged object
            ' with the specified Key and IV.
            aesAlg = New System.Security.Cryptography.RijndaelManaged
            aesAlg.Key = Key
            aesAlg.IV = IV
            ' Create a decrytor to perform the stream transform.
            Dim decryptor As System.Security.Cryptography.ICryptoTransform = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV)
            ' Create the streams used for decryption.
            msDecrypt = New System.IO.MemoryStream(cipherText)
            csDecrypt = New System.Security.Cryptography.CryptoStream(msDecrypt, decryptor, System.Security.Cryptography.CryptoStreamMode.Read)
            srDecrypt = New System.IO.StreamReader(csDecrypt)

            ' Read the decrypted bytes from the decrypting stream
            ' and place them in a string.
            plaintext = srDecrypt.ReadToEnd()
        Finally
            ' Clean things up.

            ' Close the streams.
            If Not srDecrypt Is Nothing Then
                srDecrypt.Close()
            End If
            If Not csDecrypt Is Nothing Then
                csDecrypt.Close()
            End If
            If Not msDecrypt Is Nothing Then
                msDecrypt.Close()
            End If
            ' Clear the RijndaelManaged object.
            If Not aesAlg Is Nothing Then
                aesAlg.Clear()
            End If
        End Try

        Return plaintext

    End Function

    ' Add an a message and sign it.
    ' Returns Signed Message.
    Public Shared Function EncryptAndSign(ByVal strOriginalMessage As String, ByVal senderTxt As String, ByVal receiverTxt As String) As String
        Dim objSHA1 As Security.Cryptography.SHA1Managed
        Dim aryHash As Byte()
        Dim strSignature As String
        Dim aryOriginalMessage As Byte()
        Dim strFullSignedMessage As String

        Dim aesAlg As System.Security.Cryptography.RijndaelManaged = New System.Security.Cryptography.RijndaelManaged
        aesAlg.GenerateIV()
        aesAlg.GenerateKey()

        Dim aesKey() As Byte = aesAlg.Key
        Dim aesIV() As Byte = aesAlg.IV

        Dim aesKeyAndIV(aesAlg.Key.Length + aesAlg.IV.Length - 1) As Byte
        Array.Copy(aesKey, 0, aesKeyAndIV, 0, aesKey.Length)
        Array.Copy(aesIV, 0, aesKeyAndIV, aesKey.Length, aesIV.Length)

        Dim strAesKeyAndIV As String = Convert.ToBase64String(aesKeyAndIV)

        Dim aryEncryptedKey As Byte() = EncryptMessage(strAesKeyAndIV, receiverTxt)

        Dim aryEncryptedMessage As Byte() = EncryptStringToBytes_AES(strOriginalMessage, aesKey, aesIV)

        Dim strEncryptedKey As String = Convert.ToBase64String(aryEncryptedKey)
        Dim strEncryptedMessage As String = Convert.ToBase64String(aryEncryptedMessage)

        Dim strEncryptedMessageAndKey As String = String.Format("{0}{1}", strEncryptedKey, strEncryptedMessage)

        Dim SignedMessageLength As Integer = strEncryptedMessageAndKey.Length


        Dim objRSA As New System.Security.Cryptography.RSACryptoServiceProvider
        objRSA.ImportCspBlob(Convert.FromBase64String(senderTxt))
        objSHA1 = New System.Security.Cryptography.SHA1Managed()
        aryOriginalMessage = System.Text.Encoding.ASCII.GetBytes(strOriginalMessage)

        aryHash = objSHA1.ComputeHash(aryOriginalMessage)
        Dim signature As Byte() = objRSA.SignHash(aryHash, System.Security.Cryptography.CryptoConfig.MapNameToOID("SHA1"))
        objRSA.Clear()
        strSignature = Convert.ToBase64String(signature)
        Dim SignatureLength As Integer = strSignature.Length
        strFullSignedMessage = String.Format("{0}{1}", strEncryptedMessageAndKey, strSignature)
        Return strFullSignedMessage
    End Function ' End of EncryptAndSign

    ' Verify a message and remove the signature.
    ' Returns Unsigned Message.
    Public Shared Function VerifyAndDecrypt(ByVal strOriginalMessage As String, ByVal senderTxt As String, ByVal receiverTxt As String, ByRef Verified As Boolean) As String
        Try
            Dim strOriginalMessageLength As Integer = strOriginalMessage.Length

            ' The sign is always 172
            If strOriginalMessage.Length <= 172 Then
                Verified = False
                Return Nothing
            End If

            Dim strSignature As String = strOriginalMessage.Substring(strOriginalMessageLength - 172)
            Dim strOriginal As String = strOriginalMessage.Substring(0, strOriginalMessageLength - 172)

            If strOriginal.Length <= 172 Then
                Verified = False
                Return Nothing
            End If

            Dim strEncryptedKey As String = strOriginal.Substring(0, 172)
            Dim strEncryptedMessage As String = strOriginal.Substring(172)

            Dim aryEncryptedKey As Byte() = Convert.FromBase64String(strEncryptedKey)
            Dim sEncryptedKey As String = Convert.ToBase64String(aryEncryptedKey)

            Dim aryDecryptedKey As Byte() = DecryptMessage(sEncryptedKey, receiverTxt)

            If aryDecryptedKey Is Nothing Then
                Verified = False
                Return Nothing
            End If

            Dim aryAesKeyAndIV As Byte() = Convert.FromBase64String(System.Text.Encoding.ASCII.GetString(aryDecryptedKey, 0, aryDecryptedKey.Length))

            Dim aesKey(31) As Byte
            Dim aesIV(15) As Byte

            Array.Copy(aryAesKeyAndIV, 0, aesKey, 0, aesKey.Length)
            Array.Copy(aryAesKeyAndIV, 32, aesIV, 0, aesIV.Length)

            Dim DecryptedMessage As String = DecryptStringFromBytes_AES(Convert.FromBase64String(strEncryptedMessage), aesKey, aesIV)

            If DecryptedMessage Is Nothing Then
                Verified = False
                Return Nothing
            End If

            Dim objRSA As New System.Security.Cryptography.RSACryptoServiceProvider
            objRSA.ImportCspBlob(Convert.FromBase64String(senderTxt))

            Dim objSHA1 As New System.Security.Cryptography.SHA1Managed()

            Dim aryOriginalMessage As Byte() = System.Text.Encoding.ASCII.GetBytes(DecryptedMessage)

            Dim aryHash As Byte() = objSHA1.ComputeHash(aryOriginalMessage)
            Dim arySignature As Byte() = Convert.FromBase64String(strSignature)
            Verified = objRSA.VerifyHash(aryHash, System.Security.Cryptography.CryptoConfig.MapNameToOID("SHA1"), arySignature)

            Return DecryptedMessage
        Catch ex As Exception
            Verified = False
            Return Nothing
        End Try
    End Function ' End of VerifyAndDecrypt

    Private Shared Function IsEmptyValue(ByVal Value As Byte()) As Boolean
        If Value Is Nothing Then
            Return True
        End If
        If Value.Length <= 0 Then
            Return True
        End If
        Return False
    End Function

    Private Shared Function IsEmptyValue(ByVal Value As String) As Boolean
        If Value Is Nothing Then
            Return True
        End If
        If Value.Trim = "" Then
            Return True
        End If
        Return False
    End Function
End Class
