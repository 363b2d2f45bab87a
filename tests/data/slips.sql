-- Transaction 3001/1 at table T8 with reference REF-3001, and the CRM activation header (33) and footer (34).
INSERT INTO TableNo (TableID, ZoneID, TableName) VALUES (8, 0, 'T8');
INSERT INTO OrderTransactionFront (TransactionID, ComputerID, ShopID, TableID, ReferenceNo, SaleDate) VALUES (3001, 1, 1, 8, 'REF-3001', '2026-12-15');
INSERT INTO ReceiptHeaderFooter (ProductLevelID, LineType, LineOrder, TextInLine) VALUES (1, 33, 1, 'Member activation'), (1, 34, 1, 'Welcome to our club');
