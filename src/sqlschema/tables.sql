-- The program's own tables, their indexes and the rows its code expects to find.
-- Database.CheckUpgrade sends this file as one batch at every start that finds it beside the
-- executable, so each table is created only when it is missing and each seed row only when it is
-- absent. Parent tables come before the tables whose foreign keys name them.

-- Workstations: one row per machine name, written by Upsert_Machine.
IF OBJECT_ID('[dbo].[machines]') IS NULL
BEGIN
    CREATE TABLE [dbo].[machines] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [Name] nvarchar(255) NOT NULL,
        [Zones_Start] int NOT NULL DEFAULT 1,
        [Zones_End] int NOT NULL DEFAULT 1,
        [Is_HotSpare] bit NOT NULL DEFAULT 0
    )
    CREATE INDEX [IX_machines_Name] ON [dbo].[machines] ([Name])
END

-- Playback zones (PlayerSettings). Endpoint_Type 3 = WASAPI, AGC_Aggression 2 = Medium, as the
-- PlayerSettings constructor sets them.
IF OBJECT_ID('[dbo].[zones]') IS NULL
BEGIN
    CREATE TABLE [dbo].[zones] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_machine_id] uniqueidentifier NULL REFERENCES [dbo].[machines] ([Id]),
        [Zone_Number] int NOT NULL,
        [Name] nvarchar(100) NOT NULL,
        [Synchronise_Schedule] bit NOT NULL DEFAULT 1,
        [Flags] int NOT NULL DEFAULT 0,
        [Panning] real NOT NULL DEFAULT 0,
        [Mono] bit NOT NULL DEFAULT 0,
        [Endpoint_Type] int NOT NULL DEFAULT 3,
        [AGC_Aggression] int NOT NULL DEFAULT 2,
        [Music_TargetDB] real NOT NULL DEFAULT -6,
        [Endpoint_Device] int NOT NULL DEFAULT 1,
        [VST_File] nvarchar(260) NULL,
        [VST_Config] nvarchar(4000) NULL
    )
    CREATE INDEX [IX_zones_Zone_Number] ON [dbo].[zones] ([Zone_Number])
END

-- The music library. todStart/todEnd are HHmm, seasonalDateStart/End are MMdd; a NULL
-- commenceDate or expireDate sets no limit.
IF OBJECT_ID('[dbo].[songs]') IS NULL
BEGIN
    CREATE TABLE [dbo].[songs] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [Title] nvarchar(255) NULL,
        [Artist1] nvarchar(255) NULL,
        [Artist2] nvarchar(255) NULL,
        [Artist3] nvarchar(255) NULL,
        [AudioFilename] nvarchar(260) NULL,
        [CueMarkerStart] float NOT NULL DEFAULT 0,
        [CueMarkerMix] float NOT NULL DEFAULT 0,
        [LevelReference] float NOT NULL DEFAULT 1,
        [Priority] int NOT NULL DEFAULT 5,
        [Year] int NULL,
        [commenceDate] datetime NULL,
        [expireDate] datetime NULL,
        [Monday] bit NOT NULL DEFAULT 1,
        [Tuesday] bit NOT NULL DEFAULT 1,
        [Wednesday] bit NOT NULL DEFAULT 1,
        [Thursday] bit NOT NULL DEFAULT 1,
        [Friday] bit NOT NULL DEFAULT 1,
        [Saturday] bit NOT NULL DEFAULT 1,
        [Sunday] bit NOT NULL DEFAULT 1,
        [todStart] int NOT NULL DEFAULT 0,
        [todEnd] int NOT NULL DEFAULT 2359,
        [seasonalDateStart] int NOT NULL DEFAULT 101,
        [seasonalDateEnd] int NOT NULL DEFAULT 1231,
        [UserDef1] nvarchar(255) NULL,
        [UserDef2] nvarchar(255) NULL,
        [UserDef3] nvarchar(255) NULL,
        [UserDef4] nvarchar(255) NULL,
        [UserDef5] nvarchar(255) NULL,
        [UserDef6] nvarchar(255) NULL,
        [UserDef7] nvarchar(255) NULL,
        [UserDef8] nvarchar(255) NULL,
        [UserDef9] nvarchar(255) NULL,
        [UserDef10] nvarchar(255) NULL,
        [AudioChecksum] nvarchar(50) NULL,
        [Local] bit NOT NULL DEFAULT 0,
        [CreationDate] datetime NULL DEFAULT GETDATE()
    )
    CREATE INDEX [IX_songs_AudioFilename] ON [dbo].[songs] ([AudioFilename])
