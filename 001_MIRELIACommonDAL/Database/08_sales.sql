-- MIRELIA database, sales area: sales orders (machine, ancillary equipment and spare part orders)
-- and their lines, with the procedures of the order screens, the spare part and ancillary
-- equipment lists, the order's states (confirm, re-open, cancel, quotation, requisition) and its
-- totals. Order statuses (Enums.OrderStatus): 1 Request, 2 Quote, 3 Confirmed, 4 Installed,
-- 5 Cancelled, 6 Open.

-- Tables --------------------------------------------------------------------------------------

CREATE TABLE SalesOrder (
  SalesOrderID                INT           NOT NULL AUTO_INCREMENT PRIMARY KEY,
  OrderNo                     VARCHAR(50)   NULL,
  ClientID                    INT           NULL REFERENCES Client (ClientID),
  OrderTypeID                 INT           NULL REFERENCES OrderType (OrderTypeID),
  OrderStatusID               INT           NOT NULL DEFAULT 6,
  OrderDateTime               DATETIME      NULL,
  CustomerOrderNo             VARCHAR(50)   NULL,
  LegacyOrderNumber           VARCHAR(50)   NULL,
  RequestedByContactID        INT           NULL,
  SaleByUID                   INT           NULL REFERENCES DBUser (DBUserID),
  IsServiceExchange           BOOLEAN       NOT NULL DEFAULT FALSE,
  ScheduledDeliveryDate       DATE          NULL,
  ActualDeliveryDate          DATE          NULL,
  ScheduledExchangeReturnDate DATE          NULL,
  ActualExchangeReturnDate    DATE          NULL,
  InvoicingInstructions       TEXT          NULL,
  SpecialInstructions         TEXT          NULL,
  DeliveryTotal               DECIMAL(19,4) NULL,
  DiscountPercent             DECIMAL(9,2)  NULL,
  -- Totals, kept by usp_ProcessSalesOrder_CalcTotals.
  GoodsTotal                  DECIMAL(19,4) NULL,
  SupplierPriceTotal          DECIMAL(19,4) NULL,
  OrderTotal                  DECIMAL(19,4) NULL,
  ProfitTotal                 DECIMAL(19,4) NULL,
  -- Stamps of the order's state changes.
  QuotedByUID                 INT           NULL,
  QuotedDate                  DATE          NULL,
  RequisitionByUID            INT           NULL,
  RequisitionDate             DATE          NULL,
  ConfirmedByUID              INT           NULL,
  ConfirmedDateTime           DATETIME      NULL,
  CancelledByUID              INT           NULL,
  CancelledDateTime           DATETIME      NULL
);

CREATE TABLE SalesOrderLine (
  SalesOrderLineID  INT           NOT NULL AUTO_INCREMENT PRIMARY KEY,
  SalesOrderID      INT           NOT NULL REFERENCES SalesOrder (SalesOrderID),
  OrderTypeID       INT           NULL REFERENCES OrderType (OrderTypeID),
  PartID            INT           NULL REFERENCES Part (PartID),
  MachineID         INT           NULL REFERENCES Machine (MachineID),
  SupplierID        INT           NULL REFERENCES Supplier (SupplierID),
  DeliveryOptionID  INT           NULL REFERENCES DeliveryOption (DeliveryOptionID),
  Quantity          INT           NULL,
  SupplierUnitPrice DECIMAL(19,4) NULL,
  SupplierLinePrice DECIMAL(19,4) NULL,
  CustomerUnitPrice DECIMAL(19,4) NULL,
  CustomerLinePrice DECIMAL(19,4) NULL
);

-- Procedures ----------------------------------------------------------------------------------
DELIMITER $$

-- An order's number: the Config prefix and the order's ID, e.g. M00012.
CREATE FUNCTION fn_OrderNo(SalesOrderID INT) RETURNS VARCHAR(50) READS SQL DATA
RETURN CONCAT(IFNULL((SELECT c.OrderNumberPrefix FROM Config c ORDER BY c.ConfigID LIMIT 1), ''), LPAD(SalesOrderID, 5, '0'))$$

-- The colour an order shows in lists, by status (Enums.TrafficLight).
CREATE FUNCTION fn_OrderTrafficLightID(OrderStatusID INT) RETURNS INT DETERMINISTIC
RETURN CASE OrderStatusID WHEN 1 THEN 5 WHEN 2 THEN 2 WHEN 3 THEN 1 WHEN 4 THEN 4 WHEN 5 THEN 12 ELSE 6 END$$

