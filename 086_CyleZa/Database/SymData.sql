-- The symbol database of 086_CyleZa's CLSDalriza in its plainest working form, empty, of the
-- current version: the table of a symbol's bars per periodicity (each row one symbol's bars as one
-- DataBlock blob) and the schema version, as Jet SQL. Written for this project.
-- SymDataNew.otd is made from it: CLSDalriza copies that file in place of a missing database.
CREATE TABLE [SymbolData] ([Symbol] TEXT(50) NOT NULL, [Country] TEXT(10) NOT NULL, [Exchange] TEXT(50) NOT NULL,
  [SymbolType] LONG NOT NULL, [Periodicity] LONG NOT NULL, [Compression] INTEGER NOT NULL,
  [StartDate] DATETIME, [EndDate] DATETIME, [DataBlock] LONGBINARY, [TimeZone] LONG DEFAULT 0,
  [LastUpdated] DATETIME, [StartDateRequested] DATETIME,
  PRIMARY KEY ([Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression]));

CREATE TABLE [Version] ([Number] TEXT(20) NOT NULL);
INSERT INTO [Version] VALUES ('2014.9.12');
