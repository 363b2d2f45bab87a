-- Sale 1001/1 voided by staff 9 (Boon) because the customer changed the order.
UPDATE OrderTransaction SET TransactionStatusID = 16, VoidStaffID = 9, VoidReason = 'Customer changed order', VoidTime = '2026-12-15 13:00:00'
  WHERE TransactionID = 1001 AND ComputerID = 1;
