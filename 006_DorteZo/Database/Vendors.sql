-- The vendors database of 006_DorteZo (Vendors.otd), in its plainest working form: the tables
-- CVendorDB reads and the rows a translation needs, as Jet SQL. Written for this project. The
-- vendors, formats and symbols are examples. Symbol types: 1 equity, 3 index, 6 future,
-- 10 option, 11 forex (CallaRo.enuSymbolType).
CREATE TABLE [VendorsList] ([VendorID] LONG NOT NULL, [VendorName] TEXT(50) NOT NULL, PRIMARY KEY ([VendorID]));
INSERT INTO [VendorsList] VALUES (1, 'DTN');
INSERT INTO [VendorsList] VALUES (4, 'IQFeed');
INSERT INTO [VendorsList] VALUES (11, 'PrilaVik');
INSERT INTO [VendorsList] VALUES (15, 'Xenith');

-- One row a vendor (Index = VendorID). Futures: comma-separated tokens [B] base, [M] month letter,
-- [MN] month number, [Y1] [Y2] [Y4] year digits, [x] the text x. Continuous futures: text around
-- %B%. Forex: %B currencies, %S separator, %C contributor, %F rate code. Share classes: %B base,
-- %C class. Options: a .NET format of the root {0}, expiration {1}, month code {4}, C/P {5},
-- strike {6} (empty: OSI, or Xenith's own for vendor 15).
CREATE TABLE [VendorFormat] ([Index] LONG NOT NULL, [FutureFormat] TEXT(50), [ContFormat] TEXT(50),
  [ForexFormat] TEXT(50), [CurrencySeparator] TEXT(5), [ContributorSeparator] TEXT(5), [SpotIndicator] TEXT(10),
  [DefaultContributor] TEXT(20), [DefaultRefCurrency] TEXT(3), [ClassFormat] TEXT(20), [OptionFormat] TEXT(100),
  PRIMARY KEY ([Index]));
INSERT INTO [VendorFormat] VALUES (1, '[@],[B],[M],[Y2]', '@%B%#', '%B%S%C', '', '.', '', 'FXCM', 'USD', '%B/%C', '');
INSERT INTO [VendorFormat] VALUES (4, '[B],[MN],[Y4]', '%B%-C', '%C%B%F', '', '', '', 'B', 'USD', '%B.%C', '{0} {1:yyMMdd}{5}{6:0.00}');
INSERT INTO [VendorFormat] VALUES (15, '[B],[M],[Y1]', '%B%c1', '%B=%C', '', '', '', '', 'USD', '%B%c', '');

-- An internal base symbol and the vendor's, by vendor and symbol type.
CREATE TABLE [SymbolTranslation] ([GalvevanSymbol] TEXT(50) NOT NULL, [VendorIndex] LONG NOT NULL,
  [SymbolType] LONG NOT NULL, [VendorSymbol] TEXT(50) NOT NULL,
  PRIMARY KEY ([GalvevanSymbol], [VendorIndex], [SymbolType], [VendorSymbol]));
INSERT INTO [SymbolTranslation] VALUES ('ES', 1, 6, 'ES');
INSERT INTO [SymbolTranslation] VALUES ('SP', 4, 6, 'SPX');
INSERT INTO [SymbolTranslation] VALUES ('EURJPY', 15, 11, 'EURJPY');

-- Index symbols: one column a vendor, named as in VendorsList.
CREATE TABLE [Indexes] ([OTSymbol] TEXT(20) NOT NULL, [DTN] TEXT(20), [IQFeed] TEXT(20), [Xenith] TEXT(20), [PrilaVik] TEXT(20), PRIMARY KEY ([OTSymbol]));
INSERT INTO [Indexes] VALUES ('$SPX', 'SPX.XO', 'SPX.XO', '.SPX', NULL);
INSERT INTO [Indexes] VALUES ('$DJI', 'DJI.X', '', '.DJI', NULL);

-- Prefix, suffix or replacement (old|new) of a country's symbols, by vendor, exchange (* any) and type.
CREATE TABLE [CountrySpecificSymbols] ([VendorID] LONG NOT NULL, [CountryCode] TEXT(2) NOT NULL, [Exchange] TEXT(20) NOT NULL,
  [SymbolType] LONG NOT NULL, [Prefix] TEXT(10), [Suffix] TEXT(10), [Replacement] TEXT(20),
  PRIMARY KEY ([VendorID], [CountryCode], [Exchange], [SymbolType]));
INSERT INTO [CountrySpecificSymbols] VALUES (15, 'GB', '*', 1, '', '.L', '');
INSERT INTO [CountrySpecificSymbols] VALUES (15, 'CA', 'TSX', 1, '', '.TO', '');
INSERT INTO [CountrySpecificSymbols] VALUES (1, 'CA', 'TSX', 1, '', '.CA', '/|.');

CREATE TABLE [ForexContributors] ([Code] TEXT(20) NOT NULL, [Description] TEXT(100), PRIMARY KEY ([Code]));
INSERT INTO [ForexContributors] VALUES ('FXCM', 'FXCM');
INSERT INTO [ForexContributors] VALUES ('B', 'Barclays');

CREATE TABLE [ForexSpotForwardCodes] ([Code] TEXT(10) NOT NULL, [Description] TEXT(100), PRIMARY KEY ([Code]));
INSERT INTO [ForexSpotForwardCodes] VALUES ('SP', 'Spot');
INSERT INTO [ForexSpotForwardCodes] VALUES ('1M', 'One month forward');
