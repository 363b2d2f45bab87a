-- Shop database for the receipt library: the tables its SQL and the stand-ins' SQL use (needs lower_case_table_names=1; decimals 18,4; flags tinyint).

-- Order lines and prices
CREATE TABLE OrderDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL,
    ProductID int NOT NULL DEFAULT 0, ProductSetType int NOT NULL DEFAULT 0, ProductSet int NOT NULL DEFAULT 0,
    Amount decimal(18,4) NOT NULL DEFAULT 0, Price decimal(18,4) NOT NULL DEFAULT 0, MinimumPrice decimal(18,4) NOT NULL DEFAULT 0,
    OrderStatusID int NOT NULL DEFAULT 0, VATType int NOT NULL DEFAULT 0, SaleMode tinyint NOT NULL DEFAULT 1,
    SubmitOrderDateTime datetime NULL, OtherFoodName varchar(100) NOT NULL DEFAULT '', Deleted tinyint NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID, OrderDetailID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE OrderDetailFront (
    TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL,
    ProductID int NOT NULL DEFAULT 0, ProductSetType int NOT NULL DEFAULT 0, ProductSet int NOT NULL DEFAULT 0,
    Amount decimal(18,4) NOT NULL DEFAULT 0, Price decimal(18,4) NOT NULL DEFAULT 0,
    OrderStatusID int NOT NULL DEFAULT 0, VATType int NOT NULL DEFAULT 0, SaleMode tinyint NOT NULL DEFAULT 1,
    SubmitOrderDateTime datetime NULL, OtherFoodName varchar(100) NOT NULL DEFAULT '', Deleted tinyint NOT NULL DEFAULT 0,
    NoPrintBill int NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID, OrderDetailID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE OrderDetailPriceCalculateTemp (
    TransactionID int NOT NULL, ComputerID int NOT NULL, OrderID int NOT NULL,
    FoodID int NOT NULL DEFAULT 0, FoodName varchar(100) NOT NULL DEFAULT '',
    FoodAmount decimal(18,4) NOT NULL DEFAULT 0, FoodPrice decimal(18,4) NOT NULL DEFAULT 0, FoodRetailPrice decimal(18,4) NOT NULL DEFAULT 0,
    FoodTotalPrice decimal(18,4) NOT NULL DEFAULT 0, FoodMinimumPrice decimal(18,4) NOT NULL DEFAULT 0, CalculatePrice decimal(18,4) NOT NULL DEFAULT 0,
    MemberDiscount decimal(18,4) NOT NULL DEFAULT 0, StaffDiscount decimal(18,4) NOT NULL DEFAULT 0, CouponDiscount decimal(18,4) NOT NULL DEFAULT 0,
    OtherPercentDiscount decimal(18,4) NOT NULL DEFAULT 0, PricePromotionDiscount decimal(18,4) NOT NULL DEFAULT 0,
    VoucherDiscount decimal(18,4) NOT NULL DEFAULT 0, EachProductOtherDiscount decimal(18,4) NOT NULL DEFAULT 0,
    VATType int NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID, OrderID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE OrderDiscountDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL,
    TotalPrice decimal(18,4) NOT NULL DEFAULT 0, TotalRetailPrice decimal(18,4) NOT NULL DEFAULT 0, SalePrice decimal(18,4) NOT NULL DEFAULT 0,
    MemberDiscount decimal(18,4) NOT NULL DEFAULT 0, StaffDiscount decimal(18,4) NOT NULL DEFAULT 0, CouponDiscount decimal(18,4) NOT NULL DEFAULT 0,
    OtherPercentDiscount decimal(18,4) NOT NULL DEFAULT 0, PricePromotionDiscount decimal(18,4) NOT NULL DEFAULT 0,
    VoucherDiscount decimal(18,4) NOT NULL DEFAULT 0, EachProductOtherDiscount decimal(18,4) NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID, OrderDetailID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE DepositOrderDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, DepositOrderID int NOT NULL, OrderDetailID int NOT NULL DEFAULT 0,
    ProductID int NOT NULL DEFAULT 0, OtherProductName varchar(100) NOT NULL DEFAULT '',
    Amount decimal(18,4) NOT NULL DEFAULT 0, Price decimal(18,4) NOT NULL DEFAULT 0, TotalPrice decimal(18,4) NOT NULL DEFAULT 0,
    TotalRetailPrice decimal(18,4) NOT NULL DEFAULT 0, SalePrice decimal(18,4) NOT NULL DEFAULT 0,
    ProductSetType int NOT NULL DEFAULT 0, OrderStatusID int NOT NULL DEFAULT 0, VATType int NOT NULL DEFAULT 0, SubmitOrderDateTime datetime NULL,
    PRIMARY KEY (TransactionID, ComputerID, DepositOrderID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Export_Sale_OrderDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL, VATType int NOT NULL DEFAULT 0,
    SalePrice decimal(18,4) NOT NULL DEFAULT 0, ServiceCharge decimal(18,4) NOT NULL DEFAULT 0, DiscountPrice decimal(18,4) NOT NULL DEFAULT 0,
    TotalRetailPriceSCDExemptVAT decimal(18,4) NOT NULL DEFAULT 0, DiscountPriceSCDExemptVAT decimal(18,4) NOT NULL DEFAULT 0,
    SalePriceSCDExemptVAT decimal(18,4) NOT NULL DEFAULT 0, SalePriceBeforeVAT decimal(18,4) NOT NULL DEFAULT 0, SalePriceVAT decimal(18,4) NOT NULL DEFAULT 0,
    TotalRetailPriceBeforeVAT decimal(18,4) NOT NULL DEFAULT 0, ServiceChargeBeforeVAT decimal(18,4) NOT NULL DEFAULT 0, ServiceChargeVAT decimal(18,4) NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID, OrderDetailID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Link and comment tables
CREATE TABLE OrderProductLinkDetail (TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL, OrderLinkID int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderProductSetLinkDetailFront (TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL, OrderLinkID int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderSpaProductSetLinkDetail (TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL, OrderLinkID int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderCommentWithPriceDetail (TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL, OrderLinkID int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE DepositOrderProductLinkDetail (TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL, OrderLinkID int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderCommentLinkFront (TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL, CommentForOrderID int NOT NULL DEFAULT 0, ProductSetType int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE DepositOrderCommentDetailLink (TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL, CommentForOrderID int NOT NULL DEFAULT 0, ProductSetType int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Catalogue (Products.ProductName<n>: one column per language ID)
CREATE TABLE Products (
    ProductID int NOT NULL PRIMARY KEY, ProductDeptID int NOT NULL DEFAULT 0, ProductCode varchar(50) NOT NULL DEFAULT '',
    ProductName varchar(100) NOT NULL DEFAULT '', ProductName1 varchar(100) NOT NULL DEFAULT '', ProductName2 varchar(100) NOT NULL DEFAULT '',
    Deleted tinyint NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ProductDept (
    ProductDeptID int NOT NULL PRIMARY KEY, ProductGroupID int NOT NULL DEFAULT 0, ProductDeptCode varchar(50) NOT NULL DEFAULT '',
    ProductDeptName varchar(100) NOT NULL DEFAULT '', ProductDeptOrdering int NOT NULL DEFAULT 0, PrintReceiptGroupingDept tinyint NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ProductGroup (
    ProductGroupID int NOT NULL PRIMARY KEY, ProductGroupName varchar(100) NOT NULL DEFAULT '', ProductGroupOrdering int NOT NULL DEFAULT 0,
    ProductLevelID int NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ProductLevelLinkGroup (ProductLevelID int NOT NULL, ProductGroupID int NOT NULL, PRIMARY KEY (ProductLevelID, ProductGroupID)) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ProductNewGroupMapping (ProductDeptCode varchar(50) NOT NULL DEFAULT '', ProductNewGroupID int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ProductNewGroup (
    ProductNewGroupID int NOT NULL PRIMARY KEY, ProductNewGroupName varchar(100) NOT NULL DEFAULT '',
    ProductNewGroupOrdering int NOT NULL DEFAULT 0, ProductNewGroupType int NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
-- BuffetTime: minutes for that buffet product, 0 = the shop's BuffetTime
CREATE TABLE ProductBuffetSetting (ProductBuffetID int NOT NULL PRIMARY KEY, BuffetTime int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ProductLevel (ProductLevelID int NOT NULL PRIMARY KEY, ProductLevelCode varchar(50) NOT NULL DEFAULT '', ProductLevelName varchar(100) NOT NULL DEFAULT '') ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE SaleMode (
    SaleModeID int NOT NULL PRIMARY KEY, PositionPrefix tinyint NOT NULL DEFAULT 0,
    PrefixTextPrinting varchar(30) NOT NULL DEFAULT '', ReceiptHeaderText varchar(255) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE TableNo (TableID int NOT NULL PRIMARY KEY, ZoneID int NOT NULL DEFAULT 0, TableName varchar(50) NOT NULL DEFAULT '') ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE TableZone (ZoneID int NOT NULL PRIMARY KEY, ZoneName varchar(50) NOT NULL DEFAULT '', ZoneProperty int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Transactions and receipts (the ReceiptYear/ReceiptMonth/ReceiptID names must stay unique among the tables S8 joins)
CREATE TABLE OrderTransaction (
    TransactionID int NOT NULL, ComputerID int NOT NULL,
    TransactionName varchar(100) NULL, QueueName varchar(100) NULL, ReferenceNo varchar(50) NULL, VoidReason varchar(255) NULL, TransactionNote varchar(255) NULL,
    SaleMode int NOT NULL DEFAULT 1, TableID int NOT NULL DEFAULT 0, DocType int NOT NULL DEFAULT 0, ShopID int NOT NULL DEFAULT 0, CloseComputerID int NOT NULL DEFAULT 0,
    OpenStaffID int NOT NULL DEFAULT 0, PaidStaffID int NOT NULL DEFAULT 0, VoidStaffID int NOT NULL DEFAULT 0,
    MemberDiscountID int NOT NULL DEFAULT 0, StaffDiscountID int NOT NULL DEFAULT 0,
    NoCustomer int NOT NULL DEFAULT 0, NoCustomerWhenOpen int NOT NULL DEFAULT 0, NoPrintBillDetail int NOT NULL DEFAULT 0, BillDetailReferenceNo int NOT NULL DEFAULT 0,
    TransactionStatusID int NOT NULL DEFAULT 0, TransactionAdditionalType int NOT NULL DEFAULT 0, IsFromOtherTransaction int NOT NULL DEFAULT 0,
    ReceiptID int NOT NULL DEFAULT 0, ReceiptMonth int NOT NULL DEFAULT 0, ReceiptYear int NOT NULL DEFAULT 0, IsNoRoundingPriceForPayment tinyint NOT NULL DEFAULT 0,
    SaleDate date NOT NULL DEFAULT (CURRENT_DATE), PaidTime datetime NULL, OpenTime datetime NULL, BeginTime datetime NULL, EndTime datetime NULL, VoidTime datetime NULL,
    OtherPercentDiscount decimal(18,4) NOT NULL DEFAULT 0, OtherAmountDiscount decimal(18,4) NOT NULL DEFAULT 0, TransactionExcludeVAT decimal(18,4) NOT NULL DEFAULT 0,
    ServiceCharge decimal(18,4) NOT NULL DEFAULT 0, ServiceChargeVAT decimal(18,4) NOT NULL DEFAULT 0, ServiceChargePercent decimal(18,4) NOT NULL DEFAULT 0,
    OtherIncome decimal(18,4) NOT NULL DEFAULT 0, OtherIncomeVAT decimal(18,4) NOT NULL DEFAULT 0, VATPercent decimal(18,4) NOT NULL DEFAULT 0,
    TransactionVAT decimal(18,4) NOT NULL DEFAULT 0, TransactionVATable decimal(18,4) NOT NULL DEFAULT 0, TransactionExemptVAT decimal(18,4) NOT NULL DEFAULT 0,
    ReceiptPayPrice decimal(18,4) NOT NULL DEFAULT 0, ReceiptTotalAmount decimal(18,4) NOT NULL DEFAULT 0, ReceiptSalePrice decimal(18,4) NOT NULL DEFAULT 0,
    ReceiptDiscount decimal(18,4) NOT NULL DEFAULT 0,
    -- NULL: the EJournal rebuilds the retail price from the other totals
    ReceiptProductRetailPrice decimal(18,4) NULL,
    PRIMARY KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE OrderTransactionFront LIKE OrderTransaction;
ALTER TABLE OrderTransactionFront ADD ReserveTime datetime NULL;

CREATE TABLE DepositTransaction (
    TransactionID int NOT NULL, ComputerID int NOT NULL, PickupTime datetime NULL,
    TransactionExcludeVAT decimal(18,4) NOT NULL DEFAULT 0, ServiceCharge decimal(18,4) NOT NULL DEFAULT 0, ServiceChargeVAT decimal(18,4) NOT NULL DEFAULT 0,
    OtherIncome decimal(18,4) NOT NULL DEFAULT 0, OtherIncomeVAT decimal(18,4) NOT NULL DEFAULT 0, VATPercent decimal(18,4) NOT NULL DEFAULT 0,
    ServiceChargePercent decimal(18,4) NOT NULL DEFAULT 0, SalePrice decimal(18,4) NOT NULL DEFAULT 0, DepositPrice decimal(18,4) NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE PickTransactionDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, DocType int NOT NULL DEFAULT 0, CloseComputerID int NOT NULL DEFAULT 0,
    ReceiptYear int NOT NULL DEFAULT 0, ReceiptMonth int NOT NULL DEFAULT 0, ReceiptID int NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Receipt numbers given by POSManageTransaction.InsertReceiptHeader (numbered per shop, doc type, year and month)
CREATE TABLE ReceiptHeader (
    TransactionID int NOT NULL, ComputerID int NOT NULL, DocType int NOT NULL, ShopID int NOT NULL DEFAULT 0,
    ReceiptYear int NOT NULL DEFAULT 0, ReceiptMonth int NOT NULL DEFAULT 0, ReceiptID int NOT NULL DEFAULT 0, InsertDateTime datetime NULL,
    PRIMARY KEY (TransactionID, ComputerID, DocType)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE DocumentType (
    DocumentTypeID int NOT NULL, LangID int NOT NULL DEFAULT 1, ComputerID int NOT NULL DEFAULT 0, ShopID int NOT NULL DEFAULT 0,
    DocumentTypeHeader varchar(20) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE HistoryOfCreateTransactionFromVoidTransaction (
    TransactionID int NOT NULL, ComputerID int NOT NULL, FromVoidTransactionID int NOT NULL DEFAULT 0, FromVoidComputerID int NOT NULL DEFAULT 0,
    CreateFromStaffID int NOT NULL DEFAULT 0, CreateDateTime datetime NULL,
    PRIMARY KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE Staffs (
    StaffID int NOT NULL PRIMARY KEY, StaffCode varchar(50) NOT NULL DEFAULT '', StaffFirstName varchar(100) NOT NULL DEFAULT '',
    StaffLastName varchar(100) NOT NULL DEFAULT ''
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE HistoryOfChangeDetailSubmitOrder (
    TransactionID int NOT NULL, ComputerID int NOT NULL, ProductID int NOT NULL DEFAULT 0, ProductName varchar(100) NOT NULL DEFAULT '',
    ProductPrice decimal(18,4) NOT NULL DEFAULT 0, OrderAmount decimal(18,4) NOT NULL DEFAULT 0, ChangeAmount decimal(18,4) NOT NULL DEFAULT 0,
    ChangeDateTime datetime NULL, FrontFunctionID int NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE HistoryOfPrintBillDetail (TransactionID int NOT NULL, ComputerID int NOT NULL, FrontFunctionID int NOT NULL DEFAULT 0, PrintStaffID int NOT NULL DEFAULT 0, PrintDateTime datetime NULL, HistoryNote varchar(255) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ReasonOrderDetail (TransactionID int NOT NULL, ComputerID int NOT NULL, FrontFunctionID int NOT NULL DEFAULT 0, ReasonID int NOT NULL DEFAULT 0, HistoryDateTime datetime NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ReasonText (ReasonID int NOT NULL PRIMARY KEY, ReasonText varchar(255) NOT NULL DEFAULT '', Ordering int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Electronic journal (PrintReceiptType 0 print, 1 reprint, 2 void, 5 cancel for full tax, 6 redeem)
CREATE TABLE EPrintReceiptTransactionDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, ShopID int NOT NULL DEFAULT 0, PaidTime datetime NULL, SaleDate date NULL,
    ReceiptNo varchar(50) NOT NULL DEFAULT '', TotalAmount decimal(18,4) NOT NULL DEFAULT 0, RetailPrice decimal(18,4) NOT NULL DEFAULT 0,
    Discount decimal(18,4) NOT NULL DEFAULT 0, TransactionVAT decimal(18,4) NOT NULL DEFAULT 0, PriceExcludeVAT decimal(18,4) NOT NULL DEFAULT 0,
    ServiceCharge decimal(18,4) NOT NULL DEFAULT 0, ServiceChargeVAT decimal(18,4) NOT NULL DEFAULT 0, GrandTotal decimal(18,4) NOT NULL DEFAULT 0,
    DocType int NOT NULL DEFAULT 0, NoOfReprint int NOT NULL DEFAULT 0, IsVoid tinyint NOT NULL DEFAULT 0, HasTELROMEXRedeemReceipt tinyint NOT NULL DEFAULT 0,
    IsCancelForCreateFullTax tinyint NOT NULL DEFAULT 0, InsertDate datetime NULL, UpdateDate datetime NULL,
    PRIMARY KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE EPrintReceiptPrintTime (
    TransactionID int NOT NULL, ComputerID int NOT NULL, ShopID int NOT NULL DEFAULT 0, PrintReceiptType int NOT NULL DEFAULT 0,
    PrintNo int NOT NULL DEFAULT 0, PrintDateTime datetime NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE EPrintReceiptDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, PrintReceiptType int NOT NULL, PrintNo int NOT NULL, LineOrder int NOT NULL,
    LeftText text NULL, CenterText text NULL, RightText text NULL, NameText text NULL,
    LineType int NOT NULL DEFAULT 0, IsUnderLine tinyint NOT NULL DEFAULT 0, FontType int NOT NULL DEFAULT 0,
    StartPosition decimal(18,4) NOT NULL DEFAULT 0, EndPosition decimal(18,4) NOT NULL DEFAULT 0, NoNewLineAfterPrint int NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID, PrintReceiptType, PrintNo, LineOrder)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE EPrintReceiptDetailFontType (
    TransactionID int NOT NULL, ComputerID int NOT NULL, PrintReceiptType int NOT NULL, PrintNo int NOT NULL, FontType int NOT NULL,
    FontName varchar(255) NOT NULL DEFAULT '',
    PRIMARY KEY (TransactionID, ComputerID, PrintReceiptType, PrintNo, FontType)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE OrderTransactionDeliveryDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, DeliveryName varchar(100) NULL, DeliveryAddressName varchar(100) NULL,
    DeliveryAddress1 varchar(255) NULL, DeliveryAddress2 varchar(255) NULL, DeliveryAddressArea varchar(100) NULL, DeliveryDistrict varchar(100) NULL,
    DeliveryCity varchar(100) NULL, DeliveryProvince int NOT NULL DEFAULT 0, DeliveryZipCode varchar(20) NULL, DeliveryTelephone varchar(50) NULL,
    DeliveryMobile varchar(50) NULL, DeliveryNote varchar(255) NULL, DeliveryDate datetime NULL, OrderDateTime datetime NULL, QuoteTime int NULL,
    DispatchID int NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderTransactionDeliveryDetailFront LIKE OrderTransactionDeliveryDetail;
CREATE TABLE Provinces (ProvinceID int NOT NULL, LangID int NOT NULL DEFAULT 1, ProvinceName varchar(100) NOT NULL DEFAULT '', PRIMARY KEY (ProvinceID, LangID)) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderBookRecord (TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL DEFAULT 0, OrderBookNo varchar(50) NOT NULL DEFAULT '', OrderNumber varchar(50) NOT NULL DEFAULT '') ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderBookRecordFront LIKE OrderBookRecord;

-- Other income lines (IncomeStatus 3 and 4 are not printed)
CREATE TABLE OtherIncome (IncomeID int NOT NULL PRIMARY KEY, DisplayName varchar(100) NOT NULL DEFAULT '', IsDefaultIncome tinyint NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderOtherIncome (
    TransactionID int NOT NULL, ComputerID int NOT NULL, IncomeID int NOT NULL, Income decimal(18,4) NOT NULL DEFAULT 0,
    IncomeVAT decimal(18,4) NOT NULL DEFAULT 0, IncomeAmount decimal(18,4) NOT NULL DEFAULT 1, IncomeStatus int NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderOtherIncomeFront LIKE OrderOtherIncome;
CREATE TABLE DepositOrderOtherIncome LIKE OrderOtherIncome;

-- Payments, vouchers and promotions
CREATE TABLE PayDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, PayDetailID int NOT NULL, PayTypeID int NOT NULL DEFAULT 1,
    Amount decimal(18,4) NOT NULL DEFAULT 0, CreditCardType int NOT NULL DEFAULT 0, CreditCardNo varchar(50) NOT NULL DEFAULT '', CardHolderName varchar(100) NOT NULL DEFAULT '',
    ChequeNumber varchar(50) NOT NULL DEFAULT '', PaidByName varchar(100) NOT NULL DEFAULT '', SmartCardID varchar(50) NOT NULL DEFAULT '', SmartCardType int NOT NULL DEFAULT 0,
    FromCurrencyID int NOT NULL DEFAULT 0, FromCurrencyPrice decimal(18,4) NOT NULL DEFAULT 0, ExchangeRate decimal(18,4) NOT NULL DEFAULT 1,
    MainCurrencyRatio decimal(18,4) NOT NULL DEFAULT 1, PaymentVAT decimal(18,4) NOT NULL DEFAULT 0, AdjustAmountToPayType int NOT NULL DEFAULT 0,
    IsFromEDC int NOT NULL DEFAULT 0, EDCType int NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID, PayDetailID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE PayType (
    TypeID int NOT NULL PRIMARY KEY, PayType varchar(100) NOT NULL DEFAULT '', DisplayName varchar(100) NULL,
    IsDisplayNameByOriginalPayType tinyint NOT NULL DEFAULT 0, PrintSignatureInReceipt tinyint NOT NULL DEFAULT 0,
    IsOtherReceipt int NOT NULL DEFAULT 0, IsPrintOtherReceipt int NOT NULL DEFAULT 0, PayTypeFunction int NOT NULL DEFAULT 0,
    IsVAT tinyint NOT NULL DEFAULT 0, IsDisplayCashChange tinyint NOT NULL DEFAULT 0, OtherReceiptPrinterID int NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE CreditCardType (CCTypeID int NOT NULL PRIMARY KEY, CreditCardType varchar(100) NOT NULL DEFAULT '') ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE PayByVoucher (
    TransactionID int NOT NULL, ComputerID int NOT NULL, TypeID int NOT NULL DEFAULT 5, VoucherTypeID int NOT NULL DEFAULT 0,
    OriginalAmount decimal(18,4) NOT NULL DEFAULT 0, UsedAmount decimal(18,4) NOT NULL DEFAULT 0, VoucherID int NOT NULL DEFAULT 0,
    CouponVoucherNo varchar(50) NULL, ReferenceNo varchar(50) NULL,
    AuthorizeStaffID int NOT NULL DEFAULT 0, AuthorizeReason varchar(255) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE PayByVoucherFront LIKE PayByVoucher;
CREATE TABLE VoucherDetail (
    VoucherTypeID int NOT NULL PRIMARY KEY, VoucherTypeName varchar(100) NOT NULL DEFAULT '', VoucherHeader varchar(255) NULL,
    ReuseCoupon tinyint NOT NULL DEFAULT 0, RequireReferenceNo tinyint NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderCreateCouponVoucher (
    TransactionID int NOT NULL, ComputerID int NOT NULL, CreateID int NOT NULL DEFAULT 0, VoucherTypeID int NOT NULL DEFAULT 0,
    CreateFromPromotionID int NOT NULL DEFAULT 0, CreateVoucherNo varchar(50) NOT NULL DEFAULT '', ExpireDate datetime NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderCreateCouponVoucherFront LIKE OrderCreateCouponVoucher;
CREATE TABLE OrderPromotionDiscountDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL DEFAULT 0, PriceGroupID int NOT NULL DEFAULT 0,
    TypeID int NOT NULL DEFAULT 0, CalculateOrder int NOT NULL DEFAULT 0, DiscountNo int NOT NULL DEFAULT 0,
    DiscountPrice decimal(18,4) NOT NULL DEFAULT 0, OtherPercentDiscount decimal(18,4) NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderPromotionDiscountDetailFront LIKE OrderPromotionDiscountDetail;
CREATE TABLE DepositOrderPromotionDiscountDetail LIKE OrderPromotionDiscountDetail;
CREATE TABLE Export_Sale_OrderPromotionDiscountDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL DEFAULT 0, TypeID int NOT NULL DEFAULT 0,
    PriceGroupID int NOT NULL DEFAULT 0, DiscountPrice decimal(18,4) NOT NULL DEFAULT 0, DiscountPriceBeforeVAT decimal(18,4) NOT NULL DEFAULT 0,
    DiscountPriceVAT decimal(18,4) NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE PromotionPriceGroup (
    PriceGroupID int NOT NULL PRIMARY KEY, PromotionPriceName varchar(100) NULL, AmountType int NOT NULL DEFAULT 0, TypeID int NOT NULL DEFAULT 0,
    PrintSignatureInReceipt tinyint NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE PromotionLevels (PriceGroupID int NOT NULL, SubPriceGroupID int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ReceiptPromotionHeaderFooter (PriceGroupID int NOT NULL, LineType int NOT NULL DEFAULT 0, LineOrder int NOT NULL DEFAULT 0, TextInLine varchar(255) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE SCDDiscount_Detail (TransactionID int NOT NULL, ComputerID int NOT NULL, SCDID int NOT NULL DEFAULT 0, CitizenID varchar(50) NULL, FirstName varchar(100) NULL, LastName varchar(100) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE EDC_RedeemInfo (TransactionID int NOT NULL, ComputerID int NOT NULL, RedeemPoint decimal(18,4) NOT NULL DEFAULT 0, AfterRedeemPoint decimal(18,4) NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE EDC_PaymentInfo (TransactionID int NOT NULL, ComputerID int NOT NULL, EDC_CardIssueName varchar(100) NULL, EDC_CreditCardNo varchar(50) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ExportSaleToAOT_RCForTransaction (TransactionID int NOT NULL, ComputerID int NOT NULL, TransactionStatusID int NOT NULL DEFAULT 0, RCCode varchar(50) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Spa, materials and queue
CREATE TABLE PackageDetail (
    PackageID int NOT NULL, ProductLevelID int NOT NULL DEFAULT 0, MemberID int NOT NULL DEFAULT 0, ProductCode varchar(50) NOT NULL DEFAULT '',
    PackageNumber varchar(50) NOT NULL DEFAULT '', ExpireDate datetime NULL, Deleted tinyint NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE PackageHistory (PackageID int NOT NULL, ProductLevelID int NOT NULL DEFAULT 0, PackageStatus int NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE PComponentGroup (PGroupID int NOT NULL, ProductID int NOT NULL DEFAULT 0, SaleMode int NOT NULL DEFAULT 0, StartDate date NULL, EndDate date NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ProductComponent (PGroupID int NOT NULL, ProductID int NOT NULL DEFAULT 0, SaleMode int NOT NULL DEFAULT 0, MaterialID int NOT NULL DEFAULT 0, MaterialAmount decimal(18,4) NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderUnSelectComponent (TransactionID int NOT NULL, ComputerID int NOT NULL, OrderDetailID int NOT NULL DEFAULT 0, MaterialID int NOT NULL DEFAULT 0, MaterialAmount decimal(18,4) NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE Materials (MaterialID int NOT NULL PRIMARY KEY, MaterialName varchar(100) NOT NULL DEFAULT '', MaterialCode varchar(50) NOT NULL DEFAULT '', UnitSmallID int NOT NULL DEFAULT 0, Deleted tinyint NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE UnitSmall (UnitSmallID int NOT NULL PRIMARY KEY, UnitSmallName varchar(50) NOT NULL DEFAULT '') ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE UnitLarge (UnitLargeID int NOT NULL PRIMARY KEY, UnitLargeName varchar(50) NOT NULL DEFAULT '') ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE UnitRatio (UnitSmallID int NOT NULL, UnitLargeID int NOT NULL, UnitLargeRatio decimal(18,4) NOT NULL DEFAULT 1, UnitSmallRatio decimal(18,4) NOT NULL DEFAULT 1, Deleted tinyint NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE QueueCustomer (
    QueueID int NOT NULL PRIMARY KEY, ShopID int NOT NULL DEFAULT 0, QueueGroupID int NOT NULL DEFAULT 0, QueueIndex int NOT NULL DEFAULT 0,
    CustomerName varchar(100) NULL, NoOfCustomer int NOT NULL DEFAULT 0, QueueDate date NULL, InsertDateTime datetime NULL, QueueStatusID int NOT NULL DEFAULT 1
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE QueueCustomerFront LIKE QueueCustomer;
CREATE TABLE QueueCustomerGroup (QueueGroupID int NOT NULL PRIMARY KEY, QueueGroupDisplayCode varchar(20) NOT NULL DEFAULT '') ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Other
CREATE TABLE WirelessUserNamePassword (
    WirelessID int NOT NULL PRIMARY KEY, ProductLevelID int NOT NULL DEFAULT 0, PriceGroupID int NOT NULL DEFAULT 0, NoMinute int NOT NULL DEFAULT 0,
    Used tinyint NOT NULL DEFAULT 0, ExpireDateTime datetime NULL, UserName varchar(50) NOT NULL DEFAULT '', NetPassword varchar(50) NOT NULL DEFAULT '',
    AccountInfo varchar(255) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE WirelessOrderTransaction (
    TransactionID int NOT NULL, ComputerID int NOT NULL, AccountID int NOT NULL DEFAULT 0, UserName varchar(50) NOT NULL DEFAULT '',
    NetPassword varchar(50) NOT NULL DEFAULT '', NoMinute int NOT NULL DEFAULT 0, AccountInfo varchar(255) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE VSmart_Footer (IsFooter int NOT NULL DEFAULT 0, LineOrder int NOT NULL DEFAULT 0, TextInLine varchar(255) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE QRSurvey_ConfigSetting (SettingID int NOT NULL PRIMARY KEY, SurveyDomain varchar(255) NULL, BrandCode varchar(50) NULL, Project_ID varchar(50) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE QRSurvey_ShopLink (SettingID int NOT NULL, ProductLevelID int NOT NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE QRSurveyFullLoop_ConfigSetting (SurveyDomain varchar(255) NULL, BrandCode varchar(50) NULL, Project_ID varchar(50) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE QRSurveyFullLoop_ShopCode (ProductLevelID int NOT NULL PRIMARY KEY, ShopCode varchar(50) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Read by the stand-ins (POSDBSQLFront)
-- Receipt header/footer lines per shop (ProductLevelID) and line type, printed by LineOrder
CREATE TABLE ReceiptHeaderFooter (ProductLevelID int NOT NULL, LineType int NOT NULL, LineOrder int NOT NULL DEFAULT 0, TextInLine varchar(255) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ErrorLog (ErrorID int NOT NULL AUTO_INCREMENT PRIMARY KEY, ErrorDateTime datetime NOT NULL, ErrorText text NOT NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE ComputerName (
    ComputerID int NOT NULL PRIMARY KEY, ComputerName varchar(50) NOT NULL DEFAULT '', PrintDiscountDetailInBill tinyint NOT NULL DEFAULT 0,
    RecordInOrderBook tinyint NOT NULL DEFAULT 0, ShortenBillWhenCheckbill tinyint NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE Printers (PrinterID int NOT NULL PRIMARY KEY, PrinterName varchar(100) NOT NULL DEFAULT '', PrinterDeviceName varchar(255) NULL) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE Currency (CurrencyID int NOT NULL PRIMARY KEY, CurrencyName varchar(50) NULL, CurrencyShortName varchar(10) NOT NULL DEFAULT '') ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
-- Rates of a shop from ExchangeDate on (the latest date not after the sale date applies); one currency per shop is the main one
CREATE TABLE CurrencyExchangeRate (
    ShopID int NOT NULL, CurrencyID int NOT NULL, ExchangeDate date NOT NULL, ExchangeRate decimal(18,4) NOT NULL DEFAULT 1,
    MainCurrencyRatio decimal(18,4) NOT NULL DEFAULT 1, IsMainCurrency tinyint NOT NULL DEFAULT 0,
    PRIMARY KEY (ShopID, CurrencyID, ExchangeDate)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE MemberGroup (MemberGroupID int NOT NULL PRIMARY KEY, MemberGroupName varchar(100) NOT NULL DEFAULT '') ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE Members (
    MemberID int NOT NULL PRIMARY KEY, MemberCode varchar(50) NOT NULL DEFAULT '', MemberFirstName varchar(100) NOT NULL DEFAULT '',
    MemberLastName varchar(100) NOT NULL DEFAULT '', MemberAddress1 varchar(255) NULL, MemberAddress2 varchar(255) NULL, MemberCity varchar(100) NULL,
    MemberProvince int NOT NULL DEFAULT 0, MemberZipCode varchar(20) NULL, MemberGroupID int NOT NULL DEFAULT 0
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE LoyaltyRedeemDetail (TransactionID int NOT NULL, ComputerID int NOT NULL, RedeemPoint decimal(18,4) NOT NULL DEFAULT 0) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderLoyaltyCard (TransactionID int NOT NULL, ComputerID int NOT NULL, LoyaltyCardNo varchar(50) NULL, TelephoneNo varchar(50) NULL, PRIMARY KEY (TransactionID, ComputerID)) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE OrderLoyaltyCardFront LIKE OrderLoyaltyCard;
CREATE TABLE VSmartLoyaltyCardDetail (
    TransactionID int NOT NULL, ComputerID int NOT NULL, Card_No varchar(50) NULL, Customer_Name varchar(100) NULL,
    Slip_Message_1 varchar(255) NULL, Slip_Message_2 varchar(255) NULL, Slip_Message_3 varchar(255) NULL, PR_Message varchar(255) NULL,
    TRN_Point decimal(18,4) NULL DEFAULT 0, Point_Balance decimal(18,4) NULL DEFAULT 0, Return_Point decimal(18,4) NULL DEFAULT 0,
    Point_Earn_Today decimal(18,4) NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
CREATE TABLE VSmartLoyaltyCardDetailFront LIKE VSmartLoyaltyCardDetail;

-- Tables read by the stand-ins POSRedeemPoint, POSCAsianFeature and POSLinkToOtherSystem.

-- Member points moved by a transaction. Point is signed (reward +, redeem -); a void adds reversal rows with IsVoid = 1.
CREATE TABLE MemberPointHistory (
  PointHistoryID int NOT NULL AUTO_INCREMENT,
  MemberID int NOT NULL,
  TransactionID int NOT NULL,
  ComputerID int NOT NULL,
  PointType tinyint NOT NULL DEFAULT 1 COMMENT '1 reward, 2 redeem as payment, 3 redeem as discount',
  Point decimal(18,4) NOT NULL DEFAULT 0,
  PreviousPoint decimal(18,4) NOT NULL DEFAULT 0 COMMENT 'member balance before the transaction',
  OnlineStatus tinyint NOT NULL DEFAULT 1 COMMENT '1 = balance confirmed by the member server',
  IsVoid tinyint NOT NULL DEFAULT 0,
  PRIMARY KEY (PointHistoryID),
  KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Current point balance of each member.
CREATE TABLE MemberRewardPoint (
  MemberID int NOT NULL,
  TotalPoint decimal(18,4) NOT NULL DEFAULT 0,
  OnlineStatus tinyint NOT NULL DEFAULT 1,
  PRIMARY KEY (MemberID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Member card given to a transaction while the member server was offline.
CREATE TABLE MemberOfflineTransaction (
  TransactionID int NOT NULL,
  ComputerID int NOT NULL,
  MemberCode varchar(50) NOT NULL DEFAULT '',
  CalculateRewardStatus int NOT NULL DEFAULT 0 COMMENT '0 pending, 1 calculated, 99 no reward',
  PRIMARY KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE PrepaidCard (
  CardNo varchar(50) NOT NULL,
  MemberID int NOT NULL DEFAULT 0,
  CurrentAmountMoney decimal(18,4) NOT NULL DEFAULT 0,
  Activated tinyint NOT NULL DEFAULT 1,
  ExpireDate date NULL,
  PRIMARY KEY (CardNo),
  KEY (MemberID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Prepaid card movements of a transaction; Amount of a payment is negative, CurrentAmountMoney is the balance after it.
CREATE TABLE PrepaidCardHistory (
  PrepaidHistoryID int NOT NULL AUTO_INCREMENT,
  TransactionID int NOT NULL,
  ComputerID int NOT NULL,
  CardNo varchar(50) NOT NULL DEFAULT '',
  PrepaidType tinyint NOT NULL DEFAULT 1 COMMENT '1 top-up, 2 payment, 3 void top-up, 4 void payment',
  Amount decimal(18,4) NOT NULL DEFAULT 0,
  CurrentAmountMoney decimal(18,4) NOT NULL DEFAULT 0,
  PrepaidComment varchar(100) NULL COMMENT 'top-up receipt used for a payment',
  PRIMARY KEY (PrepaidHistoryID),
  KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- CAsian system: the pay type that pays with redeem points (one row, or none).
CREATE TABLE CAC_RedeemPointPayType (
  PayTypeID int NOT NULL,
  PRIMARY KEY (PayTypeID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Counter-service invoice paid by a transaction and its detail lines.
CREATE TABLE CAC_CounterServiceInvoice (
  InvoiceID int NOT NULL AUTO_INCREMENT,
  TransactionID int NOT NULL,
  ComputerID int NOT NULL,
  InvoiceNo varchar(50) NOT NULL DEFAULT '',
  Customer_Name varchar(200) NOT NULL DEFAULT '',
  PRIMARY KEY (InvoiceID),
  KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE CAC_CounterServiceInvoiceDetail (
  InvoiceDetailID int NOT NULL AUTO_INCREMENT,
  TransactionID int NOT NULL,
  ComputerID int NOT NULL,
  Payment_Detail varchar(255) NOT NULL DEFAULT '',
  IsPrintInReceipt tinyint NOT NULL DEFAULT 1,
  PRIMARY KEY (InvoiceDetailID),
  KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Member privileges used by a transaction, with what remains after it.
CREATE TABLE CAC_MemberPrivilegeUse (
  PrivilegeUseID int NOT NULL AUTO_INCREMENT,
  TransactionID int NOT NULL,
  ComputerID int NOT NULL,
  PrivilegeName varchar(100) NOT NULL DEFAULT '',
  RemainAmount decimal(18,4) NOT NULL DEFAULT 0,
  PrivilegeExpireDate date NULL,
  PRIMARY KEY (PrivilegeUseID),
  KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Loyalty points generated by a transaction and whether the loyalty server accepted them.
CREATE TABLE CAC_GenerateReward (
  RewardID int NOT NULL AUTO_INCREMENT,
  TransactionID int NOT NULL,
  ComputerID int NOT NULL,
  RewardType tinyint NOT NULL DEFAULT 0 COMMENT '0 reward, 1 redeem as payment',
  MemberCode varchar(50) NULL,
  PreviousRewardPoint decimal(18,4) NOT NULL DEFAULT 0,
  TransactionRewardPoint decimal(18,4) NOT NULL DEFAULT 0,
  SuccessSendToLoyalty tinyint NOT NULL DEFAULT 0,
  PRIMARY KEY (RewardID),
  KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Cash-card (value design) movements of a transaction; a void adds rows with IsVoid = 1.
CREATE TABLE ValueDesign_CashCardHistory (
  CashCardHistoryID int NOT NULL AUTO_INCREMENT,
  TransactionID int NOT NULL,
  ComputerID int NOT NULL,
  CardID varchar(50) NOT NULL DEFAULT '',
  FunctionType tinyint NOT NULL DEFAULT 2 COMMENT '2, 4 top-up; 3, 5 payment',
  Amount decimal(18,4) NOT NULL DEFAULT 0,
  BonusAmount decimal(18,4) NOT NULL DEFAULT 0,
  TotalBalance decimal(18,4) NULL COMMENT 'card balance after the movement',
  IsVoid tinyint NOT NULL DEFAULT 0,
  PRIMARY KEY (CashCardHistoryID),
  KEY (TransactionID, ComputerID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
