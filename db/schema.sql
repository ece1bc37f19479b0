-- The tables that the spectacle prescription page reads and writes. Loaded at every start; it
-- creates what is missing and keeps what is there.
CREATE TABLE IF NOT EXISTS doctor (
    do_code  varchar(20) PRIMARY KEY,
    doc_name varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS op_consult (
    opn_key    serial PRIMARY KEY,
    vsc_slno   varchar(20) NOT NULL,
    pt_no      varchar(20) NOT NULL,
    do_code    varchar(20) NOT NULL,
    visit_date date NOT NULL,
    us_code    varchar(20)
);

CREATE TABLE IF NOT EXISTS ip_consult (
    opn_key    serial PRIMARY KEY,
    ip_no      varchar(20) NOT NULL,
    pt_no      varchar(20) NOT NULL,
    do_code    varchar(20) NOT NULL,
    admit_date date NOT NULL,
    cv_slno    varchar(20),
    tr_slno    varchar(20)
);

-- One eye record a visit or admission. eec_status: N new; P, B and D are set by billing, which
-- may also leave it empty.
-- The eec_acc columns hold the refraction accepted elsewhere; the upper-case ones are the legacy
-- (Old) format.
CREATE TABLE IF NOT EXISTS eye_record (
    eye_code         serial PRIMARY KEY,
    pat_type         varchar(1) NOT NULL DEFAULT 'O',
    pt_no            varchar(20) NOT NULL,
    do_code          varchar(20) NOT NULL,
    vsc_slno         varchar(20),
    ip_no            varchar(20),
    opn_key          integer NOT NULL DEFAULT 0,
    eec_date         timestamp NOT NULL DEFAULT now(),
    us_code          varchar(20),
    ho_code          varchar(20),
    eec_status       varchar(1) DEFAULT 'N',
    eec_dvrsph       varchar(10),
    eec_dvrcyl       varchar(10),
    een_dvraxis      varchar(3),
    eec_dvrvision    varchar(10),
    eec_nvrsph       varchar(10),
    eec_nvrcyl       varchar(10),
    een_nvraxis      varchar(3),
    eec_nvrvision    varchar(10),
    eec_dvlsph       varchar(10),
    eec_dvlcyl       varchar(10),
    een_dvlaxis      varchar(3),
    eec_dvlvision    varchar(10),
    eec_nvlsph       varchar(10),
    eec_nvlcyl       varchar(10),
    een_nvlaxis      varchar(3),
    eec_nvlvision    varchar(10),
    eec_increasefact varchar(25),
    eec_bifocals     varchar(30),
    eec_ipd          varchar(6),
    eec_tint         varchar(25),
    eec_advice       varchar(500),
    eec_accodsph     varchar(10),
    eec_accodcyl     varchar(10),
    eec_accodaxis    varchar(3),
    eec_accod        varchar(10),
    eec_accaddod1    varchar(10),
    eec_accaddod2    varchar(10),
    eec_accossph     varchar(10),
    eec_accoscyl     varchar(10),
    eec_accosaxis    varchar(3),
    eec_accos        varchar(10),
    eec_accaddos1    varchar(10),
    eec_accaddos2    varchar(10),
    sphright_plus    varchar(1),
    sp_right_val     varchar(10) NOT NULL DEFAULT '',
    cylright_plus    varchar(1),
    cyl_right_val    varchar(10),
    cyl_right_axis   varchar(3),
    near_right_plus  varchar(1),
    right_near       varchar(10),
    sphleft_plus     varchar(1),
    sp_left_val      varchar(10) NOT NULL DEFAULT '',
    cylleft_plus     varchar(1),
    cyl_left_val     varchar(10),
    cyl_left_axis    varchar(3),
    near_left_plus   varchar(1),
    left_near        varchar(10) NOT NULL DEFAULT ''
);
