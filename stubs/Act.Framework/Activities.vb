' A stand-in for the CRM's framework: activities, which belong to a group, their histories, and the users.
Namespace Activities

    Public Enum FirstInstanceRestriction
        All
    End Enum

    Public Class ActivityManager
        Friend Db As ActDatabase

        Public Function GetActivitiesForGroups(ByVal group As Group, ByVal restriction As FirstInstanceRestriction) As ActivityList
            Return New ActivityList(Db.Activities.FindAll(Function(a) a.GroupId = group.ID))
        End Function

        Public Sub DeleteActivity(ByVal activity As Activity, ByVal accessor As ActivityAccessor, ByVal flag As Boolean)
            Db.Activities.Remove(activity)
            Db.Save()
        End Sub

        Public Function GetSharedHistoryForActivityInstance(ByVal activity As Activity) As History
            Return Db.Histories.Find(Function(h) h.ID = activity.HistoryId)
        End Function
    End Class

    Public Class ActivityList
        Inherits List(Of Activity)

        Friend Sub New(ByVal activities As IEnumerable(Of Activity))
            MyBase.New(activities)
        End Sub
    End Class

    Public Class Activity
        Public GroupId As Guid
        Public IsClearedWithHistory As Boolean
        Public AccessorId As Guid
        Public AccessorName As String
        Public HistoryId As Guid
    End Class

End Namespace

Namespace ActivityAccessors

    Public Class ActivityAccessor
        Public Sub New(ByVal id As Guid, ByVal name As String, ByVal owner As Object)
        End Sub
    End Class

End Namespace

Namespace Histories

    Public Class HistoryManager
        Friend Db As ActDatabase

        Public Sub DeleteHistory(ByVal history As History)
            Db.Histories.Remove(history)
            Db.Save()
        End Sub
    End Class

    Public Class History
        Public ID As Guid
        Public Regarding As String
    End Class

End Namespace

Namespace Users

    Public Class UserManager
        Friend Db As ActDatabase

        Public ReadOnly Property Users As User()
            Get
                Return Db.Users.ToArray()
            End Get
        End Property
    End Class

    ' A user logs on by name and password; ContactId is the user's own contact record.
    Public Class User
        Public Name As String
        Public Password As String
        Public ContactId As Guid

        Public ReadOnly Property DisplayName As String
            Get
                Return Name
            End Get
        End Property
    End Class

End Namespace