-- One order with its client, requesting contact, salesman, flags and its machine (machine orders).
CREATE PROCEDURE usp_GetSalesOrder(IN SalesOrderID INT)
BEGIN
  SELECT s.SalesOrderID AS SALESORDERID, s.OrderNo AS ORDERNO, s.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME,
         s.OrderTypeID AS ORDERTYPEID, ot.OrderTypeName AS ORDERTYPENAME, s.OrderStatusID AS ORDERSTATUSID,
         os.OrderStatusName AS ORDERSTATUSNAME, s.OrderDateTime AS ORDERDATETIME, s.CustomerOrderNo AS CUSTOMERORDERNO,
         s.LegacyOrderNumber AS LEGACYORDERNUMBER, s.RequestedByContactID AS REQUESTEDBYCONTACTID,
         TRIM(CONCAT_WS(' ', ct.FirstName, ct.LastName)) AS CLIENTCONTACTNAME, ct.FirstName AS FIRSTNAME,
         ct.EmailAddress AS EMAILADDRESS, ct.FaxNo AS FAXNO, u.DisplayName AS SALEBYUSERDISPLAYNAME,
         s.IsServiceExchange AS ISSERVICEEXCHANGE, s.ScheduledDeliveryDate AS SCHEDULEDDELIVERYDATE,
         s.ActualDeliveryDate AS ACTUALDELIVERYDATE, s.ScheduledExchangeReturnDate AS SCHEDULEDEXCHANGERETURNDATE,
         s.ActualExchangeReturnDate AS ACTUALEXCHANGERETURNDATE, s.InvoicingInstructions AS INVOICINGINSTRUCTIONS,
         s.SpecialInstructions AS SPECIALINSTRUCTIONS, s.DeliveryTotal AS DELIVERYTOTAL, s.DiscountPercent AS DISCOUNTPERCENT,
         s.GoodsTotal AS GOODSTOTAL, s.SupplierPriceTotal AS SUPPLIERPRICETOTAL, s.OrderTotal AS ORDERTOTAL,
         s.ProfitTotal AS PROFITTOTAL, s.QuotedByUID AS QUOTEDBYUID, s.QuotedDate AS QUOTEDDATE,
         s.RequisitionByUID AS REQUISITIONBYUID, s.RequisitionDate AS REQUISITIONDATE, s.ConfirmedByUID AS CONFIRMEDBYUID,
         s.ConfirmedDateTime AS CONFIRMEDDATETIME, s.CancelledByUID AS CANCELLEDBYUID, s.CancelledDateTime AS CANCELLEDDATETIME,
         fn_Int((SELECT COUNT(*) FROM SalesOrderLine l WHERE l.SalesOrderID = s.SalesOrderID)) AS SALESORDERLINECOUNT,
         fn_Bit(EXISTS (SELECT 1 FROM SalesOrderLine l WHERE l.SalesOrderID = s.SalesOrderID)) AS HASSALESORDERLINE,
         fn_Bit(s.OrderTypeID = 2) AS ISANCILLARY, fn_Bit(s.OrderTypeID = 3) AS ISSPAREPART,
         fn_Bit(s.OrderStatusID = 3) AS ISCONFIRMED, fn_Bit(s.OrderStatusID IN (1, 2, 6)) AS ISNOTCONFIRMED,
         fn_OrderTrafficLightID(s.OrderStatusID) AS TRAFFICLIGHTID,
         CONCAT(IFNULL(s.OrderNo, ''), ' - ', IFNULL(c.ClientName, ''), ' (', IFNULL(ot.OrderTypeName, ''), ')') AS SALESORDERFULLNAME,
         m.MachineID AS MACHINEID, m.MachineModelID AS MACHINEMODELID, mm.MachineRangeID AS MACHINERANGEID,
         m.MachineControlSystemID AS MACHINECONTROLSYSTEMID, m.SaleTypeID AS SALETYPEID, m.SupplierID AS SUPPLIERID,
         m.DeliveryOptionID AS DELIVERYOPTIONID, m.DefaultEngineerUID AS DEFAULTENGINEERUID, m.SerialNo AS SERIALNO,
         m.SpecificationDetails AS SPECIFICATIONDETAILS, m.MazakPO AS MAZAKPO, m.MachineCustomerPrice AS MACHINECUSTOMERPRICE,
         m.MachineSupplierPrice AS MACHINESUPPLIERPRICE, m.MachineDiscountPercent AS MACHINEDISCOUNTPERCENT,
         m.InstallationPack AS INSTALLATIONPACK, m.InstallationPackSentDate AS INSTALLATIONPACKSENTDATE,
         m.InstallationDate AS INSTALLATIONDATE, m.WarrantyPeriod AS WARRANTYPERIOD, m.WarrantyStartDate AS WARRANTYSTARTDATE,
         m.WarrantyEndDate AS WARRANTYENDDATE
  FROM SalesOrder s
  LEFT JOIN Client c ON c.ClientID = s.ClientID
  LEFT JOIN OrderType ot ON ot.OrderTypeID = s.OrderTypeID
  LEFT JOIN OrderStatus os ON os.OrderStatusID = s.OrderStatusID
  LEFT JOIN Contact ct ON ct.ContactID = s.RequestedByContactID
  LEFT JOIN DBUser u ON u.DBUserID = s.SaleByUID
  LEFT JOIN Machine m ON m.MachineID = (SELECT MIN(m2.MachineID) FROM Machine m2 WHERE m2.SalesOrderID = s.SalesOrderID)
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  WHERE s.SalesOrderID = SalesOrderID;
END$$

