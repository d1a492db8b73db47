-- Schema and seed data of the patient portal's database (SQLite). The site makes its database
-- file from this script when the file is missing. Dates of the seed's leave, block, holiday and
-- booking are counted from the day the database is made.

CREATE TABLE Hospital (HospitalSlno INTEGER PRIMARY KEY, HospitalCode TEXT NOT NULL UNIQUE, HospitalName TEXT, HospitalAddress1 TEXT, HospitalAddress2 TEXT,
    HospitalAddress3 TEXT, HospitalAddress4 TEXT, HospitalPhone TEXT, HospitalEmail TEXT, CentralHospital TEXT);
CREATE TABLE MultiHospital (MH_Code TEXT PRIMARY KEY, MultiHospitalName TEXT, Location TEXT, Active TEXT, MHN_MAXFUTUREAPPOINTDAYS INTEGER);
CREATE TABLE HospitalSettings (AppointmentMode INTEGER, TimeformatCAS TEXT, FtpImagePath TEXT, WebImagePath TEXT);
CREATE TABLE Users (USC_CODE TEXT PRIMARY KEY, USC_NAME TEXT, USC_STATUS TEXT);
CREATE TABLE PortalSettings (PSC_MHCODE TEXT PRIMARY KEY, PSC_PAYGATEWAY TEXT, PSC_PAYMENT TEXT, PSN_APPGRACEDAY INTEGER, PSC_DISTRIBUTED TEXT,
    PSC_DEFPORTALUSCODE TEXT, PSC_APPFEETYPE TEXT, PSN_APPAMOUNT NUMERIC);
CREATE TABLE PortalMessage (PMC_KEY TEXT PRIMARY KEY, PMC_MESSAGE TEXT);
CREATE TABLE ImagePath (IPC_KEY TEXT PRIMARY KEY, IPC_PATH TEXT);
CREATE TABLE Salutation (SaCode TEXT PRIMARY KEY, SaAlias TEXT, Active TEXT);
CREATE TABLE Nationality (NC_CODE TEXT PRIMARY KEY, NCC_NATION TEXT);
CREATE TABLE Region (RG_CODE TEXT PRIMARY KEY, RGC_DESC TEXT);
CREATE TABLE Religion (RELIGIONCODE TEXT PRIMARY KEY, RELIGION TEXT);
CREATE TABLE Occupation (OccupationCode TEXT PRIMARY KEY, OccupationName TEXT);
CREATE TABLE MaritalStatus (MaritalStatusCode TEXT PRIMARY KEY, MaritalStatus TEXT);
CREATE TABLE Speciality (SpCode TEXT PRIMARY KEY, SpName TEXT, Active TEXT);
CREATE TABLE Doctor (DO_CODE TEXT PRIMARY KEY, DocName TEXT, SpCode TEXT, Active TEXT, DOC_NOTINAPPOIMENT TEXT, DOC_ENABLEWEBAPP TEXT,
    DON_WEBTIMEAPPCOUNT INTEGER, DOC_TELECONSULT TEXT, DOC_IMAGEPATH TEXT, DOC_PROFILE TEXT);
-- The hospitals a doctor works at, with the web bookings a user may hold a day, the
-- non-consulting days (e.g. 'SUN,SAT') and the video consultation fee there.
CREATE TABLE DoctorHospital (DO_CODE TEXT, MH_Code TEXT, DON_WEBTIMEAPPCOUNT INTEGER, DOC_NONCON TEXT, DON_TELEFEE NUMERIC, PRIMARY KEY (DO_CODE, MH_Code));
-- Weekly slot schedule: WeekDay MON..SUN, times HH:mm.
CREATE TABLE Schedule (ScheduleCode TEXT PRIMARY KEY, DO_CODE TEXT, MH_Code TEXT, WeekDay TEXT, FromTime TEXT, ToTime TEXT, BreakStart TEXT, BreakEnd TEXT,
    SlotDuration INTEGER, ScheduleTitle TEXT, OPDC_CODE TEXT);
CREATE TABLE ConsultSession (CS_CODE TEXT PRIMARY KEY, CSC_DESC TEXT, CSN_STIME DATETIME, CSN_ETIME DATETIME);
-- Token sessions: SSN_TOTAL tokens in all; the web offers SSN_INETTOKEN of them from SSN_INETSTART by SSN_ADVSTEP;
-- a token takes SSN_DURATION minutes from the session's start.
CREATE TABLE DoctorSession (DO_CODE TEXT, CS_CODE TEXT, SSC_MHCODE TEXT, SSN_TOTAL INTEGER, SSN_INETTOKEN INTEGER, SSN_ADVSTEP INTEGER, SSN_INETSTART INTEGER,
    SSN_DURATION INTEGER, SSN_ADVBOOK INTEGER, DOD_CON_STARTDT DATETIME, PRIMARY KEY (DO_CODE, CS_CODE, SSC_MHCODE));
