-- Tables that Cylaza.Sysatro.CAS.Domain.InsuranceBLL reads (PostgreSQL).

-- Requests of every kind with their date and one-letter status.
-- REIMB: R request, C process, A acknowledge, T return.
-- PROC (INC_CLOSE), SURG (INS_STATUS), PRE (PREREQSTATUS): N/P pending, S sent, Y completed,
-- A approved, R rejected, I/E internal query asked/replied, Q/D/W external query asked/replied/submitted.
CREATE TABLE ins_request (
    req_id       serial PRIMARY KEY,
    req_type     varchar(5)  NOT NULL,
    req_date     date        NOT NULL,
    status       char(1)     NOT NULL,
    company_code varchar(20) NOT NULL DEFAULT '',
    tpa_code     varchar(20) NOT NULL DEFAULT '',
    doctor_code  varchar(20) NOT NULL DEFAULT '',
    dept_code    varchar(20) NOT NULL DEFAULT '',
    patient_code varchar(20) NOT NULL DEFAULT ''
);

-- Uploaded e-claim files; fstatus '1' marks a resubmission file.
CREATE TABLE eclaim_file (
    file_id     serial PRIMARY KEY,
    file_name   varchar(100)  NOT NULL,
    upload_date date          NOT NULL,
    net_amt     numeric(14,2),
    rec_count   integer,
    fstatus     char(1)       NOT NULL
);

-- Bill lines with their rejected and co-pay amounts.
CREATE TABLE bill_line (
    bill_no      varchar(20)   NOT NULL,
    line_no      integer       NOT NULL,
    bill_date    date          NOT NULL,
    rej          numeric(14,2) NOT NULL DEFAULT 0,
    copay        numeric(14,2) NOT NULL DEFAULT 0,
    company_code varchar(20)   NOT NULL DEFAULT '',
    tpa_code     varchar(20)   NOT NULL DEFAULT '',
    PRIMARY KEY (bill_no, line_no)
);

-- Claims held back from submission or resubmission.
CREATE TABLE held_claim (
    claim_no     varchar(20) PRIMARY KEY,
    claim_date   date        NOT NULL,
    company_code varchar(20) NOT NULL DEFAULT '',
    tpa_code     varchar(20) NOT NULL DEFAULT '',
    resubmission boolean     NOT NULL
);

-- Remittance (REM) and billing (BIL) rejections; rej_stage I initial, F final.
CREATE TABLE rejection (
    rej_id        serial PRIMARY KEY,
    rej_date      date          NOT NULL,
    source        char(3)       NOT NULL,
    rej_stage     char(1)       NOT NULL,
    business_type varchar(20)   NOT NULL DEFAULT '',
    module_code   varchar(20)   NOT NULL DEFAULT '',
    clinic_code   varchar(20)   NOT NULL DEFAULT '',
    customer_code varchar(20)   NOT NULL DEFAULT '',
    doctor_code   varchar(20)   NOT NULL DEFAULT '',
    denial_code   varchar(20),
    claim_amt     numeric(14,2) NOT NULL DEFAULT 0,
    rejected_amt  numeric(14,2) NOT NULL DEFAULT 0
);

CREATE TABLE doctor (
    doc_code   varchar(20) PRIMARY KEY,
    doc_name   varchar(100) NOT NULL,
    spc_desc   varchar(100),
    doc_regno  varchar(40),
    doc_mobile varchar(20),
    exp_date   date
);

-- One row per hospital licence (sender ID).
CREATE TABLE hospital (
    hoc_code  varchar(20)  NOT NULL,
    hoc_name  varchar(100) NOT NULL,
    sender_id varchar(40)  NOT NULL,
    exp_date  date,
    PRIMARY KEY (hoc_code, sender_id)
);

-- CURRENCY: the currency name shown; HOC: this installation's hospital code.
CREATE TABLE setting (
    setting_name  varchar(40) PRIMARY KEY,
    setting_value varchar(100) NOT NULL
);

CREATE TABLE app_user (
    user_code varchar(20) NOT NULL,
    ho_code   varchar(20) NOT NULL,
    grp_key   varchar(20) NOT NULL,
    PRIMARY KEY (user_code, ho_code)
);

-- Widgets a user group sees on a module's dashboard (IN: insurance), in display order.
CREATE TABLE dashboard_setting (
    grp_key       varchar(20) NOT NULL,
    module_code   varchar(5)  NOT NULL,
    dbc_uniqueid  varchar(40) NOT NULL,
    display_order integer     NOT NULL,
    PRIMARY KEY (grp_key, module_code, dbc_uniqueid)
);