-- Adds an order (Open, sold by the user saving it, numbered from its ID when no number is given)
-- or updates what the order screens edit. Totals and state stamps belong to the process procedures.
CREATE PROCEDURE usp_SaveSalesOrder(IN ActualDeliveryDate DATE, IN ActualExchangeReturnDate DATE, IN CustomerOrderNo VARCHAR(50),
  IN DeliveryTotal DECIMAL(19,4), IN InvoicingInstructions TEXT, IN IsServiceExchange BOOLEAN, IN OrderDateTime DATETIME,
  IN OrderNo VARCHAR(50), IN OrderTypeID INT, IN RequestedByContactID INT, INOUT SalesOrderID INT, IN ScheduledDeliveryDate DATE,
  IN ScheduledExchangeReturnDate DATE, IN SpecialInstructions TEXT, IN ClientID INT, IN CancelledByUID INT,
  IN CancelledDateTime DATETIME, IN ConfirmedByUID INT, IN ConfirmedDateTime DATETIME, IN DiscountPercent DECIMAL(9,2),
  IN GoodsTotal DECIMAL(19,4), IN LegacyOrderNumber VARCHAR(50), IN OrderTotal DECIMAL(19,4), IN ProfitTotal DECIMAL(19,4),
  IN QuotedByUID INT, IN QuotedDate DATE, IN RequisitionByUID INT, IN RequisitionDate DATE, IN SupplierPriceTotal DECIMAL(19,4))
BEGIN
  IF ClientID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select a Client.';
  END IF;
  IF OrderTypeID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select an Order Type.';
  END IF;
  IF SalesOrderID IS NULL THEN
    INSERT INTO SalesOrder (OrderNo, ClientID, OrderTypeID, OrderStatusID, OrderDateTime, CustomerOrderNo, LegacyOrderNumber,
      RequestedByContactID, SaleByUID, IsServiceExchange, ScheduledDeliveryDate, ActualDeliveryDate, ScheduledExchangeReturnDate,
      ActualExchangeReturnDate, InvoicingInstructions, SpecialInstructions, DeliveryTotal, DiscountPercent)
    VALUES (NULLIF(TRIM(OrderNo), ''), ClientID, OrderTypeID, 6, IFNULL(OrderDateTime, NOW()), NULLIF(TRIM(CustomerOrderNo), ''),
      LegacyOrderNumber, RequestedByContactID, fn_SessionDBUserID(), IFNULL(IsServiceExchange, FALSE), ScheduledDeliveryDate,
      ActualDeliveryDate, ScheduledExchangeReturnDate, ActualExchangeReturnDate, InvoicingInstructions, SpecialInstructions,
      DeliveryTotal, DiscountPercent);
    SET SalesOrderID = LAST_INSERT_ID();
  ELSE
    IF OrderDateTime IS NULL THEN
      SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter an Order Date.';
    END IF;
    UPDATE SalesOrder s
    SET s.OrderNo = NULLIF(TRIM(OrderNo), ''), s.ClientID = ClientID, s.OrderTypeID = OrderTypeID, s.OrderDateTime = OrderDateTime,
        s.CustomerOrderNo = NULLIF(TRIM(CustomerOrderNo), ''), s.RequestedByContactID = RequestedByContactID,
        s.IsServiceExchange = IFNULL(IsServiceExchange, FALSE), s.ScheduledDeliveryDate = ScheduledDeliveryDate,
        s.ActualDeliveryDate = ActualDeliveryDate, s.ScheduledExchangeReturnDate = ScheduledExchangeReturnDate,
        s.ActualExchangeReturnDate = ActualExchangeReturnDate, s.InvoicingInstructions = InvoicingInstructions,
        s.SpecialInstructions = SpecialInstructions, s.DeliveryTotal = DeliveryTotal, s.DiscountPercent = DiscountPercent
    WHERE s.SalesOrderID = SalesOrderID;
  END IF;
  UPDATE SalesOrder s SET s.OrderNo = fn_OrderNo(s.SalesOrderID) WHERE s.SalesOrderID = SalesOrderID AND s.OrderNo IS NULL;
