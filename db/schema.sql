-- Schema and seed data of the registration page; the start loads it into a new database.

CREATE TABLE salutation (
    sa_code   varchar(10) PRIMARY KEY,
    sa_alias  varchar(20) NOT NULL,
    sac_sex   char(1),
    sa_order  integer NOT NULL DEFAULT 0
);

CREATE TABLE nationality (
    nc_code            varchar(10) PRIMARY KEY,
    ncc_nation         varchar(60) NOT NULL,
    ncc_country        varchar(60) NOT NULL,
    ncc_mobcode        varchar(6),
    ncn_mobtotallength integer
);

CREATE TABLE patienttype (
    pt_code  varchar(10) PRIMARY KEY,
    ptc_desc varchar(60) NOT NULL
);

CREATE TABLE language (
    lg_code     varchar(10) PRIMARY KEY,
    lgc_desc    varchar(60) NOT NULL,
    lgc_default char(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE maritalstatus (
    ms_code  varchar(10) PRIMARY KEY,
    msc_desc varchar(60) NOT NULL
);

CREATE TABLE religion (
    rl_code  varchar(10) PRIMARY KEY,
    rlc_desc varchar(60) NOT NULL
);

-- Districts (Emirates).
CREATE TABLE district (
    dt_code  varchar(10) PRIMARY KEY,
    dtc_desc varchar(60) NOT NULL
);

-- Fields that a screen requires.
CREATE TABLE mandatoryfield (
    mdc_screen varchar(60) NOT NULL,
    mdc_field  varchar(60) NOT NULL,
    PRIMARY KEY (mdc_screen, mdc_field)
);

-- One row: the default nationality, the national ID format, the last patient number given and its length.
CREATE TABLE regsettings (
    opc_nation           varchar(60) NOT NULL,
    opc_nationalidformat varchar(50) NOT NULL,
    opn_lastptno         integer NOT NULL,
    opn_ptnolength       integer NOT NULL
);

CREATE TABLE patient (
    pt_no              varchar(20) PRIMARY KEY,
    ptc_ptname         varchar(120) NOT NULL,
    ptc_firstname      varchar(35),
    ptc_middlename     varchar(35),
    ptc_lastname       varchar(35),
    sa_code            varchar(10) REFERENCES salutation,
    ptc_sex            char(1),
    ptd_dob            date,
    ptn_yearage        integer,
    ptn_monthage       integer,
    ptn_dayage         integer,
    ptc_loadd1         varchar(60),
    ptc_loadd2         varchar(60),
    ptc_loadd3         varchar(60),
    ptc_loadd4         varchar(60),
    ptc_lopin          varchar(20),
    ptc_lophone        varchar(30),
    ptc_dtcode         varchar(10),
    ptc_nationality    varchar(60),
    nc_code            varchar(10),
    ptc_mobile         varchar(30),
    ptc_ptmobilenccode varchar(10) REFERENCES nationality,
    ms_code            varchar(10),
    rl_code            varchar(10),
    sc_code            varchar(10),
    bg_code            varchar(10),
    ptc_cncode         varchar(10),
    ptc_language       varchar(10),
    lg_code            varchar(10),
    ptc_civilcardno    varchar(50),
    pt_code            varchar(10),
    ptc_pttype         varchar(10),
    ptc_refclinicptno  varchar(20),
    ptc_foreigner      char(1) NOT NULL DEFAULT 'N',
    mh_code            varchar(10),
    ptc_ent            char(1),
    us_code            varchar(20),
    ptd_regdate        timestamp NOT NULL DEFAULT now()
);

CREATE TABLE patientpassport (
    pt_no              varchar(20) PRIMARY KEY REFERENCES patient,
    cfc_passportno     varchar(40) NOT NULL,
    cfd_passportexpiry date,
    nc_code            varchar(10)
);

-- A patient edit: the values before and after, then a detail row per changed field.
CREATE TABLE patienteditlog (
    edl_id          serial PRIMARY KEY,
    pt_no           varchar(20) NOT NULL REFERENCES patient,
    bmc_slno        varchar(20),
    ptc_oldptname   varchar(120), ptc_newptname   varchar(120),
    ptc_oldsacode   varchar(10),  ptc_newsacode   varchar(10),
    ptc_oldsex      char(1),      ptc_newsex      char(1),
    ptd_olddob      date,         ptd_newdob      date,
    ptn_oldyearage  varchar(3),   ptn_newyearage  varchar(3),
    ptn_oldmonthage varchar(3),   ptn_newmonthage varchar(3),
    ptn_olddayage   varchar(3),   ptn_newdayage   varchar(3),
    ptc_oldloadd1   varchar(60),
    ptc_oldloadd2   varchar(60),
    ptc_oldloadd3   varchar(60),  ptc_newloadd3   varchar(60),
    ptc_oldloadd4   varchar(60),
    ptc_oldptcode   varchar(10),  ptc_newptcode   varchar(10),
    ptc_oldmscode   varchar(10),
    ptc_oldsccode   varchar(10),
    ptc_oldlanguage varchar(10),  ptc_newlanguage varchar(10),
    ptc_oldpttype   varchar(10),
    ptc_oldlopin    varchar(20),
    ptc_oldlophone  varchar(30),
    ptc_oldbgcode   varchar(10),
    ptd_transdate   timestamp NOT NULL,
    us_code         varchar(20),
    ptc_screen      varchar(30),
    ptc_module      varchar(10)
);

CREATE TABLE patienteditdetllog (
    edl_id         integer NOT NULL REFERENCES patienteditlog,
    edc_column     varchar(40) NOT NULL,
    edc_columndesc varchar(60),
    edc_valueold   varchar(120),
    edc_valuenew   varchar(120)
);

INSERT INTO salutation (sa_code, sa_alias, sac_sex, sa_order) VALUES
    ('MR', 'Mr.', 'M', 1), ('MRS', 'Mrs.', 'F', 2), ('MS', 'Ms.', 'F', 3), ('BABY', 'Baby', NULL, 4);

INSERT INTO nationality (nc_code, ncc_nation, ncc_country, ncc_mobcode, ncn_mobtotallength) VALUES
    ('AE', 'EMIRATI', 'UNITED ARAB EMIRATES', '971', 12),
    ('IN', 'INDIAN', 'INDIA', '91', 12),
    ('PH', 'FILIPINO', 'PHILIPPINES', '63', 12),
    ('GB', 'BRITISH', 'UNITED KINGDOM', '44', 12);

INSERT INTO patienttype (pt_code, ptc_desc) VALUES ('GEN', 'GENERAL'), ('INS', 'INSURANCE'), ('STF', 'STAFF');

INSERT INTO language (lg_code, lgc_desc, lgc_default) VALUES ('EN', 'ENGLISH', 'Y'), ('AR', 'ARABIC', 'N'), ('HI', 'HINDI', 'N');

INSERT INTO maritalstatus (ms_code, msc_desc) VALUES ('S', 'SINGLE'), ('M', 'MARRIED');

INSERT INTO religion (rl_code, rlc_desc) VALUES ('ISL', 'ISLAM'), ('CHR', 'CHRISTIANITY'), ('HIN', 'HINDUISM');

INSERT INTO district (dt_code, dtc_desc) VALUES ('AUH', 'ABU DHABI'), ('DXB', 'DUBAI'), ('SHJ', 'SHARJAH');

-- 'NEW REGISTATION (BILLING)' is the screen name that the register and update handlers look up.
INSERT INTO mandatoryfield (mdc_screen, mdc_field) VALUES
    ('NEW REGISTATION (BILLING)', 'FIRSTNAME'),
    ('NEW REGISTATION (BILLING)', 'ptc_sex'),
    ('NEW REGISTATION (BILLING)', 'PTD_DOB'),
    ('NEW REGISTATION (BILLING)', 'LG_CODE'),
    ('OP NEW REGISTRATION', 'Lastname'),
    ('OP NEW REGISTRATION', 'ptc_mobile');

INSERT INTO regsettings (opc_nation, opc_nationalidformat, opn_lastptno, opn_ptnolength) VALUES
    ('EMIRATI', '999-9999-9999999-9', 1, 8);

INSERT INTO patient (pt_no, ptc_ptname, ptc_firstname, ptc_middlename, ptc_lastname, sa_code, ptc_sex, ptd_dob,
    ptn_yearage, ptn_monthage, ptn_dayage, ptc_loadd2, ptc_loadd3, ptc_dtcode, ptc_nationality, nc_code, ptc_mobile,
    ptc_ptmobilenccode, ms_code, rl_code, ptc_cncode, ptc_language, lg_code, ptc_civilcardno, pt_code, ptc_foreigner)
VALUES ('00000001', 'AHMED  SALEM', 'AHMED', '', 'SALEM', 'MR', 'M', '1985-03-12', 0, 0, 0, 'DUBAI', 'AL BARSHA 1',
    'DXB', 'EMIRATI', 'AE', '971501234567', 'AE', 'M', 'ISL', 'AE', 'EN', 'EN', '784-1985-1234567-1', 'GEN', 'N');
