' Usage: Example.exe TYPE PASSWORD FIELD [FIELD...]
' Prints the CD key that KeyGen makes from the fields, password and type.
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("Usage: Example.exe TYPE PASSWORD FIELD [FIELD...]")
            Return 2
        End If
        Dim fields(args.Length - 3) As String
        Array.Copy(args, 2, fields, 0, fields.Length)
        Console.WriteLine(New CSecurity.KeyCode().KeyGen(fields, args(1), CInt(args(0))))
        Return 0
    End Function

End Module
