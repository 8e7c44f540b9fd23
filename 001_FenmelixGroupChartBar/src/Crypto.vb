Option Explicit On

Public Class Crypto

#Region "Fields"
    ' The instance of the symmetric algorithm
    ' that is to be used.
    Private Shared mProvider As System.Security.Cryptography.TripleDESCryptoServiceProvider

#End Region

#Region "Constructors"

    Shared Sub New()
        ' The symmetric key that is used for encryption and decryption.
        ' This is a 16-byte key (placeholder: set the application's own key here).
        mProvider = New System.Security.Cryptography.TripleDESCryptoServiceProvider
        mProvider.Key = New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16}

        ' The initialization vector for the symmetric algorithm.
        ' This is an 8-byte initialization vector (IV) that is required by the symmetric algorithm
        ' (placeholder: set the application's own IV here).
        mProvider.IV = New Byte() {1, 2, 3, 4, 5, 6, 7, 8}
    End Sub

#End Region

#Region "Encryption and decryption of files"

    ''' EncryptFile
    ''' <summary>
    ''' Encrypt File
    ''' </summary>
    Public Sub EncryptFile(ByVal PlainFilePath As String, ByVal EncryptedFilePath As String)
        Dim bytByte As Byte
        Dim csEncrypt As System.Security.Cryptography.CryptoStream

        ' Create a new instance of an ICryptoTransform, used for encryption.
        Dim ict As System.Security.Cryptography.ICryptoTransform = mProvider.CreateEncryptor

        ' Create streams for reading and writing.
        Dim br As New System.IO.BinaryReader(System.IO.File.OpenRead(PlainFilePath))
        Dim fsTarget As System.IO.FileStream = System.IO.File.Create(EncryptedFilePath)

        ' Create and instance of a CryptoStream, the third parameter
        ' indicates an encryption operation.
        csEncrypt = New System.Security.Cryptography.CryptoStream(fsTarget, ict, System.Security.Cryptography.CryptoStreamMode.Write)

        Try
            ' Read from the input file, then encrypt and write to the output file.
            Do
                bytByte = br.ReadByte()
                csEncrypt.WriteByte(bytByte)
            Loop
        Catch
            ' An exception will occur when there is nothing more
            ' to read from the input file stream.
            csEncrypt.FlushFinalBlock()
            csEncrypt.Flush()
        End Try

        ' Close resources.
        csEncrypt.Close()
        br.Close()
    End Sub

    ''' DecryptFile
    ''' <summary>
    ''' Decrypt File
    ''' </summary>
    Public Sub DecryptFile(ByVal EncryptedFilePath As String, ByVal DecryptedFilePath As String)
        Dim ict As System.Security.Cryptography.ICryptoTransform
        Dim csDecrypt As System.Security.Cryptography.CryptoStream
        Dim bytByte As Byte

        ' Create a new instance of an ICryptoTransform, used for decryption.
        ict = mProvider.CreateDecryptor

        ' Create an instance of a CryptoStream to process the read operation.
        csDecrypt = New System.Security.Cryptography.CryptoStream(System.IO.File.OpenRead(EncryptedFilePath), ict, System.Security.Cryptography.CryptoStreamMode.Read)

        ' Create streams for reading and writing.
        Dim br As New System.IO.BinaryReader(csDecrypt)
        Dim bw As New System.IO.BinaryWriter(System.IO.File.Create(DecryptedFilePath))

        Try
            ' Decrypt the data and write the plain text to the output stream.
            Do
                bytByte = br.ReadByte()
                bw.Write(bytByte)
            Loop
        Catch ex As System.IO.EndOfStreamException
            ' This exception occurs when there is nothing more
            ' to read from the input file stream; any other one is passed on.
            bw.Flush()
        End Try

        ' Close resources.
        bw.Close()
        br.Close()
    End Sub

#End Region

#Region "Encryption and decryption of strings"

    ''' <summary>
    ''' EncryptString
    ''' </summary>
    Public Shared Function EncryptString(ByVal AString As String) As String
        'Description:   Encrypts an input string. Output string should be Base64 encoded.
        Dim ms As System.IO.MemoryStream
        Dim cs As System.Security.Cryptography.CryptoStream
        Dim sw As System.IO.StreamWriter
        Dim data() As Byte

        If AString = String.Empty Then
            Return AString
        End If

        Dim ict As System.Security.Cryptography.ICryptoTransform = mProvider.CreateEncryptor

        Try
            ' Create an output stream, a cryptostream 
            ' and a writer for writing the input string.
            ms = New System.IO.MemoryStream
            Try
                cs = New System.Security.Cryptography.CryptoStream(ms, ict, System.Security.Cryptography.CryptoStreamMode.Write)
                Try
                    sw = New System.IO.StreamWriter(cs)
                    sw.Write(AString)
                    sw.Flush()

                    cs.FlushFinalBlock()
                    ms.Position = 0

                    ' Read from memory and convert to base64 string.
                    ReDim data(CInt(ms.Length))
                    ms.Read(data, 0, CInt(ms.Length))

                    Return Convert.ToBase64String(data, 0, data.Length)
                Finally
                    sw.Close()
                End Try
            Finally
                cs.Close()
            End Try
        Finally
            ms.Close()
        End Try
    End Function

    ''' <summary>
    ''' DecryptString
    ''' </summary>
    Public Shared Function DecryptString(ByVal AString As String) As String
        'Description:   Decrypts an input string that is Base64 encoded.
        Dim ms As System.IO.MemoryStream
        Dim cs As System.Security.Cryptography.CryptoStream

        If AString = String.Empty Then
            Return AString
        End If

        Dim data() As Byte = Convert.FromBase64String(AString) ' Convert the base64 string to a byte array.

        Try
            ms = New System.IO.MemoryStream
            Try
                Dim ict As System.Security.Cryptography.ICryptoTransform = mProvider.CreateDecryptor
                cs = New System.Security.Cryptography.CryptoStream(ms, ict, System.Security.Cryptography.CryptoStreamMode.Write)

                ' Decrypt to memory.
                cs.Write(data, 0, data.Length - 1)
                cs.FlushFinalBlock()
                ms.Position = 0

                ' Read from memory and convert to a string.
                Dim lngLenght As Integer = CInt(ms.Length)
                ReDim data(lngLenght - 1)
                ms.Read(data, 0, lngLenght)
                Dim sAnswer As String
                For idx As Integer = 0 To lngLenght - 1
                    sAnswer += Chr(data(idx))
                Next

                Return sAnswer
            Finally
                cs.Close()
            End Try
        Finally
            ms.Close()
        End Try
    End Function

#End Region

#Region "ROT13 encryption"
    Public Function EncryptDecryptRot13(ByVal sInputText As String) As String
        'Description: Encrypts or decrypts an input string with ROT13.
        Dim iLoop As Integer, iAsc As Integer
        Dim iTemp As Integer
        Dim sOutputtext As String
        For iLoop = 1 To sInputText.Length
            iAsc = Asc(Mid(sInputText, iLoop, 1))
            If iAsc >= 65 And iAsc < 91 Then
                iTemp = iAsc + 13
                If iTemp >= 91 Then
                    iTemp = iTemp - 26
                End If
                sOutputtext = sOutputtext & Chr(iTemp)
            ElseIf iAsc >= 97 And iAsc < 123 Then
                iTemp = iAsc + 13
                If iTemp >= 123 Then
                    iTemp = iTemp - 26
                End If
                sOutputtext = sOutputtext & Chr(iTemp)
            Else
                sOutputtext = sOutputtext & Chr(iAsc)
            End If
        Next
        Return sOutputtext
    End Function

#End Region

End Class
