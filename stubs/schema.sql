-- Stand-in for the host's database: the tables that the stand-ins read, and the stored procedure
-- that Zalvivio calls. Loaded by setup-db.sh; rows are put in by hand or by the tests.
CREATE TABLE IF NOT EXISTS Setup (ClientName varchar(100) NOT NULL);

CREATE TABLE IF NOT EXISTS Store (
    StoreCode int PRIMARY KEY, StoreName varchar(100) NOT NULL,
    Address1 varchar(100) NOT NULL DEFAULT '', Address2 varchar(100) NOT NULL DEFAULT '', Address3 varchar(100) NOT NULL DEFAULT '',
    LandLine varchar(30) NOT NULL DEFAULT '', TINNumber varchar(30) NOT NULL DEFAULT '', DLNumber varchar(30) NOT NULL DEFAULT '',
    Precision int NOT NULL DEFAULT 2, TimeDiff varchar(10));

-- KeyValue is the store code an option is for; KeyName names the option for GetOptionValue4ParamKey.
CREATE TABLE IF NOT EXISTS Options (
    KeyKind int NOT NULL, KeyCode int NOT NULL, KeyName varchar(50) NOT NULL DEFAULT '', KeyValue int NOT NULL, OptionValue varchar(250));

-- A transfer-in received at StoreCode from FromStoreCode.
CREATE TABLE IF NOT EXISTS TransferIn (
    StoreCode int, TransferInSeries varchar(10), TransferInNumber int, FromStoreCode int NOT NULL, TransferInDate date NOT NULL,
    TONumber varchar(20) NOT NULL DEFAULT '', TransactionValidity int NOT NULL DEFAULT 0,
    TotalAmount numeric(12,2) NOT NULL DEFAULT 0, MRPValue numeric(12,2) NOT NULL DEFAULT 0, Remarks varchar(250) NOT NULL DEFAULT '',
    PRIMARY KEY (StoreCode, TransferInSeries, TransferInNumber));

CREATE TABLE IF NOT EXISTS TransferInDetail (
    StoreCode int, TransferInSeries varchar(10), TransferInNumber int, ProductName varchar(100) NOT NULL,
    UnitItemCost numeric(12,2) NOT NULL DEFAULT 0, BatchDescription varchar(30) NOT NULL DEFAULT '', ExpiryDate varchar(10) NOT NULL DEFAULT '',
    PurchaseUnit varchar(20) NOT NULL DEFAULT '', Quantity numeric(12,3) NOT NULL DEFAULT 0, MRP numeric(12,2) NOT NULL DEFAULT 0,
    UnitMRP numeric(12,2) NOT NULL DEFAULT 0, PurchaseTax numeric(5,2) NOT NULL DEFAULT 0, TValue numeric(12,2) NOT NULL DEFAULT 0,
    UnitDescription varchar(30) NOT NULL DEFAULT '',
    FOREIGN KEY (StoreCode, TransferInSeries, TransferInNumber) REFERENCES TransferIn ON DELETE CASCADE);

CREATE OR REPLACE FUNCTION ssp_GetStoreDetails4PrintOut(p_StoreCode text) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "StoreDetails", xmlagg(xmlelement(name "Store", xmlattributes(StoreName AS "StoreName",
        Address1 AS "Address1", Address2 AS "Address2", Address3 AS "Address3", LandLine AS "LandLine",
        TINNumber AS "TINNumber", DLNumber AS "DLNumber"))))::text
    FROM Store WHERE StoreCode = p_StoreCode::int
$$;
