-- The company database's tables that the library reads and writes.
CREATE TABLE Employee (EmployeeID varchar(20) PRIMARY KEY, EmpFName varchar(50), EmpLName varchar(50),
    BQUser integer NOT NULL DEFAULT 0, BillRate double precision NOT NULL DEFAULT 0, CostRate double precision NOT NULL DEFAULT 0);
CREATE TABLE Project (ProjectID varchar(20) PRIMARY KEY, ProjectName varchar(50));
CREATE TABLE Activity (ActivityID varchar(20) PRIMARY KEY, ActivityDescription varchar(50), ActivityBillable integer NOT NULL DEFAULT 0);
-- ControlType 1: a project, 2: an activity.
CREATE TABLE EmployeeControl (EmployeeID varchar(20), ControlID varchar(20), ControlType integer);
-- Security is on once SUPERVISOR has a password.
CREATE TABLE SecurityUser (UserID varchar(20) PRIMARY KEY, Password varchar(50) NOT NULL DEFAULT '');
CREATE TABLE SecuritySettings (UserID varchar(20), ModuleID integer, ModuleSettings varchar(255), ModuleSettingsAsc varchar(255),
    PRIMARY KEY (UserID, ModuleID));
INSERT INTO SecurityUser (UserID, Password) VALUES ('SUPERVISOR', '');
CREATE TABLE TimeEntry (TEDate date, EmployeeID varchar(20), ProjectID varchar(20), ActivityID varchar(20),
    Description varchar(50), Memo text, TEHours double precision, aHours double precision,
    HourlyRate double precision, HourlyCost double precision, Billable integer, IsOverTime boolean, ExtraWork integer,
    Tax1 integer, Tax2 integer, Tax3 integer, StartTime timestamp, StopTime timestamp,
    ShowMemoOnInvoice boolean, ShowMemoOnJournal boolean, IsApproved integer, ApprovalStatus integer);
