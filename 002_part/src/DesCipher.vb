Option Explicit On


Imports System.Text
Imports System.Security
Imports System.Security.Cryptography


''' <summary>
'''   DesCipher class contains string and byte array encrypt/decrypt.
''' </summary>
Public NotInheritable Class DesCipher

    ' =========================================================================================================================
    '   Constructor
    ' =========================================================================================================================

#Region "   Constructor"

    ''' <remarks>
    '''   Can not instantiate this class.
    ''' </remarks>
    Private Sub New()

    End Sub

#End Region


    ' =========================================================================================================================
    '   String Encrypt / Decrypt
    ' =========================================================================================================================

#Region "   String Encrypt"

    ''' <summary>
    '''   Encrypte string.
    ''' </summary>
    ''' <param name="text">
    '''   Text to encrypt.
    ''' </param>
    ''' <param name="key">
    '''   A cryptographic key.
    ''' </param>
    ''' <param name="encoding">
    '''   The encoding used for string.
    ''' </param>
    ''' <returns> Encrypted string. </returns>
    Public Shared Function EncryptString(ByVal text As String, ByVal key As String, ByVal encoding As Encoding) As String
        ' convert to byte array
        Dim bytPlain As Byte()
        Dim bytKey As Byte()
        bytPlain = encoding.GetBytes(text)
        bytKey = encoding.GetBytes(key)

        ' encrypte
        Dim bytEnc As Byte()
        bytEnc = DesCipher.Encrypt(bytPlain, bytKey)

        ' convert to text (Base64)
        Return (Convert.ToBase64String(bytEnc))
    End Function


#End Region

#Region "   String Decrypt"

    ''' <summary>
    '''   Decrypte string.
    ''' </summary>
    ''' <param name="text">
    '''   Text to decrypt.
    ''' </param>
    ''' <param name="key">
    '''   A cryptographic key.
    ''' </param>
    ''' <param name="encoding">
    '''   The encoding used for string.
    ''' </param>
    ''' <returns> Decrypted string. </returns>
    Public Shared Function DecryptString(ByVal text As String, ByVal key As String, ByVal encoding As Encoding) As String
        ' convert to byte array
        Dim bytEnc As Byte()
        Dim bytKey As Byte()
        bytEnc = Convert.FromBase64String(text)
        bytKey = encoding.GetBytes(key)

        ' decrypt
        Dim bytDec As Byte()
        bytDec = DesCipher.Decrypt(bytEnc, bytKey)

        ' convert to text
        Return (encoding.GetString(bytDec))
    End Function

#End Region


    ' =========================================================================================================================
    '   Byte Array Encrypt / Decrypt
    ' =========================================================================================================================

#Region "   Byte Array Encrypt"

    ''' <summary>
    '''   Encrypt byte array.
    ''' </summary>
    ''' <param name="data">
    '''   Byte array to encrypt.
    ''' </param>
    ''' <param name="key">
    '''   Key.
    ''' </param>
    ''' <returns>
    '''   Encrypted byte array.
    ''' </returns>
    Public Shared Function Encrypt(ByVal data As Byte(), _
                                   ByVal key As Byte()) As Byte()
        Dim des As DESCryptoServiceProvider
        Dim desenc As ICryptoTransform
        Dim bytEncrypt() As Byte = New Byte() {}

        ' check data and key 
        If data Is Nothing OrElse data.Length = 0 Then Return (bytEncrypt)
        If key Is Nothing OrElse key.Length = 0 Then Return (bytEncrypt)

        ' create encrypt
        des = New DESCryptoServiceProvider()
        des.Key = key
        des.IV = key
        desenc = des.CreateEncryptor()

        bytEncrypt = desenc.TransformFinalBlock(data, 0, data.Length)
        desenc.Dispose()

        Return (bytEncrypt)
    End Function

#End Region

#Region "   Byte Array Decrypt"

    ''' <summary>
    '''   Decrypt byte array.
    ''' </summary>
    ''' <param name="data">
    '''   Byte array to decrypt.
    ''' </param>
    ''' <param name="key">
    '''   Key.
    ''' </param>
    ''' <returns>
    '''   Decrypted byte array.
    ''' </returns>
    Public Shared Function Decrypt(ByVal data As Byte(), ByVal key As Byte()) As Byte()
        Dim des As DESCryptoServiceProvider
        Dim desdec As ICryptoTransform
        Dim bytDecrypt() As Byte = New Byte() {}

        ' check data and key 
        If data Is Nothing OrElse data.Length = 0 Then Return (bytDecrypt)
        If key Is Nothing OrElse key.Length = 0 Then Return (bytDecrypt)

        ' create decrypt
        des = New DESCryptoServiceProvider()
        des.Key = key
        des.IV = key
        desdec = des.CreateDecryptor()

        Try
            bytDecrypt = desdec.TransformFinalBlock(data, 0, data.Length)
        Finally
            desdec.Dispose()
            des.Dispose()
        End Try

        Return (bytDecrypt)
    End Function

#End Region

End Class
