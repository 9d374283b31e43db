''' <summary>
''' Supplies catalog tables for the KTA and KTC series, completes their reference patterns and
''' support strings, and draws their parts in 3D by moving the UCS and inserting blocks. Routines
''' exchange data with their callers through the shared KVar and KVar2 slots and the CurrentRun
''' array: they read a rating, code or parameter list from these on entry, and the builders leave
''' their result in KVar. Several KTC builders reuse the KTA ones, some only after KTC2KTA has
''' mapped the rating to its KTA partner. KTA 5000 and KTC 6300 are drawn as two passes at 2500 or
''' 3200, one raised 188 in Z and one lowered 188, with CurrentRun(2) switched for the duration.
''' KT__FinishRef_, TxtRating and KT__Supports_ depend on fixed character positions inside the
''' reference strings.
''' </summary>
Module Cat_KT
    '************************************************
    '*           CATALOG KT                         *
    '************************************************

    Public Sub KT__ProfileMax_()
        ' Two values. 140 is the middle column shared by every KTA and KTC profile record. 404 is
        ' the profile value of both the KTA 4000 and the KTC 5000 records.
        KVar = {140, 404}
    End Sub

    Public Sub KTA_Profiles_()
        ' Flat list of rating, 140, profile triples in rising rating order. Readers of a
        ' "_Profiles" table, such as TxtRating and the flexible case of KT__Alim3D_, scan it from
        ' the end in steps of three. A new rating must therefore be added as a complete triple, or
        ' every later lookup shifts.
        KVar = {800, 140, 74, 1000, 140, 104, 1250, 140, 124, 1600, 140, 164, 2000, 140, 204, 2500, 140, 244, 3200, 140, 324, 4000, 140, 404, 5000, 140, 618}
    End Sub

    Public Sub KTC_Profiles_()
        ' Same layout as the KTA table, with each KTC rating one step above its KTA row. KTC 2000
        ' and KTA 1600 both carry 164, which matches the pairs in KTC2KTA. 618 is the last profile
        ' in both tables, and TxtRating turns it into 622.
        KVar = {1000, 140, 74, 1350, 140, 104, 1600, 140, 124, 2000, 140, 164, 2500, 140, 204, 3200, 140, 244, 4000, 140, 324, 5000, 140, 404, 6300, 140, 618}
    End Sub

    Public Sub KT_AJ__ProfileMax_()
        ' Two values, 250 and 695: the middle column and the largest profile of the two AJ tables
        ' below.
        KVar = {250, 695}
    End Sub
    Public Sub KTA_AJ_Profiles_()
        ' AJ counterpart of KTA_Profiles_, with 250 as the middle value. It stops at 4000 and has
        ' no 5000 row.
        KVar = {800, 250, 180, 1000, 250, 200, 1250, 250, 240, 1600, 250, 285, 2000, 250, 325, 2500, 250, 405, 3200, 250, 495, 4000, 250, 695}
    End Sub

    Public Sub KTC_AJ_Profiles_()
        ' KTC AJ ratings, each paired with the KTA AJ row one step below it as in KTC2KTA. The
        ' profile values match row by row; KTC 5000 and KTA 4000 both give 695.
        KVar = {1000, 250, 180, 1350, 250, 200, 1600, 250, 240, 2000, 250, 285, 2500, 250, 325, 3200, 250, 405, 4000, 250, 495, 5000, 250, 695}
    End Sub

    ''' <summary>
    ''' Translates a rating between the two series. With bKTC set, a KTC rating gives its KTA
    ''' partner; otherwise a KTA rating gives its KTC partner. A rating missing from the table
    ''' returns 0.
    ''' </summary>
    Private Function KTC2KTA(ByVal rating As Short, ByRef bKTC As Boolean) As Short
        Dim ArrP As Object
        Dim i, r As Short
        ' Pairs of KTC, KTA ratings: even indexes hold KTC values, and each odd index holds the
        ' KTA partner that follows. 1000 appears in both roles (index 2 as KTC, index 3 as KTA),
        ' so the search must keep to one parity.
        ArrP = {1000, 800, 1350, 1000, 1600, 1250, 2000, 1600, 2500, 2000, 3200, 2500, 4000, 3200, 5000, 4000, 6300, 5000}
        r = 0
        ' UBound is 17, which is the last KTA value. For a KTC lookup the start drops to 16, so
        ' the step of -2 visits only even (KTC) indexes. Otherwise the loop visits only odd (KTA)
        ' indexes.
        i = UBound(ArrP)
        If bKTC Then
            i = i - 1
        End If
        For i = i To 0 Step -2
            ' Example: KTC2KTA(2000, True) tests 6300, 5000, 4000, 3200 and 2500, then matches
            ' 2000 at index 6 and returns index 7, which is 1600. KTC2KTA(1600, False) starts at
            ' 5000 (index 17), matches at index 7 and returns index 6, which is 2000.
            If ArrP(i) = rating Then
                If bKTC Then
                    r = ArrP(i + 1)
                Else
                    r = ArrP(i - 1)
                End If
                Exit For
            End If
        Next
        ' r starts at 0 and changes only on a match. An unknown rating therefore yields 0, and so
        ' does 800 asked as KTC.
        KTC2KTA = r
    End Function

    Public Sub KTA_Polarities_()
        Dim rating As Short
        ' The rating is read only when the caller left a Short in KVar. Otherwise it stays 0, and
        ' both conditional entries below are blanked.
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        ' Polarity choices 3 to 8; index 3 holds 6 and index 5 holds 8. Entries are overwritten
        ' with -1 rather than removed, so every position keeps its place in the list.
        KVar = {3S, 4S, 5S, 6S, 7S, 8S}

        'for simplicity with KTC list, we eventually remove some if the rating is not 2500
        If (rating <> 2500) And (rating <> 3200) Then KVar(3) = -1S
        ' Example: rating 3200 leaves {3, 4, 5, 6, 7, -1}, and rating 2500 keeps all six. Any
        ' other rating gives {3, 4, 5, -1, 7, -1}.
        If rating <> 2500 Then KVar(5) = -1S
    End Sub

    Public Sub KTC_Polarities_()
        ' KTC offers a fixed set without 6 or 8, whatever the rating.
        KVar = {3S, 4S, 5S, 7S}
    End Sub

    Public Sub KTA_Options_()
        Dim rating, polarity As Short
        ' When KVar or KVar2 is not a Short, rating or polarity stays 0. That always falls into
        ' the single-option result.
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        If VarType(KVar2) = VariantType.Short Then
            polarity = KVar2
        End If
        ' Option 5 is offered only for KTA 2500 with polarity 6 to 8; polarity comes from KVar2.
        If rating = 2500 And polarity >= 6 And polarity <= 8 Then
            KVar = {1S, 5S}
        Else
            KVar = {1S}
        End If
    End Sub

    Public Sub KTC_Options_()
        ' KTC always returns option 1 only.
        KVar = {1S}
    End Sub

    Public Sub KTA_Caps_()
        ' Eight caption keys in a fixed order. KTC_Caps_ returns this same list, so any change
        ' here applies to both series.
        KVar = {"Alim", "Straight", "DirChg", "TapOff", "Acc", "Line", "Rising", "Supp"}
    End Sub

    Public Sub KTC_Caps_()
        KTA_Caps_()
    End Sub

    ''' <summary>
    ''' Feed-unit table for the rating in KVar and polarity in KVar2, with 12 values per record.
    ''' </summary>
    Public Sub KTA_Alims_()
        Dim depth, rating, polarity, i, box, arm As Short

        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        If VarType(KVar2) = VariantType.Short Then
            polarity = KVar2
        End If
        ' Picks the base dimension i from the rating. 1200 and 3000 share the values of 1250 and
        ' 3200. A rating not listed leaves i at 0, which gives box -100 and arm 234.
        Select Case rating
            Case 800
                i = 275S
            Case 1000
                i = 290S
            Case 1200, 1250
                i = 300S
            Case 1600
                i = 320S
            Case 2000
                i = 340S
            Case 2500
                i = 360S
            Case 3000, 3200
                i = 400S
            Case 4000
                i = 440S
            Case 5000
                i = 548S
        End Select
        ' Worked numbers: rating 1600 gives i 320, box 220 and arm 554, and rating 5000 gives i
        ' 548, box 448 and arm 782. The four records with codes 1217 to 1186 take these values,
        ' with i and box/arm swapped between the two records of each pair.
        box = i - 100
        arm = box + 334

        ' Ratings above 1250 use depth 470 and the rest use 390. The value fills the tenth column
        ' of the ten records that start with 1260.
        If rating > 1250 Then
            depth = 470S
        Else
            depth = 390S
        End If
        'KSB
        KVar = {1212, 545S, 235, 235, 734, 0, 0, 0, 115, 80, 250, 1S, _
                1212, 546S, 235, 235, 734, 0, 0, 0, 115, 80, 250, 1S, _
                1212, 577S, 0, 235, 734, 0, 0, 0, 0, 160, 600, 1S, _
                1212, 578S, 0, 235, 734, 0, 0, 0, 0, 160, 600, 1S, _
                1213, 1153S, 0, 200, 534, 0, 300, 300, 0, 80, 250, 1S, _
                1213, 1154S, 0, 300, 300, 0, 200, 534, 0, 80, 250, 1S, _
                1213, 1121S, 0, 200, 534, 0, 300, 300, 0, 80, 250, 1S, _
                1213, 1122S, 0, 300, 300, 0, 200, 534, 0, 80, 250, 1S, _
                1213, 1217S, 0, box, arm, 0, i, i, 0, 80, 250, 1S, _
                1213, 1218S, 0, i, i, 0, box, arm, 0, 80, 250, 1S, _
                1213, 1185S, 0, box, arm, 0, i, i, 0, 80, 250, 1S, _
                1213, 1186S, 0, i, i, 0, box, arm, 0, 80, 250, 1S, _
                1260, 1633S, 0, 220, 220, 0, 0, 0, 0, depth, 700, 1S, _
                1260, 1634S, 0, 220, 220, 0, 0, 0, 0, depth, 700, 1S, _
                1260, 1665S, 0, 220, 220, 0, 0, 0, 0, depth, 700, 1S, _
                1260, 1666S, 0, 220, 220, 0, 0, 0, 0, depth, 700, 1S, _
                1260, 1697S, 0, 260, 260, 0, 0, 200, 0, depth, 700, 1S, _
                1260, 1698S, 0, 260, 260, 0, 0, 200, 0, depth, 700, 1S, _
                1260, 1729S, 0, 260, 260, 0, 0, 200, 0, depth, 700, 1S, _
                1260, 1730S, 0, 260, 260, 0, 0, 200, 0, depth, 700, 1S, _
                1260, 1761S, 0, 235, 235, 0, 0, 0, 0, depth, 700, 1S, _
                1260, 1762S, 0, 235, 235, 0, 0, 0, 0, depth, 700, 1S, _
                1227, 2209S, 548, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1227, 2146S, 548, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1227, 2241S, 548, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1227, 2178S, 548, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1449, 4257S, 235, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1449, 4322S, 235, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1449, 4289S, 235, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1449, 4354S, 235, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1228, 5123S, 228, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1228, 5124S, 279, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1228, 5125S, 228, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1228, 5126S, 279, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1220, 3584S, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1S}
        ' Each record above holds 12 values: a group number, a Short code, nine numbers, and a
        ' closing 1S. The 1 and 12 passed here match that layout, so any record added or edited
        ' must keep exactly twelve values.
        Modif(KVar, 1, 12)
        ' Codes 2048, 4096 and 5120 are passed with -1 unless the run is KTA at 2500 with polarity
        ' 6, 7 or 8. KTC_Alims_ converts only the rating, so a run whose CurrentRun(1) is "KTC"
        ' always takes this branch. Or does not short-circuit, so all three tests are evaluated.
        If rating <> 2500 Or (polarity <> 6 And polarity <> 7 And polarity <> 8) Or CurrentRun(1) <> "KTA" Then
            Modif(2048S, -1S)   'simplified for all series
            Modif(4096S, -1S)
            Modif(5120S, -1S)
        End If
        ' This branch is also reached by KTC 6300, which KTC_Alims_ converts to 5000 before
        ' calling. 576, 1696 and 1728 are base codes that also appear in KT__Refs_.
        If rating = 5000 Then
            Modif(576S, -1S)    'first is not avail for A
            Modif(1696S, -1S)
            Modif(1728S, -1S)
        End If
    End Sub

    Public Sub KTC_Alims_()
        ' Converts a KTC rating to its KTA partner (2000 becomes 1600), so the KTA table and
        ' dimensions serve both series. A rating with no partner becomes 0 and then matches no
        ' case in the Select. KVar2 is passed on untouched.
        If VarType(KVar) = VariantType.Short Then KVar = KTC2KTA(KVar, True)
        KTA_Alims_()
    End Sub

    Public Sub KTA_Straights_()
        Dim rating, polarity As Short
        Dim propVal As Object
        Dim edStep As Boolean
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        If VarType(KVar2) = VariantType.Short Then
            polarity = KVar2
        End If
        ' edStep is set only when the KT_ED_STEP property exists and equals 0; a missing property
        ' leaves it False. AndAlso stops propVal from being compared when GetProp returns False.
        If GetProp(CurrentRun(0), "KT_ED_STEP", propVal) AndAlso propVal = 0 Then
            edStep = True
        End If
        'standards
        KVar = {1010, 5639S, 4000, 2000, 0, 0, 500, 3000, 1S, _
                1012, 6179S, 4000, 2000, 0, 0, 0, 0, 1S, _
                1012, 6307S, 4000, 0, 0, 0, 0, 0, 1S, _
                1012, 6210S, 4000, 2000, 0, 0, 0, 0, 1S, _
                1013, 6755S, 2000, 0, 0, 0, 2500, 3500, 1S, _
                1013, 6851S, 2000, 0, 0, 0, 2500, 3500, 1S, _
                1014, 7200S, 1000, 0, 0, 0, 0, 0, 1S, _
                1014, 7232S, 1300, 0, 0, 0, 0, 0, 1S, _
                1014, 7264S, 1000, 0, 0, 0, 0, 0, 1S, _
                1014, 7296S, 1000, 0, 0, 0, 0, 0, 1S, _
                1014, 7328S, 2000, 0, 0, 0, 0, 0, 1S, _
                1014, 7360S, 2000, 0, 0, 0, 0, 0, 1S, _
                1014, 7393S, 2000, 0, 0, 0, 0, 0, 1S, _
                1014, 7394S, 2000, 0, 0, 0, 0, 0, 1S, _
                1014, 7424S, 1000, 0, 0, 0, 0, 0, 1S, _
                1042, 7552S, 1000, 0, 0, 0, 0, 0, 1S, _
                1018, 8819S, 4000, 2000, 0, 0, 0, 0, 1S, _
                1018, 8883S, 4000, 0, 0, 0, 0, 0, 1S}
        ' Records are nine values each and end with 1S, and the 9 passed here matches that width.
        Modif(KVar, 1, 9)
        'exception for tubes
        If (rating < 1000 Or rating > 3200 Or polarity = 6 Or polarity = 8) Then Modif(7328S, -1S)
        If (rating < 1000 Or rating > 1600 Or polarity = 6 Or polarity = 8) Then Modif(7360S, -1S)
        ' 7264 and 7296 are kept only for polarity 4, or polarity 6 at 2500.
        If (polarity <> 4 And (polarity <> 6 Or rating <> 2500)) Then
            'in200 for 2500 only (Ampleo)
            Modif(7264S, -1S)
            Modif(7296S, -1S)
        End If
        ' 7232 is passed with -1 on every call, whatever the rating or polarity.
        Modif(7232S, -1S)   'in400
        ' This is the same gate as in KTA_Alims_. Outside KTA at 2500 with polarity 6 to 8, five
        ' codes are passed, and 8800 is given 8723 instead of -1. Inside that case the ElseIf
        ' passes only 6304, and only when edStep is set.
        If rating <> 2500 Or (polarity <> 6 And polarity <> 7 And polarity <> 8) Or CurrentRun(1) <> "KTA" Then
            Modif(7392S, -1S)   'corner furniture ended
            Modif(7424S, -1S)
            Modif(8800S, 8723S)
            Modif(8864S, -1S)
            Modif(6304S, -1S)
        ElseIf edStep Then
            Modif(6304S, -1S)
        End If
        ' 6848 is passed with -1 whenever edStep is set, independent of the rating.
        If edStep Then
            Modif(6848S, -1S)
        End If
        ' KTA 3200 at polarity 6 without edStep passes 6144 with -1, and passes 6656 through the
        ' three-argument form with 0 and 1.
        If rating = 3200 And polarity = 6 And CurrentRun(1) = "KTA" And Not edStep Then
            'trunking 3' ED only
            Modif(6144S, -1S)
            Modif(6656S, 0, 1)
        End If
        ' KTC 6300 and KTA 5000 take the first branch. KTC 5000 does not, so it reaches the Else,
        ' where 7552 is passed with -1. The first branch also passes 6656 twice, with 0 and 5 and
        ' with 0 and 6.
        If rating = 6300 Or (rating = 5000 And CurrentRun(1) = "KTA") Then
            Modif(6848S, -1S) ' in2500 tapoff ended
            Modif(6656S, 0, 5)
            Modif(6656S, 0, 6)
            Modif(8704S, -1S)
        Else
            Modif(7552S, -1S)
        End If
    End Sub

    Public Sub KTC_Straights_()
        ' Calls the KTA builder with the KTC rating unchanged, unlike KTC_Alims_ and KTC_DirChgs_.
        ' The range tests inside therefore compare KTC ratings directly, and because CurrentRun(1)
        ' is "KTC", every KTC run goes through the removal gate there.
        KTA_Straights_()
    End Sub

    Public Sub KTA_DirChgs_()
        Dim rating, coeff4, coeff8, coeff9, coeffA, box, coeffC, coeffD, coeffE As Short
        If VarType(KVar) = VariantType.Short Then
            rating = KVar
        End If
        ' Sets coeff4, coeff8 and coeffA from the rating. For 800 through 4000, coeff4 + coeffA is
        ' always 1020 (for example 340 + 680 at 2000). 5000 breaks that rule with coeffA 0.
        Select Case rating
            Case 800
                coeff4 = 275S
                coeff8 = 1000S
                coeffA = 745S
            Case 1000
                coeff4 = 290S
                coeff8 = 1000S
                coeffA = 730S
            Case 1200, 1250
                coeff4 = 300S
                coeff8 = 1000S
                coeffA = 720S
            Case 1600
                coeff4 = 320S
                coeff8 = 1100S
                coeffA = 700S
            Case 2000
                coeff4 = 340S
                coeff8 = 1100S
                coeffA = 680S
            Case 2500
                coeff4 = 360S
                coeff8 = 1100S
                coeffA = 660S
            Case 3000, 3200
                coeff4 = 400S
                coeff8 = 1400S
                coeffA = 620S
            Case 4000
                coeff4 = 440S
                coeff8 = 1400S
                coeffA = 580S
            Case 5000
                coeff4 = 548S
                coeff8 = 1047S
                coeffA = 0S
        End Select
        ' Derived values at 2000: coeff9 341, coeffC 839, coeffD 679, box 260 and coeffE 639. An
        ' unlisted rating leaves coeff4 at 0, which gives coeff9 1, coeffC 499, coeffD -1, box -80
        ' and coeffE 299.
        coeff9 = coeff4 + 1
        coeffC = coeff4 + 499
        coeffD = coeff4 + coeff4 - 1
        box = coeff4 - 80
        coeffE = box + 379
        ' At 5000 the formula would give coeffD 1095; the value is set to 719 instead.
        If rating = 5000 Then coeffD = 719S
        ' Records of 15 values: a group number, a Short code, twelve numbers, and a closing code
        ' of 10242, 10240 or 1.
        KVar = {1111, 10822S, 300, 301, coeff8, 300, 301, coeff8, 0, 0, 600, 0, 0, 799, 10242S, _
                1111, 10789S, 300, 301, coeff8, 300, 301, coeff8, 0, 0, 600, 0, 0, 799, 10242S, _
                1111, 10882S, coeff4, coeff9, coeff8, coeff4, coeff9, coeff8, 0, 0, coeffA, 0, 0, coeffC, 10240S, _
                1111, 10850S, coeff4, coeff9, coeff8, coeff4, coeff9, coeff8, 0, 0, coeffA, 0, 0, coeffC, 10240S, _
                1112, 11400S, coeff4, 0, 0, coeff4, 0, 0, coeff4, 0, 0, 0, 0, 0, 1S, _
                1112, 11368S, coeff4, 0, 0, coeff4, 0, 0, coeff4, 0, 0, 0, 0, 0, 1S, _
                1113, 11857S, 0, 300, 300, 0, 130, 599, 0, 300, 300, 0, 0, 0, 1S, _
                1113, 11825S, 0, 300, 300, 0, 130, 599, 0, 300, 300, 0, 0, 0, 1S, _
                1113, 11922S, 0, coeff4, coeff4, 0, 90, coeffD, 0, coeff4, coeff4, 0, 0, 0, 1S, _
                1113, 11891S, 0, coeff4, coeff4, 0, 90, coeffD, 0, coeff4, coeff4, 0, 0, 0, 1S, _
                1114, 12556S, 0, 300, 300, 0, box, coeffE, 0, coeff4, coeff4, 0, 0, 0, 1S, _
                1114, 12522S, 0, 300, 300, 0, box, coeffE, 0, coeff4, coeff4, 0, 0, 0, 1S, _
                1114, 12489S, 0, 300, 300, 0, box, coeffE, 0, coeff4, coeff4, 0, 0, 0, 1S, _
                1114, 12459S, 0, 300, 300, 0, box, coeffE, 0, coeff4, coeff4, 0, 0, 0, 1S, _
                1114, 12682S, 0, coeff4, coeff4, 0, box, coeffE, 0, 300, 300, 0, 0, 0, 1S, _
                1114, 12651S, 0, coeff4, coeff4, 0, box, coeffE, 0, 300, 300, 0, 0, 0, 1S, _
                1114, 12620S, 0, coeff4, coeff4, 0, box, coeffE, 0, 300, 300, 0, 0, 0, 1S, _
                1114, 12585S, 0, coeff4, coeff4, 0, box, coeffE, 0, 300, 300, 0, 0, 0, 1S}
        ' The 15 passed here matches the record width above. Adding a column means changing every
        ' record and this number together.
        Modif(KVar, 1, 15)
        ' Only rating 5000 (including KTC 6300 after conversion) adjusts these records. The codes
        ' passed are the base codes listed in KT__Refs_ (10816, 10784, 10880, 10848), not the
        ' exact record codes, with 1100 at 3 and 6 and with 2048 at 13.
        If rating = 5000 Then
            'in2500 uncomplete coded
            Modif(10816S, 1100, 3)
            Modif(10816S, 1100, 6)
            Modif(10784S, 1100, 3)
            Modif(10784S, 1100, 6)
            Modif(10880S, 2048S, 13)
            Modif(10848S, 2048S, 13)
            Modif(11264S, -1S)
        End If
    End Sub

    Public Sub KTC_DirChgs_()
        ' Uses the same conversion as KTC_Alims_: KTC 4000 becomes 3200, so the KTA coefficients
        ' apply.
        If VarType(KVar) = VariantType.Short Then KVar = KTC2KTA(KVar, True)
        KTA_DirChgs_()
    End Sub

    Public Sub KTA_Tapoffs_()
        ' Variable-length groups. Each group starts with a header of five numbers (group, Short
        ' code, a number, 0, 2048), followed by any count of five-value entries (reference, block
        ' name, a number, a text, a number). No count is stored, so a group's end can only be
        ' found at the next value that is a number rather than a string. "(G)" suffixes are later
        ' turned into "_g" by KT__FinishRef_.
        KVar = {1311, 15980S, 55, 0, 2048S, _
                "KSB50SF4", "KSB_2_50sf4", 50, "14x51", 0, _
                "KSB100SF4", "KSB_3_100sf4", 100, "22x58", 0, _
                "KSB100SE4", "KSB_3_100sf4", 100, "00", 0, _
                "KSB160SE4", "KSB_4_160se4", 160, "00", 0, _
                "KSB160SF4", "KSB_4_160se4", 160, "0", 0, _
                "KSB250SE4", "KSB_5_250se4", 250, "1", 0, _
                "KSB400SE4", "KSB_6_400se4", 400, "2", 0, _
                1311, 15978S, 55, 0, 2048S, _
                "KSB50SF5", "KSB_2_50sf4", 50, "14x51", 0, _
                "KSB100SF5", "KSB_3_100sf4", 100, "22x58", 0, _
                "KSB100SE5", "KSB_3_100sf4", 100, "00", 0, _
                "KSB160SE5", "KSB_4_160se4", 160, "00", 0, _
                "KSB160SF5", "KSB_4_160se4", 160, "0", 0, _
                "KSB250SE5", "KSB_5_250se4", 250, "1", 0, _
                "KSB400SE5", "KSB_6_400se4", 400, "2", 0, _
                1311, 16012S, 55, 0, 2048S, _
                "KSB25SD4", "KSB_2_50sf4", 25, "Diazed E27", 0, _
                "KSB50SN4", "KSB_2_50sf4", 50, "D02/Neozed E18", 0, _
                "KSB63SD4", "KSB_3_100sf4", 63, "Diazed E33", 0, _
                "KSB100SE4", "KSB_3_100sf4", 100, "00", 0, _
                "KSB160SE4", "KSB_4_160se4", 160, "00", 0, _
                "KSB250SE4", "KSB_5_250se4", 250, "1", 0, _
                "KSB400SE4", "KSB_6_400se4", 400, "2", 0, _
                1311, 16010S, 55, 0, 2048S, _
                "KSB25SD5", "KSB_2_50sf4", 25, "Diazed E27", 0, _
                "KSB50SN5", "KSB_2_50sf4", 50, "Neozed E18", 0, _
                "KSB63SD5", "KSB_3_100sf4", 63, "Diazed E33", 0, _
                "KSB100SE5", "KSB_3_100sf4", 100, "00", 0, _
                "KSB160SE5", "KSB_4_160se4", 160, "00", 0, _
                "KSB250SE5", "KSB_5_250se4", 250, "1", 0, _
                "KSB400SE5", "KSB_6_400se4", 400, "2", 0, _
                1311, 16044S, 55, 0, 2048S, _
                "KSB32SG4", "KSB_2_50sf4", 32, "BS88A1", 0, _
                "KSB80SG4", "KSB_3_100sf4", 80, "BS88A1/A3", 0, _
                "KSB160SG4", "KSB_7_160sg4", 160, "BS88BA/B2", 0, _
                1340, 17452S, 55, 0, 2048S, _
                "KTB0630SD4", "KT_20_630sd4", 0, "630 A", 0, _
                "KTB0630SE4L(G)", "KT_20_630se4L", 0, "630 A", 0, _
                "KTB0630SE4R(G)", "KT_20_630se4R", 0, "630 A", 0, _
                1340, 17450S, 55, 0, 2048S, _
                "KTB0630SD5", "KT_20_630sd4", 0, "630 A", 0, _
                "KTB0630SE5L(G)", "KT_20_630se4L", 0, "630 A", 0, _
                "KTB0630SE5R(G)", "KT_20_630se4R", 0, "630 A", 0, _
                1340, 17484S, 31, 0, 2048S, _
                "KTB0630HF4", "KT_18_630hf4", 0, "630 A", 0, _
                "KTB1000HF4", "KT_19_1000hf4", 0, "1000 A", 0, _
                1340, 17482S, 31, 0, 2048S, _
                "KTB0630HF5", "KT_18_630hf4", 0, "630 A", 0, _
                "KTB1000HF5", "KT_19_1000hf4", 0, "1000 A", 0, _
                1340, 17483S, 31, 0, 2048S, _
                "KTB0630HF3", "KT_18_630hf4", 0, "630 A", 0, _
                "KTB1000HF3", "KT_19_1000hf4", 0, "1000 A", 0, _
                1312, 16396S, 55, 0, 2048S, _
                "KSB63SM48", "KSB_9_63sm48", 63, "", 8, _
                "KSB100SM412", "KSB_10_100sm412", 100, "", 12, _
                "KSB160SM413", "KSB_11_160sm413", 160, "", 13, _
                "KSB160SM424", "KSB_11_160sm413", 160, "", 24, _
                1312, 16394S, 55, 0, 2048S, _
                "KSB63SM58", "KSB_9_63sm48", 63, "", 8, _
                "KSB100SM512", "KSB_10_100sm412", 100, "", 12, _
                "KSB160SM513", "KSB_11_160sm413", 160, "", 13, _
                "KSB160SM524", "KSB_11_160sm413", 160, "", 24, _
                1313, 16940S, 55, 0, 2048S, _
                "KSB160DC4", "KSB_11_160dc4", 160, "NS/NSX 100/160 N, H, L", 0, _
                "KSB250DC4", "KSB_12_250dc4", 250, "NS/NSX 250 N, H, L", 0, _
                "KSB400DC4", "KSB_13_400dc4", 400, "NS/NSX 400 N, H, L", 0, _
                "KTB0630DC4", "KT_20_630dc4", 630, "NS/NSX 630 N, H, L", 0, _
                1313, 16938S, 55, 0, 2048S, _
                "KSB160DC5", "KSB_11_160dc4", 160, "NS/NSX 100/160 N, H, L", 0, _
                "KSB250DC5", "KSB_12_250dc4", 250, "NS/NSX 250 N, H, L", 0, _
                "KSB400DC5", "KSB_13_400dc4", 400, "NS/NSX 400 N, H, L", 0, _
                "KTB0630DC5", "KT_20_630dc4", 630, "NS/NSX 630 N, H, L", 0, _
                1313, 16972S, 54, 0, 2048S, _
                "KTB0630CB4", "KT_15_630cb4", 0, "400...630 A", 0, _
                "KTB1000CB4", "KT_16_1000cb4", 0, "800...1000 A", 0, _
                "KTB1250CB4", "KT_17_1250cb4", 0, "1250 A", 0, _
                1313, 16970S, 54, 0, 2048S, _
                "KTB0630CB5", "KT_15_630cb4", 0, "400...630 A", 0, _
                "KTB1000CB5", "KT_16_1000cb4", 0, "800...1000 A", 0, _
                "KTB1250CB5", "KT_17_1250cb4", 0, "1250 A", 0, _
                1313, 16971S, 54, 0, 2048S, _
                "KTB0630CB3", "KT_15_630cb4", 0, "400...630 A", 0, _
                "KTB1000CB3", "KT_16_1000cb4", 0, "800...1000 A", 0, _
                "KTB1250CB3", "KT_17_1250cb4", 0, "1250 A", 0, _
                1319, 19468S, 55, 0, 2048S, _
                "KSB250DC4TRE", "KSB_12_250dc4", 250, "", 0, _
                "KSB400DC4TRE", "KSB_13_400dc4", 400, "", 0, _
                1319, 19466S, 55, 0, 2048S, _
                "KSB250DC5TRE", "KSB_12_250dc4", 250, "", 0, _
                "KSB400DC5TRE", "KSB_13_400dc4", 400, "", 0, _
                1345, 20012S, 31, 0, 2048S, _
                "KH025SD541", "KH_t25sd5", 250, "NS/NSX 250 N, H, L", 0, _
                "KH063SD541", "KH_t63sd5", 630, "NS/NSX 630 N, H, L", 0, _
                1345, 20010S, 31, 0, 2048S, _
                "KH025SD551", "KH_t25sd5", 250, "NS/NSX 250 N, H, L", 0, _
                "KH063SD551", "KH_t63sd5", 630, "NS/NSX 630 N, H, L", 0, _
                1345, 20172S, 31, 0, 2048S, _
                "KH025SD542", "KH_t25sd5", 250, "NS/NSX 250 N, H, L", 0, _
                "KH063SD542", "KH_t63sd5", 630, "NS/NSX 630 N, H, L", 0, _
                1345, 20170S, 31, 0, 2048S, _
                "KH025SD552", "KH_t25sd5", 250, "NS/NSX 250 N, H, L", 0, _
                "KH063SD552", "KH_t63sd5", 630, "NS/NSX 630 N, H, L", 0, _
                1345, 20204S, 55, 0, 2048S, _
                "KHB0630SE4L(G)", "KT_20_630se4L", 0, "630 A", 0, _
                "KHB0630SE4R(G)", "KT_20_630se4R", 0, "630 A", 0, _
                1345, 20202S, 55, 0, 2048S, _
                "KHB0630SE5L(G)", "KT_20_630se4L", 0, "630 A", 0, _
                "KHB0630SE5R(G)", "KT_20_630se4R", 0, "630 A", 0, _
                1345, 20044S, 31, 0, 2048S, _
                "KH025SD14", "KH_t40sd1", 250, "1", 95, _
                "KH063SD14", "KH_t63sd1", 630, "3", 2185, _
                1345, 20042S, 31, 0, 2048S, _
                "KH025SD15", "KH_t40sd1", 250, "1", 95, _
                "KH063SD15", "KH_t63sd1", 630, "3", 2185, _
                1345, 20076S, 43, 0, 2048S, _
                "KH025SE341", "KH_t25se3", 250, "1", 0, _
                "KH040SE341", "KH_t40se3", 400, "2", 0, _
                "KH063SE341", "KH_t63se3", 630, "2", 0, _
                1345, 20074S, 43, 0, 2048S, _
                "KH025SE351", "KH_t25se3", 250, "1", 0, _
                "KH040SE351", "KH_t40se3", 400, "2", 0, _
                "KH063SE351", "KH_t63se3", 630, "2", 0, _
                1345, 20106S, 31, 0, 2048S, _
                "KH010SD85", "KH_t10sd8", 100, "", 0, _
                "KH025SD85", "KH_t25sd8", 250, "", 0, _
                "KH040SD85", "KH_t63sd8", 400, "", 0, _
                "KH063SD85", "KH_t63sd8", 630, "", 0, _
                1345, 20138S, 43, 0, 2048S, _
                "KH040SD9502(G)", "KH_t40sd9", 400, "2", 0, _
                "KH063SD9502(G)", "KH_t63sd9", 630, "2", 0}
    End Sub

    Public Sub KTC_Tapoffs_()
        ' KTC shares the KTA tap-off list unchanged.
        KTA_Tapoffs_()
    End Sub

    Public Sub KTA_Accs_()
        ' Ten values per record: a Short code, three numbers, a reference pattern, a block name,
        ' two numbers, a signed number and a final number. In the rows that give a range, the two
        ' numbers bracket KTA ratings (for example 1600 to 2500). Patterns with "???" are
        ' completed by KT__FinishRef_.
        KVar = {20993S, 1411, 0, 0, "KT???YA3", "KT_jointplus", 0, 0, 3S, 1024S, _
                20993S, 1411, 0, 0, "KT???YA4_g", "KT_jointplus", 0, 0, -3S, 1024S, _
                21505S, 1413, 0, 0, "KTB0230BC01", "KT_cbl1250", 0, 1250, 0, 0, _
                21505S, 1413, 0, 0, "KTB0350BC01", "KT_cbl2500", 1600, 2500, 0, 0, _
                21505S, 1413, 0, 0, "KTB0510BC01", "KT_cbl4000", 3200, 4000, 0, 0, _
                23553S, 0, 0, 0, "KTB0164ZA51", "KT_fixV1600", 0, 1600, 0, 0, _
                23553S, 0, 0, 0, "KTB0204ZA51", "KT_fixV2000", 2000, 2000, 0, 0, _
                23553S, 0, 0, 0, "KTB0244ZA51", "KT_fixV2500", 2500, 2500, 0, 0, _
                23553S, 0, 0, 0, "KTB0324ZA51", "KT_fixV3200", 3200, 3200, 0, 0, _
                23553S, 0, 0, 0, "KTB0404ZA51", "KT_fixV4000", 4000, 4000, 0, 0, _
                23553S, 0, 0, 0, "KTB0244ZA51", "KT_fixV2500", 5000, 5000, 0, 0, _
                22017S, 1415, 1415, 1416, "KTB0350HT01", "KT_ht2500kh", 1000, 1600, 0, 0, _
                22018S, 1415, 1415, 1417, "KTB0350HT02", "KT_ht2500kh", 2500, 2500, 0, 0, _
                22020S, 1415, 1415, 1419, "KTB0510HT02", "KT_ht4000kh", 4000, 4000, 0, 0, _
                22019S, 1415, 1415, 1418, "KTB0510HT01", "KT_ht4000kh", 3200, 4000, 0, 0, _
                23554S, 1415, 0, 1416, "KTB0350HT01", "KT_ht2500", 1000, 1600, 0, 0, _
                23555S, 1415, 0, 1417, "KTB0350HT02", "KT_ht2500", 2500, 2500, 0, 0, _
                23556S, 1415, 0, 1418, "KTB0510HT01", "KT_ht4000", 3200, 4000, 0, 0, _
                23557S, 1415, 0, 1419, "KTB0510HT02", "KT_ht4000", 4000, 4000, 0, 0, _
                22529S, 1446, 0, 0, "KTB??CF6", "KT_cf6", 800, 5000, 0, 1024S, _
                23041S, 1454, 0, 0, "KTA5000GS1", "KT_fixGS", 5000, 5000, 0, 0}
    End Sub

    Public Sub KTC_Accs_()
        ' Same ten-value layout as the KTA list. The bracketing pairs move up to KTC ratings as in
        ' KTC2KTA, so 1600 to 2500 becomes 2000 to 3200. Extra rows cover 6300 and the HT03, CF7
        ' and CF9 references.
        KVar = {20993S, 1411, 0, 0, "KT???YA3", "KT_jointplus", 0, 0, 3S, 1024S, _
                20993S, 1411, 0, 0, "KT???YA4_g", "KT_jointplus", 0, 0, -3S, 1024S, _
                21505S, 1413, 0, 0, "KTB0230BC01", "KT_cbl1250", 0, 1600, 0, 0, _
                21505S, 1413, 0, 0, "KTB0350BC01", "KT_cbl2500", 2000, 3200, 0, 0, _
                21505S, 1413, 0, 0, "KTB0510BC01", "KT_cbl4000", 4000, 5000, 0, 0, _
                23553S, 0, 0, 0, "KTB0164ZA51", "KT_fixV1600", 0, 2000, 0, 0, _
                23553S, 0, 0, 0, "KTB0204ZA51", "KT_fixV2000", 2500, 2500, 0, 0, _
                23553S, 0, 0, 0, "KTB0244ZA51", "KT_fixV2500", 3200, 3200, 0, 0, _
                23553S, 0, 0, 0, "KTB0324ZA51", "KT_fixV3200", 4000, 4000, 0, 0, _
                23553S, 0, 0, 0, "KTB0404ZA51", "KT_fixV4000", 5000, 5000, 0, 0, _
                23553S, 0, 0, 0, "KTB0244ZA51", "KT_fixV2500", 6300, 6300, 0, 0, _
                22017S, 1415, 1415, 1416, "KTB0350HT01", "KT_ht2500kh", 1600, 1600, 0, 0, _
                22018S, 1415, 1415, 1417, "KTB0350HT02", "KT_ht2500kh", 3200, 3200, 0, 0, _
                22020S, 1415, 1415, 1419, "KTB0510HT02", "KT_ht4000kh", 5000, 5000, 0, 0, _
                22019S, 1415, 1415, 1418, "KTB0510HT01", "KT_ht4000kh", 4000, 4000, 0, 0, _
                22021S, 1415, 1415, 1420, "KTB0510HT03", "KT_ht4000kh", 5000, 5000, 0, 0, _
                23554S, 1415, 0, 1416, "KTB0350HT01", "KT_ht2500", 1600, 1600, 0, 0, _
                23555S, 1415, 0, 1417, "KTB0350HT02", "KT_ht2500", 3200, 3200, 0, 0, _
                23556S, 1415, 0, 1418, "KTB0510HT01", "KT_ht4000", 4000, 4000, 0, 0, _
                23557S, 1415, 0, 1419, "KTB0510HT02", "KT_ht4000", 5000, 5000, 0, 0, _
                23558S, 1415, 0, 1420, "KTB0510HT03", "KT_ht4000", 5000, 5000, 0, 0, _
                22529S, 1446, 0, 0, "KTB??CF6", "KT_cf6", 800, 1600, 0, 1024S, _
                22529S, 1446, 0, 0, "KTB??CF7", "KT_cf7", 2000, 3200, 0, 1024S, _
                22529S, 1446, 0, 0, "KTB??CF9", "KT_cf9", 4000, 5000, 0, 1024S, _
                22529S, 1446, 0, 0, "KTB??CF7", "KT_cf7", 6300, 6300, 0, 1024S, _
                23041S, 1454, 0, 0, "KTC6300GS1", "KT_fixGS", 6300, 6300, 0, 0}
    End Sub

    Public Sub KT__Refs_()
        ' Triples of Short code, 0 and reference pattern, resolved by KT__FinishRef_. A "?" at
        ' position 3 takes the series letter, and "??" or "?!" at 4-5 becomes four digits. A "?"
        ' at 8 takes the polarity, "ll" or "0x" at 9-10 becomes a length or tube code, and a
        ' trailing "?" of the ES pattern becomes a direction digit. "_g" and "_inv" are flags.
        KVar = {5632S, 0, "KT???ET?ll_g", _
                6176S, 0, "KT???ED?ll_g", _
                6304S, 0, "KT???ED?ll_g", _
                8704S, 0, "KT???EH?ll_g", _
                6208S, 0, "KT???EB?ll", _
                6752S, 0, "KT???ED?ll_g", _
                6848S, 0, "KT???ED?ll_g", _
                7200S, 0, "KT???DB?10_g", _
                7232S, 0, "KT???AJ?10", _
                7264S, 0, "KT???TN?10_g", _
                7296S, 0, "KT???TP?10_g", _
                7552S, 0, "KT???HC?10", _
                7328S, 0, "KT???SL?1", _
                7360S, 0, "KT???PL?1", _
                7393, 0, "KT???RL?1_g", _
                7394, 0, "KT???RL?2_g", _
                7424S, 0, "KT???GK?10_g", _
                10816S, 0, "KT???LP?ll2_g", _
                10784S, 0, "KT???LP?ll1_g", _
                10848S, 0, "KT???LC?ll_g", _
                10880S, 0, "KT???LC?ll_inv_g", _
                11360S, 0, "KT???TC?_g", _
                11392S, 0, "KT???TC?_g", _
                11840S, 0, "KT???ZP?_g", _
                11808S, 0, "KT???ZP?_inv_g", _
                11904S, 0, "KT???ZC?1_g", _
                11872S, 0, "KT???ZC?2_g", _
                12544S, 0, "KT???CP?4_g", _
                12512S, 0, "KT???CP?2_g", _
                12480S, 0, "KT???CP?1_g", _
                12448S, 0, "KT???CP?3_g", _
                12672S, 0, "KT???CP?2_inv_g", _
                12640S, 0, "KT???CP?3_inv_g", _
                12608S, 0, "KT???CP?4_inv_g", _
                12576S, 0, "KT???CP?1_inv_g", _
                544S, 0, "KT???ER?0x_g", _
                576S, 0, "KT???ER?7", _
                1153S, 0, "KT???ER?4", _
                1154S, 0, "KT???ER?4_inv", _
                1121S, 0, "KT???ER?3", _
                1122S, 0, "KT???ER?3_inv", _
                1217S, 0, "KT???ER?5", _
                1218S, 0, "KT???ER?6_inv", _
                1185S, 0, "KT???ER?6", _
                1186S, 0, "KT???ER?5_inv", _
                1281S, 0, "KT0?!ER?9", _
                1282S, 0, "KT0?!ER?9_inv", _
                1249S, 0, "KT0?!ER?8", _
                1250S, 0, "KT0?!ER?8_inv", _
                1345S, 0, "KT0?!ER?10", _
                1346S, 0, "KT0?!ER?11_inv", _
                1313S, 0, "KT0?!ER?3D11_a", _
                1314S, 0, "KT0?!ER?10_inv", _
                1632S, 0, "KT???EL?1", _
                1664S, 0, "KT???EL?2", _
                1696S, 0, "KT???EL?3", _
                1728S, 0, "KT???EL?4", _
                1760S, 0, "KT???EL?5", _
                2144S, 0, "KT???QL?1_g", _
                2176S, 0, "KT???QL?2_g", _
                2208S, 0, "KT???QL?3_g", _
                2240S, 0, "KT???QL?4_g", _
                4256S, 0, "KTB?!HT?3_g", _
                4288S, 0, "KTB?!HT?4_g", _
                4320S, 0, "KTB?!HT?5_g", _
                4352S, 0, "KTB?!HT?6_g", _
                5120S, 0, "KT???ES??_g", _
                3584S, 0, "KTB??FA"}
    End Sub

    ''' <summary>
    ''' Turns the reference pattern in KVar into a finished reference, using the parameter list in
    ''' KVar2 (params(0) is the element code) and the series, rating and polarity in CurrentRun.
    ''' Placeholders are filled in a fixed order, because later steps test fixed positions that
    ''' earlier replacements move. The results go back in KVar and KVar2.
    ''' </summary>
    Public Sub KT__FinishRef_()
        Dim ref, fill As String
        Dim propVal, params, found As Object
        Dim rating, polarity, length, ref5 As Short
        Dim ampleo, pair As Boolean
        ' Both inputs are copied to locals first. TxtRating calls Execute and then reads KVar as a
        ' profile table, so KVar cannot hold the reference while the work is in progress.
        ref = KVar
        params = KVar2
        KVar = ""

        rating = CurrentRun(2)
        polarity = CurrentRun(3)
        ' ampleo is True only when the property exists and equals 0.
        If GetProp(CurrentRun(0), "KT_ED_STEP", propVal) Then
            ampleo = (propVal = 0)
        End If

        ' A "(G)" suffix, as in "KTB0630SE4L(G)", is rewritten to "_g" so both spellings take the
        ' pair path below.
        If Right(ref, 3) = "(G)" Then
            ref = Replace(ref, "(G)", "_g")
        End If
        ' pair records the suffix, and the two characters are cut off so later position tests
        ' never see them. pair is read again only when deciding whether to append "G", and some
        ' branches clear it.
        pair = (Right(ref, 2) = "_g")
        If pair Then
            ref = Left(ref, Len(ref) - 2)
        End If
        ' Position 3 takes the last character of CurrentRun(1), so "KT???ED?ll" becomes
        ' "KTA??ED?ll" in a KTA run. Patterns written with "KTB" or "KT0" keep their letter.
        If Mid(ref, 3, 1) = "?" Then
            ref = Left(ref, 2) & Right(CurrentRun(1), 1) & Mid(ref, 4)
        End If

        'common filter, in 2500 in all series
        If polarity = 8S And Mid(ref, 6, 2) <> "EH" And (ampleo Or Mid(ref, 6, 2) <> "ED") Then polarity = 6S
        'in all series cdt ARN003 only up to 1250A
        If (polarity = 5S Or polarity = 7S) And Mid(ref, 6, 3) = "YA4" Then ref = Left(ref, 7) & Format(polarity, "0") & Mid(ref, 9)
        ' Element codes whose series bits (mask &H7E00) equal 4096 use a two-state digit instead
        ' of the polarity: 1 for polarity 7 and 0 for anything else. Only the local copy changes;
        ' CurrentRun(3) is untouched.
        If (params(0) And &H7E00S) = 4096S Then
            If polarity = 7S Then
                polarity = 1S
            Else
                polarity = 0S
            End If
        End If
        ' Any "?" left at position 8 takes the polarity digit as adjusted above. For example,
        ' "KTA??ED?ll" at polarity 6 becomes "KTA??ED6ll".
        If Mid(ref, 8, 1) = "?" Then ref = Left(ref, 7) & Format(polarity, "0") & Mid(ref, 9)

        'param 200 8 bits depends of series ratings =>last filter type
        If Mid(ref, 9, 2) = "ll" And FindParam(200S, params, propVal, found) Then
            'standards
            length = propVal
            ' The "ll" slot is filled only when parameter 200, read as the length, exists;
            ' otherwise "ll" stays in the reference. With parameter 201 a letter fill is chosen,
            ' parameter 208 then picks B, D or E, and parameter 6 overrides both with "C".
            If FindParam(201S, params, propVal, found) Then 'KT with A
                If FindParam(208S, params, propVal, found) Then 'AJ
                    fill = "B"
                    If propVal = 2 Then fill = "D" 'CX only
                    If propVal = 3 Then fill = "E" 'rated plug
                Else
                    fill = "A"
                End If
                If FindParam(6S, params, propVal, found) Then  'length > 1000? sheet with long system
                    fill = "C"
                End If
            Else
                ' Without parameter 201, the fill depends on parameter 208 and the length. A
                ' length of exactly 2000 always takes the plain two-digit route, even when 208
                ' exists.
                If FindParam(208S, params, propVal, found) And (length <> 2000S) Then
                    'in A with ending with option AJ
                    If Mid(ref, 6, 2) = "ED" Then
                        'in all series F alwaysrated filter
                        If ampleo Then
                            ' The tests run from the largest threshold down, so the last true one
                            ' wins: 3200 gives "4A", 2800 gives "3A" and 3800 gives "4B". Above
                            ' 4000 fill stays empty and only "SP" is written.
                            If length <= 4000S Then fill = "4B"
                            If length <= 3500S Then fill = "4A"
                            If length <= 3000S Then fill = "3A"
                            fill = fill & "SP"
                        Else
                            ' Without the flag, ED lengths up to 3000 give "30" and anything
                            ' longer gives "35".
                            If length <= 3000S Then fill = "30" Else fill = "35"
                        End If
                    Else
                        'in A only ratings are available versus current
                        If length <= 4000S Then fill = "4F"
                        ' The same largest-first ladder applies: 1800 ends at "2B", 2600 at "3D"
                        ' and 4000 at "4F". Lengths above 4000 leave fill empty.
                        If length <= 3500S Then fill = "3E"
                        If length <= 3000S Then fill = "3D"
                        If length <= 2500S Then fill = "2C"
                        If length <= 2000S Then fill = "2B"
                        If length <= 1500S Then fill = "1A"
                    End If
                Else
                    ' Length in hundreds as two digits: 2500 gives "25" and 800 gives "08". Left
                    ' keeps only two characters, so 10000 would give "10".
                    fill = Left(Format(length \ 100, "00"), 2)
                    ' A 4000 EH element whose code bits under mask 480 equal 160 gets "44" instead
                    ' of "40".
                    If length = 4000S And Mid(ref, 6, 2) = "EH" And (params(0) And 480S) = 160S Then
                        fill = "44"
                    End If
                End If

                ' ED references get a third digit from the code bits (mask 480) and the length.
                ' When the flag is set, or the fill is not 20, 30, 35 or 40, pair is cleared and
                ' no digit is added. This block is skipped when parameter 201 exists.
                If Mid(ref, 6, 2) = "ED" Then
                    If ampleo Or (fill <> "20" And fill <> "40" And fill <> "30" And fill <> "35") Then
                        pair = False
                    ElseIf length = 4000S And (params(0) And 480S) = 160S Then
                        ' Examples: length 4000 without parameter 208 and with bits 160 gives
                        ' "404". Length 3000 gives "301" with bits 192 and "302" otherwise. Length
                        ' 2000 without bits 192 gives "203".
                        fill = fill & "4"
                    ElseIf (length = 2000S Or (length >= 2500S And length <= 3500S)) And (params(0) And 480S) = 192S Then
                        fill = fill & "1"
                    ElseIf fill = "30" Then
                        fill = fill & "2"
                    Else
                        fill = fill & "3"
                    End If
                    ' Polarity 8 survives in an ED reference only with the fills 403, 404 and 201;
                    ' every other ED8 becomes ED6. Replace acts on every "ED8" in the string.
                    If Mid(ref, 8, 1) = "8" And fill <> "403" And fill <> "404" And fill <> "201" Then
                        ref = ref.Replace("ED8", "ED6")
                    End If
                End If
            End If
            ' fill replaces "ll" at 9-10 and may be two to five characters long, so everything
            ' after it shifts.
            ref = Left(ref, 8) & fill & Mid(ref, 11)
        End If

        'tubes
        If Mid(ref, 9, 2) = "0x" Then
            ' Tube references ("0x" at 9-10) become "2" when parameter 208 exists, which also
            ' clears pair, and "1" otherwise. The two placeholder characters are replaced by one,
            ' so the string shortens by one.
            If FindParam(208S, params, propVal, found) Then
                fill = "2"
                pair = False
            Else
                fill = "1"
            End If
            ref = Left(ref, 8) & fill & Mid(ref, 11)
        End If
        ' ref5 selects what TxtRating writes into positions 4-5: 0 for the rating, 1 for the
        ' profile value, 2 for a profile class. -1 leaves those positions as they are.
        ref5 = -1S
        If Mid(ref, 4, 2) = "??" Then
            ' Position 3 was already filled, so only patterns written with a literal "KTB", such
            ' as "KTB??FA" or "KTB??CF6", reach 1 here.
            If Left(ref, 3) = "KTB" Then ref5 = 1S Else ref5 = 0S
        End If
        If Mid(ref, 4, 2) = "?!" Then ref5 = 2S
        ' Two placeholder characters are replaced by four digits, so everything after position 5
        ' moves two places right; KT__Supports_ relies on this when it reads the series at 8-9.
        ' For example, KTA at 2500 turns "KTA??ED6302" into "KTA2500ED6302".
        If ref5 >= 0S Then ref = Left(ref, 3) & TxtRating(ref5) & Mid(ref, 6)
        If Right(ref, 4) = "_inv" Then
            ref = Left(ref, Len(ref) - 4)
            ' The "_inv" suffix is stripped, and parameter 212 in params is set to 1 instead.
            UpdateParam(212S, params, 1, 0)
        End If
        ' Series 5120 only. The rename that follows swaps a KTA 2500 prefix for KTC 3200 before
        ' the direction digit is added.
        If (params(0) And &H7E00S) = 5120S Then
            'Ampleo
            If Left(ref, 7) = "KTA2500" Then
                'metallic system: there isn't ED6 article codes for 2500 !
                ref = "KTC3200" & Mid(ref, 8)
            End If
            ' Direction bits (mask &H1F) of 4 or 6 give "2", and any other value gives "1". Worked
            ' example: KTA 2500, polarity 6, direction 4. "KT???ES??_g" becomes "KTA??ES6?", then
            ' "KTA2500ES6?", then "KTC3200ES6?", and finally "KTC3200ES62".
            If Mid(ref, 11, 1) = "?" Then
                'arm reading on record side
                ref5 = params(0) And &H1FS
                If ref5 = 4S Or ref5 = 6S Then fill = "2" Else fill = "1"
                ref = Left(ref, 10) & fill & Mid(ref, 12)
            End If
        End If
        ' "G" is added only when CurrentRun(4) is 5 and pair survived the steps above.
        If CurrentRun(4) = 5S And pair Then ref = ref & "G"
        KVar = ref
        ' params may have been changed by UpdateParam for "_inv" references, and it is handed back
        ' through KVar2.
        KVar2 = params
    End Sub

    ''' <summary>
    ''' Reads the dimension text and the parameters, searches the text for "W=", and hands the text
    ''' back in KVar as received. KVar2 is not modified.
    ''' </summary>
    Public Sub KT__FinishDim_()
        Dim Dim1 As String
        Dim params As Object
        Dim p As Short

        'main pattern
        Dim1 = KVar
        params = KVar2
        p = InStr(1, Dim1, "W=")
        KVar = Dim1
    End Sub

    ''' <summary>
    ''' Returns four digits for positions 4-5 of a reference. A k below 1 gives the current rating
    ''' itself (2500 gives "2500"). A k of 1 gives the rating's profile value, and a k of 2 groups
    ''' that profile into 230, 350, 510 or 726. k is ByRef but never written.
    ''' </summary>
    Private Function TxtRating(ByRef k As Short) As String
        Dim rating, i, profile As Short
        Dim txt As String

        rating = CurrentRun(2)
        If k < 1 Then
            txt = Format(rating, "0000")
        Else
            ' Execute is followed by reads of KVar as the rating, 140, profile table. profile
            ' starts as the first record's value, so a rating missing from the table falls back to
            ' the smallest profile.
            Execute("_Profiles")
            'defines the max profile for the current rating
            profile = KVar(2)
            For i = UBound(KVar) - 2 To 0 Step -3
                If rating = KVar(i) Then
                    profile = KVar(i + 2)
                    ' 618 is written out as 622.
                    If profile = 618S Then profile = 622S
                    Exit For
                End If
            Next
            ' Example: KTA 1600 has profile 164, which is above 124 but not above 244, so a k of 2
            ' gives "0350". KTA 4000 (404) gives "0510", and KTA 5000 (622 after the remap) gives
            ' "0726".
            If k = 2S Then
                If profile > 244S Then
                    If profile < 618S Then
                        profile = 510S
                    Else
                        profile = 726S
                    End If
                ElseIf profile > 124S Then
                    profile = 350S
                Else
                    profile = 230S
                End If
            End If
            txt = Format(profile, "0000")
        End If
        TxtRating = txt
    End Function

    '***************************************************************************************************************
    '                                           3D Engine
    '***************************************************************************************************************

    Public Sub KT_Begin3D(ByRef retract As Short, ByRef height As Short, ByRef begin As Boolean, ByVal dbl As Integer)
        ' Draws the start of an element at the current UCS origin and then moves the origin along
        ' X by retract. With dbl 0 or 1 it also places a snap: devsnap1 when begin is True,
        ' devsnap2 otherwise. With dbl 2, the lower pass of a doubled rating, no snap is drawn.
        Dim objBR As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim dummy1 As Object

        'line connection support
        If dbl = 0 Or dbl = 1 Then
            ' During the raised pass of a doubled rating the UCS sits 188 up, so this drop puts
            ' the snap back at base height before it is raised again.
            If dbl = 1 Then
                'Drawing Creation Mode : links with straights in the 2nd drawing
                ' This −188 and the +188 below must stay paired, or the rest of the part is drawn
                ' off height.
                UCS("TRANSZ", -188, Nothing, Nothing)
            End If
            If begin Then
                Call Insert("devsnap1", PT000, 50.0F, 180.0F)
            Else
                Call Insert("devsnap2", PT000, 50.0F, 180.0F)
            End If
            If dbl = 1 Then
                'Drawing Creation Mode : links with straights in the 2nd drawing
                UCS("TRANSZ", 188, Nothing, Nothing)
            End If
        End If

        'plug and socket
        objBR = Insert("KT_joint", PT000, 1.0F, 0.0F)
        Call ExplodeStretch(objBR, True, True, "0")

        objBR = Insert("KT_ending", PT000, 1.0F, 0.0F)
        Call ExplodeStretch(objBR, True, False, "0")

        ' retract and height are read from KVar and KVar2(1) after the inserts above. Callers
        ' therefore cannot rely on KVar keeping its earlier content across this call.
        retract = KVar
        height = KVar2(1)
        'profile x=0 must occur at the middle of the plug sockets
        dummy1 = retract
        ' The shift goes through the Object dummy1 and is copied back into retract afterwards. The
        ' same pattern is used wherever a Short is passed to UCS this way.
        UCS("TRANSX", dummy1, Nothing, Nothing)
        retract = dummy1
    End Sub

    ''' <summary>
    ''' Mirror of KT_Begin3D: the ending and joint blocks are inserted turned 180 in reverse order,
    ''' then a devsnap2 snap is placed for dbl 0 or 1. Unlike KT_Begin3D it reads nothing back and
    ''' does not move the UCS.
    ''' </summary>
    Public Sub KT_End3D(ByVal dbl As Integer)
        Dim objBR As Autodesk.AutoCAD.Interop.Common.AcadBlockReference

        objBR = Insert("KT_ending", PT000, 1.0F, 180.0F)
        Call ExplodeStretch(objBR, True, True, "0")

        objBR = Insert("KT_joint", PT000, 1.0F, 180.0F)
        Call ExplodeStretch(objBR, True, True, "0")

        'line connection support
        If dbl = 0 Or dbl = 1 Then
            ' Uses the same 188 down-and-up pairing as KT_Begin3D.
            If dbl = 1 Then
                'Drawing Creation Mode : links with straights in the 2nd drawing
                UCS("TRANSZ", -188, Nothing, Nothing)
            End If
            Call Insert("devsnap2", PT000, 50.0F, 0.0F)
            If dbl = 1 Then
                'Drawing Creation Mode : links with straights in the 2nd drawing
                UCS("TRANSZ", 188, Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a straight element from the parameter list in KVar, with pBar(0) as its code and
    ''' parameter 200 as its length. KTA 5000 and KTC 6300 are drawn as two passes at 2500 or 3200,
    ''' first raised 188 in Z and then 188 lower. CurrentRun(2) is switched for both passes and
    ''' restored after the loop.
    ''' </summary>
    Public Sub KT__Straight3D_()
        Dim rating, series, retract, height, code As Short
        Dim p2 As String
        Dim qty, llBar, j As Short
        Dim pBar, refp3, refp4 As Object
        Dim objBR As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim block As String
        Dim begin, ampleo, sub2, edStep As Boolean
        Dim oldseries, olddouble As Short
        Dim pos(2) As Double
        Dim dummy1 As Object

        'checks for 5000 A
        rating = CurrentRun(2)
        ' olddouble is also the dbl argument of KT_Begin3D and KT_End3D: 0 for a plain element, 1
        ' for the raised pass, 2 for the lower pass.
        If CurrentRun(1) = "KTA" And rating = 5000 Then
            CurrentRun(2) = 2500
            olddouble = 1S
        End If
        If CurrentRun(1) = "KTC" And rating = 6300 Then
            CurrentRun(2) = 3200
            olddouble = 1S
        End If

        'prepare straight drawn in the 2nd drawing
        If olddouble > 0S Then
            UCS("PUSH+TRANSZ", 188, Nothing, Nothing)
            ' The original code is saved because the lower pass may overwrite pBar(0) with 5639;
            ' it is written back at the end.
            oldseries = KVar(0)
        End If

        pBar = KVar
        ' Each pass ends at one of three exits. An olddouble of 0 leaves the Sub after one pass, 1
        ' moves on to the lower pass, and 2 leaves the loop to restore the UCS and CurrentRun(2).
        Do

            'initializations
            code = pBar(0)
            ampleo = False
            begin = False
            ' Codes whose bits under &H7FE0 equal 7264 (series &H1C00, sub-code &H60) are drawn as
            ' two mirrored halves. Parameter 218 above 0 sets begin, which flips the snap that
            ' KT_Begin3D chooses.
            If (code And &H7FE0) = 7264 Then
                'AMPLEO
                ampleo = True
                If FindParam(218S, pBar, refp3, refp4) Then
                    If refp3 > 0 Then begin = True
                End If
            End If

            'Link with elements : x=0 at the middle of couple bars
            KT_Begin3D(retract, height, Not begin, olddouble)

            'Length
            FindParam(200S, pBar, refp3, refp4)
            qty = refp3
            ' The code splits into series (mask &H7E00), sub-code (mask &H1E0) and direction (mask
            ' &H1F), as elsewhere in this module.
            series = code And &H7E00S
            ' Any series other than &H1C00, or sub-code &H180 within it, is drawn as one profile
            ' of qty - 2 * retract. A length of 3000 with a retract of 60 gives 2880.
            If series <> &H1C00S Or (code And &H1E0S) = &H180S Then
                InsertProfile(qty - retract - retract, False, "")
            Else
                'One couple bars only
                pos(0) = qty / 2 - retract : pos(1) = 0 : pos(2) = 0
                ' llBar first serves as the block rotation: 0, or 180 for &HE0 with a direction
                ' other than 2. It is then reloaded from KVar as half the gap around the centre
                ' block.
                llBar = 0S
                p2 = CurrentRun(1)
                Select Case code And &H1E0S
                    ' For &H40, "_AJ" is appended to the series name only while the block is
                    ' inserted; CurrentRun(1) is restored from p2 right after.
                    Case &H40S : block = "KT_aaj" : CurrentRun(1) = CurrentRun(1) + "_AJ" 'end of a
                    Case &H60S : block = "KT_atn"
                    Case &H80S : block = "KT_atp"
                    ' Cases that set KVar to 450 or 145 fix the half-gap directly. The others
                    ' leave whatever KVar holds after the insert, and that value is read as llBar.
                    Case &HA0S : block = "KT_asl2500" : KVar = 450 '3C or 3B
                        If (CurrentRun(2) > 2500) Then block = "KT_asl3200"
                    Case &HC0S : block = "KT_apl1600" : KVar = 450
                    Case &HE0S : block = "KT_arl2500" : KVar = 450 : If (code And &H1FS) <> 2S Then llBar = 180S
                    Case &H100S : block = "KT_agk2500" : KVar = 145
                    Case Else : block = "KT_adb"
                End Select
                objBR = Insert(block, pos, 1.0F, llBar)
                ' Only blocks whose name does not end in "0" are exploded. That covers KT_aaj,
                ' KT_atn, KT_atp and KT_adb, while the 1600, 2500 and 3200 blocks stay whole.
                If Not (objBR Is Nothing) And Right(block, 1) <> "0" Then ExplodeStretch(objBR, True, False, "0")
                CurrentRun(1) = p2
                llBar = KVar
                ' Two profiles of qty / 2 - retract - llBar, plus the 2 * llBar gap and two
                ' retracts, add back up to qty. Length 3000, retract 60 and llBar 450 give 990 +
                ' 900 + 990 + 120.
                InsertProfile(qty / 2 - retract - llBar, begin, "")
                'redresses symmetrially
                UCS("TRANSX", llBar + llBar, Nothing, Nothing)
                If ampleo Then
                    'symmetrical set of 2 couples of bars
                    UCS("TRANSX", qty / 2 - llBar, Nothing, Nothing)
                    ' The far half is drawn facing back: rotate 180, draw a second start piece and
                    ' profile, then rotate back. Both ends of this element are start pieces, which
                    ' is why KT_End3D is skipped for it later.
                    UCS("ROTZ", Nothing, 180, 0)
                    KT_Begin3D(retract, height, Not begin, olddouble)
                    InsertProfile(qty / 2 - retract - llBar, begin, "")
                    UCS("ROTZ", Nothing, 180, 0)
                    'reset
                    UCS("TRANSX", qty / 2 - retract - llBar, Nothing, Nothing)
                Else
                    ' Ordinary centre block: a second profile of the same length follows the 2 *
                    ' llBar shift.
                    InsertProfile(qty / 2 - retract - llBar, begin, "")
                End If
            End If

            'displace to the next third
            dummy1 = retract
            UCS("TRANSX", dummy1, Nothing, Nothing)
            retract = dummy1

            'undercoatings
            refp3 = Nothing
            sub2 = False
            ' Only series &H1800, &H1A00 and &H2200 get plug positions. refp3 holds pairs of
            ' offsets measured back from the current origin, one per side, where 0 means no plug.
            If series = &H1800S Or series = &H1A00S Or series = &H2200S Then 'strippers
                If (code And &H1E0S) = &H40S Then
                    ' Sub-code &H40 at 4000 gets plugs at 3500 and 1500; other lengths get a
                    ' single plug at length - 500.
                    If qty = 4000 Then
                        refp3 = {qty - 500, 0, qty - 2500, 0}
                    Else
                        refp3 = {qty - 500, 0}
                    End If
                Else
                    ' refp3 doubles as GetProp's output here. Every branch below assigns it again,
                    ' so the property value never reaches the plug loop.
                    If GetProp(CurrentRun(0), "KT_ED_STEP", refp3) Then
                        edStep = (refp3 = 0)
                    End If
                    ' Four-metre elements outside &H1A00 get fixed positions 1000, 2000 and 3000
                    ' with edStep or in &H2200. Otherwise they get 3550, 2670 and 1790.
                    If qty = 4000 And Not (series = &H1A00S) Then
                        'supplemental in and out
                        If edStep Or series = &H2200S Then
                            refp3 = {1000, 0, 2000, 0, 3000, 0}
                        Else
                            refp3 = {qty - 450, 0, qty - 1330, 0, qty - 2210, 0}
                        End If
                        ' Sub-code &HA0 adds a fourth plug. &H2200 uses 3600, 2800, 2000 and 1200;
                        ' without edStep the other series use 3550, 2670, 1790 and 910.
                        If (code And &H1E0S) = &HA0S Then 'exception AMPLEO
                            If series = &H2200S Then
                                refp3 = {qty - 400, 0, qty - 1200, 0, qty - 2000, 0, qty - 2800, 0}
                            ElseIf Not edStep Then
                                refp3 = {qty - 450, 0, qty - 1330, 0, qty - 2210, 0, qty - 3090, 0}
                            End If
                        End If
                    Else
                        ' Other lengths, and &H1A00 at 4000, come here. &H2200 at 2000 gets two
                        ' plugs (1600, 800). The rest get plugs at 400, 900 and 1400 back from the
                        ' length, so 3000 gives 2600, 2100 and 1600.
                        If qty = 2000 And series = &H2200S Then
                            refp3 = {qty - 400, 0, qty - 1200, 0}
                        Else
                            refp3 = {qty - 400, 0, qty - 900, 0, qty - 1400, 0}
                        End If
                        ' Without edStep, &H1800 and &H1A00 are overridden. &HC0 at 2000 or
                        ' 2500-3500 gets one plug at length - 450, so 3000 gives 2550. Other
                        ' lengths except 2000 get 450, 950 and 1450 back, cut to two for &H1A00 at
                        ' 2500-3000.
                        If Not edStep And (series = &H1800S Or series = &H1A00S) Then
                            If (code And &H1E0S) = &HC0S And (qty = 2000 Or (qty >= 2500 And qty <= 3500)) Then
                                refp3 = {qty - 450, 0}
                            ElseIf qty <> 2000 Then
                                If series = &H1A00S And qty >= 2500 And qty <= 3000 Then
                                    refp3 = {qty - 450, 0, qty - 950, 0}
                                Else
                                    refp3 = {qty - 450, 0, qty - 950, 0, qty - 1450, 0}
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If Not refp3 Is Nothing Then
                ' Plugs are placed in a frame turned -90 about X, which the POP after the loop
                ' restores.
                UCS("PUSH+ROTX", Nothing, -90, 0)
                If (code And &H1E0S) = 64S Then
                    p2 = "KT_plugb"
                Else
                    p2 = "KT_plug"
                    ' sub2 is set only for KT_plug. It moves the first side's plugsnap by -13 and
                    ' the second side's by +13 in X; KT_plugb and KT_plugKH get snaps at the plug
                    ' position.
                    sub2 = True 'for inserting plug_snaps
                End If
                If series = &H2200S Then
                    p2 = "KT_plugKH" : sub2 = False
                End If
                For j = 0 To UBound(refp3) Step 2
                    ' An offset of 0 skips that side. The first value goes at y = -height / 2
                    ' turned -90, and the second at +height / 2 turned 90, each at the negated
                    ' offset in X.
                    If refp3(j) > 0 Then
                        pos(0) = -refp3(j)
                        pos(1) = -height / 2
                        pos(2) = 0
                        Call Insert(p2, pos, 1.0F, -90.0F)
                        'plugsnaps CX only
                        If sub2 Then pos(0) = pos(0) - 13
                        Call Insert("plugsnap", pos, 30.0F, -90.0F)
                    End If
                    If refp3(j + 1) > 0 Then
                        pos(0) = -refp3(j + 1)
                        pos(1) = height / 2
                        pos(2) = 0
                        Call Insert(p2, pos, 1.0F, 90.0F)
                        'plugsnaps CX only
                        If sub2 Then pos(0) = pos(0) + 13
                        Call Insert("plugsnap", pos, 30.0F, 90.0F)
                    End If
                Next
                UCS("POP", Nothing, Nothing, Nothing)
            End If

            'end of element
            If Not ampleo Then
                ' Mirrored elements already end with the second KT_Begin3D drawn above, so no end
                ' piece is added here.
                KT_End3D(olddouble)
            End If

            ' olddouble 0 means a single pass, and olddouble 2 means both halves are done.
            If olddouble <= 0S Then Exit Sub
            If olddouble <> 1S Then Exit Do
            'end of drawing
            UCS("POP", Nothing, Nothing, Nothing)
            ' Code &H1D80 gets an extra 132-long profile, centred 500 along X and turned about Y,
            ' at the end of the raised pass only.
            If code = &H1D80S Then
                'trunking closing joint in the 2nd drawing
                UCS("PUSH+TRANSX", 500, Nothing, Nothing)
                UCS("ROTY", Nothing, 90, 0)
                UCS("TRANSX", -66, Nothing, Nothing)
                InsertProfile(132, begin, "")
                UCS("POP", Nothing, Nothing, Nothing)
            End If
            ' The raised frame was popped, so -188 places the lower pass 188 below base height.
            ' The +188 after the loop brings the UCS back.
            UCS("TRANSZ", -188, Nothing, Nothing)
            ' olddouble 2 also makes KT_Begin3D and KT_End3D skip their snaps on the lower pass.
            olddouble = 2S
            'for the second height : ampleo 6 88X list start is different
            If series = &H1800S Or series = &H1A00S Then pBar(0) = 5639S

        Loop

        'second  height
        UCS("TRANSZ", 188, Nothing, Nothing)

        ' Restores the rating switched at entry. Only doubled ratings get here, because single
        ' passes leave through Exit Sub.
        CurrentRun(2) = rating
        ' pBar(0) goes back to the code saved before the loop, undoing the 5639 swap.
        pBar(0) = oldseries
    End Sub

    ''' <summary>
    ''' Doubled ratings are handled as in KT__Straight3D_. The length shifts of +188, −376 and +188
    ''' sum to zero, so pBar leaves with its original lengths.
    ''' </summary>
    Public Sub KT__Elbow3D_()
        Dim rating, retract, height As Short
        Dim pBar, path As Object
        Dim series, newdouble As Short
        Dim dummy1 As Object

        pBar = KVar
        ' Series bits of the code (mask &H7E00). Series &H2C00 is drawn as two profiles from the
        ' same starting frame.
        series = pBar(0) And &H7E00S
        'checks for 5000 A
        rating = CurrentRun(2)
        If CurrentRun(1) = "KTA" And rating = 5000 Then
            CurrentRun(2) = 2500
            newdouble = 1S
        End If
        If CurrentRun(1) = "KTC" And rating = 6300 Then
            CurrentRun(2) = 3200
            newdouble = 1S
        End If

        'prepare elbows 2500 used by TapO's  outside 2500ED
        If newdouble > 0S Then
            UCS("PUSH+TRANSZ", 188, Nothing, Nothing)
            ' The raised pass works on lengths shifted by +188. After the -376 below, the lower
            ' pass works on lengths 188 shorter than the originals.
            Call KT_ajust_L123(pBar, 188S)
        End If

        Do
            'starts x=0 at the profile beginning/middle of the plug sockets
            KT_Begin3D(retract, height, True, newdouble)

            'draws first profile for 11000 series
            If series = &H2C00S Then
                ' The UCS is saved before the first segment, so the second segment of an &H2C00
                ' element starts from the same point after the POP.
                UCS("PUSH", Nothing, Nothing, Nothing)
            End If

            ' The last argument 1 picks the first path segment; 2 below picks the second.
            path = GetPathFromParams(pBar, retract, retract, 1S)
            InsertProfile(path, False, "")

            dummy1 = retract
            UCS("TRANSX", dummy1, Nothing, Nothing)
            retract = dummy1
            KT_End3D(newdouble)

            'second profile of the elbow
            If series = &H2C00S Then
                UCS("POP", Nothing, Nothing, Nothing)
                path = GetPathFromParams(pBar, retract, retract, 2S)
                InsertProfile(path, False, "")
                dummy1 = retract
                UCS("TRANSX", dummy1, Nothing, Nothing)
                retract = dummy1
                KT_End3D(newdouble)
            End If

            ' Same three exits as KT__Straight3D_: 0 leaves after one pass, 1 goes on to the lower
            ' pass, and 2 leaves the loop.
            If newdouble <= 0S Then Exit Sub
            If newdouble <> 1S Then Exit Do
            'end of drawing
            UCS("POP", Nothing, Nothing, Nothing)
            UCS("TRANSZ", -188, Nothing, Nothing)
            ' -376 cancels the earlier +188 and applies -188 for the lower pass. The +188 after
            ' the loop returns the lengths to their original values.
            Call KT_ajust_L123(pBar, -376S)
            newdouble = 2S
        Loop

        'height link elbow2
        UCS("TRANSZ", 188, Nothing, Nothing)
        Call KT_ajust_L123(pBar, 188S)

        ' Restores the rating switched at entry; only doubled ratings reach this point.
        CurrentRun(2) = rating
    End Sub
    ''' <summary>
    ''' Shifts lengths 200, 201 and 202 in params by ajust, but only for series &amp;H2A00,
    ''' &amp;H2E00, &amp;H3000 and &amp;H400; other series are left untouched. Missing parameters
    ''' count as 0.
    ''' </summary>
    Private Sub KT_ajust_L123(ByRef params As Object, ByVal ajust As Short)
        Dim series As Short
        Dim coeff As Short
        Dim L1, L2, L3 As Short
        Dim temp1 As Object
        Dim temp2 As Object

        'shift lengths if connexion rule 1-2-1-3
        series = params(0) And &H7E00S
        ' coeff is the sub-code (mask &H1E0), and it picks which lengths move and in which
        ' direction.
        coeff = params(0) And &H1E0S

        If series = &H2A00S Or series = &H2E00S Or series = &H3000S Or series = &H400S Then
            If FindParam(200S, params, temp1, temp2) Then L1 = temp1
            If FindParam(201S, params, temp1, temp2) Then L2 = temp1
            If FindParam(202S, params, temp1, temp2) Then L3 = temp1
            If series = &H400S Then
                'staggered L1 for upward offset (rule 2-2-3)
                If coeff = &HA0S Then
                    ' Worked numbers: series &H400, sub-code &HA0, L1 1000 and L2 500. These
                    ' become 812 and 312 with ajust 188, then 1188 and 688 after -376, and 1000
                    ' and 500 again after the final +188.
                    L1 = L1 - ajust : L2 = L2 - ajust
                End If
                If coeff = &HC0S Then
                    L1 = L1 + ajust : L2 = L2 + ajust
                End If
            ElseIf series = &H2A00S Or series = &H2E00S Then
                'staggered 2 lengths from dir change (rule 2-1-2-2)
                If coeff = &H60S Then
                    ' For &H2A00, L2 moves with L1; for &H2E00, L3 moves the opposite way.
                    L1 = L1 - ajust
                    If series = &H2A00S Then L2 = L2 - ajust Else L3 = L3 + ajust
                End If
                If coeff = &H80S Then
                    L1 = L1 + ajust
                    If series = &H2A00S Then L2 = L2 + ajust Else L3 = L3 - ajust
                End If
            ElseIf series = &H3000S Then
                'staggered 2 rounded lengths from ES (rule 2-1-2-3)
                If coeff = &HA0S Or coeff = &HE0S Then L2 = L2 - ajust : L3 = L3 - ajust
                ' Each pair of sub-codes moves the same two lengths in the same direction. A
                ' sub-code not listed leaves all three unchanged, but they are still written back.
                If coeff = &HC0S Or coeff = &H100S Then L2 = L2 + ajust : L3 = L3 + ajust
                If coeff = &H120S Or coeff = &H140S Then L1 = L1 - ajust : L2 = L2 - ajust
                If coeff = &H160S Or coeff = &H180S Then L1 = L1 + ajust : L2 = L2 + ajust
            End If
            ' L1 and L2 are written back unconditionally, so a missing 200 or 201 is passed as 0
            ' plus any shift. L3 is written only when it is positive.
            UpdateParam(200S, params, L1, 0)
            UpdateParam(201S, params, L2, 0)
            If L3 > 0S Then UpdateParam(202S, params, L3, 0)
        End If
    End Sub

    ''' <summary>
    ''' Draws a feed unit from the parameter list in KVar: optional profiles on each side, bars for
    ''' series 512, 1024 and 1536, and a side block for series 2048, 3584, 4096 and 5120. Doubled
    ''' ratings take two passes as in KT__Straight3D_, with chainbox in the role of olddouble.
    ''' </summary>
    Public Sub KT__Alim3D_()
        Dim params, refp3, refp4, path As Object
        Dim bar() As Short
        Dim clamp(2) As Short
        Dim pos(2) As Double
        Dim box As String
        Dim series, coeff, direction, polarity, oldRating, rating As Short
        Dim retract, height, start1, upstraight, offset, j As Short
        Dim chainbox As Short
        Dim end_sub, rotate As Boolean
        Dim objBR As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim dummy1, dummy3 As Object

        '3D process
        params = KVar
        series = params(0) And &H7E00S
        coeff = params(0) And &H1E0S
        ' direction holds the low five bits. A value of 1 selects the first drawing path below,
        ' and anything else selects the second.
        direction = params(0) And &H1FS
        polarity = CurrentRun(3)
        oldRating = CurrentRun(2)
        If CurrentRun(1) = "KTA" And oldRating = 5000 Then
            CurrentRun(2) = 2500
            chainbox = 1S
        End If
        If CurrentRun(1) = "KTC" And oldRating = 6300 Then
            CurrentRun(2) = 3200
            chainbox = 1S
        End If

        If chainbox > 0S Then
            UCS("PUSH+TRANSZ", 188, Nothing, Nothing)
            Call KT_ajust_L123(params, 188S)
        End If

        Do

            rating = CurrentRun(2)
            Select Case series
                ' Series 512 and 1024 use six-value bar arrays for sub-codes 64, 224, 256, 288 and
                ' 320, and three-value arrays otherwise. clamp(1) is -100 in both cases, which
                ' later enables the bars.
                Case 512, 1024
                    If coeff = 64 Or coeff = 256 Or coeff = 224 Or coeff = 288 Or coeff = 320 Then
                        ReDim bar(5)
                        bar(3) = 100
                        bar(4) = 200
                        bar(5) = 50
                        clamp(1) = -100
                    Else
                        ReDim bar(2)
                        clamp(1) = -100
                    End If
                    clamp(0) = 20
                    bar(0) = 200
                    bar(1) = 6
                    ' KTA ratings are converted to their KTC partners so one Select serves both
                    ' series. KTA 1250 becomes 1600 and gives clamp 230 with bar 120. The halved
                    ' 5000 run (2500) becomes 3200 and gives 350 with 240. An unconvertible rating
                    ' gives 0 and matches no case.
                    If CurrentRun(1) = "KTA" Then rating = KTC2KTA(rating, False)
                    Select Case rating
                        Case 1000
                            clamp(2) = 230 : bar(2) = 70
                        Case 1350
                            clamp(2) = 230 : bar(2) = 100
                        Case 1600
                            clamp(2) = 230 : bar(2) = 120
                        Case 2000
                            clamp(2) = 350 : bar(2) = 160
                        Case 2500
                            clamp(2) = 350 : bar(2) = 200
                        Case 3000, 3200
                            clamp(2) = 350 : bar(2) = 240
                        Case 4000
                            clamp(2) = 510 : bar(2) = 320
                        Case 5000
                            clamp(2) = 510 : bar(2) = 400
                    End Select

                Case 1536
                    ReDim bar(2)
                    bar(0) = 150
                    bar(1) = 6
                    bar(2) = 200
                    clamp(0) = 104
                    clamp(1) = 1680
                    clamp(2) = 140
                    If coeff = 224 Then clamp(2) = 300
                    ' Series 1536: clamp(0) becomes the rating's profile value, scanned from the
                    ' end of the profile table, and keeps 104 when the rating is not found.
                    ' Profiles up to 164 narrow bar(2) from 200 to 160; KTA 1600 (164) is
                    ' narrowed, but KTA 2000 (204) is not.
                    Execute("_Profiles")
                    For j = UBound(KVar) - 2 To 0 Step -3
                        If rating = KVar(j) Then
                            clamp(0) = KVar(j + 2)
                            Exit For
                        End If
                    Next
                    If clamp(0) <= 164 Then bar(2) = 160

                Case 2048
                    box = "KT_ql2500"
                    ' The block name is built from the sub-code and the polarity. Sub-code 96 at
                    ' polarity 7 gives "KT_ql2500r7", and sub-code 64 at any polarity other than 7
                    ' gives "KT_ql2500l6".
                    If coeff = 96 Or coeff = 160 Then
                        box = box & "r"
                    Else
                        box = box & "l"
                    End If
                    If polarity = 7 Then
                        box = box & "7"
                    Else
                        box = box & "6"
                    End If

                Case 3584
                    box = "KT_close"

                Case 4096
                    box = "KT_ht2500"
                    If coeff = 192 Or coeff = 256 Then
                        box = box & "r"
                    Else
                        box = box & "l"
                    End If

                Case 5120
                    box = "KT_ES"
                    ' Direction 4 or 6 gives "KT_ES2" and anything else gives "KT_ES1". direction
                    ' is then remapped: 3 or 4 becomes path 1, and anything else becomes path 2.
                    If direction = 4 Or direction = 6 Then
                        box = box & "2"
                    Else
                        box = box & "1"
                    End If
                    If direction = 3 Or direction = 4 Then
                        direction = 1
                    Else
                        direction = 2
                    End If

                Case Else
                    Exit Sub

            End Select

            end_sub = False
            ' start1 and upstraight come from parameters 200 and 201 and default to 0. A zero
            ' start1 switches the branches below to their snap-only forms.
            If FindParam(200S, params, refp3, refp4) Then start1 = refp3 Else start1 = 0S
            If FindParam(201S, params, refp3, refp4) Then upstraight = refp3 Else upstraight = 0S
            ' Second path: a profile is drawn from the start, and the origin then moves on by the
            ' offset. Without a start length only a devsnap1 snap is placed, and on the lower pass
            ' of a doubled rating not even that.
            If direction <> 1S Then
                If start1 > 0S Then
                    KT_Begin3D(retract, height, True, chainbox)
                    ' offset is clamp(0), except for series 1536, where it is 0.
                    If series = 1536 Then offset = 0 Else offset = clamp(0)
                    path = GetPathFromParams(params, retract, offset, 1S)
                    InsertProfile(path, False, "")
                    If offset > 0S Then
                        dummy3 = offset
                        UCS("TRANSX", dummy3, Nothing, Nothing)
                        offset = dummy3
                    End If
                ElseIf chainbox = 0S Or chainbox = 1S Then
                    If chainbox = 1S Then
                        UCS("TRANSZ", -188, Nothing, Nothing)
                    End If
                    Call Insert("devsnap1", PT000, 30.0F, 180.0F)
                    If chainbox = 1S Then
                        UCS("TRANSZ", 188, Nothing, Nothing)
                    End If
                End If
            Else
                If start1 > 0S Then
                    'displace to the furthest socket
                    If series <> 512 And series <> 1024 Then
                        ' For series other than 512 and 1024, this step back cancels the forward
                        ' shift by start1 that follows. Only 512 and 1024 therefore end up start1
                        ' further along.
                        UCS("TRANSX", -start1, Nothing, Nothing)
                    End If

                    'displace to the next straight
                    dummy3 = start1
                    UCS("PUSH+TRANSX", dummy3, Nothing, Nothing)
                    start1 = dummy3

                    ' A positive upstraight turns the frame according to the sub-code before
                    ' moving along it: 96/224 and 128/256 about Z, and 160/288 and 192/320 about
                    ' Y.
                    If upstraight > 0S Then
                        'upstraights
                        Select Case coeff
                            Case 96, 224
                                UCS("ROTZ", Nothing, 90, Nothing)
                            Case 128, 256
                                UCS("ROTZ", Nothing, -90, Nothing)
                            Case 192, 320
                                UCS("ROTY", Nothing, -90, Nothing)
                            Case 160, 288
                                UCS("ROTY", Nothing, 90, Nothing)
                        End Select

                        dummy1 = upstraight
                        UCS("TRANSX", dummy1, Nothing, Nothing)
                        upstraight = dummy1
                    End If
                    ' The frame is turned round so that KT_Begin3D draws the start facing back
                    ' toward the unit.
                    UCS("ROTZ", Nothing, 180, 0)

                    'main connection
                    KT_Begin3D(retract, height, False, chainbox)

                    UCS("POPUSH", Nothing, Nothing, Nothing)
                    ' end_sub records that a UCS was pushed and must be popped at the end of the
                    ' pass.
                    end_sub = True

                    UCS("PUSH", Nothing, Nothing, Nothing)

                    If series = 1536 Then offset = 0 Else offset = clamp(0)
                    If offset > 0S Then
                        dummy1 = offset
                        UCS("TRANSX", dummy1, Nothing, Nothing)
                        offset = dummy1
                    End If
                    ' The profile runs from the offset to the retract, which is the reverse of the
                    ' order used on the second path.
                    path = GetPathFromParams(params, offset, retract, 1S)
                    InsertProfile(path, False, "")
                    UCS("POP", Nothing, Nothing, Nothing)
                ElseIf chainbox = 0S Or chainbox = 1S Then
                    UCS("PUSH", Nothing, Nothing, Nothing)
                    end_sub = True
                    If chainbox = 1S Then
                        UCS("TRANSZ", -188, Nothing, Nothing)
                    End If
                    Call Insert("devsnap2", PT000, 30.0F, 0.0F)
                    If chainbox = 1S Then
                        UCS("TRANSZ", 188, Nothing, Nothing)
                    End If
                End If
                ' Both variants of the first path end turned 180 about Z.
                UCS("ROTZ", Nothing, 180, 0)
            End If

            ' Only series 512, 1024 and 1536 set clamp(1), so the other series skip the bars.
            ' clamp keeps its values across the two passes of a doubled rating.
            If clamp(1) <> 0S Then
                'short bars are activated
                If direction = 2S Then
                    'downtapoff
                    UCS("PUSH+ROTX", Nothing, 180, Nothing)
                End If

                ' Flexible bars start with offset 4, and the sub-code then positions the frame.
                ' For 224, parameter 215 defaults to 2 and chooses between a turn about Y and one
                ' about X.
                If series = 1536 Then
                    'Flexible
                    offset = 4
                    If Not end_sub Then
                        UCS("PUSH", Nothing, Nothing, Nothing)
                        end_sub = True
                    End If
                    Select Case coeff
                        Case 96, 128 'verticals
                            UCS("TRANSX", clamp(1) / 2, Nothing, Nothing)
                            UCS("ROTZ", Nothing, 90, 0)
                            If coeff = 96 Then
                                UCS("ROTY", Nothing, 90, 0)
                            Else
                                UCS("ROTY", Nothing, -90, 0)
                            End If
                            UCS("TRANSX", clamp(0) / 2, Nothing, Nothing)
                        Case 160, 192
                            dummy3 = clamp(0)
                            UCS("TRANSX", dummy3, Nothing, Nothing)
                            clamp(0) = dummy3
                            If coeff = 160 Then
                                UCS("ROTX", Nothing, 90, 0)
                            Else
                                UCS("ROTX", Nothing, -90, 0)
                            End If

                            'adjust a piece for Tris-HTS
                            If FindParam(216S, params, refp3, refp4) Then
                                ' When parameter 216 is present, the frame shifts back along Y by
                                ' its value.
                                UCS("TRANSY", -refp3, Nothing, Nothing)
                            End If
                        Case 224
                            UCS("TRANSX", clamp(2) / 2, Nothing, Nothing)
                            UCS("ROTY", Nothing, -90, 0)
                            UCS("TRANSY", 100, Nothing, Nothing)
                            If Not FindParam(215S, params, refp3, refp4) Then refp3 = 2
                            If refp3 = 2 Then
                                UCS("ROTY", Nothing, 180, 0)
                            Else
                                UCS("ROTX", Nothing, 180, Nothing)
                            End If
                            UCS("TRANSX", clamp(0) / 2, Nothing, Nothing)
                    End Select
                Else
                    offset = 0
                End If

                'double bars only
                If series = 1536 And chainbox > 0S Then
                    ' For a doubled rating, sub-code 224 shortens bar(0) to 132 and adds 16 to
                    ' offset when an odd number of three tests hold: direction 1, parameter 215
                    ' equal to 2, and the lower pass. = binds tighter than Xor, so each comparison
                    ' is evaluated first.
                    If coeff = 224 Then
                        If Not FindParam(215S, params, refp3, refp4) Then refp3 = 2
                        If (direction = 1) Xor (refp3 = 2) Xor (chainbox = 2) Then
                            bar(0) = 132 : offset = offset + 16
                        End If
                    End If
                    If coeff = 96 Or coeff = 128 Then
                        ' The same odd-count rule applies to 96 and 128. For example, direction 1
                        ' with sub-code 96 on the raised pass has one true test, so the frame
                        ' flips. Either way, bar(0) becomes 66 and bit 16 is set in offset.
                        If direction = 1 Xor coeff = 128 Xor chainbox = 2 Then
                            UCS("ROTY", Nothing, 180, Nothing)
                            dummy1 = clamp(0)
                            UCS("TRANSX", dummy1, Nothing, Nothing)
                            clamp(0) = dummy1
                        End If
                        bar(0) = 66 : offset = offset Or 16
                    End If
                End If

                Call MakeBars(params, clamp, bar, offset)

                ' The lower pass of a doubled 96 or 128 unit adds a second set of bars 66 further
                ' along. bar(0) becomes (clamp(2) - bar(1)) / 2 + 150, which is (140 - 6) / 2 +
                ' 150 = 217. clamp(0) and clamp(1) are zeroed, and 16 is taken back off offset (20
                ' becomes 4).
                If series = 1536 And (coeff = 96 Or coeff = 128) And chainbox = 2 Then
                    'DOWNTAPOFF 2500 version furter
                    UCS("TRANSX", 66, Nothing, Nothing)
                    If (coeff = 96) Xor (direction = 2) Then
                        UCS("ROTY", Nothing, -90, Nothing)
                    Else
                        UCS("ROTY", Nothing, 90, Nothing)
                    End If

                    UCS("TRANSX", bar(1) / 2, Nothing, Nothing)
                    bar(0) = (clamp(2) - bar(1)) / 2 + 150
                    clamp(0) = 0 : clamp(1) = 0
                    offset = offset - 16

                    MakeBars(params, clamp, bar, offset)

                End If

                If direction = 2S Then
                    UCS("POP", Nothing, Nothing, Nothing)
                End If
            End If

            ' box is assigned only for series 2048, 3584, 4096 and 5120, so only those series
            ' place a side block.
            If box <> "" Then
                'side box
                rotate = (series = 5120 And direction = 2)
                ' rotate turns the block 180 about X for the opposite side. That happens for
                ' series 5120 on path 2, for series 2048 with 96/128 on path 1 or 160/192 on path
                ' 2, and for series 4096 with 160/192 on path 2 or 224/256 on path 1.
                If series = 2048 Then
                    If (coeff = 96 Or coeff = 128) And direction = 1 Then rotate = True
                    If (coeff = 160 Or coeff = 192) And direction = 2 Then rotate = True
                End If
                If series = 4096 Then
                    'alim arm
                    If (coeff = 160 Or coeff = 192) And direction = 2 Then rotate = True
                    If (coeff = 224 Or coeff = 256) And direction = 1 Then rotate = True
                End If

                If rotate Then
                    UCS("ROTX", Nothing, 180, 0)
                End If

                objBR = Insert(box, PT000, 1.0F, 0.0F)

                ' The turn is undone straight after the insert, so the snap below and later steps
                ' use the unrotated frame.
                If rotate Then
                    'restore
                    UCS("ROTX", Nothing, -180, 0)
                End If

                If series = 3584 Then
                    Call ExplodeStretch(objBR, True, True, "0")
                End If

                ' Series 4096 adds a snap at x 519: devsnap1 for 160 or 192, devsnap2 otherwise.
                ' With polarity 7 the snap sits 36 off centre; the offset is negated on path 1 and
                ' negated again when the block was rotated. Polarity 7, path 2 and rotate together
                ' therefore give -36.
                If series = 4096 Then
                    If coeff = 160 Or coeff = 192 Then
                        box = "devsnap1"
                    Else
                        box = "devsnap2"
                    End If

                    pos(0) = 519 : pos(1) = 0 : pos(2) = 0
                    If polarity = 7 Then
                        pos(1) = 36
                        If direction = 1 Then pos(1) = -pos(1)
                    End If
                    If rotate Then pos(1) = -pos(1)
                    Call Insert(box, pos, 50.0F, 0.0F)
                End If
            End If

            If end_sub Then
                UCS("POP", Nothing, Nothing, Nothing)
            End If
            'end of part
            If chainbox <= 0S Then Exit Sub
            ' Same exits as the other doubled routines. A chainbox of 2 on the next pass also
            ' stops KT_Begin3D and the snap branches from drawing snaps.
            If chainbox <> 1S Then Exit Do
            'end of drawing
            UCS("POP", Nothing, Nothing, Nothing)
            UCS("TRANSZ", -188, Nothing, Nothing)
            ' -376 moves the lengths from +188 to -188 for the lower pass, and the final +188
            ' restores them.
            Call KT_ajust_L123(params, -376S)
            chainbox = 2S
        Loop

        'second height in the drawing mode
        UCS("TRANSZ", 188, Nothing, Nothing)
        Call KT_ajust_L123(params, 188S)
        CurrentRun(2) = oldRating

    End Sub

    ''' <summary>
    ''' Wraps Insert3D for doubled ratings. Series 20992 and 22528, which accessory codes 20993 and
    ''' 22529 give under mask &amp;H7E00, are inserted twice, first raised 188 and then lowered 188.
    ''' Other series are inserted once at the halved rating.
    ''' </summary>
    Public Sub KT__Insert3D_()
        Dim params As Object
        Dim series, rating, chainbox As Short

        params = KVar
        series = params(0) And &H7E00S
        'checks for 5000 A
        rating = CurrentRun(2)
        If CurrentRun(1) = "KTA" And rating = 5000 Then
            CurrentRun(2) = 2500
            chainbox = 1S
        End If
        If CurrentRun(1) = "KTC" And rating = 6300 Then
            CurrentRun(2) = 3200
            chainbox = 1S
        End If

        'elbows for 2500 used by TapO's  outside 2500 ED
        If chainbox > 0 Then
            If series = 20992S Or series = 22528S Then
                UCS("PUSH+TRANSZ", 188, Nothing, Nothing)
            Else
                ' chainbox 2 marks a single insert that still needs the rating restored
                ' afterwards.
                chainbox = 2S
            End If
        End If

        Insert3D()

        If chainbox > 0 Then
            If chainbox = 1S Then
                UCS("POP", Nothing, Nothing, Nothing)
                UCS("TRANSZ", -188, Nothing, Nothing)
                ' KVar is set back to the saved parameters so the second Insert3D sees the same
                ' input as the first.
                KVar = params
                Insert3D()
                UCS("TRANSZ", 188, Nothing, Nothing)
            End If
            ' Restores CurrentRun(2) for both doubled forms; plain ratings never changed it.
            CurrentRun(2) = rating
        End If

    End Sub

    Public Sub KT__TapOff3D_()
        ' Tap-offs go to Insert3D directly, without the doubled-rating handling of KT__Insert3D_.
        Insert3D()
    End Sub


    ''' <summary>
    ''' Adds extra devices after an element is drawn. For KTA 5000 and KTC 6300 it places up to
    ''' three central covers (code 23041) at positions derived from lengths 200 to 202. For code
    ''' 23553 it places a companion device with its block and reference renamed.
    ''' </summary>
    Public Sub KT__FinishDev_()
        Dim refp, code As Short
        Dim param, dev As Object
        Dim true_box As Boolean
        Dim series, d1, d2, d3, decal As Short
        Dim Refpu, refFind As Object
        Dim block, ref As String
        Dim dummy1 As Object

        param = KVar
        code = param(0)
        series = code And &H7E00S

        true_box = False

        If FindParam(218S, param, Refpu, refFind) Then
            ' true_box is passed to every InsertDev3D call below.
            If Refpu > 0 Then true_box = True 'simply insert element in its ratio with its own box
        End If

        ' And binds tighter than Or, so this reads as (KTA and 5000) or (KTC and 6300).
        If CurrentRun(1) = "KTA" And CurrentRun(2) = 5000 Or CurrentRun(1) = "KTC" And CurrentRun(2) = 6300 Then

            If FindParam(200S, param, Refpu, refFind) Then d1 = Refpu
            If FindParam(201S, param, Refpu, refFind) Then d2 = Refpu
            If FindParam(202S, param, Refpu, refFind) Then d3 = Refpu

            decal = 0S
            ' The first cover goes 320 along X. It applies to straight series 5632, 6144 and 6656
            ' from length 2000, to series 10752, 11776 and 12288 from 450, and to series 512 or
            ' 1024 with direction 2 from 450.
            If ((series = 5632S Or series = 6144S Or series = 6656S) And d1 >= 2000S) Then decal = 320S
            If ((series = 10752S Or series = 11776S Or series = 12288S) And d1 >= 450S) Then decal = 320S
            If (series = 512S Or series = 1024S) And (param(0) And 31S) = 2S And d1 >= 450S Then decal = 320S
            If decal > 0 Then
                dummy1 = decal
                UCS("PUSH+TRANSX", dummy1, Nothing, Nothing)
                decal = dummy1
                refp = 23041S : dev = {refp}
                ' The cover is inserted only when FindUdev returns 0 for code 23041.
                If FindUdev(refp, dev) = 0 Then InsertDev3D(dev, true_box) 'central cover
                UCS("POP", Nothing, Nothing, Nothing)
            End If

            decal = 0S
            If ((series = 5632S Or series = 6144S Or series = 6656S) And d1 >= 2000S) Then decal = 320S
            ' The second cover goes 320 along the path returned by GetPathFromParams with segment
            ' argument 1. It applies to straights from 2000 again, to 10752 by d2, to 11776 and
            ' 12288 by d3, and to 1024 by d2 and 512 by d1, both with direction 1.
            If (series = 10752S And d2 >= 450S) Or ((series = 11776S Or series = 12288S) And d3 >= 450S) Then decal = 320S
            If (series = 1024S) And (param(0) And 31S) = 1S And d2 >= 450S Then decal = 320S
            If (series = 512S) And (param(0) And 31S) = 1S And d1 >= 450S Then decal = 320S

            If decal > 0S Then
                UCS("PUSH", Nothing, Nothing, Nothing)
                UCSProfile(GetPathFromParams(param, 0S, decal, 1S))
                refp = 23041S : dev = {refp}
                If FindUdev(refp, dev) = 0 Then InsertDev3D(dev, true_box) 'central cover
                UCS("POP", Nothing, Nothing, Nothing)
            End If

            ' The third cover goes at a computed distance. Straights of 4000, or of 1000 up to
            ' 1999, get it at mid-length (1500 gives 750). 11776 with d1 under 450 and d2 of at
            ' least 360 gets it at d2 / 2 + 60. 12288 gets it at d2 - 248 when d1 is at least 450,
            ' else at 248.
            decal = 0S
            'central profile
            If ((series = 5632S Or series = 6144S Or series = 6656S) And (d1 = 4000S Or (d1 >= 1000S And d1 < 2000S))) _
                Then decal = d1 / 2
            'central section
            If (series = 11776S) And d1 < 450S And d2 >= 360S Then decal = d2 / 2 + 60
            If (series = 12288S) And d1 >= 450S Then decal = d2 - 248
            If (series = 12288S) And d1 < 450S Then decal = 248S
            If decal > 0 Then
                UCS("PUSH", Nothing, Nothing, Nothing)
                UCSProfile(GetPathFromParams(param, 0S, decal, 0S))
                refp = 23041S : dev = {refp}
                If FindUdev(refp, dev) = 0 Then InsertDev3D(dev, true_box) 'central cover
                UCS("POP", Nothing, Nothing, Nothing)
            End If

        ElseIf code = 23553S Then
            'Standard case
            FindParam(209S, param, Refpu, refFind)
            ' Code 23553 only. The block from parameter 209 and the reference from parameter 210
            ' are renamed ("KT_fixV2500" to "KT_fixB2500", "KTB0244ZA51" to "KTB0244ZA52") and
            ' inserted as code 23552.
            block = Refpu
            block = block.Replace("fixV", "fixB")
            FindParam(210S, param, Refpu, refFind)
            ref = Refpu
            ref = ref.Replace("51", "52")
            dev = {23552S, 209S, block, 0, 210S, ref, 0}
            InsertDev3D(dev, true_box)
        End If

    End Sub

    ''' <summary>
    ''' KVar holds the finished reference (series letters at 8-9, version digit at 11), then d1,
    ''' chain, d2, typegroup, d3 and d6 to d11. For example, "KTA2500ED6302" gives series "ED". The
    ''' fixing code is returned in KVar, and fixing stays unset when no rule applies.
    ''' </summary>
    Public Sub KT__Supports_()
        Dim series, typegroup As String
        Dim chain As String
        Dim d1, d2, d3, d4 As Short
        Dim d6, d7, d8, d9, d10, d11 As Short
        Dim fixing, dirLetter As String
        Dim versionDigit, free1, free2, y As Short

        ' Reading the series letters at 8-9 assumes the four-digit rating written by
        ' KT__FinishRef_ is already in place.
        series = Mid(KVar(0), 8, 2) 'System distinction
        d1 = KVar(1)
        chain = KVar(2)
        d2 = KVar(3)
        typegroup = KVar(4)
        d3 = KVar(5)
        d6 = KVar(6)
        d7 = KVar(7)
        d8 = KVar(8)
        d9 = KVar(9)
        d10 = KVar(10)
        d11 = KVar(11)

        ' strADD is the default suffix; some series blocks below replace it before use.
        Dim strADD As String = "+UDLR"

        ' Straight-like series with a positive d1. When |d8| is under 10, supports are placed
        ' along d1; otherwise only E series from 2000 get one support.
        If (series = "ET" Or series = "ED" Or series = "EH" Or series = "EB" Or series = "TN" Or series = "TP") And (d1 > 0S) Then
            If Math.Abs(d8) < 10 Then
                If series = "ED" Or series = "EB" Or series = "EH" Then
                    If Math.Abs(d11) >= 45 Then
                        strADD = "+ Dlr"
                    Else
                        strADD = "+ DLR"
                    End If
                End If
                ' When |d11| is 45 or more, there is one support at mid-length up to 3000 and
                ' supports at the thirds above that. 3600 gives "S1200" and "S2400", each followed
                ' by strADD.
                If Math.Abs(d11) >= 45 Then
                    If d1 <= 3000S Then
                        fixing = "S" & Format(d1 / 2, "0000") & strADD
                    Else
                        fixing = "S" & Format(d1 / 3, "0000") & strADD & "S" & Format(d1 - (d1 / 3), "0000") & strADD
                    End If
                Else
                    ' Otherwise: up to 800 there is one support at mid-length, up to 2800 supports
                    ' at 300 and d1 - 300, and beyond that a mid-length support as well. 3000
                    ' gives S0300, S1500 and S2700.
                    If d1 <= 800S Then
                        fixing = "S" & Format(d1 / 2, "0000") & strADD
                    ElseIf d1 <= 2800S Then
                        fixing = "S0300" & strADD & "S" & Format(d1 - 300, "0000") & strADD
                    Else
                        fixing = "S0300" & strADD & "S" & Format(d1 / 2, "0000") & strADD & "S" & Format(d1 - 300, "0000") & strADD
                    End If
                End If
            Else
                If (Left(series, 1) = "E") And (d1 >= 2000S) Then
                    ' Example: d1 2400 gives S1700 when d8 is positive and S0700 otherwise.
                    If d8 > 0S Then  'short branches
                        d4 = d1 - 700
                    Else
                        d4 = 700S
                    End If
                    fixing = "S" & Format(d4, "0000") & strADD
                End If
            End If
        End If

        '2 continous girder prefab for SL - PL - RL ?
        If (series = "SL" Or series = "PL" Or series = "RL") And (d1 > 0S) Then
            ' SL, PL and RL get a fixed two-part string when |d8| is under 10, and nothing
            ' otherwise.
            If Math.Abs(d8) < 10 Then
                strADD = "+ Dlr"
                fixing = "Bcwh R0090R0090S0350" & strADD & "Bcwh S0350" & strADD
            End If
        End If

        'unique trapeze horizontal for DB ?
        If series = "DB" And d1 > 0S Then
            If Math.Abs(d8) < 10 Then
                ' DB keeps the default strADD, since no earlier block changes it for this series.
                fixing = "Bcwh R0090R0090S0200" & strADD
            End If
        End If

        If (series = "LP" Or series = "LC") And (d1 > 0S) And (d2 > 0S) Then
            ' LP and LC need both lengths positive, and both |d8| and |d9| under 10 is the plain
            ' case. free1 and free2 are the lengths left beside half of d6 (LP) or half of d7
            ' (LC).
            If Math.Abs(d8) < 10 And Math.Abs(d9) < 10 Then
                'Adaptable horizontal brackets - Standard   AND AMPLEO
                If series = "LP" Then
                    free1 = d1 - d6 / 2
                    free2 = d2 - d6 / 2
                    ' Example LP: d1 900, d2 400 and d6 300 give free1 750 and free2 250, so the
                    ' result is only "S0650" plus strADD.
                    If free1 > 500S Then
                        fixing = "S" & Format(free1 - 100, "0000") & strADD
                    ElseIf free2 <= 500S And (free2 > 330S Or free1 > 330S) Then
                        fixing = "S" & Format(d1, "0000")
                        If Left(chain, 1) = "R" Then
                            fixing = fixing & ">UDLR"
                        Else
                            fixing = fixing & "<UDLR"
                        End If
                    End If
                    ' A second side longer than 500 appends a support past the chain at d6 / 2 +
                    ' 100.
                    If free2 > 500S Then
                        fixing = fixing & "S" & Format(d1, "0000") & chain & "S" & Format(d6 / 2 + 100, "0000") & strADD
                    End If
                Else
                    'for standard and CF6
                    free1 = d1 - d7 / 2
                    free2 = d2 - d7 / 2
                    ' LC gets a support at d1 when either free length exceeds 350 or d7 is above
                    ' 204. It is marked ^ for chains starting with U and v otherwise.
                    If free1 > 350S Or free2 > 350S Or d7 > 204S Then
                        fixing = "S" & Format(d1, "0000")
                        If Left(chain, 1) = "U" Then
                            fixing = fixing & "^UDLR"
                        Else
                            fixing = fixing & "vUDLR"
                        End If
                    End If

                    If free1 > 350S Then
                        fixing = fixing & "S0300" & strADD
                    End If

                    If free2 > 350S Then
                        ' Example LC: d1 1000, d2 800 and d7 200 give free1 900 and free2 700. The
                        ' result is S1000 with the arrow, S0300 with strADD, then S1000, the chain
                        ' and S0500 with strADD.
                        fixing = fixing & "S" & Format(d1, "0000") & chain & "S" & Format(d2 - 300, "0000") & strADD
                    End If
                End If
            Else
                'much more complicated...
                If series = "LP" Then
                    free1 = d1 - d6 / 2
                    free2 = d2 - d6 / 2
                    ' A d9 of −10 or below puts the first support 30 short of free1.
                    If d9 <= -10 Then
                        'first nut the center of hole
                        fixing = "S" & Format(free1 - 30, "0000") & strADD
                        ' A d9 of -10 or less with free1 over 400 adds a second support at 300.
                        If free1 > 400S Then fixing = fixing & "S0300" & strADD  'second nut at straight 300
                    Else
                        'first and second unit only
                        If d8 >= 10 Then
                            fixing = "S" & Format(d1, "0000") & chain & "S" & Format(d6 / 2 + 30, "0000") & strADD
                            If free2 > 400S Then fixing = fixing & "S" & Format(d1, "0000") & chain & "S" & Format(d2 - 300, "0000") & strADD
                        End If
                    End If
                    ' A d9 of 10 or more restarts the string with a single unit at d1, replacing
                    ' whatever the d8 branch above built. The marker is "+udL " for R chains and
                    ' "+ud R" otherwise.
                    If d9 >= 10 Then
                        'first unit only
                        fixing = "S" & Format(d1, "0000")
                        If Left(chain, 1) = "R" Then
                            fixing = fixing & "+udL "
                        Else
                            fixing = fixing & "+ud R"
                        End If
                        If free1 > 350S Then fixing = fixing & "S0300" & strADD 'second unit only
                    ElseIf d8 <= -10 Then
                        'second unit only
                        fixing = "S" & Format(d1, "0000") & chain
                        If Left(chain, 1) = "R" Then
                            fixing = fixing & "+udL "
                        Else
                            fixing = fixing & "+ud R"
                        End If
                        If free2 > 350S Then fixing = fixing & "S" & Format(d1, "0000") & chain & "S" & Format(d2 - 300, "0000") & strADD
                    End If
                Else
                    free1 = d1 - d7 / 2
                    free2 = d2 - d7 / 2
                    ' LC, complex case: a support before the centre when d9 is -10 or less and
                    ' free1 exceeds 350, or a support past the chain when d8 is 10 or more and
                    ' free2 exceeds 350. Otherwise there is one support at d1, with the chain
                    ' added only for d8 at -10 or below or above 10.
                    If d9 <= -10 And free1 > 350S Then
                        fixing = "S" & Format(free1 - 100, "0000") & strADD
                    ElseIf d8 >= 10 And free2 > 350S Then
                        fixing = "S" & Format(d1, "0000") & chain & "S" & Format(d7 / 2 + 100, "0000") & strADD
                    Else
                        fixing = "S" & Format(d1, "0000")
                        If d8 <= -10 Or d8 > 10 Then fixing = fixing & chain
                        If Left(chain, 1) = "U" Then fixing = fixing & "+ Dlr" Else fixing = fixing & "+U lr"
                    End If
                End If
            End If
        End If

        ' TC needs all three lengths. The marker depends on the chain's first letter and on
        ' whether |d8| and |d9| are both under 10.
        If series = "TC" And d1 > 0S And d2 > 0S And d3 > 0S Then
            fixing = "S" & Format(d1, "0000")
            If Math.Abs(d8) < 10 And Math.Abs(d9) < 10 Then
                If Left(chain, 1) = "U" Then
                    fixing = fixing & "^ DLR"
                Else
                    fixing = fixing & "vU LR"
                End If
            Else
                If Left(chain, 1) = "U" Then
                    fixing = fixing & "+ Dlr"
                Else
                    fixing = fixing & "+U lr"
                End If
            End If
        End If

        If (series = "ZP" Or series = "ZC" Or series = "CP") And d1 > 0S And d2 > 0S And d3 > 0S Then
            fixing = "S" & Format(d1, "0000")
            ' A central fixing is combined with an outer one when |d9| is 10 or more, d8 is -10 or
            ' less, or d10 is 10 or more. In the single-line If that follows, both statements
            ' after Then belong to it, so dirLetter takes typegroup only together with the second
            ' support. The four markers map U, D, R and L to "+ Dlr", "+U lr", "+udL " and "+ud
            ' R".
            If (Math.Abs(d9) >= 10) Or d8 <= -10 Or d10 >= 10 Then
                'case for central fixation combined with periphery fixation
                If d9 <= -10 Or (d9 < 10 And d10 >= 10) Then fixing = fixing & chain & "S" & Format(d2, "0000") : dirLetter = typegroup Else dirLetter = chain
                If d9 <= -10 Then fixing = fixing & typegroup Else If (d9 < 10 And d8 <= -10) Then fixing = fixing & chain
                dirLetter = Left(dirLetter, 1)
                If dirLetter = "U" Then fixing = fixing & "+ Dlr"
                If dirLetter = "D" Then fixing = fixing & "+U lr"
                If dirLetter = "R" Then fixing = fixing & "+udL "
                If dirLetter = "L" Then fixing = fixing & "+ud R"
            Else
                ' Plain case: a second support at d2 / 2 past the chain. y is d2 less d6 (ZP) or
                ' d7 (ZC), and d2 itself for CP. A y of 50 or less gives an arrow marker, so ZP
                ' with d2 400 and d6 360 (y 40) gets one.
                fixing = fixing & chain & "S" & Format(d2 / 2, "0000")
                y = d2
                If series = "ZP" Then y = y - d6
                If series = "ZC" Then y = y - d7
                If y <= 50S Then
                    dirLetter = Left(chain, 1)
                    If dirLetter = "U" Then fixing = fixing & "^RDUL"
                    If dirLetter = "D" Then fixing = fixing & "vRDUL"
                    If dirLetter = "R" Then fixing = fixing & ">RDUL"
                    If dirLetter = "L" Then fixing = fixing & "<RDUL"

                Else
                    fixing = fixing & strADD
                End If
            End If
        End If

        If series = "ER" And d1 > 0S Then
            ' The version digit sits at position 11. Val of a non-digit gives 0, which falls into
            ' the branch for versions other than 3 to 6.
            d4 = Val(Mid(KVar(0), 11, 1)) 'version
            If d4 < 3S Or d4 > 6S Then
                If Math.Abs(d8) < 10 Then
                    ' Examples: with |d11| under 45, d1 500 gives S0300 and d1 300 gives S0240.
                    ' With |d11| of 45 or more, d1 500 gives S0400, and a d1 of 400 or less gets
                    ' no support.
                    If Math.Abs(d11) >= 45 Then
                        If d1 > 400S Then fixing = "S" & Format(d1 - 100, "0000") & strADD
                    Else
                        If d1 > 350S Then
                            fixing = "S0300" & strADD
                        Else
                            fixing = "S" & Format(d1 - 60, "0000") & strADD
                        End If
                    End If
                End If
            Else
                'type 3 4 5 6
                dirLetter = Left(chain, 1)
                If Math.Abs(d8) < 10 And Math.Abs(d9) < 10 Then
                    fixing = "S" & Format(d1, "0000")
                    If dirLetter = "U" Then fixing = fixing & "^UDLR"
                    If dirLetter = "D" Then fixing = fixing & "vUDLR"
                    If dirLetter = "R" Then fixing = fixing & ">UDLR"
                    If dirLetter = "L" Then fixing = fixing & "<UDLR"
                Else
                    ' R or L chains with d8 above 10 or d9 below -10 get a support offset 30
                    ' beyond half of d6, either past the chain or before the centre.
                    If (dirLetter = "R" Or dirLetter = "L") And (d8 > 10 Or d9 < -10) Then
                        If d8 > 10 Then
                            fixing = "S" & Format(d1, "0000") & chain & "S" & Format(d6 / 2 + 30, "0000") & strADD
                        Else
                            fixing = "S" & Format(d1 - d6 / 2 - 30, "0000") & strADD
                        End If
                    Else
                        fixing = "S" & Format(d1, "0000")
                        If (d8 > 10 Or d8 < -10) Then fixing = fixing & chain
                        If dirLetter = "U" Then fixing = fixing & "+ Dlr"
                        If dirLetter = "D" Then fixing = fixing & "+U lr"
                        If dirLetter = "R" Then fixing = fixing & "+udL "
                        If dirLetter = "L" Then fixing = fixing & "+ud R"
                    End If
                End If
            End If
        End If

        If series = "EL" And d1 > 0S Then
            ' Versions 1 and 2 set their own strADD before building the string, so the default
            ' suffix is not used for EL.
            versionDigit = Val(Mid(KVar(0), 11, 1)) 'version
            ' Versions 1 and 2 get anchors and 3 and 4 nails. Any other version, such as 5, leaves
            ' fixing unset.
            If versionDigit = 1S Or versionDigit = 2S Then
                'Expansion Bolts - Anchors with hole
                If versionDigit = 1S Then strADD = "+U LR" Else strADD = "+ DLR"
                fixing = "Bcwh R0090R0090S0427" & strADD & "Bcwh S0207" & strADD
            ElseIf versionDigit = 3S Or versionDigit = 4S Then
                'Hammer in Nail
                strADD = "+U LR"
                fixing = "U0090Bcwh S0430" & strADD & "U0090Bcwh R0090R0090S0430" & strADD
            End If
        End If

        ' Each series letter pair falls into at most one block above, so at most one block writes
        ' fixing before it is returned.
        KVar = fixing

    End Sub

    End Module