END$$

-- The orders list. Filters: order date from/to; client; machine (the order's machine or a line's);
-- order status; order type; supplier (of the machine or of a line).
CREATE PROCEDURE usp_GetSalesOrder_List(IN FromDate DATE, IN ToDate DATE, IN ClientID INT, IN MachineID INT, IN OrderStatusID INT,
  IN OrderTypeID INT, IN SupplierID INT)
BEGIN
  SELECT s.SalesOrderID AS SALESORDERID, s.OrderNo AS ORDERNO, s.ClientID AS CLIENTID, c.ClientName AS CLIENTNAME,
         s.CustomerOrderNo AS CUSTOMERORDERNO, s.OrderDateTime AS ORDERDATETIME, s.OrderTypeID AS ORDERTYPEID,
         ot.OrderTypeName AS ORDERTYPENAME, s.OrderStatusID AS ORDERSTATUSID, os.OrderStatusName AS ORDERSTATUSNAME,
         s.OrderTotal AS ORDERTOTAL, IF(s.IsServiceExchange, 'Yes', 'No') AS ISSERVICEEXCHANGETEXT,
         fn_Bit(s.OrderTypeID = 1) AS ISMACHINE, fn_Bit(s.OrderTypeID = 2) AS ISANCILLARY, fn_Bit(s.OrderTypeID = 3) AS ISSPAREPART,
         m.MachineID AS MACHINEID, m.SerialNo AS SERIALNO, m.SupplierID AS SUPPLIERID,
         fn_OrderTrafficLightID(s.OrderStatusID) AS TRAFFICLIGHTID
  FROM SalesOrder s
  LEFT JOIN Client c ON c.ClientID = s.ClientID
  LEFT JOIN OrderType ot ON ot.OrderTypeID = s.OrderTypeID
  LEFT JOIN OrderStatus os ON os.OrderStatusID = s.OrderStatusID
  LEFT JOIN Machine m ON m.MachineID = (SELECT MIN(m2.MachineID) FROM Machine m2 WHERE m2.SalesOrderID = s.SalesOrderID)
  WHERE (FromDate IS NULL OR s.OrderDateTime >= FromDate)
    AND (ToDate IS NULL OR s.OrderDateTime < DATE_ADD(ToDate, INTERVAL 1 DAY))
    AND (ClientID IS NULL OR s.ClientID = ClientID)
    AND (OrderStatusID IS NULL OR s.OrderStatusID = OrderStatusID)
    AND (OrderTypeID IS NULL OR s.OrderTypeID = OrderTypeID)
    AND (MachineID IS NULL OR m.MachineID = MachineID
         OR EXISTS (SELECT 1 FROM SalesOrderLine l WHERE l.SalesOrderID = s.SalesOrderID AND l.MachineID = MachineID))
    AND (SupplierID IS NULL OR m.SupplierID = SupplierID
         OR EXISTS (SELECT 1 FROM SalesOrderLine l WHERE l.SalesOrderID = s.SalesOrderID AND l.SupplierID = SupplierID))
  ORDER BY s.OrderDateTime DESC, s.SalesOrderID DESC;
