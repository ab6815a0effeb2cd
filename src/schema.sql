-- The tables and columns of the time-entry database that the back end reads and writes.
CREATE TABLE Security (UserID text PRIMARY KEY, Password text, SecName text);
CREATE TABLE SecuritySettings (SecName text, ModuleID integer, Settings text, PRIMARY KEY (SecName, ModuleID));
CREATE TABLE Employee (EmployeeID text PRIMARY KEY, EmpFName text, EmpLName text, BQUser integer DEFAULT 0,
    BillRate double precision DEFAULT 0, CostRate double precision DEFAULT 0);
CREATE TABLE Project (ProjectID text PRIMARY KEY, ProjectName text);
CREATE TABLE Activity (ActivityID text PRIMARY KEY, ActivityDescription text, ActivityBillable boolean DEFAULT false);
CREATE TABLE EmployeeControl (EmployeeID text, ControlType integer, ControlID text);
CREATE TABLE TimeEntry (EmployeeID text, ProjectID text, ActivityID text, TEDate timestamp, TEHours double precision,
    aHours double precision, Description text, Memo text, Billable boolean, IsOverTime boolean, ExtraWork double precision,
    Tax1 double precision, Tax2 double precision, Tax3 double precision, BillRate double precision, CostRate double precision,
    StartTime text, StopTime text, ShowMemoOnInvoice boolean, ShowMemoOnJournal boolean, IsApproved integer, ApprovalStatus integer);
