-- The brokerage database of 081_QuariRex (Brokerage.otd, UserAppPath\Brokerage\Brokerage.otd), in
-- its plainest working form: the tables that its storage classes read and write, empty, as Jet SQL.
-- Written for this project; the columns and keys are those the classes name and 079's database
-- updates leave. Each row belongs to one broker (Brokerage); accounts, orders and position managers
-- are kept whole as binary blobs (their ToBinary form).
CREATE TABLE [Accounts] ([Brokerage] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL, [AccountData] IMAGE,
  PRIMARY KEY ([Brokerage], [AccountName]));

-- COrderDatabase
CREATE TABLE [OpenOrders] ([Brokerage] TEXT(255) NOT NULL, [OrderNumber] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL,
  [OrderData] IMAGE, PRIMARY KEY ([Brokerage], [OrderNumber], [AccountName]));
CREATE TABLE [HistoricalOrders] ([Brokerage] TEXT(255) NOT NULL, [OrderNumber] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL,
  [OrderData] IMAGE, PRIMARY KEY ([Brokerage], [OrderNumber], [AccountName]));

-- CPositionDatabase (one row a position manager)
CREATE TABLE [OpenPositions] ([Brokerage] TEXT(255) NOT NULL, [ID] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL,
  [PositionData] IMAGE, PRIMARY KEY ([Brokerage], [ID], [AccountName]));
CREATE TABLE [HistoricalPositions] ([Brokerage] TEXT(255) NOT NULL, [ID] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL,
  [PositionData] IMAGE, PRIMARY KEY ([Brokerage], [ID], [AccountName]));

-- CConfirmationData, and the counter of its order numbers (one row)
CREATE TABLE [OpenConfirmations] ([Brokerage] TEXT(255) NOT NULL, [OrderNumber] TEXT(255) NOT NULL, [Symbol] TEXT(255) NOT NULL,
  [Country] TEXT(255) NOT NULL, [Exchange] TEXT(255) NOT NULL, [SymbolType] INT NOT NULL, [Date] DATE NOT NULL, [OrderData] IMAGE,
  [Periodicity] INT NOT NULL, [Compression] INT NOT NULL, [AccountName] TEXT(255) NOT NULL,
  PRIMARY KEY ([Brokerage], [OrderNumber], [Symbol], [Country], [Exchange], [SymbolType], [Date], [AccountName]));
CREATE TABLE [HistoricalConfirmations] ([Brokerage] TEXT(255) NOT NULL, [OrderNumber] TEXT(255) NOT NULL, [Symbol] TEXT(255) NOT NULL,
  [Country] TEXT(255) NOT NULL, [Exchange] TEXT(255) NOT NULL, [SymbolType] INT NOT NULL, [Date] DATE NOT NULL, [OrderData] IMAGE,
  [Periodicity] INT NOT NULL, [Compression] INT NOT NULL, [AccountName] TEXT(255) NOT NULL,
  PRIMARY KEY ([Brokerage], [OrderNumber], [Symbol], [Country], [Exchange], [SymbolType], [Date], [AccountName]));
CREATE TABLE [LastNums] ([OrderNumber] LONG NOT NULL);
INSERT INTO [LastNums] VALUES (1);

-- CNotificationData
CREATE TABLE [OpenNotifications] ([Brokerage] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL, [Symbol] TEXT(255) NOT NULL,
  [Country] TEXT(255) NOT NULL, [Exchange] TEXT(255) NOT NULL, [SymbolType] INT NOT NULL, [Periodicity] INT NOT NULL,
  [Compression] INT NOT NULL, [Date] DATE NOT NULL, [ProfitStopLevel] DOUBLE NOT NULL, [LossStopLevel] DOUBLE NOT NULL,
  [Acknowledged] BIT NOT NULL,
  PRIMARY KEY ([Brokerage], [AccountName], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [Date]));
CREATE TABLE [HistoricalNotifications] ([Brokerage] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL, [Symbol] TEXT(255) NOT NULL,
  [Country] TEXT(255) NOT NULL, [Exchange] TEXT(255) NOT NULL, [SymbolType] INT NOT NULL, [Periodicity] INT NOT NULL,
  [Compression] INT NOT NULL, [Date] DATE NOT NULL, [ProfitStopLevel] DOUBLE NOT NULL, [LossStopLevel] DOUBLE NOT NULL,
  [Acknowledged] BIT NOT NULL,
  PRIMARY KEY ([Brokerage], [AccountName], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [Date]));

-- 079's CBrokerSettings: the broker accounts of the broker settings, with the columns that 079's
-- database updates add to the table it makes (timeout; host, port and client ID; maximum leverage;
-- forex spot code and contributor; primary exchange and default currency)
CREATE TABLE [Brokers] ([Name] TEXT(255) NOT NULL, [Broker] TEXT(255) NOT NULL, [UserID] TEXT(255) NOT NULL,
  [Password] TEXT(255) NOT NULL, [Default] BIT NOT NULL, [Timeout] SHORT, [Host] TEXT(255), [Port] SHORT, [ClientID] SHORT,
  [MaxLeverage] SINGLE, [ForexSpotCode] TEXT(255), [ForexContributor] TEXT(255), [PrimaryExchange] TEXT(255),
  [DefaultCurrency] TEXT(255), PRIMARY KEY ([Name]));
