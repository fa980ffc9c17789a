-- The tables of the OP consultation page (PostgreSQL). Safe to apply again: nothing is dropped.

CREATE TABLE IF NOT EXISTS HOSPITAL_SETTINGS (
    DefaultUnitOfTemp varchar(1) NOT NULL,
    EnablePACSButton boolean NOT NULL,
    PacsLink text NOT NULL,
    PacsLinkFormat text NOT NULL,
    PacsUserName text NOT NULL,
    PacsPassword text NOT NULL
);

INSERT INTO HOSPITAL_SETTINGS (DefaultUnitOfTemp, EnablePACSButton, PacsLink, PacsLinkFormat, PacsUserName, PacsPassword)
SELECT 'C', true, 'http://localhost/pacs/viewer?', 'Format-4', 'pacs', 'pacs'
WHERE NOT EXISTS (SELECT 1 FROM HOSPITAL_SETTINGS);

CREATE TABLE IF NOT EXISTS USER_PROFILE (
    US_CODE text PRIMARY KEY,
    UserName text NOT NULL,
    US_PASSWORD text NOT NULL
);

CREATE TABLE IF NOT EXISTS ER_MEDICATION (
    OPN_KEY bigint NOT NULL,
    EditTime timestamp NOT NULL,
    UserName text,
    FullMedicineName text,
    OrderTime text,
    Dosage text,
    UOM text,
    Route text,
    OrderedDoc text,
    CheckedBy text,
    GivenBy text,
    GivenTime text
);

CREATE TABLE IF NOT EXISTS ER_INFUSION (
    OPN_KEY bigint NOT NULL,
    EditTime timestamp NOT NULL,
    FluidName text,
    OrderTime text,
    InfTime text,
    Additives text,
    OrderedDRName text,
    StartTime text,
    EndTime text,
    GivenBy text,
    CheckedBy text
);

CREATE TABLE IF NOT EXISTS CONSULTATION_SIGN (
    PT_NO text NOT NULL,
    VISIT_NO text NOT NULL,
    DO_CODE text NOT NULL REFERENCES USER_PROFILE (US_CODE),
    CV_SL_NO text NOT NULL,
    SIGN_TIME timestamp NOT NULL
);
