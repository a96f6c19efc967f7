Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Protects secrets kept with user data. Protect/Unprotect bind them to the current user;
''' Encrypt/Decrypt use a key derived from Password, Salt, IV and Iterations, which the host
''' application builds one character at a time.
''' </summary>
Public NotInheritable Class WebAuthSecurity

    ''' <summary>
    ''' The key material is kept in SecureStrings filled from outside; CreateAes reads all of them
    ''' again on each Encrypt and Decrypt.
    ''' </summary>
    Public Shared ReadOnly Salt As New SecureString()
    Public Shared ReadOnly IV As New SecureString()
    Public Shared ReadOnly Password As New SecureString()
    ''' <summary>
    ''' The PBKDF2 round count; a value below 1 makes CreateAes return Nothing.
    ''' </summary>
    Public Shared Iterations As Integer = 1000
    Public Shared Property DataComplete As Boolean

    Private Sub New()
    End Sub

    ''' <summary>Protects the value for the current user; Nothing gives Nothing.</summary>
    Public Shared Function Protect(value As SecureString) As String
        If value Is Nothing Then Return Nothing
        ' The value is taken as its UTF-16 bytes, two per character. The plaintext copy is zeroed
        ' in Finally, even when protection fails.
        Dim data = GetBytes(value)
        Try
            ' DPAPI with CurrentUser scope: only the same Windows user can unprotect the result,
            ' which is returned as Base64 text.
            Return Convert.ToBase64String(ProtectedData.Protect(data, Nothing, DataProtectionScope.CurrentUser))
        Finally
            Array.Clear(data, 0, data.Length)
        End Try
    End Function

    ''' <summary>Returns False when the text was not protected by Protect for this user.</summary>
    Public Shared Function Unprotect(value As String, ByRef result As SecureString) As Boolean
        result = Nothing
        If String.IsNullOrEmpty(value) Then Return False
        Try
            ' Bad Base64 raises FormatException; data from another user or damaged data raises
            ' CryptographicException. Both give False with result left Nothing.
            result = FromBytes(ProtectedData.Unprotect(Convert.FromBase64String(value), Nothing, DataProtectionScope.CurrentUser))
            Return True
        Catch ex As Exception When TypeOf ex Is CryptographicException OrElse TypeOf ex Is FormatException
            Return False
        End Try
    End Function

    ''' <summary>Encrypts with the shared key; Nothing when the value or the key material is missing.</summary>
    Public Shared Function Encrypt(value As SecureString) As String
        If value Is Nothing Then Return Nothing
        Dim data = GetBytes(value)
        Try
            ' A Using block accepts Nothing, so the check for missing key material can sit inside
            ' it.
            Using aes = CreateAes(), ms As New MemoryStream()
                If aes Is Nothing Then Return Nothing
                ' Closing the CryptoStream writes the final padded block, so ms.ToArray must come
                ' after End Using; ToArray still works after the stream has been closed.
                Using cs As New CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write)
                    cs.Write(data, 0, data.Length)
                End Using
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        Finally
            Array.Clear(data, 0, data.Length)
        End Try
    End Function

    Public Shared Function Decrypt(value As String, ByRef result As SecureString) As Boolean
        result = Nothing
        If String.IsNullOrEmpty(value) Then Return False
        Try
            Using aes = CreateAes()
                If aes Is Nothing Then Return False
                Dim data = Convert.FromBase64String(value)
                ' TransformFinalBlock also strips the padding; padding errors raise
                ' CryptographicException, which becomes False.
                result = FromBytes(aes.CreateDecryptor().TransformFinalBlock(data, 0, data.Length))
                Return True
            End Using
        Catch ex As Exception When TypeOf ex Is CryptographicException OrElse TypeOf ex Is FormatException
            Return False
        End Try
    End Function

    Public Shared Function SecureStringToString(value As SecureString) As String
        If value Is Nothing Then Return Nothing
        ' The characters are copied to unmanaged memory and zeroed after conversion, but the
        ' returned String is an ordinary managed copy.
        Dim ptr = Marshal.SecureStringToGlobalAllocUnicode(value)
        Try
            Return Marshal.PtrToStringUni(ptr)
        Finally
            Marshal.ZeroFreeGlobalAllocUnicode(ptr)
        End Try
    End Function

    Public Shared Function StringToSecureString(value As String) As SecureString
        If value Is Nothing Then Return Nothing
        Dim result As New SecureString()
        For Each c In value
            result.AppendChar(c)
        Next
        ' Read-only, so the result cannot be appended to or changed.
        result.MakeReadOnly()
        Return result
    End Function

    ''' <summary>AES key from Password and Salt (PBKDF2, Iterations), IV from IV; Nothing while they are incomplete.</summary>
    Private Shared Function CreateAes() As SymmetricAlgorithm
        ' 4 characters of salt are 8 bytes, the smallest salt Rfc2898DeriveBytes accepts.
        If Password.Length = 0 OrElse Salt.Length < 4 OrElse IV.Length = 0 OrElse Iterations < 1 Then Return Nothing
        Dim pwd = GetBytes(Password), saltBytes = GetBytes(Salt), ivBytes = GetBytes(IV)
        Try
            Dim aes = New AesManaged()
            Using derive As New Rfc2898DeriveBytes(pwd, saltBytes, Iterations)
                ' 32 bytes give a 256-bit AES key.
                aes.Key = derive.GetBytes(32)
            End Using
            ' The IV is cut or zero-padded to the 16-byte AES block: 5 characters (10 bytes) get 6
            ' zero bytes, and 10 characters (20 bytes) keep their first 16.
            ReDim Preserve ivBytes(15)
            aes.IV = ivBytes
            Return aes
        Finally
            ' The temporary byte copies of the key material are zeroed whether or not the key was
            ' built.
            Array.Clear(pwd, 0, pwd.Length)
            Array.Clear(saltBytes, 0, saltBytes.Length)
            Array.Clear(ivBytes, 0, ivBytes.Length)
        End Try
    End Function

    Private Shared Function GetBytes(value As SecureString) As Byte()
        Dim ptr = Marshal.SecureStringToGlobalAllocUnicode(value)
        Try
            ' Two bytes per UTF-16 character, so "ab" gives 4 bytes; an empty string gives an
            ' empty array.
            Dim result(value.Length * 2 - 1) As Byte
            Marshal.Copy(ptr, result, 0, result.Length)
            Return result
        Finally
            Marshal.ZeroFreeGlobalAllocUnicode(ptr)
        End Try
    End Function

    Private Shared Function FromBytes(data As Byte()) As SecureString
        Dim result As New SecureString()
        ' Rebuilds one character from each pair of bytes in the same byte order that GetBytes
        ' produced; a trailing odd byte is ignored.
        For i = 0 To data.Length - 2 Step 2
            result.AppendChar(BitConverter.ToChar(data, i))
        Next
        ' The decrypted bytes are zeroed once they have been copied into the SecureString.
        Array.Clear(data, 0, data.Length)
        result.MakeReadOnly()
        Return result
    End Function

End Class
