-- Rows to try the example with: bills 1 and 3 are one customer's, so bill 3 opens with points;
-- bill 2's customer has no mobile.
INSERT IGNORE INTO Store VALUES (1, 'Harbour Street');
INSERT IGNORE INTO Customer VALUES ('C1', 'Anna Lind', '0401234567', 'M1001'), ('C2', 'Olli Salo', NULL, 'M1002');
INSERT IGNORE INTO CustomerTrans (Id, StoreCode, TerminalNumber, BillDate, BillSeries, BillNumber, CustomerCode, PointsCollected, RedeemPoints)
VALUES (1, 1, 1, '2026-12-01', 'A', 1, 'C1', 20, 0), (2, 1, 1, '2026-12-01', 'A', 2, 'C2', 8, 0),
  (3, 1, 1, '2026-12-02', 'A', 3, 'C1', 15, 10);