END

IF OBJECT_ID('[dbo].[artist]') IS NULL
BEGIN
    CREATE TABLE [dbo].[artist] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [Name] nvarchar(255) NOT NULL
    )
    CREATE INDEX [IX_artist_Name] ON [dbo].[artist] ([Name])
END

-- Set lists ("channels") and their rules. Insert_Channel writes only Id and Name, so every rule
-- column has a default; the minute and day defaults are the lowest values of the editor's
-- track bars.
IF OBJECT_ID('[dbo].[channel]') IS NULL
BEGIN
    CREATE TABLE [dbo].[channel] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [Name] nvarchar(100) NOT NULL,
        [setAttrib_1_amount] int NOT NULL DEFAULT 0,
        [setAttrib_2_amount] int NOT NULL DEFAULT 0,
        [setAttrib_3_amount] int NOT NULL DEFAULT 0,
        [setAttrib_4_amount] int NOT NULL DEFAULT 0,
        [setAttrib_1_breakable] bit NOT NULL DEFAULT 0,
        [setAttrib_2_breakable] bit NOT NULL DEFAULT 0,
        [setAttrib_3_breakable] bit NOT NULL DEFAULT 0,
        [setAttrib_4_breakable] bit NOT NULL DEFAULT 0,
        [seasonalRestriction_breakable] bit NOT NULL DEFAULT 0,
        [dayRestrictions_breakable] bit NOT NULL DEFAULT 0,
        [timeRestrictions_breakable] bit NOT NULL DEFAULT 0,
        [last_play_song_rule_on] bit NOT NULL DEFAULT 0,
        [last_play_song_rule_days] int NOT NULL DEFAULT 1,
        [last_play_song_rule_mins] int NOT NULL DEFAULT 0,
        [yesterday_artist_rule_on] bit NOT NULL DEFAULT 0,
        [yesterday_artist_rule_mins] int NOT NULL DEFAULT 10,
        [yesterday_song_rule_on] bit NOT NULL DEFAULT 0,
        [yesterday_song_rule_mins] int NOT NULL DEFAULT 10
    )
END

IF OBJECT_ID('[dbo].[channel_songs]') IS NULL
BEGIN
    CREATE TABLE [dbo].[channel_songs] (
        [ID] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_channel_id] uniqueidentifier NOT NULL REFERENCES [dbo].[channel] ([Id]) ON DELETE CASCADE,
        [fk_song_id] uniqueidentifier NOT NULL REFERENCES [dbo].[songs] ([Id]) ON DELETE CASCADE
    )
    CREATE INDEX [IX_channel_songs_channel] ON [dbo].[channel_songs] ([fk_channel_id])
    CREATE INDEX [IX_channel_songs_song] ON [dbo].[channel_songs] ([fk_song_id])
END

-- The four characteristic lists match the channel's setAttrib_1..4 slots.
IF OBJECT_ID('[dbo].[characteristic_lists]') IS NULL
BEGIN
    CREATE TABLE [dbo].[characteristic_lists] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [ListNumber] int NOT NULL,
        [Name] nvarchar(100) NULL
    )
END

IF OBJECT_ID('[dbo].[characteristics]') IS NULL
BEGIN
    CREATE TABLE [dbo].[characteristics] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [Name] nvarchar(100) NULL,
        [fk_characteristic_list_Id] uniqueidentifier NULL REFERENCES [dbo].[characteristic_lists] ([Id]),
        [CreationDate] datetime NULL DEFAULT GETDATE()
    )
END

