-- The audio library's list: every song, or with @searchValue only the songs whose title, artists
-- or file name contain it. Duration is the playing length in whole seconds, from the start cue
-- to the mix cue.
CREATE OR ALTER PROCEDURE [dbo].[View_Songs]
    @searchValue nvarchar(255) = NULL
AS
BEGIN
    SET NOCOUNT ON
    SELECT [Id], [Title], [Artist1], [Artist2], [Artist3],
           CAST([CueMarkerMix] - [CueMarkerStart] AS int) AS [Duration]
    FROM [dbo].[songs]
    WHERE @searchValue IS NULL
       OR [Title] LIKE '%' + @searchValue + '%'
       OR [Artist1] LIKE '%' + @searchValue + '%'
       OR [Artist2] LIKE '%' + @searchValue + '%'
       OR [Artist3] LIKE '%' + @searchValue + '%'
       OR [AudioFilename] LIKE '%' + @searchValue + '%'
    ORDER BY [Title] ASC
END