END$$

-- Recomputes an order's totals: each line's prices from its quantity and unit prices; goods =
-- the lines' customer prices plus the machine's customer price less its discount; supplier total =
-- the lines' supplier prices plus the machine's supplier price; order total = goods less the
-- order's discount plus delivery; profit = order total less delivery and supplier total.
CREATE PROCEDURE usp_ProcessSalesOrder_CalcTotals(IN SalesOrderID INT)
BEGIN
  DECLARE goods DECIMAL(19,4);
  DECLARE supplier DECIMAL(19,4);
  UPDATE SalesOrderLine l
  SET l.CustomerLinePrice = IFNULL(l.Quantity, 0) * IFNULL(l.CustomerUnitPrice, 0),
      l.SupplierLinePrice = IFNULL(l.Quantity, 0) * IFNULL(l.SupplierUnitPrice, 0)
  WHERE l.SalesOrderID = SalesOrderID;
  SET goods = IFNULL((SELECT SUM(l.CustomerLinePrice) FROM SalesOrderLine l WHERE l.SalesOrderID = SalesOrderID), 0)
            + IFNULL((SELECT SUM(IFNULL(m.MachineCustomerPrice, 0) * (100 - IFNULL(m.MachineDiscountPercent, 0)) / 100)
                      FROM Machine m WHERE m.SalesOrderID = SalesOrderID), 0);
  SET supplier = IFNULL((SELECT SUM(l.SupplierLinePrice) FROM SalesOrderLine l WHERE l.SalesOrderID = SalesOrderID), 0)
               + IFNULL((SELECT SUM(IFNULL(m.MachineSupplierPrice, 0)) FROM Machine m WHERE m.SalesOrderID = SalesOrderID), 0);
  UPDATE SalesOrder s
  SET s.GoodsTotal = goods, s.SupplierPriceTotal = supplier,
      s.OrderTotal = goods * (100 - IFNULL(s.DiscountPercent, 0)) / 100 + IFNULL(s.DeliveryTotal, 0),
      s.ProfitTotal = goods * (100 - IFNULL(s.DiscountPercent, 0)) / 100 - supplier
  WHERE s.SalesOrderID = SalesOrderID;
END$$

