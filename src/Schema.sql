-- The store database that the transfer print reads (PostgreSQL).
CREATE TABLE Store (
    StoreCode integer PRIMARY KEY,
    StoreName text NOT NULL,
    StoreBrandName text NOT NULL,
    Address1 text, Address2 text, Address3 text, LandLine text, TINNumber text, DLNumber text,
    Precision integer NOT NULL DEFAULT 2,     -- decimal places of amounts
    QtyPrecision integer NOT NULL DEFAULT 0   -- decimal places of quantities
);

CREATE TABLE Setup (ClientName text NOT NULL);

CREATE TABLE MasterOption (
    OptionCode integer,
    StoreCode integer REFERENCES Store,
    Shortname text,
    PRIMARY KEY (OptionCode, StoreCode)
);

CREATE TABLE TransferOut (
    FromStore integer REFERENCES Store,
    ToSeries text,
    ToNumber integer,
    ToStore integer NOT NULL REFERENCES Store,
    ToDate date NOT NULL,
    TransactionValidity integer NOT NULL DEFAULT 0,   -- 1: cancelled
    Remarks text NOT NULL DEFAULT '',
    PRIMARY KEY (FromStore, ToSeries, ToNumber)
);

CREATE TABLE TransferOutDetail (
    FromStore integer,
    ToSeries text,
    ToNumber integer,
    LineNo integer,
    Brand text NOT NULL,
    ProductName text NOT NULL,
    BatchDescription text,
    Quantity numeric NOT NULL,
    ItemCost numeric NOT NULL,
    MRP numeric NOT NULL,
    PRIMARY KEY (FromStore, ToSeries, ToNumber, LineNo),
    FOREIGN KEY (FromStore, ToSeries, ToNumber) REFERENCES TransferOut
);

-- <StoreDetails><Store .../></StoreDetails> for the store; an unset detail is an empty attribute.
CREATE FUNCTION ssp_GetStoreDetails4PrintOut(Code integer) RETURNS text LANGUAGE plpgsql AS $$
DECLARE Details text;
BEGIN
    SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
        StoreName AS "StoreName", StoreBrandName AS "StoreBrandName",
        coalesce(Address1, '') AS "Address1", coalesce(Address2, '') AS "Address2",
        coalesce(Address3, '') AS "Address3", coalesce(LandLine, '') AS "LandLine",
        coalesce(TINNumber, '') AS "TINNumber", coalesce(DLNumber, '') AS "DLNumber")))
    INTO Details FROM Store WHERE StoreCode = Code;
    IF Details IS NULL THEN
        RAISE EXCEPTION 'Store % is not found', Code;
    END IF;
    RETURN Details;
END $$;
