-- The symbols database that the program keeps (Symbols.otd, opened by the start as
-- PelviLix.goGlobals.gdbSymbols) in its plainest working form, as Jet SQL: the tables of 098's
-- CSymbol (GetSymTable), keyed by the symbol, with the fields that it reads; no rows (the symbol
-- command adds them through CSymbol). A row of Futures is a future (FutureSubType, a
-- CallaRo.enuSymbolType: 6) unless it says forex (11). Written for this project.
CREATE TABLE [Stocks] ([Symbol] TEXT(30) NOT NULL, [Name] TEXT(100), [Country] TEXT(5), [ExchangeName] TEXT(20),
  [Exchange] TEXT(20), [ExchangeAll] TEXT(50), [Commodity] TEXT(20), PRIMARY KEY ([Symbol]));
CREATE TABLE [Futures] ([Symbol] TEXT(30) NOT NULL, [Name] TEXT(100), [Country] TEXT(5), [ExchangeName] TEXT(20),
  [Exchange] TEXT(20), [ExchangeAll] TEXT(50), [BrokerRoute] TEXT(20), [Commodity] TEXT(20), [FutureSubType] SHORT DEFAULT 6,
  [PFactor] DOUBLE, [Margin] DOUBLE, [Typical] SINGLE, [TickSize] DOUBLE, [Expires] DATETIME,
  [Pip] DOUBLE, [LotSize] DOUBLE, [Spread] DOUBLE, [Leverage] DOUBLE, [Close] SINGLE, PRIMARY KEY ([Symbol]));
CREATE TABLE [Commodities] ([Symbol] TEXT(30) NOT NULL, [Name] TEXT(100), [Country] TEXT(5), [ExchangeName] TEXT(20),
  [Exchange] TEXT(20), [BrokerRoute] TEXT(20), [Commodity] TEXT(20), PRIMARY KEY ([Symbol]));
CREATE TABLE [AllSpreads] ([Symbol] TEXT(30) NOT NULL, [Name] TEXT(100), [Country] TEXT(5), [ExchangeName] TEXT(20),
  [Exchange] TEXT(20), [SymbolType] LONG, PRIMARY KEY ([Symbol]));
CREATE TABLE [Options] ([Symbol] TEXT(30) NOT NULL, [Name] TEXT(100), [Country] TEXT(5), [ExchangeName] TEXT(20),
  [Exchange] TEXT(20), PRIMARY KEY ([Symbol]));
CREATE TABLE [Indexes] ([Symbol] TEXT(30) NOT NULL, [Name] TEXT(100), [Country] TEXT(5), [ExchangeName] TEXT(20),
  [Exchange] TEXT(20), PRIMARY KEY ([Symbol]));
CREATE TABLE [Funds] ([Symbol] TEXT(30) NOT NULL, [Name] TEXT(100), [Country] TEXT(5), [ExchangeName] TEXT(20),
  [Exchange] TEXT(20), PRIMARY KEY ([Symbol]));
CREATE TABLE [Industries] ([Symbol] TEXT(30) NOT NULL, [Name] TEXT(100), [Country] TEXT(5), [ExchangeName] TEXT(20),
  [Exchange] TEXT(20), PRIMARY KEY ([Symbol]));
CREATE TABLE [CustomGroups] ([Symbol] TEXT(30) NOT NULL, [Name] TEXT(100), [Country] TEXT(5), [ExchangeName] TEXT(20),
  [Exchange] TEXT(20), PRIMARY KEY ([Symbol]));
