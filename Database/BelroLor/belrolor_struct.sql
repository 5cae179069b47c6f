-- Helpdesk database (registry DSN / BELROLORDSN): tables and procedures that 001, 002, 004, 007, 008, 009
-- and AlreRen.belroLor.Library use. The console replaces <BELROLOR_DBNAME> before running this through osql.
CREATE DATABASE <BELROLOR_DBNAME>
GO
USE <BELROLOR_DBNAME>
GO

-- Settings, labels, licence, counters, service heartbeats
CREATE TABLE tbl_ApplicationSettings (
    ID int NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL,
    Description nvarchar(1000) NULL,
    TypeID int NOT NULL DEFAULT 2,
    Value1 nvarchar(2000) NULL,
    Value2 nvarchar(255) NULL,
    Value3 nvarchar(255) NULL,
    Value4 nvarchar(255) NULL,
    Status int NOT NULL DEFAULT 1
)
GO
CREATE TABLE tbl_SystemLabels (
    LabelID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SystemLabel nvarchar(50) NOT NULL,
    DefaultLabel nvarchar(255) NULL,
    CustomLabel nvarchar(255) NULL
)
GO
CREATE TABLE tbl_SystemSettings (
    RecNum int NOT NULL PRIMARY KEY,
    LicenseKey nvarchar(50) NULL
)
GO
CREATE TABLE tbl_Counters (
    RecID int NOT NULL PRIMARY KEY,
    CallID int NOT NULL DEFAULT 0,
    ActionCount int NOT NULL DEFAULT 0,
    CallActionID int NOT NULL DEFAULT 0
)
GO
CREATE TABLE tbl_ServiceState (
    RecID int NOT NULL PRIMARY KEY,
    BelroLorMailIn datetime NULL,
    BelroLorMailOut datetime NULL,
    BelroLorScheduler datetime NULL,
    BelroLorReplication datetime NULL,
    VelveRexMailOut datetime NULL
)
GO

-- Users (also the log-on table of the CRM pages when enablebelrolor is on)
CREATE TABLE tbl_Users (
    UserID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    UserType int NOT NULL DEFAULT 3,
    Username nvarchar(100) NOT NULL,
    Password nvarchar(255) NULL,
    Title nvarchar(20) NULL,
    FirstName nvarchar(100) NULL,
    LastName nvarchar(100) NULL,
    JobTitle nvarchar(100) NULL,
    Organisation nvarchar(255) NULL,
    Address1 nvarchar(255) NULL,
    City nvarchar(100) NULL,
    State nvarchar(100) NULL,
    Zip nvarchar(20) NULL,
    Country nvarchar(100) NULL,
    Home nvarchar(50) NULL,
    [Work] nvarchar(50) NULL,
    Mobile nvarchar(50) NULL,
    Page nvarchar(50) NULL,
    Email nvarchar(255) NULL,
    Signature ntext NULL,
    Notes ntext NULL,
    LogonStatus bit NOT NULL DEFAULT 1,
    CanRunReports bit NOT NULL DEFAULT 0,
    CanRunAdminReports bit NOT NULL DEFAULT 0,
    ManageFunctions bit NOT NULL DEFAULT 0,
    LoggedIn bit NOT NULL DEFAULT 0,
    LastLogon datetime NULL,
    Archived bit NULL DEFAULT 0
)
GO
CREATE TABLE tbl_Groups (
    GroupID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    GroupName nvarchar(100) NOT NULL,
    GroupDesc nvarchar(1000) NULL,
    GroupStatus int NOT NULL DEFAULT 1
)
GO

