-- The pattern engine's classifications database (UserAppPath\Database\Assistants.otd), in Jet SQL:
-- per built-in pattern and pattern key, the hits and average profit its classification found,
-- from which CPatternManager rates a result's strength. It ships empty (no classification is to
-- be had), so the results keep the strength their pattern gives them.
CREATE TABLE [Classifications] (
    [PatternName] TEXT(255) NOT NULL,
    [PatternKey] TEXT(255) NOT NULL,
    [Hits] INT NOT NULL,
    [AvgProfit] FLOAT NOT NULL,
    CONSTRAINT [PrimaryKey] PRIMARY KEY ([PatternName], [PatternKey])
);
