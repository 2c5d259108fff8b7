-- The EMR database that AjaxRequest.aspx reads: its schema and sample rows for patient P1001.
-- start.sh loads this file at every start, so each statement may run again.
CREATE DATABASE IF NOT EXISTS emr;
USE emr;
CREATE TABLE IF NOT EXISTS doctor (
    do_code VARCHAR(20) PRIMARY KEY,
    do_name VARCHAR(100) NOT NULL
);
CREATE TABLE IF NOT EXISTS allergy (
    pt_no VARCHAR(20) NOT NULL,
    allergy VARCHAR(100) NOT NULL,
    PRIMARY KEY (pt_no, allergy)
);
CREATE TABLE IF NOT EXISTS antenatal_visit (
    opn_key INT PRIMARY KEY,
    pt_no VARCHAR(20) NOT NULL,
    do_code VARCHAR(20) NOT NULL,
    visit_date DATE NOT NULL,
    gestation_weeks INT,
    weight_kg DECIMAL(4,1),
    blood_pressure VARCHAR(10),
    fetal_heart_rate INT,
    remarks VARCHAR(200)
);
INSERT IGNORE INTO doctor VALUES ('DR01', 'Dr. Anita Rao'), ('DR02', 'Dr. Meera Iyer');
INSERT IGNORE INTO allergy VALUES ('P1001', 'Penicillin'), ('P1001', 'Latex');
INSERT IGNORE INTO antenatal_visit VALUES
    (101, 'P1001', 'DR01', '2026-06-02', 12, 58.5, '110/70', NULL, 'Dating scan normal'),
    (102, 'P1001', 'DR01', '2026-08-04', 21, 61.0, '112/72', 148, 'Anomaly scan normal'),
    (103, 'P1001', 'DR02', '2026-09-15', 27, 63.2, '118/76', 144, 'Glucose test advised'),
    (104, 'P1001', 'DR01', '2026-10-13', 31, 64.8, '120/78', 140, 'Iron and folic acid continued');
CREATE USER IF NOT EXISTS 'emr'@'localhost' IDENTIFIED BY 'emr';
GRANT SELECT ON emr.* TO 'emr'@'localhost';
