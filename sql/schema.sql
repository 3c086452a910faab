-- The tables that the dialogs read and write, for SQL Server, in their plainest form: every column int, 0 by default.
CREATE TABLE SF000 (
    ID int NOT NULL PRIMARY KEY,
    現在処理会社コード int NOT NULL DEFAULT 0,
    区分2 int NOT NULL DEFAULT 0);

CREATE TABLE SF001 (
    会社コード int NOT NULL PRIMARY KEY,
    現在処理月 int NOT NULL DEFAULT 0,
    現在給与処理月数 int NOT NULL DEFAULT 0,
    現在賞与処理月数 int NOT NULL DEFAULT 0);

CREATE TABLE SF010 (
    会社コード int NOT NULL,
    処理月数 int NOT NULL,
    作業日報期間開始 int NOT NULL DEFAULT 0,
    作業日報期間終了 int NOT NULL DEFAULT 0,
    賞与税計算用前回給与月数 int NOT NULL DEFAULT 0,
    給与配賦対象月数 int NOT NULL DEFAULT 0,
    給与賃金台帳累積回数 int NOT NULL DEFAULT 0,
    月基準日数 int NOT NULL DEFAULT 0,
    作業日報締日 int NOT NULL DEFAULT 0,
    労務自動仕訳日付 int NOT NULL DEFAULT 0,
    PRIMARY KEY (会社コード, 処理月数));

-- SF001 holds 年月n and 支給年月日n for each processing month, and 年度n and 空きn for the year rows 20, 40 and 60.
DECLARE @n int = 0;
DECLARE @sql nvarchar(max);
WHILE @n <= 60
BEGIN
    IF @n IN (20, 40, 60)
        SET @sql = N'ALTER TABLE SF001 ADD 年度' + CAST(@n AS nvarchar(2)) + N' int NOT NULL DEFAULT 0, 空き' + CAST(@n AS nvarchar(2)) + N' int NOT NULL DEFAULT 0';
    ELSE
        SET @sql = N'ALTER TABLE SF001 ADD 年月' + CAST(@n AS nvarchar(2)) + N' int NOT NULL DEFAULT 0, 支給年月日' + CAST(@n AS nvarchar(2)) + N' int NOT NULL DEFAULT 0';
    EXEC (@sql);
    SET @n = @n + 1;
END;

INSERT INTO SF000 (ID, 現在処理会社コード) VALUES (1, 1);
INSERT INTO SF001 (会社コード) VALUES (1);
