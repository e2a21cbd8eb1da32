-- The host's tables, with the columns that Processor/src/SQL.vb reads and writes, for the
-- SQLite files behind the OleDb stand-in (stubs/OleDb). Dates are text 'yyyy-MM-dd HH:mm:ss'.
-- Version 3 (SQL Server, catalogue HCN): a file named by the configuration's Server setting.
CREATE TABLE CM_PATIENT (
    PATIENT_ID INTEGER PRIMARY KEY,
    SURNAME TEXT,
    FIRST_NAME TEXT,
    DOB DATETIME,
    MEDICARE_NO TEXT,
    PHONE_HOME TEXT
);
CREATE TABLE MD_PATHOLOGY (
    PATHOLOGY_ID INTEGER PRIMARY KEY,
    PATIENT_ID INTEGER REFERENCES CM_PATIENT (PATIENT_ID),
    PATIENT_NAME TEXT,
    DOB DATETIME,
    MEDICARE_NO TEXT,
    NOTATION_CODE TEXT,
    CHECKED_DATE DATETIME,
    CHECKED_BY_NAME TEXT,
    TEST_NAME TEXT,
    COMMENT TEXT
);
CREATE TABLE PS_PATIENT_BILLING (
    PATIENT_ID INTEGER PRIMARY KEY REFERENCES CM_PATIENT (PATIENT_ID),
    GENERAL_NOTES TEXT
);
-- Version 2 (FoxPro tables in the folder MDPath): the file mdw2.sqlite in that folder.
CREATE TABLE patients (
    ur_no INTEGER PRIMARY KEY,
    surname TEXT,
    firstname TEXT,
    dob DATETIME,
    mc_no TEXT,
    phone TEXT
);
CREATE TABLE pathol (
    ur_no INTEGER REFERENCES patients (ur_no),
    patname TEXT,
    dob DATETIME,
    mc_no TEXT,
    notation TEXT,
    checkdate DATETIME,
    checkedby TEXT,
    testname TEXT,
    comment TEXT
);
