-- The IPDashboard database: beds per hospital and in-patient admissions.
-- A stay's length is dischargedate - admitdate in days; dischargedate is empty while the patient is in.
CREATE TABLE IF NOT EXISTS hospital (
    hocode varchar(20) PRIMARY KEY,
    totbed integer NOT NULL
);
CREATE TABLE IF NOT EXISTS admission (
    id serial PRIMARY KEY,
    hocode varchar(20) NOT NULL,
    admitdate date NOT NULL,
    dischargedate date
);