CREATE TABLE DoctorLeave (DO_CODE TEXT, MH_Code TEXT, LeaveDate DATETIME, CS_CODE TEXT, CSN_STIME DATETIME, CSN_ETIME DATETIME, DOC_REMARKS TEXT);
CREATE TABLE Holiday (MH_Code TEXT, HOD_DATE DATETIME, HOC_DESC TEXT);
CREATE TABLE AppBlock (AB_DoctorCode TEXT, AB_MHCode TEXT, AB_Date DATETIME, AB_AppFrom DATETIME, AB_AppTo DATETIME, AB_SessionCode TEXT,
    APN_FROMTOKEN INTEGER, APN_TOTOKEN INTEGER);
CREATE TABLE Patient (PtNo TEXT PRIMARY KEY, PatientName TEXT, SalutationCode TEXT, Gender TEXT, Dob DATETIME, PTC_MOBILE TEXT, PTC_LOPHONE TEXT,
    PTC_EMAIL TEXT, LoAdd1 TEXT, LoAdd2 TEXT, LoAdd3 TEXT, LoAdd4 TEXT, City TEXT, LoPin TEXT, PrAdd1 TEXT, PrAdd2 TEXT, PrAdd3 TEXT, PrAdd4 TEXT,
    PrPin TEXT, Nationality TEXT, Religion TEXT, Occupation TEXT, MaritalStatus TEXT, PatientPhoto TEXT, SchemeCode TEXT, MultiHospitalCode TEXT);
CREATE TABLE PortalUser (PUN_SLNO INTEGER PRIMARY KEY, PUC_USERNAME TEXT UNIQUE, PUC_PASSWORD TEXT, PUC_EMAIL TEXT, PUC_DISPNAME TEXT, PUC_PTNO TEXT,
    PUN_BALANCE NUMERIC);
-- Patients linked to a portal user: a hospital patient (PT_NO) or a family member (PPN_MEMBERSLNO) with its own details.
CREATE TABLE PortalPatient (PPL_SLNO INTEGER PRIMARY KEY, PUN_SLNO INTEGER, PT_NO TEXT, PPN_MEMBERSLNO INTEGER, PPN_ACTIVE INTEGER, PTC_PTNAME TEXT,
    PTC_NAME TEXT, PTC_MOBILE TEXT, PTC_LOPHONE TEXT, PTC_EMAIL TEXT, SA_CODE TEXT, PTC_ADD1 TEXT, PTD_DOB DATETIME, PTC_SEX TEXT);
CREATE TABLE PortalUserDefault (PUN_SLNO INTEGER, PT_NO TEXT, PUC_DOCODE TEXT);
-- Fees: TYP AD admin, CN consultation, RN registration; FeesColumn "amount,percent,...,fixed" of the discount.
CREATE TABLE AppFee (AF_MHCODE TEXT, AF_MODULE TEXT, AF_DOCODE TEXT, AF_CONSULTTYPE TEXT, TYP TEXT, PD_CODE TEXT, FEE NUMERIC, FeesColumn TEXT, AF_FROMDATE DATETIME);
CREATE TABLE Appointment (ApBk_SLNO INTEGER PRIMARY KEY AUTOINCREMENT, ApBk_DoctorCode TEXT, ApBk_PtNo TEXT, ApBk_PtName TEXT, ApBk_PtMobile TEXT,
    ApBk_PtPhone TEXT, ApBk_PtEmail TEXT, ApBk_PtSalutationCode TEXT, ApBk_PtAddress TEXT, AppBk_Dob DATETIME, AppBk_Gender TEXT, ApBk_AppDate DATETIME,
    ApBk_AppFrom DATETIME, ApBk_AppTo DATETIME, ApBk_ScheduleSerial TEXT, ApBk_AppMode INTEGER, ApBk_AppToken INTEGER, ApBk_SessionCode TEXT,
    ApBk_OPDCode TEXT, ApBk_AppHospitalCode TEXT, ApBk_LocalHospitalCode TEXT, ApBk_AppArrivalMark TEXT, ApBk_AppCancel TEXT, ApBk_AppCancelRemark TEXT,
    ApBk_AppRemarks TEXT, ApBk_AppUserCode TEXT, ApBk_AppStandBy TEXT, ApBk_AppFromModule TEXT, ApBk_Appteleconsultation TEXT, PortalUserCode INTEGER,
    MemberSlno INTEGER, UserCode TEXT);
CREATE TABLE PortalFund (PF_SLNO INTEGER PRIMARY KEY, ApBk_SLNO INTEGER, PtNo TEXT, MH_Code TEXT, PUN_SLNO INTEGER, UserCode TEXT, NetBalance NUMERIC, PF_DATE DATETIME);

