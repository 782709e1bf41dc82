-- Schema of the NPA back office; loaded once by run/start when the database is created.

CREATE TABLE npa_system (
    cmp_name    varchar(80) NOT NULL,
    bnk_name    varchar(80) NOT NULL
);

CREATE TABLE npa_branch (
    br_id       varchar(10) PRIMARY KEY,
    br_name     varchar(60) NOT NULL,
    br_cy_id    varchar(3)  NOT NULL,
    br_lang_id  varchar(5)  NOT NULL,
    busns_dt    date        NOT NULL
);

CREATE TABLE npa_product (
    prd_id      varchar(10) PRIMARY KEY,
    prd_desc    varchar(60) NOT NULL
);

CREATE TABLE npa_account (
    br_id       varchar(10) NOT NULL REFERENCES npa_branch,
    prd_id      varchar(10) NOT NULL REFERENCES npa_product,
    acct_id     varchar(20) NOT NULL,
    acct_name   varchar(60) NOT NULL,
    acct_status varchar(10) NOT NULL,   -- REGULAR or NPA
    real_bal    numeric(18,2) NOT NULL,
    shadow_bal  numeric(18,2) NOT NULL,
    npa_date    date,
    npa_amount  numeric(18,2),
    PRIMARY KEY (br_id, prd_id, acct_id)
);

CREATE TABLE npa_job_role (
    job_role    varchar(20) PRIMARY KEY,
    role_name   varchar(60) NOT NULL
);

CREATE TABLE npa_user (
    usr_id      varchar(20) PRIMARY KEY,
    usr_name    varchar(60) NOT NULL,
    job_role    varchar(20) NOT NULL REFERENCES npa_job_role,
    br_id       varchar(10) NOT NULL REFERENCES npa_branch
);

-- Menus: type M is a menu (its link is opened as it is), type S a screen (opened with ACR, MID, SCR, MPT).
CREATE TABLE npa_menu (
    mnu_id        varchar(10) PRIMARY KEY,
    parent_id     varchar(10) REFERENCES npa_menu,
    mnu_type      char(1)     NOT NULL,
    menu_path     varchar(200) NOT NULL,
    link          varchar(200) NOT NULL,
    scr_id        varchar(60),
    scr_acronym   varchar(20) UNIQUE,
    scr_type      varchar(5),
    access_rights varchar(20),
    sort_no       integer     NOT NULL
);

CREATE TABLE npa_role_menu (
    job_role    varchar(20) NOT NULL REFERENCES npa_job_role,
    mnu_id      varchar(10) NOT NULL REFERENCES npa_menu,
    PRIMARY KEY (job_role, mnu_id)
);

CREATE TABLE npa_audit_trail (
    audit_id    serial PRIMARY KEY,
    unique_id   varchar(100) NOT NULL,
    audit_kind  varchar(20) NOT NULL,
    usr_id      varchar(20) NOT NULL,
    mnu_id      varchar(10) NOT NULL,
    audit_dt    date        NOT NULL,
    action      varchar(30) NOT NULL,
    logged_at   timestamp   NOT NULL DEFAULT now()
);

-- Records of the entry screens. Each key has at most one authorised (A), one waiting for
-- approval (U, rec_action N add, M modify, D delete) and one draft (F) row; replaced
-- authorised versions stay as history (H).
CREATE TABLE npa_marking (
    rec_id        serial PRIMARY KEY,
    br_id         varchar(10) NOT NULL,
    prd_id        varchar(10) NOT NULL,
    acct_id       varchar(20) NOT NULL,
    npa_dt        date,
    regularize_dt date,
    npa_amount    numeric(18,2),
    remarks       text,
    applied_dt    timestamp,              -- when Execute or a migration applied it to the account
    rec_status    char(1)     NOT NULL,
    rec_action    char(1),
    maker_id      varchar(20) NOT NULL,
    maker_dt      timestamp   NOT NULL DEFAULT now(),
    checker_id    varchar(20),
    checker_dt    timestamp
);
CREATE UNIQUE INDEX npa_marking_one ON npa_marking (br_id, prd_id, acct_id, rec_status) WHERE rec_status <> 'H';

CREATE TABLE npa_migration (
    rec_id        serial PRIMARY KEY,
    br_id         varchar(10) NOT NULL,
    from_dt       date        NOT NULL,
    to_dt         date        NOT NULL,
    rec_status    char(1)     NOT NULL,
    rec_action    char(1),
    maker_id      varchar(20) NOT NULL,
    maker_dt      timestamp   NOT NULL DEFAULT now(),
    checker_id    varchar(20),
    checker_dt    timestamp
);
CREATE UNIQUE INDEX npa_migration_one ON npa_migration (br_id, from_dt, to_dt, rec_status) WHERE rec_status <> 'H';

CREATE TABLE npa_consolidation (
    rec_id        serial PRIMARY KEY,
    br_id         varchar(10) NOT NULL,
    as_on_dt      date        NOT NULL,
    rec_status    char(1)     NOT NULL,
    rec_action    char(1),
    maker_id      varchar(20) NOT NULL,
    maker_dt      timestamp   NOT NULL DEFAULT now(),
    checker_id    varchar(20),
    checker_dt    timestamp
);
CREATE UNIQUE INDEX npa_consolidation_one ON npa_consolidation (br_id, as_on_dt, rec_status) WHERE rec_status <> 'H';

-- Figures stored by a consolidation run (Execute), one row per branch and as-on date.
CREATE TABLE npa_consolidation_run (
    br_id         varchar(10) NOT NULL,
    as_on_dt      date        NOT NULL,
    npa_count     integer     NOT NULL,
    npa_amount    numeric(18,2) NOT NULL,
    real_bal      numeric(18,2) NOT NULL,
    run_by        varchar(20) NOT NULL,
    run_at        timestamp   NOT NULL DEFAULT now(),
    PRIMARY KEY (br_id, as_on_dt)
);