-- Lookups
CREATE TABLE tbl_CallStatus (CallStatusID int NOT NULL PRIMARY KEY, CallStatusTitle nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_CallType (CallTypeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, CallTypeTitle nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_ReceivedBy (ReceivedByID int IDENTITY(1,1) NOT NULL PRIMARY KEY, ReceivedByTitle nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_Priority (PriorityID int IDENTITY(1,1) NOT NULL PRIMARY KEY, PriorityTitle nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_SolutionType (SolutionTypeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, SolutionTypeTitle nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_PrimaryKeys (PrimaryKeyID int IDENTITY(1,1) NOT NULL PRIMARY KEY, PrimaryKey nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_SecondaryKeys (SecondaryKeyID int IDENTITY(1,1) NOT NULL PRIMARY KEY, SecondaryKey nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_TertiaryKeys (TertiaryKeyID int IDENTITY(1,1) NOT NULL PRIMARY KEY, TertiaryKey nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_CallActions (ActionID int NOT NULL PRIMARY KEY, ActionTitle nvarchar(100) NOT NULL, Watchers int NOT NULL DEFAULT 0)
GO

-- Queues
CREATE TABLE tbl_Queues (
    QueueID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    QueueName nvarchar(100) NOT NULL,
    QueueDesc nvarchar(1000) NULL,
    PrimaryDisplayName nvarchar(255) NULL,
    PrimaryAddress nvarchar(255) NULL,
    SecondaryDisplayName nvarchar(255) NULL,
    SecondaryAddress nvarchar(255) NULL,
    QueueSignature ntext NULL,
    PriorityStart int NULL,
    DefaultGroupID int NULL,
    DefaultUserID int NULL,
    TimeShift int NULL,
    QueueStatus bit NOT NULL DEFAULT 1,
    OpenConfirmationOnAutoLog bit NULL DEFAULT 0,
    QWSubject nvarchar(255) NULL, QWMessage ntext NULL,
    GWSubject nvarchar(255) NULL, GWMessage ntext NULL,
    CWSubject nvarchar(255) NULL, CWMessage ntext NULL,
    DDSubject nvarchar(255) NULL, DDMessage ntext NULL, DDAlert int NULL,
    ESDSubject nvarchar(255) NULL, ESDMessage ntext NULL, ESDAlert int NULL,
    CAASubject nvarchar(255) NULL, CAAMessage ntext NULL,
    ESubject nvarchar(255) NULL, EMessage ntext NULL,
    ANSubject nvarchar(255) NULL, ANMessage ntext NULL,
    AENSubject nvarchar(255) NULL, AENMessage ntext NULL,
    StartHour int NULL,
    StartMin int NULL,
    EndHour int NULL,
    EndMin int NULL,
    OnlyWeekdays bit NULL DEFAULT 0
)
GO
-- The open confirmation mail of each queue (OpenConfirmation)
CREATE TABLE tbl_OpenConfirmation (
    QueueID int NOT NULL PRIMARY KEY,
    Subject nvarchar(255) NULL,
    Message ntext NULL
)
GO
CREATE TABLE tbl_QueueDueDates (
    QueueID int NOT NULL,
    PriorityID int NOT NULL,
    NumMins int NOT NULL DEFAULT 0,
    AbsoluteMins bit NOT NULL DEFAULT 0,
    PRIMARY KEY (QueueID, PriorityID)
)
GO
CREATE TABLE tbl_QueueEscalations (
    QueueID int NOT NULL,
    EscalationLevel int NOT NULL,
    AlertTime int NOT NULL DEFAULT 0,
    Recipients nvarchar(2000) NULL,
    PRIMARY KEY (QueueID, EscalationLevel)
)
GO
CREATE TABLE tbl_QueueWatchers (QueueID int NOT NULL, Email nvarchar(255) NOT NULL)
GO
CREATE TABLE tbl_NewCallQueueWatchers (QueueID int NOT NULL, Email nvarchar(255) NOT NULL)
GO
CREATE TABLE tbl_QueueGroupWatchers (QueueID int NOT NULL, GroupID int NOT NULL, Email nvarchar(255) NOT NULL)
GO
CREATE TABLE tbl_POP3 (
    POP3ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    POP3Server nvarchar(255) NOT NULL,
    POP3Profile nvarchar(255) NULL,
    POP3Password nvarchar(255) NULL,
    POP3Port int NULL,
    POP3SSL bit NULL DEFAULT 0,
    POP3QueueID int NULL,
    Status int NOT NULL DEFAULT 1
)
GO
CREATE TABLE tbl_RoutingRules (
    RuleID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    RuleName nvarchar(100) NOT NULL,
    QueueID int NULL,
    GroupID int NULL,
    UserID int NULL,
    Key1 int NULL,
    Key2 int NULL,
    Key3 int NULL,
    CallTypeID int NULL,
    PriorityID int NULL,
    OpenConfirmation bit NULL DEFAULT 0,
    Status int NOT NULL DEFAULT 1,
    RuleOrder int NOT NULL DEFAULT 1
)
GO
CREATE TABLE tbl_RoutingRuleTypes (RuleTypeID int NOT NULL PRIMARY KEY, RuleType nvarchar(100) NOT NULL, Status int NOT NULL DEFAULT 1)
GO
CREATE TABLE tbl_RoutingRuleTypeData (RuleID int NOT NULL, RuleTypeID int NOT NULL, RuleData nvarchar(1000) NULL)
GO

-- Calls and their audit trail
CREATE TABLE tbl_Calls (
    CallID int NOT NULL PRIMARY KEY,
    CallPID int NULL DEFAULT 0,
    SiteID int NULL DEFAULT 0,
    SysReplication int NULL DEFAULT 0,
    HDUserID int NULL,
    DateEntered datetime NULL,
    LastUpdated datetime NULL,
    DateStarted datetime NULL,
    ElapsedTime int NULL DEFAULT 0,
    CallType int NULL,
    ReceivedBy int NULL,
    CallStatusID int NULL,
    Subject nvarchar(255) NULL,
    Description ntext NULL,
    SolutionTypeID int NULL,
    Solution ntext NULL,
    PriorityID int NULL,
    Key1 int NULL,
    Key2 int NULL,
    Key3 int NULL,
    QueueID int NULL,
    GroupID int NULL,
    UserID int NULL,
    CompanyID int NULL,
    ContactID int NULL,
    CompanyIDGUID nvarchar(50) NULL,
    ContactIDGUID nvarchar(50) NULL,
    CompanyName nvarchar(255) NULL,
    FirstName nvarchar(100) NULL,
    LastName nvarchar(100) NULL,
    Email nvarchar(255) NULL,
    Username nvarchar(100) NULL,
    Phone nvarchar(50) NULL,
    Division nvarchar(100) NULL,
    Department nvarchar(100) NULL,
    Location nvarchar(100) NULL,
    Computer nvarchar(100) NULL,
    ReqCompanyID int NULL,
    ReqContactID int NULL,
    ReqCompanyIDGUID nvarchar(50) NULL,
    ReqContactIDGUID nvarchar(50) NULL,
    ReqCompanyName nvarchar(255) NULL,
    ReqFirstName nvarchar(100) NULL,
    ReqLastName nvarchar(100) NULL,
    ReqEmail nvarchar(255) NULL,
    ReqUsername nvarchar(100) NULL,
    ReqPhone nvarchar(50) NULL,
    ReqDivision nvarchar(100) NULL,
    ReqDepartment nvarchar(100) NULL,
    ReqLocation nvarchar(100) NULL,
    ReqComputer nvarchar(100) NULL,
    Notification int NULL DEFAULT 0,
    EmailNotification int NULL DEFAULT 0,
    OpenNotificationOnLog int NULL DEFAULT 0,
    CloseNotificationOnLog int NULL DEFAULT 0,
    ClosedOnCall int NULL DEFAULT 0,
    Closed datetime NULL,
    PerformedOn datetime NULL,
    ResUserID int NULL,
    DueDate datetime NULL,
    EstSolDate datetime NULL,
    DueDateNotification int NULL DEFAULT 0,
    EstSolDateNotification int NULL DEFAULT 0,
    CallLocked int NULL DEFAULT 0,
    HotNewsID int NULL
)
GO
CREATE TABLE tbl_CallAudit (
    ActionCount int NOT NULL PRIMARY KEY,
    CallID int NOT NULL,
    LinkID int NULL DEFAULT 0,
    SiteID int NULL DEFAULT 0,
    ActionID int NOT NULL,
    ActionDate datetime NULL,
    UserID int NULL DEFAULT 0,
    Description nvarchar(4000) NULL,
    MailFrom nvarchar(1000) NULL,
    MailTo nvarchar(2000) NULL,
    MailCc nvarchar(2000) NULL,
    MailBcc nvarchar(2000) NULL,
    Subject nvarchar(1000) NULL,
    Notes ntext NULL,
    Headers ntext NULL,
    PerformedOn datetime NULL,
    TimeWorked int NULL DEFAULT 0,
    ResUserID int NULL DEFAULT 0,
    SendMail int NULL DEFAULT 0,
    IsUnRead int NULL DEFAULT 0,
    Flag int NULL DEFAULT 0,
    SysReplication int NULL DEFAULT 0
)
GO
CREATE TABLE tbl_CallAuditAttach (
    CallID int NOT NULL,
    ActionCount int NOT NULL,
    SeqNum int NOT NULL,
    FileName nvarchar(255) NULL,
    FileSize int NULL,
    FileObject image NULL,
    UpdateGUID nvarchar(50) NULL,
    SiteID int NULL DEFAULT 0,
    SysReplication int NULL DEFAULT 0,
    PRIMARY KEY (ActionCount, SeqNum)
)
GO
CREATE TABLE tbl_CallEscalations (
    CallID int NOT NULL PRIMARY KEY,
    SiteID int NULL DEFAULT 0,
    Trigger1 int NULL DEFAULT 0, Trigger2 int NULL DEFAULT 0, Trigger3 int NULL DEFAULT 0, Trigger4 int NULL DEFAULT 0,
    Trigger5 int NULL DEFAULT 0, Trigger6 int NULL DEFAULT 0, Trigger7 int NULL DEFAULT 0, Trigger8 int NULL DEFAULT 0,
    Trigger9 int NULL DEFAULT 0, Trigger10 int NULL DEFAULT 0,
    SysReplication int NULL DEFAULT 0
)
GO
CREATE TABLE tbl_CallWatchers (CallID int NOT NULL, Email nvarchar(255) NOT NULL)
GO
CREATE TABLE tbl_Billing (
    CallID int NOT NULL PRIMARY KEY,
    SiteID int NULL DEFAULT 0,
    NumTransactions int NULL DEFAULT 0,
    CumulativeTime int NULL DEFAULT 0,
    EstimatedTime int NULL DEFAULT 0,
    Charge money NULL,
    ChargeType int NULL,
    ChargeCompany nvarchar(255) NULL,
    BilledTo int NULL,
    SLA nvarchar(255) NULL,
    Quote money NULL,
    RefNum nvarchar(100) NULL,
    Notes ntext NULL,
    SysReplication int NULL DEFAULT 0
)
GO
CREATE TABLE tbl_CallAssets (
    CallID int NOT NULL,
    AssetID int NOT NULL,
    SiteID int NULL DEFAULT 0,
    Removed int NULL DEFAULT 0,
    SysReplication int NULL DEFAULT 0,
    PRIMARY KEY (CallID, AssetID)
)
GO
CREATE TABLE tbl_Actions (
    CallActionID int NOT NULL,
    CallID int NOT NULL,
    SiteID int NULL DEFAULT 0,
    SysReplication int NULL DEFAULT 0,
    HDUserID int NULL,
    DateEntered datetime NULL,
    LastUpdated datetime NULL,
    DateStarted datetime NULL,
    DueDate datetime NULL,
    DateCompleted datetime NULL,
    ActionTitle nvarchar(255) NULL,
    ActionDescription ntext NULL,
    Notes ntext NULL,
    Resolution ntext NULL,
    ActionTypeID int NULL,
    ActionCustom1ID int NULL,
    ActionCustom2ID int NULL,
    ActionCustom3ID int NULL,
    ActionStatusID int NULL,
    PercentComplete int NULL DEFAULT 0,
    RiskID int NULL,
    ActionCheck1 int NULL DEFAULT 0,
    AssignedToCompanyID int NULL,
    AssignedToContactID int NULL,
    AssignedToCompanyIDGUID nvarchar(50) NULL,
    AssignedToContactIDGUID nvarchar(50) NULL,
    AssignedToCompanyName nvarchar(255) NULL,
    AssignedToFirstName nvarchar(100) NULL,
    AssignedToLastName nvarchar(100) NULL,
    AssignedToEmail nvarchar(255) NULL,
    AssignedToUsername nvarchar(100) NULL,
    AssignedToPhone nvarchar(50) NULL,
    AssignedToDivision nvarchar(100) NULL,
    AssignedToDepartment nvarchar(100) NULL,
    AssignedToLocation nvarchar(100) NULL,
    AssignedToComputer nvarchar(100) NULL,
    PRIMARY KEY (CallActionID, CallID)
)
GO
CREATE TABLE tbl_ActionEscalations (
    CallActionID int NOT NULL PRIMARY KEY,
    SiteID int NULL DEFAULT 0,
    Trigger1 datetime NULL, Recipients1 nvarchar(2000) NULL, TriggerStatus1 int NULL DEFAULT 0,
    Trigger2 datetime NULL, Recipients2 nvarchar(2000) NULL, TriggerStatus2 int NULL DEFAULT 0,
    Trigger3 datetime NULL, Recipients3 nvarchar(2000) NULL, TriggerStatus3 int NULL DEFAULT 0,
    Trigger4 datetime NULL, Recipients4 nvarchar(2000) NULL, TriggerStatus4 int NULL DEFAULT 0,
    Trigger5 datetime NULL, Recipients5 nvarchar(2000) NULL, TriggerStatus5 int NULL DEFAULT 0,
    SysReplication int NULL DEFAULT 0
)
GO

-- Templates, schedules and forms
CREATE TABLE tbl_ActionTemplates (
    TemplateID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TemplateName nvarchar(100) NOT NULL,
    ActionTitle nvarchar(255) NULL,
    ActionDescription ntext NULL,
    Notes ntext NULL,
    Resolution ntext NULL,
    ActionTypeID int NULL,
    ActionCustom1ID int NULL,
    ActionCustom2ID int NULL,
    ActionCustom3ID int NULL,
    ActionStatusID int NULL,
    PercentComplete int NULL DEFAULT 0,
    RiskID int NULL,
    AssignedToCompanyID int NULL,
    AssignedToContactID int NULL,
    AssignedToCompanyIDGUID nvarchar(50) NULL,
    AssignedToContactIDGUID nvarchar(50) NULL,
    AssignedToCompanyName nvarchar(255) NULL,
    AssignedToFirstName nvarchar(100) NULL,
    AssignedToLastName nvarchar(100) NULL,
    AssignedToEmail nvarchar(255) NULL,
    AssignedToUsername nvarchar(100) NULL,
    AssignedToPhone nvarchar(50) NULL,
    AssignedToDivision nvarchar(100) NULL,
    AssignedToDepartment nvarchar(100) NULL,
    AssignedToLocation nvarchar(100) NULL,
    AssignedToComputer nvarchar(100) NULL
)
GO
-- Call templates (CallTemplateDetails): the fields of tbl_Calls that a call logged from a template starts with
CREATE TABLE tbl_CallTemplates (
    TemplateID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TemplateName nvarchar(100) NOT NULL,
    DateEntered datetime NULL,
    HDUserID int NULL,
    CallType int NULL,
    ReceivedBy int NULL,
    CallStatusID int NULL,
    Subject nvarchar(255) NULL,
    Description ntext NULL,
    SolutionTypeID int NULL,
    Solution ntext NULL,
    PriorityID int NULL,
    Key1 int NULL,
    Key2 int NULL,
    Key3 int NULL,
    QueueID int NULL,
    GroupID int NULL,
    UserID int NULL,
    CompanyID int NULL,
    ContactID int NULL,
    CompanyIDGUID nvarchar(50) NULL,
    ContactIDGUID nvarchar(50) NULL,
    CompanyName nvarchar(255) NULL,
    FirstName nvarchar(100) NULL,
    LastName nvarchar(100) NULL,
    Email nvarchar(255) NULL,
    Username nvarchar(100) NULL,
    Phone nvarchar(50) NULL,
    Division nvarchar(100) NULL,
    Department nvarchar(100) NULL,
    Location nvarchar(100) NULL,
    Computer nvarchar(100) NULL,
    ReqCompanyID int NULL,
    ReqContactID int NULL,
    ReqCompanyIDGUID nvarchar(50) NULL,
    ReqContactIDGUID nvarchar(50) NULL,
    ReqCompanyName nvarchar(255) NULL,
    ReqFirstName nvarchar(100) NULL,
    ReqLastName nvarchar(100) NULL,
    ReqEmail nvarchar(255) NULL,
    ReqUsername nvarchar(100) NULL,
    ReqPhone nvarchar(50) NULL,
    ReqDivision nvarchar(100) NULL,
    ReqDepartment nvarchar(100) NULL,
    ReqLocation nvarchar(100) NULL,
    ReqComputer nvarchar(100) NULL
)
GO
CREATE TABLE tbl_RecordTemplatesActions (
    TemplateID int NOT NULL,
    ActionTemplateID int NOT NULL,
    InstanceID int NOT NULL DEFAULT 1,
    RelativeToID int NOT NULL DEFAULT 1,
    RelativeToValue int NOT NULL DEFAULT 0
)
GO
CREATE TABLE tbl_RecordTemplatesForms (
    TemplateID int NOT NULL,
    RecordTypeID int NOT NULL DEFAULT 1,
    FormID int NOT NULL,
    InstanceID int NOT NULL DEFAULT 1
)
GO
CREATE TABLE tbl_VFCTForms (
    FormID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FormName nvarchar(255) NOT NULL
)
GO
CREATE TABLE tbl_CallSchedules (
    ScheduleID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ScheduleName nvarchar(100) NOT NULL,
    TemplateID int NULL,
    DateEntered datetime NULL,
    ScheduleStatus bit NOT NULL DEFAULT 0,
    StartDate datetime NULL,
    EndDate datetime NULL,
    EndDateStatus int NOT NULL DEFAULT 1,
    NextDate datetime NULL,
    Repeat int NULL DEFAULT 0,
    RepeatStatus int NULL DEFAULT 0,
    RepeatCount int NULL DEFAULT 0,
    Frequency int NOT NULL DEFAULT 1,
    Every int NOT NULL DEFAULT 1,
    Weekdays bit NULL DEFAULT 0,
    Mon bit NULL DEFAULT 0,
    Tue bit NULL DEFAULT 0,
    Wed bit NULL DEFAULT 0,
    Thu bit NULL DEFAULT 0,
    Fri bit NULL DEFAULT 0,
    Sat bit NULL DEFAULT 0,
    Sun bit NULL DEFAULT 0,
    DayNum int NULL,
    WeekOfMonth int NULL,
    DayOfWeek int NULL
)
GO

-- One new uniqueidentifier (008 names its temporary folders with it)
CREATE PROCEDURE sp_guidgen1
    @myid uniqueidentifier OUTPUT
AS
BEGIN
    SET @myid = NEWID()
END
GO
