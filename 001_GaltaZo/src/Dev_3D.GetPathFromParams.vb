' Turns a device's parameter list into a path array of alternating lengths and labels. Even slots
' hold segment lengths, and odd slots hold a direction letter, a feedback tag or the placeholder
' "?". Legs are read through FindParam in the order LEG1, FBL1, LEG2, LEG3, LEG4, with k choosing
' which legs take part, and the direction letters come from bit fields of the device code in
' params(0). r1 is taken off the first lengths, and r2 is taken off the last main length after the
' array is trimmed to the filled slots.
Partial Module Dev_3D

    Public Function GetPathFromParams(ByRef params As Object, ByRef r1 As Short, ByRef r2 As Short, ByRef k As Short)
        Dim valu, typ
        Dim devcode As Short = params(0)
        ' Thirteen slots (0 to 12) exactly fit LEG1, FBL1, LEG2, FBL2, LEG3, FBL3 and LEG4 when
        ' all are present.
        Dim st As Object = New Object() {0, "?", 0, "?", 0, "?", 0, "?", 0, "?", 0, "?", 0}
        Dim ind As Short = 0
        Dim lastmain As Short = 0
        ' Without LEG1 nothing is filled, so the result is the single element 0.
        If FindParam(LEG1, params, valu, typ) Then
            st(ind) = valu - r1
            ' FBL1 is read only with k = 1, and is also reduced by r1.
            If k = 1 And FindParam(FBL1, params, valu, typ) Then
                ind += 2
                st(ind) = valu - r1
                st(ind - 1) = "I" & Left(CurrentRun(1), 2) & "_fb"
            End If
            If k = 1 Or k = 0 Then
                If FindParam(LEG2, params, valu, typ) Then
                    ' Bits 5 to 8 of the device code (mask 480) choose the second leg's direction.
                    typ = devcode And 480
                    ' For these codes the type is shifted into the 32 to 128 range, so 256 gives
                    ' 256-224+32 = 64 ("R") and 160 gives 160-96+32 = 96 ("U").
                    If (devcode And 32256) = 1024 Then
                        If typ >= 224 Then
                            typ = typ - 224 + 32
                        Else
                            typ = typ - 96 + 32
                        End If
                    End If
                    Select Case typ
                        Case 64, 256, 224
                            st(ind + 1) = "R"
                        Case 32, 192, 160
                            st(ind + 1) = "L"
                        Case 128, 384, 352
                            st(ind + 1) = "D"
                        Case 96, 320, 288
                            st(ind + 1) = "U"
                        ' Other types leave "?" unless the whole code is &H3414.
                        Case Else
                            If devcode = &H3414 Then
                                st(ind + 1) = "R"
                            End If
                    End Select
                    ind += 2
                    st(ind) = valu
                    ' lastmain keeps the slot of the latest main length, which later takes additions
                    ' and the end offset.
                    lastmain = ind
                    ' When parameter 6 is present, it is appended as a whole number, so "R" and 45
                    ' give "R45".
                    If FindParam(6, params, valu, typ) Then
                        st(ind - 1) = st(ind - 1) + Format(valu, "0")
                    End If
                    If FindParam(FBL2, params, valu, typ) Then
                        st(ind + 1) = "I" & Left(CurrentRun(1), 2) & "_fb"
                        ind += 2
                        st(ind) = valu
                    End If
                Else
                    ' A missing LEG2 ends the path here, skipping LEG3 and LEG4.
                    GoTo line001
                End If
            End If
            If k = 1 Or k = 2 Then
                If FindParam(LEG3, params, valu, typ) Then
                    If k = 1 Then
                        ' The wider mask 32736 decides the third leg's direction, and an unlisted
                        ' code ends the path without LEG3.
                        Select Case devcode And 32736
                            Case &H2E20, &H3140, &H3180
                                st(ind + 1) = "R"
                            Case &H2E40, &H3120, &H3160
                                st(ind + 1) = "L"
                            Case &H2E60, &H30C0, &H3100, &H32C0, &H3300, &H3320, &H3340
                                st(ind + 1) = "D"
                            Case &H2E80, &H30A0, &H30E0, &H32A0, &H32E0, &H3360, &H3380
                                st(ind + 1) = "U"
                            Case Else
                                GoTo line001
                        End Select
                        ind += 2
                        st(ind) = valu
                        lastmain = ind
                    Else
                        ' With k = 2 the LEG2 block was skipped, so lastmain is still 0 and LEG3
                        ' is added to the first length before stopping.
                        st(lastmain) = st(lastmain) + valu
                        GoTo line001
                    End If
                    If FindParam(FBL3, params, valu, typ) Then
                        st(ind + 1) = "I" & Left(CurrentRun(1), 2) & "_fb"
                        ind += 2
                        st(ind) = valu
                    End If
                Else
                    GoTo line001
                End If
            End If
            ' LEG4 is reached with k = 0 or 1 after the middle legs, and with any k outside 0 to
            ' 2, which skips both middle blocks.
            If FindParam(LEG4, params, valu, typ) Then
                Select Case devcode And 480
                    Case 320, 384
                        st(ind + 1) = "R"
                    Case 288, 352
                        st(ind + 1) = "L"
                    Case 160, 224
                        st(ind + 1) = "D"
                    Case 192, 256
                        st(ind + 1) = "U"
                    Case Else
                        If devcode = &H3414 Then
                            st(ind + 1) = "L"
                        End If
                End Select
                ind += 2
                st(ind) = valu
                lastmain = ind
            End If
        End If
line001:
        ' ind is the last filled slot, so ind + 1 elements remain, and lastmain never exceeds ind.
        If ind < UBound(st) Then
            ReDim Preserve st(0 To ind)
        End If
        ' With only LEG1, lastmain is 0, so r2 comes off the length already reduced by r1.
        If st(lastmain) > 0 Then
            st(lastmain) = st(lastmain) - r2
        End If
        GetPathFromParams = st
    End Function

End Module