IF OBJECT_ID('[dbo].[song_characteristics]') IS NULL
BEGIN
    CREATE TABLE [dbo].[song_characteristics] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_song_Id] uniqueidentifier NOT NULL REFERENCES [dbo].[songs] ([Id]) ON DELETE CASCADE,
        [fk_characteristic_Id] uniqueidentifier NOT NULL REFERENCES [dbo].[characteristics] ([Id]) ON DELETE CASCADE
    )
    CREATE INDEX [IX_song_characteristics_song] ON [dbo].[song_characteristics] ([fk_song_Id])
END

-- Play history outlives the songs and zones it names, so it has no foreign keys.
IF OBJECT_ID('[dbo].[song_history]') IS NULL
BEGIN
    CREATE TABLE [dbo].[song_history] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_song_id] uniqueidentifier NOT NULL,
        [fk_zone_id] uniqueidentifier NOT NULL,
        [playdate] datetime NOT NULL DEFAULT GETDATE()
    )
    CREATE INDEX [IX_song_history_zone_playdate] ON [dbo].[song_history] ([fk_zone_id], [playdate])
END

IF OBJECT_ID('[dbo].[message_categories]') IS NULL
BEGIN
    CREATE TABLE [dbo].[message_categories] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [Name] nvarchar(100) NOT NULL,
        [VolumeOffset] float NOT NULL DEFAULT 1,
        [CreationDate] datetime NULL DEFAULT GETDATE(),
        [CreationMachine] nvarchar(100) NULL
    )
END

-- Announcements. Upsert_Message_API finds its row by AudioFilename.
IF OBJECT_ID('[dbo].[messages]') IS NULL
BEGIN
    CREATE TABLE [dbo].[messages] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_message_categories_id] uniqueidentifier NULL REFERENCES [dbo].[message_categories] ([Id]),
        [Title] nvarchar(255) NULL,
        [AudioFilename] nvarchar(260) NULL,
        [CueMarkerStart] float NOT NULL DEFAULT 0,
        [CueMarkerMix] float NOT NULL DEFAULT 0,
        [LevelReference] float NOT NULL DEFAULT 1,
        [commenceDate] datetime NULL,
        [expireDate] datetime NULL,
        [Monday] bit NOT NULL DEFAULT 1,
        [Tuesday] bit NOT NULL DEFAULT 1,
        [Wednesday] bit NOT NULL DEFAULT 1,
        [Thursday] bit NOT NULL DEFAULT 1,
        [Friday] bit NOT NULL DEFAULT 1,
        [Saturday] bit NOT NULL DEFAULT 1,
        [Sunday] bit NOT NULL DEFAULT 1,
        [todStart] int NOT NULL DEFAULT 0,
        [todEnd] int NOT NULL DEFAULT 2359,
        [seasonalDateStart] int NOT NULL DEFAULT 101,
        [seasonalDateEnd] int NOT NULL DEFAULT 1231,
        [AudioChecksum] nvarchar(50) NULL,
        [targetPlaysPerDay] int NULL,
        [minimumSeperationMinutes] int NULL,
        [maximumPlaysTotal] int NULL,
        [CreationDate] datetime NULL DEFAULT GETDATE(),
        [CreationMachine] nvarchar(100) NULL
    )
    CREATE INDEX [IX_messages_AudioFilename] ON [dbo].[messages] ([AudioFilename])
    CREATE INDEX [IX_messages_category] ON [dbo].[messages] ([fk_message_categories_id])
END

IF OBJECT_ID('[dbo].[message_history]') IS NULL
BEGIN
    CREATE TABLE [dbo].[message_history] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_message_id] uniqueidentifier NOT NULL,
        [fk_zone_id] uniqueidentifier NOT NULL,
        [playdate] datetime NOT NULL DEFAULT GETDATE()
    )
    CREATE INDEX [IX_message_history_zone] ON [dbo].[message_history] ([fk_zone_id])
END

IF OBJECT_ID('[dbo].[message_import_folders]') IS NULL
BEGIN
    CREATE TABLE [dbo].[message_import_folders] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [FolderPath] nvarchar(260) NOT NULL,
        [fk_message_categories_id] uniqueidentifier NOT NULL REFERENCES [dbo].[message_categories] ([Id]) ON DELETE CASCADE
    )
