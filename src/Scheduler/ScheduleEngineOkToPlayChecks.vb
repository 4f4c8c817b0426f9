' Decides whether one song may play now by running the cheapest checks first: channel membership,
' priority bucket, artists, title and characteristics, then the yesterday-song, yesterday-artist
' and any-day rules. The first failing check returns False.
Namespace Scheduler
Partial Public Class ScheduleEngine

    Private Function CheckOK2Play_ForSong(songIndex As Integer) As Boolean
        ' Songs outside the channel are rejected before any lookup.
        If Not _setSongList1(songIndex).FeaturesInChannel Then Return False

        ' Priorities above 49 are cut to 49 on the song itself so they can index the 50-slot
        ' bucket array.
        If _setSongList1(songIndex).Priority > 49 Then _setSongList1(songIndex).Priority = 49
        If Not _xpriority(_setSongList1(songIndex).Priority).OK2Play Then
            Return False
        End If

        'check the GROUP tests.....
        If Not Check_IsArtistOK2Play(songIndex) Then
            Return False
        End If


        If Not Check_IsTitleOK2Play(songIndex) Then
            Return False
        End If

        'check the attribs
        If Not Check_IsCharacteristicOK2Play(songIndex) Then
            Return False
        End If

        If Not SetOK_CheckRule_YesterdaySongRule(songIndex) Then
            Return False
        End If

        If Not SetOK_CheckRule_YesterdayArtistRule(songIndex) Then
            Return False
        End If

        If Not SetOK_CheckRule_AnySongPlayRule(songIndex) Then
            Return False
        End If

        _logger.Trace(String.Format("$$$$$$$$$$$$$  Song {0} IS OK TO PLAY!!!! [{1}/{2}]", songIndex, _setSongList1(songIndex).songTitle, _setSongList1(songIndex).AllArtistString))

        Return True
    End Function

End Class
End Namespace
