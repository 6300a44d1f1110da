' A stand-in for the CRM's framework: groups of contacts.
Namespace Groups

    Public Class GroupManager
        Friend Db As ActDatabase

        Public Function GetGroups(ByVal sortCriteria As Object) As GroupList
            Return New GroupList(Db.Groups)
        End Function

        ' The new group joins the database on Update.
        Public Function CreateGroup() As Group
            Return New Group With {.ID = Guid.NewGuid(), .Db = Db}
        End Function

        Public Function GetGroupFieldDescriptor(ByVal name As String) As GroupFieldDescriptor
            Return New GroupFieldDescriptor With {.Name = name}
        End Function

        Public Function GetGroupAsGroupList(ByVal group As Group) As GroupList
            Return New GroupList({group})
        End Function

        Public Sub DeleteGroup(ByVal group As Group)
            Db.Groups.Remove(group)
            Db.Save()
        End Sub
    End Class

    Public Class GroupList
        Inherits List(Of Group)

        Friend Sub New(ByVal groups As IEnumerable(Of Group))
            MyBase.New(groups)
        End Sub
    End Class

    Public Class GroupFieldDescriptor
        Inherits FieldDescriptor
    End Class

    Public Class Group
        Inherits Entity
        Public Name As String
        Public ContactIds As New List(Of Guid)

        Public Sub Update()
            If Not Db.Groups.Contains(Me) Then Db.Groups.Add(Me)
            Db.Save()
        End Sub

        ' A contact is a member once, however often it is appended.
        Public Sub AppendStaticContacts(ByVal contacts As ContactList)
            For Each contact As Contact In contacts
                If Not ContactIds.Contains(contact.ID) Then ContactIds.Add(contact.ID)
            Next
            Db.Save()
        End Sub
    End Class

End Namespace