INSERT INTO Hospital VALUES (1, 'MH01', 'Riverside General Hospital', '12 Harbour Road', 'Marine Drive', 'Kochi', 'Kerala 682001', '0484 2100100',
    'care@riverside.example', 'Y');
INSERT INTO MultiHospital VALUES ('MH01', 'Riverside General Hospital', 'KOCHI', 'Y', 30), ('MH02', 'Lakeview Clinic', 'CHENNAI', 'Y', 14),
    ('MH03', 'Old Town Clinic', 'KOCHI', 'N', 30);
INSERT INTO HospitalSettings VALUES (0, '24', '', '');
INSERT INTO Users VALUES ('PORTAL', 'Patient Portal', 'A');
INSERT INTO PortalSettings VALUES ('MH01', 'N', 'N', 1, 'N', 'PORTAL', 'D', 100), ('MH02', 'N', 'N', 1, 'N', 'PORTAL', 'D', 100);
INSERT INTO PortalMessage VALUES ('PATIENT PORTAL DOCTOR MESSAGE', 'No more web appointments can be booked with this doctor on this day.');
INSERT INTO ImagePath VALUES ('PatientApp', '..');
INSERT INTO Salutation VALUES ('MR', 'Mr.', 'Y'), ('MRS', 'Mrs.', 'Y'), ('MS', 'Ms.', 'Y'), ('MST', 'Master', 'Y'), ('BABY', 'Baby of', 'N');
INSERT INTO Nationality VALUES ('IN', 'Indian'), ('LK', 'Sri Lankan'), ('OT', 'Other');
INSERT INTO Region VALUES ('EKM', 'Ernakulam'), ('TVM', 'Thiruvananthapuram'), ('CHN', 'Chennai');
INSERT INTO Religion VALUES ('HIN', 'Hindu'), ('CHR', 'Christian'), ('MUS', 'Muslim'), ('OTH', 'Other');
INSERT INTO Occupation VALUES ('SAL', 'Salaried'), ('BUS', 'Business'), ('STU', 'Student'), ('RET', 'Retired');
INSERT INTO MaritalStatus VALUES ('S', 'Single'), ('M', 'Married'), ('W', 'Widowed');
INSERT INTO Speciality VALUES ('GEN', 'General Medicine', 'Y'), ('CAR', 'Cardiology', 'Y'), ('PED', 'Paediatrics', 'Y'), ('DER', 'Dermatology', 'N');
INSERT INTO Doctor VALUES
    ('D001', 'Anil Kumar', 'GEN', 'Y', 'N', 'Y', 3, 'Y', 'D001.png', 'Consultant physician, 15 years in general and family medicine.'),
    ('D002', 'Beena Thomas', 'CAR', 'Y', 'N', 'Y', 3, 'N', NULL, 'Interventional cardiologist.'),
    ('D003', 'Charles Mathew', 'PED', 'Y', 'N', 'Y', 3, 'N', NULL, NULL),
    ('D004', 'Deepa Nair', 'GEN', 'Y', 'N', 'N', 3, 'N', NULL, NULL);
INSERT INTO DoctorHospital VALUES ('D001', 'MH01', 3, '', 250), ('D002', 'MH01', 3, 'SUN,SAT', 0), ('D004', 'MH01', 3, '', 0),
    ('D001', 'MH02', 3, '', 250), ('D003', 'MH02', 3, 'SUN', 0);
WITH Days(d) AS (VALUES ('MON'), ('TUE'), ('WED'), ('THU'), ('FRI'), ('SAT'), ('SUN'))
INSERT INTO Schedule SELECT 'S1' || d, 'D001', 'MH01', d, '09:00', '12:00', '11:00', '11:15', 15, 'Morning OP', 'OP1' FROM Days;
WITH Days(d) AS (VALUES ('MON'), ('TUE'), ('WED'), ('THU'), ('FRI'))
INSERT INTO Schedule SELECT 'S2' || d, 'D002', 'MH01', d, '14:00', '16:00', NULL, NULL, 20, 'Afternoon OP', 'OP2' FROM Days;
WITH Days(d) AS (VALUES ('MON'), ('TUE'), ('WED'), ('THU'), ('FRI'), ('SAT'))
INSERT INTO Schedule SELECT 'S3' || d, 'D003', 'MH02', d, '09:00', '11:00', NULL, NULL, 30, 'Paediatric OP', 'OP3' FROM Days;
WITH Days(d) AS (VALUES ('MON'), ('TUE'), ('WED'), ('THU'), ('FRI'), ('SAT'), ('SUN'))
INSERT INTO Schedule SELECT 'S4' || d, 'D001', 'MH02', d, '15:00', '17:00', NULL, NULL, 30, 'Evening OP', 'OP4' FROM Days;
INSERT INTO ConsultSession VALUES ('MOR', 'Morning Session', '2000-01-01 09:00:00', '2000-01-01 12:00:00'),
    ('EVE', 'Evening Session', '2000-01-01 16:00:00', '2000-01-01 18:00:00');
