' Encrypts and decrypts strings with Rijndael in CBC mode; the ciphertext travels as Base64 text.
' Both methods build the key the same way, from the pass phrase, the ASCII salt, the hash name and
' the iteration count through PasswordDeriveBytes. Both use the ASCII bytes of initVector as the
' IV. Decrypt therefore recovers the text only when it gets the same six settings that Encrypt
' used.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class Encryption

    Public Shared Function Encrypt(plainText As String, passPhrase As String, saltValue As String, hashAlgorithm As String, passwordIterations As Integer, initVector As String, keySize As Integer) As String
        ' Rijndael's default block size is 128 bits, so initVector must be 16 ASCII characters or
        ' creating the transform throws.
        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)
        Dim plainTextBytes As Byte() = Encoding.UTF8.GetBytes(plainText)
        Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        ' keySize is in bits, so 256 yields 32 key bytes. Rijndael accepts 128, 192 or 256-bit
        ' keys.
        Dim keyBytes As Byte() = password.GetBytes(CInt(keySize / 8))
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        Dim encryptor As ICryptoTransform = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)
        Dim memStream As New MemoryStream()
        Dim cryptStream As New CryptoStream(memStream, encryptor, CryptoStreamMode.Write)
        cryptStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        ' FlushFinalBlock pads and writes the last block. It must run before ToArray, or the
        ' output would lack its final block.
        cryptStream.FlushFinalBlock()
        Dim cipherTextBytes As Byte() = memStream.ToArray()
        memStream.Close()
        cryptStream.Close()
        Dim cipherText As String = Convert.ToBase64String(cipherTextBytes)
        Return cipherText
    End Function

    Public Shared Function Decrypt(cipherText As String, passPhrase As String, saltValue As String, hashAlgorithm As String, passwordIterations As Integer, initVector As String, keySize As Integer) As String
        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)
        ' Text that is not valid Base64 throws a FormatException here, before any decryption
        ' starts.
        Dim cipherTextBytes As Byte() = Convert.FromBase64String(cipherText)
        Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        Dim keyBytes As Byte() = password.GetBytes(CInt(keySize / 8))
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC
        Dim decryptor As ICryptoTransform = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)
        Dim memStream As New MemoryStream(cipherTextBytes)
        Dim cryptStream As New CryptoStream(memStream, decryptor, CryptoStreamMode.Read)
        ' A VB array bound makes this buffer cipherTextBytes.Length + 1 bytes long. The plaintext
        ' can never be longer than its padded ciphertext, so it fits.
        Dim plainTextBytes As Byte() = New Byte(cipherTextBytes.Length) {}
        Dim decryptedByteCount As Integer = cryptStream.Read(plainTextBytes, 0, plainTextBytes.Length)
        memStream.Close()
        cryptStream.Close()
        ' Only decryptedByteCount bytes are decoded, so the unused tail of the oversized buffer
        ' never becomes characters.
        Dim plainText As String = Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
        Return plainText
    End Function

End Class
