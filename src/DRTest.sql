-- The table and the stored procedures that DRTest calls. Run it in the database that the
-- connection string opens.
CREATE TABLE dbo.transactions (
    TranID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TranDate datetime NOT NULL,
    Data varchar(max) NOT NULL,
    LastUpdate datetime NULL
);
GO
CREATE PROCEDURE dbo.transaction_insert
    @DataLength int,
    @UpdateNum bit,
    @ID int OUTPUT,
    @DateTime datetime OUTPUT,
    @Server varchar(100) OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    SET @DateTime = GETDATE();
    INSERT INTO dbo.transactions (TranDate, Data)
        VALUES (@DateTime, REPLICATE(CAST('x' AS varchar(max)), @DataLength));
    SET @ID = SCOPE_IDENTITY();
    IF @UpdateNum = 1
        UPDATE dbo.transactions SET LastUpdate = GETDATE();
    SET @Server = @@SERVERNAME;
END
GO
CREATE PROCEDURE dbo.transactions_read
AS
BEGIN
    SET NOCOUNT ON;
    SELECT TOP 1 TranID, @@SERVERNAME AS ServerName FROM dbo.transactions ORDER BY TranID DESC;
END
GO
