Imports NLog

Namespace Security

    ''' <summary>
    ''' Holds an account's rights as an integer bit mask and its password as a Base64 salt plus a
    ''' Base64 hash.
    ''' </summary>
    Public Class User

        ''' <summary>
        ''' The rights the main window maps; each is the bit of one of ManageUsers' check boxes
        ''' (UltraCheckEditor1 is 1 ... UltraCheckEditor8 is 128).
        ''' </summary>
        Public Enum ePermissionType
            CanEditAudioLibrary = 1
            CanEditMessageLibrary = 2
            CanManageOverrides = 4
            CanEditScheduledEvents = 8
            CanEditSetLists = 16
            CanEditSettings = 32
            CanEditUsers = 64
            CanManageLicense = 128
        End Enum

        Public Property Id As Integer
        Public Property Name As String
        ''' <summary>
        ''' Rights is a sum of permission bits; for example 1 + 64 = 65 grants CanEditAudioLibrary
        ''' and CanEditUsers.
        ''' </summary>
        Public Property Rights As Integer = 0
        Public Property Password As String
        Public Property PasswordSalt As String

        Public Property IsValidated As Boolean = False

        ''' <summary>
        ''' The check works on a BitField built from Rights, so calling it leaves Rights unchanged.
        ''' </summary>
        Public Function CheckPermission(feature As Integer) As Boolean
            Dim res As New BitField(BitField.Flag.Clear) With {.Mask = Rights}
            Return res.AnyOn(feature)
        End Function

        Public Function ValidateUser(userpassword As String) As Boolean
            ' An account with no stored hash first gets the hash of an empty string and is saved,
            ' since Convert.FromBase64String throws on Nothing.
            If Password Is Nothing Then
                SetPassword("")
                SaveUser.Save(Me)
            End If
            ' IsValidated keeps only the latest outcome, so a failed attempt clears an earlier
            ' success.
            IsValidated = PasswordHasher.VerifyPassword(userpassword, Convert.FromBase64String(PasswordSalt), Convert.FromBase64String(Password))
            Return IsValidated
        End Function

        Public Function SetPermission(feature As Integer, granted As Boolean) As Boolean

            ' Edits a BitField built from Rights and writes its mask back, so bits other than
            ' feature are kept.
            Dim res As New BitField(BitField.Flag.Clear) With {.Mask = Rights}
            If granted Then
                res.SetOn(feature)
            Else
                res.SetOff(feature)
            End If
            Rights = res.Mask

        End Function

        Public Function SetPassword(password As String) As Boolean
            ' A new salt is made on each call, so setting the same password twice stores different
            ' salt and hash strings.
            Dim salt As Byte() = PasswordHasher.GenerateSalt(24)
            Dim hash As Byte() = PasswordHasher.ComputeHash(password, salt, PasswordHasher.Iterations, 24)
            ' Salt and hash must be replaced together, because ValidateUser decodes both to verify
            ' a password.
            PasswordSalt = Convert.ToBase64String(salt)
            Me.Password = Convert.ToBase64String(hash)
        End Function


    End Class

End Namespace
