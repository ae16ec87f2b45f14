-- Register.mdb: the school's register, shared by all academic years, as SQLite for the Jet
-- stand-in. Only the tables and columns that solleNex reads or writes. School queries read
-- StudentRegister, StaffRegister and BloodGroupMaster through Jet's "[path\Register.mdb;pwd=..].Table".
-- Build: sqlite3 Register.mdb < Register.sql

-- School name parts are stored encrypted (mdlPassword.Encrypt).
CREATE TABLE School (FirstName TEXT, SecondName TEXT, Place TEXT);
-- Description "2024-2025" selects School2024.mdb.
CREATE TABLE AcademicYear (AcademicYearID INTEGER PRIMARY KEY, Description TEXT COLLATE NOCASE);
CREATE TABLE Users (UserID INTEGER PRIMARY KEY, Name TEXT COLLATE NOCASE, UPassword TEXT, UserPowerID INTEGER);
-- getParams/setParams/parameterNewEntry (mdlDatabase).
CREATE TABLE Params (ParamKey TEXT COLLATE NOCASE PRIMARY KEY, ParamValue TEXT, Description TEXT, ParamType TEXT, ModuleName TEXT);
-- Menu modules and their licence values (designMenu, setOptionals); both stored encrypted.
CREATE TABLE Settings (Menu TEXT, MenuValue TEXT, MenuOrder INTEGER);
CREATE TABLE SystemSettings (APPName TEXT COLLATE NOCASE, FormName TEXT COLLATE NOCASE, Settings TEXT COLLATE NOCASE, SValue TEXT);

-- Registers of every student and staff member the school has had.
CREATE TABLE StudentRegister (AdmissionNo INTEGER PRIMARY KEY, DOB DATETIME, FatherName TEXT COLLATE NOCASE,
  MotherName TEXT COLLATE NOCASE, BloodGroupId INTEGER, LeaveCourse TEXT COLLATE NOCASE);
CREATE TABLE StaffRegister (StaffID INTEGER PRIMARY KEY, Name TEXT COLLATE NOCASE, Gender TEXT COLLATE NOCASE, DOB DATETIME,
  DateOfLeaving DATETIME, UserID INTEGER);
CREATE TABLE BloodGroupMaster (BloodGroupId INTEGER PRIMARY KEY, BloodGroup TEXT COLLATE NOCASE);
