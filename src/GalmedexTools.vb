Imports System.Security.Cryptography
Imports System.IO
Imports System.Management

Module GalmedexTools

    'Code for reading the OS architecture (32 or 64 bit)
    Public Function GetOSArchitecture() As String
        Dim osClass As ManagementClass = Nothing
        Dim instances As ManagementObjectCollection = Nothing
        Dim instance As ManagementObject
        Dim prop As PropertyData
        ' The result stays "32-bit" when no instance reports an OSArchitecture property. On any
        ' exception it becomes an empty string instead, so callers can tell failure apart from the
        ' default.
        Dim architecture As String = "32-bit"

        Try
            osClass = New ManagementClass("Win32_OperatingSystem")
            instances = osClass.GetInstances
            For Each instance In instances
                For Each prop In instance.Properties
                    If prop.Name = "OSArchitecture" Then
                        architecture = prop.Value.ToString
                        ' Exit For leaves only the property loop. The outer loop still visits any
                        ' further instances, and the last match wins.
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception

            architecture = String.Empty
        Finally
            osClass?.Dispose()
        End Try

        Return architecture

    End Function

    ''' <summary>
    ''' Reads the whole file into memory and returns its MD5 as Base64, which is always 24
    ''' characters. A missing or unreadable file returns an empty string.
    ''' </summary>
    Public Function getFileMd5(ByVal filePath As String) As String

        Dim fileBytes As Byte()

        Try
            fileBytes = File.ReadAllBytes(filePath)
        Catch ex As Exception
            Return String.Empty
        End Try


        Dim HashProvider As New MD5CryptoServiceProvider

        getFileMd5 = Convert.ToBase64String(HashProvider.ComputeHash(fileBytes))

    End Function

    Public Function Is_Null_Or_Nothing(ByVal Value As Object) As Boolean
        ' DBNull.Value also counts as null, so database field values can be checked the same way
        ' as plain references.
        If IsNothing(Value) Then
            Return True
        ElseIf IsDBNull(Value) Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
