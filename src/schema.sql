-- Tables and stored functions that the internal purchase receipt print reads (PostgreSQL).

CREATE TABLE stores (
    store_code integer PRIMARY KEY,
    outlet_ownership integer NOT NULL DEFAULT 0,
    store_brand_name text NOT NULL DEFAULT '',
    address2 text NOT NULL DEFAULT '',
    address3 text NOT NULL DEFAULT '',
    pincode text NOT NULL DEFAULT ''
);

CREATE TABLE products (
    product_code integer PRIMARY KEY,
    product_name text NOT NULL DEFAULT ''
);

CREATE TABLE internal_purchase_headers (
    id integer PRIMARY KEY,
    store_code integer NOT NULL,
    txn_date date NOT NULL,
    series text NOT NULL,
    number integer NOT NULL,
    remarks text NOT NULL DEFAULT '',
    transaction_validity integer NOT NULL DEFAULT 0,
    UNIQUE (store_code, txn_date, series, number)
);

CREATE TABLE internal_purchase_lines (
    header_id integer NOT NULL REFERENCES internal_purchase_headers,
    line_no integer NOT NULL,
    product_code integer NOT NULL REFERENCES products,
    style text NOT NULL DEFAULT '',
    size_code text NOT NULL DEFAULT '',
    quantity integer NOT NULL,
    mrp numeric(12, 2) NOT NULL,
    PRIMARY KEY (header_id, line_no)
);

-- Store options, keyed by a first key, the option's id and the store.
CREATE TABLE options (
    first_key integer NOT NULL,
    option_id integer NOT NULL,
    store_code integer NOT NULL,
    option_value text NOT NULL,
    PRIMARY KEY (first_key, option_id, store_code)
);

-- <BillInfo><BillHeader .../></BillInfo> of one transaction, with the totals of its lines.
CREATE FUNCTION ssp_GetBillCopyHeader4Print4Mirevio(gDate timestamp, gSeries text, gNumber integer, SCode integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT xmlelement(name "BillInfo", xmlelement(name "BillHeader", xmlattributes(
        h.series AS "GRNSeries", h.number AS "GRNNumber", h.txn_date AS "GRNDate",
        coalesce(sum(l.mrp * l.quantity), 0) AS "MRPValue", coalesce(sum(l.quantity), 0) AS "TotalQuantity",
        h.remarks AS "Remarks", h.transaction_validity AS "TransactionValidity")))::text
    FROM internal_purchase_headers h LEFT JOIN internal_purchase_lines l ON l.header_id = h.id
    WHERE h.txn_date = gDate::date AND h.series = gSeries AND h.number = gNumber AND h.store_code = SCode
    GROUP BY h.id
$$;

-- <BillDetails><BillDetail .../>...</BillDetails>: the transaction's lines in line order.
CREATE FUNCTION ssp_GetBillCopyDetail4Print4Mirevio(gDate timestamp, gSeries text, gNumber integer, SCode integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT xmlelement(name "BillDetails", xmlagg(xmlelement(name "BillDetail", xmlattributes(
        l.product_code AS "ProductCode", p.product_name AS "ProductName", l.style AS "Attribute1",
        l.size_code AS "Attribute2", l.quantity AS "Quantity", l.mrp AS "MRP")) ORDER BY l.line_no))::text
    FROM internal_purchase_headers h
    JOIN internal_purchase_lines l ON l.header_id = h.id
    JOIN products p ON p.product_code = l.product_code
    WHERE h.txn_date = gDate::date AND h.series = gSeries AND h.number = gNumber AND h.store_code = SCode
$$;

-- <StoreDetails><Store .../></StoreDetails> of one store; nothing for an unknown store.
CREATE FUNCTION ssp_GetStoreDetails4PrintOut(SCode integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
        s.outlet_ownership AS "OutletOwnership", s.store_brand_name AS "StoreBrandName",
        s.address2 AS "Address2", s.address3 AS "Address3", s.pincode AS "Pincode")))::text
    FROM stores s WHERE s.store_code = SCode
$$;
