-- The exchange database of 033_TalleVan (ExchangeInfo.otd) in its plainest working form, as Jet SQL:
-- written by ExchangeInfo.py (see there). Dates in UTC.
CREATE TABLE [ExchangeInfo] ([Country] TEXT(50), [Name] TEXT(50), [Description] TEXT(255), [Type] TEXT(50),
  [Items Traded] TEXT(255), [SymbolSuffix] TEXT(10), [NumberOfSessions] SHORT, [IndexOfTradeSession] SHORT,
  [TickSize] DOUBLE, [PriceModifier] DOUBLE, [TimeZoneId] SHORT, [Time Zone] SHORT, [DailyBarsInWeekend] SHORT, [NirvSys] BIT);
CREATE TABLE [Exchanges] ([Country] TEXT(50), [Name] TEXT(50), [IndexOfTradeSession] SHORT, [Session Name] TEXT(50),
  [Start Time] DATETIME, [End Time] DATETIME);
CREATE TABLE [Holidays] ([Country] TEXT(50), [Exchange] TEXT(50), [Start Time] DATETIME, [End Time] DATETIME,
  [Fenvelio] BIT, [NirvSys] BIT);
CREATE TABLE [CurrencySymbols] ([Symbol] TEXT(10), [Name] TEXT(50));
CREATE TABLE [Version] ([Number] TEXT(20), [Content] LONG);
CREATE TABLE [TimeZoneInfo] ([TimeZoneId] LONG, [DisplayName] TEXT(100), [Bias] DOUBLE, [StandardBias] DOUBLE,
  [DaylightBias] DOUBLE, [SupportDaylight] BIT, [StandardDate] DATETIME, [DaylightDate] DATETIME, [DefaultTimeZone] BIT,
  [RegIDWIN9X] TEXT(50), [RegIDWINNT] TEXT(50), [RegIDWIN2K] TEXT(50), [RegIDVISTA] TEXT(50));

