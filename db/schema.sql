-- The store's tables behind the business layer, with the settings rows that the page reads.
CREATE TABLE hospital (
    ho_code varchar(10) PRIMARY KEY,
    hospitalname text NOT NULL,
    hospitaladdress1 text, hospitaladdress2 text, hospitaladdress3 text, hospitaladdress4 text,
    hospitalphone text, hospitalemail text,
    hon_decimal int NOT NULL DEFAULT 2,
    hon_inventorydecimal int NOT NULL DEFAULT 2
);

-- register_type 'U' words amounts in thousands and millions, any other in thousands, lakhs and crores.
CREATE TABLE store_settings (
    register_type char(1) NOT NULL,
    currancy text NOT NULL,
    coinnotation text NOT NULL
);

CREATE TABLE supplier (
    su_code varchar(10) PRIMARY KEY,
    suc_name text NOT NULL,
    suc_email text,
    suc_add1 text, suc_add2 text, suc_add3 text, suc_add4 text
);

-- po_status 'A': approved; po_mail_status 'Y' once mailed to the supplier.
CREATE TABLE purchase_order (
    po_cslno serial PRIMARY KEY,
    po_no text NOT NULL,
    po_date date NOT NULL,
    ho_code varchar(10) NOT NULL REFERENCES hospital,
    su_code varchar(10) NOT NULL REFERENCES supplier,
    po_status char(1) NOT NULL DEFAULT 'A',
    po_mail_status char(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE purchase_order_detail (
    pdn_slno serial PRIMARY KEY,
    po_cslno int NOT NULL REFERENCES purchase_order,
    itc_desc text NOT NULL,
    pdn_qty numeric(12, 2) NOT NULL,
    pdn_rate numeric(12, 2) NOT NULL,
    pdn_value numeric(14, 2)
);

-- The signature image put on the mails that a user sends.
CREATE TABLE purchase_signature (
    user_code varchar(20) PRIMARY KEY,
    sig bytea
);

INSERT INTO hospital VALUES ('H001', 'City Hospital', '12 Main Road', 'Fort', 'Kochi', 'Kerala', '0484 2345678', 'store@cityhospital.example', 2, 2);
INSERT INTO store_settings VALUES ('I', 'Rupees', 'Paise');
