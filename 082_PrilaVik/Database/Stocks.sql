-- The symbols database of 082_PrilaVik (Database\Stocks.otd, copied to OmniData\<country>\ on
-- first use), in its plainest working form: the tables that CClientDatabase reads and writes, as
-- Jet SQL, with no rows (the downloads add the symbols). Written for this project from the
-- columns the code names. Type: CallaRo.enuSymbolType; Status: A active, D deleted.
CREATE TABLE [Symbols] ([Symbol] TEXT(30) NOT NULL, [Country] TEXT(5), [Type] SHORT, [Exchange] TEXT(20),
  [Name] TEXT(100), [Status] TEXT(1), [StartDate] DATE, [EndDate] DATE, [Open] SINGLE, [High] SINGLE,
  [Low] SINGLE, [Close] SINGLE, [Volume] SINGLE, [PrevClose] SINGLE, [Classification] TEXT(10),
  [OmniDataClass] LONG, [FamilyID] LONG, [CategoryID] LONG, [InverseSymbol] TEXT(30), [B36M] SINGLE,
  [Optionable] TEXT(2), [ZGSector] LONG, [ZGGroup] LONG, [ZGSubGroup] LONG, [MGSECT] LONG, [MG_IG2] LONG,
  [MG_IG3] LONG, PRIMARY KEY ([Symbol]));
-- The files the client asks the distribution server for at the next update
CREATE TABLE [FileRequests] ([DateRecorded] DATE NOT NULL, [FileName] TEXT(255) NOT NULL, [FileType] LONG NOT NULL, [Reason] TEXT(255));
-- The symbols whose cached data was found corrupted (enuCorruptedData)
CREATE TABLE [SymbolCorrupted] ([DateRecorded] DATE NOT NULL, [Symbol] TEXT(30) NOT NULL, [Country] TEXT(5),
  [Exchange] TEXT(20), [Type] SHORT, [Corrupted] LONG, [Description] TEXT(255));
-- The symbols of a partial batch download
CREATE TABLE [DownloadedSymbols] ([Symbol] TEXT(30) NOT NULL, [FirstDownload] DATE, [LastDownload] DATE, PRIMARY KEY ([Symbol]));
-- Fundamentals history and rankings, one column a field
CREATE TABLE [FundamentalsHistory] ([Symbol] TEXT(30) NOT NULL, [Date] DATE NOT NULL, PRIMARY KEY ([Symbol], [Date]));
CREATE TABLE [ZacksRanking] ([Symbol] TEXT(30) NOT NULL, [Date] DATE NOT NULL, [ZacksRank] SINGLE, [IndustryRank] SINGLE, PRIMARY KEY ([Symbol], [Date]));
