-- The tables that ShelfCheck reads and updates, with their columns in the order it reads them.
-- Flags are 0/1, dates are text as 'yyyy-MM-dd HH:mm:ss'.
CREATE TABLE PartsInfo (PCode TEXT, PName TEXT, PKind INTEGER, PStock INTEGER, PUnitCode TEXT,
    GradeCount INTEGER, ConsumeLimitFlag INTEGER, UppuerLimitFlag INTEGER, LowerLimitFlag INTEGER,
    UppuerLimitCount INTEGER, LowerLimitCount INTEGER, Comment TEXT);
CREATE TABLE StockInfo (PCode TEXT, Grade INTEGER, LotNo INTEGER, LotDate TEXT, StockCount INTEGER,
    ConsumeLimitFlag INTEGER, ConsumeLimit TEXT, UpperLimitFlag INTEGER, LowerLimitFlag INTEGER,
    UppuerLimitCount INTEGER, LowerLimitCount INTEGER);
CREATE TABLE StockSumTbl (PCode TEXT, Grade INTEGER, StockCount INTEGER);