END

IF OBJECT_ID('[dbo].[message_wheels]') IS NULL
BEGIN
    CREATE TABLE [dbo].[message_wheels] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [Name] nvarchar(100) NOT NULL
    )
END

-- A spoke with no category is music; a spoke with no channel plays the zone's scheduled channel.
-- Deleting a wheel removes its spokes (WheelDesigner deletes the wheel row alone).
IF OBJECT_ID('[dbo].[message_wheel_spokes]') IS NULL
BEGIN
    CREATE TABLE [dbo].[message_wheel_spokes] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_message_wheel_id] uniqueidentifier NOT NULL REFERENCES [dbo].[message_wheels] ([Id]) ON DELETE CASCADE,
        [fk_message_categories_id] uniqueidentifier NULL,
        [fk_channel_id] uniqueidentifier NULL,
        [Position] int NOT NULL DEFAULT 0,
        [ConditionColumn] nvarchar(50) NULL,
        [ConditionArgs] nvarchar(255) NULL,
        [ConditionPrevious] bit NULL,
        [ConditionOperator] smallint NULL
    )
    CREATE INDEX [IX_message_wheel_spokes_wheel] ON [dbo].[message_wheel_spokes] ([fk_message_wheel_id])
END

-- Exact-time events. event_time is the text "HH:mm[:ss]"; day_of_week counts Sunday as 0.
IF OBJECT_ID('[dbo].[exact_timed_events]') IS NULL
BEGIN
    CREATE TABLE [dbo].[exact_timed_events] (
        [id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [name] nvarchar(100) NOT NULL,
        [fk_zone_id] uniqueidentifier NOT NULL REFERENCES [dbo].[zones] ([Id]),
        [fk_message_id] uniqueidentifier NULL REFERENCES [dbo].[messages] ([Id]) ON DELETE CASCADE,
        [fk_message_category] uniqueidentifier NULL,
        [event_time] nvarchar(16) NOT NULL,
        [background_fade_dB] float NOT NULL DEFAULT -30,
        [pad_message_seconds] float NOT NULL DEFAULT 1,
        [day_of_week] int NOT NULL,
        [immediate] bit NOT NULL DEFAULT 0
    )
    CREATE INDEX [IX_exact_timed_events_zone_day] ON [dbo].[exact_timed_events] ([fk_zone_id], [day_of_week])
END

-- The week's schedule. dow counts Monday as 1 and Sunday as 7; startminute is HHmm. A channel of
-- all zeros is the "Stop" channel seeded below.
IF OBJECT_ID('[dbo].[schedule]') IS NULL
BEGIN
    CREATE TABLE [dbo].[schedule] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_zone_id] uniqueidentifier NOT NULL REFERENCES [dbo].[zones] ([Id]),
        [fk_channel_id] uniqueidentifier NULL,
        [fk_wheel_id] uniqueidentifier NULL,
        [dow] int NOT NULL,
        [startminute] int NOT NULL
    )
    CREATE INDEX [IX_schedule_zone_dow] ON [dbo].[schedule] ([fk_zone_id], [dow], [startminute])
END

-- Seasonal mix-ins: mmdd_start/mmdd_end are MMdd; a NULL specific date leaves that side open.
IF OBJECT_ID('[dbo].[seasonal_mixins]') IS NULL
BEGIN
    CREATE TABLE [dbo].[seasonal_mixins] (
        [id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_zone_id] uniqueidentifier NOT NULL REFERENCES [dbo].[zones] ([Id]),
        [fk_channel_id] uniqueidentifier NULL,
        [interval] int NULL,
        [mmdd_start] int NULL,
        [mmdd_end] int NULL,
        [name] nvarchar(100) NULL,
        [specific_start_date] datetime NULL,
        [specific_end_date] datetime NULL
    )
END

