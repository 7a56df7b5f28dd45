-- The shop database that the internal-sale invoice print reads: the tables with the columns that
-- the print's replies and filters name, and the five procedures it calls.

CREATE TABLE Store (
    StoreCode integer PRIMARY KEY,
    StoreName text NOT NULL,
    StoreBrandName text NOT NULL DEFAULT '',
    Address1 text, Address2 text, Address3 text, CityName text, Pincode text,
    LandLine text, Fax text, Email text, TINNumber text, CSTNumber text,
    Precision integer NOT NULL DEFAULT 2
);

CREATE TABLE Customer (
    CustomerCode integer PRIMARY KEY,
    CustomerName text NOT NULL
);

CREATE TABLE BillHeader (
    StoreCode integer NOT NULL REFERENCES Store,
    BillDate date NOT NULL,
    BillSeries text NOT NULL,
    BillNumber integer NOT NULL,
    BillType integer NOT NULL,
    CustomerCode text NOT NULL DEFAULT '0',
    OrderReference text, LRNumber text, LRDate date, NoofCases integer, DeliveryDate date,
    Transport text, DueDate date, DiscountAmount numeric(12,2), TotalVAT numeric(12,2),
    ROD numeric(12,2), BillAmount numeric(12,2), AdditionalInformation text,
    PRIMARY KEY (StoreCode, BillDate, BillSeries, BillNumber)
);

CREATE TABLE BillDetail (
    StoreCode integer NOT NULL,
    BillDate date NOT NULL,
    BillSeries text NOT NULL,
    BillNumber integer NOT NULL,
    SNo integer NOT NULL,
    IsBilledItem boolean NOT NULL,
    ProductCode text NOT NULL, ProductFullName text NOT NULL, UnitDescription text NOT NULL,
    Quantity integer NOT NULL, MRP numeric(12,2) NOT NULL, Rate numeric(12,2) NOT NULL,
    PDiscountPer numeric(5,2) NOT NULL, PDiscountAmt numeric(12,2) NOT NULL, Discount numeric(12,2) NOT NULL,
    Tax numeric(5,2) NOT NULL, TaxAmount numeric(12,2) NOT NULL, TransactionAmount numeric(12,2) NOT NULL,
    PRIMARY KEY (StoreCode, BillDate, BillSeries, BillNumber, SNo),
    FOREIGN KEY (StoreCode, BillDate, BillSeries, BillNumber) REFERENCES BillHeader
);

CREATE TABLE DocBy (DocByCode integer PRIMARY KEY, DocByName text NOT NULL);
CREATE TABLE Area (AreaCode integer PRIMARY KEY, AreaName text NOT NULL);

CREATE TABLE DCHeaderOtherInfo (
    StoreCode integer NOT NULL,
    BillDate date NOT NULL,
    BillSeries text NOT NULL,
    BillNumber integer NOT NULL,
    DocByCode integer NOT NULL DEFAULT 0,
    Destination integer NOT NULL DEFAULT 0,
    PRIMARY KEY (StoreCode, BillDate, BillSeries, BillNumber),
    FOREIGN KEY (StoreCode, BillDate, BillSeries, BillNumber) REFERENCES BillHeader
);

CREATE TABLE OptionGroup (OptionGroupDescription text PRIMARY KEY);
CREATE TABLE OptionParameter (ParameterKey text PRIMARY KEY);
CREATE TABLE NumberSeries (SeriesName text PRIMARY KEY);

