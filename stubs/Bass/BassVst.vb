' Stands in for Un4seen Bass.Net's BassVst add-on. It makes no sound and hosts no plug-ins: VST
' effects are Windows DLLs, which this engine cannot load, so every plug-in fails to open as the
' real add-on fails on a plug-in it cannot load (missing file or unusable format).

Namespace Un4seen.Bass.AddOn.Vst

    Public Enum BASSVSTDsp
        BASS_VST_DEFAULT = 0
    End Enum

    Public Class BASS_VST_INFO
        Public effectName As String = String.Empty
        Public hasEditor As Boolean
        Public editorWidth As Integer
        Public editorHeight As Integer
    End Class

    Public NotInheritable Class BassVst
        Private Sub New()
        End Sub

        Public Shared Function LoadMe() As Boolean
            Return Engine.Ok()
        End Function

        ''' <summary>Always 0: BASS_ERROR_FILEOPEN for a missing file, else BASS_ERROR_FORMAT.</summary>
        Public Shared Function BASS_VST_ChannelSetDSP(chan As Integer, dllFile As String, flags As BASSVSTDsp, priority As Integer) As Integer
            If chan <> 0 AndAlso Bass.BASS_ChannelGetInfo(chan) Is Nothing Then Return 0
            Return Engine.FailHandle(If(IO.File.Exists(dllFile), BASSError.BASS_ERROR_FORMAT, BASSError.BASS_ERROR_FILEOPEN))
        End Function

        ' No plug-in is ever open, so every call on a plug-in handle fails with BASS_ERROR_HANDLE.

        Public Shared Function BASS_VST_SetScope(vstHandle As Integer, scope As Integer) As Boolean
            Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
        End Function

        Public Shared Function BASS_VST_GetInfo(vstHandle As Integer, ret As BASS_VST_INFO) As Boolean
            Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
        End Function

        Public Shared Function BASS_VST_EmbedEditor(vstHandle As Integer, parentWindow As IntPtr) As Boolean
            Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
        End Function

        Public Shared Function BASS_VST_ChannelRemoveDSP(chan As Integer, vstHandle As Integer) As Boolean
            Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
        End Function

        Public Shared Function BASS_VST_ChannelFree(vstHandle As Integer) As Boolean
            Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
        End Function

        Public Shared Function BASS_VST_GetParamCount(vstHandle As Integer) As Integer
            Return Engine.FailHandle(BASSError.BASS_ERROR_HANDLE)
        End Function

        Public Shared Function BASS_VST_GetParam(vstHandle As Integer, paramIndex As Integer) As Single
            Return Engine.FailHandle(BASSError.BASS_ERROR_HANDLE)
        End Function
    End Class

End Namespace
