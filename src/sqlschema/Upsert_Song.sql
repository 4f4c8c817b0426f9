-- Adds a song to the library, or rewrites the song with the same Id.
CREATE OR ALTER PROCEDURE [dbo].[Upsert_Song]
    @Id uniqueidentifier,
    @Title nvarchar(255),
    @Artist1 nvarchar(255),
    @Artist2 nvarchar(255),
    @Artist3 nvarchar(255),
    @AudioFilename nvarchar(260),
    @CueMarkerStart float,
    @CueMarkerMix float,
    @Priority int,
    @Monday bit,
    @Tuesday bit,
    @Wednesday bit,
    @Thursday bit,
    @Friday bit,
    @Saturday bit,
    @Sunday bit,
    @LevelReference float,
    @todStart int,
    @todEnd int,
    @seasonalDateStart int,
    @seasonalDateEnd int,
    @UserDef1 nvarchar(255),
    @UserDef2 nvarchar(255),
    @UserDef3 nvarchar(255),
    @UserDef4 nvarchar(255),
    @UserDef5 nvarchar(255),
    @UserDef6 nvarchar(255),
    @UserDef7 nvarchar(255),
    @UserDef8 nvarchar(255),
    @UserDef9 nvarchar(255),
    @UserDef10 nvarchar(255),
    @Local bit
AS
BEGIN
    SET NOCOUNT ON
    UPDATE [dbo].[songs] SET
        [Title] = @Title, [Artist1] = @Artist1, [Artist2] = @Artist2, [Artist3] = @Artist3,
        [AudioFilename] = @AudioFilename, [CueMarkerStart] = @CueMarkerStart, [CueMarkerMix] = @CueMarkerMix,
        [Priority] = @Priority,
        [Monday] = @Monday, [Tuesday] = @Tuesday, [Wednesday] = @Wednesday, [Thursday] = @Thursday,
        [Friday] = @Friday, [Saturday] = @Saturday, [Sunday] = @Sunday,
        [LevelReference] = @LevelReference, [todStart] = @todStart, [todEnd] = @todEnd,
        [seasonalDateStart] = @seasonalDateStart, [seasonalDateEnd] = @seasonalDateEnd,
        [UserDef1] = @UserDef1, [UserDef2] = @UserDef2, [UserDef3] = @UserDef3, [UserDef4] = @UserDef4,
        [UserDef5] = @UserDef5, [UserDef6] = @UserDef6, [UserDef7] = @UserDef7, [UserDef8] = @UserDef8,
        [UserDef9] = @UserDef9, [UserDef10] = @UserDef10, [Local] = @Local
    WHERE [Id] = @Id
    IF @@ROWCOUNT = 0
    BEGIN
        INSERT INTO [dbo].[songs] ([Id], [Title], [Artist1], [Artist2], [Artist3], [AudioFilename],
            [CueMarkerStart], [CueMarkerMix], [Priority],
            [Monday], [Tuesday], [Wednesday], [Thursday], [Friday], [Saturday], [Sunday],
            [LevelReference], [todStart], [todEnd], [seasonalDateStart], [seasonalDateEnd],
            [UserDef1], [UserDef2], [UserDef3], [UserDef4], [UserDef5],
            [UserDef6], [UserDef7], [UserDef8], [UserDef9], [UserDef10], [Local], [CreationDate])
        VALUES (@Id, @Title, @Artist1, @Artist2, @Artist3, @AudioFilename,
            @CueMarkerStart, @CueMarkerMix, @Priority,
            @Monday, @Tuesday, @Wednesday, @Thursday, @Friday, @Saturday, @Sunday,
            @LevelReference, @todStart, @todEnd, @seasonalDateStart, @seasonalDateEnd,
            @UserDef1, @UserDef2, @UserDef3, @UserDef4, @UserDef5,
            @UserDef6, @UserDef7, @UserDef8, @UserDef9, @UserDef10, @Local, GETDATE())
    END
END