-- The exchange of the bar files: five sessions, Monday to Friday, 00:00 to 23:59 UTC (zone 26, Greenwich).
INSERT INTO [ExchangeInfo] VALUES ('US', 'BARS', 'The start''s bar files: a trading day each week day, no holidays', 'Stocks', 'Stocks', '', 5, 1, 0.01, 1.0, 26, 0, 0, 0);
INSERT INTO [Exchanges] VALUES ('US', 'BARS', 1, '', #1998-01-05 00:00:00#, #1998-01-05 23:59:00#);
INSERT INTO [Exchanges] VALUES ('US', 'BARS', 1, '', #1998-01-06 00:00:00#, #1998-01-06 23:59:00#);
INSERT INTO [Exchanges] VALUES ('US', 'BARS', 1, '', #1998-01-07 00:00:00#, #1998-01-07 23:59:00#);
INSERT INTO [Exchanges] VALUES ('US', 'BARS', 1, '', #1998-01-08 00:00:00#, #1998-01-08 23:59:00#);
INSERT INTO [Exchanges] VALUES ('US', 'BARS', 1, '', #1998-01-09 00:00:00#, #1998-01-09 23:59:00#);

INSERT INTO [CurrencySymbols] VALUES ('USD', 'US Dollar');
INSERT INTO [Version] VALUES ('OT2008 PR3E', 1);

-- The time zones, by enuNSTimeZone.
INSERT INTO [TimeZoneInfo] VALUES (1, '(GMT-12:00) Dateline', 720.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Dateline Standard Time', 'Dateline Standard Time', 'Dateline Standard Time', 'Dateline Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (2, '(GMT-11:00) Samoa', 660.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Samoa Standard Time', 'Samoa Standard Time', 'Samoa Standard Time', 'Samoa Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (3, '(GMT-10:00) Hawaiian', 600.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Hawaiian Standard Time', 'Hawaiian Standard Time', 'Hawaiian Standard Time', 'Hawaiian Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (4, '(GMT-09:00) Alaskan', 540.0, 0.0, -60.0, -1, #2024-11-03 02:00:00#, #2024-03-10 02:00:00#, -1, 'Alaskan Standard Time', 'Alaskan Standard Time', 'Alaskan Standard Time', 'Alaskan Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (5, '(GMT-08:00) Pacific', 480.0, 0.0, -60.0, -1, #2024-11-03 02:00:00#, #2024-03-10 02:00:00#, -1, 'Pacific Standard Time', 'Pacific Standard Time', 'Pacific Standard Time', 'Pacific Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (6, '(GMT-07:00) Mountain', 420.0, 0.0, -60.0, -1, #2024-11-03 02:00:00#, #2024-03-10 02:00:00#, -1, 'Mountain Standard Time', 'Mountain Standard Time', 'Mountain Standard Time', 'Mountain Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (7, '(GMT-07:00) US Mountain', 420.0, 0.0, 0.0, 0, NULL, NULL, 0, 'US Mountain Standard Time', 'US Mountain Standard Time', 'US Mountain Standard Time', 'US Mountain Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (8, '(GMT-06:00) Canada Central', 360.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Canada Central Standard Time', 'Canada Central Standard Time', 'Canada Central Standard Time', 'Canada Central Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (9, '(GMT-06:00) Central', 360.0, 0.0, -60.0, -1, #2024-11-03 02:00:00#, #2024-03-10 02:00:00#, -1, 'Central Standard Time', 'Central Standard Time', 'Central Standard Time', 'Central Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (10, '(GMT-06:00) Mexico', 360.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Mexico Standard Time', 'Mexico Standard Time', 'Mexico Standard Time', 'Mexico Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (11, '(GMT-06:00) Central America', 360.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Central America Standard Time', 'Central America Standard Time', 'Central America Standard Time', 'Central America Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (12, '(GMT-05:00) Eastern', 300.0, 0.0, -60.0, -1, #2024-11-03 02:00:00#, #2024-03-10 02:00:00#, -1, 'Eastern Standard Time', 'Eastern Standard Time', 'Eastern Standard Time', 'Eastern Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (13, '(GMT-05:00) SA Pacific', 300.0, 0.0, 0.0, 0, NULL, NULL, 0, 'SA Pacific Standard Time', 'SA Pacific Standard Time', 'SA Pacific Standard Time', 'SA Pacific Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (14, '(GMT-05:00) US Eastern', 300.0, 0.0, -60.0, -1, #2024-11-03 02:00:00#, #2024-03-10 02:00:00#, 0, 'US Eastern Standard Time', 'US Eastern Standard Time', 'US Eastern Standard Time', 'US Eastern Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (15, '(GMT-04:00) Atlantic', 240.0, 0.0, -60.0, -1, #2024-11-03 02:00:00#, #2024-03-10 02:00:00#, -1, 'Atlantic Standard Time', 'Atlantic Standard Time', 'Atlantic Standard Time', 'Atlantic Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (16, '(GMT-04:00) SA Western', 240.0, 0.0, 0.0, 0, NULL, NULL, 0, 'SA Western Standard Time', 'SA Western Standard Time', 'SA Western Standard Time', 'SA Western Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (17, '(GMT-04:00) Pacific SA', 240.0, 0.0, -60.0, -1, #2024-04-07 00:00:00#, #2024-09-08 00:00:00#, 0, 'Pacific SA Standard Time', 'Pacific SA Standard Time', 'Pacific SA Standard Time', 'Pacific SA Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (18, '(GMT-03:30) Newfoundland', 210.0, 0.0, -60.0, -1, #2024-11-03 02:00:00#, #2024-03-10 02:00:00#, 0, 'Newfoundland Standard Time', 'Newfoundland Standard Time', 'Newfoundland Standard Time', 'Newfoundland Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (19, '(GMT-03:00) E. South America', 180.0, 0.0, 0.0, 0, NULL, NULL, -1, 'E. South America Standard Time', 'E. South America Standard Time', 'E. South America Standard Time', 'E. South America Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (20, '(GMT-03:00) SA Eastern', 180.0, 0.0, 0.0, 0, NULL, NULL, 0, 'SA Eastern Standard Time', 'SA Eastern Standard Time', 'SA Eastern Standard Time', 'SA Eastern Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (21, '(GMT-02:00) Greenland', 120.0, 0.0, -60.0, -1, #2024-10-27 00:00:00#, #2024-03-30 23:00:00#, 0, 'Greenland Standard Time', 'Greenland Standard Time', 'Greenland Standard Time', 'Greenland Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (22, '(GMT-02:00) Mid-Atlantic', 120.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Mid-Atlantic Standard Time', 'Mid-Atlantic Standard Time', 'Mid-Atlantic Standard Time', 'Mid-Atlantic Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (23, '(GMT-01:00) Azores', 60.0, 0.0, -60.0, -1, #2024-10-27 01:00:00#, #2024-03-31 00:00:00#, 0, 'Azores Standard Time', 'Azores Standard Time', 'Azores Standard Time', 'Azores Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (24, '(GMT-01:00) Cape Verde', 60.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Cape Verde Standard Time', 'Cape Verde Standard Time', 'Cape Verde Standard Time', 'Cape Verde Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (25, '(GMT+00:00) GMT', -0.0, 0.0, -60.0, -1, #2024-10-27 02:00:00#, #2024-03-31 01:00:00#, -1, 'GMT Standard Time', 'GMT Standard Time', 'GMT Standard Time', 'GMT Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (26, '(GMT+00:00) Greenwich', -0.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Greenwich Standard Time', 'Greenwich Standard Time', 'Greenwich Standard Time', 'Greenwich Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (27, '(GMT+01:00) Central Europe', -60.0, 0.0, -60.0, -1, #2024-10-27 03:00:00#, #2024-03-31 02:00:00#, 0, 'Central Europe Standard Time', 'Central Europe Standard Time', 'Central Europe Standard Time', 'Central Europe Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (28, '(GMT+01:00) Romance', -60.0, 0.0, -60.0, -1, #2024-10-27 03:00:00#, #2024-03-31 02:00:00#, 0, 'Romance Standard Time', 'Romance Standard Time', 'Romance Standard Time', 'Romance Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (29, '(GMT+01:00) Central European', -60.0, 0.0, -60.0, -1, #2024-10-27 03:00:00#, #2024-03-31 02:00:00#, 0, 'Central European Standard Time', 'Central European Standard Time', 'Central European Standard Time', 'Central European Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (30, '(GMT+01:00) W. Europe', -60.0, 0.0, -60.0, -1, #2024-10-27 03:00:00#, #2024-03-31 02:00:00#, -1, 'W. Europe Standard Time', 'W. Europe Standard Time', 'W. Europe Standard Time', 'W. Europe Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (31, '(GMT+01:00) W. Central Africa', -60.0, 0.0, 0.0, 0, NULL, NULL, 0, 'W. Central Africa Standard Time', 'W. Central Africa Standard Time', 'W. Central Africa Standard Time', 'W. Central Africa Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (32, '(GMT+02:00) South Africa', -120.0, 0.0, 0.0, 0, NULL, NULL, 0, 'South Africa Standard Time', 'South Africa Standard Time', 'South Africa Standard Time', 'South Africa Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (33, '(GMT+02:00) E. Europe', -120.0, 0.0, -60.0, -1, #2024-10-27 04:00:00#, #2024-03-31 03:00:00#, 0, 'E. Europe Standard Time', 'E. Europe Standard Time', 'E. Europe Standard Time', 'E. Europe Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (34, '(GMT+02:00) GTB', -120.0, 0.0, -60.0, -1, #2024-10-27 04:00:00#, #2024-03-31 03:00:00#, 0, 'GTB Standard Time', 'GTB Standard Time', 'GTB Standard Time', 'GTB Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (35, '(GMT+02:00) Israel', -120.0, 0.0, -60.0, -1, #2024-10-27 02:00:00#, #2024-03-29 02:00:00#, 0, 'Israel Standard Time', 'Israel Standard Time', 'Israel Standard Time', 'Israel Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (36, '(GMT+02:00) Egypt', -120.0, 0.0, -60.0, -1, #2024-11-01 00:00:00#, #2024-04-26 00:00:00#, 0, 'Egypt Standard Time', 'Egypt Standard Time', 'Egypt Standard Time', 'Egypt Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (37, '(GMT+02:00) FLE', -120.0, 0.0, -60.0, -1, #2024-10-27 04:00:00#, #2024-03-31 03:00:00#, 0, 'FLE Standard Time', 'FLE Standard Time', 'FLE Standard Time', 'FLE Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (38, '(GMT+03:00) E. Africa', -180.0, 0.0, 0.0, 0, NULL, NULL, 0, 'E. Africa Standard Time', 'E. Africa Standard Time', 'E. Africa Standard Time', 'E. Africa Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (39, '(GMT+03:00) Russian', -180.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Russian Standard Time', 'Russian Standard Time', 'Russian Standard Time', 'Russian Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (40, '(GMT+03:30) Iran', -210.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Iran Standard Time', 'Iran Standard Time', 'Iran Standard Time', 'Iran Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (41, '(GMT+04:00) Caucasus', -240.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Caucasus Standard Time', 'Caucasus Standard Time', 'Caucasus Standard Time', 'Caucasus Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (42, '(GMT+03:00) Arab', -180.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Arab Standard Time', 'Arab Standard Time', 'Arab Standard Time', 'Arab Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (43, '(GMT+04:00) Arabian', -240.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Arabian Standard Time', 'Arabian Standard Time', 'Arabian Standard Time', 'Arabian Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (44, '(GMT+03:00) Arabic', -180.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Arabic Standard Time', 'Arabic Standard Time', 'Arabic Standard Time', 'Arabic Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (45, '(GMT+04:30) Afghanistan', -270.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Afghanistan Standard Time', 'Afghanistan Standard Time', 'Afghanistan Standard Time', 'Afghanistan Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (46, '(GMT+05:00) West Asia', -300.0, 0.0, 0.0, 0, NULL, NULL, 0, 'West Asia Standard Time', 'West Asia Standard Time', 'West Asia Standard Time', 'West Asia Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (47, '(GMT+05:00) Ekaterinburg', -300.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Ekaterinburg Standard Time', 'Ekaterinburg Standard Time', 'Ekaterinburg Standard Time', 'Ekaterinburg Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (48, '(GMT+05:30) India', -330.0, 0.0, 0.0, 0, NULL, NULL, -1, 'India Standard Time', 'India Standard Time', 'India Standard Time', 'India Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (49, '(GMT+05:45) Nepal', -345.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Nepal Standard Time', 'Nepal Standard Time', 'Nepal Standard Time', 'Nepal Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (50, '(GMT+05:30) Sri Lanka', -330.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Sri Lanka Standard Time', 'Sri Lanka Standard Time', 'Sri Lanka Standard Time', 'Sri Lanka Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (51, '(GMT+06:00) Central Asia', -360.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Central Asia Standard Time', 'Central Asia Standard Time', 'Central Asia Standard Time', 'Central Asia Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (52, '(GMT+07:00) N. Central Asia', -420.0, 0.0, 0.0, 0, NULL, NULL, -1, 'N. Central Asia Standard Time', 'N. Central Asia Standard Time', 'N. Central Asia Standard Time', 'N. Central Asia Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (53, '(GMT+06:30) Myanmar', -390.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Myanmar Standard Time', 'Myanmar Standard Time', 'Myanmar Standard Time', 'Myanmar Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (54, '(GMT+07:00) SE Asia', -420.0, 0.0, 0.0, 0, NULL, NULL, -1, 'SE Asia Standard Time', 'SE Asia Standard Time', 'SE Asia Standard Time', 'SE Asia Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (55, '(GMT+07:00) North Asia', -420.0, 0.0, 0.0, 0, NULL, NULL, 0, 'North Asia Standard Time', 'North Asia Standard Time', 'North Asia Standard Time', 'North Asia Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (56, '(GMT+08:00) North Asia East', -480.0, 0.0, 0.0, 0, NULL, NULL, 0, 'North Asia East Standard Time', 'North Asia East Standard Time', 'North Asia East Standard Time', 'North Asia East Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (57, '(GMT+08:00) Taipei', -480.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Taipei Standard Time', 'Taipei Standard Time', 'Taipei Standard Time', 'Taipei Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (58, '(GMT+08:00) W. Australia', -480.0, 0.0, 0.0, 0, NULL, NULL, 0, 'W. Australia Standard Time', 'W. Australia Standard Time', 'W. Australia Standard Time', 'W. Australia Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (59, '(GMT+08:00) China', -480.0, 0.0, 0.0, 0, NULL, NULL, -1, 'China Standard Time', 'China Standard Time', 'China Standard Time', 'China Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (60, '(GMT+08:00) Singapore', -480.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Singapore Standard Time', 'Singapore Standard Time', 'Singapore Standard Time', 'Singapore Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (61, '(GMT+09:00) Tokyo', -540.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Tokyo Standard Time', 'Tokyo Standard Time', 'Tokyo Standard Time', 'Tokyo Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (62, '(GMT+09:00) Yakutsk', -540.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Yakutsk Standard Time', 'Yakutsk Standard Time', 'Yakutsk Standard Time', 'Yakutsk Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (63, '(GMT+09:00) Korea', -540.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Korea Standard Time', 'Korea Standard Time', 'Korea Standard Time', 'Korea Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (64, '(GMT+09:30) Cen. Australia', -570.0, 0.0, -60.0, -1, #2024-04-07 03:00:00#, #2024-10-06 02:00:00#, 0, 'Cen. Australia Standard Time', 'Cen. Australia Standard Time', 'Cen. Australia Standard Time', 'Cen. Australia Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (65, '(GMT+09:30) AUS Central', -570.0, 0.0, 0.0, 0, NULL, NULL, 0, 'AUS Central Standard Time', 'AUS Central Standard Time', 'AUS Central Standard Time', 'AUS Central Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (66, '(GMT+10:00) AUS Eastern', -600.0, 0.0, -60.0, -1, #2024-04-07 03:00:00#, #2024-10-06 02:00:00#, -1, 'AUS Eastern Standard Time', 'AUS Eastern Standard Time', 'AUS Eastern Standard Time', 'AUS Eastern Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (67, '(GMT+10:00) West Pacific', -600.0, 0.0, 0.0, 0, NULL, NULL, 0, 'West Pacific Standard Time', 'West Pacific Standard Time', 'West Pacific Standard Time', 'West Pacific Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (68, '(GMT+10:00) Vladivostok', -600.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Vladivostok Standard Time', 'Vladivostok Standard Time', 'Vladivostok Standard Time', 'Vladivostok Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (69, '(GMT+10:00) Tasmania', -600.0, 0.0, -60.0, -1, #2024-04-07 03:00:00#, #2024-10-06 02:00:00#, 0, 'Tasmania Standard Time', 'Tasmania Standard Time', 'Tasmania Standard Time', 'Tasmania Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (70, '(GMT+10:00) E. Australia', -600.0, 0.0, 0.0, 0, NULL, NULL, 0, 'E. Australia Standard Time', 'E. Australia Standard Time', 'E. Australia Standard Time', 'E. Australia Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (71, '(GMT+11:00) Central Pacific', -660.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Central Pacific Standard Time', 'Central Pacific Standard Time', 'Central Pacific Standard Time', 'Central Pacific Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (72, '(GMT+12:00) Fiji', -720.0, 0.0, 0.0, 0, NULL, NULL, 0, 'Fiji Standard Time', 'Fiji Standard Time', 'Fiji Standard Time', 'Fiji Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (73, '(GMT+12:00) New Zealand', -720.0, 0.0, -60.0, -1, #2024-04-07 03:00:00#, #2024-09-29 02:00:00#, -1, 'New Zealand Standard Time', 'New Zealand Standard Time', 'New Zealand Standard Time', 'New Zealand Standard Time');
INSERT INTO [TimeZoneInfo] VALUES (74, '(GMT+13:00) Tonga', -780.0, 0.0, 0.0, 0, NULL, NULL, -1, 'Tonga Standard Time', 'Tonga Standard Time', 'Tonga Standard Time', 'Tonga Standard Time');
