''' <summary>
''' Holds catalogue tables for two run families, KVA and KVC, plus routines that finish part
''' references and draw elements in 3D. Each table routine returns its data by assigning a flat
''' Object array to the shared KVar, and most KVC routines call their KVA counterparts, so both
''' families share those tables. KV__FinishRef_ takes a placeholder reference from KVar and a
''' parameter list from KVar2, fills the placeholders from CurrentRun, and hands both back through
''' the same variables. The 3D routines read the element record from Run.KVar and build geometry by
''' inserting blocks and profiles while moving a coordinate frame that UCS saves and restores with
''' PUSH and POP. Each drawing routine that needs the retract distance calls KV_Begin3D before using
''' it.
''' </summary>
Module Cat_KV

    ''''''''''''''''''''''''''''''''
    '   Universal Profiles
    ''''''''''''''''''''''''''''''''
    Sub KV__ProfileMax_()

        KVar = New Object() {60, 114}

    End Sub

    Sub KVA_Profiles_()

        ' Each triple begins with one of the ratings TxtRating groups; the KVC list below has no
        ' 500 row.
        KVar = New Object() {200, 60, 44,
            315, 60, 44,
            400, 60, 71,
            500, 60, 71,
            630, 60, 114,
            800, 60, 114}
        KVar = New Object() {-1S}
    End Sub

    Sub KVC_Profiles_()

        KVar = New Object() {200, 60, 44,
            315, 60, 44,
            400, 60, 71,
            630, 60, 71,
            800, 60, 114}
        KVar = New Object() {-1S}

    End Sub

    Sub KVA_Polarities_()
        KVar = New Object() {3S, 4S, 7S}
    End Sub

    Sub KVC_Polarities_()
        ' This KVC routine and the ones like it below delegate to their KVA counterparts, so
        ' editing a KVA table changes the KVC data too.
        Call KVA_Polarities_()
    End Sub

    Sub KVA_Options_()
        KVar = New Object() {1S, 2S}
    End Sub

    Sub KVC_Options_()
        Call KVA_Options_()
    End Sub

    Sub KVA_Caps_()

        KVar = New Object() {"Alim", "Straight", "DirChg", "TapOff", "Acc", "Line", "Rising"}

    End Sub

    Sub KVC_Caps_()
        Call KVA_Caps_()
    End Sub
    ''''''''''''''''''''''''''''''''
    '   Alimentadores
    ''''''''''''''''''''''''''''''''
    Sub KVA_Alims_()
        Dim rating As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        ' Five records of twelve values, each ending with 1S, written through Run.KVar rather than
        ' KVar.
        Run.KVar = New Object() {1211, 513S, 200, 0, 0, 0, 0, 0,
            70, 0, 0, 1S,
            1211, 514S, 200, 0, 0, 0, 0, 0, 70, 0, 0, 1S,
            1216, 2049S, 200, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1216, 2050S, 200, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1220, 3584S, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1S}
    End Sub

    Sub KVC_Alims_()
        Call KVA_Alims_()
    End Sub
    ''''''''''''''''''''''''''''''''
    '   Straights
    ''''''''''''''''''''''''''''''''
    Sub KVA_Straights_()

        ' Records are nine values wide and end with 1S; the array has no separators, so a row of
        ' any other width shifts every later record.
        KVar = New Object() {1010, 5639S, 4000, 0, 0, 0, 350, 2000, 1S,
            1013, 6664S, 3000, 2000, 1000, 0, 2500, 4000, 1S}

    End Sub

    Sub KVC_Straights_()

        Call KVA_Straights_()

    End Sub
    ''''''''''''''''''''''''''''''''
    '   DirChg
    ''''''''''''''''''''''''''''''''
    Sub KVA_DirChgs_()

        ' Nine records of fifteen values each, every one ending with 1S.
        KVar = New Object() {1111, 10821S, 200, 0, 0, 200, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1111, 10790S, 200, 0, 0, 200, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1111, 10882S, 250, 0, 0, 250, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1111, 10850S, 250, 0, 0, 250, 0, 0, 0, 0, 0, 0, 0, 0, 1S,
            1112, 11339S, 300, 0, 0, 300, 0, 0, 300, 0, 0, 0, 0, 0, 1S,
            1112, 11308S, 300, 0, 0, 300, 0, 0, 300, 0, 0, 0, 0, 0, 1S,
            1112, 11400S, 250, 0, 0, 250, 0, 0, 250, 0, 0, 0, 0, 0, 1S,
            1112, 11368S, 250, 0, 0, 250, 0, 0, 250, 0, 0, 0, 0, 0, 1S,
            1117, 13845S, 1000, 0, 0, 2000, 0, 0, 0, 0, 0, 0, 0, 0, 1S}

    End Sub

    Sub KVC_DirChgs_()

        Call KVA_DirChgs_()

    End Sub

    Sub KVA_Tapoffs_()
        ' Two records of fifteen values; after the first five, each holds two groups of reference,
        ' block name, number, empty string and 0.
        KVar = New Object() {1316, 17924S, 52, 0, 2048S, "KV025CB71103", "KV_t25cb", 250, "", 0, "KV040CB71103", "KV_t40cb", 400, "", 0,
            1316, 17932S, 54, 0, 2048S, "KV025CB71103E", "KV_t25cb", 250, "", 0, "KV040CB71103E", "KV_t40cb", 400, "", 0}

    End Sub
    Sub KVC_Tapoffs_()
        Call KVA_Tapoffs_()
    End Sub
    ''''''''''''''''''''''''''''''''
    '   Accessories
    ''''''''''''''''''''''''''''''''
    Sub KVA_Accs_()

        ' Nine records of ten values; the fifth is a reference using the placeholder forms
        ' KV__FinishRef_ fills, and the sixth is a block name.
        KVar = New Object() {20993S, 1411, 0, 0, "KV0?!YA?_a", "KV_jointplus", 0, 0, -7S, 1024S,
            20993S, 1411, 0, 0, "KV0?!YA4_a", "KV_jointplus", 0, 0, 7S, 1024S,
            21505S, 1412, 0, 0, "KV025YA4_a", "KV_jointplug", 0, 315, -6S, 1024S,
            21505S, 1412, 0, 0, "KV025YA6_a", "KV_jointplug", 0, 315, 6S, 1024S,
            21505S, 1412, 0, 0, "KV040YA41_a", "KV_jointplug", 400, 500, -6S, 1024S,
            21505S, 1412, 0, 0, "KV040YA61_a", "KV_jointplug", 400, 500, 6S, 1024S,
            21505S, 1412, 0, 0, "KV040YA42_a", "KV_jointplug", 630, 800, -6S, 1024S,
            21505S, 1412, 0, 0, "KV040YA62_a", "KV_jointplug", 630, 800, 6S, 1024S,
            23553S, 0, 0, 0, "KV0?!ZA2", "KV_fixV", 0, 0, 0, 1024S}

    End Sub

    Sub KVC_Accs_()

        Call KVA_Accs_()

    End Sub

    Sub KV__Refs_()

        ' Fifteen triples of code, 0 and a placeholder reference.
        KVar = New Object() {5632S, 0, "KV??:ET?ll_a",
            6656S, 0, "KV???EV?ll_a",
            10816S, 0, "KV0?!LP?041_a",
            10784S, 0, "KV0?!LP?042_a",
            10848S, 0, "KV0?!LC?05_a",
            10880S, 0, "KV0?!LC?05_a",
            11328S, 0, "KV0?!TP?091_a",
            11296S, 0, "KV0?!TP?092_a",
            11392S, 0, "KV0?!TC?07_a",
            11360S, 0, "KV0?!TC?07_a",
            13824S, 0, "KV0?!EF?ll_a",
            512S, 0, "KV0?!ER?0200_a",
            2049S, 0, "KV0?!AB?0002_a",
            2050S, 0, "KV0?!AB?0001_a",
            3584S, 0, "KV0?!FA"}

    End Sub

    ''' <summary>
    ''' With a rating TxtRating lists, each substitution keeps the string length, so the fixed
    ''' positions checked later (8 and 9–10) still line up. Example with CurrentRun(1) "KVA", (2)
    ''' 400, (3) 3, (4) 2: "KV0?!LP?041_a" becomes "KV063LP?041_a", then "KV063LP3041_a", then
    ''' "KV063LP3041A1".
    ''' </summary>
    Sub KV__FinishRef_()
        Dim Aux As String = KVar
        Dim StrRef As String
        Dim paramValue As Object

        Dim params, paramValue2 As Object
        params = KVar2
        KVar = ""

        Dim Size As Short = CurrentRun(2)
        Dim Length As Short
        Dim Value As Short = CurrentRun(3)

        ' A "?" in position 3 becomes the last letter of the run family, e.g. "KVA" gives "A".
        If Mid(Aux, 3, 1) = "?" Then Aux = Left(Aux, 2) & Right(CurrentRun(1), 1) & Mid(Aux, 4)

        ' Positions 4–5 select how the rating is written: "??" uses its first two digits, "?!" the
        ' two-digit group code, and "?:" either one depending on parameter 208.
        StrRef = Mid(Aux, 4, 2)
        Dim useGroup As Short

        If StrRef = "??" Then
            Aux = Left(Aux, 3) & TxtRating(0) & Mid(Aux, 6)
        End If
        If StrRef = "?:" Then
            ' With parameter 208 present the group code is used, and a KVA run in the 400/500
            ' group writes "50" instead of "63".
            If FindParam(208S, params, paramValue, paramValue2) Then useGroup = 1 Else useGroup = 0
            StrRef = TxtRating(useGroup)
            If useGroup = 1 And CurrentRun(1) = "KVA" And StrRef = "63" Then StrRef = "50"
            Aux = Left(Aux, 3) & StrRef & Mid(Aux, 6)
        End If
        If StrRef = "?!" Then
            Aux = Left(Aux, 3) & TxtRating(1) & Mid(Aux, 6)
        End If

        ' A "?" in position 8 becomes the value from CurrentRun(3); for an "EF" reference a value
        ' of 4 is written as 7.
        If Mid(Aux, 8, 1) = "?" Then
            StrRef = Format(Value, "0")
            If Mid(Aux, 6, 2) = "EF" And StrRef = "4" Then StrRef = "7"
            Aux = Left(Aux, 7) & StrRef & Mid(Aux, 9)
        End If

        ' "ll" in positions 9–10 is a length slot, filled only when parameter 200 supplies a
        ' length.
        Dim Cleanlen As Boolean = (Mid(Aux, 9, 2) = "ll")

        If Cleanlen And FindParam(200S, params, paramValue, paramValue2) Then
            Length = paramValue
            ' With parameter 208 the length is banded; the tests run from widest to narrowest so
            ' the last true one wins, e.g. 2800 passes the 4000, 3500 and 3000 tests and ends as
            ' "3D".
            If FindParam(208S, params, paramValue, paramValue2) Then
                If Length <= 4000 Then StrRef = "4" & "F"
                If Length <= 3500 Then StrRef = "3" & "E"
                If Length <= 3000 Then StrRef = "3" & "D"
                If Length <= 2000 Then StrRef = "2" & "B"
            Else
                ' Otherwise the slot takes the length in hundreds, e.g. 2450 \ 100 = 24 gives
                ' "24".
                StrRef = Left(Format(Length \ 100, "00"), 2)
            End If
            Aux = Left(Aux, 8) & StrRef & Mid(Aux, 11)
        End If

        ' A trailing "_a" is always removed; option 2 in CurrentRun(4) puts "A1" in its place.
        If Right(Aux, 2) = "_a" Then
            Aux = Left(Aux, Len(Aux) - 2)
            If CurrentRun(4) = 2S Then Aux = Aux & "A1"
        End If


        KVar = Aux
        KVar2 = params

    End Sub

    Sub KV__FinishDim_()

    End Sub

    ''' <summary>
    ''' Formats the rating in CurrentRun(2): k = 0 gives its first two digits, k = 1 the two-digit
    ''' code of its group, and k of 2 or more the group's three-digit rating. The groups are
    ''' 200/315, 400/500 and 630/800; a rating outside them leaves the group result unset.
    ''' </summary>
    Private Function TxtRating(ByRef k As Short) As String
        Dim groupRating, twoDigits As String
        Dim Value As Short

        Value = CurrentRun(2)

        If k < 1 Then
            ' Str puts a leading space before a non-negative number, so the digits start at
            ' position 2; 315 gives "31".
            twoDigits = Mid(Str(Value), 2, 2)
        Else
            ' KVC places 630 in the 400/500 group, so KVC 630 gives "63" or "500" where KVA 630
            ' gives "80" or "800".
            If CurrentRun(1) = "KVC" And Value = 630 Then Value = 500
            Select Case Value
                Case 200, 315
                    groupRating = "315"
                    twoDigits = "31"
                Case 400, 500
                    groupRating = "500"
                    twoDigits = "63"
                Case 630, 800
                    groupRating = "800"
                    twoDigits = "80"
            End Select
        End If
        If k < 2 Then TxtRating = twoDigits Else TxtRating = groupRating

    End Function


    ''' <summary>
    ''' Draws the start of an element: a snap marker (devsnap1 when begin is True, devsnap2
    ''' otherwise), then the joint and end blocks, exploded in place. It returns retract from
    ''' Run.KVar and height from Run.KVar2(1) and moves the frame retract along X, so whatever the
    ''' caller draws next starts past the joint.
    ''' </summary>
    Sub KV_Begin3D(ByRef retract As Short, ByRef height As Short, ByRef begin As Boolean)
        Dim blk As Autodesk.AutoCAD.Interop.Common.AcadBlockReference

        If begin Then
            Insert("devsnap1", PT000, 30, 180)
        Else
            Insert("devsnap2", PT000, 30, 180)
        End If

        blk = Insert("KV_joint", PT000, 1, 0)
        Call ExplodeStretch(blk, True, True, "0")

        blk = Insert("KV_ending", PT000, 1, 0)
        Call ExplodeStretch(blk, True, False, "0")

        retract = Run.KVar
        height = Run.KVar2(1)

        UCS("TRANSX", retract)
    End Sub

    ''' <summary>
    ''' Mirrors KV_Begin3D with both blocks turned 180 degrees; the devsnap2 marker goes in at
    ''' rotation 0, opposite to the begin marker.
    ''' </summary>
    Sub KV_End3D()
        Dim blk As Autodesk.AutoCAD.Interop.Common.AcadBlockReference

        blk = Insert("KV_ending", PT000, 1, 180)
        Call ExplodeStretch(blk, True, True, "0")
        blk = Insert("KV_joint", PT000, 1, 180)
        Call ExplodeStretch(blk, True, True, "0")
        Insert("devsnap2", PT000, 30, 180 - 180)

    End Sub

    Sub KV__Straight3D_()

        Dim aux As Object = Run.KVar
        Dim retract, height, Value As Short
        Dim paramValue, paramValue2 As Object
        Dim blk As Autodesk.AutoCAD.Interop.Common.AcadBlockReference

        ' MASKU keeps bits 9-14, the element type; the low five bits hold the variant. Only type
        ' 6656 gets plugs, placed in a frame flipped about X and Z that is popped before the run
        ' starts.
        If (CShort(aux(0)) And MASKU) = 6656 Then         'ELBOW ends
            ' plugs
            UCS("PUSH+ROTX", , 180)
            UCS("ROTZ", , 180)
            blk = Insert("KV_jointplug", PT000, 1, 0)

            ExplodeStretch(blk, True, True, "0")
            UCS("POP")
        End If

        KV_Begin3D(retract, height, True)

        FindParam(200S, aux, paramValue, paramValue2)
        ' The body is the length from parameter 200 less one retract at each end, e.g. 3000 with a
        ' retract of 50 leaves 2900.
        Value = CShort(paramValue) - retract - retract

        InsertProfile(Value)
        UCS("TRANSX", retract)
        KV_End3D()

    End Sub

    Sub KV__Elbow3D_()

        Dim Value, retract, height As Short
        Dim aux As Object = Run.KVar
        Dim path, paramValue, paramValue2 As Object
        Dim Direction(2) As Double

        ' Only the type bits are kept, to test for a tee below.
        Value = aux(0) And MASKU

        KV_Begin3D(retract, height, True)

        ' The frame at the joint is saved so a tee's second leg can start from the same point
        ' after POP+PUSH.
        UCS("PUSH")

        path = GetPathFromParams(aux, retract, retract, 1)
        InsertProfile(path)

        UCS("TRANSX", retract)

        KV_End3D()

        If Value = TEE Then

            UCS("POP+PUSH")

            path = GetPathFromParams(aux, retract, retract, 2)
            InsertProfile(path)

            UCS("TRANSX", retract)

            KV_End3D()

            ' On a tee, the MASKP bits decide whether a tap block is added; only 32 and 64 add
            ' one.
            Value = aux(0) And MASKP

            If Value = 32 Or Value = 64 Then
                FindParam(202S, aux, paramValue, paramValue2)
                ' The tap block sits back along X by parameter 202, at half the height, and is
                ' named from the group rating, e.g. rating 400 gives "KV_tp500".
                Direction(0) = -paramValue
                Direction(1) = 0
                Direction(2) = height / 2

                Insert("KV_tp" & TxtRating(2), Direction, 1, 180)

            End If

        End If

        ' The save made at the joint is still pending on both paths, because POP+PUSH re-saved it
        ' on the tee path.
        UCS("FORGET")

    End Sub

    Sub KV__Alim3D_()

        Dim Value, retract, height As Short
        Dim Size(2) As Short
        Dim Direction(2) As Double, CapSpecs(2) As Short
        Dim aux As Object = Run.KVar
        Dim blockName As String
        Dim Length As Short
        Dim CloseEnd As Boolean
        Dim VarL, paramValue, paramValue2 As Object
        Dim blk As Autodesk.AutoCAD.Interop.Common.AcadBlockReference

        Dim variantNum, Type As Short
        ' Type uses bits 9-14 and variantNum the low five bits. variantNum = 1 draws the feed
        ' from the far end. Other types exit without drawing.
        Type = aux(0) And MASKU
        variantNum = aux(0) And MASKT

        ' Size(0) is an offset along X taken before the bars, and a non-zero Size(1) is what
        ' triggers MakeBars, so only ALIM draws bars; BOX_CBL and ENDCOVER keep zeros.
        Select Case Type
            Case ALIM
                Size(0) = 10
                Size(1) = 400
                Size(2) = 190
                CapSpecs(0) = 150
                CapSpecs(1) = 5
                CapSpecs(2) = 40
                ' blockName is borrowed to read the group rating, which sets CapSpecs(2) to 40 for
                ' the 315 group, 67 for 500 and 110 for 800; clearing it afterwards means ALIM
                ' inserts no closing block.
                blockName = TxtRating(2)
                If blockName = "500" Then CapSpecs(2) = 67
                If blockName = "800" Then CapSpecs(2) = 110
                blockName = ""
            Case BOX_CBL
                blockName = "KV_cbl" & TxtRating(2)
            Case ENDCOVER
                blockName = "KV_close"
            Case Else
                Exit Sub
        End Select

        CloseEnd = False

        ' A missing parameter 200 counts as zero length, which draws only a snap marker.
        If FindParam(200S, aux, paramValue, paramValue2) Then Length = paramValue Else Length = 0

        If variantNum <> 1 Then

            If Length > 0 Then
                KV_Begin3D(retract, height, True)

                ' Size(0) comes off the length, and a profile is drawn only when what remains
                ' exceeds retract, e.g. ALIM length 500 with retract 50 gives a 440 profile.
                Length = Length - Size(0)
                If Length > retract Then InsertProfile(Length - retract)

                If Size(0) > 0 Then UCS("TRANSX", Size(0))
            Else
                Insert("devsnap1", PT000, 30, 180)
            End If

        Else

            If Length > 0 Then        ' the other end is not pointed outwards by default
                ' Only ALIM moves out by Length before the far-end joint is drawn; the frame
                ' pushed afterwards moves back by -Length, and CloseEnd makes the closing POP undo
                ' that.
                If Type = ALIM Then UCS("TRANSX", Length)
                UCS("PUSH+ROTZ", , 180, 0)

                KV_Begin3D(retract, height, False)

                UCS("POP")
                UCS("PUSH+TRANSX", -Length)
                CloseEnd = True

                ' The profile is drawn from Size(0) onward inside its own PUSH/POP, so the frame
                ' returns to the near end afterwards.
                Length = Length - Size(0)
                If Length > retract Then
                    UCS("PUSH")
                    If Size(0) > 0 Then UCS("TRANSX", Size(0))
                    InsertProfile(Length - retract)
                    UCS("POP")
                End If
            Else
                ' With no length the frame is still saved, so the POP chosen by CloseEnd stays
                ' paired.
                UCS("PUSH")
                CloseEnd = True
                Insert("devsnap2", PT000, 30, 180 - 180)
            End If
            UCS("ROTZ", , 180, 0)

        End If

        If Size(1) <> 0 Then

            If variantNum = 1 Then UCS("PUSH+ROTX", , 180)
            MakeBars(aux, Size, CapSpecs, 0)
            If variantNum = 1 Then UCS("POP")

        End If
        'material
        If blockName = "" Then
            ' inchis
        Else
            blk = Insert(blockName, PT000, 1, 0)
            ' Only the end cover's block is exploded; the cable block stays a block reference.
            If Type = ENDCOVER Then ExplodeStretch(blk, True, True, "0")
        End If
        'material

        If CloseEnd Then UCS("POP")

    End Sub

    Sub KV__Flex3D_()

        Dim retract, height, ksWidth, kvRating, Size, found As Short
        Dim aux As Object = Run.KVar
        Dim VarL, VarC, savedRun As Object
        Dim variantNum, devType As Short
        Dim kvProd As String
        Dim Inst As String

        devType = aux(0) And MASKU              ' typ+len
        variantNum = aux(0) And MASKT

        ' CurrentRun(1) and (2) are rewritten for the KSA side. They are set back after each
        ' KS_Begin3D call, and CurrentRun is reassigned from savedRun at the end.
        savedRun = CurrentRun.Clone()
        ' From a KSA run, variantNum swaps 1 and 2 and the run is drawn as KVA with the matching
        ' rating, e.g. KSAnew 630 becomes KVA 800. From a KV run the KSA size is derived, e.g. 315
        ' becomes 250. Unlisted sizes leave 0.
        If devType = KVKS_FLEX Then
            If Left(CurrentRun(1), 3) = "KSA" Then
                If variantNum = 1 Then variantNum = 2 Else variantNum = 1
                Size = CurrentRun(2)
                kvProd = "KVA"
                If CurrentRun(1) = "KSAnew" Then            ' ksa noi
                    Select Case Size
                        Case 100, 160, 250
                            kvRating = 315
                        Case 400
                            kvRating = 400
                        Case 500
                            kvRating = 500
                        Case 630, 800, 1000
                            kvRating = 800
                    End Select
                Else                                        ' profile ksa
                    Select Case Size
                        Case 100, 160, 250
                            kvRating = 315
                        Case 400, 500
                            kvRating = 500
                        Case 630, 800
                            kvRating = 800
                    End Select
                End If
                CurrentRun(1) = kvProd
                CurrentRun(2) = kvRating
            Else                                       ' after the KSAs have been made 
                kvProd = CurrentRun(1)
                kvRating = CurrentRun(2)
                Select Case kvRating
                    Case 200, 315
                        Size = 250
                    Case 400
                        Size = 400
                    Case 500
                        Size = 500
                    Case 630, 800
                        Size = 800
                End Select
            End If

        End If

        ' On type 3072 with variantNum = 1 the KSA end is drawn first; otherwise the KV joint comes
        ' first.
        If devType <> KVKS_FLEX Or variantNum <> 1 Then

            KV_Begin3D(retract, height, True)

            ' The path alternates straight lengths with bend codes; both branches use the same
            ' list.
            Dim path() As Object = {60, "L154", 23, "L143", 23, "R143", 23, "R154", 23, "R154", 23}
            InsertProfile(path)
            UCS("TRANSX", 12)

            InsertProfile(23)
            UCS("POP")
            UCS("POPUSH")


            ' Device types other than the flex element close with the ordinary KV end instead of a
            ' KSA joint.
            If devType = KVKS_FLEX Then
                CurrentRun(1) = "KSAnew"
                CurrentRun(2) = Size
                UCS("PUSH+ROTZ", , 180)
                KS_Begin3D(retract, ksWidth, False)
                UCS("POP")
                CurrentRun(1) = kvProd
                CurrentRun(2) = kvRating
            Else
                KV_End3D()
            End If

        Else

            ' Here the KSA joint opens the element, and the KV joint, turned 180 degrees with
            ' begin False, closes it.
            CurrentRun(1) = "KSAnew"
            CurrentRun(2) = Size
            KS_Begin3D(retract, ksWidth, True)
            CurrentRun(1) = kvProd
            CurrentRun(2) = kvRating

            Dim path() As Object = {60, "L154", 23, "L143", 23, "R143", 23, "R154", 23, "R154", 23}
            InsertProfile(path)
            UCS("TRANSX", 12)
            InsertProfile(23)
            UCS("POP")

            UCS("POPUSH")

            UCS("PUSH+ROTZ", , 180)
            KV_Begin3D(retract, height, False)  ' open stack

            UCS("POP")

        End If

        UCS("PUSH+TRANSX", -retract)
        UCS("ROTZ", , 180)
        UCS("ROTX", , 180)

        ' mirrorPath is the first path with every L and R swapped; it is drawn retract back from
        ' the joint in a frame turned 180 degrees about Z and X.
        Dim mirrorPath() As Object = {60, "R154", 23, "R143", 23, "L143", 23, "L154", 23, "L154", 23}
        InsertProfile(mirrorPath)
        UCS("TRANSX", 12)
        InsertProfile(23)
        UCS("POP")

        CurrentRun = savedRun

    End Sub

    Sub KV__Insert3D_()

        Insert3D()

    End Sub

    ''' <summary>
    ''' Tap-offs have no drawing of their own and go through the same Insert3D as generic inserts.
    ''' </summary>
    Sub KV__TapOff3D_()

        Insert3D()

    End Sub

End Module
