' The calling program's part: makes the component as a COM client does, then reads
' "Member|arg|arg..." lines from standard input, calls each member by name and prints what it returns.
Module Program
    Sub Main()
        Dim component As Object = CreateObject("ACTAPI2.ACT2Com")
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim parts As String() = line.Split("|"c)
            Dim args As Object() = parts.Skip(1).ToArray()
            Console.WriteLine(parts(0) + " -> " + CStr(CallByName(component, parts(0), CallType.Get, args)))
            line = Console.ReadLine()
        Loop
    End Sub
End Module
