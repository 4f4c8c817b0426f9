-- Records one play of a song in a zone, at the time the playing machine gives.
CREATE OR ALTER PROCEDURE [dbo].[Log_Song_Played]
    @song_id uniqueidentifier,
    @zone_id uniqueidentifier,
    @played_timestamp datetime
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO [dbo].[song_history] ([Id], [fk_song_id], [fk_zone_id], [playdate])
    VALUES (NEWID(), @song_id, @zone_id, @played_timestamp)
END
