Public Class KeyCode

    Function KeyGen(ByVal kNamev As Object, ByVal kPass As String, ByVal kType As Integer) As String
        On Error Resume Next

        'kName -> String to Encrypt
        'kPass -> Password Embeded
        'kType -> Type Of Cdkey Generated (1 - numerical ,2 - alfanumerical,3 - hexadecimal)
        '---------------------------------------------------------------------------------------

        Dim kName As String
        Dim sTemp, kMat(512), kNameLen As Integer
        Dim I As Control
        Dim idx As Integer
        Dim cRet As String
        Dim counter As Integer
        Dim bTemp As Boolean
        Dim rTemp As Integer
        Dim rtHold As Integer

        Dim h As Integer
        Dim z As Integer
        Dim pairPos As Integer
        Dim ntemp As Integer

        Dim kSlot(16) As Integer
        Dim kName1(16) As Integer
        Dim passLen As Integer
        Dim kPass1(16) As Integer

        Dim code As String
        Dim hold2 As Integer
        Dim sum1, sum2, sum As Integer
        Dim keyMat(512) As Integer

        code = TypeName(kNamev)

        Select Case code
            Case "String"
                kName = kNamev
            Case "TextBox"
                kName = kNamev.Text
            Case "Object", "Control()"
                For Each I In kNamev
                    If I.Text <> "" Then
                        kName = kName & I.Text & "|"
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
                MsgBox(code & " is an unsupported type to be passed to KeyGen")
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

        sTemp = 0

        For counter = 0 To 512
            keyMat(counter) = counter
        Next

        For counter = 0 To 512
            sTemp = (sTemp + counter) Mod 256
            hold2 = keyMat(counter)
            keyMat(counter) = keyMat(sTemp)
            keyMat(sTemp) = hold2
        Next

        If kType = 1 Then
            rTemp = 0
            h = 16
            cRet = Space(16)
            'this is the types number are the only ones chosen from the array..
            For counter = 0 To 512
                kMat(keyMat(counter)) = 48 + rTemp
                rTemp = rTemp + 1
                If rTemp = 10 Then
                    rTemp = 0
                End If
            Next
        ElseIf kType = 2 Then
            rTemp = 0
            rtHold = 0
            h = 16
            cRet = Space(16)
            bTemp = False
            ' This now alternates them
            For counter = 0 To 512
                If bTemp Then
                    kMat(keyMat(counter)) = 48 + rTemp
                    rTemp = rTemp + 1
                    If rTemp = 10 Then
                        rTemp = 0
                    End If
                    bTemp = False
                Else
                    kMat(keyMat(counter)) = 65 + rtHold
                    rtHold = rtHold + 1
                    If rtHold = 26 Then
                        rtHold = 0
                    End If
                    bTemp = True
                End If
            Next
        Else
            h = 8
            cRet = Space(19)
        End If
        z = 1

        For counter = 1 To kNameLen
            kName1(z) = (kName1(z) + Asc(Mid(kName, counter, 1))) Xor 18
            sum1 = sum1 + kName1(z)
            z = z + 1
            If z = 9 Then
                z = 1
            End If
        Next

        For counter = 1 To passLen
            kPass1(z) = (kPass1(z) + Asc(Mid(kPass, counter, 1))) Xor 25
            sum2 = sum2 + kPass1(z)
            z = z + 1
            If z = 9 Then
                z = 1
            End If
        Next

        sum = (sum1 + sum2) Mod 512

        z = 1
        pairPos = 1

        For counter = 1 To h

            kPass1(counter) = kPass1(counter) Xor kSlot(counter)
            ntemp = Math.Abs(((kName1(counter) Xor kPass1(counter)) Mod 512) - sum)

            If kType = 3 Then
                If ntemp < 16 Then
                    Mid(cRet, z, 2) = "0" & Hex(ntemp)
                Else
                    Mid(cRet, z, 2) = Hex(ntemp)
                End If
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
                Mid(cRet, counter, 1) = Chr(kMat(ntemp))
            End If
        Next

        KeyGen = cRet

    End Function

End Class
