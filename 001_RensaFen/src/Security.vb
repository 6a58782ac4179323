Imports System.Security.Cryptography
Imports System.IO
Module Security

    Function GetMd5Hash(ByVal md5Hash As MD5, ByVal input As String) As String

        ' Convert the input string to a byte array and compute the hash.
        Dim data As Byte() = md5Hash.ComputeHash(System.Text.Encoding.Unicode.GetBytes(input))

        ' Create a new Stringbuilder to collect the bytes
        ' and create a string.
        Dim sBuilder As New System.Text.StringBuilder()

        ' Loop through each byte of the hashed data 
        ' and format each one as a hexadecimal string.
        Dim i As Integer
        For i = 0 To data.Length - 1
            sBuilder.Append(data(i).ToString("x2"))
        Next i

        ' Return the hexadecimal string.
        Return sBuilder.ToString()

    End Function 'GetMd5Hash

    ' Verify a hash against a string.
    Function VerifyMd5Hash(ByVal md5Hash As MD5, ByVal input As String, ByVal hash As String) As Boolean
        ' Hash the input.
        Dim hashOfInput As String = GetMd5Hash(md5Hash, input)

        ' Create a StringComparer an compare the hashes.
        Dim comparer As StringComparer = StringComparer.OrdinalIgnoreCase

        If 0 = comparer.Compare(hashOfInput, hash) Then
            Return True
        Else
            Return False
        End If

    End Function 'VerifyMd5Hash  

    Public Sub DecryptFile(ByVal sEncryptedFile As String, ByVal sDecryptedFile As String, ByVal sKey As String)
        Try
            Dim sTemp As String = sDecryptedFile
            If sEncryptedFile = sDecryptedFile Then
                sTemp = Path.GetDirectoryName(sTemp) + "\" + Path.GetFileNameWithoutExtension(sTemp) + "-temp.txt"
            End If

            ' Create a DES decryptor from the DES instance.
            Dim desencrypt As New DESCryptoServiceProvider()
            desencrypt.Key = System.Text.Encoding.ASCII.GetBytes(sKey)
            desencrypt.IV = System.Text.Encoding.ASCII.GetBytes(sKey)
            ' Create a file stream to read the encrypted file back.
            Using fsread As New FileStream(sEncryptedFile, FileMode.Open, FileAccess.Read)
                ' Create crypto stream set to read and do a 
                ' DES decryption transform on incoming bytes.
                Dim desdencrypt As ICryptoTransform = desencrypt.CreateDecryptor(desencrypt.Key, desencrypt.IV)
                Dim cryptostreamDecr As New CryptoStream(fsread, desdencrypt, CryptoStreamMode.Read)
                ' Print out the contents of the decrypted file.
                Dim fsDecrypted As StreamReader = New StreamReader(cryptostreamDecr)
                Using fsDecrypted_2 As StreamWriter = New StreamWriter(sTemp)
                    fsDecrypted_2.Write(fsDecrypted.ReadToEnd())
                    cryptostreamDecr.Close()
                    fsDecrypted.Close()
                    fsDecrypted_2.Close()
                End Using
            End Using

            If sEncryptedFile = sDecryptedFile Then
                File.Delete(sEncryptedFile)
                My.Computer.FileSystem.RenameFile(sTemp, System.IO.Path.GetFileName(sDecryptedFile))
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub
    Public Sub EncryptFile(ByVal sDecryptedFile As String, ByVal sEncryptedFile As String, ByVal sKey As String)
        Try
            Dim desencrypt As New DESCryptoServiceProvider()
            desencrypt.Key = System.Text.Encoding.ASCII.GetBytes(sKey)
            desencrypt.IV = System.Text.Encoding.ASCII.GetBytes(sKey)
            Dim desdencrypt As ICryptoTransform = desencrypt.CreateEncryptor(desencrypt.Key, desencrypt.IV)

            Using frPlain As FileStream = New FileStream(sDecryptedFile, FileMode.Open, FileAccess.Read)
                Using fe As New FileStream(sEncryptedFile, FileMode.Create, FileAccess.Write)

                    Dim cryptostreamEncr As CryptoStream = New CryptoStream(fe, desdencrypt, CryptoStreamMode.Write)

                    Dim bin As Byte() = New Byte(frPlain.Length - 1) {} '創建位元組數組而已
                    frPlain.Read(bin, 0, bin.Length)
                    cryptostreamEncr.Write(bin, 0, bin.Length)

                    cryptostreamEncr.Close()
                    frPlain.Close()
                    fe.Close()
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Public Sub EncryptFile2(ByVal sLine() As String, ByVal sEncryptedFile As String, ByVal sKey As String)
        Try
            Dim desencrypt As New DESCryptoServiceProvider()
            desencrypt.Key = System.Text.Encoding.ASCII.GetBytes(sKey)
            desencrypt.IV = System.Text.Encoding.ASCII.GetBytes(sKey)
            Dim desdencrypt As ICryptoTransform = desencrypt.CreateEncryptor(desencrypt.Key, desencrypt.IV)

            Dim fe As New FileStream(sEncryptedFile, FileMode.Create, FileAccess.Write)

            Dim cryptostreamEncr As CryptoStream = New CryptoStream(fe, desdencrypt, CryptoStreamMode.Write)

            Dim sLine_Str As String = String.Join(vbCrLf, sLine)
            Dim bin As Byte() = System.Text.Encoding.UTF8.GetBytes(sLine_Str)
            cryptostreamEncr.Write(bin, 0, bin.Length)


            cryptostreamEncr.Close()
            fe.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

End Module
