' Supplies the catalogue tables, reference and dimension text, and 3D geometry for the KRA and KRC
' run families. Routines exchange data through the shared KVar and KVar2 variables and the
' CurrentRun array. Table routines write an array into KVar, KR__FinishRef_ and KR__FinishDim_
' turn a template and parameter list into finished text, and the 3D routines place AutoCAD block
' references and Dev_3D profiles relative to a coordinate system moved step by step through UCS
' calls. Most KRC routines reuse the KRA ones, either by converting the rating with KRC2KRA first
' or by overwriting the rating column afterwards. The module flag bZF selects the alternate plain
' profile tables; the routines that set it clear it again before they return.
Imports Autodesk.AutoCAD.Interop.Common

Module Cat_KR

    ''' <summary>
    ''' Read by KRA_Profiles_ and KRC_Profiles_ to choose between their two tables. KR__FinishRef_,
    ''' KR__Straight3D_, KR__Elbow3D_ and KR__Insert3D_ set it around their work and reset it to
    ''' False at their end, so it is not expected to stay True between calls.
    ''' </summary>
    Private bZF As Boolean = False

    ''' <summary>
    ''' Writes a fixed two-value array into KVar; the FLNG and DB variants below write their own
    ''' pairs in the same shape.
    ''' </summary>
    Public Sub KR__ProfileMax_()
        KVar = {120, 540}
    End Sub
    ''' <summary>
    ''' Profile tables are flat arrays of triples (rating, middle value, third value), which callers
    ''' scan from the end in steps of three, matching on the rating column.
    ''' </summary>
    Public Sub KRA_Profiles_()
        Dim nMiddle As Short
        ' Polarity 5 widens the middle column from 100 to 120; this routine compares CurrentRun(3)
        ' directly and does not fold 41 or 42 into 4.
        If CurrentRun(3) = 5 Then
            nMiddle = 120
        Else : nMiddle = 100
        End If
        ' With bZF set, each rating takes the third value that the plain table gives to the next
        ' rating (800 gets 110 instead of 90, 1000 gets 130 instead of 110), and the table ends at
        ' 4000 with 540 instead of running to 5000.
        If bZF Then
            KVar = {800, nMiddle, 110, 1000, nMiddle, 130, 1250, nMiddle, 190, 1600, nMiddle, 230, 2000, nMiddle, 270, 2500, nMiddle, 380, 3200, nMiddle, 460, _
                4000, nMiddle, 540}
        Else
            KVar = {800, 90, 90, 1000, nMiddle, 110, 1250, nMiddle, 130, 1600, nMiddle, 190, 2000, nMiddle, 230, 2500, nMiddle, 270, 3200, nMiddle, 380, _
                4000, nMiddle, 460, 5000, nMiddle, 540}
        End If
    End Sub
    ''' <summary>
    ''' Same layout as the KRA table, but each KRC rating carries the values of the KRA rating that
    ''' KRC2KRA pairs it with: in the plain table KRC 1350 gets 110, as KRA 1000 does.
    ''' </summary>
    Public Sub KRC_Profiles_()
        Dim nMiddle As Short
        If CurrentRun(3) = 5 Then
            nMiddle = 120
        Else : nMiddle = 100
        End If
        If bZF Then
            KVar = {1000, nMiddle, 110, 1350, nMiddle, 130, 1600, nMiddle, 190, 2000, nMiddle, 230, 2500, nMiddle, 270, 3200, nMiddle, 380, 4000, nMiddle, 460, 5000, nMiddle, 540}
        Else
            KVar = {1000, 90, 90, 1350, nMiddle, 110, 1600, nMiddle, 130, 2000, nMiddle, 190, 2500, nMiddle, 230, 3200, nMiddle, 270, 4000, nMiddle, 380, 5000, nMiddle, 460, 6300, nMiddle, 540}
        End If
    End Sub

    Public Sub KR_FLNG__ProfileMax_()
        KVar = {590, 620}
    End Sub
    Public Sub KRA_FLNG_Profiles_()
        ' Polarities 41 and 42 are folded into 4 before the middle value is derived.
        Dim nPolarity As Short = CurrentRun(3)
        If nPolarity >= 40 Then nPolarity = 4
        ' Example: polarity 3 gives 380, 4 (also 41 or 42) gives 480, 5 gives 580; the same middle
        ' value is used for every rating.
        Dim nMiddle As Short = nPolarity * 100 + 80
        KVar = {800, nMiddle, 170, 1000, nMiddle, 190, 1250, nMiddle, 210, 1600, nMiddle, 270, 2000, nMiddle, 310, 2500, nMiddle, 350, 3200, nMiddle, 460, 4000, nMiddle, 540, 5000, nMiddle, 620}
    End Sub
    ''' <summary>
    ''' Builds the KRA flange table and then overwrites the rating at every third position from 0 to
    ''' 24, so each KRC rating inherits the middle and third values of the KRA rating one step below
    ''' it.
    ''' </summary>
    Public Sub KRC_FLNG_Profiles_()
        KRA_FLNG_Profiles_()
        KVar(0) = 1000
        KVar(3) = 1350
        KVar(6) = 1600
        KVar(9) = 2000
        KVar(12) = 2500
        KVar(15) = 3200
        KVar(18) = 4000
        KVar(21) = 5000
        KVar(24) = 6300
    End Sub

    Public Sub KR_DB__ProfileMax_()
        KVar = {314, 540}
    End Sub
    ''' <summary>
    ''' Same triple layout as the other profile tables, with 41 and 42 folded into 4 before the
    ''' polarity tests.
    ''' </summary>
    Public Sub KRA_DB_Profiles_()
        Dim nPolarity As Short = CurrentRun(3)
        If nPolarity >= 40 Then nPolarity = 4
        Dim nMiddle As Short
        If nPolarity = 5 Then
            nMiddle = 314
        Else
            nMiddle = 269
        End If
        KVar = {800, nMiddle, 120, 1000, nMiddle, 140, 1250, nMiddle, 155, 1600, nMiddle, 220, 2000, nMiddle, 260, 2500, nMiddle, 300, 3200, nMiddle, 406, _
            4000, nMiddle, 490, 5000, nMiddle, 566}
        ' Index 18 is the 4000 rating, so indexes 19 and 20 are its middle and third values;
        ' polarity 4 changes 4000 to 255 and 425.
        If nPolarity = 4 Then
            KVar(19) = 255 : KVar(20) = 425
        End If
        ' Polarity 5 changes the 4000 row to 300 and 425, and indexes 22 and 23, the middle and
        ' third of the 5000 row, to 286 and 505.
        If nPolarity = 5 Then
            KVar(19) = 300 : KVar(20) = 425 : KVar(22) = 286 : KVar(23) = 505
        End If

    End Sub
    ''' <summary>
    ''' Same rating overwrite as KRC_FLNG_Profiles_, including the polarity-dependent overrides made
    ''' by KRA_DB_Profiles_, which stay attached to the same row positions.
    ''' </summary>
    Public Sub KRC_DB_Profiles_()
        KRA_DB_Profiles_()
        KVar(0) = 1000
        KVar(3) = 1350
        KVar(6) = 1600
        KVar(9) = 2000
        KVar(12) = 2500
        KVar(15) = 3200
        KVar(18) = 4000
        KVar(21) = 5000
        KVar(24) = 6300
    End Sub

    ''' <summary>
    ''' Converts between paired ratings held as (KRC, KRA) pairs in v. With bKRC True it finds a KRC
    ''' rating at an even index and returns the KRA value after it, so 1350 returns 1000; with bKRC
    ''' False it finds a KRA rating at an odd index and returns the KRC value before it, so 1000
    ''' returns 1350. A rating not in the table returns 0.
    ''' </summary>
    Private Function KRC2KRA(ByVal rating As Short, ByRef bKRC As Boolean) As Short
        Dim n, p As Short
        Dim v As Object = {1000, 800, 1350, 1000, 1600, 1250, 2000, 1600, 2500, 2000, _
                    3200, 2500, 4000, 3200, 5000, 4000, 6300, 5000}
        KRC2KRA = 0
        p = UBound(v)
        ' Starting at 17 or 16 and stepping by two keeps the search on the odd (KRA) or even (KRC)
        ' column, so values such as 1000 that appear in both columns are matched on the intended
        ' side.
        If bKRC Then p -= 1
        For n = p To 0 Step -2
            If v(n) = rating Then
                If bKRC Then
                    KRC2KRA = v(n + 1)
                Else : KRC2KRA = v(n - 1)
                End If
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Polarity codes offered for the run. Most routines here fold 41 and 42 into 4 with a "&gt;=
    ''' 40" test, while KR__FinishDim_ gives each code its own text.
    ''' </summary>
    Public Sub KRA_Polarities_()
        KVar = {3S, 41, 42, 4S, 5S}
    End Sub
    ''' <summary>
    ''' The KRC polarity, option, cap and tap-off lists are taken unchanged from the KRA routines.
    ''' </summary>
    Public Sub KRC_Polarities_()
        KRA_Polarities_()
    End Sub

    Public Sub KRA_Options_()
        KVar = {1S}
    End Sub
    Public Sub KRC_Options_()
        KRA_Options_()
    End Sub

    Public Sub KRA_Caps_()
        KVar = {"Alim", "Straight", "DirChg", "Acc", "Line", "Supp"}
    End Sub
    Public Sub KRC_Caps_()
        KRA_Caps_()
    End Sub

    ''' <summary>
    ''' Feed table with twelve entries per row, the second entry of each row being a Short code. The
    ''' rating is read from KVar but the rows do not vary with it.
    ''' </summary>
    Public Sub KRA_Alims_()
        Dim nRating As Short
        ' If KVar2 is not a Short, nPolarity stays 0, so all three Modif calls below run.
        If VarType(KVar) = VariantType.Short Then nRating = KVar
        Dim nPolarity As Short
        If VarType(KVar2) = VariantType.Short Then nPolarity = KVar2
        KVar = {1224, 609S, 300, 300, 500, 0, 0, 0, 115, 1, 800, 1S, _
                1224, 610S, 300, 300, 500, 0, 0, 0, 115, 1, 800, 1S, _
                1224, 673S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S, _
                1224, 674S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S, _
                1224, 801S, 0, 1, 700, 0, 0, 0, 0, 1, 2200, 1S, _
                1224, 802S, 0, 1, 700, 0, 0, 0, 0, 1, 2200, 1S, _
                1225, 5316S, 0, 1, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1225, 5315S, 0, 1, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1225, 5318S, 0, 1, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1225, 5317S, 0, 1, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1225, 5348S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S, _
                1225, 5347S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S, _
                1225, 5350S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S, _
                1225, 5349S, 0, 1, 500, 0, 0, 0, 0, 1, 1200, 1S, _
                1225, 5384S, 0, 1, 700, 0, 0, 0, 0, 1, 1200, 1S, _
                1225, 5383S, 0, 1, 700, 0, 0, 0, 0, 1, 1200, 1S, _
                1225, 5386S, 0, 1, 700, 0, 0, 0, 0, 1, 1200, 1S, _
                1225, 5385S, 0, 1, 700, 0, 0, 0, 0, 1, 1200, 1S, _
                1226, 1640S, 300, 200, 500, 0, 0, 0, 115, 1, 800, 1S, _
                1226, 1639S, 300, 200, 500, 0, 0, 0, 115, 1, 800, 1S, _
                1226, 1642S, 300, 200, 500, 0, 0, 0, 115, 1, 800, 1S, _
                1226, 1641S, 300, 200, 500, 0, 0, 0, 115, 1, 800, 1S, _
                1226, 1860S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1226, 1859S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1226, 1862S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1226, 1861S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1226, 1700S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1226, 1699S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1226, 1702S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1226, 1701S, 0, 200, 500, 0, 0, 0, 0, 1, 800, 1S, _
                1226, 1732S, 0, 200, 500, 0, 0, 0, 0, 1, 2200, 1S, _
                1226, 1731S, 0, 200, 500, 0, 0, 0, 0, 1, 2200, 1S, _
                1226, 1734S, 0, 200, 500, 0, 0, 0, 0, 1, 2200, 1S, _
                1226, 1733S, 0, 200, 500, 0, 0, 0, 0, 1, 2200, 1S, _
                1216, 2401S, 300, 0, 0, 0, 0, 0, 100, 0, 0, 1S, _
                1216, 2402S, 300, 0, 0, 0, 0, 0, 100, 0, 0, 1S, _
                1229, 4257S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1229, 4258S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1229, 4289S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1229, 4290S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1229, 4321S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1229, 4322S, 600, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
                1220, 3584S, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1S}
        ' The last two arguments are 1 and 12, matching the position of the Short code within each
        ' row and the row width.
        Modif(KVar, 1, 12)
        ' nPolarity is not folded here, so 41 and 42 are compared directly. Polarity 3, 41 or 42
        ' skips the 4256 call, 4 or 5 skips the 4288 call, and 5 skips the 4320 call; so 5 makes
        ' only the 4256 call and 4 makes the 4256 and 4320 calls.
        If nPolarity <> 3 And nPolarity <> 41 And nPolarity <> 42 Then Modif(4256S, -1S, 0)
        If nPolarity <> 4 And nPolarity <> 5 Then Modif(4288S, -1S, 0)
        If nPolarity <> 5 Then Modif(4320S, -1S, 0)
    End Sub
    Public Sub KRC_Alims_()
        ' A KRC rating is turned into its paired KRA rating before the KRA table is built, so KRC
        ' 1350 is handled as 1000.
        If VarType(KVar) = VariantType.Short Then KVar = KRC2KRA(KVar, True)
        KRA_Alims_()
    End Sub

    ''' <summary>
    ''' Returns pairs of numbers for the rating read from KVar. A rating with no Case, including 0
    ''' when KVar is not a Short, leaves KVar as it was.
    ''' </summary>
    Public Sub KRA_Bars_()
        Dim nRating As Short
        If VarType(KVar) = VariantType.Short Then nRating = KVar
        Select Case nRating
            Case 800
                KVar = {60, 6, 60, 6, 50, 10, 40, 12}
            Case 1000
                KVar = {80, 6, 80, 10, 60, 10, 50, 20}
            Case 1250
                KVar = {100, 6, 100, 10, 80, 10, 60, 20, 50, 20}
            Case 1600
                KVar = {160, 6, 120, 10, 100, 10, 80, 20, 60, 20}
            Case 2000
                KVar = {200, 6, 120, 20, 100, 20, 80, 20}
            Case 2500
                KVar = {240, 6, 200, 10, 160, 10, 120, 20, 100, 30}
            Case 3200
                KVar = {320, 6, 200, 20, 160, 20, 120, 30, 100, 40}
            Case 4000
                KVar = {400, 6, 200, 20, 160, 30, 120, 40, 100, 50}
            Case 5000
                KVar = {480, 6, 200, 30, 160, 40, 120, 50}
        End Select
    End Sub
    Public Sub KRC_Bars_()
        ' As with the feeds, KRC 6300 becomes KRA 5000 and picks up the 5000 bar list.
        If VarType(KVar) = VariantType.Short Then KVar = KRC2KRA(KVar, True)
        KRA_Bars_()
    End Sub

    ''' <summary>
    ''' Straight table with nine entries per row, passed to Modif with 1 and 9 to match the code
    ''' position and row width.
    ''' </summary>
    Public Sub KRA_Straights_()
        Dim nRating As Short
        If VarType(KVar) = VariantType.Short Then nRating = KVar
        Dim nPolarity As Short
        If VarType(KVar2) = VariantType.Short Then nPolarity = KVar2
        If nPolarity >= 40 Then nPolarity = 4
        KVar = {1010, 5639S, 0, 0, 0, 0, 300, 3000, 1S, _
            1010, 5638S, 0, 0, 0, 0, 500, 3000, 1S, _
            1014, 7200S, 1000, 0, 0, 0, 0, 0, 1S, _
            1014, 7264S, 1000, 0, 0, 0, 0, 0, 1S, _
            1014, 7296S, 1000, 0, 0, 0, 0, 0, 1S, _
            1014, 7456S, 1000, 0, 0, 0, 0, 0, 1S, _
            1014, 7521S, 1000, 0, 0, 0, 0, 0, 1S, _
            1014, 7522S, 1000, 0, 0, 0, 0, 0, 1S}
        Modif(KVar, 1, 9)
        ' After folding, polarities 4, 41, 42 and 5 skip the 7264 call; 3, or 0 when KVar2 is not
        ' a Short, make it.
        If nPolarity <> 4 And nPolarity <> 5 Then Modif(7264S, -1S, 0)
        ' Rating 5000 triggers two further calls; through KRC_Straights_ a KRC 6300 run also
        ' reaches this branch after conversion.
        If nRating = 5000 Then
            Modif(5638S, -1S, 0)
            Modif(7520S, -1S, 0)
        End If
    End Sub
    Public Sub KRC_Straights_()
        If VarType(KVar) = VariantType.Short Then KVar = KRC2KRA(KVar, True)
        KRA_Straights_()
    End Sub

    ''' <summary>
    ''' Direction-change table with fifteen entries per row. Some rows are fixed; others take the
    ''' radius, leg, length and offset values chosen below from the rating and polarity.
    ''' </summary>
    Public Sub KRA_DirChgs_()
        Dim rInner As Short
        Dim lLeg As Short
        Dim lMax1 As Short
        Dim lMid As Short
        Dim lShort As Short
        Dim lMax2 As Short

        Dim nRating As Short
        If VarType(KVar) = VariantType.Short Then nRating = KVar
        Dim nPolarity As Short
        If VarType(KVar2) = VariantType.Short Then nPolarity = KVar2
        If nPolarity >= 40 Then nPolarity = 4
        ' Ratings up to 2500 use the smaller set of bend dimensions and larger ratings the bigger
        ' set; the unconverted 0 of a non-Short KVar falls into the smaller set.
        If nRating <= 2500 Then
            rInner = 350
            lLeg = 1150
            lMax1 = 1000
            lMid = 700
            lShort = 500
            lMax2 = 1400
        Else
            rInner = 500
            lLeg = 1000
            lMax1 = 1500
            lMid = 1000
            lShort = 700
            lMax2 = 2000
        End If
        Dim dOffset As Short
        ' dOffset follows the rating in steps; a rating with no Case leaves it at 0.
        Select Case nRating
            Case 800
                dOffset = 90
            Case 1000
                dOffset = 105
            Case 1250
                dOffset = 115
            Case 1600
                dOffset = 145
            Case 2000
                dOffset = 165
            Case 2500
                dOffset = 185
            Case 3200
                dOffset = 240
            Case 4000
                dOffset = 280
            Case 5000
                dOffset = 320
        End Select
        ' Polarity 5 adds 10 to every offset above 90, so 800 stays at 90 while 1000 becomes 115
        ' and 5000 becomes 330.
        If dOffset > 90 And nPolarity = 5 Then dOffset = dOffset + 10

        KVar = {1111, 10821S, 300, 300, 1200, 300, 300, 1200, 0, 0, 0, 0, 1000, 1500, 1S, _
                1111, 10820S, 300, 300, 1200, 300, 300, 1200, 0, 0, 0, 0, 1000, 1500, 1S, _
                1111, 10789S, 300, 300, 1200, 300, 300, 1200, 0, 0, 0, 0, 1000, 1500, 1S, _
                1111, 10788S, 300, 300, 1200, 300, 300, 1200, 0, 0, 0, 0, 1000, 1500, 1S, _
                1111, 10882S, rInner, rInner, lLeg, rInner, rInner, lLeg, 0, 0, 0, 0, lMax1, 1500, 1S, _
                1111, 10881S, 500, 500, 1000, 500, 500, 1000, 0, 0, 0, 0, 1500, 1500, 1S, _
                1111, 10850S, rInner, rInner, lLeg, rInner, rInner, lLeg, 0, 0, 0, 0, lMax1, 1500, 1S, _
                1111, 10849S, 500, 500, 1000, 500, 500, 1000, 0, 0, 0, 0, 1500, 1500, 1S, _
                1112, 11331S, rInner, rInner, lLeg, rInner, rInner, lShort, rInner, rInner, lLeg, 0, 0, 2000, 1S, _
                1112, 11299S, rInner, rInner, lLeg, rInner, rInner, lShort, rInner, rInner, lLeg, 0, 0, 2000, 1S, _
                1112, 11400S, rInner, rInner, lLeg, rInner, rInner, lShort, rInner, rInner, lLeg, 0, 0, 2000, 1S, _
                1112, 11368S, rInner, rInner, lLeg, rInner, rInner, lShort, rInner, rInner, lLeg, 0, 0, 2000, 1S, _
                1113, 11857S, 0, 300, 700, 0, 1, 700, 0, 300, 700, 0, 0, 1200, 1S, _
                1113, 11825S, 0, 300, 700, 0, 1, 700, 0, 300, 700, 0, 0, 1200, 1S, _
                1113, 11922S, 0, rInner, 700, 0, 10, lMid, 0, rInner, 700, 0, 0, lMax2, 1S, _
                1113, 11890S, 0, rInner, 700, 0, 10, lMid, 0, rInner, 700, 0, 0, lMax2, 1S, _
                1114, 12554S, 0, 300, 700, 0, dOffset, lMid, 0, rInner, lMid, 0, 0, lMax2, 1S, _
                1114, 12521S, 0, 300, 700, 0, dOffset, lMid, 0, rInner, lMid, 0, 0, lMax2, 1S, _
                1114, 12489S, 0, 300, 700, 0, dOffset, lMid, 0, rInner, lMid, 0, 0, lMax2, 1S, _
                1114, 12458S, 0, 300, 700, 0, dOffset, lMid, 0, rInner, lMid, 0, 0, lMax2, 1S, _
                1114, 12681S, 0, rInner, lMid, 0, dOffset, lMid, 0, 300, 700, 0, 0, lMax2, 1S, _
                1114, 12650S, 0, rInner, lMid, 0, dOffset, lMid, 0, 300, 700, 0, 0, lMax2, 1S, _
                1114, 12618S, 0, rInner, lMid, 0, dOffset, lMid, 0, 300, 700, 0, 0, lMax2, 1S, _
                1114, 12585S, 0, rInner, lMid, 0, dOffset, lMid, 0, 300, 700, 0, 0, lMax2, 1S}
        ' 1 and 15 match the code position and row width of this table.
        Modif(KVar, 1, 15)
        If nRating = 5000 Then
            Modif(10756S, -1S, 0)
            Modif(10753S, -1S, 0)
        End If
    End Sub
    Public Sub KRC_DirChgs_()
        If VarType(KVar) = VariantType.Short Then KVar = KRC2KRA(KVar, True)
        KRA_DirChgs_()
    End Sub

    ''' <summary>
    ''' A single 0 is written for tap-offs, for both KRA and KRC.
    ''' </summary>
    Public Sub KRA_Tapoffs_()
        KVar = {0}
    End Sub
    Public Sub KRC_Tapoffs_()
        KRA_Tapoffs_()
    End Sub

    ''' <summary>
    ''' Accessory rows of ten entries: a hex code at position 0, then numbers, a reference template
    ''' whose ? and ! marks KR__FinishRef_ fills, a block name, and further numbers, with the
    ''' fourth-from-last at position 7.
    ''' </summary>
    Public Sub KRA_Accs_()
        KVar = {&H5201S, 1411, 1411, 0, "KR???YA?", "KR_joint", 0, 0, 0, &H400S, _
                &H5C01S, 1411, 1411, 0, "KR?!!YA?", "KR_joint", 0, 4000, 0, &H400S, _
                &H5202S, 1411, 1410, 0, "KRB??FM??", "KR_jointFM", 0, 4000, 0, &H400S, _
                &H5801S, 1446, 0, 0, "KRB??CF??", "KR_cf", 0, 0, 0, &H400S}
        ' Here the code sits at position 0, so Modif is called with 0 and the row width of 10.
        Modif(KVar, 0, 10)
    End Sub
    Public Sub KRC_Accs_()
        KRA_Accs_()
        ' In the KRA rows for these two codes, the entry at zero-based position 7 is 4000; both
        ' calls pass 5000 with column 7.
        Modif(&H5C01S, 5000, 7)
        Modif(&H5202S, 5000, 7)
    End Sub

    ''' <summary>
    ''' Triples of code, 0 and reference template; each template carries the ?, !! or ll marks that
    ''' KR__FinishRef_ replaces, and some end in _inv.
    ''' </summary>
    Public Sub KR__Refs_()
        KVar = {5639S, 0, "KR???ET?ll", 5638S, 0, "KR???FT?ll", 7200S, 0, "KR???DB?", 7264S, 0, "KR???TN?", 7296S, 0, "KR???TP?", 7456S, 0, "KR???TO?", 7520S, 0, "KR???RU?", _
               10757S, 0, "KR???LP?ll", 10756S, 0, "KR???FP?ll", 10754S, 0, "KR???LC?ll", 10753S, 0, "KR???FC?ll", 11267S, 0, "KR???TD?ll", 11272S, 0, "KR???TC?ll", _
               11793S, 0, "KR???ZP?", 11794S, 0, "KR???ZC?", 12544S, 0, "KR???CP?2", 12512S, 0, "KR???CP?1", 12480S, 0, "KR???CP?1", 12448S, 0, "KR???CP?2", 12672S, 0, "KR???CP?1_inv", _
               12640S, 0, "KR???CP?2_inv", 12608S, 0, "KR???CP?2_inv", 12576S, 0, "KR???CP?1_inv", 512S, 0, "KR???ER?0x", 5120S, 0, "KR???ER?0x", 1536S, 0, "KR???EL?0x", _
               2048S, 0, "KR???ER?9", 4096S, 0, "KR???RT?0x", 3584S, 0, "KRB??FA??"}
    End Sub

    ''' <summary>
    ''' Input is a reference template in KVar and a parameter array in KVar2. The output is the
    ''' finished reference in KVar and the parameter array, possibly updated, in KVar2. TxtRating
    ''' reads the profile list back through KVar, so the inputs are copied to sReference and vParams
    ''' first and KVar is written only at the end.
    ''' </summary>
    Public Sub KR__FinishRef_()
        Dim sReference As String = KVar
        Dim sText As String
        Dim vValue As Object
        Dim vParams As Object = KVar2
        Dim nCode As Short
        ' KVar is cleared here because TxtRating and the profile routines write into it during the
        ' work below.
        KVar = ""
        Dim vValue2 As Object
        Dim wOneItem As Short
        Dim nRating As Short = CurrentRun(2)
        Dim nPolarity As Short = CurrentRun(3)
        ' 41 and 42 are folded into 4, so the polarity digit written into the reference is 3, 4 or
        ' 5.
        If nPolarity >= 40 Then nPolarity = 4
        ' Position 3 takes the last letter of the run name and position 8 the polarity digit.
        ' Example: "KR???ET?ll" on run KRA with polarity 41 becomes "KRA??ET?ll" and then
        ' "KRA??ET4ll".
        If Mid(sReference, 3, 1) = "?" Then sReference = Left(sReference, 2) & Right(CurrentRun(1), 1) & Mid(sReference, 4)
        If Mid(sReference, 8, 1) = "?" Then sReference = Left(sReference, 7) & Format(nPolarity, "0") & Mid(sReference, 9)
        ' A trailing "ll" is replaced by a length code built from parameter 200, or left in place
        ' when that parameter is absent.
        If Mid(sReference, 9, 2) = "ll" And FindParam(200, vParams, vValue, vValue2) Then
            'elbow straight
            nCode = vValue
            ' A nonzero vValue2 whose size is below the length caps the length used for the code.
            If vValue2 <> 0 And Math.Abs(vValue2) < nCode Then nCode = Math.Abs(vValue2)
            ' When parameter 201 is present the code becomes a single letter: A without parameter
            ' 208, otherwise B or C depending on whether the combined length stays within a limit
            ' set by the bend type.
            If FindParam(201, vParams, vValue, vValue2) Then 'additonal length
                nCode += vValue
                If FindParam(208, vParams, vValue, vValue2) Then 'final elbow type
                    Dim lmax As Short = 1000
                    sText = Mid(sReference, 6, 2)
                    ' The high-rating thresholds of 2500 for KRA and 3200 for KRC are a pair under
                    ' KRC2KRA, so both runs switch at the same physical size.
                    If CurrentRun(1) = "KRA" Then
                        ' vValue2 is reused here as a Boolean for the high-rating test.
                        vValue2 = nRating > 2500
                    Else
                        vValue2 = nRating > 3200
                    End If
                    ' Example: an LC bend on KRA 3200 with a total length of 1300 has lmax 1500
                    ' and gets B; on KRA 2000 the limit stays 1000 and it gets C.
                    If (sText = "LC" And vValue2) Or sText = "FC" Then lmax = 1500
                    If sText = "TC" Or sText = "TD" Then lmax = 2000
                    If nCode <= lmax Then
                        sText = "B"
                    Else : sText = "C"
                    End If
                Else : sText = "A"
                End If
            Else
                ' Each smaller threshold overwrites the previous result, so 1800 gives "20" and
                ' 900 gives "10"; above 3000 none of the tests assign sText.
                If FindParam(208, vParams, vValue, vValue2) Then 'bend degrees
                    If nCode <= 3000 Then sText = "30"
                    If nCode <= 2500 Then sText = "25"
                    If nCode <= 2000 Then sText = "20"
                    If nCode <= 1500 Then sText = "15"
                    If nCode <= 1000 Then sText = "10"
                Else
                    ' The length in hundreds, two digits wide: 1250 gives "12" and 850 gives "08".
                    ' Left keeps two characters when the quotient has three digits.
                    sText = Left(Format(nCode \ 100, "00"), 2)
                End If
            End If
            ' Positions 9 and 10 are replaced; a one-letter code shortens the reference, so
            ' "KRA??LC4ll" becomes "KRA??LC4B".
            sReference = Left(sReference, 8) & sText & Mid(sReference, 11)
        End If
        ' For "0x" templates the digit written is derived from the parameter code itself: the type
        ' bits masked with &H7E00 and a variant number from the &H1E0 bits.
        If Mid(sReference, 9, 2) = "0x" Then
            'type_BYTE
            vValue = (vParams(0) And &H7E00)
            ' The variant bits divided by 32, minus 2: &H60 gives 1, &HC0 gives 4 and &H120 gives
            ' 7.
            nCode = CShort(vParams(0) And &H1E0) / 32 - 2
            ' Variant 1 on type &H200 or &H600 is raised to 2 when parameter 208 is present.
            If nCode = 1 And (vValue = &H200 Or vValue = &H600) Then
                If FindParam(208, vParams, vValue, vValue2) Then 'bend degrees
                    nCode = 2
                End If
            End If
            If (vValue = &H200 And nCode = 7) Or (vValue = &H600 And nCode = 4) Then
                ' Picks the parameter number holding the per-polarity value: 206 for polarity 3,
                ' 207 for 4 (also 41 and 42) and 219 for 5.
                If nPolarity = 5 Then wOneItem = 219 Else wOneItem = 206 + nPolarity - 3
                If FindParam(wOneItem, vParams, vValue, vValue2) Then wOneItem = vValue
                If FindParam(204, vParams, vValue, vValue2) Then wOneItem = vValue - wOneItem
                If FindParam(221, vParams, vValue, vValue2) Then wOneItem = wOneItem + vValue
                ' Example: parameter 204 of 1500, the polarity parameter at 300 and parameter 221
                ' at 0 give 1200, which exceeds 1100 and raises nCode from 7 to 8.
                If wOneItem > 1100 Then nCode += 1
            End If

            If nCode = 8 And vValue = &H600 Then nCode = 3
            ' Positions 9 and 10 become one digit, so "KRA??ER40x" with nCode 7 becomes
            ' "KRA??ER47".
            sReference = Left(sReference, 8) & Format(nCode, "0") & Mid(sReference, 11)
        End If

        ' nCode selects the rating text. -1 means none. 0 means the rating for "??". 1 means the
        ' third profile column for KRB. 2 means the next rating for "!!".
        nCode = -1
        If Mid(sReference, 4, 2) = "??" Then
            If Left(sReference, 3) = "KRB" Then
                nCode = 1 '?? is Byte 1
            Else
                nCode = 0 '?? is Byte 0
            End If
        End If
        If Mid(sReference, 4, 2) = "!!" Then nCode = 2
        If nCode >= 0 Then
            ' A reference with F at position 6 and anything but A at position 7 sets bZF while
            ' TxtRating runs, so that this module's profile routines, if reached through Execute,
            ' choose their alternate tables; bZF is cleared again right after.
            If Mid(sReference, 6, 1) = "F" And Mid(sReference, 7, 1) <> "A" Then
                bZF = True
            End If
            ' The two marks at positions 4 and 5 become the rating text. Example: nCode 0 with
            ' rating 1600 turns "KRA??ER47" into "KRA1600ER47".
            sReference = Left(sReference, 3) & TxtRating(nCode) & Mid(sReference, 6)
            ' For KRB templates ending in "??", the last two characters are replaced by the middle
            ' value in tens. Example: a third value of 130 and middle value of 100 turn
            ' "KRB??FM??" into "KRB0130FM" followed by "10".
            If nCode = 1 And Mid(sReference, 11, 1) = "?" Then sReference = Left(sReference, 9) & TxtRating(10)
            bZF = False
        End If


        ' The "_inv" suffix is removed from the text and recorded instead as parameter 212 in the
        ' parameter array returned through KVar2.
        If Right(sReference, 4) = "_inv" Then
            sReference = Left(sReference, Len(sReference) - 4)
            UpdateParam(212, vParams, 1, 0) 'invert elbows
        End If
        KVar = sReference
        KVar2 = vParams
    End Sub
    ''' <summary>
    ''' Rewrites the dimension text in KVar using the parameter array in KVar2. It renames the
    ''' dimension keys, reorders three-key texts, may replace the z value for type &amp;H1400, and
    ''' prefixes a conductor description.
    ''' </summary>
    Public Sub KR__FinishDim_()
        Dim sDim As String = KVar
        Dim vParams As Object = KVar2
        Dim vValue, vValue2 As Object
        Dim sPart As String
        Dim nPosEnd, p13, nVariant, lStartElement As Short
        ' The type bits of the first parameter decide both the renaming of x to z and whether the
        ' "n=" prefix is written.
        Dim nType As Short = (vParams(0) And &H7E00)

        ' Every key replaced is two characters long, which keeps the positions found with InStr
        ' valid across the renames.
        sDim = Replace(sDim, "l=", "x=")
        sDim = Replace(sDim, "a=", "x=")
        sDim = Replace(sDim, "b=", "y=")

        ' When "c=" exists, y is renamed z and c renamed y, then the comma-led z part is moved
        ' behind y. Example: "a=100,b=200,c=300" becomes "x=100,z=200,y=300", nPosEnd is 13, sPart
        ' is ",z=200", and the result is "x=100,y=300,z=200".
        nPosEnd = InStr(1, sDim, "c=")
        If nPosEnd > 0 Then
            sDim = Replace(sDim, "y=", "z=")
            sDim = Replace(sDim, "c=", "y=")
            p13 = InStr(1, sDim, "z=")
            sPart = Mid(sDim, p13 - 1, nPosEnd - p13)
            sDim = Left(sDim, p13 - 1) & Mid(sDim, nPosEnd) & sPart
        End If

        ' These three types carry their main length under z instead of x.
        If nType = &H200 Or nType = &H600 Or nType = &H1400 Then
            sDim = Replace(sDim, "x=", "z=")
            If nType = &H1400 Then
                p13 = CurrentRun(3)
                If p13 >= 40 Then p13 = 4
                nVariant = (vParams(0) And &H1E0)
                ' Variant &HC0 starts at 85 plus parameter 221, and &HE0 at 100 plus parameter 222
                ' plus 40 for polarity 5; KR__Alim3D_ uses the same formulas for the pt1(2) offset
                ' of this type.
                If nVariant = &HC0 Then
                    If FindParam(221, vParams, vValue, vValue2) Then
                    Else : vValue = 0
                    End If
                    lStartElement = 85 + vValue
                ElseIf nVariant = &HE0 Then
                    If FindParam(222, vParams, vValue, vValue2) Then
                    Else : vValue = 0
                    End If
                    lStartElement = 100 + vValue
                    If p13 = 5 Then lStartElement += 40
                ElseIf nVariant = &H100 Then
                    If FindParam(222, vParams, vValue, vValue2) Then
                    Else : vValue = 0
                    End If
                    ' The profile table is looked up for the current rating; an unlisted rating
                    ' keeps the first row's third value read from KVar(2).
                    Call Execute("_Profiles")
                    lStartElement = KVar(2)
                    For p13 = UBound(KVar) - 2 To 0 Step -3
                        If CurrentRun(2) = KVar(p13) Then
                            lStartElement = KVar(p13 + 2)
                            Exit For
                        End If
                    Next
                    ' Example: a third value of 460 plus parameter 222 of 0 plus 130 gives 590,
                    ' which is capped at 480.
                    lStartElement = lStartElement + vValue + 130 ' origin
                    If lStartElement > 480 Then lStartElement = 480
                End If
                ' When a start offset exists and parameter 200 is present, their sum replaces the
                ' number after "z=" up to the next comma. Example: offset 185 and length 1000 turn
                ' "z=1000,y=40" into "z=1185,y=40".
                If lStartElement > 0 And FindParam(200, vParams, vValue, vValue2) Then
                    lStartElement += vValue
                    p13 = InStr(1, sDim, "z=")
                    nPosEnd = InStr(p13, sDim, ",")
                    If nPosEnd = 0 Then sPart = "" Else sPart = Mid(sDim, nPosEnd)
                    sDim = Left(sDim, p13 + 1) & Format(lStartElement, "0") & sPart
                End If
            End If
        End If
        ' Replace can return Nothing for an empty input, so sDim is normalised before concatenation.
        If sDim Is Nothing Then sDim = ""

        ' Type &HE00, and the types &H5200 to &H5C00 other than codes &H5201 and &H5C01, get no
        ' conductor prefix.
        sPart = "n="
        If nType = &HE00 Then sPart = ""
        If (nType = &H5200 Or nType = &H5400 Or nType = &H5600 Or nType = &H5800 Or nType = &H5A00 Or nType = &H5C00) AndAlso _
                    (vParams(0) <> &H5201S And vParams(0) <> &H5C01S) Then sPart = ""
        If Not sPart = "" Then
            ' The unfolded polarity code is used here, so 41 and 42 get their own texts; any code
            ' not listed gives "?".
            Select Case CurrentRun(3)
                Case 3 : sPart += "3L"
                Case 41 : sPart += "3L+PE"
                Case 42 : sPart += "3L+PEN"
                Case 4 : sPart += "3L+N"
                Case 5 : sPart += "3L+N+PE"
                Case Else : sPart += "?"
            End Select
            ' Example: polarity 5 and "x=1000" give "n=3L+N+PE,x=1000"; an empty dimension text
            ' gives only the prefix without a comma.
            If sDim <> "" Then sPart += ","
            sDim = sPart & sDim
        End If
        KVar = sDim
    End Sub

    ''' <summary>
    ''' Formats a rating-related number as text for KR__FinishRef_. k below 1 gives the run's rating
    ''' in four digits; otherwise the profile table is built into KVar and k selects the next rating
    ''' (2), the third value in four digits (1), or the middle value in tens as two digits (any
    ''' other value, such as 10).
    ''' </summary>
    Private Function TxtRating(ByRef k As Short) As String
        Dim s As String

        Dim nThird, n, nMiddle As Short
        Dim nRating As Short = CurrentRun(2)
        If k < 1 Then
            s = Format(nRating, "0000")
        Else
            Call Execute("_Profiles")
            nThird = KVar(2)
            ' An unlisted rating leaves nMiddle at 0 and nThird at the first row's value.
            For n = UBound(KVar) - 2 To 0 Step -3
                If nRating = KVar(n) Then
                    nMiddle = KVar(n + 1)
                    nThird = KVar(n + 2)
                    Exit For
                End If
            Next
            ' Example with the plain KRA table: rating 1000 and k = 2 give "1250"; for the last
            ' row there is no next entry and the rating's own value is formatted.
            If k = 2 Then
                If n + 3 <= UBound(KVar) Then nRating = KVar(n + 3)
                s = Format(nRating, "0000")
            ElseIf k = 1 Then
                s = Format(nThird, "0000")
            Else : s = Format(nMiddle \ 10, "00")
            End If
        End If
        TxtRating = s

    End Function

    ''' <summary>
    ''' Draws the end piece of a run. retract and height are returned by reference for the caller's
    ''' following geometry, and the coordinate system is left moved forward by retract.
    ''' </summary>
    Public Sub KR_Begin3D(ByRef retract As Short, ByRef height As Short, ByVal begin As Boolean, ByVal binv As Boolean)
        Dim objBR As AcadBlockReference

        ' With begin True the choice is inverted, so binv False gives devsnap1 here; KR_End3D does
        ' not invert, so the same binv gives devsnap2 at the far end.
        If begin Then binv = Not binv
        If binv Then
            Call Insert("devsnap1", PT000, 50, 180)
        Else
            Call Insert("devsnap2", PT000, 50, 180)
        End If

        objBR = Insert("KR_ending", PT000, 1, 0)
        Call Dev_3D.ExplodeStretch(objBR, True, False, "0")
        ' retract and height are read back from KVar and KVar2(1) after the explode, so they must
        ' be read before any other call writes those variables.
        retract = KVar
        height = KVar2(1)
        ' Moving by retract lets callers start their profile where the end piece stops.
        Call UCS("TRANSX", retract)

    End Sub
    ''' <summary>
    ''' Closes a run: the end block is inserted turned 180 and exploded with the second flag True,
    ''' then the snap block is chosen from binv without inversion.
    ''' </summary>
    Public Sub KR_End3D(ByVal binv As Boolean)
        Dim objBR As AcadBlockReference

        objBR = Insert("KR_ending", PT000, 1, 180)
        Call Dev_3D.ExplodeStretch(objBR, True, True, "0")
        If binv Then
            Call Insert("devsnap1", PT000, 50, 0)
        Else
            Call Insert("devsnap2", PT000, 50, 0)
        End If

    End Sub

    ''' <summary>
    ''' Draws a straight segment from the parameter array in KVar. Plain types get one profile
    ''' between two end pieces, with an extra "F" profile when bZF is set; type &amp;H1C00 places a
    ''' block at mid-length and splits the profile around it, or turns back at that block.
    ''' </summary>
    Public Sub KR__Straight3D_()
        Dim nCode As Short
        Dim vParams As Object
        Dim retract, nLowBits, nLength, attRetract, nShift, height As Short
        Dim vValue2, limit, vValue As Object
        Dim objBR As AcadBlockReference
        Dim sSuffix As String
        Dim sBlock As String
        Dim sRun As String
        Dim pos(2) As Double
        Dim bIsOriginal As Boolean
        Dim bTurnBack As Boolean, binv As Boolean

        vParams = KVar
        nCode = vParams(0)
        bIsOriginal = False
        ' Parameter 218 with a positive value marks the original orientation, which then drives
        ' binv and the snap-block choice at both ends.
        If FindParam(218, vParams, vValue, limit) Then
            If vValue > 0 Then bIsOriginal = True
        End If
        binv = bIsOriginal

        Dim nType As Integer = (nCode And &H7E00)
        bTurnBack = False
        nLowBits = nCode And &H1F
        ' Low bits 6, or the full code &H1D62, turn on the F profile.
        If nLowBits = 6 Or nCode = &H1D62 Then
            bZF = True
        End If
        FindParam(200, vParams, vValue, vValue2)
        ' A missing parameter 200 leaves vValue unassigned, so nLength ends up 0.
        nLength = vValue

        Call KR_Begin3D(retract, height, True, bIsOriginal)
        If Not nType = &H1C00 Then
            ' The F profile runs from 150 to 150 before the far end. Example: length 2000 and
            ' retract 50 put the UCS at 50, the move adds 100, and the F profile is 1700 long;
            ' PUSH and POP restore the coordinate system.
            If bZF Then
                Call UCS("PUSH")
                Call UCS("TRANSX", 150 - retract)
                Call Dev_3D.InsertProfile(nLength - 300, binv, "F")
                Call UCS("POP")
            End If
            ' The main profile spans the length minus both end pieces, for example 2000 − 2 × 50 =
            ' 1900.
            Call Dev_3D.InsertProfile(nLength - retract - retract, binv)
        Else
            ' The UCS already stands at retract, so this puts the block at mid-length; length 3000
            ' and retract 50 give 1450.
            pos(0) = nLength / 2 - retract
            pos(1) = 0
            pos(2) = 0
            sRun = CurrentRun(1)
            ' The variant bits choose the block; &H60 also makes the segment turn back, and &H160
            ' turns on bZF and shifts the block by 100 either way.
            Select Case nCode And &H1E0
                Case &H60
                    sBlock = "KR_atn"
                    bTurnBack = True
                Case &H80
                    sBlock = "KR_atp"
                Case &H120
                    sBlock = "KR_ato"
                Case &H160
                    sBlock = "KR_aru"
                    bZF = True
                    ' Low bits 1 shift the &H160 block forward by 100, anything else back by 100.
                    If nLowBits = 1 Then nShift = 100 Else nShift = -100
                Case Else 'basic atenuator
                    sBlock = "KR_adb"
                    sSuffix = "_DB"
            End Select
            pos(0) += nShift
            objBR = Insert(sBlock, pos, 1, 0)
            If Not objBR Is Nothing And Not Right(sBlock, 1) = "0" Then
                ' Only the default case sets sSuffix, so the "_DB" suffix is present only while
                ' this insert is exploded. The run name is restored afterwards in every case.
                CurrentRun(1) = CurrentRun(1) + sSuffix
                Call Dev_3D.ExplodeStretch(objBR, True, False, "0")
                CurrentRun(1) = Left(CurrentRun(1), 3)
            End If
            CurrentRun(1) = sRun
            ' For code &H1D01, bZF is cleared before the first half and set again after it; for
            ' &H1D02 it is cleared after the first half.
            If nCode = &H1D01 Then bZF = False
            ' attRetract is taken from KVar as left by the insert and explode above. Example:
            ' length 3000, retract 50, attRetract 100, shift 100 gives halves of 1450 and 1250
            ' with 200 between, which is 2900 = 3000 − 2 × 50.
            attRetract = KVar
            limit = nLength / 2 - retract - attRetract + nShift
            Call Dev_3D.InsertProfile(limit, binv)
            ' The coordinate system jumps over the block, whose half-length is attRetract on each
            ' side, so the second half starts where the block ends.
            Call UCS("TRANSX", attRetract + attRetract) 'move the coordinate system for next segment
            If nCode = &H1D01 Then bZF = True
            If nCode = &H1D02 Then bZF = False
            ' For the turning variant the UCS is moved to the far end, turned 180, a new end piece
            ' and profile are drawn back toward the block, and the UCS is turned back and moved to
            ' the far end again.
            If bTurnBack Then
                'retract to go the other direction and add more straight
                Call UCS("TRANSX", nLength / 2 - attRetract)
                Call UCS("ROTZ", , 180, 0)
                Call KR_Begin3D(retract, height, True, bIsOriginal)
                Call Dev_3D.InsertProfile(nLength / 2 - retract - attRetract, binv)
                Call UCS("ROTZ", , 180, 0)
                Call UCS("TRANSX", nLength / 2 - retract - attRetract)
            Else
                ' The second half subtracts the shift that the first half added, so both halves
                ' together stay at nLength minus the end pieces and the block.
                Call Dev_3D.InsertProfile(nLength / 2 - retract - attRetract - nShift, binv)
            End If
        End If
        ' Steps past the last end-piece distance so KR_End3D is placed at the run's far end.
        Call UCS("TRANSX", retract)
        ' With bTurnBack the second KR_Begin3D already drew the end piece, so no end piece is added
        ' here.
        If Not bTurnBack Then Call KR_End3D(bIsOriginal)
        ' bZF is reset on exit, so a later table lookup does not see the alternate profile tables.
        bZF = False
    End Sub

    ''' <summary>
    ''' Draws an elbow: one path leg with end pieces at both ends, plus a second leg for type
    ''' &amp;H2C00 and an extra block when the low bits are 3. PUSH, POP+PUSH and FORGET keep each
    ''' leg starting from the same saved coordinate system.
    ''' </summary>
    Public Sub KR__Elbow3D_()
        Dim nType As Short
        Dim nLowBits, retract As Short
        Dim nVariant, height, nMiddle As Short
        Dim vParams As Object
        Dim vValue, vPath As Object
        Dim vValue2 As Object
        Dim binv, bIsOriginal As Boolean
        Dim objBR As AcadBlockReference
        Dim pos(2) As Double

        vParams = KVar
        nType = vParams(0) And &H7E00
        nVariant = vParams(0) And &H1E0
        bIsOriginal = False
        If FindParam(218, vParams, vValue, vValue2) Then
            If vValue > 0 Then
                bIsOriginal = True
            End If
        End If
        binv = bIsOriginal
        nLowBits = vParams(0) And &H1F
        ' Low bits 1 or 4 turn on the F profile, which follows the same path trimmed by 150 at
        ' both ends.
        If nLowBits = 1 Or nLowBits = 4 Then
            bZF = True
        End If
        Call KR_Begin3D(retract, height, True, bIsOriginal)
        If bZF Then
            Call UCS("PUSH")
            Call UCS("TRANSX", 150 - retract)
            vPath = Dev_3D.GetPathFromParams(vParams, 150, 150, 1)
            Call Dev_3D.InsertProfile(vPath, binv, "F")
            Call UCS("POP")
        End If
        Call UCS("PUSH")
        ' The leg-1 path is trimmed by retract at both ends so it fits between the two end pieces.
        vPath = Dev_3D.GetPathFromParams(vParams, retract, retract, 1)
        Call Dev_3D.InsertProfile(vPath, binv)
        Call UCS("TRANSX", retract)
        Call KR_End3D(bIsOriginal)
        ' The second leg starts from the saved start position (POP+PUSH) and gets its own end
        ' piece.
        If nType = &H2C00 Then
            Call UCS("POP+PUSH")
            vPath = Dev_3D.GetPathFromParams(vParams, retract, retract, 2)
            Call Dev_3D.InsertProfile(vPath, binv)
            Call UCS("TRANSX", retract)
            Call KR_End3D(bIsOriginal)
            If nLowBits = 3 Then
                ' The middle value of the current rating is taken from the profile table; an
                ' unlisted rating leaves it at 0.
                Call Execute("_Profiles")
                For n As Integer = UBound(KVar) - 2 To 0 Step -3
                    If KVar(n) = CurrentRun(2) Then
                        nMiddle = KVar(n + 1)
                        Exit For
                    End If
                Next
                FindParam(202, vParams, vValue, vValue2)
                ' The KR_td insert is placed from parameter 202 and the middle profile value. For
                ' example, a middle value of 100 gives a y shift of (100 − 150) / 2 = −25. An
                ' unlisted rating leaves nMiddle at 0.
                pos(0) = -vValue - nMiddle / 2
                pos(1) = (nMiddle - 150) / 2
                pos(2) = 0
                If nVariant = &H20 Then 'rotate 180 degrees to make elbow correct
                    Call UCS("ROTX", , 180)
                End If
                objBR = Insert("KR_td", pos, 1, 0)
                Call Dev_3D.ExplodeStretch(objBR, True, False, "!W")
            End If
        End If
        ' FORGET drops the saved coordinate system from the PUSH calls, and bZF is reset for the
        ' next caller.
        Call UCS("FORGET")
        bZF = False

    End Sub

    ''' <summary>
    ''' Draws a feed or branch unit from the parameter array in KVar: a close block for type
    ''' &amp;HE00, a damper end for type &amp;H1000, or otherwise a profile with connection bars
    ''' whose positions come from the rating's profile values, polarity and parameters 220, 221 and
    ''' 222. The direction (bFlip) decides whether the profile is drawn from the start or after
    ''' moving to the far end and turning 180 degrees.
    ''' </summary>
    Public Sub KR__Alim3D_()
        Dim nType, nVariant, nLowBits As Short
        Dim vParams As Object
        Dim retract, height As Short
        Dim endRetract, nRating, nBarFlags, nPolarity, nKTRating, p33, nMiddle, nThird, nLength As Short
        Dim pt1(2) As Short
        Dim sngValue(4) As Double
        Dim vValue, vValue2 As Object
        Dim sBlock As String
        Dim sngMathValue As Double
        Dim bFlip, bElbows As Boolean
        Dim bIsOriginal, bIsBarLess, bSide, bInv As Boolean
        Dim objBR As AcadBlockReference
        Dim sRun As String

        vParams = KVar
        nType = vParams(0) And &H7E00
        nVariant = vParams(0) And &H1E0
        nLowBits = vParams(0) And &H1F
        nRating = CurrentRun(2)
        nPolarity = CurrentRun(3)
        If nPolarity >= 40 Then nPolarity = 4
        bIsOriginal = False
        If FindParam(218, vParams, vValue, vValue2) Then
            If vValue > 0 Then
                bIsOriginal = True
            End If
        End If
        bElbows = bIsOriginal
        If nType = &HE00 Then 'close branch
            objBR = Insert("KR_close", PT000, 1, 0)
            If Not objBR Is Nothing Then
                Call Dev_3D.ExplodeStretch(objBR, True, False, "0")
            End If
        ElseIf nType = &H1000 Then 'control damper retract
            pt1(0) = 0
            pt1(1) = 0
            If CurrentRun(1) = "KRC" Then
                nKTRating = KRC2KRA(nRating, True)
            Else : nKTRating = nRating
            End If
            ' The damper end is drawn with a KTA rating: KRC 6300 becomes KRA 5000 through KRC2KRA
            ' and is then capped at 4000.
            If nKTRating = 5000 Then nKTRating = 4000
            endRetract = 180
        Else
            ' sngValue(0) to (2) take parameters 220, 222 and 221 and stay 0 when a parameter is
            ' absent.
            If FindParam(220, vParams, vValue, vValue2) Then
                sngValue(0) = vValue
            End If
            If FindParam(222, vParams, vValue, vValue2) Then
                sngValue(1) = vValue
            End If
            If FindParam(221, vParams, vValue, vValue2) Then
                sngValue(2) = vValue
            End If
            ' vValue holds what the lookups above left in it; above 240, the parameter 221 spacing
            ' is halved and sngValue(3) set to −30.
            If vValue > 240 Then
                sngValue(2) = sngValue(2) / 2
                sngValue(3) = -30
            End If

            ' The profile table is scanned for the rating's middle and third values; an unlisted
            ' rating leaves both at 0.
            Call Execute("_Profiles")
            For p33 = UBound(KVar) - 2 To 0 Step -3
                If nRating = KVar(p33) Then
                    nMiddle = KVar(p33 + 1)
                    nThird = KVar(p33 + 2)
                    Exit For
                End If
            Next
            ' pt1 is (position along the run, bar offset, bar extent); the −50 bar offset is what
            ' later triggers the bar drawing.
            pt1(1) = -50
            pt1(2) = nThird
            ' Without parameter 208 the unit is barless, and a flange or cable block name is
            ' chosen for some types.
            If Not FindParam(208, vParams, vValue, vValue2) Then
                bIsBarLess = True 'barless
                If nType = &H200 Or nType = &H600 Then
                    sBlock = "KR_flng"
                ElseIf nType = &H800 Then
                    sBlock = "KR_cbl"
                    ' The cable block size steps with the third value: 130 gives "KR_cbl600" and
                    ' 300 gives "KR_cbl900".
                    If nThird <= 90 Then
                        sBlock = sBlock & "400"
                    ElseIf nThird <= 150 Then
                        sBlock = sBlock & "600"
                    ElseIf nThird <= 270 Then
                        sBlock = sBlock & "800"
                    Else : sBlock = sBlock & "900"
                    End If
                End If
            End If

            ' For types &H200 and &H800 the position along the run also becomes endRetract for the
            ' profile path. Variant &HA0 uses 85 (125 for polarity 5) plus parameter 222, &H120
            ' uses the third value plus 100 capped at 370, and other variants 156.
            If nType = &H200 Or nType = &H800 Then
                If nVariant = &HA0 Then
                    If nPolarity < 5 Then
                        sngMathValue = 85 + sngValue(1)
                    Else
                        sngMathValue = 125 + sngValue(1)
                    End If
                ElseIf nVariant = &H120 Then
                    sngMathValue = nThird + 100
                    If sngMathValue > 370 Then sngMathValue = 370
                    ' Example: polarity 4 and parameter 222 of 10 give 3 × 42 + 2 × 10 + 80 = 226.
                    pt1(2) = (nPolarity - 1) * 42 + (nPolarity - 2) * sngValue(1) + 80
                Else
                    sngMathValue = 156
                End If
                pt1(0) = sngMathValue
                endRetract = sngMathValue
                bSide = nVariant = &HA0 Or nVariant = &H120
            End If
            If nType = &H600 Then
                If nVariant = &H60 Then
                    If bIsBarLess Then
                        sngMathValue = 50
                    Else : sngMathValue = 80
                    End If
                    ' Variant &H60 sits 50 past the middle value when barless, or 80 with bars.
                    pt1(0) = nMiddle + sngMathValue
                Else
                    pt1(0) = nThird + 50

                    If nVariant = &HA0 Then 'rear
                        sngMathValue = sngValue(2) + 30
                        pt1(2) = nMiddle + sngMathValue
                    Else
                        ' Example: polarity 3 and parameter 222 of 0 give 2 × 36 + 0 + 80 = 152.
                        pt1(2) = (nPolarity - 1) * 36 + (nPolarity - 2) * sngValue(1) + 80
                        sngMathValue = (nThird - nMiddle) / 2
                    End If
                End If
                bSide = nVariant = &HC0
            End If

            ' For type &H1400 the bar extent and side flag follow the same variant rules that
            ' KR__FinishDim_ applies to its z value.
            If nType = &H1400 Then
                If nVariant = &H100 Then
                    ' Example: polarity 5 and parameter 222 of 10 give 4 × 42 + 3 × 10 + 80 = 278.
                    pt1(0) = (nPolarity - 1) * 42 + (nPolarity - 2) * sngValue(1) + 80
                    sngMathValue = nThird + sngValue(1) + 130
                    If sngMathValue > 480 Then sngMathValue = 480
                    pt1(2) = sngMathValue
                Else
                    pt1(0) = nThird + 50
                    If nVariant = &HC0 Then
                        sngMathValue = 85 + sngValue(2)
                    Else
                        sngMathValue = 100 + sngValue(1)
                        If nPolarity = 5 Then sngMathValue += 40
                    End If
                    pt1(2) = sngMathValue
                End If
                bSide = nVariant = &HE0 Or nVariant = &H100
                If nVariant = &HE0 Then
                    sngMathValue = 40
                Else : sngMathValue = 30
                End If
                ' sngValue(4) is a base of 40 or 30, minus half the bar extent, plus half the
                ' matching spacing. Example: variant &HC0 with parameter 221 of 20 gives an extent
                ' of 105, so 30 − 52.5 + 10 = −12.5.
                sngMathValue -= pt1(2) / 2
                If bSide Then
                    sngValue(4) = sngValue(1) / 2 + sngMathValue
                Else
                    sngValue(4) = sngValue(2) / 2 + sngMathValue
                End If
                If nVariant = &H100 Then sngValue(4) = -sngValue(4)
            End If

            ' With bars, the bar offset is moved further by half the spacing: parameter 221 for
            ' side bars, 222 otherwise.
            If Not bIsBarLess Then 'center bars
                If bSide Then
                    pt1(1) -= sngValue(2) / 2
                Else : pt1(1) -= sngValue(1) / 2
                End If
            End If
        End If ' ctrl damper

        ' A missing parameter 200 gives length 0, and the snap block is then inserted instead of
        ' an end piece and profile.
        If FindParam(200, vParams, vValue, vValue2) Then
            nLength = vValue
        Else : nLength = 0
        End If
        ' Low bits 1, 3, 4, 7 and 8 draw from the far end; any other value, such as 2, draws from
        ' the start.
        bFlip = nLowBits <> 1 And nLowBits <> 3 And nLowBits <> 4 And nLowBits <> 7 And nLowBits <> 8
        If bFlip Then
            If nLength > 0 Then
                Call KR_Begin3D(retract, height, True, bIsOriginal)
                vValue = Dev_3D.GetPathFromParams(vParams, retract, endRetract, 1)
                Call Dev_3D.InsertProfile(vValue, bElbows)
            Else
                Insert("devsnap1", PT000, 50, 180)
            End If
        Else
            ' Types &H1000 and &H200 first move to the far end of the length before turning 180
            ' degrees.
            If (nType = &H1000 Or nType = &H200) Then
                UCS("TRANSX", nLength, 0, 0)
            End If
            UCS("ROTZ", , 180, 0)
            If nLength > 0 Then
                Call KR_Begin3D(retract, height, False, bIsOriginal)
                vValue = Dev_3D.GetPathFromParams(vParams, endRetract, retract, 1)
                ' From the far end the path is reversed (endRetract first) and the elbow flag
                ' inverted to keep the same orientation.
                Call Dev_3D.InsertProfile(vValue, Not bElbows)
            Else
                Insert("devsnap2", PT000, 50, 180)
            End If
        End If ' straight

        ' The close and damper branches never change pt1(1) from 0, so they draw no bars.
        If Not pt1(1) = 0 Then
            If bFlip Then
                UCS("PUSH+ROTX", , 180)
            End If
            ' nBarFlags uses 8 for a quarter-turned or mirrored bar set and 4 for side bars; the
            ' toggles below flip the 8 and leave the 4.
            nBarFlags = 0
            If nType = &H200 Or nType = &H800 Then
                UCS("TRANSX", pt1(0))
                If nVariant = &H120 Then UCS("ROTX", , 90, 0)
                If Not bIsOriginal Then
                    UCS("ROTX", , 180, 0)
                End If
            End If
            If nType = &H600 Then
                ' The bar offset is negative here, so p33 starts positive; parameter 204 adds to
                ' it before the UCS moves.
                p33 = -pt1(1)
                If FindParam(204, vParams, vValue, vValue2) Then p33 += vValue
                UCS("TRANSX", p33)
                ' Low bits 8, 10, 3 or 6 turn the bars 90 degrees about Z and set flag 8; other
                ' values turn −90 and mirror about X.
                If nLowBits = 8 Or nLowBits = 10 Or nLowBits = 3 Or nLowBits = 6 Then 'rotate 90
                    UCS("ROTZ", , 90, 0)
                    nBarFlags += 8
                Else
                    UCS("ROTZ", , -90, 0)
                    UCS("ROTX", , 180, 0)
                End If
                If nVariant = &H60 Then
                    UCS("TRANSX", pt1(0) - nMiddle / 2)
                Else
                    ' The bars are centred between the middle and bar-extent values; variants
                    ' &H140 and &HC0 move the other way and toggle flag 8.
                    sngMathValue = (pt1(2) - nMiddle) / 2
                    If nVariant = &H140 Or nVariant = &HC0 Then
                        sngMathValue = -sngMathValue
                        ' This toggles bit 8 of nBarFlags without touching bit 4.
                        If nBarFlags And 8 Then nBarFlags -= 8 Else nBarFlags += 8
                    End If
                    If Not nVariant = &HC0 Then
                        UCS("TRANSX", sngMathValue)
                    End If
                    UCS("TRANSZ", pt1(0) - nThird / 2)
                    UCS("ROTY", , 90, 0)
                End If
                ' The original orientation toggles flag 8 once more, after the variant handling.
                If bIsOriginal Then
                    If nBarFlags And 8 Then nBarFlags -= 8 Else nBarFlags += 8
                End If
            End If
            If nType = &H1400 Then
                UCS("TRANSX", pt1(2) / 2)
                If Not nVariant = &H100 Then
                    If nLowBits = 3 Or nLowBits = 6 Then 'rotate 90
                        UCS("ROTY", , 90, 0)
                        nBarFlags += 8
                    Else
                        UCS("ROTY", , -90, 0)
                        UCS("ROTX", , 180, 0)
                    End If
                    UCS("TRANSX", pt1(0) - nThird / 2)
                Else
                    ' For variant &H100, low bits 8 or 10 leave flag 8 clear, while other values
                    ' mirror about X and set it.
                    If nLowBits = 8 Or nLowBits = 10 Then
                        UCS("ROTY", , -90, 0)
                    Else
                        UCS("ROTY", , 90, 0)
                        UCS("ROTX", , 180, 0)
                        nBarFlags += 8
                    End If
                    UCS("ROTZ", , 90, 0)
                    UCS("TRANSX", pt1(0) - nMiddle / 2)
                End If
                If bIsOriginal Then
                    If nBarFlags And 8 Then nBarFlags -= 8 Else nBarFlags += 8
                End If
            End If
            ' Side bars are added after the flag 8 toggles, which leave the 4 alone.
            If bSide Then nBarFlags += 4
            Call Dev_3D.MakeBars(vParams, pt1, sngValue, nBarFlags)
            ' sBlock is set in the barless branch alone; the block is exploded with "_FLNG"
            ' appended to the run name, and the name is cut back to its first three letters.
            If Not sBlock Is Nothing Then
                objBR = Insert(sBlock, PT000, 1, 0)
                CurrentRun(1) += "_FLNG"
                If Not objBR Is Nothing Then
                    Call Dev_3D.ExplodeStretch(objBR, True, False, "0")
                End If
                CurrentRun(1) = Left(CurrentRun(1), 3)
            End If
            If bFlip Then Call UCS("POP")
        End If 'bars
        ' The damper end is drawn as a KTA run: CurrentRun(1) and (2) are switched to KTA and the
        ' converted rating for KT_Begin3D and restored afterwards, and its direction flag combines
        ' bFlip and the original orientation.
        If nType = &H1000 Then
            UCS("TRANSX", endRetract)
            UCS("PUSH+ROTZ", , 180, 0)
            sRun = CurrentRun(1)
            CurrentRun(1) = "KTA"
            CurrentRun(2) = nKTRating
            bInv = bFlip
            If bIsOriginal Then bInv = Not bInv
            Call Cat_KT.KT_Begin3D(endRetract, height, bInv, 0)
            CurrentRun(1) = sRun
            CurrentRun(2) = nRating
            Call UCS("POP")
        End If
    End Sub

    ''' <summary>
    ''' Codes &amp;H5202 and &amp;H5C01 turn on bZF while Dev_3D.Insert3D runs; the flag is reset
    ''' afterwards.
    ''' </summary>
    Public Sub KR__Insert3D_()
        Dim nCode As Short = KVar(0)
        If nCode = &H5202 Or nCode = &H5C01 Then bZF = True
        Call Dev_3D.Insert3D()
        bZF = False
    End Sub
    Public Sub KR__TapOff3D_()
        Call Dev_3D.Insert3D()
    End Sub

    ''' <summary>
    ''' For code &amp;H5202, the code &amp;H5C01 is looked up with FindUdev and, when that returns
    ''' 0, inserted as a second device with the same orientation flag.
    ''' </summary>
    Public Sub KR__FinishDev_()
        Dim nCode As Short
        Dim vParams As Object = KVar
        nCode = vParams(0)
        Dim vDev, vValue, vValue2 As Object
        Dim bIsOriginal As Boolean = False
        If FindParam(218, vParams, vValue, vValue2) Then
            If vValue > 0 Then
                bIsOriginal = True
            End If
        End If
        If nCode = &H5202 Then
            nCode = &H5C01
            vDev = {nCode}
            If FindUdev(nCode, vDev) = 0 Then
                Dev_3D.InsertDev3D(vDev, bIsOriginal)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the support text for a finished reference from the fields in KVar: two leg lengths
    ''' with their tube directions, a third length, width, height, two slopes and two further
    ''' values. Each support is "S" with a four-digit distance followed by a five-character group,
    ''' and a leg can be chained by writing its length and tube direction first.
    ''' </summary>
    Public Sub KR__Supports_()
        ' Characters 8 and 9 of the finished reference give the piece type, so "KRA1600ET412"
        ' gives "ET".
        Dim sType As String = Mid(KVar(0), 8, 2)
        Dim tube0, tube1, sTube, sOut As String
        Dim nLen1 As Short = KVar(1)
        tube0 = KVar(2)
        Dim nLen2 As Short = KVar(3)
        tube1 = KVar(4)
        Dim p42 As Short = KVar(5)
        Dim nWidth As Short = KVar(6)
        Dim nHeight As Short = KVar(7)
        Dim nSlope1 As Short = KVar(8)
        Dim nSlope2 As Short = KVar(9)
        Dim pe0, pe1 As Short
        pe0 = KVar(10)
        pe1 = KVar(11)
        Dim nInner1, nInner2, nInner3 As Short
        Dim sSuffix As String = "+UDLR"
        ' On a level straight, lengths of 501 to 1000 get one support at mid-length, longer ones
        ' two supports, and 500 or less none. Example: 800 gives "S0400+UDLR".
        If (sType = "ET" Or sType = "FT") And nLen1 > 0 Then
            ' Values of nSlope1 between −9 and 9 take the first branch; otherwise the sign decides.
            If Math.Abs(nSlope1) < 10 Then
                If nLen1 > 500 And nLen1 <= 1000 Then
                    sOut = "S" & Format(nLen1 / 2, "0000") & sSuffix
                ElseIf nLen1 > 1000 Then
                    If nLen1 <= 2000 Then
                        p42 = 250
                    Else
                        ' Above 2000 the two supports are kept 1500 apart and centred: 3000 gives
                        ' supports at 750 and 2250; up to 2000 they sit 250 from each end.
                        p42 = (nLen1 - 1500) / 2
                    End If
                    sOut = "S" & Format(p42, "0000") & sSuffix & "S" & Format(nLen1 - p42, "0000") & sSuffix
                End If
            Else
                If nLen1 >= 2000 Then
                    ' Only runs of 2000 or more get a support, placed 700 from the end chosen by
                    ' the sign of nSlope1.
                    If nSlope1 > 0 Then p42 = nLen1 - 700 Else p42 = 700
                    sOut = "S" & Format(p42, "0000") & sSuffix
                End If
            End If
        End If
        ' Level units of these types get one support: RU at mid-length, the others a fixed "Bcwh"
        ' entry.
        If (sType = "DB" Or sType = "TN" Or sType = "TP" Or sType = "TO" Or sType = "RU") And nLen1 > 0 Then
            If Math.Abs(nSlope1) < 10 Then
                If sType = "RU" Then
                    p42 = nLen1 / 2
                    ' When entries 3 and 4 of the nested array in KVar(12) are within 1, the RU
                    ' support is shifted by 30 times entry 5.
                    If Math.Abs(KVar(12)(3) - KVar(12)(4)) < 1 Then
                        p42 += KVar(12)(5) * 30
                    End If
                    sOut = "S" & Format(p42, "0000") & sSuffix
                Else
                    sOut = "Bcwh " & sSuffix
                End If
            End If
        End If
        ' Two-leg bends need both legs non-zero. Inner lengths subtract half the width for LP and
        ' FP or half the height for LC and FC from each leg.
        If (sType = "LP" Or sType = "LC" Or sType = "FP" Or sType = "FC") And nLen1 > 0 And nLen2 > 0 Then
            If Math.Abs(nSlope1) < 10 And Math.Abs(nSlope2) < 10 Then
                If sType = "LP" Or sType = "FP" Then
                    nInner1 = nLen1 - nWidth / 2
                    nInner2 = nLen2 - nWidth / 2
                    ' Example: LP legs 400 and 600 with width 200 give inner lengths 300 and 500;
                    ' 500 exceeds 300, so a corner support is written with a direction mark taken
                    ' from tube0.
                    If nInner1 > 300 Or nInner2 > 300 Or nHeight > 190 Then
                        sOut = "S" & Format(nLen1, "0000")
                        If Left(tube0, 1) = "R" Then sOut += ">UDLR" Else sOut += "<UDLR"
                    End If
                    ' Inner lengths of 800 or more add a support 250 into the first leg, or 250
                    ' before the end of the second leg, which is reached by chaining the first
                    ' leg.
                    If nInner1 >= 800 Then sOut += "S0250" & sSuffix
                    If nInner2 >= 800 Then sOut += "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nLen2 - 250, "0000") & sSuffix
                Else
                    nInner1 = nLen1 - nHeight / 2
                    nInner2 = nLen2 - nHeight / 2
                    If nInner1 > 350 Or nInner2 > 350 Or nHeight > 190 Then
                        sOut = "S" & Format(nLen1, "0000")
                        If Left(tube0, 1) = "U" Then sOut += "^UDLR" Else sOut += "vUDLR"
                    End If
                    If nInner1 >= 700 Then sOut += "S0250" & sSuffix
                    If nInner2 >= 700 Then sOut += "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nLen2 - 250, "0000") & sSuffix
                End If
            Else
                ' For sloped bends the slope-2-up and slope-1-down test comes second, and when it
                ' matches it replaces what the first test wrote.
                If sType = "LP" Or sType = "FP" Then
                    nInner1 = nLen1 - nWidth / 2
                    nInner2 = nLen2 - nWidth / 2
                    If nSlope2 <= -10 Then
                        sOut = "S" & Format(nInner1 - 70, "0000") & sSuffix
                        If nInner1 > 800 Then sOut += "S0250" & sSuffix
                    ElseIf nSlope1 >= 10 Then
                        sOut = "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nWidth / 2 + 70, "0000") & sSuffix
                        If nInner2 > 800 Then sOut += "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nLen2 - 300, "0000") & sSuffix
                    End If
                    If nSlope2 >= 10 Then
                        sOut = "S" & Format(nLen1, "0000")
                        If Left(tube0, 1) = "R" Then sOut += "+udL " Else sOut += "+ud R"
                        If nInner1 >= 800 Then sOut += "S0250" & sSuffix
                    ElseIf nSlope1 <= -10 Then
                        sOut = "S" & Format(nLen1, "0000") & tube0
                        If Left(tube0, 1) = "R" Then sOut += "+udL " Else sOut += "+ud R"
                        If nInner2 >= 800 Then sOut += "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nLen2 - 250, "0000") & sSuffix
                    End If
                Else
                    nInner1 = nLen1 - nHeight / 2
                    nInner2 = nLen2 - nHeight / 2
                    If nSlope2 <= -10 Then
                        If nInner1 < 800 Then
                            sOut = "S" & Format(nInner1 - 30, "0000") & sSuffix
                        Else : sOut = "S0250" & sSuffix & "S" & Format(nInner1 - 70, "0000") & sSuffix
                        End If
                    ElseIf nSlope1 >= 10 Then
                        If nInner2 < 800 Then
                            sOut = "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nHeight / 2 + 30, "0000") & sSuffix
                        Else : sOut = "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nHeight / 2 + 70, "0000") & sSuffix & "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nLen2 - 250, "0000")
                        End If
                    End If
                    If nSlope2 >= 10 Then
                        sOut = "S" & Format(nLen1, "0000")
                        If Left(tube0, 1) = "U" Then sOut += "+ Dlr" Else sOut += "+U lr"
                        If nInner1 >= 700 Then sOut += "S0250" & sSuffix
                    ElseIf nSlope1 <= -10 Then
                        sOut = "S" & Format(nLen1, "0000") & tube0
                        If Left(tube0, 1) = "U" Then sOut += "+ Dlr" Else sOut += "+U lr"
                        If nInner2 >= 700 Then sOut += "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nLen2 - 250, "0000") & sSuffix
                    End If
                End If
            End If
        End If
        ' Tee bends need both legs and the third length positive; level ones get one corner
        ' support whose group depends on tube0's first letter.
        If (sType = "TC" Or sType = "TD") And nLen1 > 0 And nLen2 > 0 And p42 > 0 Then
            sTube = Left(tube0, 1)
            sOut = "S" & Format(nLen1, "0000")
            If Math.Abs(nSlope1) < 10 And Math.Abs(nSlope2) < 10 Then
                If sTube = "L" Then sOut += "+ D!R"
                If sTube = "R" Then sOut += "+ DL "
                If sTube = "U" Then sOut += "^ DLR"
                If sTube = "D" Then sOut += "vU LR"
            Else
                If nSlope2 <= -10 Then
                    If sType = "TD" Then
                        ' Example: height 200 on a 1000 first leg puts the TD support at 1000 −
                        ' 100 − 30 = 870 and the TC support at 1000 + 100 + 70 = 1170.
                        sOut = "S" & Format(nLen1 - nHeight / 2 - 30, "0000") & sSuffix
                    Else
                        sOut = "S" & Format(nLen1 + nHeight / 2 + 70, "0000") & sSuffix
                    End If
                ElseIf nSlope2 >= 10 Then
                    If sTube = "U" Then sOut += "+ Dlr"
                    If sTube = "D" Then sOut += "+U lr"
                    If sTube = "R" Then sOut += "+udL "
                    If sTube = "L" Then sOut += "+ud R"
                End If
            End If
        End If
        If (sType = "ZP" Or sType = "ZC") And nLen1 > 0 And nLen2 > 0 And p42 > 0 Then
            ' The inner length of the second leg subtracts the full width for ZP or the full
            ' height for ZC.
            If sType = "ZP" Then nInner2 = nLen2 - nWidth Else nInner2 = nLen2 - nHeight
            sOut = "S" & Format(nLen1, "0000")
            If Math.Abs(nSlope2) >= 10 Or nSlope1 <= -10 Or pe0 >= 10 Then
                If nSlope2 <= -10 Or (Math.Abs(nSlope2) < 10 And pe0 >= 10) Then
                    sOut = sOut & tube0 & "S" & Format(nLen2, "0000")
                    sTube = tube1
                Else
                    sTube = tube0
                End If
                If nSlope2 <= -10 Then
                    sOut = sOut & tube1
                ElseIf Math.Abs(nSlope2) < 10 And nSlope1 <= -10 Then
                    sOut = sOut & tube0
                End If
                sTube = Left(sTube, 1)
                If sTube = "U" Then sOut += "+ Dlr"
                If sTube = "D" Then sOut += "+U lr"
                If sTube = "R" Then sOut += "+udL "
                If sTube = "L" Then sOut += "+ud R"
                ' A level second leg with a negative inner length leaves no support text.
                If Math.Abs(nSlope2) < 10 And nInner2 < 0 Then sOut = Nothing
            Else
                ' Otherwise the support goes to the middle of the second leg, with a direction
                ' group when that leg's inner length is under 100.
                sOut = sOut & tube0 & "S" & Format(nLen2 / 2, "0000")
                If nInner2 < 100 Then
                    sTube = Left(tube0, 1)
                    If sTube = "U" Then sOut += "^RDUL"
                    If sTube = "D" Then sOut += "vRDUL"
                    If sTube = "R" Then sOut += ">RDUL"
                    If sTube = "L" Then sOut += "<RDUL"
                Else
                    sOut += sSuffix
                End If
            End If
        End If
        If sType = "CP" And nLen1 > 0 And nLen2 > 0 And p42 > 0 Then
            ' Three legs: the second loses half the width and half the height, while the first and
            ' third lose half the width or half the height depending on whether tube0 runs
            ' left-right or up-down.
            nInner2 = nLen2 - nWidth / 2 - nHeight / 2
            sTube = Left(tube0, 1)
            If sTube = "R" Or sTube = "L" Then
                nInner1 = nLen1 - nWidth / 2
                nInner3 = p42 - nHeight / 2
            Else
                nInner1 = nLen1 - nHeight / 2
                nInner3 = p42 - nWidth / 2
            End If
            sOut = "S" & Format(nLen1, "0000")
            If Math.Abs(nSlope2) >= 10 Then
                If nSlope2 <= -10 Then
                    sOut = sOut & tube0 & "S" & Format(nLen2, "0000") & tube1
                    sTube = Left(tube1, 1)
                End If
                If sTube = "U" Then sOut += "+ Dlr"
                If sTube = "D" Then sOut += "+U lr"
                If sTube = "R" Then sOut += "+udL "
                If sTube = "L" Then sOut += "+ud R"
                ' When the second leg slopes, a long first leg gets a support at 250 unless the
                ' third leg is also long and the slope is upward; a long third leg gets one 250
                ' before its end.
                If nInner1 > 600 And (nInner3 <= 600 Or nSlope2 <= -10) Then
                    sOut = sOut & "S0250" & sSuffix
                ElseIf nInner3 > 600 Then
                    sOut = sOut & "S" & Format(nLen1, "0000") & tube0 & "S" & Format(nLen2, "0000") & tube1 & "S" & Format(p42 - 250, "0000") & sSuffix
                End If
            ElseIf pe0 >= 10 Or (pe0 > -10 And nSlope1 <= -10) Then
                If pe0 >= 10 Then
                    sOut = sOut & tube0 & "S" & Format(nLen2, "0000")
                    sTube = Left(tube1, 1)
                Else
                    sOut = sOut & tube0
                End If
                If sTube = "U" Then sOut += "+ Dlr"
                If sTube = "D" Then sOut += "+U lr"
                If sTube = "R" Then sOut += "+udL "
                If sTube = "L" Then sOut += "+ud R"
                If nInner2 > 400 Then
                    sOut = sOut & "S" & Format(nLen1, "0000")
                    If pe0 < 10 Then
                        sOut = sOut & tube0 & "S" & Format(nLen2, "0000")
                        sTube = tube1
                    Else : sTube = tube0
                    End If
                    sTube = Left(sTube, 1)
                    If sTube = "U" Then sOut += "^UDLR"
                    If sTube = "D" Then sOut += "vUDLR"
                    If sTube = "R" Then sOut += ">UDLR"
                    If sTube = "L" Then sOut += "<UDLR"
                End If
            ElseIf pe0 <= -10 Or (pe0 < 10 And nSlope1 >= 10) Then
                ' Inner second-leg lengths from 51 to 400 leave the corner support out, and
                ' lengths above 50 add a support along the second leg.
                If nInner2 <= 50 Or nInner2 > 400 Then
                    If pe0 > -10 Then
                        sOut = sOut & tube0 & "S" & Format(nLen2, "0000")
                        sTube = Left(tube1, 1)
                    End If
                    If sTube = "U" Then sOut += "^UDLR"
                    If sTube = "D" Then sOut += "vUDLR"
                    If sTube = "R" Then sOut += ">UDLR"
                    If sTube = "L" Then sOut += "<UDLR"
                Else
                    sOut = Nothing
                End If
                If nInner2 > 50 Then
                    sOut = sOut & "S" & Format(nLen1, "0000") & tube0
                    If pe0 <= -10 Then
                        nInner2 = nInner2 + (nLen1 - nInner1 - 25)
                    Else
                        nInner2 = (nLen1 - nInner1) + 25
                    End If
                    sOut = sOut & "S" & Format(nInner2, "0000") & sSuffix
                End If
            End If
        End If
        If sType = "ER" And nLen1 > 0 Then
            ' The digit at character 11 of the reference selects extra turns. Example:
            ' "KRA1600ER47" has 7, so three 90-degree steps are written before each end entry.
            p42 = Val(Mid(KVar(0), 11, 1))
            If p42 >= 6 And p42 <= 8 Then
                sTube = "U0090" & "R0090" & "D0090"
            Else
                sTube = ""
            End If
            If Math.Abs(nSlope1) >= 10 Then
                sTube += "U0090"
            End If
            sOut = sTube & "Blwh W0000" & "+  L " & sTube & "Brwh W0000" & "+   R"
        End If
        If sType = "EL" And nLen1 > 0 Then
            ' Runs of 300 or more get a support 250 in before the fixed turn and end entry.
            If nLen1 >= 300 Then
                sOut = "S0250" & sSuffix
            End If
            sOut += "R0090"
            If Math.Abs(nSlope1) >= 10 Then
                sOut += "U0090"
            End If
            sOut += "Blwh W0000" & "+  L "
        End If
        ' When no type branch assigned sOut, KVar receives Nothing.
        KVar = sOut
    End Sub
End Module
