' A stand-in for the CRM's framework: contacts, each user's own record among them.
Namespace Contacts

    Public Class ContactManager
        Friend Db As ActDatabase

        Public Function GetContacts(ByVal sortCriteria As Object) As ContactList
            Return New ContactList(Db.Contacts)
        End Function

        Public Function GetContactsUsers(ByVal sortCriteria As Object) As ContactList
            Return New ContactList(Db.Contacts.FindAll(AddressOf IsUser))
        End Function

        Public Function GetContactsNonUsers(ByVal sortCriteria As Object) As ContactList
            Return New ContactList(Db.Contacts.FindAll(Function(c) Not IsUser(c)))
        End Function

        Private Function IsUser(ByVal contact As Contact) As Boolean
            Return Db.Users.Exists(Function(u) u.ContactId = contact.ID)
        End Function

        Public Function GetContactsByID(ByVal sortCriteria As Object, ByVal ids As Guid()) As ContactList
            Return New ContactList(Db.Contacts.FindAll(Function(c) Array.IndexOf(ids, c.ID) >= 0))
        End Function

        Public Function GetContactAsContactList(ByVal contact As Contact) As ContactList
            Return New ContactList({contact})
        End Function

        ' The new contact joins the database on Update.
        Public Function CreateContact() As Contact
            Return New Contact With {.ID = Guid.NewGuid(), .Db = Db}
        End Function

        Public Function GetContactFieldDescriptor(ByVal name As String) As ContactFieldDescriptor
            Return New ContactFieldDescriptor With {.Name = name}
        End Function
    End Class

    Public Class ContactList
        Inherits List(Of Contact)

        Friend Sub New(ByVal contacts As IEnumerable(Of Contact))
            MyBase.New(contacts)
        End Sub
    End Class

    Public Class ContactFieldDescriptor
        Inherits FieldDescriptor
    End Class

    Public Class Contact
        Inherits Entity
        Public FirstName As String
        Public LastName As String
        Public Company As String

        ' The first word is the first name, the rest the last name.
        <XmlIgnore> Public Property FullName As String
            Get
                Return Trim(FirstName + " " + LastName)
            End Get
            Set(ByVal value As String)
                Dim words As String() = Trim(value).Split(New Char() {" "c}, 2)
                FirstName = words(0)
                LastName = If(words.Length > 1, Trim(words(1)), "")
            End Set
        End Property

        Public Sub Update()
            If Not Db.Contacts.Contains(Me) Then Db.Contacts.Add(Me)
            Db.Save()
        End Sub
    End Class

End Namespace
