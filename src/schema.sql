-- The Visit Closing page's tables on PostgreSQL, which stands in for the Oracle server that the
-- page's criteria are written for, and the master rows the page needs to open.

-- Oracle's TRUNC(date) in the page's criteria.
CREATE OR REPLACE FUNCTION trunc(timestamp) RETURNS date AS 'SELECT $1::date' LANGUAGE sql IMMUTABLE;

CREATE TABLE hospital (
    mh_code    varchar(10) PRIMARY KEY,
    mh_name    varchar(100) NOT NULL,
    mh_decimal integer NOT NULL DEFAULT 2
);

CREATE TABLE hospitalsettings (
    hs_webimagepath varchar(200) NOT NULL
);

CREATE TABLE opparameter (
    mh_code            varchar(10) PRIMARY KEY REFERENCES hospital,
    opn_visitclosedays integer DEFAULT 0
);

CREATE TABLE users (
    us_code  varchar(15) PRIMARY KEY,
    usc_name varchar(100) NOT NULL
);

CREATE TABLE usermenu (
    mh_code        varchar(10) REFERENCES hospital,
    us_code        varchar(15) REFERENCES users,
    cmenu_module   varchar(10),
    cmenu_uniqueid varchar(50),
    PRIMARY KEY (mh_code, us_code, cmenu_module, cmenu_uniqueid)
);

CREATE TABLE salutation (
    sa_code   varchar(5) PRIMARY KEY,
    sac_alias varchar(10) NOT NULL
);

CREATE TABLE patient (
    pt_no      varchar(10) PRIMARY KEY,
    sa_code    varchar(5) REFERENCES salutation,
    ptc_ptname varchar(100) NOT NULL,
    pt_photo   varchar(100)
);

CREATE TABLE doctor (
    do_code varchar(10) PRIMARY KEY,
    do_name varchar(100) NOT NULL
);

CREATE TABLE closingreason (
    rs_code  varchar(5) PRIMARY KEY,
    rsc_desc varchar(100) NOT NULL
);

-- A visit; it stays open while it has no close entry.
CREATE TABLE visitkey (
    vsc_slno   varchar(20) PRIMARY KEY,
    vsc_mhcode varchar(10) NOT NULL REFERENCES hospital,
    pt_no      varchar(10) NOT NULL REFERENCES patient,
    do_code    varchar(10) NOT NULL REFERENCES doctor,
    vsd_date   timestamp NOT NULL,
    remarks    varchar(50)
);

-- The visit's detail rows, each with the user who registered it.
CREATE TABLE visitmast (
    vsd_slno varchar(20) PRIMARY KEY,
    vsc_slno varchar(20) NOT NULL REFERENCES visitkey,
    mh_code  varchar(10) NOT NULL REFERENCES hospital,
    vsd_date timestamp NOT NULL,
    us_code  varchar(15) NOT NULL REFERENCES users
);

CREATE TABLE opbill (
    rp_no     varchar(20) PRIMARY KEY,
    vsc_slno  varchar(20) NOT NULL REFERENCES visitkey,
    pt_no     varchar(10) NOT NULL REFERENCES patient,
    do_code   varchar(10) NOT NULL REFERENCES doctor,
    rp_type   varchar(50) NOT NULL,
    rpd_date  timestamp NOT NULL,
    counter   varchar(20),
    netamt    numeric(12, 3) NOT NULL,
    insured   char(1) NOT NULL DEFAULT 'N',
    us_code   varchar(15) REFERENCES users,
    collected char(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE opreceipt (
    rpc_slno varchar(20) PRIMARY KEY,
    rp_no    varchar(20) NOT NULL REFERENCES opbill,
    rpc_cnt  varchar(10) NOT NULL,
    rpc_code varchar(10) NOT NULL
);

CREATE TABLE visitclose (
    vc_slno         serial PRIMARY KEY,
    mh_code         varchar(10) NOT NULL,
    vsc_slno        varchar(20) NOT NULL REFERENCES visitkey,
    vsd_slno        varchar(20),
    pt_no           varchar(10),
    do_code         varchar(10),
    rpc_cnt         varchar(10),
    rpc_code        varchar(10),
    rpc_slno        varchar(20),
    opc_slno_cash   varchar(10),
    opc_slno_credit varchar(10),
    rs_code         varchar(5) NOT NULL REFERENCES closingreason,
    remarks         varchar(50),
    bill_status     char(1) NOT NULL,
    closed_uscode   varchar(15),
    closed_date     timestamp NOT NULL,
    ip              varchar(50)
);

INSERT INTO hospital VALUES ('H1', 'Main Hospital', 2);
INSERT INTO hospitalsettings VALUES ('..\Img');
INSERT INTO opparameter VALUES ('H1', 3);
INSERT INTO users VALUES ('ADMIN', 'Administrator');
INSERT INTO usermenu VALUES ('H1', 'ADMIN', 'OP', 'ALLOW_VISIT_CLOSE');
INSERT INTO salutation VALUES ('1', 'Mr.'), ('2', 'Mrs.'), ('3', 'Ms.');
INSERT INTO closingreason VALUES ('R1', 'Patient did not turn up'), ('R2', 'Consultation over'), ('R3', 'Other');
