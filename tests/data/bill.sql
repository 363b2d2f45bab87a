-- Open transaction 2001/1 at table T5: 1 Latte at 60 and 2 Croissant at 45 (total 150), bill printed once before.
INSERT INTO TableZone (ZoneID, ZoneName, ZoneProperty) VALUES (1, 'Garden', 0);
INSERT INTO TableNo (TableID, ZoneID, TableName) VALUES (5, 1, 'T5');
INSERT INTO OrderTransactionFront (TransactionID, ComputerID, ShopID, SaleMode, TableID, OpenStaffID, NoCustomer, NoPrintBillDetail,
  TransactionStatusID, SaleDate, OpenTime, VATPercent) VALUES (2001, 1, 1, 1, 5, 7, 3, 1, 1, '2026-12-15', '2026-12-15 18:00:00', 7);
INSERT INTO OrderDetailFront (TransactionID, ComputerID, OrderDetailID, ProductID, Amount, Price, OrderStatusID, VATType, SaleMode, SubmitOrderDateTime, NoPrintBill) VALUES
  (2001, 1, 1, 101, 1, 60, 1, 1, 1, '2026-12-15 18:05:00', 1),
  (2001, 1, 2, 103, 2, 45, 1, 1, 1, '2026-12-15 18:06:00', 1);
INSERT INTO OrderDetailPriceCalculateTemp (TransactionID, ComputerID, OrderID, FoodID, FoodName, FoodAmount, FoodPrice, FoodRetailPrice, FoodTotalPrice, CalculatePrice, VATType) VALUES
  (2001, 1, 1, 101, 'Latte', 1, 60, 60, 60, 60, 1),
  (2001, 1, 2, 103, 'Croissant', 2, 45, 90, 90, 90, 1);
