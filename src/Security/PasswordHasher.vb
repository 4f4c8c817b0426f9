Namespace Security

    ''' <summary>
    ''' PBKDF2 password hashes. User keeps the salt and the hash as Base64 text.
    ''' </summary>
    Public NotInheritable Class PasswordHasher

        ' Must match the iteration count User.SetPassword hashes with.
        Friend Const Iterations As Integer = 10101

        Public Shared Function GenerateSalt(length As Integer) As Byte()
            Dim salt(length - 1) As Byte
            Using rng As New RNGCryptoServiceProvider
                rng.GetBytes(salt)
            End Using
            Return salt
        End Function

        Public Shared Function ComputeHash(password As String, salt As Byte(), iterations As Integer, length As Integer) As Byte()
            Using pbkdf2 As New Rfc2898DeriveBytes(password, salt, iterations)
                Return pbkdf2.GetBytes(length)
            End Using
        End Function

        ''' <summary>
        ''' True when the password hashes with the salt to the stored hash.
        ''' </summary>
        Public Shared Function VerifyPassword(password As String, salt As Byte(), hash As Byte()) As Boolean
            Return ComputeHash(password, salt, Iterations, hash.Length).SequenceEqual(hash)
        End Function

    End Class

End Namespace
