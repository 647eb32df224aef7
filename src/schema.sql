-- Tables that POSReportClass reads and writes, with the columns its SQL and row reads name.
-- The library's SQL spells table names in mixed case, so the server runs with
-- lower_case_table_names=1.
CREATE TABLE productlevel (ProductLevelID int, ProductLevelCode varchar(50), ProductLevelName varchar(200),
  Deleted int DEFAULT 0, IsShop int DEFAULT 1, DisplayReceiptVATableType int DEFAULT 1,
  DatabaseName varchar(100), IpAddress varchar(100));
CREATE TABLE staffs (StaffID int, StaffCode varchar(50), StaffFirstName varchar(100), StaffLastName varchar(100),
  StaffRoleID int, Deleted int DEFAULT 0);
CREATE TABLE staffrole (StaffRoleID int, StaffRoleName varchar(100), Deleted int DEFAULT 0);
CREATE TABLE staffaccess (StaffRoleID int, ProductLevelID int);
CREATE TABLE productgroup (ProductGroupID int, ProductGroupCode varchar(50), ProductGroupName varchar(200),
  ProductLevelID int, Deleted int DEFAULT 0, IsComment int DEFAULT 0);
CREATE TABLE productdept (ProductDeptID int, ProductDeptCode varchar(50), ProductDeptName varchar(200),
  ProductGroupID int, Deleted int DEFAULT 0);
CREATE TABLE products (ProductID int, ProductCode varchar(50), ProductName varchar(200), ProductName1 varchar(200),
  ProductDeptID int, Deleted int DEFAULT 0);
CREATE TABLE tableno (TableID int, TableName varchar(100));
CREATE TABLE recordordertransaction (RecordID int, TransactionID int, ComputerID int, FrontFunctionID int,
  ShopID int, SaleDate date, TableID int, ReceiptNumber varchar(50) DEFAULT '',
  TotalProductAmount decimal(18,2) DEFAULT 0, TotalPayAmount decimal(18,2) DEFAULT 0, RecordDateTime datetime,
  CurrentNoPrintBillDetail int DEFAULT 0, ServiceCharge decimal(18,2) DEFAULT 0,
  ServiceChargeVAT decimal(18,2) DEFAULT 0, TransactionExcludeVAT decimal(18,2) DEFAULT 0, RecordStaffID int);
CREATE TABLE recordorderdetail (RecordID int, TransactionID int, ComputerID int, OrderDetailID int,
  ProductID int, OtherProductName varchar(200), Amount decimal(18,2) DEFAULT 0, PricePerUnit decimal(18,2) DEFAULT 0,
  TotalRetailPrice decimal(18,2) DEFAULT 0, TotalPrice decimal(18,2) DEFAULT 0, SalePrice decimal(18,2) DEFAULT 0,
  HasServiceCharge int DEFAULT 0, VATType int DEFAULT 0, MemberDiscount decimal(18,2) DEFAULT 0,
  StaffDiscount decimal(18,2) DEFAULT 0, VoucherDiscount decimal(18,2) DEFAULT 0, CouponDiscount decimal(18,2) DEFAULT 0,
  OtherDiscount decimal(18,2) DEFAULT 0, PriceDiscount decimal(18,2) DEFAULT 0, NPriceDiscount decimal(18,2) DEFAULT 0,
  PricePromoID int DEFAULT 0, PriceNPromoID int DEFAULT 0);
CREATE TABLE recordpromotiondetail (RecordID int, TransactionID int, ComputerID int, PriceGroupID int,
  TotalDiscount decimal(18,2) DEFAULT 0);
CREATE TABLE promotionpricegroup (PriceGroupID int, PromotionPriceName varchar(200));
CREATE TABLE paydetail (TransactionID int, ComputerID int, PayTypeID int, Amount decimal(18,2) DEFAULT 0);
CREATE TABLE paytype (TypeID int, PayType varchar(100));
CREATE TABLE ordertransaction (TransactionID int, ComputerID int, ShopID int, SaleDate date,
  TransactionStatusID int, ReceiptYear int, ReceiptMonth int, ReceiptID int DEFAULT 0, DocType int,
  CloseComputerID int, NoCustomer int DEFAULT 1, TableID int, OpenTime datetime, OpenStaffID int);
CREATE TABLE orderdetail (OrderDetailID int, TransactionID int, ComputerID int, ProductID int, OrderStaffID int,
  OtherFoodName varchar(200), Amount decimal(18,2) DEFAULT 0, Price decimal(18,2) DEFAULT 0);
CREATE TABLE orderdiscountdetail (OrderDetailID int, TransactionID int, ComputerID int,
  TotalRetailPrice decimal(18,2) DEFAULT 0, TotalPrice decimal(18,2) DEFAULT 0, SalePrice decimal(18,2) DEFAULT 0);
CREATE TABLE documenttype (DocumentTypeID int, ComputerID int, LangID int, ShopID int, DocumentTypeHeader varchar(50));
CREATE TABLE summarysalebydate (ProductLevelID int, SaleDate date, SalePrice decimal(18,2) DEFAULT 0);
CREATE TABLE producttargetshop (ProductLevelID int, TargetDate date, Target decimal(18,2) DEFAULT 0);
CREATE TABLE redeempointordertransaction (TransactionID int, ComputerID int, ShopID int, RedeemDate date);
CREATE TABLE redeempointorderdetail (TransactionID int, ComputerID int, ProductID int, Amount decimal(18,2) DEFAULT 0,
  IsCreateVoucherCoupon int DEFAULT 0);
