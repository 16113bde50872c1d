' Does the part of the gadget's script, which can't run here: creates MyDatabase and calls its methods by name,
' one line of standard input a call (the method's name, then its arguments, separated by tabs), and prints each result.
Module Program

    Sub Main()
        Dim database As New BQVistaGadget100.MyDatabase
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim parts() As String = line.Split(vbTab)
            Dim args(parts.Length - 2) As Object
            Array.Copy(parts, 1, args, 0, args.Length)
            Console.WriteLine(CallByName(database, parts(0), CallType.Method, args))
            line = Console.ReadLine()
        Loop
    End Sub

End Module
