-- The plug-in's procedure: one row whose first column is the bill as XML, read by TalveVan.SendSMS.
-- A bill with no ledger row (a walk-in sale, or no such bill) gives an empty <BillInfo/>.
DELIMITER //
-- One XML attribute, its value escaped; a NULL value gives no attribute.
CREATE OR REPLACE FUNCTION fn_TSMS_XmlAttribute(AttributeName VARCHAR(30), AttributeValue TEXT) RETURNS TEXT DETERMINISTIC
  RETURN IF(AttributeValue IS NULL, '', CONCAT(' ', AttributeName, '="',
    REPLACE(REPLACE(REPLACE(REPLACE(AttributeValue, '&', '&amp;'), '<', '&lt;'), '>', '&gt;'), '"', '&quot;'), '"'))//

CREATE OR REPLACE PROCEDURE ssp_TSMS_GetCustomerDetails(StoreCode INT, TerminalNumber INT, BillDate DATE,
  BillSeries VARCHAR(10), BillNumber INT)
BEGIN
  SELECT IFNULL(MAX(CONCAT('<BillInfo><BillDetails',
      fn_TSMS_XmlAttribute('CustomerName', b.CustomerName),
      fn_TSMS_XmlAttribute('CAMobile', b.CAMobile),
      fn_TSMS_XmlAttribute('Alternatecode', b.Alternatecode),
      fn_TSMS_XmlAttribute('OpeningPoints', b.OpeningPoints),
      fn_TSMS_XmlAttribute('PointsCollected', b.PointsCollected),
      fn_TSMS_XmlAttribute('PointsAvailable', b.OpeningPoints + b.PointsCollected),
      fn_TSMS_XmlAttribute('RedeemPoints', b.RedeemPoints),
      fn_TSMS_XmlAttribute('ClosingPoints', b.OpeningPoints + b.PointsCollected - b.RedeemPoints),
      fn_TSMS_XmlAttribute('StoreName', b.StoreName), '/></BillInfo>')), '<BillInfo/>')
  FROM (SELECT c.CustomerName, c.CAMobile, c.Alternatecode, s.StoreName, t.PointsCollected, t.RedeemPoints,
          -- The customer's points before this bill: all that its earlier ledger rows collected less redeemed.
          (SELECT IFNULL(SUM(e.PointsCollected - e.RedeemPoints), 0.00) FROM CustomerTrans e
            WHERE e.CustomerCode = t.CustomerCode AND e.Id < t.Id) AS OpeningPoints
        FROM CustomerTrans t
        LEFT JOIN Customer c ON c.CustomerCode = t.CustomerCode
        LEFT JOIN Store s ON s.StoreCode = t.StoreCode
        WHERE t.StoreCode = StoreCode AND t.TerminalNumber = TerminalNumber AND t.BillDate = BillDate
          AND t.BillSeries = BillSeries AND t.BillNumber = BillNumber) b;
END//
DELIMITER ;