IF OBJECT_ID('[dbo].[override_channel]') IS NULL
BEGIN
    CREATE TABLE [dbo].[override_channel] (
        [Id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [Name] nvarchar(100) NOT NULL
    )
END

IF OBJECT_ID('[dbo].[override_channel_songs]') IS NULL
BEGIN
    CREATE TABLE [dbo].[override_channel_songs] (
        [id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [fk_override_channel_id] uniqueidentifier NOT NULL REFERENCES [dbo].[override_channel] ([Id]) ON DELETE CASCADE,
        [fk_song_id] uniqueidentifier NOT NULL REFERENCES [dbo].[songs] ([Id]) ON DELETE CASCADE,
        [position] int NOT NULL DEFAULT 0
    )
END

-- Content-update jobs: Expression is a Quartz cron expression; Include is 0 all content,
-- 1 music, 2 commercials, 4 time schedule.
IF OBJECT_ID('[dbo].[updateConfig]') IS NULL
BEGIN
    CREATE TABLE [dbo].[updateConfig] (
        [id] uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY,
        [Name] nvarchar(100) NULL,
        [Expression] nvarchar(100) NULL,
        [Include] int NULL
    )
END

IF OBJECT_ID('[dbo].[updateLog]') IS NULL
BEGIN
    CREATE TABLE [dbo].[updateLog] (
        [Id] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
        [update_type] int NOT NULL,
        [result] smallint NOT NULL,
        [object_id] nvarchar(100) NULL,
        [update_time] datetime NOT NULL DEFAULT GETDATE()
    )
END

IF OBJECT_ID('[dbo].[audio_error_log]') IS NULL
BEGIN
    CREATE TABLE [dbo].[audio_error_log] (
        [Id] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
        [AudioFilename] nvarchar(260) NULL,
        [ErrorString] nvarchar(1000) NULL,
        [ErrorNumber] int NULL,
        [LoggedAt] datetime NOT NULL DEFAULT GETDATE()
    )
END

-- User accounts: Password and PasswordSalt hold base64 text; Rights is a bit mask. The program
-- itself adds the "Admin" and "Default" accounts (DefaultUsers) when "Default" is missing.
IF OBJECT_ID('[dbo].[UserAccounts]') IS NULL
BEGIN
    CREATE TABLE [dbo].[UserAccounts] (
        [Id] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
        [Name] nvarchar(100) NOT NULL,
        [Rights] int NOT NULL DEFAULT 0,
        [Password] nvarchar(100) NULL,
        [PasswordSalt] nvarchar(100) NULL
    )
    CREATE INDEX [IX_UserAccounts_Name] ON [dbo].[UserAccounts] ([Name])
END

-- The "Stop" channel: a schedule entry with this channel stops playback in its zone.
IF NOT EXISTS (SELECT * FROM [dbo].[channel] WHERE [Id] = '00000000-0000-0000-0000-000000000000')
BEGIN
    INSERT INTO [dbo].[channel] ([Id], [Name]) VALUES ('00000000-0000-0000-0000-000000000000', 'Stop')
END

-- The characteristic lists behind the channel's four characteristic settings.
IF NOT EXISTS (SELECT * FROM [dbo].[characteristic_lists] WHERE [ListNumber] = 1)
BEGIN
    INSERT INTO [dbo].[characteristic_lists] ([Id], [ListNumber], [Name]) VALUES (NEWID(), 1, 'Characteristic 1')
END
IF NOT EXISTS (SELECT * FROM [dbo].[characteristic_lists] WHERE [ListNumber] = 2)
BEGIN
    INSERT INTO [dbo].[characteristic_lists] ([Id], [ListNumber], [Name]) VALUES (NEWID(), 2, 'Characteristic 2')
END
IF NOT EXISTS (SELECT * FROM [dbo].[characteristic_lists] WHERE [ListNumber] = 3)
BEGIN
    INSERT INTO [dbo].[characteristic_lists] ([Id], [ListNumber], [Name]) VALUES (NEWID(), 3, 'Characteristic 3')
END
IF NOT EXISTS (SELECT * FROM [dbo].[characteristic_lists] WHERE [ListNumber] = 4)
BEGIN
    INSERT INTO [dbo].[characteristic_lists] ([Id], [ListNumber], [Name]) VALUES (NEWID(), 4, 'Characteristic 4')
END
