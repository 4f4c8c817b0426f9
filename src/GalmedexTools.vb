Imports System.Security.Cryptography
Imports System.IO
Imports System.Management

Module GalmedexTools

    'Code for reading the OS architecture (32 or 64 bit)
    Public Function GetOSArchitecture() As String
        Dim s As ManagementClass = Nothing
        Dim mc As ManagementObjectCollection = Nothing
        Dim mo As ManagementObject
        Dim pd As PropertyData
        Dim ad As String = "32-bit"

        Try
            s = New ManagementClass("Win32_OperatingSystem")
            mc = s.GetInstances
            For Each mo In mc
                For Each pd In mo.Properties
                    If pd.Name = "OSArchitecture" Then
                        ad = pd.Value.ToString
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception

            ad = String.Empty
        Finally
            s?.Dispose()
        End Try

        Return ad

    End Function

    Public Function getFileMd5(ByVal filePath As String) As String

        Dim MD5 As Byte()

        Try
            MD5 = File.ReadAllBytes(filePath)
        Catch ex As Exception
            Return String.Empty
        End Try


        Dim HashProvider As New MD5CryptoServiceProvider

        getFileMd5 = Convert.ToBase64String(HashProvider.ComputeHash(MD5))

    End Function

    Public Function Is_Null_Or_Nothing(ByVal Value As Object) As Boolean
        If IsNothing(Value) Then
            Return True
        ElseIf IsDBNull(Value) Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
