-- The schedule editor's rows for every zone: FriendlyName is the zone's name and player its Id.
CREATE OR ALTER PROCEDURE [dbo].[ViewSchedule]
AS
BEGIN
    SET NOCOUNT ON
    SELECT [schedule].[Id], [zones].[Name] AS [FriendlyName], [schedule].[fk_zone_id] AS [player],
           [schedule].[dow], [schedule].[startminute], [schedule].[fk_channel_id], [schedule].[fk_wheel_id]
    FROM [dbo].[schedule]
    JOIN [dbo].[zones] ON [schedule].[fk_zone_id] = [zones].[Id]
    ORDER BY [zones].[Zone_Number] ASC, [schedule].[dow] ASC, [schedule].[startminute] ASC
END
