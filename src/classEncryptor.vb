' Encrypts a file into a self-describing package. The data is Deflate-compressed and then
' Rijndael-encrypted with a fresh random key, and that key is RSA-encrypted with the public key
' from settings. A temporary file first receives the encrypted key, the IV and the ciphertext. The
' output is a fixed text marker, the original length, an MD5 hash of the temporary file and then
' that file's bytes. Failures are logged and reported as False, and the temporary file is deleted
' in every case.
Imports System.IO
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.ComponentModel

Public Class classEncryptor

    ''' <summary>
    ''' 32 * 2^10 = 32768 bytes. Each copy loop continues after a full chunk and stops after a
    ''' shorter read, which is zero bytes when the length is an exact multiple.
    ''' </summary>
    Public Shared ReadOnly Property ChunkSize()
        Get
            Const KB As Integer = CInt(2 ^ 10)
            Return 32 * KB
        End Get
    End Property

    Private Shared Sub LogError(msg As String)
        Dim logfile As String = "encrerror.log"
        System.IO.File.AppendAllText(logfile, System.DateTime.Now.ToString("MM/dd/yyyy HH:mm:ss") & " " & msg & System.Environment.NewLine)
    End Sub

    ' Uses PublicKey for asymmetric encryption of AES key - AES key used for
    ' symmetric encryption / decryption of data, compression and decompression
    Public Shared Function Encrypt(inputFile As String, outputFile As String, bw As BackgroundWorker) As Boolean
        If My.Application.Info.CompanyName <> "Example Oversight Agency" Then
            LogError("Unauthorized use of Encryption Utility.")
            Return False
        End If

        Dim OrigFileSize As Integer
        Dim CompFilename As String = "tmpencrfile"

        Dim encr As New RijndaelManaged
        ' A 256-bit block makes the IV 32 bytes, so a reader must take 32 bytes after the
        ' RSA-encrypted key.
        encr.BlockSize = 256
        encr.KeySize = 256
        encr.Padding = PaddingMode.ISO10126
        encr.Mode = CipherMode.CBC
        encr.GenerateKey()
        encr.GenerateIV()
        Dim encryptor As ICryptoTransform = encr.CreateEncryptor()

        ' encrypt AES key using RSA algorithm with Publickey in protected settings file
        Dim provider As New RSACryptoServiceProvider()
        provider.FromXmlString(My.Settings("PublicKey"))
        ' False selects PKCS#1 v1.5 padding, and the result is as long as the RSA modulus, for
        ' example 256 bytes for a 2048-bit key.
        Dim encKey() As Byte = provider.Encrypt(encr.Key, False)

        Dim fsin As FileStream = Nothing
        Dim fsComp As FileStream = Nothing
        Try
            fsin = New FileStream(inputFile, FileMode.Open, FileAccess.Read)

            OrigFileSize = CInt(fsin.Length)
            Dim inputReader As New BinaryReader(fsin)

            Dim inputBuffer As Byte()
            fsComp = New FileStream(CompFilename, FileMode.Create, FileAccess.Write)

            Dim csEncr As New CryptoStream(fsComp, encryptor, CryptoStreamMode.Write)

            Dim deflateStream As New DeflateStream(csEncr, CompressionMode.Compress)

            ' The key and IV go straight to the file before any compressed data is written, so
            ' they sit unencrypted ahead of the ciphertext in the temporary file.
            fsComp.Write(encKey, 0, encKey.Length)
            fsComp.Write(encr.IV, 0, encr.IV.Length)

            fsComp.Flush()

            Do
                inputBuffer = inputReader.ReadBytes(CInt(ChunkSize))
                deflateStream.Write(inputBuffer, 0, inputBuffer.Length)
                bw.ReportProgress(0)
            Loop While inputBuffer.Length >= ChunkSize

            ' Closing the deflate stream also closes the crypto stream, which writes the final
            ' padded block, and the temporary file stream beneath it.
            deflateStream.Close()
            fsin.Close()

            fsin = New FileStream(CompFilename, FileMode.Open, FileAccess.Read)

            fsComp = New FileStream(outputFile, FileMode.Create, FileAccess.Write)
            Dim outputWrite As New BinaryWriter(fsComp)

            Dim md5 As New MD5CryptoServiceProvider()
            Dim filehash As Byte()
            filehash = md5.ComputeHash(fsin)
            fsin.Position = 0

            ' write text header
            outputWrite.Write("FFIECENC".ToCharArray())
            ' BinaryWriter stores this as four little-endian bytes. An input over Int32.MaxValue
            ' bytes has already thrown in CInt, so the call returns False.
            outputWrite.Write(OrigFileSize)

            outputWrite.Write(filehash)

            Dim bytesWritten As Integer
            inputBuffer = New Byte(CInt(ChunkSize - 1)) {}

            Do
                bytesWritten = fsin.Read(inputBuffer, 0, ChunkSize)
                outputWrite.Write(inputBuffer, 0, bytesWritten)
            Loop While bytesWritten >= ChunkSize

        Catch e As Exception
            LogError("Encrypt Failed - " & e.Message)
            Return False
        Finally
            If fsin IsNot Nothing Then
                fsin.Close()
            End If
            If fsComp IsNot Nothing Then
                fsComp.Close()
            End If
            File.Delete(CompFilename)
        End Try

        Return True

    End Function
End Class
