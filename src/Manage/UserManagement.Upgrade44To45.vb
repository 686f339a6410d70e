' Upgrades an existing database schema from the 4.4 layout to 4.5 by adding payroll-related
' tables, widening several remarks columns and writing the new version. One shared routine reads
' the stored version. Only when it matches the expected old string does it send a fixed series of
' DDL statements chosen by DBTypeCode, one statement per execution through a single reused
' OleDbCommand. Each dialect branch creates the same ten tables, each with its own way of
' producing keys. After the branch, a permission row is added and the version row is rewritten
' last, so a database already at the new version is left untouched by later calls.
Imports System.Data.OleDb
Namespace Manage
Partial Public Class UserManagement
    Inherits DatabaseConnection


    ''' <summary>
    ''' Runs the whole 4.4-to-4.5 step in one call, with no parameters and no return value. Callers
    ''' can invoke it without checking anything first, because the stored-version test inside
    ''' decides whether anything happens. Statements run in a fixed order: the version read, then
    ''' the branch-specific DDL, then the permission insert, and finally the version stamp.
    ''' </summary>
    Public Shared Sub UPdateVersion44to45()
        ' setupDB is called first, before the command and table are prepared and before any helper
        ' that touches the database is used.
        setupDB()
        Dim MyDataTable As DataTable
        Dim MyCommand As OleDbCommand
        ' Starts empty so that, when MasterSettings returns no rows, the comparison below fails
        ' and no schema change is made.
        Dim strVersion As String = ""
        ' One command object is reused for every statement below. Only CommandText changes between
        ' executions, so each DDL statement is sent and executed on its own rather than as a
        ' batch.
        MyCommand = New OleDbCommand
        MyCommand.CommandText = "select Version from MasterSettings"
        MyDataTable = New DataTable

        ' Fills MyDataTable with the Version column of MasterSettings. Only the first row is read
        ' below, so any additional rows play no part in the check.
        MyTableFill(MyCommand, MyDataTable)
        If MyDataTable.Rows.Count > 0 Then
            strVersion = MyDataTable.Rows(0)("Version")
        End If
        ' An exact match with the old version string is required. A database at any other version,
        ' or one whose version could not be read, skips straight to the disposal at the end with
        ' nothing executed. Because the last step inside this block rewrites the value, a second
        ' call finds the new version and does nothing.
        If strVersion = "eTimeTrackLite 4.4" Then
            ' Chooses the SQL dialect. If DBTypeCode matches none of the three cases, no table is
            ' created or altered, but the permission insert and version update after End Select
            ' still run.
            Select Case DBTypeCode

                ' Oracle branch. Each of the ten tables is set up in three steps: a CREATE TABLE
                ' with a NUMBER(10,0) key declared NOT NULL and a named primary key constraint,
                ' then a BEFORE INSERT trigger that supplies the key, then ALTER TRIGGER ...
                ' ENABLE. The table must exist before its trigger, because the trigger body
                ' selects from it.
                Case "123"
                    ''Oracle
                    MyCommand.CommandText = "CREATE TABLE EMPLOYEEPAYDETAILS(EMPLOYEEPAYDETAILID NUMBER(10,0) NOT NULL ENABLE, EMPLOYEEID NUMBER(10,0), PAYMENTTYPE VARCHAR2(255), PANCARDNUMBER VARCHAR2(255), BANKNAME VARCHAR2(255), BANKACCOUNTNUMBER VARCHAR2(255) , ISCECODE VARCHAR2(255), PFNUMBER VARCHAR2(255) , ESICNUMBER VARCHAR2(255), PFSCHEME VARCHAR2(255) , CONSTRAINT EMPLOYEEPAYDETAILS_PK PRIMARY KEY (EMPLOYEEPAYDETAILID))"
                    MyExecuteNonQuery(MyCommand)

                    ' The trigger fires only when an insert leaves the key NULL, and sets it to
                    ' the current maximum plus one; NVL turns the MAX of an empty table into 0.
                    ' For example, the first row gets NVL(NULL,0)+1 = 1, and with rows 1, 2 and 7
                    ' present the next row gets 8. A key supplied explicitly is kept as given. The
                    ' doubled quotes in the VB string become single double quotes in the SQL, so
                    ' the trigger and table names are quoted identifiers written in uppercase.
                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_EMPLOYEEPAYDETAILS"" BEFORE insert on ""EMPLOYEEPAYDETAILS"" for each row  WHEN (new.EMPLOYEEPAYDETAILID IS NULL) begin SELECT (SELECT NVL(MAX(EMPLOYEEPAYDETAILID),0)+1  FROM EMPLOYEEPAYDETAILS) INTO :new.EMPLOYEEPAYDETAILID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)

                    ' Each trigger in this branch is explicitly enabled right after it is created,
                    ' before the next table is built.
                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_EMPLOYEEPAYDETAILS"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    ' LOANDETAILS keeps amounts and rates such as LOANAMOUNT, INTERESTRATE and
                    ' TOTALAMOUNT as VARCHAR2(255) text rather than numeric columns. REMARKS is
                    ' sized at 4000 characters, the same size used for remarks in every new table
                    ' of this branch.
                    MyCommand.CommandText = "CREATE TABLE LOANDETAILS (LOANID NUMBER(10,0) NOT NULL ENABLE, EMPLOYEEID NUMBER(10,0), LOANDATE DATE, LOANAMOUNT VARCHAR2(255), LOANTYPE VARCHAR2(255), INTERESTRATE VARCHAR2(255) , TOTALAMOUNT VARCHAR2(255), REMARKS VARCHAR2(4000) , CONSTRAINT LOANDETAILS_PK PRIMARY KEY (LOANID))"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_LOANDETAILS"" BEFORE insert on ""LOANDETAILS"" for each row  WHEN (new.LOANID IS NULL) begin SELECT (SELECT NVL(MAX(LOANID),0)+1  FROM LOANDETAILS) INTO :new.LOANID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_LOANDETAILS"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    ' LOANREPAYMENTS refers to a loan only through a plain LOANID number column.
                    ' No foreign key constraint is declared anywhere in this routine, so the order
                    ' in which these tables are created carries no dependency.
                    MyCommand.CommandText = "CREATE TABLE LOANREPAYMENTS(LOANREPAYMENTID NUMBER(10,0) NOT NULL ENABLE, LOANID NUMBER(10,0), REPAYMENTMONTH VARCHAR2(255), TOTALAMOUNT VARCHAR2(255), REPAYMENTYEAR VARCHAR2(255), ISAUTODEDUCT NUMBER(10,0) , REMARKS VARCHAR2(4000) , CONSTRAINT LOANREPAYMENTS_PK PRIMARY KEY (LOANREPAYMENTID))"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_LOANREPAYMENTS"" BEFORE insert on ""LOANREPAYMENTS"" for each row  WHEN (new.LOANREPAYMENTID IS NULL) begin SELECT (SELECT NVL(MAX(LOANREPAYMENTID),0)+1  FROM LOANREPAYMENTS) INTO :new.LOANREPAYMENTID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_LOANREPAYMENTS"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE TABLE PAYSLIPDEDUCTIONS(PAYSLIPDEDUCTIONID NUMBER(10,0) NOT NULL ENABLE, PAYSLIPRECORDID NUMBER(10,0), DEDUCTIONTYPE VARCHAR2(255), AMOUNT VARCHAR2(255) , REMARKS VARCHAR2(4000) , CONSTRAINT PAYSLIPDEDUCTIONS_PK PRIMARY KEY (PAYSLIPDEDUCTIONID))"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_PAYSLIPDEDUCTIONS"" BEFORE insert on ""PAYSLIPDEDUCTIONS"" for each row  WHEN (new.PAYSLIPDEDUCTIONID IS NULL) begin SELECT (SELECT NVL(MAX(PAYSLIPDEDUCTIONID),0)+1  FROM PAYSLIPDEDUCTIONS) INTO :new.PAYSLIPDEDUCTIONID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_PAYSLIPDEDUCTIONS"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE TABLE PAYSLIPEARNINGS(PAYSLIPEARNINGID NUMBER(10,0) NOT NULL ENABLE, PAYSLIPRECORDID NUMBER(10,0), EARNINGTYPE VARCHAR2(255), AMOUNT VARCHAR2(255) , REMARKS VARCHAR2(4000) , CONSTRAINT PAYSLIPEARNINGS_PK PRIMARY KEY (PAYSLIPEARNINGID))"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_PAYSLIPEARNINGS"" BEFORE insert on ""PAYSLIPEARNINGS"" for each row  WHEN (new.PAYSLIPEARNINGID IS NULL) begin SELECT (SELECT NVL(MAX(PAYSLIPEARNINGID),0)+1  FROM PAYSLIPEARNINGS) INTO :new.PAYSLIPEARNINGID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_PAYSLIPEARNINGS"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    ' PAYSLIPRECORDS shares the PAYSLIPRECORDID column with the two tables created
                    ' just before it. Since no foreign keys are declared, creating it after them
                    ' is accepted.
                    MyCommand.CommandText = "CREATE TABLE PAYSLIPRECORDS(PAYSLIPRECORDID  NUMBER(10,0) NOT NULL ENABLE, PAYSLIPDATE DATE , EMPLOYEEID  NUMBER(10,0), BASIC VARCHAR2(255) ,HRA VARCHAR2(255), DA VARCHAR2(255) , CONVEYANCE VARCHAR2(255) , TDS VARCHAR2(255) , ESIC VARCHAR2(255) , PF VARCHAR2(4000) , PT VARCHAR2(255) , OTHOURS VARCHAR2(255) , OTPERHOUR VARCHAR2(255) , TOTALOT VARCHAR2(255) , LOPPERDAY VARCHAR2(255) , ABSENTDAYS VARCHAR2(255) , LWOPDAYS VARCHAR2(255) , TOTALLOP VARCHAR2(255) , ISFREEZED NUMBER(10,0),ESICEMPLOYERCONTRIBUTION VARCHAR2(255),PFEMPLOYERCONTRIBUTION VARCHAR2(255),  CONSTRAINT PAYSLIPRECORDS_PK PRIMARY KEY (PAYSLIPRECORDID))"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_PAYSLIPRECORDS"" BEFORE insert on ""PAYSLIPRECORDS"" for each row  WHEN (new.PAYSLIPRECORDID IS NULL) begin SELECT (SELECT NVL(MAX(PAYSLIPRECORDID),0)+1  FROM PAYSLIPRECORDS) INTO :new.PAYSLIPRECORDID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_PAYSLIPRECORDS"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE TABLE SALARYSTRUCTUREDEDUCTIONS(SALARYSTRUCTUREDEDUCTIONID NUMBER(10,0) NOT NULL ENABLE, SALARYSTRUCTUREID NUMBER(10,0), DEDUCTIONTYPE VARCHAR2(255), AMOUNT VARCHAR2(255) , REMARKS VARCHAR2(4000) , CONSTRAINT SALARYSTRUCTUREDEDUCTIONS_PK PRIMARY KEY (SALARYSTRUCTUREDEDUCTIONID))"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_SALARYSTRUCTUREDEDUCTIONS"" BEFORE insert on ""SALARYSTRUCTUREDEDUCTIONS"" for each row  WHEN (new.SALARYSTRUCTUREDEDUCTIONID IS NULL) begin SELECT (SELECT NVL(MAX(SALARYSTRUCTUREDEDUCTIONID),0)+1  FROM SALARYSTRUCTUREDEDUCTIONS) INTO :new.SALARYSTRUCTUREDEDUCTIONID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_SALARYSTRUCTUREDEDUCTIONS"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE TABLE SALARYSTRUCTUREEARNINGS(SALARYSTRUCTUREEARNINGID NUMBER(10,0) NOT NULL ENABLE, SALARYSTRUCTUREID NUMBER(10,0), EARNINGTYPE VARCHAR2(255), AMOUNT VARCHAR2(255) , REMARKS VARCHAR2(4000) , CONSTRAINT SALARYSTRUCTUREEARNINGS_PK PRIMARY KEY (SALARYSTRUCTUREEARNINGID))"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_SALARYSTRUCTUREEARNINGS"" BEFORE insert on ""SALARYSTRUCTUREEARNINGS"" for each row  WHEN (new.SALARYSTRUCTUREEARNINGID IS NULL) begin SELECT (SELECT NVL(MAX(SALARYSTRUCTUREEARNINGID),0)+1  FROM SALARYSTRUCTUREEARNINGS) INTO :new.SALARYSTRUCTUREEARNINGID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_SALARYSTRUCTUREEARNINGS"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    ' SALARYSTRUCTURES pairs TDS, ESIC, PF, PT, OT and LOP with NUMBER(10,0)
                    ' ...APPLICABLE flag columns, while BASIC, HRA, DA and CONVEYANCE have no
                    ' flag.
                    MyCommand.CommandText = "CREATE TABLE SALARYSTRUCTURES(SALARYSTRUCTUREID  NUMBER(10,0) NOT NULL ENABLE, EFFECTIVEDATE DATE , EMPLOYEEID  NUMBER(10,0), BASIC VARCHAR2(255) ,HRA VARCHAR2(255) , DA VARCHAR2(255) , CONVEYANCE VARCHAR2(255) , TDSAPPLICABLE NUMBER(10,0), TDS VARCHAR2(255) , ESICAPPLICABLE NUMBER(10,0),ESIC VARCHAR2(255) , ESICEMPLOYERCONTRIBUTION VARCHAR2(255) , PFAPPLICABLE NUMBER(10,0) , PF VARCHAR2(255) , PFEMPLOYERCONTRIBUTION  VARCHAR2(255) , PTAPPLICABLE NUMBER(10,0) , PT VARCHAR2(255) , OTAPPLICABLE NUMBER(10,0), OTPERHOUR VARCHAR2(255) , LOPAPPLICABLE NUMBER(10,0) , LOP VARCHAR2(255) , CONSTRAINT SALARYSTRUCTURES_PK PRIMARY KEY (SALARYSTRUCTUREID))"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_SALARYSTRUCTURES"" BEFORE insert on ""SALARYSTRUCTURES"" for each row  WHEN (new.SALARYSTRUCTUREID IS NULL) begin SELECT (SELECT NVL(MAX(SALARYSTRUCTUREID),0)+1  FROM SALARYSTRUCTURES) INTO :new.SALARYSTRUCTUREID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)


                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_SALARYSTRUCTURES"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE TABLE REIMBURSEMENTS (REIMBURSEMENTID NUMBER(10,0) NOT NULL ENABLE, EMPLOYEEID   NUMBER(10,0), REIMBURSEMENTDATE DATE , REIMBURSEMENTREASON VARCHAR2(255) , ISAPPROVED NUMBER(10,0), REIMBURSEMENTAMOUNT VARCHAR2(255) , REMARKS VARCHAR2(4000) , CONSTRAINT REIMBURSEMENTS_PK PRIMARY KEY (REIMBURSEMENTID))"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "CREATE OR REPLACE TRIGGER  ""TGR_REIMBURSEMENTS"" BEFORE insert on ""REIMBURSEMENTS"" for each row  WHEN (new.REIMBURSEMENTID IS NULL) begin SELECT (SELECT NVL(MAX(REIMBURSEMENTID),0)+1  FROM REIMBURSEMENTS) INTO :new.REIMBURSEMENTID FROM   dual; end;"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TRIGGER  ""TGR_REIMBURSEMENTS"" ENABLE"
                    MyExecuteNonQuery(MyCommand)

                    ' After the new tables are in place, existing remarks columns in
                    ' ATTENDANCELOGS, EXTRAHOURSHIFT, LEAVEENTRIES and SPECIALENTRIES are widened
                    ' to VARCHAR2(4000) with MODIFY, matching the REMARKS size of the new tables.
                    MyCommand.CommandText = "ALTER TABLE ATTENDANCELOGS MODIFY LEAVEREMARKS VARCHAR2(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE ATTENDANCELOGS MODIFY REMARKS VARCHAR2(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE ATTENDANCELOGS MODIFY SPECIALOFFREMARK VARCHAR2(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE EXTRAHOURSHIFT MODIFY REMARKS VARCHAR2(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE LEAVEENTRIES MODIFY REMARKS VARCHAR2(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE SPECIALENTRIES MODIFY REMARKS VARCHAR2(4000)"
                    MyExecuteNonQuery(MyCommand)

                ' SQL Server branch. It creates the same ten tables in the same order as the
                ' Oracle branch, but the keys are Int identity(1,1): the server numbers rows from
                ' 1 upward in steps of 1, so no trigger or enable step is needed. Text fields use
                ' Nvarchar, and each table still gets a named primary key constraint.
                Case "789"
                    ''MSSQL


                    MyCommand.CommandText = "Create Table EmployeePayDetails(EmployeePayDetailid Int identity(1,1), EmployeeId Int, PaymentType Nvarchar(255), PanCardNumber Nvarchar(255), Bankname Nvarchar(255), Bankaccountnumber Nvarchar(255) , ISCECode Nvarchar(255), PFNumber Nvarchar(255) , ESICNumber Nvarchar(255), PFscheme Nvarchar(255) , Constraint EmployeePayDetails_Pk Primary Key (EmployeePayDetailid))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table LoanDetails (LoanId Int identity(1,1), EmployeeId Int, LoanDate Datetime, LoanAmount Nvarchar(255), LoanType Nvarchar(255), InterestRate Nvarchar(255) , TotalAmount Nvarchar(255), Remarks Nvarchar(4000) , Constraint LoanDetails_Pk Primary Key (LoanId))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table LoanRepayments(LoanRepaymentId Int identity(1,1), LoanId Int, RepaymentMonth Nvarchar(255), TotalAmount Nvarchar(255), RepaymentYear Nvarchar(255), IsAutoDeduct Int , Remarks Nvarchar(4000) , Constraint LoanRepayments_Pk Primary Key (LoanRepaymentId))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table PayslipDeductions(PayslipDeductionId Int identity(1,1) , PayslipRecordId Int, DeductionType Nvarchar(255), Amount Nvarchar(255) , Remarks Nvarchar(4000) , Constraint PayslipDeductions_Pk Primary Key (PayslipDeductionId))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table PayslipEarnings(PayslipEarningId Int identity(1,1) , PayslipRecordId Int, EarningType Nvarchar (255), Amount Nvarchar (255) , Remarks Nvarchar (4000) , Constraint PayslipEarnings_Pk Primary Key (PayslipEarningId))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table PayslipRecords(PayslipRecordId  Int identity(1,1), PayslipDate Datetime , EmployeeId  Int , Basic Nvarchar (255) , HRA Nvarchar (255) , DA Nvarchar (255) , Conveyance Nvarchar (255) , TDS Nvarchar (255) , ESIC Nvarchar (255) , PF Nvarchar (255) , PT Nvarchar (255) , OTHours Nvarchar (255) , OTPerHour Nvarchar (255) , TotalOT Nvarchar (255) , LOPPerDay Nvarchar (255) , AbsentDays Nvarchar (255) , LWOPDays Nvarchar (255) , TotalLOP Nvarchar (255) , IsFreezed int,ESICEmployerContribution Nvarchar (255) ,PFEmployerContribution Nvarchar (255), Constraint PayslipRecords_Pk Primary Key (PayslipRecordId))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table SalaryStructureDeductions(SalaryStructureDeductionId Int identity(1,1), SalaryStructureId Int, DeductionType Nvarchar(255), Amount Nvarchar(255) , Remarks Nvarchar(4000) , Constraint SalaryStructureDeductions_Pk Primary Key (SalaryStructureDeductionId))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table SalaryStructureEarnings(SalaryStructureEarningId Int identity(1,1), SalaryStructureId Int, EarningType Nvarchar(255), Amount Nvarchar(255) , Remarks Nvarchar(4000) , Constraint SalaryStructureEarnings_Pk Primary Key (SalaryStructureEarningId))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table SalaryStructures(SalaryStructureid  Int identity(1,1), EffectiveDate Datetime , EmployeeId  Int, Basic Nvarchar(255) , HRA Nvarchar(255) ,DA Nvarchar(255) , Conveyance Nvarchar(255) , TDSApplicable Int, TDS Nvarchar(255) , ESICApplicable Int, ESIC Nvarchar(255) , ESICEmployerContribution Nvarchar(255) , PFApplicable Int , PF Nvarchar(255) , PFEmployerContribution  Nvarchar(255) , PTApplicable Int , PT Nvarchar(255) , OTApplicable Int, OTPerhour Nvarchar(255) , LOPApplicable Int , LOP Nvarchar(255) , Constraint SalaryStructures_Pk Primary Key (SalaryStructureId))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table Reimbursements (ReimbursementId Int identity(1,1), EmployeeId   Int, ReimbursementDate Datetime , ReimbursementReason Nvarchar(255) , IsApproved Int, ReimbursementAmount Nvarchar(255) , Remarks Nvarchar(4000) , Constraint Reimbursements_Pk Primary Key (ReimbursementId))"
                    MyExecuteNonQuery(MyCommand)

                    ' Widens the same six remarks columns as the Oracle branch to nVARCHAR(4000),
                    ' using ALTER COLUMN, which is the SQL Server form of the change.
                    MyCommand.CommandText = "ALTER TABLE AttendanceLogs ALTER COLUMN LeaveRemarks nVARCHAR(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE AttendanceLogs ALTER COLUMN Remarks nVARCHAR(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE AttendanceLogs ALTER COLUMN SpecialoffRemark nVARCHAR(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE ExtraHourShift ALTER COLUMN Remarks nVARCHAR(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE Leaveentries ALTER COLUMN Remarks nVARCHAR(4000)"
                    MyExecuteNonQuery(MyCommand)

                    MyCommand.CommandText = "ALTER TABLE SpecialEntries ALTER COLUMN Remarks nVARCHAR(4000)"
                    MyExecuteNonQuery(MyCommand)


                ' Access branch. Keys are declared inline as AUTOINCREMENT Not Null Primary key,
                ' with no named constraint. Text(255) stands in for the 255-length columns of the
                ' other branches and Memo for the 4000-length remarks. Flag columns such as
                ' IsAutoDeduct, the ...Applicable columns, IsApproved and IsFreezed are BIT rather
                ' than an integer type.
                Case "319"
                    ''MSAccess

                    MyCommand.CommandText = "Create Table EmployeePayDetails(EmployeePayDetailId  AUTOINCREMENT Not Null Primary key, EmployeeId Number, PaymentType Text(255), PanCardNumber Text(255), Bankname Text(255), Bankaccountnumber Text(255) , ISCECode Text(255), PFNumber Text(255) , ESICNumber Text(255), PFscheme Text(255) )"
                    ' As in the other branches, each CREATE runs as its own execution before
                    ' CommandText is replaced with the next statement.
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table LoanDetails (LoanId  AUTOINCREMENT Not Null Primary key, EmployeeId Number, LoanDate Datetime, LoanAmount Text(255), LoanType Text(255), InterestRate Text(255) , TotalAmount Text(255), Remarks Memo)"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table LoanRepayments(LoanRepaymentId  AUTOINCREMENT Not Null Primary key, LoanId Number, RepaymentMonth Text(255), TotalAmount Text(255), RepaymentYear Text(255), IsAutoDeduct BIT, Remarks memo)"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table SalaryStructureDeductions(SalaryStructureDeductionId  AUTOINCREMENT Not Null Primary key, SalaryStructureid Number, DeductionType Text(255), Amount Text(255) , Remarks memo )"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table SalaryStructureEarnings(SalaryStructureEarningId  AUTOINCREMENT Not Null Primary key, SalaryStructureid Number, EarningType Text(255), Amount Text(255) , Remarks memo)"
                    MyExecuteNonQuery(MyCommand)
                    ' SalaryStructures is created after its earnings and deduction tables here
                    ' too. No relationships are declared, so the order only affects when each
                    ' statement runs.
                    MyCommand.CommandText = "Create Table SalaryStructures(SalaryStructureid   AUTOINCREMENT Not Null Primary key, EffectiveDate Datetime , EmployeeId  Number, Basic Text(255) , HRA Text(255) ,DA Text(255) , Conveyance Text(255) , TDSApplicable BIT, TDS Text(255) , ESICApplicable Bit , ESIC Text(255) , ESICEmployerContribution Text(255) ,PFApplicable Bit, PF Text(255) , PFEmployerContribution  Text(255) , PTApplicable BIT, PT Text(255) , OTApplicable BIT, OTPerhour Text(255) , LOPApplicable BIT, LOP Text(255))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table Reimbursements (ReimbursementId  AUTOINCREMENT Not Null Primary key, EmployeeId   Number, ReimbursementDate Datetime , ReimbursementReason Text(255) , IsApproved BIT, ReimbursementAmount Text(255) , Remarks memo)"
                    MyExecuteNonQuery(MyCommand)
                    ' In this branch PayslipRecords comes before PayslipDeductions and
                    ' PayslipEarnings, the reverse of the other two branches. The resulting tables
                    ' are the same because none of them depends on another.
                    MyCommand.CommandText = "Create Table PayslipRecords(PayslipRecordId   AUTOINCREMENT Not Null Primary key, PayslipDate Datetime , EmployeeId  Number , Basic Text (255) , HRA Text (255) , DA Text (255) , Conveyance Text (255) , TDS Text (255) , ESIC Text (255) , PF Text (255) , PT Text (255) , OTHours Text (255) , OTPerHour Text (255) , TotalOT Text (255) , LOPPerDay Text (255) , AbsentDays Text (255) , LWOPDays Text (255) , TotalLOP Text (255) , IsFreezed Bit, ESICEmployerContribution Text(255) , PFEmployerContribution  Text(255))"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table PayslipDeductions(PayslipDeductionId  AUTOINCREMENT Not Null Primary key, PayslipRecordId Number, DeductionType Text(255), Amount Text (255) , Remarks memo)"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "Create Table PayslipEarnings(PayslipEarningId  AUTOINCREMENT Not Null Primary key, PayslipRecordId Number,EarningType Text (255), Amount Text (255) , Remarks memo)"
                    MyExecuteNonQuery(MyCommand)

                    ' Remarks columns here are converted to Memo instead of being given a fixed
                    ' length.
                    MyCommand.CommandText = "ALTER TABLE AttendanceLogs ALTER COLUMN LeaveRemarks memo"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "ALTER TABLE AttendanceLogs ALTER COLUMN Remarks memo"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "ALTER TABLE AttendanceLogs ALTER COLUMN SpecialoffRemark memo"
                    MyExecuteNonQuery(MyCommand)
                    ' Unlike the Oracle and SQL Server branches, this branch also converts
                    ' Employees.Remarks.
                    MyCommand.CommandText = "ALTER TABLE Employees ALTER COLUMN Remarks memo"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "ALTER TABLE ExtraHourShift ALTER COLUMN Remarks memo"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "ALTER TABLE Leaveentries ALTER COLUMN Remarks memo"
                    MyExecuteNonQuery(MyCommand)
                    MyCommand.CommandText = "ALTER TABLE SpecialEntries ALTER COLUMN Remarks memo"
                    MyExecuteNonQuery(MyCommand)


            End Select
            ' Runs for every database type once the branch has finished. PermissionId is written
            ' as the literal 87 rather than generated, so this row gets the same key on every
            ' database the upgrade runs on.
            MyCommand.CommandText = "insert into Permissions(PermissionId,Permission) values(87,'PayrollManagement')"
            MyExecuteNonQuery(MyCommand)
            ' Written last, so the version changes only after every earlier statement has been
            ' issued. The UPDATE has no WHERE clause and sets Version on every MasterSettings row,
            ' which fits the read at the top taking only the first row.
            MyCommand.CommandText = "Update  MasterSettings set Version='eTimeTrackLite 4.5'"
            MyExecuteNonQuery(MyCommand)
        End If
        ' Releases the table filled by the version read. This runs whether or not the upgrade
        ' block was entered.
        MyDataTable.Dispose()
        MyDataTable = Nothing
    End Sub
End Class
End Namespace
