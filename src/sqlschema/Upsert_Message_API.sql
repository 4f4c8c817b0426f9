-- Adds an imported commercial, or rewrites the message that has the same audio file name.
CREATE OR ALTER PROCEDURE [dbo].[Upsert_Message_API]
    @fk_message_categories_Id uniqueidentifier,
    @Title nvarchar(255),
    @AudioFilename nvarchar(260),
    @commenceDate datetime,
    @expireDate datetime,
    @Monday bit,
    @Tuesday bit,
    @Wednesday bit,
    @Thursday bit,
    @Friday bit,
    @Saturday bit,
    @Sunday bit,
    @cueMarkerMix float,
    @cueMarkerStart float,
    @levelReference float,
    @todStart int,
    @todEnd int,
    @AudioChecksum nvarchar(50),
    @targetPlaysPerDay int = NULL,
    @minimumSeperationMinutes int = NULL,
    @maximumPlaysTotal int = NULL
AS
BEGIN
    SET NOCOUNT ON
    UPDATE [dbo].[messages] SET
        [fk_message_categories_id] = @fk_message_categories_Id, [Title] = @Title,
        [commenceDate] = @commenceDate, [expireDate] = @expireDate,
        [Monday] = @Monday, [Tuesday] = @Tuesday, [Wednesday] = @Wednesday, [Thursday] = @Thursday,
        [Friday] = @Friday, [Saturday] = @Saturday, [Sunday] = @Sunday,
        [CueMarkerMix] = @cueMarkerMix, [CueMarkerStart] = @cueMarkerStart, [LevelReference] = @levelReference,
        [todStart] = @todStart, [todEnd] = @todEnd, [AudioChecksum] = @AudioChecksum,
        [targetPlaysPerDay] = @targetPlaysPerDay, [minimumSeperationMinutes] = @minimumSeperationMinutes,
        [maximumPlaysTotal] = @maximumPlaysTotal
    WHERE [AudioFilename] = @AudioFilename
    IF @@ROWCOUNT = 0
    BEGIN
        INSERT INTO [dbo].[messages] ([Id], [fk_message_categories_id], [Title], [AudioFilename],
            [commenceDate], [expireDate],
            [Monday], [Tuesday], [Wednesday], [Thursday], [Friday], [Saturday], [Sunday],
            [CueMarkerMix], [CueMarkerStart], [LevelReference], [todStart], [todEnd], [AudioChecksum],
            [targetPlaysPerDay], [minimumSeperationMinutes], [maximumPlaysTotal], [CreationDate])
        VALUES (NEWID(), @fk_message_categories_Id, @Title, @AudioFilename,
            @commenceDate, @expireDate,
            @Monday, @Tuesday, @Wednesday, @Thursday, @Friday, @Saturday, @Sunday,
            @cueMarkerMix, @cueMarkerStart, @levelReference, @todStart, @todEnd, @AudioChecksum,
            @targetPlaysPerDay, @minimumSeperationMinutes, @maximumPlaysTotal, GETDATE())
    END
END
