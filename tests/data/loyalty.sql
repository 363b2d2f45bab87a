-- Loyalty redemption of 50 points on sale 1001/1, card 7788 (the POS still holds the sale in its front tables when it pays).
INSERT INTO OrderTransactionFront SELECT *, NULL FROM OrderTransaction WHERE TransactionID = 1001 AND ComputerID = 1;
INSERT INTO LoyaltyRedeemDetail (TransactionID, ComputerID, RedeemPoint) VALUES (1001, 1, 50);
INSERT INTO OrderLoyaltyCardFront (TransactionID, ComputerID, LoyaltyCardNo, TelephoneNo) VALUES (1001, 1, '7788', '0812345678');
INSERT INTO VSmartLoyaltyCardDetailFront (TransactionID, ComputerID, Card_No, Customer_Name, TRN_Point, Point_Balance)
  VALUES (1001, 1, '7788', 'Malee', 50, 120);
