-- The symbols database of 082_PrilaVik (Database\Stocks.otd, copied to OmniData\<country>\ on
-- first use), in its plainest working form: the tables that CClientDatabase reads and writes, as
-- Jet SQL, with no rows (the downloads add the symbols). Written for this project from the
-- columns the code names. Type: CallaRo.enuSymbolType; Status: A active, D deleted.
CREATE TABLE [Symbols] ([Symbol] TEXT(30) NOT NULL, [Country] TEXT(5), [Type] SHORT, [Exchange] TEXT(20),
  [Name] TEXT(100), [Status] TEXT(1), [StartDate] DATE, [EndDate] DATE, [Open] SINGLE, [High] SINGLE,
  [Low] SINGLE, [Close] SINGLE, [Volume] SINGLE, [PrevClose] SINGLE, [Classification] TEXT(10),
  [OmniDataClass] LONG, [FamilyID] LONG, [CategoryID] LONG, [InverseSymbol] TEXT(30), [B36M] SINGLE,
  [Optionable] TEXT(2), [ZGSector] LONG, [ZGGroup] LONG, [ZGSubGroup] LONG, [MGSECT] LONG, [MG_IG2] LONG,
  [MG_IG3] LONG, [ScanSortValue] DOUBLE, PRIMARY KEY ([Symbol]));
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
-- The Ini table (PelviLix.CIni's own layout) with the version row of the OmniScan tables below:
-- COmniScans.IsInstalled reads [OmniScan] Version (at least modCommDataFeed.OMNISCAN_VERSION_1)
CREATE TABLE [Ini] ([Section] TEXT(255) NOT NULL, [Item] TEXT(255) NOT NULL, [Type] INT NOT NULL, [Description] TEXT(255),
  [DataBoolean] BIT, [DataDate] DATETIME, [DataLong] LONG, [DataString] MEMO, [DataSingle] SINGLE, [DataDouble] DOUBLE,
  [DataCurrency] CURRENCY, [DataBlob] LONGBINARY, PRIMARY KEY ([Section], [Item]));
INSERT INTO [Ini] ([Section], [Item], [Type], [Description], [DataString]) VALUES ('Default', 'Version', 4, 'Version for this INI table.', '2005 R1');
INSERT INTO [Ini] ([Section], [Item], [Type], [Description], [DataString]) VALUES ('OmniScan', 'Version', 4, '', '2019.5');
-- OmniScans: the tables that CSymbolListManager checks for at its start (its system lists database is
-- this one), with the columns that it, CSymbolList, CFundamentalScans and CCriteriaRuleLibrary read and
-- write; no lists, folders or rules (the user makes them). Folders' third column is the one its
-- PairTrader insert gives 0 by position.
CREATE TABLE [Version] ([Number] TEXT(20));
INSERT INTO [Version] ([Number]) VALUES ('2019.5');
CREATE TABLE [Folders] ([FolderID] LONG NOT NULL, [FolderName] TEXT(255), [ParentFolderID] LONG, [IsEditable] BIT, [IsViewable] BIT,
  [IsDeletable] BIT, [Description] TEXT(255), PRIMARY KEY ([FolderID]));
CREATE TABLE [Lists] ([ListID] LONG NOT NULL, [FolderID] LONG, [FolderLookupID] LONG, [ParentListID] LONG, [ListName] TEXT(255),
  [Description] TEXT(255), [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [IsAnalyzed] BIT, [IsAlwaysAnalyzed] BIT,
  [IsQueryBased] BIT, [BasedOn] TEXT(1), [TotalCount] LONG, [Periodicity] LONG, [Compression] LONG, [LastEdited] DATE,
  [LastCalculated2] TEXT(30), [SQLText] MEMO, [Script] MEMO, [Template] MEMO, PRIMARY KEY ([ListID]));
-- The symbols that passed each scan list, and each list's sort values
CREATE TABLE [ScanSymbols] ([ScanId] LONG NOT NULL, [Symbol] TEXT(30) NOT NULL, [Country] TEXT(5), [SymbolType] SHORT);
CREATE TABLE [ScanSortValues] ([ListId] LONG NOT NULL, [Symbol] TEXT(30) NOT NULL, [Value] DOUBLE);
-- The criteria rules' library
CREATE TABLE [CriteriaLibrary] ([RuleName] TEXT(255) NOT NULL, [Script] MEMO, [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT,
  [TotalCount] LONG, [LastEdited] DATE, PRIMARY KEY ([RuleName]));
-- The fields that fundamental range rules test: columns of [Symbols] (or [SymbolStats]), here the three
-- that the data library itself fills or reads (the last bar's close and volume, the 36-month beta)
CREATE TABLE [FundamentalCriteria] ([ShortName] TEXT(30) NOT NULL, [FullName] TEXT(100), [Description] TEXT(255),
  [MinimumValue] DOUBLE, [MaximumValue] DOUBLE, [DisplayType] LONG, [NumDataPoints] LONG, [DataPointsValues] MEMO, PRIMARY KEY ([ShortName]));
INSERT INTO [FundamentalCriteria] VALUES ('Close', 'Last Close', 'The close of the last bar', 0, 0, 1, -1, '');
INSERT INTO [FundamentalCriteria] VALUES ('Volume', 'Last Volume', 'The volume of the last bar', 0, 0, 1, -1, '');
INSERT INTO [FundamentalCriteria] VALUES ('B36M', 'Beta (36 months)', 'The beta of the last 36 months', 0, 0, 1, -1, '');
CREATE TABLE [SymbolStats] ([Symbol] TEXT(30) NOT NULL, [GCorr] SINGLE, [GBeta] SINGLE, [GRelStr] SINGLE, PRIMARY KEY ([Symbol]));
-- Industry groups (GroupID: below 10 a sector, below 100 a group, below 1000 a subgroup), ETF categories and families
CREATE TABLE [IndustryGroups] ([GroupID] LONG NOT NULL, [GroupName] TEXT(100), PRIMARY KEY ([GroupID]));
CREATE TABLE [Category] ([Id] LONG NOT NULL, [Name] TEXT(100), PRIMARY KEY ([Id]));
CREATE TABLE [Family] ([Id] LONG NOT NULL, [Name] TEXT(100), PRIMARY KEY ([Id]));
-- The system lists that the scans need: list 1, all the analyzed symbols, which the manager needs at
-- its start (its SQL is made there from the analyzed lists), and list 3, all the stocks of this
-- database (Type 1, enuSymbolTypeStock), a starting population for a scan list; system lists as
-- SetDefaultSystemListProperties makes them, in the summary folder (SUMMARY_FOLDER_ID 2)
INSERT INTO [Folders] VALUES (2, 'Summary', 0, False, True, False, 'Summary');
INSERT INTO [Lists] ([ListID], [FolderID], [FolderLookupID], [ParentListID], [ListName], [Description], [IsEditable], [IsViewable],
  [IsDeletable], [IsAnalyzed], [IsAlwaysAnalyzed], [IsQueryBased], [BasedOn], [TotalCount], [Periodicity], [Compression], [SQLText])
  VALUES (1, 2, 0, 1, 'All Analyzed Symbols', 'All Analyzed Symbols', False, False, False, True, False, True, 'F', 0, 2, 1, '[ScanId]=1');
INSERT INTO [Lists] ([ListID], [FolderID], [FolderLookupID], [ParentListID], [ListName], [Description], [IsEditable], [IsViewable],
  [IsDeletable], [IsAnalyzed], [IsAlwaysAnalyzed], [IsQueryBased], [BasedOn], [TotalCount], [Periodicity], [Compression], [SQLText])
  VALUES (3, 2, 0, 3, 'All Stocks', 'All Stocks', False, False, False, True, False, True, 'F', 0, 2, 1, '[Type]=1');
