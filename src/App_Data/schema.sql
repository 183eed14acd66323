-- The tables that the laundry print page reads. The full application's laundry entry screens fill them.
CREATE TABLE hospital (ho_code varchar(10) PRIMARY KEY, ho_name varchar(100) NOT NULL, ho_address varchar(200) NOT NULL DEFAULT '');

-- item_type: '1' uniform, anything else others.
CREATE TABLE laundry_item (itemcode varchar(20) PRIMARY KEY, itemname varchar(100) NOT NULL, item_type char(1) NOT NULL);
CREATE TABLE department (dpc_code varchar(20) PRIMARY KEY, dpc_desc varchar(100) NOT NULL);
-- ouc_type: 'N' nursing station, 'T' theatre, 'O' other outlet.
CREATE TABLE outlet (ouc_code varchar(20) PRIMARY KEY, ouc_desc varchar(100) NOT NULL, ouc_type char(1) NOT NULL CHECK (ouc_type IN ('N', 'T', 'O')));

-- lln_location: 'M' the main store (lln_code ''), 'D' a department, 'O' an outlet.
CREATE TABLE laundry_stock (
    lln_location char(1) NOT NULL CHECK (lln_location IN ('M', 'D', 'O')),
    lln_code varchar(20) NOT NULL DEFAULT '',
    itemcode varchar(20) NOT NULL REFERENCES laundry_item,
    lln_stock numeric(12, 2) NOT NULL,
    PRIMARY KEY (lln_location, lln_code, itemcode));

-- Laundry issue/return documents: irc_type 'D' a department, else the outlet irc_code; irc_transtype 'I' issue, 'R' return.
CREATE TABLE issue_receipt_hdr (
    ho_code varchar(10) NOT NULL REFERENCES hospital,
    irn_serial integer NOT NULL,
    ird_refdate date NOT NULL,
    irc_type char(1) NOT NULL CHECK (irc_type IN ('D', 'N', 'T', 'O')),
    irc_code varchar(20) NOT NULL,
    irc_transtype char(1) NOT NULL CHECK (irc_transtype IN ('I', 'R')),
    irc_remarks varchar(500),
    PRIMARY KEY (ho_code, irn_serial));
CREATE TABLE issue_receipt_dtl (
    ho_code varchar(10) NOT NULL,
    irn_serial integer NOT NULL,
    irn_list_serial integer NOT NULL,
    itemcode varchar(20) NOT NULL REFERENCES laundry_item,
    quantity integer NOT NULL,
    remarks varchar(500) NOT NULL DEFAULT '',
    PRIMARY KEY (ho_code, irn_serial, irn_list_serial),
    FOREIGN KEY (ho_code, irn_serial) REFERENCES issue_receipt_hdr);

-- Uniform issue/return documents with a vendor: transtype 'I' issue to the vendor, 'R' return from it.
CREATE TABLE vendor (vendor_code varchar(20) PRIMARY KEY, vendorname varchar(100) NOT NULL);
CREATE TABLE uniform_vendor_hdr (
    uirvn_serial integer PRIMARY KEY,
    uirvd_refdate date NOT NULL,
    vendor_code varchar(20) NOT NULL REFERENCES vendor,
    transtype char(1) NOT NULL CHECK (transtype IN ('I', 'R')),
    uirvc_remarks varchar(500));
CREATE TABLE uniform_vendor_dtl (
    uirvn_serial integer NOT NULL REFERENCES uniform_vendor_hdr,
    slno integer NOT NULL,
    itemcode varchar(20) NOT NULL REFERENCES laundry_item,
    quantity integer NOT NULL,
    washrate numeric(12, 2) NOT NULL,
    ironingrate numeric(12, 2) NOT NULL,
    PRIMARY KEY (uirvn_serial, slno));

-- Dress-making requests to a tailor; raw material in metres.
CREATE TABLE tailor (tailor_code varchar(20) PRIMARY KEY, tailorname varchar(100) NOT NULL);
CREATE TABLE dress_making_hdr (
    dmrn_serial integer PRIMARY KEY,
    dmrd_refdate date NOT NULL,
    tailor_code varchar(20) NOT NULL REFERENCES tailor,
    dmrc_remarks varchar(500));
CREATE TABLE dress_making_dtl (
    dmrn_serial integer NOT NULL REFERENCES dress_making_hdr,
    slno integer NOT NULL,
    itemcode varchar(20) NOT NULL REFERENCES laundry_item,
    raw_material_qty numeric(12, 2) NOT NULL,
    requiredqty integer NOT NULL,
    tailoringrate numeric(12, 2) NOT NULL,
    PRIMARY KEY (dmrn_serial, slno));
