' Exposes an Act.Framework database to COM clients so they can manage one group and its contacts.
' The usual call order is NewACT (creates the framework object and resets the shared state), then
' LogOn, then GroupExist or AddActGroup, which put the target group into g_group_list. AddContact
' and AddContactToGroup need that group: they append contacts to g_group_list.Item(0) and record
' each one in g_lookupTable under a caller-supplied key. GetContactsList and GetUsersList return
' contacts or users as hand-built XML text, and DeleteActGroup, RenameActGroup and dispose handle
' cleanup. Most methods catch their own exceptions, show a message box, append to a log file, and
' return False, Nothing or "" instead of rethrowing.
Imports Act.Framework
Imports Act.Framework.Activities
Imports Act.Framework.Groups
Imports Act.Framework.Contacts
Imports Act.Framework.MutableEntities
Imports Act.Framework.ActivityAccessors
''' <summary>
''' The three GUID constants below give the COM registration its fixed class, interface and
''' event-interface identities, so changing any of them breaks clients already bound to the old
''' ones.
''' </summary>
<ComClass(ACT2Com.ClassId, ACT2Com.InterfaceId, ACT2Com.EventsId)> _
Public Class ACT2Com
    ''' <summary>
    ''' Looks up localized text by key from the "ACTAPI2.ACTAPI2" resources in this assembly; the
    ''' key strings ("Prepared by ", "Revised by ", "PKS Backup") become parts of group descriptions
    ''' and backup names.
    ''' </summary>
    Private g_resFile As New Resources.ResourceManager("ACTAPI2.ACTAPI2", System.Reflection.Assembly.GetExecutingAssembly())
    Public Const ClassId As String = "8C13B3D8-BBAD-4232-A290-DF9632D1FA5F"
    Public Const InterfaceId As String = "22645C47-F1C2-4868-ADA9-250A2CAC0F01"
    Public Const EventsId As String = "38DFE54D-628C-492C-A701-6F5766189830"

    ''' <summary>
    ''' Binds the ANSI ("A") entry point of the shell32 function, so strings are marshalled as ANSI.
    ''' </summary>
    Public Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As String) As Long

    ' used to check if more than one user is define in ACT
    ' PKS can only update single user ACT
    ' only one user can Get multi user
    Private multiUser As Boolean

    ''' <summary>
    ''' Scans every contact in order and returns the first whose FullName equals p_name exactly
    ''' (case-sensitive). The result is Nothing when nothing matches or when the lookup throws; in
    ''' the error case a message box is shown first.
    ''' </summary>
    Private Function GetContact(ByVal p_name As String)
        Try
            Dim found As Object
            Dim e_contact As Object
            e_contact = Nothing

            For Each found In g_act.Contacts.GetContacts(Nothing)
                If found.FullName = p_name Then
                    e_contact = found
                    GetContact = e_contact
                    Exit Function
                End If
            Next
            GetContact = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: GetContact", ex.StackTrace)
            GetContact = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Creates one new contact per record and never looks for an existing one, unlike AddContact.
    ''' Records are split on g_contact_separator and fields on g_person_separator, in the order key,
    ''' first, last, company, title, email, phone. With the NewACT defaults,
    ''' "7;Ann;Lee;Acme;CEO;a@b;555" becomes "Ann Lee" at Acme, filed under key "7".
    ''' </summary>
    Private Function AddContactToGroup(ByVal p_contacts As String) As Boolean
        Dim l_return As Boolean = False
        Dim contInfo As Object

        Try
            Dim i As Integer
            Dim e_contact As Object

            Dim t_list = p_contacts.Split(g_contact_separator)
            For i = 0 To t_list.Length - 1
                e_contact = g_act.Contacts.CreateContact

                ' A record with fewer than seven fields makes the p_list indexing throw. The catch
                ' then returns False, but contacts from earlier records stay saved and appended to
                ' the group.
                Dim p_list = t_list(i).Split(g_person_separator)
                With e_contact
                    .FullName = p_list(1).ToString + " " + p_list(2).ToString
                    .Company = p_list(3).ToString
                    ' SetNameParts is passed the first and last names separately (the middle part
                    ' is empty), so the name fields agree with the FullName assembled just above.
                    .ContactFields.SetNameParts(.FullName, p_list(1).ToString, "", p_list(2).ToString)
                End With
                With g_act.Contacts
                    contInfo = .GetContactFieldDescriptor("TBL_CONTACT.JOBTITLE")
                    contInfo.SetValue(e_contact, p_list(4))
                    contInfo = .GetContactFieldDescriptor("TBL_CONTACT.BUSINESS_EMAIL")
                    contInfo.SetValue(e_contact, p_list(5))
                    contInfo = .GetContactFieldDescriptor("TBL_CONTACT.BUSINESS_PHONE")
                    contInfo.SetValue(e_contact, p_list(6))
                End With
                ' The contact is saved before it is wrapped into a contact list for the group
                ' append.
                e_contact.Update()

                ' Add contact to group
                g_group_list.Item(0).AppendStaticContacts(g_act.Contacts.GetContactAsContactList(e_contact))
                ' Hashtable.Add throws on a key that is already present. The record that hits it
                ' is saved and appended but not recorded, and the loop stops with a False result.
                g_lookupTable.Add(p_list(0), e_contact)
            Next
            ' The group is saved once, after every record has been appended; if the loop is left
            ' by an exception, this save is skipped.
            g_group_list.Item(0).Update()

            l_return = True
        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: AddContactToGroup", ex.StackTrace)


        End Try
        AddContactToGroup = l_return
    End Function

    ''' <summary>
    ''' Finds or creates a contact, then overwrites its name and any non-empty details. It returns
    ''' True only when a new contact was created; updating an existing contact, or any exception,
    ''' gives False. Requires g_group_list to hold a group, because the contact is appended to its
    ''' first item.
    ''' </summary>
    Public Function AddContact(ByVal p_id As String, ByVal p_firstName As String, ByVal p_lastName As String, ByVal p_company As String, ByVal p_title As String, ByVal p_email As String, ByVal p_phone As String, Optional ByVal p_keylink As String = "") As Boolean
        Dim contInfo As Act.Framework.Contacts.ContactFieldDescriptor
        Dim DataListMgr As Act.Framework.Contacts.ContactManager
        Dim aContact As Act.Framework.Contacts.Contact = Nothing
        Dim text As String
        Dim foundContact As Act.Framework.Contacts.ContactList
        Dim t_list_guid() As Guid
        Dim currContact As Act.Framework.Contacts.Contact

        Try
            ' Find contact via the unique ID 
            If p_keylink <> "" Then

                ' A malformed p_keylink makes the Guid constructor throw, and an empty result
                ' makes foundContact(0) fail. Both are swallowed here, so the name search below is
                ' tried instead.
                Try
                    ' build GUID to search
                    ReDim t_list_guid(0)
                    t_list_guid(0) = New Guid(p_keylink)

                    ' search contact in ACT
                    foundContact = g_act.Contacts.GetContactsByID(Nothing, t_list_guid)

                    ' if found set local variable
                    aContact = foundContact(0)

                Catch ex As Exception

                End Try

            End If

            DataListMgr = g_act.Contacts

            Try

                'If not UUID or not contact associated to this UUID try to find via Full name
                If aContact Is Nothing Then
                    ' Trim means a missing part adds no stray space: first "Ann" and last ""
                    ' search for "Ann", not "Ann ".
                    text = Trim(p_firstName + " " + p_lastName)

                    ' try to find contact in ACT 
                    For Each currContact In DataListMgr.GetContacts(Nothing)

                        ' The match is exact and case-sensitive, and the first contact with that
                        ' FullName wins, so duplicate names always resolve to the same contact.
                        If text = currContact.FullName Then
                            aContact = currContact
                            Exit For
                        End If
                    Next

                End If

            Catch ex As Exception
            End Try

            DataListMgr = Nothing

            '  Contact is still null is not yet defined in ACT then create it
            If aContact Is Nothing Then
                aContact = g_act.Contacts.CreateContact()
                ' Only this branch sets the return value; every other path leaves the Boolean
                ' default of False.
                AddContact = True
            End If

            ' 
            ' Now that we have target contact update its information
            '
            With aContact
                ' Fullname
                .FullName = Trim(p_firstName + " " + p_lastName)

                ' Company 
                If Len(p_company) > 0 Then .Company = p_company
            End With

            DataListMgr = g_act.Contacts

            ' Empty title, email or phone values are skipped, so existing data on a matched
            ' contact is kept rather than blanked.
            If Len(p_title) > 0 Then
                contInfo = DataListMgr.GetContactFieldDescriptor("TBL_CONTACT.JOBTITLE")
                contInfo.SetValue(aContact, p_title)
            End If

            If Len(p_email) > 0 Then
                contInfo = DataListMgr.GetContactFieldDescriptor("TBL_CONTACT.BUSINESS_EMAIL")
                contInfo.SetValue(aContact, p_email)
            End If

            If Len(p_phone) > 0 Then
                contInfo = DataListMgr.GetContactFieldDescriptor("TBL_CONTACT.BUSINESS_PHONE")
                contInfo.SetValue(aContact, p_phone)
            End If

            DataListMgr = Nothing

            ' The changes are saved before the group append, which reads the contact back as a
            ' list.
            aContact.Update()

            ' Add contact to group
            g_group_list.Item(0).AppendStaticContacts(g_act.Contacts.GetContactAsContactList(aContact))


            ' create link between guid and contact
            If g_lookupTable.Contains(p_id) Then
                ' Removing an existing key first lets a repeated p_id re-point to the latest
                ' contact, where Add alone would throw.
                g_lookupTable.Remove(p_id)
            End If

            g_lookupTable.Add(p_id, aContact)

        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: AddContact", ex.StackTrace)
        End Try

    End Function

    ' verify if group exist if yes return true and global var group_list set
    Public Function GroupExist(ByVal p_groupe_name As String) As Boolean
        ' GroupExist updates g_group_list on success, so a later AddContact targets this group. On
        ' no match, g_group_list keeps whatever it held before.
        Dim l_return As Boolean = False

        Try
            Dim found As Object
            For Each found In g_act.Groups.GetGroups(Nothing)
                ' The name comparison is case-sensitive and ordinal; "Team" and "team" are
                ' different groups.
                If found.Name.Equals(p_groupe_name) Then
                    g_group_list = GetGroupList(found)
                    l_return = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: GroupExist", ex.StackTrace)
        End Try
        GroupExist = l_return
    End Function


    ' return a group object based on his name
    ' the group object is return only when two group with the same name cant exist
    ' so if duplicate group name this function will always return the first in the list
    Private Function GetGroup(ByVal p_groupe_name As String) As Object
        ' The same first-match scan as GroupExist, but it returns the group itself and leaves
        ' g_group_list unchanged.
        Try
            Dim grpObj As Object = Nothing

            For Each grpObj In g_act.Groups.GetGroups(Nothing)
                If grpObj.Name.Equals(p_groupe_name) Then
                    GetGroup = grpObj
                    Exit Function
                End If
            Next
            GetGroup = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: GetGroup", ex.StackTrace)
            GetGroup = Nothing
        End Try
    End Function


    'open ACT with the specify user name and password
    'if no user or password is define try to open ACT with out to see if the DB doest not permit public access
    Public Function LogOn(ByVal p_database As String, Optional ByVal p_user As String = "", Optional ByVal p_pwd As String = "") As Boolean

        ' An empty or Nothing p_database skips the logon attempt, and the result then only
        ' reflects whether g_act was already logged on.
        Try

            ' Logon to database if required
            If (p_database IsNot Nothing AndAlso p_database.Length > 0) Then
                ' If either a user or a password is given, both are passed. The log line masks the
                ' password with asterisks.
                If (p_user.Length > 0 Or p_pwd.Length > 0) Then
                    g_act.LogOn(p_database, p_user, p_pwd)
                    Me.LogMessage("Message", "LogOn(" + p_database + "," + p_user + "," + "********" + ")")
                ElseIf (p_database.Length > 0) Then
                    g_act.LogOn(p_database)
                    Me.LogMessage("Message", "LogOn(" + p_database + ")")
                Else
                    Throw New Exception("Invalid parameter")
                End If
            End If
            ' The multi-user flag is recomputed on every successful logon: more than one user in
            ' the database sets it to True.
            If g_act.IsLoggedOn Then
                'user conext = owner of the ACT DB.  If more than one user = Multi user 
                isMultiUser = (g_act.Users.Users.Length > 1)
                Me.LogMessage("Message", "Result = " + g_act.IsLoggedOn.ToString)
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            ' If the database in incorrect, program will end here
            Me.LogMessage("Error: " + ex.Message + "function: LogOn", ex.StackTrace)
            ' Unlike the other methods, logon failures are only logged, not shown in a message
            ' box, and the caller gets False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stamps the current group's description with the localized "Revised by " text, the current
    ''' user's display name and the local date and time. There is no Try block, so an empty
    ''' g_group_list or a failed save raises the exception to the caller.
    ''' </summary>
    Public Function UpdateActGroup() As Boolean
        Dim act_group As Act.Framework.Groups.Group
        Dim g_descriptor As Act.Framework.Groups.GroupFieldDescriptor

        act_group = g_group_list.Item(0)
        g_descriptor = g_act.Groups.GetGroupFieldDescriptor("TBL_GROUP.DESCRIPTION")
        ' Get the current user to change the description in the ACT! Group
        g_descriptor.SetValue(act_group, g_resFile.GetString("Revised by ") + g_act.CurrentUser.DisplayName + " " + System.DateTime.Now.ToString)
        act_group.Update()
        UpdateActGroup = True
    End Function

    Public Function AddActGroup(ByVal p_group As String) As Boolean
        Dim l_return As Boolean
        Dim group_created As Boolean = False
        Dim g_descriptor As Act.Framework.Groups.GroupFieldDescriptor
        Dim groupobject As Act.Framework.Groups.Group

        Try
            l_return = False
            ' The new group gets the name given; no check is made for an existing group with the
            ' same name. GetGroup and GroupExist return only the first match.
            groupobject = g_act.Groups.CreateGroup()
            groupobject.Name = p_group

            g_descriptor = g_act.Groups.GetGroupFieldDescriptor("TBL_GROUP.DESCRIPTION")
            g_descriptor.SetValue(groupobject, g_resFile.GetString("Prepared by ") + g_act.CurrentUser.DisplayName + " " + System.DateTime.Now.ToString)
            groupobject.Update()
            ' The freshly saved group becomes the target for later contact additions, just as
            ' GroupExist would set it.
            g_group_list = Me.GetGroupList(groupobject)
            l_return = True

        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: AddActGroup", ex.StackTrace)
        End Try

        AddActGroup = l_return
    End Function


    'routine that is used to perform a group rename
    Public Function RenameActGroup(ByVal p_group As String) As Boolean
        Dim g_group As Act.Framework.Groups.Group
        Dim RenameGroup As String
        Try
            'rename current group 
            RenameGroup = p_group + " (" + g_resFile.GetString("PKS Backup") + " @" + Date.Now.ToString("yyyy-MM-dd HH:mm:ss") + ")"
            RenameActGroup = False
            ' When no group has that name, GetGroup returns Nothing and the Name assignment
            ' throws. The catch then reports it and the result stays False.
            g_group = Me.GetGroup(p_group)
            g_group.Name = RenameGroup
            g_group.Update()
            RenameActGroup = True

        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: RenameActGroup", ex.StackTrace)
        End Try
    End Function

    ' remove all activity of the group ; delete the group too only if flag p_delete set to true
    Public Function DeleteActGroup(ByVal p_group As String, Optional ByVal p_delete As Boolean = False) As Boolean
        ' Removes every activity linked to the group and deletes the group itself only when
        ' p_delete is True. A name that matches no group is not an error and still returns True.
        Dim l_return As Boolean
        Dim i As Integer = 0
        Dim currActivity As Act.Framework.Activities.Activity
        Dim groupObj As Act.Framework.Groups.Group
        Dim allActivity As ActivityList

        Try
            l_return = False
            groupObj = Me.GetGroup(p_group)
            If Not groupObj Is Nothing Then
                ' FirstInstanceRestriction.All asks for all activity instances of the group.
                allActivity = g_act.Activities.GetActivitiesForGroups(groupObj, FirstInstanceRestriction.All)
                For i = 0 To allActivity.Count - 1
                    currActivity = allActivity.Item(i)
                    ' An activity cleared with history has a shared history record, which is
                    ' deleted before the activity; other activities are deleted directly. Each
                    ' deletion uses an accessor built from that activity's own accessor id and
                    ' name.
                    If Not currActivity.IsClearedWithHistory Then
                        g_act.Activities.DeleteActivity(currActivity, New ActivityAccessor(currActivity.AccessorId, currActivity.AccessorName, Nothing), True)
                    Else
                        g_act.Histories.DeleteHistory(g_act.Activities.GetSharedHistoryForActivityInstance(currActivity))
                        g_act.Activities.DeleteActivity(currActivity, New ActivityAccessor(currActivity.AccessorId, currActivity.AccessorName, Nothing), True)
                    End If
                Next i
                If p_delete = True Then
                    ' The group is deleted only after its activities, so none are left attached to
                    ' a removed group.
                    g_act.Groups.DeleteGroup(groupObj)
                End If
            End If
            l_return = True
        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: DeleteActGroup", ex.StackTrace)
        End Try
        DeleteActGroup = l_return
    End Function

    ' Create a new instance of g_act 
    Public Sub NewACT(Optional ByVal p_contact_spearator As String = "|", Optional ByVal p_person_spearator As String = ";")
        ' Must run before LogOn and the group and contact calls. It replaces the framework object
        ' and starts an empty lookup table and empty update and clear collections, so any earlier
        ' key-to-contact links are lost.
        Try
            g_act = New Act.Framework.ActFramework
            Me.LogMessage("Message", "Create act object: " + (Not g_act Is Nothing).ToString)
            g_lookupTable = New Hashtable
            g_TaskToUpdateList = New Collection
            g_TaskToClearList = New Collection
            ' These separators control how AddContactToGroup splits its input: records on "|" and
            ' fields on ";" by default.
            g_contact_separator = p_contact_spearator
            g_person_separator = p_person_spearator

        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: NewACT", ex.StackTrace)

        End Try

    End Sub

    ' Test if ACT is install on local machine
    Public Function ActInstalled() As Boolean
        ' Success means only that the framework type could be constructed. Any exception, such as
        ' a missing installation, yields False. The new instance is left in g_act.
        Try
            g_act = New Act.Framework.ActFramework
            ActInstalled = Not (g_act Is Nothing)
        Catch ex As Exception
            ActInstalled = False
        End Try
    End Function

    ' destroy global ACT object
    Public Sub dispose()
        ' The object is logged off before it is disposed; afterwards g_act and g_group_list are
        ' Nothing, so NewACT is needed before further use. g_lookupTable is not cleared.
        Try
            If Not g_act Is Nothing Then
                If g_act.IsLoggedOn Then
                    g_act.LogOff()
                End If
                g_act.Dispose()
                g_group_list = Nothing
                g_act = Nothing
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: Dispose", ex.StackTrace)
        End Try

    End Sub

    ' open PAD file to extract info need
    Public Sub openPAD(ByVal aFileName As String)
        Dim pad As PADFile
        Try
            ' Errors opening the file are reported by message box and log only; nothing is
            ' returned to the caller.
            pad = New Act.Framework.PADFile
            pad.OpenPAD(aFileName)
        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: OpenPad", ex.StackTrace)
        End Try
    End Sub

    ' Get group information
    Private Function GetGroupList(ByVal p_group As Object) As Object
        Dim aGroup As Object = Nothing
        Try
            ' Wraps a single group as a group list; callers always use its Item(0). On failure it
            ' returns Nothing.
            aGroup = g_act.Groups.GetGroupAsGroupList(p_group)
            GetGroupList = aGroup

        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: GetGroupList", ex.StackTrace)

            GetGroupList = aGroup
        End Try
    End Function

    ''' <summary>
    ''' Backed by multiUser and set by LogOn from the user count.
    ''' </summary>
    Public Property isMultiUser As Boolean
        Set(value As Boolean)
            multiUser = value
        End Set
        Get
            Return multiUser
        End Get
    End Property

    ' Get active user in ACT
    Public Function GetUsersList() As String
        Try
            ' GetContactsList catches its own errors and returns "", so this Catch only covers
            ' failures outside that call.
            GetUsersList = GetContactsList(True)

        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error", ex.StackTrace)
            GetUsersList = ""
        End Try
    End Function

    ' Generic function to geth all cobatact / users
    Public Function GetContactsList(Optional ByVal onlyUsers As Boolean = False) As String
        ' The output is an <xml> root holding one <user> or <contact> element per record, with id,
        ' firstname, lastname, company, fullname, title, email and phone children, each line
        ' ending in CR LF. An empty list gives "<xml></xml>".
        Dim contInfo As Object
        Try
            Dim allcont As Act.Framework.Contacts.ContactList
            Dim v_col As String
            If onlyUsers Then
                v_col = "user"
                ' Users and non-users are fetched separately, so a contact appears in only one of
                ' the two lists.
                allcont = g_act.Contacts.GetContactsUsers(Nothing)
            Else
                v_col = "contact"
                allcont = g_act.Contacts.GetContactsNonUsers(Nothing)
            End If


            Dim l_return = "<xml>"
            GetContactsList = "<xml/>" + vbCr + vbLf
            Dim currContact As Act.Framework.Contacts.Contact
            For Each currContact In allcont
                With currContact
                    l_return = l_return + "<" + v_col + ">" + vbCr + vbLf
                    l_return = l_return + "<id>" + Me.Clean(.ID.ToString) + "</id>" + vbCr + vbLf
                    l_return = l_return + "<firstname>" + Me.Clean(.FirstName) + "</firstname>" + vbCr + vbLf
                    l_return = l_return + "<lastname>" + Me.Clean(.LastName) + "</lastname>" + vbCr + vbLf
                    l_return = l_return + "<company>" + Me.Clean(.Company) + "</company>" + vbCr + vbLf
                    l_return = l_return + "<fullname>" + Me.Clean(.FullName) + "</fullname>" + vbCr + vbLf
                    contInfo = g_act.Contacts.GetContactFieldDescriptor("TBL_CONTACT.JOBTITLE")
                    ' A null title, email or phone is written as a self-closing tag such as
                    ' <title/>, so every record always has all eight child elements.
                    If contInfo.GetValue(currContact) IsNot Nothing Then
                        l_return = l_return + "<title>" + Me.Clean(contInfo.GetValue(currContact).ToString) + "</title>" + vbCr + vbLf
                    Else
                        l_return = l_return + "<title/>" + vbCr + vbLf
                    End If

                    contInfo = g_act.Contacts.GetContactFieldDescriptor("TBL_CONTACT.BUSINESS_EMAIL")
                    If contInfo.GetValue(currContact) IsNot Nothing Then
                        l_return = l_return + "<email>" + Me.Clean(contInfo.GetValue(currContact).ToString) + "</email>" + vbCr + vbLf
                    Else
                        l_return = l_return + "<email/>" + vbCr + vbLf
                    End If

                    contInfo = g_act.Contacts.GetContactFieldDescriptor("TBL_CONTACT.BUSINESS_PHONE")
                    If contInfo.GetValue(currContact) IsNot Nothing Then
                        l_return = l_return + "<phone>" + Me.Clean(contInfo.GetValue(currContact).ToString) + "</phone>" + vbCr + vbLf
                    Else
                        l_return = l_return + "<phone/>" + vbCr + vbLf
                    End If

                    l_return = l_return + "</" + v_col + ">" + vbCr + vbLf
                End With
            Next

            l_return = l_return + "</xml>"

            GetContactsList = l_return
        Catch ex As Exception
            MsgBox(ex.Message)
            LogMessage("Error: " + ex.Message + "function: GetContactsList", ex.StackTrace)
            GetContactsList = ""
        End Try
    End Function


    ' clean XML tags 
    Public Function Clean(ByVal s As String) As String
        ' Escapes only &, < and >, which is enough for element text but not for attribute values.
        ' "&" is replaced first so that the ampersands it adds in "&lt;" and "&gt;" are not
        ' escaped again: "A&B<C>" becomes "A&amp;B&lt;C&gt;". A Nothing input returns "".
        Dim ret As String = ""
        If Not s Is Nothing Then
            ' replace & by &amp; ; < by &lt; > by &gt 
            ret = s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")

        End If
        Clean = ret
    End Function

    ' return connexion state to ACT database
    Public Function isLoggedOn() As Boolean
        ' There is no null check, so after dispose, or before NewACT, this throws a
        ' NullReferenceException to the COM caller instead of returning False.
        Return g_act.IsLoggedOn
    End Function

    ' generic function to log program problem or waring
    Private Sub LogMessage(ByVal p_Type As String, ByVal p_message As String)

        ' Callers in catch blocks pass the error text as p_Type and the stack trace as p_message,
        ' so those details land on the header and body lines.
        Dim sMsg As String
        Dim UtilityFolder As String

        Try
            ' The log folder sits under the user's Personal (Documents) folder and is created on
            ' first use.
            UtilityFolder = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + "\Project KickStart Settings\Utility\"

            If Not IO.Directory.Exists(UtilityFolder) Then
                System.IO.Directory.CreateDirectory(UtilityFolder)
            End If

            ' Each entry is three lines: a "time--type--" header, the message, and a fixed end
            ' marker. Any failure while logging is swallowed, so logging never raises into the
            ' method that called it.
            Dim objStream As IO.StreamWriter
            'The File.AppendText method opens the file if it already exists,
            'otherwise it creates the file
            objStream = IO.File.AppendText(UtilityFolder + "ACTAPI.log")
            'Add "TimeStamp" to the exception message
            sMsg = System.DateTime.Now.ToString + "--" + p_Type + "--"
            objStream.WriteLine(sMsg)
            objStream.WriteLine(p_message)
            objStream.WriteLine("-------------------------- End ----------")
            objStream.Close()
        Catch handlerException As System.Exception
        End Try
    End Sub

End Class
