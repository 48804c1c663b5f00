' The keys below pin the key algorithm: they must never change.
' The TextBox and group-of-controls tests make controls, so they run under Xvfb.
Public Class KeyCodeTests

    Private ReadOnly keys As New KeyCode()

    <Fact>
    Public Sub NumericalKey()
        Assert.Equal("3529449825597586", keys.KeyGen("Alice Smith", "secret", 1))
    End Sub

    <Fact>
    Public Sub AlphanumericalKey()
        Assert.Equal("17L9AN4BY77932SK", keys.KeyGen("Alice Smith", "secret", 2))
    End Sub

    <Fact>
    Public Sub HexadecimalKey()
        Assert.Equal("436E-3A45-189B-2C78", keys.KeyGen("Bob Jones", "secret", 3))
    End Sub

    <Fact>
    Public Sub KeyFromTextBox()
        Using box As New TextBox()
            box.Text = "Alice Smith"
            Assert.Equal("3529449825597586", keys.KeyGen(box, "secret", 1))
        End Using
    End Sub

    <Fact>
    Public Sub KeyFromGroupOfControlsSkipsBlanks()
        Dim group As Control() = {New TextBox(), New TextBox(), New TextBox(), New TextBox()}
        group(0).Text = "Alice"
        group(2).Text = "Smith"
        group(3).Text = "ACME"
        Assert.Equal("0WII66XE3FZ29V5B", keys.KeyGen(group, "secret", 2))
    End Sub

    <Fact>
    Public Sub KeyFromFieldsSkipsBlanks()
        Dim fields As String() = {"Alice", "", "Smith", "ACME"}
        Assert.Equal("0WII66XE3FZ29V5B", keys.KeyGen(fields, "secret", 2))
    End Sub

End Class
