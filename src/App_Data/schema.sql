-- The tables of the medicine request status page, for PostgreSQL. Loading this again changes nothing.
CREATE TABLE IF NOT EXISTS patient (
    pt_no varchar(12) PRIMARY KEY,
    pt_name varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS item (
    it_code varchar(12) PRIMARY KEY,
    it_name varchar(100) NOT NULL
);

-- One row per item that a nursing station requested.
CREATE TABLE IF NOT EXISTS ns_med_request (
    req_no integer NOT NULL,
    it_code varchar(12) NOT NULL REFERENCES item,
    pt_no varchar(12) NOT NULL REFERENCES patient,
    ns_code varchar(12) NOT NULL,
    user_code varchar(12) NOT NULL,
    req_date timestamp NOT NULL,
    req_qty numeric(10,2) NOT NULL,
    PRIMARY KEY (req_no, it_code)
);

-- One row per batch of a requested item on a pharmacy bill; accepted once the station takes it.
CREATE TABLE IF NOT EXISTS ph_bill_line (
    bmc_slno varchar(20) NOT NULL,
    req_no integer NOT NULL,
    it_code varchar(12) NOT NULL,
    batch_no varchar(20) NOT NULL,
    bill_qty numeric(10,2) NOT NULL,
    bill_date timestamp NOT NULL,
    accepted boolean NOT NULL DEFAULT FALSE,
    PRIMARY KEY (bmc_slno, req_no, it_code, batch_no),
    FOREIGN KEY (req_no, it_code) REFERENCES ns_med_request
);

-- Outpatient consultations; one stays editable until it is closed.
CREATE TABLE IF NOT EXISTS op_consult (
    visit_no varchar(20) NOT NULL,
    pt_no varchar(12) NOT NULL REFERENCES patient,
    do_code varchar(12) NOT NULL,
    closed boolean NOT NULL DEFAULT FALSE,
    PRIMARY KEY (visit_no, pt_no, do_code)
);