-- The header of a bill of the given type, or a message when there is none.
CREATE FUNCTION ssp_BillCopyHeader4Print("BDate" timestamp, "BSeries" text, "BNumber" integer, "SCode" integer, "BType" integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(
        (SELECT xmlelement(name "BillInfo", xmlelement(name "BillHeader", xmlattributes(
            h.CustomerCode AS "CustomerCode", h.OrderReference AS "OrderReference", h.LRNumber AS "LRNumber",
            h.LRDate AS "LRDate", h.NoofCases AS "NoofCases", h.DeliveryDate AS "DeliveryDate",
            h.Transport AS "Transport", h.DueDate AS "DueDate", h.DiscountAmount AS "DiscountAmount",
            h.TotalVAT AS "TotalVAT", h.ROD AS "ROD", h.BillAmount AS "BillAmount",
            h.AdditionalInformation AS "AdditionalInformation")))::text
         FROM BillHeader h
         WHERE h.StoreCode = "SCode" AND h.BillDate = "BDate"::date AND h.BillSeries = "BSeries"
           AND h.BillNumber = "BNumber" AND h.BillType = "BType"),
        format('No bill %s%s of %s at store %s', "BSeries", "BNumber", "BDate"::date, "SCode"))
$$;

-- The lines of a bill of the given type in SNo order, or a message when there is none.
CREATE FUNCTION ssp_BillCopyDetail4Print("BDate" timestamp, "BSeries" text, "BNumber" integer, "SCode" integer, "BType" integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(
        (SELECT xmlelement(name "BillInfo", xmlagg(xmlelement(name "Product", xmlattributes(
            d.SNo AS "SNo", d.IsBilledItem AS "IsBilledItem", d.ProductCode AS "ProductCode",
            d.ProductFullName AS "ProductFullName", d.UnitDescription AS "UnitDescription",
            d.Quantity AS "Quantity", d.MRP AS "MRP", d.Rate AS "Rate", d.PDiscountPer AS "PDiscountPer",
            d.PDiscountAmt AS "PDiscountAmt", d.Discount AS "Discount", d.Tax AS "Tax",
            d.TaxAmount AS "TaxAmount", d.TransactionAmount AS "TransactionAmount")) ORDER BY d.SNo))::text
         FROM BillDetail d JOIN BillHeader h USING (StoreCode, BillDate, BillSeries, BillNumber)
         WHERE d.StoreCode = "SCode" AND d.BillDate = "BDate"::date AND d.BillSeries = "BSeries"
           AND d.BillNumber = "BNumber" AND h.BillType = "BType"
         HAVING count(*) > 0),
        format('No lines for bill %s%s of %s at store %s', "BSeries", "BNumber", "BDate"::date, "SCode"))
$$;

-- A store's details. The code comes as a number or as text.
CREATE FUNCTION ssp_GetStoreDetails4PrintOut(code anyelement)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(
        (SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
            s.StoreName AS "StoreName", s.StoreBrandName AS "StoreBrandName", s.Address1 AS "Address1",
            s.Address2 AS "Address2", s.Address3 AS "Address3", s.CityName AS "CityName",
            s.Pincode AS "Pincode", s.LandLine AS "LandLine", s.Fax AS "Fax", s.Email AS "Email",
            s.TINNumber AS "TINNumber", s.CSTNumber AS "CSTNumber", s.Precision AS "Precision")))::text
         FROM Store s WHERE s.StoreCode::text = trim(code::text)),
        format('No store %s', code))
$$;

-- A customer's details.
CREATE FUNCTION ssp_GetCustomerDetails4PrintOut(code anyelement)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce(
        (SELECT xmlelement(name "CustomerDetails", xmlelement(name "Customer", xmlattributes(
            c.CustomerCode AS "CustomerCode", c.CustomerName AS "CustomerName")))::text
         FROM Customer c WHERE c.CustomerCode::text = trim(code::text)),
        format('No customer %s', code))
$$;

-- The tax lines of a bill: its lines grouped by tax rate, with the tax amounts summed.
CREATE FUNCTION ssp_GetTaxBreakup4WSBillPrint("BDate" timestamp, "BSeries" text, "BNumber" integer, "SCode" integer)
RETURNS TABLE ("Description" text, "TaxAmount" numeric) LANGUAGE sql STABLE AS $$
    SELECT 'VAT @ ' || trim_scale(d.Tax) || '%', sum(d.TaxAmount)
    FROM BillDetail d
    WHERE d.StoreCode = "SCode" AND d.BillDate = "BDate"::date AND d.BillSeries = "BSeries" AND d.BillNumber = "BNumber"
    GROUP BY d.Tax
    ORDER BY d.Tax
$$;
