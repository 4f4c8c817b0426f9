-- Every zone, for the new schedule item's zone list.
CREATE OR ALTER PROCEDURE [dbo].[ViewZoneList]
AS
BEGIN
    SET NOCOUNT ON
    SELECT [Id] AS [ID], [Name]
    FROM [dbo].[zones]
    ORDER BY [Zone_Number] ASC
END
