Imports System.Data.SqlClient
Imports AlreRen.velveRex.Library
Imports Xunit

''' <summary>
''' The CRM data classes (006) against the CRM database on the SQL Server stand-in.
''' </summary>
Public Class LibraryTests
    ''' <summary>
    ''' The facts all share this database, so rows are made unique with new GUIDs and counts are
    ''' compared before and after.
    ''' </summary>
    Private Shared ReadOnly strConnect As String = StandIn.ConnectionString("VelveRex")

    Private Shared Function RunSql(ByVal strSQL As String, ByVal ParamArray objValues() As Object) As Object
        Return StandIn.RunSql(strConnect, strSQL, objValues)
    End Function

    ''' <summary>
    ''' Inserts a user under a fresh GUID username, so the insert never clashes with an existing
    ''' name and the lookup by that username finds exactly this row. ManageFunctions is set to 1 so
    ''' that UserDetails can be checked for it.
    ''' </summary>
    Private Shared Function NewUser(ByVal strFirstName As String, ByVal strLastName As String) As Integer
        Dim strUsername As String = Guid.NewGuid.ToString("N")
        RunSql("Insert Into tbl_Users (Username, Password, FirstName, LastName, ManageFunctions) Values (@p0, 'pw', @p1, @p2, 1)", strUsername, strFirstName, strLastName)
        Return CInt(RunSql("Select UserID From tbl_Users Where Username = @p0", strUsername))
    End Function

    ''' <summary>
    ''' Set_ContactDetails assigns ContactID. The callers rely on that Guid as the parent of
    ''' addresses, organisations and links.
    ''' </summary>
    Private Shared Function NewContact(ByVal strFirstName As String) As ContactDetails
        Dim oContact As New ContactDetails With {.ConnectionString = strConnect, .FirstName = strFirstName, .LastName = "Smith", .Password = "s3cret!",
            .Birthday = #5/4/1980#, .CreatedBy = 1, .LastUpdatedBy = 1}
        oContact.Set_ContactDetails()
        Return oContact
    End Function

    <Fact>
    Public Sub Contact_SavesAndLoadsWithBusinessDetailsAndAddress()
        Dim oContact As ContactDetails = NewContact("Jane")
        ' ParentTypeID 2 is the value of ParentType.Contact, as the notes fact asserts.
        Dim oAddress As New AddressDetails With {.ConnectionString = strConnect, .ParentID = oContact.ContactID, .ParentTypeID = 2, .AddressNumber = 1,
            .AddressTypeID = 1, .City = "Sydney", .EmailAddress1 = "jane@example.com", .CreatedBy = 1}
        ' The save assigns AddressID, which the business link below then refers to.
        oAddress.Set_AddressDetails()
        Dim oBusiness As New BusinessDetails With {.ConnectionString = strConnect, .ContactID = oContact.ContactID, .OrganizationNumber = 1,
            .Name1 = "Acme", .JobTitle = "Engineer", .AddressID = oAddress.AddressID, .CreatedBy = 1}
        ' The business link is keyed by the contact and OrganizationNumber 1, and it carries the
        ' address's ID.
        oBusiness.SetContactOrganization()

        Dim oLoaded As New ContactDetails With {.ConnectionString = strConnect, .ContactID = oContact.ContactID}
        Assert.True(oLoaded.Get_ContactDetails())
        Assert.Equal("Jane", oLoaded.FirstName)
        Assert.Equal(#5/4/1980#, oLoaded.Birthday)
        ' The password loads back as it was given.
        Assert.Equal("s3cret!", oLoaded.Password)
        ' The stored column does not hold that text, so the class transforms the password on save
        ' and reverses it on load.
        Assert.NotEqual("s3cret!", RunSql("Select Password From tbl_VCRMContact Where ContactID = @p0", oContact.ContactID))
        Dim oLoadedAddress As New AddressDetails With {.ConnectionString = strConnect, .ParentID = oContact.ContactID, .ParentTypeID = 2, .AddressNumber = 1}
        ' An address is found by its parent, parent type and number together, not by AddressID.
        Assert.True(oLoadedAddress.Get_AddressDetails())
        Assert.Equal(oAddress.AddressID, oLoadedAddress.AddressID)
        Assert.Equal("Sydney", oLoadedAddress.City)
        Dim oLoadedBusiness As New BusinessDetails With {.ConnectionString = strConnect, .ContactID = oContact.ContactID, .OrganizationNumber = 1}
        oLoadedBusiness.GetContactOrganization()
        Assert.Equal("Engineer", oLoadedBusiness.JobTitle)
        Assert.Equal(oAddress.AddressID, oLoadedBusiness.AddressID)
    End Sub

    <Fact>
    Public Sub Contact_SavedAgainIsUpdatedNotAdded()
        Dim oContact As ContactDetails = NewContact("Tom")
        ' This count is taken after the first save. Saving again with ContactID already set must
        ' update the row, leaving the count unchanged.
        Dim intCount As Integer = CInt(RunSql("Select Count(*) From tbl_VCRMContact"))
        oContact.LastName = "Jones"
        oContact.Set_ContactDetails()

        Assert.Equal(intCount, CInt(RunSql("Select Count(*) From tbl_VCRMContact")))
        Dim oLoaded As New ContactDetails With {.ConnectionString = strConnect, .ContactID = oContact.ContactID}
        oLoaded.Get_ContactDetails()
        Assert.Equal("Jones", oLoaded.LastName)
        ' The password still decodes correctly after an update that did not set it again.
        Assert.Equal("s3cret!", oLoaded.Password)
    End Sub

    <Fact>
    Public Sub Address_NewOneGetsNextNumberAndTakesTheMailingFlag()
        Dim guidParent As Guid = Guid.NewGuid
        Dim oFirst As New AddressDetails With {.ConnectionString = strConnect, .ParentID = guidParent, .ParentTypeID = 2, .AddressNumber = 1, .IsMailingAddress = True}
        oFirst.Set_AddressDetails()
        ' No AddressNumber is set, so the save chooses one.
        Dim oSecond As New AddressDetails With {.ConnectionString = strConnect, .ParentID = guidParent, .ParentTypeID = 2, .IsMailingAddress = True}
        oSecond.Set_AddressDetails()

        ' With only number 1 stored before it, the save gives this address 3.
        Assert.Equal(3, oSecond.AddressNumber)
        Dim oReloaded As New AddressDetails With {.ConnectionString = strConnect, .ParentID = guidParent, .ParentTypeID = 2, .AddressNumber = 1}
        oReloaded.Get_AddressDetails()
        ' Saving a new mailing address clears the flag on the parent's earlier address, so only
        ' the newest one stays marked.
        Assert.False(oReloaded.IsMailingAddress)
    End Sub

    <Fact>
    Public Sub Organization_LoadsWithContactManagerAndAccount()
        Dim oContact As ContactDetails = NewContact("Ann")
        Dim intManager As Integer = NewUser("Max", "Power")
        Dim guidOrganization As Guid = Guid.NewGuid
        ' Inserts the organisation directly with SQL, reusing @p3 for both DateEntered and
        ' LastUpdated.
        RunSql("Insert Into tbl_VCRMOrganization (OrganizationID, Name1, OwningGroupID, AccountManagerID, PrimaryContactID, DoNotFax, DateEntered, LastUpdated) " _
             & "Values (@p0, 'Acme Pty', 4, @p1, @p2, 1, @p3, @p3)", guidOrganization, intManager, oContact.ContactID, Now)
        Dim oAccount As New AccountDetails With {.ConnectionString = strConnect, .OrganizationID = guidOrganization, .ABN = "12 345", .CreditLimit = 1500.5, .Discount = 10}
        ' Account info is stored against the organisation's ID.
        oAccount.Set_AccountInfo()

        Dim oOrganization As New OrganizationDetails With {.ConnectionString = strConnect, .OrganizationID = guidOrganization}
        Assert.True(oOrganization.Get_OrganizationDetails(1))
        Assert.Equal("Acme Pty", oOrganization.Name1)
        Assert.Equal(4, oOrganization.OwningGroupID)
        ' The primary contact and the account manager come back as "first last" names, joined from
        ' the contact and user tables, not as IDs.
        Assert.Equal("Ann Smith", oOrganization.PrimaryContact)
        Assert.Equal("Max Power", oOrganization.AccountManager)
        Assert.True(oOrganization.DoNotFax)
        Dim oLoadedAccount As New AccountDetails With {.ConnectionString = strConnect, .OrganizationID = guidOrganization}
        Assert.True(oLoadedAccount.Get_AccountInfo())
        Assert.Equal("12 345", oLoadedAccount.ABN)
        ' The credit limit keeps its fraction across the round trip.
        Assert.Equal(1500.5, oLoadedAccount.CreditLimit)
        Assert.Equal(10, oLoadedAccount.Discount)
        ' A contact linked to it takes its names, Name2 being NULL.
        Dim oLinked As New BusinessDetails With {.ConnectionString = strConnect, .ContactID = oContact.ContactID, .OrganizationNumber = 1, .OrganizationID = guidOrganization, .CreatedBy = 1}
        ' The link sets only OrganizationID, with no names of its own.
        oLinked.SetContactOrganization()
        Dim oLoadedLinked As New BusinessDetails With {.ConnectionString = strConnect, .ContactID = oContact.ContactID, .OrganizationNumber = 1}
        oLoadedLinked.GetContactOrganization()
        ' Loading the link takes Name1 from the organisation.
        Assert.Equal("Acme Pty", oLoadedLinked.Name1)
    End Sub

    <Fact>
    Public Sub Correspondence_SavesAndClaimsItsAttachment()
        Dim guidUpload As Guid = Guid.NewGuid
        ' Adds an attachment row under the upload GUID, with SeqNum -1 and no CorrespondenceID.
        RunSql("Insert Into tbl_VCRMContactCorrespondenceAttachments (UpdateGUID, SeqNum, FileName) Values (@p0, -1, 'a.txt')", guidUpload)
        Dim oCorrespondence As New CorrespondenceDetails With {.ConnectionString = strConnect, .CorrespondenceTypeID = 2, .Subject = "Hello",
            .MailTo = "x@example.com", .Message = "Body", .PerformedOn = #1/2/2024 10:00:00 AM#, .UpdateGUID = guidUpload, .CreatedBy = 1}
        ' Saving with that UpdateGUID claims the unowned attachment and renumbers it to 1, as
        ' checked below.
        oCorrespondence.SetCorrepondenceDetails()

        Dim oLoaded As New CorrespondenceDetails With {.ConnectionString = strConnect, .CorrespondenceID = oCorrespondence.CorrespondenceID}
        Assert.True(oLoaded.GetCorrespondenceDetails())
        Assert.Equal("Hello", oLoaded.Subject)
        Assert.Equal(#1/2/2024 10:00:00 AM#, oLoaded.PerformedOn)
        ' UpdateGUID round-trips with the correspondence, keeping its link to the attachments.
        Assert.Equal(guidUpload, oLoaded.UpdateGUID)
        Assert.Equal(1, CInt(RunSql("Select SeqNum From tbl_VCRMContactCorrespondenceAttachments Where UpdateGUID = @p0", guidUpload)))
    End Sub

    <Fact>
    Public Sub Correspondence_AttachmentOfAnotherCorrespondenceIsNotTaken()
        Dim guidOwner As Guid = Guid.NewGuid
        Dim guidUpload As Guid = Guid.NewGuid
        ' This attachment already belongs to another CorrespondenceID.
        RunSql("Insert Into tbl_VCRMContactCorrespondenceAttachments (CorrespondenceID, UpdateGUID, SeqNum) Values (@p0, @p1, 1)", guidOwner, guidUpload)
        Dim oCorrespondence As New CorrespondenceDetails With {.ConnectionString = strConnect, .Subject = "Other", .UpdateGUID = guidUpload}
        ' Saving with the same UpdateGUID leaves that owner unchanged. Only attachments without an
        ' owner are claimed.
        oCorrespondence.SetCorrepondenceDetails()

        Assert.Equal(guidOwner, RunSql("Select CorrespondenceID From tbl_VCRMContactCorrespondenceAttachments Where UpdateGUID = @p0", guidUpload))
    End Sub

    <Fact>
    Public Sub Invitation_SavesAndLoadsByCorrespondence()
        Dim oCorrespondence As New CorrespondenceDetails With {.ConnectionString = strConnect, .CorrespondenceTypeID = 1, .Subject = "Invitation - Gala"}
        ' The correspondence is saved first because the invitation is stored and loaded under its
        ' CorrespondenceID.
        oCorrespondence.SetCorrepondenceDetails()
        Dim guidFunction As Guid = Guid.NewGuid
        Dim oInvitation As New InvitationDetails With {.ConnectionString = strConnect, .CorrespondenceID = oCorrespondence.CorrespondenceID,
            .FunctionID = guidFunction, .UseSalutation = True, .Attendance = 2, .AttendingWith = "Partner", .InvitationSent = #3/1/2024#}
        oInvitation.SetInvitationDetails()

        Dim oLoaded As New InvitationDetails With {.ConnectionString = strConnect, .CorrespondenceID = oCorrespondence.CorrespondenceID}
        ' The invitation is found by CorrespondenceID alone; the InvitationID assigned at save
        ' must match.
        Assert.True(oLoaded.GetInvitationDetails())
        Assert.Equal(oInvitation.InvitationID, oLoaded.InvitationID)
        Assert.Equal(guidFunction, oLoaded.FunctionID)
        Assert.Equal(2, oLoaded.Attendance)
        Assert.Equal("Partner", oLoaded.AttendingWith)
        Assert.True(oLoaded.UseSalutation)
    End Sub

    <Fact>
    Public Sub Function_SavesAndLoads()
        Dim oFunction As New FunctionDetails With {.ConnectionString = strConnect, .FunctionName = "Gala", .FunctionDate = #6/30/2024 7:00:00 PM#,
            .FunctionGuests = True, .OwningGroupID = 1, .CreatedBy = 1}
        ' The save assigns FunctionID, which the load below uses.
        oFunction.SetFunctionDetails()

        Dim oLoaded As New FunctionDetails With {.ConnectionString = strConnect, .FunctionID = oFunction.FunctionID}
        oLoaded.GetFunctionDetails()
        Assert.Equal("Gala", oLoaded.FunctionName)
        Assert.Equal(#6/30/2024 7:00:00 PM#, oLoaded.FunctionDate)
        Assert.True(oLoaded.FunctionGuests)
        ' VenueID was never set, so it loads as Guid.Empty rather than failing on a missing value.
        Assert.Equal(Guid.Empty, oLoaded.VenueID)
    End Sub

    <Fact>
    Public Sub Venue_SavesAndLoadsWithItsAddress()
        Dim oVenue As New VenueDetails With {.ConnectionString = strConnect, .Name1 = "Town Hall", .Location2 = "Level 2", .OwningGroupID = 1,
            .ScheduledMaintenance = #7/1/2024#, .CreatedBy = 1}
        oVenue.SetVenueDetails()
        ' The address is linked to the venue only through ParentID = VenueID with
        ' ParentType.OrgRegion and number 1; the venue object is never given it.
        Dim oAddress As New AddressDetails With {.ConnectionString = strConnect, .ParentID = oVenue.VenueID, .ParentTypeID = ParentType.OrgRegion, .AddressNumber = 1}
        oAddress.Set_AddressDetails()

        Dim oLoaded As New VenueDetails With {.ConnectionString = strConnect, .VenueID = oVenue.VenueID}
        Assert.True(oLoaded.GetVenueDetails())
        Assert.Equal("Town Hall", oLoaded.Name1)
        Assert.Equal("Level 2", oLoaded.Location2)
        Assert.Equal(#7/1/2024#, oLoaded.ScheduledMaintenance)
        ' GetVenueDetails looks up the venue's address by that parent link and fills in its
        ' AddressID.
        Assert.Equal(oAddress.AddressID, oLoaded.AddressID)
    End Sub

    <Fact>
    Public Sub Note_SavesAndLoads()
        Dim guidParent As Guid = Guid.NewGuid
        Dim oNote As New NotesDetails With {.ConnectionString = strConnect, .ParentID = guidParent, .ParentTypeID = ParentType.Contact,
            .Subject = "Call back", .Body = "Next week", .CreatedBy = 1}
        oNote.SetNoteDetails()

        Dim oLoaded As New NotesDetails With {.ConnectionString = strConnect, .NoteID = oNote.NoteID}
        Assert.True(oLoaded.GetNoteDetails())
        Assert.Equal(guidParent, oLoaded.ParentID)
        ' ParentType.Contact is stored as 2.
        Assert.Equal(2, oLoaded.ParentTypeID)
        Assert.Equal("Next week", oLoaded.Body)
    End Sub

    <Fact>
    Public Sub Contract_SavesUnderTheNextNumber()
        Dim intOwner As Integer = NewUser("Olive", "Owner")
        Dim oContract As New ContractDetails With {.ConnectionString = strConnect}
        ' The caller takes the next number and assigns it before saving.
        Dim intContractID As Integer = oContract.Get_Next_ContractID()
        oContract.ContractID = intContractID
        oContract.ContractTitle = "Support"
        oContract.OwnerID = intOwner
        oContract.Set_ContractDetails()

        ' After the save, the next call yields one more, so the stored contract now holds the
        ' earlier number.
        Assert.Equal(intContractID + 1, oContract.Get_Next_ContractID())
        Dim oLoaded As New ContractDetails With {.ConnectionString = strConnect, .ContractID = intContractID}
        Assert.True(oLoaded.Get_ContractDetails(2))
        Assert.Equal("Support", oLoaded.ContractTitle)
        ' The owner's name is joined from the user table and formatted "Last, First".
        Assert.Equal("Owner, Olive", oLoaded.OwnerName)
    End Sub

    <Fact>
    Public Sub Transaction_SavesUnderTheNextNumber()
        Dim oTransaction As New ContractFinancialDetails With {.ConnectionString = strConnect}
        Dim intTransactionID As Integer = oTransaction.Get_Next_TransactionID()
        oTransaction.TransactionID = intTransactionID
        ' ContractID 7 is stored as given; the save does not check that it exists.
        oTransaction.ContractID = 7
        oTransaction.TransactionName = "Invoice 1"
        oTransaction.Credit = 250.25
        oTransaction.Set_ContractFinancials()

        ' As with contracts, saving under the handed-out number moves the next one up by one.
        Assert.Equal(intTransactionID + 1, oTransaction.Get_Next_TransactionID())
        Dim oLoaded As New ContractFinancialDetails With {.ConnectionString = strConnect, .TransactionID = intTransactionID}
        Assert.True(oLoaded.Get_ContractFinancials())
        Assert.Equal("Invoice 1", oLoaded.TransactionName)
        Assert.Equal(250.25, oLoaded.Credit)
    End Sub

    <Fact>
    Public Sub GlobalSettings_LoadsSettingsAndLabels()
        ' Settings are looked up by their Name column, and system labels come from a separate
        ' table.
        RunSql("Update tbl_ApplicationSettings Set Value1 = 'Test CRM' Where Name = 'apptitle'")
        RunSql("Update tbl_VCRMSystemLabels Set CustomLabel = 'Company' Where SystemLabel = 'SysLabel1'")
        Dim oSettings As New GlobalSettings With {.ConnectionString = strConnect}

        Assert.True(oSettings.LoadGlobalSettings())
        Assert.Equal("Test CRM", oSettings.AppTitle)
        Assert.Equal("Company", oSettings.SysLabels("SysLabel1"))
    End Sub

    <Fact>
    Public Sub ValidContactEmailAddress_KeepsAddressesAndResolvesContacts()
        Dim guidContact As Guid = Guid.NewGuid
        Dim oAddress As New AddressDetails With {.ConnectionString = strConnect, .ParentID = guidContact, .ParentTypeID = 2, .AddressNumber = 1,
            .EmailAddress1 = "ann@example.com"}
        oAddress.Set_AddressDetails()
        Dim oCorrespondence As New CorrespondenceDetails With {.ConnectionString = strConnect}

        ' A plain address is kept as it is. An entry of the form "Name [guid,Name]" is resolved to
        ' the email on that contact's address. Text that is neither is dropped, and the results
        ' are joined with ";" in input order.
        Assert.Equal("bob@example.com;ann@example.com",
                     oCorrespondence.GetValidContactEmailAddress("bob@example.com;Ann Smith [" & guidContact.ToString & ",Ann];not an address"))
    End Sub

    <Fact>
    Public Sub DateFormatTools_ReadsAndShowsBothRegions()
        Dim oAmerican As New DateFormatTools With {.Region = 1}
        Dim oBritish As New DateFormatTools With {.Region = 2}

        ' Region 1 shows dates month-first and region 2 day-first.
        Assert.Equal("12/31/2020", oAmerican.DisplayShortFormat(#12/31/2020#))
        Assert.Equal("31/12/2020", oBritish.DisplayShortFormat(#12/31/2020#))
        ' CorrectFormat reads the text in the region's own order and returns a string CDate can
        ' parse.
        Assert.Equal(#12/31/2020#, CDate(oAmerican.CorrectFormat("12/31/2020")))
        Assert.Equal(#12/31/2020#, CDate(oBritish.CorrectFormat("31/12/2020")))
        ' Read month-first, "31/12/2020" has month 31, so CorrectFormat returns an empty string
        ' instead of throwing.
        Assert.Equal("", oAmerican.CorrectFormat("31/12/2020"))
    End Sub

    <Fact>
    Public Sub ApplicationLicense_RefusesStoredEmptyKeyAndWrongLength()
        Dim oLicense As New ApplicationLicense With {.ConnectionString = strConnect}

        ' With the seeded stored key, CheckLicenseKey without an argument returns False.
        Assert.False(oLicense.CheckLicenseKey())
        Assert.False(oLicense.CheckLicenseKey("ABCDE-12345"))
        ' A key of the wrong length is refused by both the check and the set, and nothing is
        ' stored: GetLicenseKey still fails.
        Assert.False(oLicense.SetLicenseKey("ABCDE-12345"))
        Assert.False(oLicense.GetLicenseKey())
    End Sub

    <Fact>
    Public Sub ApplicationLicense_CountsUsersAndContacts()
        Dim oLicense As New ApplicationLicense With {.ConnectionString = strConnect}
        Dim intUsers As Integer = oLicense.Get_UserCount()
        Dim intContacts As Integer = oLicense.Get_ContactsCount()
        NewUser("Una", "User")
        NewContact("Carl")
        ' Dora is added and then flagged ToBeDeleted.
        RunSql("Update tbl_VCRMContact Set ToBeDeleted = 1 Where ContactID = @p0", NewContact("Dora").ContactID)

        Assert.Equal(intUsers + 1, oLicense.Get_UserCount())
        ' Two contacts were added but the count rises by one, so contacts flagged ToBeDeleted are
        ' left out.
        Assert.Equal(intContacts + 1, oLicense.Get_ContactsCount())
    End Sub

    <Fact>
    Public Sub SecurityProfile_UserInGroupLoadsTheGroupsRights()
        Dim intUser As Integer = NewUser("Sam", "Secure")
        ' The private rights are stored as inverted "Cant" columns: CantEditPrivate 1 means the
        ' group cannot edit private records.
        RunSql("Insert Into tbl_VCRMSecurityProfiles (ProfileName, CanEditRecords, CantEditPrivate, CantViewPrivate, CanEditCorrespondence, CanEditNotes) " _
             & "Values ('Readers', 0, 1, 0, 0, 1)")
        Dim intGroup As Integer = CInt(RunSql("Select SecProfileID From tbl_VCRMSecurityProfiles Where ProfileName = 'Readers'"))
        Dim oSecurity As New SecurityProfile With {.ConnectionString = strConnect, .UserID = intUser}
        ' Before the user is linked to any group, UserHasSecurityGroup returns an empty string;
        ' afterwards it returns the group's ID as a string.
        Assert.Equal("", oSecurity.UserHasSecurityGroup())
        RunSql("Insert Into tbl_VCRMUserSecurityProfiles (UserID, SecProfileID) Values (@p0, @p1)", intUser, intGroup)

        Assert.Equal(CStr(intGroup), oSecurity.UserHasSecurityGroup())
        Assert.False(oSecurity.UserInSecurityGroup(intGroup + 100))
        ' A matching group returns True and loads that profile's rights into this object, as the
        ' assertions below show.
        Assert.True(oSecurity.UserInSecurityGroup(intGroup))
        Assert.Equal("Readers", oSecurity.ProfileName)
        Assert.False(oSecurity.CanEditRecords)
        ' The stored CantEditPrivate 1 reads back inverted as False, and CantViewPrivate 0 as
        ' True.
        Assert.False(oSecurity.CanEditPrivate)
        Assert.True(oSecurity.CanViewPrivate)
        Assert.True(oSecurity.CanEditNotes)
    End Sub

    <Fact>
    Public Sub SecurityProfile_SetProfileStoresThePrivateRightsInverted()
        RunSql("Insert Into tbl_VCRMSecurityProfiles (ProfileName) Values ('Editors')")
        Dim intGroup As Integer = CInt(RunSql("Select SecProfileID From tbl_VCRMSecurityProfiles Where ProfileName = 'Editors'"))
        Dim oProfile As New SecurityProfile With {.ConnectionString = strConnect, .SecProfileID = intGroup, .CanEditPrivate = True, .CanViewPrivate = False}
        ' Set_Profile inverts the flags on write, so CanEditPrivate True is stored as
        ' CantEditPrivate 0.
        oProfile.Set_Profile()

        Assert.False(CBool(RunSql("Select CantEditPrivate From tbl_VCRMSecurityProfiles Where SecProfileID = @p0", intGroup)))
        Dim oLoaded As New SecurityProfile With {.ConnectionString = strConnect, .SecProfileID = intGroup}
        Assert.True(oLoaded.Get_Profile())
        Assert.True(oLoaded.CanEditPrivate)
        Assert.False(oLoaded.CanViewPrivate)
        ' CanEditRecords was never set and was stored unset, so it loads as False.
        Assert.False(oLoaded.CanEditRecords)
    End Sub

    <Fact>
    Public Sub UserDetails_LoadsTheUserAndMissesAnUnknownOne()
        Dim intUser As Integer = NewUser("Lee", "Logon")
        Dim oUser As New UserDetails With {.ConnectionString = strConnect, .UserID = intUser}

        Assert.True(oUser.GetUserDetails())
        Assert.Equal("Lee", oUser.UserFirstName)
        Assert.True(oUser.ManageFunctions)
        oUser.UserID = -5
        ' An unknown ID makes GetUserDetails return False.
        Assert.False(oUser.GetUserDetails())
        ' The failed load leaves the previously loaded fields unchanged.
        Assert.Equal("Lee", oUser.UserFirstName)
    End Sub

    <Fact>
    Public Sub Report_NewOneGetsItsNumber()
        Dim oReport As New ReportDetails With {.ConnectionString = strConnect, .Name = "Contacts by city", .Report = "<Report/>", .Security = 2, .Status = True}
        ' This report has no ID yet, so the save inserts it and assigns one.
        oReport.SetReportDetails()

        Assert.True(oReport.ID > 0)
        Dim oLoaded As New ReportDetails With {.ConnectionString = strConnect, .ID = oReport.ID}
        ' Loading by the new ID returns the stored definition text unchanged.
        Assert.True(oLoaded.GetReportDetails())
        Assert.Equal("Contacts by city", oLoaded.Name)
        Assert.Equal("<Report/>", oLoaded.Report)
    End Sub
End Class
