Imports System.IO
Imports Act.Framework
Imports Xunit

' The module's globals are shared by every ACT2Com, so no two tests run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs a real ACT2Com on its own copy of the sample database. None reaches a MsgBox: CI has no display.
''' </summary>
Public Class ACT2ComTests
    Implements IDisposable

    Private ReadOnly database As String = Path.GetTempFileName()
    Private ReadOnly component As New ACTAPI2.ACT2Com()

    Public Sub New()
        ' GetTempFileName has already created an empty file at this path, so the copy must
        ' overwrite it; each test then works on its own copy of sample.pad and never changes the
        ' shipped one.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.pad"), database, True)
        ' Every test starts from a fresh session, so tests that never log on see a component that
        ' is logged off.
        component.NewACT()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        component.dispose()
        File.Delete(database)
    End Sub

    Private Function LogOn() As Boolean
        Return component.LogOn(database, "Chris Admin", "secret")
    End Function

    ' A new session on the database, to see what the component left there.
    Private Function Reopen() As ActFramework
        Dim act As New ActFramework()
        act.LogOn(database, "Chris Admin", "secret")
        Return act
    End Function

    Private Function FindGroup(ByVal act As ActFramework, ByVal name As String) As Groups.Group
        ' Find gives Nothing when no group has this exact name, and the delete test relies on
        ' that.
        Return act.Groups.GetGroups(Nothing).Find(Function(g) g.Name = name)
    End Function

    Private Function Description(ByVal name As String) As String
        Dim act As ActFramework = Reopen()
        ' If the group is missing, FindGroup gives Nothing, and GetValue fails on it instead of
        ' returning Nothing, so callers must name a group that exists.
        Return act.Groups.GetGroupFieldDescriptor("TBL_GROUP.DESCRIPTION").GetValue(FindGroup(act, name))
    End Function

    Private Function FieldOf(ByVal act As ActFramework, ByVal contact As Contacts.Contact, ByVal name As String) As String
        Return act.Contacts.GetContactFieldDescriptor(name).GetValue(contact)
    End Function

    Private Function FullNames(ByVal list As String, ByVal record As String) As IEnumerable(Of String)
        ' Element order follows the component's XML, so the Assert.Equal calls that use this also
        ' check the order of the list, not just which names are in it.
        Return XDocument.Parse(list).Descendants(record).Select(Function(c) c.Element("fullname").Value)
    End Function

    <Fact>
    Public Sub ActInstalled_IsTrueWhenTheFrameworkCanBeCreated()
        Assert.True(component.ActInstalled())
    End Sub

    <Fact>
    Public Sub NewACT_StartsANewSession()
        LogOn()
        component.NewACT()
        Assert.False(component.isLoggedOn())
    End Sub

    <Fact>
    Public Sub LogOn_WithCredentialsOrThroughPublicAccess()
        Assert.True(component.LogOn(database, "Chris Admin", "secret"))
        component.NewACT()
        Assert.True(component.LogOn(database))
        component.AddActGroup("Plan")
        ' Public access logs on as the sample's user with no password, and the group's description
        ' must name that user, Front Desk.
        Assert.StartsWith("Prepared by Front Desk ", Description("Plan"))
    End Sub

    <Fact>
    Public Sub LogOn_IsFalseForAWrongPasswordAMissingFileOrAnEmptyName()
        ' A wrong password and a missing file both make the framework throw, so these asserts
        ' check that LogOn turns those errors into False and leaves the component logged off.
        Assert.False(component.LogOn(database, "Chris Admin", "wrong"))
        Assert.False(component.LogOn(database + ".missing", "Chris Admin", "secret"))
        Assert.False(component.LogOn(""))
        Assert.False(component.isLoggedOn())
    End Sub

    <Fact>
    Public Sub LogOn_MasksThePasswordInTheLog()
        LogOn()
        ' The log sits under the Personal folder and the path is built with a backslash, so this
        ' test only finds the file on Windows.
        Dim log As String = File.ReadAllText(Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\Project KickStart Settings\Utility\ACTAPI.log")
        Assert.Contains("LogOn(" + database + ",Chris Admin,********)", log)
        Assert.DoesNotContain("LogOn(" + database + ",Chris Admin,secret)", log)
    End Sub

    <Fact>
    Public Sub IsLoggedOn_GivesTheFrameworkState()
        Assert.False(component.isLoggedOn())
        LogOn()
        Assert.True(component.isLoggedOn())
    End Sub

    <Fact>
    Public Sub IsMultiUser_FollowsTheNumberOfUsers()
        LogOn()
        ' The sample holds two users, which counts as multi-user.
        Assert.True(component.isMultiUser)
        Dim xml As XDocument = XDocument.Load(database)
        ' Dropping the last User element leaves one user, and the second LogOn reads the edited
        ' file again, so isMultiUser must be worked out anew on each logon.
        xml.Descendants("User").Last().Remove()
        xml.Save(database)
        LogOn()
        Assert.False(component.isMultiUser)
    End Sub

    <Fact>
    Public Sub GroupExist_SelectsTheGroupOnAnExactCaseSensitiveMatch()
        LogOn()
        ' Neither a different case nor a prefix counts as a match, and only the exact match
        ' selects the group that UpdateActGroup then stamps.
        Assert.False(component.GroupExist("launch"))
        Assert.False(component.GroupExist("Launc"))
        Assert.True(component.GroupExist("Launch"))
        component.UpdateActGroup()
        Assert.StartsWith("Revised by ", Description("Launch"))
    End Sub

    <Fact>
    Public Sub AddActGroup_CreatesTheGroupPreparedByTheUser()
        LogOn()
        Assert.True(component.AddActGroup("Plan"))
        Assert.StartsWith("Prepared by Chris Admin ", Description("Plan"))
    End Sub

    <Fact>
    Public Sub UpdateActGroup_StampsTheSelectedGroup()
        LogOn()
        component.AddActGroup("Plan")
        Assert.True(component.UpdateActGroup())
        Assert.StartsWith("Revised by Chris Admin ", Description("Plan"))
    End Sub

    <Fact>
    Public Sub RenameActGroup_BacksTheGroupUpUnderANewName()
        LogOn()
        Assert.True(component.RenameActGroup("Launch"))
        Assert.False(component.GroupExist("Launch"))
        ' Launch is the only group in the sample, so Single also checks that the rename leaves no
        ' copy under the old name; the stamp must be a 24-hour date and time.
        Assert.Matches("^Launch \(PKS Backup @\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\)$", Reopen().Groups.GetGroups(Nothing).Single().Name)
    End Sub

    <Fact>
    Public Sub DeleteActGroup_ClearsActivitiesAndTheirSharedHistory_AndKeepsTheGroup()
        LogOn()
        Assert.True(component.DeleteActGroup("Launch"))
        Dim act As ActFramework = Reopen()
        Dim group As Groups.Group = FindGroup(act, "Launch")
        Assert.NotNull(group)
        ' The group stays, but none of its activities may remain.
        Assert.Empty(act.Activities.GetActivitiesForGroups(group, Activities.FirstInstanceRestriction.All))
        ' No History element may be left anywhere in the file, so every history in the sample must
        ' be one that Launch's activities share.
        Assert.Empty(XDocument.Load(database).Descendants("History"))
    End Sub

    <Fact>
    Public Sub DeleteActGroup_DeletesTheGroupWhenAsked_AndIsTrueForAnUnknownGroup()
        LogOn()
        ' An unknown name counts as success, even with deletion asked for.
        Assert.True(component.DeleteActGroup("Nowhere", True))
        Assert.True(component.DeleteActGroup("Launch", True))
        Assert.Null(FindGroup(Reopen(), "Launch"))
    End Sub

    <Fact>
    Public Sub AddContact_CreatesTheContactInTheSelectedGroup()
        LogOn()
        ' AddActGroup selects the new group, and AddContact puts the contact into the selected
        ' group.
        component.AddActGroup("Plan")
        Assert.True(component.AddContact("1", "Dan", "Green", "Green Co", "Boss", "dan@example.com", "555-0199"))
        Dim act As ActFramework = Reopen()
        Dim dan As Contacts.Contact = act.Contacts.GetContacts(Nothing).Single(Function(c) c.FullName = "Dan Green")
        Assert.Equal("Green Co", dan.Company)
        Assert.Equal("Boss", FieldOf(act, dan, "TBL_CONTACT.JOBTITLE"))
        Assert.Equal("dan@example.com", FieldOf(act, dan, "TBL_CONTACT.BUSINESS_EMAIL"))
        Assert.Equal("555-0199", FieldOf(act, dan, "TBL_CONTACT.BUSINESS_PHONE"))
        ' The new group holds exactly one member, the new contact.
        Assert.Equal({dan.ID}, FindGroup(act, "Plan").ContactIds)
    End Sub

    <Fact>
    Public Sub AddContact_FindsByKeyLinkThenByExactName_AndKeepsStoredFieldsThatComeEmpty()
        Dim bob As New Guid("22222222-0000-0000-0000-000000000002")
        LogOn()
        ' GroupExist is called only to select Launch for the contacts that follow.
        component.GroupExist("Launch")
        ' The key link finds Bob by ID even though his name differs, so he is renamed and not
        ' added again; False here marks an existing contact, True a newly created one.
        Assert.False(component.AddContact("1", "Robert", "Stone", "", "", "", "", bob.ToString()))
        ' A key that is not a GUID falls back to the exact name and finds Ann.
        Assert.False(component.AddContact("2", "Ann", "Lee", "", "", "", "", "not-a-guid"))
        ' The name match is case-sensitive, so "ann lee" does not match Ann and becomes a new
        ' contact.
        Assert.True(component.AddContact("3", "ann", "lee", "", "", "", ""))
        Dim act As ActFramework = Reopen()
        Dim contacts As Contacts.ContactList = act.Contacts.GetContacts(Nothing)
        ' The four contacts in the sample plus the one created for "ann lee" make five.
        Assert.Equal(5, contacts.Count)
        Assert.Equal("Robert Stone", contacts.Single(Function(c) c.ID = bob).FullName)
        Dim ann As Contacts.Contact = contacts.Single(Function(c) c.FullName = "Ann Lee")
        ' The empty arguments left Ann's stored company, title, email and phone unchanged.
        Assert.Equal("Lee Supplies", ann.Company)
        Assert.Equal("Buyer", FieldOf(act, ann, "TBL_CONTACT.JOBTITLE"))
        Assert.Equal("ann.lee@example.com", FieldOf(act, ann, "TBL_CONTACT.BUSINESS_EMAIL"))
        Assert.Equal("555-0101", FieldOf(act, ann, "TBL_CONTACT.BUSINESS_PHONE"))
        ' Bob was only updated, yet he still joins the selected group.
        Assert.Contains(bob, FindGroup(act, "Launch").ContactIds)
    End Sub

    <Fact>
    Public Sub GetContactsList_ListsEveryContactThatIsNotAUser()
        LogOn()
        ' The users' own contact records are left out, leaving the sample's two other contacts.
        Assert.Equal({"Ann Lee", "Bob Stone"}, FullNames(component.GetContactsList(), "contact"))
    End Sub

    <Fact>
    Public Sub GetContactsList_EscapesTextAndWritesEmptyElementsForFieldsNeverSet()
        LogOn()
        component.GroupExist("Launch")
        component.AddContact("1", "Dan", "Green", "Green & <Sons>", "", "", "")
        Dim list As String = component.GetContactsList()
        ' Text goes through the same escaping as Clean.
        Assert.Contains("<company>Green &amp; &lt;Sons&gt;</company>", list)
        ' Bob's title, email and phone were never set, so they come out as empty elements, each on
        ' its own line with a CRLF between them.
        Assert.Contains("<fullname>Bob Stone</fullname>" + vbCrLf + "<title/>" + vbCrLf + "<email/>" + vbCrLf + "<phone/>", list)
    End Sub

    <Fact>
    Public Sub GetUsersList_ListsTheUsersOwnRecords()
        LogOn()
        ' The list shows each user's contact record, not the user's name field.
        Assert.Equal({"Chris Admin", "Front Desk"}, FullNames(component.GetUsersList(), "user"))
    End Sub

    <Fact>
    Public Sub Clean_EscapesXmlText()
        Assert.Equal("a &amp; b &lt;c&gt;", component.Clean("a & b <c>"))
        ' Nothing gives an empty string rather than an error.
        Assert.Equal("", component.Clean(Nothing))
    End Sub

    ' On failure openPAD would show a message box, and with no display that throws.
    <Fact>
    Public Sub OpenPAD_OpensADatabaseFile()
        component.openPAD(database)
    End Sub

    <Fact>
    Public Sub Dispose_ReleasesTheFramework()
        LogOn()
        component.dispose()
        ' After dispose, isLoggedOn must throw instead of reporting False, which shows the
        ' framework reference itself has been dropped.
        Assert.Throws(Of NullReferenceException)(Function() component.isLoggedOn())
    End Sub

End Class