INSERT INTO DoctorSession VALUES ('D001', 'MOR', 'MH01', 20, 5, 1, 1, 10, 5, NULL), ('D001', 'EVE', 'MH01', 10, 3, 2, 1, 15, 3, NULL),
    ('D002', 'MOR', 'MH01', 10, 4, 1, 1, 10, 4, NULL), ('D003', 'MOR', 'MH02', 12, 4, 1, 1, 15, 4, NULL);
INSERT INTO DoctorLeave VALUES ('D001', 'MH01', date('now', 'localtime', '+3 day') || ' 00:00:00', 'MOR',
    date('now', 'localtime', '+3 day') || ' 10:00:00', date('now', 'localtime', '+3 day') || ' 11:00:00', 'Attending a conference');
INSERT INTO AppBlock VALUES ('D001', 'MH01', date('now', 'localtime', '+4 day') || ' 00:00:00', date('now', 'localtime', '+4 day') || ' 09:30:00',
    date('now', 'localtime', '+4 day') || ' 10:00:00', 'EVE', 1, 2);
INSERT INTO Holiday VALUES ('MH01', date('now', 'localtime', '+5 day') || ' 00:00:00', 'Founders Day');
INSERT INTO Patient (PtNo, PatientName, SalutationCode, Gender, Dob, PTC_MOBILE, PTC_LOPHONE, PTC_EMAIL, LoAdd1, City, SchemeCode, MultiHospitalCode) VALUES
    ('MH01000001', 'Ravi Menon', 'MR', 'M', '1980-06-15 00:00:00', '9847000001', '0484 2200001', 'ravi@example.com', '5 Park Lane', 'EKM', 'GEN', 'MH01'),
    ('MH01000002', 'Suresh Pillai', 'MR', 'M', '1975-01-20 00:00:00', '9847000002', NULL, 'suresh@example.com', '9 Canal Road', 'EKM', 'GEN', 'MH01');
INSERT INTO PortalUser VALUES (1, 'ravi', 'ravi@123', 'ravi@example.com', 'Ravi Menon', 'MH01000001', 500);
INSERT INTO PortalPatient VALUES (1, 1, 'MH01000001', NULL, 1, 'Ravi Menon', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
    (2, 1, NULL, 1, 1, 'Meera Menon', 'Meera Menon', '9847000003', NULL, 'meera@example.com', 'MS', '5 Park Lane', '2015-04-12 00:00:00', 'F'),
    (3, 1, 'MH01000002', NULL, 0, 'Suresh Pillai', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO PortalUserDefault VALUES (1, 'MH01000001', 'D001');
INSERT INTO AppFee VALUES ('MH01', 'PATIENTPORTAL', NULL, NULL, 'AD', 'ADM', 50, NULL, '2020-01-01 00:00:00'),
    ('MH01', 'PATIENTPORTAL', NULL, NULL, 'CN', 'CON', 300, '300,10,0,0,0,0,0,0', '2020-01-01 00:00:00'),
    ('MH01', 'PATIENTPORTAL', NULL, NULL, 'RN', 'REG', 20, NULL, '2020-01-01 00:00:00'),
    ('MH02', 'PATIENTPORTAL', NULL, NULL, 'AD', 'ADM', 40, NULL, '2020-01-01 00:00:00'),
    ('MH02', 'PATIENTPORTAL', NULL, NULL, 'CN', 'CON', 200, '200,0,0,0,0,0,0,50', '2020-01-01 00:00:00');
-- Another patient's booking with Dr. Anil Kumar two days on, at 09:15.
INSERT INTO Appointment (ApBk_DoctorCode, ApBk_PtNo, ApBk_PtName, ApBk_AppDate, ApBk_AppFrom, ApBk_AppTo, ApBk_ScheduleSerial, ApBk_AppMode, ApBk_AppToken,
    ApBk_SessionCode, ApBk_AppHospitalCode, ApBk_LocalHospitalCode, ApBk_AppCancel, ApBk_AppUserCode, ApBk_AppFromModule) VALUES
    ('D001', 'MH01000002', 'Suresh Pillai', date('now', 'localtime', '+2 day') || ' 00:00:00', date('now', 'localtime', '+2 day') || ' 09:15:00',
     date('now', 'localtime', '+2 day') || ' 09:15:00', 'S1', 0, 3, '', 'MH01', 'MH01', 'N', 'FRONTDESK', 'OP');
