-- CRM database (connection string CRMDSN): tables and stored procedures that 001, 004, 005 and 006 use.
CREATE DATABASE VelveRex
GO
USE VelveRex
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
CREATE TABLE tbl_VCRMSystemLabels (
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
CREATE TABLE tbl_VCRMCounters (
    RecID int NOT NULL PRIMARY KEY,
    ContractID int NOT NULL DEFAULT 0,
    TransactionID int NOT NULL DEFAULT 0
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
CREATE TABLE tbl_VCRMSystemTables (
    RecID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DisplayName nvarchar(100) NOT NULL,
    TableName nvarchar(100) NOT NULL,
    TableID nvarchar(100) NOT NULL,
    FieldName nvarchar(100) NOT NULL,
    Length int NULL,
    IsIdentity bit NULL DEFAULT 1,
    CanAdd bit NULL DEFAULT 1,
    CanDelete bit NULL DEFAULT 1,
    Status int NOT NULL DEFAULT 1
)
GO
CREATE TABLE tbl_VCRMSearchableFields (
    SearchableFieldID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ParentTypeID int NOT NULL,
    FieldTypeID int NOT NULL,
    SearchWithinID int NOT NULL,
    SearchOrder int NOT NULL DEFAULT 1,
    DisplayName nvarchar(100) NOT NULL,
    FieldName nvarchar(255) NOT NULL
)
GO
CREATE TABLE tbl_VCRMSearchDates (
    ParentID uniqueidentifier NOT NULL,
    ParentTypeID int NOT NULL,
    SearchKeywords nvarchar(1000) NULL,
    SearchDate datetime NOT NULL
)
GO
CREATE TABLE tbl_VCRMFileTypes (
    FileExtension nvarchar(10) NOT NULL PRIMARY KEY,
    MimeType nvarchar(100) NOT NULL
)
GO

-- Users and security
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
CREATE TABLE tbl_VCRMUserType (
    UserTypeID int NOT NULL PRIMARY KEY,
    UserType nvarchar(50) NOT NULL,
    Status bit NOT NULL DEFAULT 1
)
GO
CREATE TABLE tbl_VCRMSecurityProfiles (
    SecProfileID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ProfileName nvarchar(100) NOT NULL,
    ProfileDesc nvarchar(1000) NULL,
    CanEditRecords bit NOT NULL DEFAULT 1,
    CantEditPrivate bit NOT NULL DEFAULT 0,
    CantViewPrivate bit NOT NULL DEFAULT 0,
    CanEditCorrespondence bit NOT NULL DEFAULT 1,
    CanEditNotes bit NOT NULL DEFAULT 1
)
GO
CREATE TABLE tbl_VCRMUserSecurityProfiles (
    UserID int NOT NULL,
    SecProfileID int NOT NULL
)
GO
CREATE TABLE tbl_Reports (
    ReportID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ReportName nvarchar(255) NOT NULL,
    Description nvarchar(2000) NULL,
    Report ntext NULL,
    Security int NOT NULL DEFAULT 2,
    Status bit NOT NULL DEFAULT 1,
    DateEntered datetime NULL,
    LastUpdated datetime NULL
)
GO

-- Lookups (int IDENTITY key, one text column)
CREATE TABLE tbl_VCRMCountries (CountryID int IDENTITY(1,1) NOT NULL PRIMARY KEY, CountryName nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMStateProvince (StateID int IDENTITY(1,1) NOT NULL PRIMARY KEY, StateName nvarchar(100) NOT NULL, CountryID int NOT NULL)
GO
CREATE TABLE tbl_VCRMAddressTypes (AddressTypeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, AddressType nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMGender (GenderID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Gender nvarchar(50) NOT NULL)
GO
CREATE TABLE tbl_VCRMMaritalStatus (MaritalID int IDENTITY(1,1) NOT NULL PRIMARY KEY, MaritalStatus nvarchar(50) NOT NULL)
GO
CREATE TABLE tbl_VCRMRating (RatingID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Rating nvarchar(50) NOT NULL)
GO
CREATE TABLE tbl_VCRMContactType (ContactTypeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, ContactType nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMContactMethods (ContactMethodID int IDENTITY(1,1) NOT NULL PRIMARY KEY, ContactMethod nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMContactCorrespondenceType (CorrespondenceTypeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, CorrespondenceType nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMCorrespondenceStatus (StatusID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Status nvarchar(100) NOT NULL, CorrespondenceTypeID int NOT NULL)
GO
CREATE TABLE tbl_VCRMFunctionCategory (FunctionCategoryID int IDENTITY(1,1) NOT NULL PRIMARY KEY, FunctionCategory nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMLeadSource (LeadSourceID int IDENTITY(1,1) NOT NULL PRIMARY KEY, LeadSource nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMIndustry (IndustryID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Industry nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMOrganizationType (OrganizationTypeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, OrganizationType nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMTaxCodes (TaxCodeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, TaxCode nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMCreditTerms (CreditTermID int IDENTITY(1,1) NOT NULL PRIMARY KEY, CreditTerms nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMAccountStatus (AccountStatusID int IDENTITY(1,1) NOT NULL PRIMARY KEY, AccountStatus nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMAccountCodes (AccountCodeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, AccountCode nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMContractType (ContractTypeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, ContractType nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMContractStatus (ContractStatusID int IDENTITY(1,1) NOT NULL PRIMARY KEY, ContractStatus nvarchar(100) NOT NULL)
GO

-- Classification
CREATE TABLE tbl_VCRMContactPrimaryCategory (PrimaryCategoryID int IDENTITY(1,1) NOT NULL PRIMARY KEY, PrimaryCategory nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMContactSecondaryCategory (SecondaryCategoryID int IDENTITY(1,1) NOT NULL PRIMARY KEY, SecondaryCategory nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMOrganizationPrimaryCategory (PrimaryCategoryID int IDENTITY(1,1) NOT NULL PRIMARY KEY, PrimaryCategory nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMOrganizationSecondaryCategory (SecondaryCategoryID int IDENTITY(1,1) NOT NULL PRIMARY KEY, SecondaryCategory nvarchar(100) NOT NULL)
GO
CREATE TABLE tbl_VCRMCategorySets (
    CategorySetID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ParentTypeID int NOT NULL,
    PrimaryCategoryID int NOT NULL,
    SecondaryCategoryID int NOT NULL
)
GO
CREATE TABLE tbl_VCRMContactCategory (
    LevelID int NOT NULL,
    ContactID uniqueidentifier NOT NULL,
    PrimaryCategoryID int NOT NULL,
    SecondaryCategoryID int NOT NULL DEFAULT 0
)
GO
CREATE TABLE tbl_VCRMOrganizationCategory (
    LevelID int NOT NULL,
    OrganizationID uniqueidentifier NOT NULL,
    PrimaryCategoryID int NOT NULL,
    SecondaryCategoryID int NOT NULL DEFAULT 0
)
GO

-- Contacts, organizations, addresses
CREATE TABLE tbl_VCRMContact (
    ContactID uniqueidentifier NOT NULL PRIMARY KEY,
    Username nvarchar(100) NULL,
    Password nvarchar(255) NULL,
    CanLogon bit NULL DEFAULT 0,
    Salutation nvarchar(50) NULL,
    FirstName nvarchar(100) NOT NULL DEFAULT '',
    MiddleName nvarchar(100) NULL,
    LastName nvarchar(100) NOT NULL DEFAULT '',
    KnownAs nvarchar(100) NULL,
    Postnominals nvarchar(100) NULL,
    SpousesName nvarchar(100) NULL,
    GenderID int NULL,
    MaritalID int NULL,
    RatingID int NULL,
    ContactTypeID int NULL,
    ContactMethodID int NULL,
    OwningGroupID int NULL,
    Anniversary datetime NULL,
    Birthday datetime NULL,
    Notes ntext NULL,
    DoNotPhone bit NULL DEFAULT 0,
    DoNotFax bit NULL DEFAULT 0,
    DoNotMail bit NULL DEFAULT 0,
    DoNotEmail bit NULL DEFAULT 0,
    IsDisabled bit NULL DEFAULT 0,
    ToBeDeleted bit NULL DEFAULT 0,
    TrackName bit NULL DEFAULT 0,
    TrackJob bit NULL DEFAULT 0,
    RecordLockedBy int NULL DEFAULT 0,
    ScheduledMaintenance datetime NULL,
    ScheduledMaintenanceNotes ntext NULL,
    CreatedBy int NOT NULL DEFAULT 0,
    LastUpdatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NOT NULL,
    LastUpdated datetime NOT NULL
)
GO
CREATE TABLE tbl_VCRMOrganization (
    OrganizationID uniqueidentifier NOT NULL PRIMARY KEY,
    Name1 nvarchar(255) NOT NULL DEFAULT '',
    Name2 nvarchar(255) NULL,
    Description ntext NULL,
    OrganizationTypeID int NULL,
    IndustryID int NULL,
    LeadSourceID int NULL,
    RatingID int NULL,
    ContactMethodID int NULL,
    OwningGroupID int NULL,
    AccountManagerID int NULL,
    PrimaryContactID uniqueidentifier NULL,
    DoNotPhone bit NULL DEFAULT 0,
    DoNotFax bit NULL DEFAULT 0,
    DoNotMail bit NULL DEFAULT 0,
    DoNotEmail bit NULL DEFAULT 0,
    ToBeDeleted bit NULL DEFAULT 0,
    RecordLockedBy int NULL DEFAULT 0,
    ScheduledMaintenance datetime NULL,
    ScheduledMaintenanceNotes ntext NULL,
    CreatedBy int NOT NULL DEFAULT 0,
    LastUpdatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NOT NULL,
    LastUpdated datetime NOT NULL
)
GO
CREATE TABLE tbl_VCRMOrganizationAccount (
    OrganizationID uniqueidentifier NOT NULL PRIMARY KEY,
    ABN nvarchar(50) NULL,
    AccountStatusID int NULL,
    CreditTermID int NULL,
    CreditLimit money NULL,
    Discount float NULL,
    TaxCodeID int NULL
)
GO
CREATE TABLE tbl_VCRMContactOrganization (
    ContactID uniqueidentifier NOT NULL,
    OrganizationNumber int NOT NULL,
    OrganizationID uniqueidentifier NULL,
    Name1 nvarchar(255) NULL,
    Name2 nvarchar(255) NULL,
    AddressID uniqueidentifier NULL,
    IsPrimaryOrganization bit NULL DEFAULT 0,
    JobTitle nvarchar(255) NULL,
    EmployeeID nvarchar(100) NULL,
    OrganizationLevel1 nvarchar(255) NULL,
    OrganizationLevel2 nvarchar(255) NULL,
    OrganizationLevel3 nvarchar(255) NULL,
    OrganizationLevel4 nvarchar(255) NULL,
    AssistantName nvarchar(255) NULL,
    AssistantPhone nvarchar(50) NULL,
    ManagerName nvarchar(255) NULL,
    ManagerPhone nvarchar(50) NULL,
    Notes ntext NULL,
    ScheduledMaintenance datetime NULL,
    ScheduledMaintenanceNotes ntext NULL,
    CreatedBy int NOT NULL DEFAULT 0,
    LastUpdatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NOT NULL,
    LastUpdated datetime NOT NULL,
    PRIMARY KEY (ContactID, OrganizationNumber)
)
GO
CREATE TABLE tbl_VCRMAddresses (
    AddressID uniqueidentifier NOT NULL PRIMARY KEY,
    ParentID uniqueidentifier NOT NULL,
    ParentTypeID int NOT NULL,
    AddressNumber int NOT NULL,
    AddressTypeID int NOT NULL DEFAULT 1,
    AddressName nvarchar(255) NULL,
    Address1 nvarchar(255) NULL,
    Address2 nvarchar(255) NULL,
    Address3 nvarchar(255) NULL,
    City nvarchar(100) NULL,
    StateID int NULL,
    Zip nvarchar(20) NULL,
    CountryID int NULL,
    EmailAddress1 nvarchar(255) NULL,
    EmailAddress2 nvarchar(255) NULL,
    EmailAddress3 nvarchar(255) NULL,
    Telephone1 nvarchar(50) NULL,
    Telephone2 nvarchar(50) NULL,
    Telephone3 nvarchar(50) NULL,
    Fax1 nvarchar(50) NULL,
    Fax2 nvarchar(50) NULL,
    WebSiteURL nvarchar(255) NULL,
    FTPSiteURL nvarchar(255) NULL,
    IsPrivate bit NULL DEFAULT 0,
    IsMailingAddress bit NULL DEFAULT 0,
    IsDisabled bit NULL DEFAULT 0,
    LinkToOrganization bit NULL DEFAULT 0,
    ScheduledMaintenance datetime NULL,
    ScheduledMaintenanceNotes ntext NULL,
    MaintenanceNotes ntext NULL,
    CreatedBy int NOT NULL DEFAULT 0,
    LastUpdatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NOT NULL,
    LastUpdated datetime NOT NULL
)
GO
CREATE TABLE tbl_VCRMContactPhoto (
    ContactID uniqueidentifier NOT NULL PRIMARY KEY,
    ImageFileName1 nvarchar(255) NULL,
    ImageWidth1 int NULL,
    ImageHeight1 int NULL,
    ImageSize1 int NULL,
    ImageBinary1 image NULL,
    ContentType1 nvarchar(100) NULL,
    ShowPhoto1 bit NULL DEFAULT 1
)
GO
CREATE TABLE tbl_VCRMNotes (
    NoteID uniqueidentifier NOT NULL PRIMARY KEY,
    ParentID uniqueidentifier NOT NULL,
    ParentTypeID int NOT NULL,
    Subject nvarchar(255) NULL,
    Notes ntext NULL,
    IsPrivate bit NULL DEFAULT 0,
    IsDisabled bit NULL DEFAULT 0,
    CreatedBy int NOT NULL DEFAULT 0,
    LastUpdatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NOT NULL,
    LastUpdated datetime NOT NULL
)
GO
CREATE TABLE tbl_VCRMAttachments (
    RecordID nvarchar(50) NOT NULL,
    SeqNum int NOT NULL,
    FileName nvarchar(255) NULL,
    FileSize int NULL,
    FileObject image NULL,
    CreatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NULL,
    PRIMARY KEY (RecordID, SeqNum)
)
GO

-- Correspondence, functions, venues, invitations
CREATE TABLE tbl_VCRMCorrespondence (
    CorrespondenceID uniqueidentifier NOT NULL PRIMARY KEY,
    OrganizationID uniqueidentifier NULL,
    ContactID uniqueidentifier NULL,
    ParentID uniqueidentifier NULL,
    CorrespondenceTypeID int NOT NULL DEFAULT 0,
    CorrespondenceStatusID int NOT NULL DEFAULT 0,
    Duration int NOT NULL DEFAULT 0,
    PerformedOn datetime NULL,
    Subject nvarchar(255) NOT NULL DEFAULT '',
    MailFrom nvarchar(1000) NOT NULL DEFAULT '',
    MailTo nvarchar(2000) NOT NULL DEFAULT '',
    MailCc nvarchar(2000) NOT NULL DEFAULT '',
    MailBcc nvarchar(2000) NOT NULL DEFAULT '',
    Message ntext NOT NULL DEFAULT '',
    SendMail bit NOT NULL DEFAULT 0,
    CreatedBy int NOT NULL DEFAULT 0,
    LastUpdatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NOT NULL,
    LastUpdated datetime NOT NULL
)
GO
CREATE TABLE tbl_VCRMContactCorrespondenceAttachments (
    CorrespondenceID uniqueidentifier NULL,
    UpdateGUID uniqueidentifier NULL,
    SeqNum int NOT NULL,
    FileName nvarchar(255) NULL,
    FileSize int NULL,
    FileObject image NULL,
    DateEntered datetime NULL
)
GO
CREATE TABLE tbl_VCRMVenue (
    VenueID uniqueidentifier NOT NULL PRIMARY KEY,
    VenueName1 nvarchar(255) NOT NULL DEFAULT '',
    VenueName2 nvarchar(255) NULL,
    Location1 nvarchar(255) NULL,
    Location2 nvarchar(255) NULL,
    Location3 nvarchar(255) NULL,
    Location4 nvarchar(255) NULL,
    OwningGroupID int NULL,
    ToBeDeleted bit NULL DEFAULT 0,
    ScheduledMaintenance datetime NULL,
    MaintenanceNotes ntext NULL,
    CreatedBy int NOT NULL DEFAULT 0,
    LastUpdatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NOT NULL,
    LastUpdated datetime NOT NULL
)
GO
CREATE TABLE tbl_VCRMFunction (
    FunctionID uniqueidentifier NOT NULL PRIMARY KEY,
    VenueID uniqueidentifier NULL,
    FunctionName nvarchar(255) NOT NULL DEFAULT '',
    FunctionDescription nvarchar(4000) NULL,
    FunctionNotes ntext NULL,
    FunctionCategoryID int NULL,
    FunctionDate datetime NULL,
    FunctionGuests bit NULL DEFAULT 0,
    OwningGroupID int NULL,
    ToBeDeleted bit NULL DEFAULT 0,
    CreatedBy int NOT NULL DEFAULT 0,
    LastUpdatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NOT NULL,
    LastUpdated datetime NOT NULL
)
GO
CREATE TABLE tbl_VCRMInvitation (
    InvitationID uniqueidentifier NOT NULL PRIMARY KEY,
    CorrespondenceID uniqueidentifier NOT NULL,
    FunctionID uniqueidentifier NULL,
    AddressID uniqueidentifier NULL,
    OrganizationID uniqueidentifier NULL,
    InvitationSent datetime NULL,
    Attendance int NULL DEFAULT 0,
    UseSalutation bit NULL DEFAULT 0,
    UsePostnominals bit NULL DEFAULT 0,
    UseTitle bit NULL DEFAULT 0,
    Replied bit NULL DEFAULT 0,
    Present bit NULL DEFAULT 0,
    AttendingWith nvarchar(255) NULL,
    CreatedBy int NOT NULL DEFAULT 0,
    LastUpdatedBy int NOT NULL DEFAULT 0,
    DateEntered datetime NOT NULL,
    LastUpdated datetime NOT NULL
)
GO

-- Contracts
CREATE TABLE tbl_VCRMContracts (
    ContractID int NOT NULL PRIMARY KEY,
    ContractNum nvarchar(50) NULL,
    ContractTitle nvarchar(255) NULL,
    ContactID uniqueidentifier NULL,
    OrganizationID uniqueidentifier NULL,
    ContractTypeID int NULL,
    ContractStatusID int NULL,
    PONumber nvarchar(50) NULL,
    InvoiceNumber nvarchar(50) NULL,
    StartDate datetime NULL,
    EndDate datetime NULL,
    NotifyDays int NULL,
    ContractAmount money NULL,
    MonthlyCost money NULL,
    CurrentCost money NULL,
    Discount float NULL,
    OwnerID int NULL,
    SignedByID int NULL,
    RevDate datetime NULL,
    RevNDays int NULL,
    PriceRevDate datetime NULL,
    PriceRevNDays int NULL,
    InsCertDate datetime NULL,
    InsCertNDays int NULL,
    Description ntext NULL,
    Notes ntext NULL,
    Terms ntext NULL,
    Termination ntext NULL,
    License ntext NULL,
    Ownership ntext NULL,
    Warranty ntext NULL,
    Confidentiality ntext NULL,
    Indemnification ntext NULL,
    CreatedBy int NULL,
    LastUpdatedBy int NULL,
    DateEntered datetime NULL,
    LastUpdated datetime NULL
)
GO
CREATE TABLE tbl_VCRMContractFinancials (
    TransactionID int NOT NULL PRIMARY KEY,
    ContractID int NOT NULL,
    TransactionName nvarchar(255) NULL,
    TransactionDate datetime NULL,
    Description ntext NULL,
    Notes ntext NULL,
    AccountCodeID int NULL,
    TaxCodeID int NULL,
    Credit money NULL,
    Debit money NULL,
    Hours float NULL,
    CreatedBy int NULL,
    LastUpdatedBy int NULL,
    DateEntered datetime NULL,
    LastUpdated datetime NULL
)
GO

-- Custom tables of the jalleVan pages (005) and 004's maintenance service
CREATE TABLE tbl_OBTAFENCourses (
    CourseID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CourseName nvarchar(255) NOT NULL,
    OrganizationID uniqueidentifier NULL,
    Cost money NULL,
    StartDate datetime NULL,
    EndDate datetime NULL,
    Notes nvarchar(2000) NULL
)
GO
CREATE TABLE tbl_OBTAFENTraining (
    ContactID uniqueidentifier NOT NULL,
    CourseID int NOT NULL,
    DateAttended datetime NULL,
    DateCompleted datetime NULL,
    LicenseExpiry datetime NULL,
    CertificateNo nvarchar(255) NULL,
    TrainingPoints int NULL,
    Notes nvarchar(2000) NULL,
    PRIMARY KEY (ContactID, CourseID)
)
GO
CREATE TABLE tbl_OBTAFENContactTraining (
    ContactID uniqueidentifier NOT NULL,
    CourseID int NOT NULL,
    DateAttended datetime NULL,
    DateCompleted datetime NULL,
    LicenseExpiry datetime NULL,
    CertificateNo nvarchar(255) NULL,
    TrainingPoints int NULL,
    Notes nvarchar(2000) NULL,
    PRIMARY KEY (ContactID, CourseID)
)
GO
CREATE TABLE tbl_OBTAFENFuelCard (
    OrganizationID uniqueidentifier NOT NULL,
    CarRegoNo nvarchar(50) NOT NULL,
    FuelCardNo nvarchar(100) NOT NULL,
    AccountNo nvarchar(100) NOT NULL,
    ServiceType nvarchar(255) NULL,
    Supplier nvarchar(255) NULL,
    Notes ntext NULL,
    DateEntered datetime NULL,
    LastUpdated datetime NULL
)
GO
CREATE TABLE tbl_OBTAFENContactExtend (
    ContactID uniqueidentifier NOT NULL PRIMARY KEY,
    OrganizationID uniqueidentifier NULL,
    DateStarted datetime NULL,
    DateResigned datetime NULL,
    CITBNo nvarchar(100) NULL
)
GO
CREATE TABLE tbl_OBTAFENPhoneDeals (
    ParentID uniqueidentifier NOT NULL,
    ParentTypeID int NULL,
    PhoneNo nvarchar(100) NOT NULL,
    CustomerNo nvarchar(255) NULL,
    Notes ntext NULL,
    DateEntered datetime NULL,
    LastUpdated datetime NULL
)
GO
CREATE TABLE tbl_OBTAFENEndorsements (
    EndorsementID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Endorsement varchar(255) NOT NULL,
    Description varchar(2000) NULL
)
GO
CREATE TABLE tbl_OBTAFENContactEndorsement (
    ContactID uniqueidentifier NOT NULL,
    EndorsementID int NOT NULL,
    LicenseNo varchar(255) NULL,
    Notes varchar(2000) NULL
)
GO
CREATE TABLE tbl_OBTAFENOrganizationExtend (
    OrganizationID uniqueidentifier NOT NULL PRIMARY KEY,
    CITBNo nvarchar(100) NULL,
    OperationalZip nvarchar(1000) NULL,
    PeakStartTime smalldatetime NULL,
    PeakEndTime smalldatetime NULL,
    OffPeakStartTime smalldatetime NULL,
    OffPeakEndTime smalldatetime NULL,
    MembershipID int NULL,
    DateJoined datetime NULL,
    DateSuspended datetime NULL
)
GO
CREATE TABLE tbl_OBTAFENOrganizationWorkType (
    OrganizationID uniqueidentifier NOT NULL,
    WorkTypeID int NOT NULL
)
GO
CREATE TABLE tbl_OBTAFENTypeOfWork (
    TypeOfWorkID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TypeOfWork nvarchar(255) NOT NULL,
    Status bit NOT NULL DEFAULT 1
)
GO
CREATE TABLE tbl_OBTAFENLicenses (
    ParentID uniqueidentifier NOT NULL,
    ParentTypeID int NOT NULL,
    Building nvarchar(100) NULL,
    Plumbing nvarchar(100) NULL,
    Gas nvarchar(100) NULL,
    Electrical nvarchar(100) NULL,
    EcoSmart nvarchar(100) NULL
)
GO

-- Stored procedures. The *_By_Page procedures take the caller's WHERE text (ReqCriteria), a sort
-- column number (SortBy), a direction (SortOrder 1 or -1), the page and its size, and return one
-- page of rows plus the row count in TotalRecords; sp_Get_Page does the counting and paging.
CREATE PROCEDURE sp_Get_Page
    @Columns nvarchar(max),
    @From nvarchar(max),
    @OrderBy nvarchar(1000),
    @CurrentPage int,
    @PageSize int,
    @TotalRecords int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Sql nvarchar(max)
    DECLARE @First int
    DECLARE @Last int
    IF @PageSize IS NULL OR @PageSize < 1 SET @PageSize = 20
    IF @CurrentPage IS NULL OR @CurrentPage < 1 SET @CurrentPage = 1
    SET @First = (@CurrentPage - 1) * @PageSize + 1
    SET @Last = @CurrentPage * @PageSize
    SET @Sql = N'SELECT @Total = COUNT(*) ' + @From
    EXEC sp_executesql @Sql, N'@Total int OUTPUT', @Total = @TotalRecords OUTPUT
    SET @Sql = N'SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY ' + @OrderBy + N') AS RowNum, ' + @Columns + N' ' + @From +
        N') AS PagedRows WHERE RowNum BETWEEN ' + CAST(@First AS nvarchar(12)) + N' AND ' + CAST(@Last AS nvarchar(12)) + N' ORDER BY RowNum'
    EXEC (@Sql)
END
GO
CREATE PROCEDURE sp_Get_Contacts_By_Page
    @Search bit = 0,
    @ReqCriteria nvarchar(max) = N'',
    @SortBy int = 1,
    @SortOrder int = 1,
    @CurrentPage int = 1,
    @PageSize int = 20,
    @TotalRecords int = 0 OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Dir nvarchar(5)
    DECLARE @From nvarchar(max)
    DECLARE @OrderBy nvarchar(1000)
    SET @Dir = CASE WHEN @SortOrder = -1 THEN N' DESC' ELSE N' ASC' END
    SET @From = N'FROM tbl_VCRMContact LEFT OUTER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.ContactID = tbl_VCRMContact.ContactID' +
        N' LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMContactOrganization.OrganizationID' +
        N' LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID AND tbl_VCRMAddresses.ParentTypeID = 2'
    IF @ReqCriteria LIKE N'%tbl_VCRMContactCategory%'
        SET @From = @From + N' LEFT OUTER JOIN tbl_VCRMContactCategory ON tbl_VCRMContactCategory.ContactID = tbl_VCRMContact.ContactID'
    SET @From = @From + N' ' + ISNULL(@ReqCriteria, N'')
    SET @OrderBy = CASE @SortBy
        WHEN 2 THEN N'tbl_VCRMOrganization.Name1' + @Dir + N', tbl_VCRMContactOrganization.Name1' + @Dir
        WHEN 3 THEN N'tbl_VCRMAddresses.Telephone1' + @Dir
        WHEN 4 THEN N'tbl_VCRMAddresses.EmailAddress1' + @Dir
        ELSE N'tbl_VCRMContact.LastName' + @Dir + N', tbl_VCRMContact.FirstName' + @Dir END
    EXEC sp_Get_Page
        N'tbl_VCRMContact.ContactID, tbl_VCRMContactOrganization.OrganizationID, tbl_VCRMContact.LastName + N'', '' + tbl_VCRMContact.FirstName + ISNULL(N'' '' + tbl_VCRMContact.MiddleName, N'''') AS FullName, (CASE WHEN tbl_VCRMContactOrganization.OrganizationID IS NULL THEN tbl_VCRMContactOrganization.Name1 ELSE tbl_VCRMOrganization.Name1 END) AS Name1, tbl_VCRMAddresses.Telephone1, tbl_VCRMAddresses.EmailAddress1, tbl_VCRMAddresses.AddressNumber, tbl_VCRMContactOrganization.OrganizationNumber, tbl_VCRMContact.ToBeDeleted, tbl_VCRMContact.RecordLockedBy, (SELECT FirstName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContact.RecordLockedBy) AS LockedFN, (SELECT LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContact.RecordLockedBy) AS LockedLN',
        @From, @OrderBy, @CurrentPage, @PageSize, @TotalRecords OUTPUT
END
GO
CREATE PROCEDURE sp_Get_Addresses_By_Page
    @ReqCriteria nvarchar(max) = N'',
    @SortBy int = 1,
    @SortOrder int = 1,
    @CurrentPage int = 1,
    @PageSize int = 20,
    @TotalRecords int = 0 OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Dir nvarchar(5)
    DECLARE @OrderBy nvarchar(1000)
    DECLARE @From nvarchar(max)
    SET @Dir = CASE WHEN @SortOrder = -1 THEN N' DESC' ELSE N' ASC' END
    SET @OrderBy = CASE @SortBy WHEN 2 THEN N'Address1' WHEN 3 THEN N'Telephone1' WHEN 4 THEN N'EmailAddress1' ELSE N'AddressName' END + @Dir
    SET @From = N'FROM tbl_VCRMAddresses ' + ISNULL(@ReqCriteria, N'')
    EXEC sp_Get_Page
        N'AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, AddressName, Address1, Address2, Address3, City, Telephone1, EmailAddress1, IsPrivate, IsMailingAddress',
        @From, @OrderBy, @CurrentPage, @PageSize, @TotalRecords OUTPUT
END
GO
CREATE PROCEDURE sp_Get_Functions_By_Page
    @ReqCriteria nvarchar(max) = N'',
    @SortBy int = 1,
    @SortOrder int = 1,
    @CurrentPage int = 1,
    @PageSize int = 20,
    @TotalRecords int = 0 OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Dir nvarchar(5)
    DECLARE @OrderBy nvarchar(1000)
    DECLARE @From nvarchar(max)
    SET @Dir = CASE WHEN @SortOrder = -1 THEN N' DESC' ELSE N' ASC' END
    SET @OrderBy = CASE @SortBy WHEN 2 THEN N'tbl_VCRMVenue.VenueName1' WHEN 3 THEN N'tbl_VCRMFunction.FunctionDate'
        WHEN 4 THEN N'tbl_VCRMFunction.DateEntered' WHEN 5 THEN N'tbl_VCRMFunction.LastUpdated' ELSE N'tbl_VCRMFunction.FunctionName' END + @Dir
    SET @From = N'FROM tbl_VCRMFunction LEFT OUTER JOIN tbl_VCRMVenue ON tbl_VCRMVenue.VenueID = tbl_VCRMFunction.VenueID' +
        N' LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMFunction.VenueID AND tbl_VCRMAddresses.ParentTypeID = 3 ' + ISNULL(@ReqCriteria, N'')
    EXEC sp_Get_Page
        N'tbl_VCRMFunction.FunctionID, tbl_VCRMFunction.FunctionName, tbl_VCRMFunction.VenueID, tbl_VCRMVenue.VenueName1 AS VenueName, tbl_VCRMFunction.FunctionCategoryID, tbl_VCRMFunction.FunctionDate, tbl_VCRMFunction.ToBeDeleted, tbl_VCRMFunction.DateEntered, tbl_VCRMFunction.LastUpdated',
        @From, @OrderBy, @CurrentPage, @PageSize, @TotalRecords OUTPUT
END
GO
CREATE PROCEDURE sp_Get_Venues_By_Page
    @ReqCriteria nvarchar(max) = N'',
    @SortBy int = 1,
    @SortOrder int = 1,
    @CurrentPage int = 1,
    @PageSize int = 20,
    @TotalRecords int = 0 OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Dir nvarchar(5)
    DECLARE @OrderBy nvarchar(1000)
    DECLARE @From nvarchar(max)
    SET @Dir = CASE WHEN @SortOrder = -1 THEN N' DESC' ELSE N' ASC' END
    SET @OrderBy = CASE @SortBy WHEN 2 THEN N'tbl_VCRMVenue.LastUpdated' ELSE N'tbl_VCRMVenue.VenueName1' END + @Dir
    SET @From = N'FROM tbl_VCRMVenue LEFT OUTER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID AND tbl_VCRMAddresses.ParentTypeID = 3 AND tbl_VCRMAddresses.AddressNumber = 1 ' + ISNULL(@ReqCriteria, N'')
    EXEC sp_Get_Page
        N'tbl_VCRMVenue.VenueID, tbl_VCRMVenue.VenueName1, tbl_VCRMVenue.VenueName2, tbl_VCRMAddresses.AddressID, tbl_VCRMAddresses.City, tbl_VCRMAddresses.Telephone1, tbl_VCRMVenue.ToBeDeleted, tbl_VCRMVenue.DateEntered, tbl_VCRMVenue.LastUpdated',
        @From, @OrderBy, @CurrentPage, @PageSize, @TotalRecords OUTPUT
END
GO
CREATE PROCEDURE sp_Get_Correspondences_By_Page
    @ReqCriteria nvarchar(max) = N'',
    @SortBy int = 6,
    @SortOrder int = 1,
    @CurrentPage int = 1,
    @PageSize int = 20,
    @TotalRecords int = 0 OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Dir nvarchar(5)
    DECLARE @OrderBy nvarchar(1000)
    DECLARE @From nvarchar(max)
    SET @Dir = CASE WHEN @SortOrder = -1 THEN N' DESC' ELSE N' ASC' END
    SET @OrderBy = CASE @SortBy WHEN 1 THEN N'tbl_VCRMCorrespondence.Subject'
        WHEN 2 THEN N'tbl_VCRMContact.FirstName' + @Dir + N', tbl_VCRMContact.LastName'
        WHEN 3 THEN N'tbl_VCRMOrganization.Name1' WHEN 4 THEN N'tbl_VCRMContactCorrespondenceType.CorrespondenceType'
        WHEN 5 THEN N'tbl_VCRMCorrespondenceStatus.Status' WHEN 7 THEN N'tbl_VCRMCorrespondence.LastUpdated'
        ELSE N'tbl_VCRMCorrespondence.DateEntered' END + @Dir
    SET @From = N'FROM tbl_VCRMCorrespondence LEFT OUTER JOIN tbl_VCRMContact ON tbl_VCRMContact.ContactID = tbl_VCRMCorrespondence.ContactID' +
        N' LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMCorrespondence.OrganizationID' +
        N' LEFT OUTER JOIN tbl_VCRMFunction ON tbl_VCRMFunction.FunctionID = tbl_VCRMCorrespondence.ParentID' +
        N' LEFT OUTER JOIN tbl_VCRMContactCorrespondenceType ON tbl_VCRMContactCorrespondenceType.CorrespondenceTypeID = tbl_VCRMCorrespondence.CorrespondenceTypeID' +
        N' LEFT OUTER JOIN tbl_VCRMCorrespondenceStatus ON tbl_VCRMCorrespondenceStatus.StatusID = tbl_VCRMCorrespondence.CorrespondenceStatusID ' + ISNULL(@ReqCriteria, N'')
    EXEC sp_Get_Page
        N'tbl_VCRMCorrespondence.CorrespondenceID, tbl_VCRMCorrespondence.ContactID, tbl_VCRMCorrespondence.OrganizationID, tbl_VCRMCorrespondence.ParentID, tbl_VCRMCorrespondence.Subject, tbl_VCRMContact.FirstName + N'' '' + tbl_VCRMContact.LastName AS FullName, tbl_VCRMOrganization.Name1 AS OrganizationName, tbl_VCRMContactCorrespondenceType.CorrespondenceType, tbl_VCRMCorrespondenceStatus.Status, tbl_VCRMCorrespondence.SendMail, tbl_VCRMCorrespondence.DateEntered, tbl_VCRMCorrespondence.LastUpdated',
        @From, @OrderBy, @CurrentPage, @PageSize, @TotalRecords OUTPUT
END
GO
CREATE PROCEDURE sp_Get_Contracts_By_Page
    @ReqCriteria nvarchar(max) = N'',
    @SortBy int = 1,
    @SortOrder int = 1,
    @CurrentPage int = 1,
    @PageSize int = 20,
    @TotalRecords int = 0 OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Dir nvarchar(5)
    DECLARE @OrderBy nvarchar(1000)
    DECLARE @From nvarchar(max)
    SET @Dir = CASE WHEN @SortOrder = -1 THEN N' DESC' ELSE N' ASC' END
    SET @OrderBy = CASE @SortBy WHEN 2 THEN N'ContractTitle' WHEN 3 THEN N'DateEntered' WHEN 4 THEN N'LastUpdated' ELSE N'ContractNum' END + @Dir
    SET @From = N'FROM tbl_VCRMContracts ' + ISNULL(@ReqCriteria, N'')
    EXEC sp_Get_Page
        N'ContractID, ContractNum, ContractTitle, ContactID, OrganizationID, StartDate, EndDate, DateEntered, LastUpdated',
        @From, @OrderBy, @CurrentPage, @PageSize, @TotalRecords OUTPUT
END
GO
CREATE PROCEDURE sp_Get_ContractFinancials_By_Page
    @ReqCriteria nvarchar(max) = N'',
    @SortBy int = 5,
    @SortOrder int = 1,
    @CurrentPage int = 1,
    @PageSize int = 20,
    @TotalRecords int = 0 OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Dir nvarchar(5)
    DECLARE @OrderBy nvarchar(1000)
    DECLARE @From nvarchar(max)
    SET @Dir = CASE WHEN @SortOrder = -1 THEN N' DESC' ELSE N' ASC' END
    SET @OrderBy = CASE @SortBy WHEN 1 THEN N'TransactionName' WHEN 2 THEN N'AccountCodeID' WHEN 3 THEN N'Credit' WHEN 4 THEN N'Debit' ELSE N'TransactionDate' END + @Dir
    SET @From = N'FROM tbl_VCRMContractFinancials ' + ISNULL(@ReqCriteria, N'')
    EXEC sp_Get_Page
        N'TransactionID, ContractID, TransactionName, AccountCodeID, (SELECT AccountCode FROM tbl_VCRMAccountCodes WHERE tbl_VCRMAccountCodes.AccountCodeID = tbl_VCRMContractFinancials.AccountCodeID) AS AccountCode, Credit, Debit, Hours, TransactionDate, DateEntered, LastUpdated',
        @From, @OrderBy, @CurrentPage, @PageSize, @TotalRecords OUTPUT
END
GO
CREATE PROCEDURE sp_Get_ScheduledMaintenance_By_Page
    @SortBy int = 2,
    @SortOrder int = 1,
    @CurrentPage int = 1,
    @PageSize int = 20,
    @TotalRecords int = 0 OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @Dir nvarchar(5)
    DECLARE @OrderBy nvarchar(1000)
    SET @Dir = CASE WHEN @SortOrder = -1 THEN N' DESC' ELSE N' ASC' END
    SET @OrderBy = CASE @SortBy WHEN 1 THEN N'Title' ELSE N'ScheduledMaintenance' END + @Dir
    EXEC sp_Get_Page N'ParentTypeID, ParentID, Title, ScheduledMaintenance',
        N'FROM (SELECT 2 AS ParentTypeID, ContactID AS ParentID, FirstName + N'' '' + LastName AS Title, ScheduledMaintenance FROM tbl_VCRMContact WHERE ScheduledMaintenance IS NOT NULL UNION ALL SELECT 1 AS ParentTypeID, OrganizationID AS ParentID, Name1 AS Title, ScheduledMaintenance FROM tbl_VCRMOrganization WHERE ScheduledMaintenance IS NOT NULL) AS Maintenance',
        @OrderBy, @CurrentPage, @PageSize, @TotalRecords OUTPUT
END
GO
CREATE PROCEDURE sp_AddContactToOrganization
    @ContactID uniqueidentifier,
    @OrganizationID uniqueidentifier,
    @SessionUserID int
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @OrganizationNumber int
    DECLARE @AddressID uniqueidentifier
    SELECT @OrganizationNumber = ISNULL(MAX(OrganizationNumber), 0) + 1 FROM tbl_VCRMContactOrganization WHERE ContactID = @ContactID
    SELECT TOP 1 @AddressID = AddressID FROM tbl_VCRMAddresses WHERE ParentID = @OrganizationID AND ParentTypeID = 1 ORDER BY IsMailingAddress DESC, AddressNumber
    SET NOCOUNT OFF
    INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationNumber, OrganizationID, Name1, Name2, AddressID, IsPrimaryOrganization,
        CreatedBy, LastUpdatedBy, DateEntered, LastUpdated)
    SELECT @ContactID, @OrganizationNumber, OrganizationID, Name1, Name2, @AddressID, CASE WHEN @OrganizationNumber = 1 THEN 1 ELSE 0 END,
        @SessionUserID, @SessionUserID, GETDATE(), GETDATE()
    FROM tbl_VCRMOrganization WHERE OrganizationID = @OrganizationID
END
GO
CREATE PROCEDURE sp_DeleteContactFromOrganization
    @ContactID uniqueidentifier,
    @OrganizationID uniqueidentifier
AS
BEGIN
    DELETE FROM tbl_VCRMContactOrganization WHERE ContactID = @ContactID AND OrganizationID = @OrganizationID
END
GO
CREATE PROCEDURE sp_UpdateContactOrganizationAddress
    @OrganizationID uniqueidentifier
AS
BEGIN
    DECLARE @AddressID uniqueidentifier
    SELECT TOP 1 @AddressID = AddressID FROM tbl_VCRMAddresses WHERE ParentID = @OrganizationID AND ParentTypeID = 1 ORDER BY IsMailingAddress DESC, AddressNumber
    IF @AddressID IS NOT NULL
        UPDATE tbl_VCRMContactOrganization SET AddressID = @AddressID WHERE OrganizationID = @OrganizationID
END
GO
CREATE PROCEDURE sp_DeleteArchivedContacts
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM tbl_VCRMAddresses WHERE ParentTypeID = 2 AND ParentID IN (SELECT ContactID FROM tbl_VCRMContact WHERE ToBeDeleted = 1)
    DELETE FROM tbl_VCRMContactOrganization WHERE ContactID IN (SELECT ContactID FROM tbl_VCRMContact WHERE ToBeDeleted = 1)
    DELETE FROM tbl_VCRMContactCategory WHERE ContactID IN (SELECT ContactID FROM tbl_VCRMContact WHERE ToBeDeleted = 1)
    DELETE FROM tbl_VCRMContactPhoto WHERE ContactID IN (SELECT ContactID FROM tbl_VCRMContact WHERE ToBeDeleted = 1)
    DELETE FROM tbl_VCRMNotes WHERE ParentTypeID = 2 AND ParentID IN (SELECT ContactID FROM tbl_VCRMContact WHERE ToBeDeleted = 1)
    DELETE FROM tbl_VCRMSearchDates WHERE ParentTypeID = 2 AND ParentID IN (SELECT ContactID FROM tbl_VCRMContact WHERE ToBeDeleted = 1)
    SET NOCOUNT OFF
    DELETE FROM tbl_VCRMContact WHERE ToBeDeleted = 1
END
GO
CREATE PROCEDURE sp_DeleteArchivedOrganizations
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM tbl_VCRMAddresses WHERE ParentTypeID = 1 AND ParentID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1)
    DELETE FROM tbl_VCRMContactOrganization WHERE OrganizationID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1)
    DELETE FROM tbl_VCRMOrganizationCategory WHERE OrganizationID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1)
    DELETE FROM tbl_VCRMNotes WHERE ParentTypeID = 1 AND ParentID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1)
    DELETE FROM tbl_VCRMSearchDates WHERE ParentTypeID = 1 AND ParentID IN (SELECT OrganizationID FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1)
    SET NOCOUNT OFF
    DELETE FROM tbl_VCRMOrganization WHERE ToBeDeleted = 1
END
GO
