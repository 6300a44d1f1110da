' A stand-in for the CRM's framework: it keeps the whole database in one XML file, the PAD file.

''' <summary>
''' The session with one database. LogOn loads the file; every change writes it back.
''' </summary>
Public Class ActFramework
    Private db As ActDatabase
    Private user As User

    Public Sub LogOn(ByVal fileName As String, ByVal userName As String, ByVal password As String)
        LogOnAs(fileName, Function(u) u.Name = userName AndAlso u.Password = password)
    End Sub

    ' Public access: logs on as the user that has no password.
    Public Sub LogOn(ByVal fileName As String)
        LogOnAs(fileName, Function(u) u.Password = "")
    End Sub

    Private Sub LogOnAs(ByVal fileName As String, ByVal match As Predicate(Of User))
        Dim loaded As ActDatabase = ActDatabase.Load(fileName)
        Dim found As User = loaded.Users.Find(match)
        If found Is Nothing Then Throw New UnauthorizedAccessException("The user name or password is not valid for " + fileName)
        db = loaded
        user = found
    End Sub

    Public ReadOnly Property IsLoggedOn As Boolean
        Get
            Return db IsNot Nothing
        End Get
    End Property

    Public Sub LogOff()
        db = Nothing
        user = Nothing
    End Sub

    Public Sub Dispose()
        LogOff()
    End Sub

    Public ReadOnly Property CurrentUser As User
        Get
            Return user
        End Get
    End Property

    Public ReadOnly Property Users As UserManager
        Get
            Return New UserManager With {.Db = db}
        End Get
    End Property

    Public ReadOnly Property Contacts As ContactManager
        Get
            Return New ContactManager With {.Db = db}
        End Get
    End Property

    Public ReadOnly Property Groups As GroupManager
        Get
            Return New GroupManager With {.Db = db}
        End Get
    End Property

    Public ReadOnly Property Activities As ActivityManager
        Get
            Return New ActivityManager With {.Db = db}
        End Get
    End Property

    Public ReadOnly Property Histories As HistoryManager
        Get
            Return New HistoryManager With {.Db = db}
        End Get
    End Property
End Class

Public Class PADFile
    Public Sub OpenPAD(ByVal fileName As String)
        ActDatabase.Load(fileName)
    End Sub
End Class

''' <summary>
''' The root of the PAD file.
''' </summary>
Public Class ActDatabase
    Private Shared ReadOnly serializer As New XmlSerializer(GetType(ActDatabase))
    Public Users As New List(Of User)
    Public Contacts As New List(Of Contact)
    Public Groups As New List(Of Group)
    Public Activities As New List(Of Activity)
    Public Histories As New List(Of History)
    Private fileName As String

    Friend Shared Function Load(ByVal fileName As String) As ActDatabase
        Dim db As ActDatabase
        Using stream As IO.Stream = IO.File.OpenRead(fileName)
            db = CType(serializer.Deserialize(stream), ActDatabase)
        End Using
        db.fileName = fileName
        db.Contacts.ForEach(Sub(c) c.Db = db)
        db.Groups.ForEach(Sub(g) g.Db = db)
        Return db
    End Function

    Friend Sub Save()
        Using stream As IO.Stream = IO.File.Create(fileName)
            serializer.Serialize(stream, Me)
        End Using
    End Sub
End Class

''' <summary>
''' A contact or a group: its ID and the fields that are set through a field descriptor.
''' </summary>
Public MustInherit Class Entity
    Public ID As Guid
    Public Fields As New List(Of Field)
    Friend Db As ActDatabase
End Class

Public Class Field
    <XmlAttribute> Public Name As String
    <XmlText> Public Value As String
End Class

''' <summary>
''' Reads and writes one field, such as TBL_CONTACT.JOBTITLE, of an entity; a field never set is Nothing.
''' </summary>
Public Class FieldDescriptor
    Friend Name As String

    Public Function GetValue(ByVal entity As Entity) As Object
        Dim found As Field = entity.Fields.Find(Function(f) f.Name = Name)
        Return If(found Is Nothing, Nothing, found.Value)
    End Function

    Public Sub SetValue(ByVal entity As Entity, ByVal value As Object)
        entity.Fields.RemoveAll(Function(f) f.Name = Name)
        entity.Fields.Add(New Field With {.Name = Name, .Value = CStr(value)})
    End Sub
End Class
