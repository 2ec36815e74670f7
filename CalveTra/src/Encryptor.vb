''' <summary>
''' Turns a Base64 string back into UTF-8 text with DES, using the first eight characters of a
''' settable key string and a settable eight-byte IV; set both through the second constructor or the
''' write-only properties before Decrypt, or the field values stand.
''' </summary>
Public Class Encryptor
    Private EncryptionKey As String = "ENCRYPTION_KEY_PLACEHOLDER"
    Private InitVector() As Byte = {37, 41, 147, 39, 82, &HFD, &HAE, &HBC}
  
    Public WriteOnly Property SEncryptionKey() As String
        Set(ByVal Value As String)
            EncryptionKey = Value
        End Set
    End Property
    Public WriteOnly Property IV() As Byte()
        Set(ByVal Value() As Byte)
            InitVector = Value
        End Set
    End Property
    Public Sub New()
    End Sub

    Public Sub New(ByVal nEncryptionKey As String, ByVal nIV() As Byte)
        Me.SEncryptionKey = nEncryptionKey
        Me.IV = nIV
    End Sub

    Dim Key() As Byte = {}

    Public Function Decrypt(ByVal stringToDecrypt As String) As String
        Dim cypherByte(stringToDecrypt.Length) As Byte
        Dim sEncrypted As String
        sEncrypted = Nothing
        Try


            ' DES takes an eight-byte key, so only the first eight characters count, and they must
            ' each be one byte in UTF-8 or the key length is wrong and the Catch runs.
            Key = System.Text.Encoding.UTF8.GetBytes(Left(EncryptionKey, 8))
            Dim DES As New System.Security.Cryptography.DESCryptoServiceProvider()

            Dim inputByteArray(cypherByte.Length) As Byte
            inputByteArray = Convert.FromBase64String(stringToDecrypt)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New System.Security.Cryptography.CryptoStream(ms, DES.CreateDecryptor(Key, InitVector), System.Security.Cryptography.CryptoStreamMode.Write)

            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' FlushFinalBlock decrypts the last block and strips its padding; without it the end
            ' of the text would be missing from ms.
            cs.FlushFinalBlock()

            sEncrypted = System.Text.Encoding.UTF8.GetString(ms.ToArray)
        Catch e As Exception
            ' On any failure, such as input that is not Base64, the result is the exception's
            ' message instead of plain text.
            sEncrypted = e.Message
        End Try
        Return sEncrypted
    End Function

End Class
