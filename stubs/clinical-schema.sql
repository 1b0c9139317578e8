-- Stand-in for the practice's clinical database (PostgreSQL): only the tables and columns that the measure queries read.
create table patient (
    PATIENT_ID integer primary key,
    PATIENT_LNAME varchar(60),
    PATIENT_FNAME varchar(60),
    PATIENT_DOB date,
    PATIENT_SEX char(1),
    PATIENT_ACTIVE char(1),
    PATIENT_EXCLUDE_CLIN_SEARCH char(1)
);
create table MEDICAL_HISTORY (
    PATIENT_ID integer references patient,
    MED_CODE varchar(60)
);
-- Each patient's last blood pressure reading.
create table VW_LAST_BP (
    PATIENT_ID integer primary key references patient,
    SYSTOLIC integer,
    DIASTOLIC integer,
    VDATE date
);
create table patient_measurements (
    PATIENT_ID integer references patient,
    PAT_MEA_DATE date,
    PAT_MEA_GPCODE varchar(20),
    PAT_MEA_LAST_MEASURE char(1),
    PAT_MEA_NUM1 numeric
);
create table BILL (
    BILL_ID integer primary key,
    BILL_PATIENT_ID integer references patient,
    BILL_DATE date
);
create table SERVICE_BILL_ITEM (
    BILL_ID integer references BILL,
    BILL_ITEM_SERVICE_CODE varchar(20)
);
create table PD_PATIENT_OBSERVATION_REQUEST (
    PD_PORQ_ID integer primary key,
    PATIENT_ID integer references patient
);
create table PD_PATIENT_OBSERVATION_RESULT (
    PD_PORQ_ID integer references PD_PATIENT_OBSERVATION_REQUEST,
    PATIENT_OR_OBX_OBS_IDEN varchar(20),
    PATIENT_OR_OBX_OBS_IDEN_TEXT varchar(100),
    PATIENT_OBS_DATE date
);
create table PATIENT_VACC_CARE_PLAN (
    PVCP_ID integer primary key,
    PATIENT_ID integer references patient,
    PVCP_VM_NAME varchar(60),
    PVCP_DATE_COMPLETED date
);
create table PATIENT_S_A_HABIT (
    PATIENT_ID integer references patient,
    PATIENT_SMOKING_HABIT varchar(30),
    PATIENT_ALCOHOL_ASSESSMENT_DT date
);
