-- Registers a workstation by name, or updates its zone range and hot-spare flag.
CREATE OR ALTER PROCEDURE [dbo].[Upsert_Machine]
    @name nvarchar(255),
    @zone_start int,
    @zone_end int,
    @is_hotspair bit
AS
BEGIN
    SET NOCOUNT ON
    UPDATE [dbo].[machines]
    SET [Zones_Start] = @zone_start, [Zones_End] = @zone_end, [Is_HotSpare] = @is_hotspair
    WHERE [Name] = @name
    IF @@ROWCOUNT = 0
    BEGIN
        INSERT INTO [dbo].[machines] ([Id], [Name], [Zones_Start], [Zones_End], [Is_HotSpare])
        VALUES (NEWID(), @name, @zone_start, @zone_end, @is_hotspair)
    END
END
