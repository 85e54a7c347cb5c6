-- The pharmacy store's tables: settings, suppliers, items, pending indent lines and the
-- purchase orders made from them, with a few sample rows for store S01 of hospital H01.
CREATE TABLE hospital_settings (
    ho_code varchar(10) PRIMARY KEY,
    hon_decimal integer,
    hon_inventorydecimal integer
);
CREATE TABLE po_settings (
    st_code varchar(10),
    ho_code varchar(10),
    psn_poexpday integer,
    psn_povaliditydays integer,
    PRIMARY KEY (st_code, ho_code)
);
CREATE TABLE supplier (
    su_code varchar(10) PRIMARY KEY,
    suc_name varchar(200) NOT NULL,
    poc_delivery varchar(100)
);
CREATE TABLE tax (
    tx_code varchar(10) PRIMARY KEY,
    txc_desc varchar(50)
);
CREATE TABLE item (
    it_code varchar(10) PRIMARY KEY,
    itc_desc varchar(200) NOT NULL,
    mcc_alias varchar(50),
    tx_code varchar(10) REFERENCES tax,
    itc_purtype varchar(10),
    itc_fretype varchar(10)
);
CREATE TABLE pending_indent (
    st_code varchar(10) NOT NULL,
    in_no varchar(20) NOT NULL,
    itn_slno integer NOT NULL,
    it_code varchar(10) NOT NULL REFERENCES item,
    su_code varchar(10) NOT NULL REFERENCES supplier,
    or_date date NOT NULL,
    qu_no integer,
    quc_slno integer,
    inc_slno integer,
    itn_strip numeric(12, 3),
    itn_pack numeric(12, 3),
    itn_mrp numeric(12, 4),
    itn_originalmrp numeric(12, 4),
    orn_phqoh numeric(12, 3) NOT NULL DEFAULT 0,
    orn_qoh numeric(12, 3) NOT NULL DEFAULT 0,
    orn_reorder numeric(12, 3) NOT NULL DEFAULT 0,
    orn_manual numeric(12, 3) NOT NULL DEFAULT 0,
    orn_free numeric(12, 3) NOT NULL DEFAULT 0,
    pdn_rate numeric(12, 4) NOT NULL DEFAULT 0,
    PRIMARY KEY (st_code, in_no, itn_slno)
);
CREATE TABLE purchase_order (
    po_no serial PRIMARY KEY,
    st_code varchar(10) NOT NULL,
    su_code varchar(10) NOT NULL,
    po_date timestamp NOT NULL DEFAULT now(),
    amount numeric(14, 4),
    delivery varchar(100),
    payment numeric(14, 4),
    remark varchar(500),
    despatch varchar(200),
    expected_date timestamp,
    expiry_date timestamp
);
CREATE TABLE purchase_order_line (
    po_no integer NOT NULL REFERENCES purchase_order,
    it_code varchar(10) NOT NULL,
    category varchar(50),
    st_code varchar(10),
    in_no varchar(20),
    itn_slno integer,
    qu_no integer,
    quc_slno integer,
    inc_slno integer,
    tx_code varchar(10),
    mrp numeric(12, 4),
    org_mrp numeric(12, 4),
    strip_qty numeric(12, 3),
    pack_qty numeric(12, 3),
    purchase_type varchar(10),
    free_type varchar(10),
    phqoh numeric(12, 3),
    qoh numeric(12, 3),
    reorder numeric(12, 3),
    order_manual numeric(12, 3),
    free_qty numeric(12, 3),
    rate numeric(12, 4),
    ord_date date
);

INSERT INTO hospital_settings VALUES ('H01', 2, 3);
INSERT INTO po_settings VALUES ('S01', 'H01', 7, 30);
INSERT INTO supplier VALUES ('SU1', 'ACME PHARMA DISTRIBUTORS', 'IMMEDIATE'), ('SU2', 'CITY MEDICALS', 'WITHIN 2 DAYS');
INSERT INTO tax VALUES ('T5', 'GST 5%');
INSERT INTO item VALUES ('IT1', 'PARACETAMOL 500MG TAB', 'TAB', 'T5', 'STRIP', 'STRIP'),
    ('IT2', 'AMOXICILLIN 250MG CAP', 'CAP', 'T5', 'STRIP', 'STRIP'),
    ('IT3', 'SALINE 500ML', 'IV', 'T5', 'NOS', 'NOS');
INSERT INTO pending_indent (st_code, in_no, itn_slno, it_code, su_code, or_date, qu_no, quc_slno, inc_slno, itn_strip, itn_pack,
    itn_mrp, itn_originalmrp, orn_phqoh, orn_qoh, orn_reorder, orn_manual, pdn_rate) VALUES
    ('S01', 'IN1', 1, 'IT1', 'SU1', '2026-12-01', 11, 1, 1, 10, 1, 25, 25, 40, 20, 50, 10, 18.5),
    ('S01', 'IN1', 2, 'IT2', 'SU1', '2026-12-01', 11, 2, 2, 10, 1, 60, 60, 5, 5, 30, 20, 42.25),
    ('S01', 'IN2', 1, 'IT1', 'SU1', '2026-12-02', 11, 1, 1, 10, 1, 25, 25, 40, 20, 50, 5, 18.5),
    ('S01', 'IN2', 2, 'IT3', 'SU2', '2026-12-02', 12, 1, 3, 1, 1, 35, 35, 100, 80, 60, 30, 28),
    ('S01', 'IN2', 3, 'IT2', 'SU2', '2026-12-02', NULL, NULL, 4, 10, 1, 60, 60, 5, 5, 30, 10, 44);