-- Confirms an open, requested or quoted order that has its machine (machine orders) or lines.
CREATE PROCEDURE usp_ProcessSalesOrder_Confirm(IN SalesOrderID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM SalesOrder s WHERE s.SalesOrderID = SalesOrderID AND s.OrderStatusID IN (1, 2, 6)) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Only an open or quoted order can be confirmed.';
  END IF;
  IF EXISTS (SELECT 1 FROM SalesOrder s WHERE s.SalesOrderID = SalesOrderID AND s.OrderTypeID = 1)
     AND NOT EXISTS (SELECT 1 FROM Machine m WHERE m.SalesOrderID = SalesOrderID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please save the order''s machine before confirming it.';
  END IF;
  IF EXISTS (SELECT 1 FROM SalesOrder s WHERE s.SalesOrderID = SalesOrderID AND s.OrderTypeID IN (2, 3))
     AND NOT EXISTS (SELECT 1 FROM SalesOrderLine l WHERE l.SalesOrderID = SalesOrderID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please add a line before confirming the order.';
  END IF;
  UPDATE SalesOrder s SET s.OrderStatusID = 3, s.ConfirmedByUID = fn_SessionDBUserID(), s.ConfirmedDateTime = NOW()
  WHERE s.SalesOrderID = SalesOrderID;
END$$

-- Un-confirms a confirmed order: back to Quote when it was quoted, else Open.
CREATE PROCEDURE usp_ProcessSalesOrder_ReOpen(IN SalesOrderID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM SalesOrder s WHERE s.SalesOrderID = SalesOrderID AND s.OrderStatusID = 3) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Only a confirmed order can be un-confirmed.';
  END IF;
  UPDATE SalesOrder s SET s.OrderStatusID = IF(s.QuotedDate IS NULL, 6, 2), s.ConfirmedByUID = NULL, s.ConfirmedDateTime = NULL
  WHERE s.SalesOrderID = SalesOrderID;
END$$

CREATE PROCEDURE usp_ProcessSalesOrder_Cancel(IN SalesOrderID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM SalesOrder s WHERE s.SalesOrderID = SalesOrderID AND s.OrderStatusID IN (1, 2, 6)) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*A confirmed, installed or cancelled order cannot be cancelled.';
  END IF;
  UPDATE SalesOrder s SET s.OrderStatusID = 5, s.CancelledByUID = fn_SessionDBUserID(), s.CancelledDateTime = NOW()
  WHERE s.SalesOrderID = SalesOrderID;
END$$

-- Stamps the quotation (date and user); an open or requested order becomes a quote.
CREATE PROCEDURE usp_ProcessSalesOrder_Quotation(INOUT SalesOrderID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM SalesOrder s WHERE s.SalesOrderID = SalesOrderID AND s.OrderStatusID IN (1, 2, 6)) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*A quotation can only be issued for an open order.';
  END IF;
  UPDATE SalesOrder s SET s.QuotedDate = CURDATE(), s.QuotedByUID = fn_SessionDBUserID(), s.OrderStatusID = 2
  WHERE s.SalesOrderID = SalesOrderID;
END$$

-- Stamps the requisition (date and user); an open order becomes a request.
CREATE PROCEDURE usp_ProcessSalesOrder_Requisition(INOUT SalesOrderID INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM SalesOrder s WHERE s.SalesOrderID = SalesOrderID AND s.OrderStatusID IN (1, 2, 6)) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*A requisition can only be issued for an open order.';
  END IF;
  UPDATE SalesOrder s SET s.RequisitionDate = CURDATE(), s.RequisitionByUID = fn_SessionDBUserID(),
         s.OrderStatusID = IF(s.OrderStatusID = 6, 1, s.OrderStatusID)
  WHERE s.SalesOrderID = SalesOrderID;
END$$

CREATE PROCEDURE usp_GetSalesOrderLine(IN SalesOrderLineID INT)
BEGIN
  SELECT l.SalesOrderLineID AS SALESORDERLINEID, l.SalesOrderID AS SALESORDERID, s.ClientID AS CLIENTID,
         l.OrderTypeID AS ORDERTYPEID, l.PartID AS PARTID, l.MachineID AS MACHINEID, m.MachineModelID AS MACHINEMODELID,
         l.SupplierID AS SUPPLIERID, l.DeliveryOptionID AS DELIVERYOPTIONID, l.Quantity AS QUANTITY,
         l.SupplierUnitPrice AS SUPPLIERUNITPRICE, l.SupplierLinePrice AS SUPPLIERLINEPRICE,
         l.CustomerUnitPrice AS CUSTOMERUNITPRICE, l.CustomerLinePrice AS CUSTOMERLINEPRICE,
         fn_Bit(s.OrderStatusID IN (3, 4)) AS ISCONFIRMEDORDER
  FROM SalesOrderLine l
  JOIN SalesOrder s ON s.SalesOrderID = l.SalesOrderID
  LEFT JOIN Machine m ON m.MachineID = l.MachineID
  WHERE l.SalesOrderLineID = SalesOrderLineID;
END$$

-- Adds or updates a line; its order type is the order's unless given.
CREATE PROCEDURE usp_SaveSalesOrderLine(IN CustomerLinePrice DECIMAL(19,4), IN CustomerUnitPrice DECIMAL(19,4), IN DeliveryOptionID INT,
  IN MachineID INT, IN OrderTypeID INT, IN PartID INT, IN Quantity INT, IN SalesOrderID INT, INOUT SalesOrderLineID INT,
  IN SupplierID INT, IN SupplierLinePrice DECIMAL(19,4), IN SupplierUnitPrice DECIMAL(19,4))
BEGIN
  IF SalesOrderID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*A line must belong to a sales order.';
  END IF;
  IF PartID IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please select a Part.';
  END IF;
  IF IFNULL(Quantity, 0) <= 0 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = '*Please enter a Quantity.';
  END IF;
  SET OrderTypeID = IFNULL(OrderTypeID, (SELECT s.OrderTypeID FROM SalesOrder s WHERE s.SalesOrderID = SalesOrderID));
  IF SalesOrderLineID IS NULL THEN
    INSERT INTO SalesOrderLine (SalesOrderID, OrderTypeID, PartID, MachineID, SupplierID, DeliveryOptionID, Quantity,
      SupplierUnitPrice, SupplierLinePrice, CustomerUnitPrice, CustomerLinePrice)
    VALUES (SalesOrderID, OrderTypeID, PartID, MachineID, SupplierID, DeliveryOptionID, Quantity,
      SupplierUnitPrice, SupplierLinePrice, CustomerUnitPrice, CustomerLinePrice);
    SET SalesOrderLineID = LAST_INSERT_ID();
  ELSE
    UPDATE SalesOrderLine l
    SET l.SalesOrderID = SalesOrderID, l.OrderTypeID = OrderTypeID, l.PartID = PartID, l.MachineID = MachineID,
        l.SupplierID = SupplierID, l.DeliveryOptionID = DeliveryOptionID, l.Quantity = Quantity,
        l.SupplierUnitPrice = SupplierUnitPrice, l.SupplierLinePrice = SupplierLinePrice,
        l.CustomerUnitPrice = CustomerUnitPrice, l.CustomerLinePrice = CustomerLinePrice
    WHERE l.SalesOrderLineID = SalesOrderLineID;
  END IF;
END$$

CREATE PROCEDURE usp_DeleteSalesOrderLine(IN SalesOrderLineID INT)
BEGIN
  DELETE FROM SalesOrderLine WHERE SalesOrderLine.SalesOrderLineID = SalesOrderLineID;
END$$

-- The lines tab of an order.
CREATE PROCEDURE usp_GetSalesOrderLine_GridList(IN SalesOrderID INT)
BEGIN
  SELECT l.SalesOrderLineID AS SALESORDERLINEID, l.SalesOrderID AS SALESORDERID,
         CONCAT(p.PartName, IF(p.PartCode IS NULL, '', CONCAT(' (', p.PartCode, ')'))) AS PARTNAMEANDCODE,
         fn_MachineFullName(mm.MachineModelNumber, m.SerialNo) AS MACHINEFULLNAME, su.SupplierName AS SUPPLIERNAME,
         d.DeliveryOptionName AS DELIVERYOPTIONNAME, l.Quantity AS QUANTITY, l.SupplierUnitPrice AS SUPPLIERUNITPRICE,
         l.SupplierLinePrice AS SUPPLIERLINEPRICE, l.CustomerUnitPrice AS CUSTOMERUNITPRICE, l.CustomerLinePrice AS CUSTOMERLINEPRICE
  FROM SalesOrderLine l
  LEFT JOIN Part p ON p.PartID = l.PartID
  LEFT JOIN Machine m ON m.MachineID = l.MachineID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  LEFT JOIN Supplier su ON su.SupplierID = l.SupplierID
  LEFT JOIN DeliveryOption d ON d.DeliveryOptionID = l.DeliveryOptionID
  WHERE l.SalesOrderID = SalesOrderID
  ORDER BY l.SalesOrderLineID;
END$$

-- Lines of an order, of a machine, or of an order type (the quotation, requisition and machine
-- history reports).
CREATE PROCEDURE usp_GetSalesOrderLine_List(IN MachineID INT, IN OrderTypeID INT, IN SalesOrderID INT)
BEGIN
  SELECT l.SalesOrderLineID AS SALESORDERLINEID, l.SalesOrderID AS SALESORDERID, s.OrderNo AS ORDERNO, l.OrderTypeID AS ORDERTYPEID,
         l.MachineID AS MACHINEID, mm.MachineModelNumber AS MACHINEMODELNAME, m.SerialNo AS SERIALNUMBER,
         p.PartCode AS PARTCODE, p.PartName AS PARTNAME,
         CONCAT_WS(' - ', p.PartName, NULLIF(p.PartDetails, '')) AS PARTFULLNAME, l.Quantity AS QUANTITY,
         l.CustomerUnitPrice AS CUSTOMERUNITPRICE, d.DeliveryOptionName AS DELIVERYOPTIONNAME
  FROM SalesOrderLine l
  JOIN SalesOrder s ON s.SalesOrderID = l.SalesOrderID
  LEFT JOIN Part p ON p.PartID = l.PartID
  LEFT JOIN Machine m ON m.MachineID = l.MachineID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  LEFT JOIN DeliveryOption d ON d.DeliveryOptionID = l.DeliveryOptionID
  WHERE (MachineID IS NULL OR l.MachineID = MachineID)
    AND (OrderTypeID IS NULL OR l.OrderTypeID = OrderTypeID)
    AND (SalesOrderID IS NULL OR l.SalesOrderID = SalesOrderID)
  ORDER BY s.OrderDateTime, l.SalesOrderLineID;
END$$

-- The machines an order's lines are for.
CREATE PROCEDURE usp_GetSalesOrderLine_Machine(IN SalesOrderID INT)
BEGIN
  SELECT DISTINCT SalesOrderID AS SALESORDERID, mm.MachineModelNumber AS MACHINEMODELNAME, m.SerialNo AS SERIALNO
  FROM SalesOrderLine l
  JOIN Machine m ON m.MachineID = l.MachineID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  WHERE l.SalesOrderID = SalesOrderID;
END$$

-- The spare part (OrderTypeID 3) and ancillary equipment (2) lists. Filters: text in part, order
-- numbers or serial no; order date from/to; client; machine; machine range.
CREATE PROCEDURE usp_GetSalesOrderLine_ByType(IN LineOrderTypeID INT, IN DBSearchText VARCHAR(100), IN FromDate DATE, IN ToDate DATE,
  IN ClientID INT, IN MachineID INT, IN MachineRangeID INT)
BEGIN
  SELECT l.SalesOrderLineID AS SALESORDERLINEID, s.OrderNo AS ORDERNO, s.OrderDateTime AS ORDERDATETIME, s.ClientID AS CLIENTID,
         c.ClientName AS CLIENTNAME, l.MachineID AS MACHINEID, mm.MachineModelNumber AS MACHINEMODELNAME,
         mm.MachineRangeID AS MACHINERANGEID, m.SerialNo AS SERIALNUMBER, p.PartCode AS PARTCODE, p.PartName AS PARTNAME,
         l.Quantity AS QUANTITY, l.SupplierUnitPrice AS SUPPLIERUNITPRICE, l.CustomerUnitPrice AS CUSTOMERUNITPRICE,
         d.DeliveryOptionName AS DELIVERYOPTIONNAME
  FROM SalesOrderLine l
  JOIN SalesOrder s ON s.SalesOrderID = l.SalesOrderID
  LEFT JOIN Client c ON c.ClientID = s.ClientID
  LEFT JOIN Part p ON p.PartID = l.PartID
  LEFT JOIN Machine m ON m.MachineID = l.MachineID
  LEFT JOIN MachineModel mm ON mm.MachineModelID = m.MachineModelID
  LEFT JOIN DeliveryOption d ON d.DeliveryOptionID = l.DeliveryOptionID
  WHERE l.OrderTypeID = LineOrderTypeID
    AND (FromDate IS NULL OR s.OrderDateTime >= FromDate)
    AND (ToDate IS NULL OR s.OrderDateTime < DATE_ADD(ToDate, INTERVAL 1 DAY))
    AND (ClientID IS NULL OR s.ClientID = ClientID)
    AND (MachineID IS NULL OR l.MachineID = MachineID)
    AND (MachineRangeID IS NULL OR mm.MachineRangeID = MachineRangeID)
    AND (NULLIF(DBSearchText, '') IS NULL
         OR CONCAT_WS(' ', p.PartCode, p.PartName, s.OrderNo, s.CustomerOrderNo, m.SerialNo) LIKE CONCAT('%', DBSearchText, '%'))
  ORDER BY s.OrderDateTime DESC, l.SalesOrderLineID;
END$$

CREATE PROCEDURE usp_GetSalesOrderLine_SparePartList(IN DBSearchText VARCHAR(100), IN FromDate DATE, IN ToDate DATE, IN ClientID INT,
  IN MachineID INT, IN MachineRangeID INT)
BEGIN
  CALL usp_GetSalesOrderLine_ByType(3, DBSearchText, FromDate, ToDate, ClientID, MachineID, MachineRangeID);
END$$

CREATE PROCEDURE usp_GetSalesOrderLine_AncillaryList(IN DBSearchText VARCHAR(100), IN FromDate DATE, IN ToDate DATE, IN ClientID INT,
  IN MachineID INT, IN MachineRangeID INT)
BEGIN
  CALL usp_GetSalesOrderLine_ByType(2, DBSearchText, FromDate, ToDate, ClientID, MachineID, MachineRangeID);
END$$

DELIMITER ;
