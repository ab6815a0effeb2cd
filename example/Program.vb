' Plays the desktop gadget's part: each line of standard input, Method|arg|arg…,
' calls that method of one MyDatabase, and what it returns is printed on a line.
Module Program
    Sub Main()
        Dim db As New BQVistaGadget90.MyDatabase()
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            Dim parts As String() = line.Split("|"c)
            Dim args As Object() = parts.Skip(1).Cast(Of Object)().ToArray()
            Console.WriteLine(CallByName(db, parts(0), CallType.Method, args))
            line = Console.ReadLine()
        End While
    End Sub
End Module
