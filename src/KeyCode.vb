''' <summary>
''' Builds a repeatable key from a name value and a password. The name may be a string, a text box,
''' a control collection or a string array, and it is first flattened to one string. The name and
''' the password are then folded into eight-bucket checksums. A fixed shuffle of the numbers 0 to
''' 512 decides which character each computed value maps to for numeric and alphanumeric keys. Each
''' key position mixes a name bucket, a password bucket masked by a constant table, and the overall
''' checksum into a value from 0 to 511, which either selects a mapped character or is written as
''' hex.
''' </summary>
Public Class KeyCode

    Function KeyGen(ByVal kNamev As Object, ByVal kPass As String, ByVal kType As Integer) As String
        ' Any runtime error below is skipped and execution resumes at the next statement, so the
        ' function returns whatever cRet holds by then.
        On Error Resume Next

        'kNamev -> String to Encrypt
        'kPass -> Password Embedded
        'kType -> Type Of Cdkey Generated (1 - numerical ,2 - alphanumerical,3 - hexadecimal)
        '---------------------------------------------------------------------------------------

        Dim kName As String
        Dim swapIdx, charMap(512), kNameLen As Integer
        Dim ctl As Control
        Dim idx As Integer
        Dim cRet As String
        Dim counter As Integer
        Dim digitNext As Boolean
        Dim digit As Integer
        Dim letter As Integer

        Dim keyLen As Integer
        Dim z As Integer
        Dim pairPos As Integer
        Dim keyValue As Integer

        Dim kSlot(16) As Integer
        Dim nameHash(16) As Integer
        Dim passLen As Integer
        Dim passHash(16) As Integer

        Dim nameType As String
        Dim hold As Integer
        Dim nameSum, passSum, sum As Integer
        Dim keyMat(512) As Integer

        nameType = TypeName(kNamev)

        Select Case nameType
            Case "String"
                kName = kNamev
            Case "TextBox"
                kName = kNamev.Text
            ' Non-empty texts are joined with "|", and the trailing separator is cut off, so the
            ' texts "ab" and "cd" give "ab|cd".
            Case "Object", "Control()"
                For Each ctl In kNamev
                    If ctl.Text <> "" Then
                        kName = kName & ctl.Text & "|"
                    End If
                Next
                kName = Left(kName, Len(kName) - 1)
            Case "String()"
                For idx = LBound(kNamev, 1) To UBound(kNamev, 1)
                    If kNamev(idx) <> "" Then
                        kName = kName & kNamev(idx) & "|"
                    End If
                Next
                kName = Left(kName, Len(kName) - 1)
            Case Else
                MsgBox(nameType & " is an unsupported type to be passed to KeyGen")
        End Select

        kNameLen = Len(kName)
        passLen = Len(kPass)

        kSlot(1) = 46
        kSlot(2) = 89
        kSlot(3) = 142
        kSlot(4) = 63
        kSlot(5) = 231
        kSlot(6) = 32
        kSlot(7) = 129
        kSlot(8) = 51
        kSlot(9) = 28
        kSlot(10) = 97
        kSlot(11) = 248
        kSlot(12) = 41
        kSlot(13) = 136
        kSlot(14) = 53
        kSlot(15) = 78
        kSlot(16) = 164

        swapIdx = 0

        For counter = 0 To 512
            keyMat(counter) = counter
        Next

        ' The shuffle uses no input, so keyMat holds the same permutation on every call. For
        ' example, at counter 2 swapIdx becomes 3, so entries 2 and 3 trade places.
        For counter = 0 To 512
            swapIdx = (swapIdx + counter) Mod 256
            hold = keyMat(counter)
            keyMat(counter) = keyMat(swapIdx)
            keyMat(swapIdx) = hold
        Next

        If kType = 1 Then
            digit = 0
            keyLen = 16
            cRet = Space(16)
            ' Only digits are put in the map
            For counter = 0 To 512
                ' keyMat is a permutation of 0 to 512, so every charMap slot receives exactly one
                ' digit, cycling 0 to 9.
                charMap(keyMat(counter)) = 48 + digit
                digit = digit + 1
                If digit = 10 Then
                    digit = 0
                End If
            Next
        ElseIf kType = 2 Then
            digit = 0
            letter = 0
            keyLen = 16
            cRet = Space(16)
            digitNext = False
            ' Letters and digits alternate, a letter first
            For counter = 0 To 512
                If digitNext Then
                    charMap(keyMat(counter)) = 48 + digit
                    digit = digit + 1
                    If digit = 10 Then
                        digit = 0
                    End If
                    digitNext = False
                Else
                    charMap(keyMat(counter)) = 65 + letter
                    letter = letter + 1
                    If letter = 26 Then
                        letter = 0
                    End If
                    digitNext = True
                End If
            Next
        Else
            ' Hex keys hold eight two-digit values plus three dashes, which gives 19 characters.
            keyLen = 8
            cRet = Space(19)
        End If
        z = 1

        ' Characters are added to buckets 1 to 8 in turn, then XORed with 18.
        For counter = 1 To kNameLen
            nameHash(z) = (nameHash(z) + Asc(Mid(kName, counter, 1))) Xor 18
            nameSum = nameSum + nameHash(z)
            z = z + 1
            If z = 9 Then
                z = 1
            End If
        Next

        ' z is not reset here, so the password starts in the bucket after the one the name ended
        ' on.
        For counter = 1 To passLen
            passHash(z) = (passHash(z) + Asc(Mid(kPass, counter, 1))) Xor 25
            passSum = passSum + passHash(z)
            z = z + 1
            If z = 9 Then
                z = 1
            End If
        Next

        sum = (nameSum + passSum) Mod 512

        z = 1
        pairPos = 1

        ' For 16-character keys, buckets 9 to 16 are never filled, so those positions depend only
        ' on kSlot and sum.
        For counter = 1 To keyLen

            passHash(counter) = passHash(counter) Xor kSlot(counter)
            ' The Mod gives 0 to 511 and sum is 0 to 511, so Abs keeps keyValue within 0 to 511,
            ' inside charMap.
            keyValue = Math.Abs(((nameHash(counter) Xor passHash(counter)) Mod 512) - sum)

            If kType = 3 Then
                If keyValue < 16 Then
                    Mid(cRet, z, 2) = "0" & Hex(keyValue)
                Else
                    Mid(cRet, z, 2) = Hex(keyValue)
                End If
                ' After every second pair a dash is inserted. The pairs fill columns 1-4, 6-9,
                ' 11-14 and 16-19, with dashes at 5, 10 and 15. The z < 18 test stops a dash after
                ' the last pair.
                If pairPos = 2 And z < 18 Then
                    z = z + 1
                    Mid(cRet, z + 1, 1) = "-"
                End If
                z = z + 2
                pairPos = pairPos + 1
                If pairPos = 3 Then
                    pairPos = 1
                End If
            Else
                Mid(cRet, counter, 1) = Chr(charMap(keyValue))
            End If
        Next

        KeyGen = cRet

    End Function

End Class
