-- Stand-in for the host's database: only the tables and columns that the plug-in reads and writes.
CREATE TABLE IF NOT EXISTS AutoSMS (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  SMSDate DATETIME, SentTo VARCHAR(100), SentToType INT, SentBy VARCHAR(50), EventType INT,
  SMSMessage TEXT, PhoneNumber VARCHAR(20), DeliveredStatus INT, ResponseText TEXT);
CREATE TABLE IF NOT EXISTS Store (StoreCode INT PRIMARY KEY, StoreName VARCHAR(100));
-- Alternatecode is the membership number.
CREATE TABLE IF NOT EXISTS Customer (
  CustomerCode VARCHAR(40) PRIMARY KEY, CustomerName VARCHAR(100), CAMobile VARCHAR(20), Alternatecode VARCHAR(20));
-- The points ledger: one row per bill with a customer; Id orders the rows.
CREATE TABLE IF NOT EXISTS CustomerTrans (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  StoreCode INT NOT NULL, TerminalNumber INT NOT NULL, BillDate DATE NOT NULL, BillSeries VARCHAR(10) NOT NULL,
  BillNumber INT NOT NULL, CustomerCode VARCHAR(40) NOT NULL,
  PointsCollected DECIMAL(12,2) NOT NULL DEFAULT 0, RedeemPoints DECIMAL(12,2) NOT NULL DEFAULT 0,
  UNIQUE KEY (StoreCode, TerminalNumber, BillDate, BillSeries, BillNumber));
