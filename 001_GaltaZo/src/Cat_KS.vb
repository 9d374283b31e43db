' Builds the catalogue tables for the KSA and KSC ranges, turns reference templates into finished
' reference and dimension strings, and draws 3D elements through AutoCAD block inserts and UCS
' moves. The public table and finishing subs take no arguments: each reads its input from the
' shared KVar (and from KVar2 or CurrentRun, where CurrentRun(1) is the range name, (2) the
' profile and (3) the pole count) and leaves its result in KVar, so a caller loads KVar first and
' reads it straight after. Each KSC_ sub runs its KSA_ twin first and then makes further Modif
' calls, so the KSA tables are the base for both ranges. Many values branch on the KS_STEP
' property of CurrentRun(0), which counts as the new step only when it is found and equals 0. The
' 3D subs bracket their geometry between KS_Begin3D and KS_End3D, which place the snap, joint and
' ending blocks at each end of a run.
Imports Autodesk.AutoCAD.Interop.Common
Imports ACI = Autodesk.AutoCAD.Interop
Imports System.Runtime.InteropServices


Module Cat_KS

   ''' <summary>
   ''' Holds the same two-value pair that KSA_Profiles_ gives each profile from 500 upward.
   ''' </summary>
   Public Sub KS__ProfileMax_()
      KVar = New Object() {113, 146}
   End Sub

   ''' <summary>
   ''' Triples of profile followed by two values: profiles up to 400 carry &amp;H36 (54) in the
   ''' middle slot, those from 500 up carry 113, and every triple ends in 146.
   ''' </summary>
   Public Sub KSA_Profiles_()
      KVar = New Object() {100, &H36, 146, 160, &H36, 146, 250, &H36, 146, 400, &H36, 146, 500, _
      113, 146, 630, 113, 146, 800, 113, 146, 1000, 113, 146}
   End Sub

   ''' <summary>
   ''' Same triple layout as KSA_Profiles_, but without the 100, 500 and 1000 profiles.
   ''' </summary>
   Public Sub KSC_Profiles_()
      KVar = New Object() {160, &H36, 146, 250, &H36, 146, 400, &H36, 146, 630, 113, 146, 800, 113, 146}
   End Sub

   ''' <summary>
   ''' Pole counts 3 and 4, the same digits KS__FinishRef_ writes into the eighth character of a
   ''' reference.
   ''' </summary>
   Public Sub KSA_Polarities_()
      KVar = New Object() {3S, 4S}
   End Sub 'KSA_Polarities_

   ''' <summary>
   ''' KSC reuses the KSA pole list; only KVar is written, so a change to KSA_Polarities_ changes
   ''' both ranges.
   ''' </summary>
   Public Sub KSC_Polarities_()
      KSA_Polarities_()
   End Sub 'KSC_Polarities_

   Public Sub KSA_Options_()
      KVar = New Object() {1S}
   End Sub

   Public Sub KSC_Options_()
      KSA_Options_()
   End Sub

   ''' <summary>
   ''' Seven stems; Alim, Straight, DirChg, TapOff and Acc match, ignoring case, the stems of the
   ''' KSA_...s_ table subs in this module.
   ''' </summary>
   Public Sub KSA_Caps_()
      KVar = New Object() {"Alim", "Straight", "DirChg", "TapOff", "Acc", "Line", "Rising"}
   End Sub

   Public Sub KSC_Caps_()
      KSA_Caps_()
   End Sub


   ''' <summary>
   ''' Builds a table of 12-value rows for one profile. The profile comes from KVar only when it
   ''' holds a Short; otherwise it stays 0, which takes the up-to-400 and up-to-250 branches. Only
   ''' bsr, cqr, Th, ssr and ValueA vary with the profile; every other cell is fixed.
   ''' </summary>
   Public Sub KSA_Alims_()
      Dim ValueA, ssr, Th, bsr, cqr As Short
      Dim Profile As Short
      If VarType(KVar) = VariantType.Short Then Profile = KVar

      ' Worked values: profile 250 gives Th 100, bsr 95, cqr 97 and ValueA 585 (&H249); 400 gives
      ' ValueA 688 (&H2B0); 630 gives Th 172, ssr 80, bsr = cqr = 171 and ValueA 1001 (&H3E9); 800
      ' or 1000 gives ValueA 1101.
      If Profile > 400 Then
         Th = 172
         ssr = &H50S
         bsr = 171
         cqr = 171
         If Profile > 630 Then
            ValueA = 1101
         Else
            ValueA = &H3E9
         End If
      Else
         Th = 100
         ssr = &H5C3D
         bsr = &H5F
         cqr = &H61
         If Profile > 250 Then
            ValueA = &H2B0
         Else
            ValueA = &H249
         End If
      End If

      ' Every row is exactly 12 values, which is the width passed to Modif below; adding a column
      ' means changing that 12 as well as every row.
      KVar = New Object() _
      {1217, 2401S, 106, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1217, 2402S, 106, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1217, 2439S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1217, 2442S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1217, 2440S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1217, 2441S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1217, 2471S, cqr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1217, 2474S, cqr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1217, 2472S, cqr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1217, 2473S, cqr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1218, 2560S, ValueA, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1214, 513S, Th, 0, 0, 0, 0, 0, ssr, 0, 0, 1S, _
      1214, 514S, Th, 0, 0, 0, 0, 0, ssr, 0, 0, 1S, _
      1267, 5095S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1267, 5098S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1267, 5096S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1267, 5097S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1267, 5063S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1267, 5066S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1267, 5064S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1267, 5065S, bsr, 0, 0, 0, 0, 0, 0, 0, 0, 1S, _
      1220, 3584S, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1S}

      ' Runs before the profile-dependent calls below, and KSC_Alims_ makes its own calls only
      ' after this whole sub has returned.
      Modif(KVar, 1, 12)

      ' Profile exactly 100 is the only case that skips this call; a 0 profile from a non-Short
      ' KVar still gets it.
      If Profile <> 100 Then Modif(2400S, -1S, 0)
      ' Uses the same above-400 split that chose Th, ssr, bsr and cqr.
      If Profile > 400 Then Modif(4608S, -1S, 0)

   End Sub

   ''' <summary>
   ''' Profile must be captured here before KSA_Alims_ runs, because that sub replaces KVar with its
   ''' table; KSA_Alims_ still reads the Short itself, since KVar is unchanged until it assigns the
   ''' table.
   ''' </summary>
   Public Sub KSC_Alims_()
      Dim Profile As Short
      If VarType(KVar) = VariantType.Short Then Profile = KVar
      KSA_Alims_()
      Modif(2464S, -1S, 0)
      Modif(5088S, -1S, 0)
      ' Below 400, not up to 400: profile 400 skips this call, unlike the <= 400 tests elsewhere.
      ' A non-Short KVar leaves Profile at 0, which always takes it.
      If Profile < 400 Then Modif(2560S, -1S, 0)

   End Sub


   ''' <summary>
   ''' Builds the 9-value straight rows; Th sits in the 1010 rows and Ht, Hv and W in the 1015 rows,
   ''' while the lengths 5000 down to 800 are fixed.
   ''' </summary>
   Public Sub KSA_Straights_()
      Dim Ht As Short, Hv As Short, W As Short, Th As Short

      Dim Profile As Short
      If VarType(KVar) = VariantType.Short Then Profile = KVar
      Dim StepVal As Object
      Dim Newstep0 As Boolean

      ' Newstep0 is True only when KS_STEP is found and equals 0, so a run without the property
      ' gets the old-step values; every step-dependent sub here repeats this test.
      If GetProp(CurrentRun(0), "KS_STEP", StepVal) Then
         Newstep0 = (StepVal = 0)
      End If

      ' New step: Ht 450, Hv 900 (&H384), W 2340 (&H924), Th 1995 (&H7CB). Old step: Ht 400, Hv
      ' 800 (&H320), W 1900 (&H76C) and Th 1900.
      If Newstep0 Then
         Ht = 450
         Hv = &H384
         W = &H924
         Th = &H7CB
      Else
         Ht = 400
         Hv = &H320
         W = &H76C
         Th = &H76C
      End If


      ' Each row is 9 values, which must match the 9 passed to Modif just below.
      KVar = New Object() _
        {1011, 6243S, 5000, 3000, 2000, 1500, 0, 0, 1S, _
         1011, 6275S, 5000, 3000, 0, 0, 0, 0, 1S, _
         1010, 5639S, 5000, 3000, 0, 0, 500, Th, 20480S, _
         1010, 5636S, 0, 0, 0, 0, 500, Th, 4096S, _
         1013, 6664S, 2500, 2000, 1500, 0, 0, 0, 1S, _
         1013, 6659S, 800, 0, 0, 0, 0, 0, 1S, _
         1015, 7687S, 0, 0, Ht, Ht, Hv, W, 20480S, _
         1015, 7684S, 0, 0, Ht, Ht, Hv, W, 4096S}
      Modif(KVar, 1, 9)

      ' Profile 1000 is the only one that gets this 6272 call.
      If Profile = 1000 Then Modif(6272S, -1S, 0)
      ' Profiles up to 400, including a 0 profile from a non-Short KVar, get this 6664 call.
      If Profile <= 400 Then Modif(6664S, 0, 3)


      ' The new-step calls run after the profile ones above, so a new-step profile up to 400 gets
      ' both the 6664 call and the 7687 call.
      If Newstep0 Then

         ' Nested inside the step test, so old-step runs never get the 2200 call whatever the
         ' profile.
         If Profile <= 400 Then Modif(7687S, 2200, 6)

         Modif(5636S, -1S, 0)
         Modif(7684S, -1S, 0)
         ' KSC_Straights_ repeats these two calls on every step, so the KSC range gets them either
         ' way while the KSA range gets them only on the new step.
         Modif(5632S, 4096S, 7)
         Modif(7680S, 4096S, 7)
      End If
   End Sub


   ''' <summary>
   ''' Starts from the KSA table and then makes a fixed list of calls with no profile or step test;
   ''' each runs after every call made inside KSA_Straights_.
   ''' </summary>
   Public Sub KSC_Straights_()
      KSA_Straights_()
      Modif(6240S, 3000, 1)
      Modif(6240S, 0, 2)
      Modif(6240S, 0, 3)
      Modif(6240S, 0, 4)
      Modif(6272S, 3000, 1)
      Modif(6272S, 0, 2)
      Modif(5632S, 3000, 1)
      Modif(5632S, 0, 2)
      Modif(6664S, 0, 3)
      Modif(5632S, 4096S, 7)
      Modif(7680S, 4096S, 7)
   End Sub


   ''' <summary>
   ''' Builds the 15-value direction-change rows from Ht, Hv, Hc, their UpDown versions, HD and the
   ''' Hyd, Hyi and Hyr values derived below, each picked by profile (above 400 or not) and by step.
   ''' </summary>
   Public Sub KSA_DirChgs_()
      Dim Ht As Short, Hv As Short, HtUpDown As Short, HvUpDown As Short, Hc As Short, HcUpDown As Short
      Dim HD As Short, Hyd As Short, Hyi As Short, Hyr As Short, Flags As Short
      Dim Profile As Short
      If VarType(KVar) = VariantType.Short Then Profile = KVar
      Dim FlagsD As Short
      Dim StepVal As Object
      Dim Newstep0 As Boolean
      If GetProp(CurrentRun(0), "KS_STEP", StepVal) Then
         Newstep0 = (StepVal = 0)
      End If
      ' Flags ends as &H1184 (4484) and FlagsD as &H1380 (4992), since FlagsD is taken before the
      ' +4. The 1111 rows then carry Flags + 16384 = 20868, still inside the Short range.
      Flags = &H1180S
      FlagsD = Flags + 512S
      Flags = Flags + &H4S
      ' Worked values: old step above 400 gives Ht = Hv = 300 and Hc = 800 for both sets; old step
      ' up to 400 gives Ht 165, Hv 250 and Hc 750; new step above 400 uses 290 and 785 (&H311). HD
      ' is 290 or 165 on either step.
      If Profile > 400 Then
         HD = &H122
         If Newstep0 Then
            Ht = &H122
            Hv = &H122
            Hc = &H311
            HtUpDown = &H122
            HvUpDown = &H122
            HcUpDown = &H311
         Else
            Ht = &H12CS
            Hv = &H12C
            Hc = &H320
            HtUpDown = &H12C
            HvUpDown = &H12C
            HcUpDown = &H320
         End If
      Else
         HD = &HA5
         If Newstep0 Then
            Ht = &HA5
            Hv = &HC8S
            Hc = &H2B7
            HtUpDown = &HFA
            HvUpDown = &HFA
            HcUpDown = &H2E9
         Else
            Ht = &HA5S
            Hv = &HFA
            Hc = &H2EE
            HtUpDown = &HFA
            HvUpDown = &HFA
            HcUpDown = &H2EE
         End If
      End If
      If Newstep0 Then
         Hyd = &HC8S
         ' Worked numbers for the new step: profile above 400 gives Hv = HvUpDown = 290, so Hyi = Hyr =
         ' 575. Profile up to 400 gives Hv = 200 and HvUpDown = 250, so Hyi = 395 and Hyr = 445.
         Hyi = Hv + Hv - 5S
         Hyr = Hv + HvUpDown - 5S
      Else
         ' Old step: Hyd copies Hv and both Hyi and Hyr copy Hc, e.g. 250, 750 and 750 for a
         ' profile up to 400.
         Hyd = Hv
         Hyi = Hc
         Hyr = Hc
      End If
      ' Each row ends in its flag word: the 1111 rows use Flags + 16384, the 1113 and 1114 rows
      ' FlagsD, and the 1112 and 1116 rows 1.
      KVar = New Object() _
         {1111, 10838S, Ht, Hv, Hc, Ht, Hv, Hc, 0, 0, 0, 0, 0, 0, Flags + 16384S, _
         1111, 10806S, Ht, Hv, Hc, Ht, Hv, Hc, 0, 0, 0, 0, 0, 0, Flags + 16384S, _
         1111, 10904S, HtUpDown, HvUpDown, HcUpDown, HtUpDown, HvUpDown, HcUpDown, 0, 0, 0, 0, 0, 0, Flags + 16384S, _
         1111, 10871S, HtUpDown, HvUpDown, HcUpDown, HtUpDown, HvUpDown, HcUpDown, 0, 0, 0, 0, 0, 0, Flags + 16384S, _
         1112, 11353S, HD, 0, 0, HD, 0, 0, HD, 0, 0, 0, 0, 0, 1S, _
         1112, 11321S, HD, 0, 0, HD, 0, 0, HD, 0, 0, 0, 0, 0, 1S, _
         1113, 11866S, 0, Hv, Hc, 0, Hyd, Hyi, 0, Hv, Hc, 0, 0, 0, FlagsD, _
         1113, 11835S, 0, Hv, Hc, 0, Hyd, Hyi, 0, Hv, Hc, 0, 0, 0, FlagsD, _
         1113, 11932S, 0, HvUpDown, HcUpDown, 0, Hyd, Hyi, 0, HvUpDown, HcUpDown, 0, 0, 0, FlagsD, _
         1113, 11900S, 0, HvUpDown, HcUpDown, 0, Hyd, Hyi, 0, HvUpDown, HcUpDown, 0, 0, 0, FlagsD, _
         1114, 12559S, 0, HvUpDown, Hc, 0, Hyd, Hyr, 0, HvUpDown, HcUpDown, 0, 0, 0, FlagsD, _
         1114, 12526S, 0, HvUpDown, Hc, 0, Hyd, Hyr, 0, HvUpDown, HcUpDown, 0, 0, 0, FlagsD, _
         1114, 12496S, 0, HvUpDown, Hc, 0, Hyd, Hyr, 0, HvUpDown, HcUpDown, 0, 0, 0, FlagsD, _
         1114, 12461S, 0, HvUpDown, Hc, 0, Hyd, Hyr, 0, HvUpDown, HcUpDown, 0, 0, 0, FlagsD, _
         1114, 12688S, 0, HvUpDown, HcUpDown, 0, Hyd, Hyr, 0, HvUpDown, Hc, 0, 0, 0, FlagsD, _
         1114, 12655S, 0, HvUpDown, HcUpDown, 0, Hyd, Hyr, 0, HvUpDown, Hc, 0, 0, 0, FlagsD, _
         1114, 12621S, 0, HvUpDown, HcUpDown, 0, Hyd, Hyr, 0, HvUpDown, Hc, 0, 0, 0, FlagsD, _
         1114, 12590S, 0, HvUpDown, HcUpDown, 0, Hyd, Hyr, 0, HvUpDown, Hc, 0, 0, 0, FlagsD, _
         1116, 13332S, HD, 0, 0, HD, 0, 0, HD, 0, 0, HD, 0, 0, 1S}
      ' The 15 matches the row width above.
      Modif(KVar, 1, 15)
      ' New-step path only. KSC_DirChgs_ makes the same 10752 call on every step but passes &H1180
      ' without the +4, so the two ranges differ by 4 in that value.
      If Newstep0 Then Modif(10752S, Flags, 13)
   End Sub

   ''' <summary>
   ''' This local Flags is the starting &amp;H1180 (4480) of KSA_DirChgs_, before either addition
   ''' made there.
   ''' </summary>
   Public Sub KSC_DirChgs_()
      Dim Flags As Short = &H1180S
      KSA_DirChgs_()
      Modif(10752S, Flags, 13)
      Modif(11264S, -1S, 0)
      Modif(11776S, -1S, 0)
      Modif(12288S, -1S, 0)
      Modif(13312S, -1S, 0)


   End Sub


   ''' <summary>
   ''' Builds 22-value rows: four codes (zeros fill unused slots) followed by three six-value
   ''' groups; the first two rows leave the third group at zero. No Modif call follows, so the table
   ''' stays as built.
   ''' </summary>
   Public Sub KSA_Fb_()
      Dim MidMaxPos As Short, MaxLen As Short, Hs As Short, Ht As Short, Hv As Short, _
      Gap1 As Short, Gap2 As Short, Hyd As Short, Hyi As Short, Hyr As Short
      Dim W As Short, HD As Short, HD1 As Short, Profile As Short
      If VarType(KVar) = VariantType.Short Then Profile = KVar

      Dim Newstep0 As Boolean, StepVal As Object
      If GetProp(CurrentRun(0), "KS_STEP", StepVal) Then
         Newstep0 = (StepVal = 0)
      End If

      ' Worked values: old step above 400 gives Ht = HD = 300 and Hv = HD1 = 800; old step up to
      ' 400 gives 250 and 750; new step up to 400 gives Ht 200, Hv 695, HD 250 and HD1 745.
      If Profile > 400 Then
         If Newstep0 Then
            Ht = &H122
            Hv = &H311
            HD = &H122
            HD1 = &H311
         Else
            Ht = &H12CS
            Hv = &H320
            HD = &H12C
            HD1 = &H320
         End If
      Else
         If Newstep0 Then
            Ht = &HC8S
            Hv = &H2B7
            HD = &HFA
            HD1 = &H2E9
         Else
            Ht = &HFA
            Hv = &H2EE
            HD = &HFA
            HD1 = &H2EE
         End If
      End If

      ' New step up to 400: Hyi = 200 + 200 - 5 = 395 and Hyr = 200 + 250 - 5 = 445; above 400
      ' both are 290 + 290 - 5 = 575.
      If Newstep0 Then
         Hyd = 200S
         Hyi = Ht + Ht - 5S
         Hyr = Ht + HD - 5S
         W = 450S
      Else
         Hyd = Ht
         Hyi = Hv
         Hyr = Hv
         W = &H15ES
      End If

      ' New step: W = 450 gives Hs = 900, MidMaxPos = 750, both gaps 450 and MaxLen - gap = 750. Old step:
      ' W = 350 gives Hs = 700 and MidMaxPos = 850, with Gap1 = 400 and Gap2 = 300, so MaxLen - Gap2 = 900
      ' and MaxLen - Gap1 = 800.
      Hs = 2S * W
      MaxLen = &H4B0S
      MidMaxPos = MaxLen - W
      If Newstep0 Then
         Gap1 = W
         Gap2 = W
      Else
         Gap1 = &H190S
         Gap2 = 300S
      End If

      ' Each group is height, second height, Hs, MaxLen, then a start and an end. The first group
      ' runs from Gap1 to MaxLen - Gap2 and the last from Gap2 to MaxLen - Gap1, so with the
      ' unequal old-step gaps the two mirror each other.
      KVar = New Object() _
      {10784S, 10816S, 0, 0, Ht, Hv, Hs, MaxLen, Gap1, MaxLen - Gap2, Ht, Hv, Hs, MaxLen, Gap2, MaxLen - Gap1, 0, 0, 0, 0, 0, 0, _
      10848S, 10880S, 0, 0, HD, HD1, Hs, MaxLen, Gap1, MaxLen - Gap2, HD, HD1, Hs, MaxLen, Gap2, MaxLen - Gap1, 0, 0, 0, 0, 0, 0, _
      11808S, 11840S, 0, 0, Ht, Hv, Hs, MaxLen, Gap1, MaxLen - Gap2, Hyd, Hyi, Hs, MaxLen, W, MidMaxPos, Ht, Hv, Hs, MaxLen, Gap2, MaxLen - Gap1, _
      11872S, 11904S, 0, 0, HD, HD1, Hs, MaxLen, Gap1, MaxLen - Gap2, Hyd, Hyi, Hs, MaxLen, W, MidMaxPos, HD, HD1, Hs, MaxLen, Gap2, MaxLen - Gap1, _
      12448S, 12480S, 12512S, 12544S, HD, Hv, Hs, MaxLen, Gap1, MaxLen - Gap2, Hyd, Hyr, Hs, MaxLen, W, MidMaxPos, HD, HD1, Hs, MaxLen, Gap2, MaxLen - Gap1, _
      12576S, 12608S, 12640S, 12672S, HD, HD1, Hs, MaxLen, Gap1, MaxLen - Gap2, Hyd, Hyr, Hs, MaxLen, W, MidMaxPos, HD, Hv, Hs, MaxLen, Gap2, MaxLen - Gap1}

   End Sub
   ''' <summary>
   ''' KSC takes the Fb table unchanged.
   ''' </summary>
   Public Sub KSC_Fb_()
      KSA_Fb_()
   End Sub


#Region "TapOff"

   ''' <summary>
   ''' Each entry is a five-value header (a 13xx number, a code, a value and two zeros) followed by
   ''' one or more five-value groups: reference, block name, a number, a text and a last number.
   ''' Entries carry no count, so a reader can only tell a header from a group by its values. The
   ''' last number is nonzero only in the 1312 entries, and the header value is 55 everywhere except
   ''' the 16330 entry.
   ''' </summary>
   Public Sub KSA_Tapoffs_()
      KVar = New Object() _
      {1311, 16204S, 55, 0, 0, "KSB160SDF4", "KSB_11_160sdf4", 125, "22x58", 0, _
      1311, 16202S, 55, 0, 0, "KSB160SDF5", "KSB_11_160sdf4", 125, "22x58", 0, _
      1311, 16236S, 55, 0, 0, "KSB160SDF4", "KSB_11_160sdf4", 160, "NH000 / NH0", 0, _
      "KSB250SDF4", "KSB_12_250sdf4", 250, "NH (0,1)", 0, _
      "KSB400SDF4", "KSB_13_400sdf4", 400, "NH (0,1,2)", 0, _
      1311, 16234S, 55, 0, 0, "KSB160SDF5", "KSB_11_160sdf4", 160, "NH000 / NH0", 0, _
      "KSB250SDF5", "KSB_12_250sdf4", 250, "NH (0,1)", 0, _
      "KSB400SDF5", "KSB_13_400sdf4", 400, "NH (0,1,2)", 0, _
      1311, 16268S, 55, 0, 0, "KSB160SDF4", "KSB_11_160sdf4", 100, "A2 / A3 / A4", 0, _
      "KSB160SDF4", "KSB_11_160sdf4", 160, "A2 / A3 / A4", 0, _
      "KSB250SDF4", "KSB_12_250sdf4", 250, "B1 / B2 / B3", 0, _
      "KSB400SDF4", "KSB_13_400sdf4", 400, "B1 / B2 / B3", 0, _
      1311, 16266S, 55, 0, 0, "KSB160SDF5", "KSB_11_160sdf4", 100, "A2 / A3 / A4", 0, _
      "KSB160SDF5", "KSB_11_160sdf4", 160, "A2 / A3 / A4", 0, _
      "KSB250SDF5", "KSB_12_250sdf4", 250, "B1 / B2 / B3", 0, _
      "KSB400SDF5", "KSB_13_400sdf4", 400, "B1 / B2 / B3", 0, _
      1311, 15980S, 55, 0, 0, "KSB32CF5", "KSB_1_32cf5", 32, "10x38", 0, _
      "KSB50SF4", "KSB_2_50sf4", 50, "14x51", 0, _
      "KSB100SF4", "KSB_3_100sf4", 100, "22x58", 0, "KSB100SE4", "KSB_3_100sf4", 100, "00", 0, _
      "KSB160SE4", "KSB_4_160se4", 160, "00", 0, "KSB160SF4", "KSB_4_160se4", 160, "0", 0, _
      "KSB250SE4", "KSB_5_250se4", 250, "1", 0, "KSB400SE4", "KSB_6_400se4", 400, "2", 0, _
      1311, 15978S, 55, 0, 0, "KSB50SF5", "KSB_2_50sf4", 50, "14x51", 0, _
      "KSB100SF5", "KSB_3_100sf4", 100, "22x58", 0, "KSB100SE5", "KSB_3_100sf4", 100, "00", 0, _
      "KSB160SE5", "KSB_4_160se4", 160, "00", 0, "KSB160SF5", "KSB_4_160se4", 160, "0", 0, _
      "KSB250SE5", "KSB_5_250se4", 250, "1", 0, "KSB400SE5", "KSB_6_400se4", 400, "2", 0, _
      1311, 16012S, 55, 0, 0, "KSB16CN5", "KSB_1_32cf5", 16, "Neozed E14", 0, _
      "KSB25SD4", "KSB_2_50sf4", 25, "Diazed E27", 0, "KSB50SN4", "KSB_2_50sf4", 50, "Neozed E18", 0, _
      "KSB63SD4", "KSB_3_100sf4", 63, "Diazed E33", 0, "KSB100SE4", "KSB_3_100sf4", 100, "00", 0, _
      "KSB160SE4", "KSB_4_160se4", 160, "00", 0, "KSB250SE4", "KSB_5_250se4", 250, "1", 0, _
      "KSB400SE4", "KSB_6_400se4", 400, "2", 0, _
      1311, 16010S, 55, 0, 0, "KSB25SD5", "KSB_2_50sf4", 25, "Diazed E27", 0, _
      "KSB50SN5", "KSB_2_50sf4", 50, "Neozed E18", 0, "KSB63SD5", "KSB_3_100sf4", 63, "Diazed E33", 0, _
      "KSB100SE5", "KSB_3_100sf4", 100, "00", 0, "KSB160SE5", "KSB_4_160se4", 160, "00", 0, _
      "KSB250SE5", "KSB_5_250se4", 250, "1", 0, "KSB400SE5", "KSB_6_400se4", 400, "2", 0, _
      1311, 16044S, 55, 0, 0, "KSB20CG5", "KSB_1_32cf5", 20, "BS88A1", 0, _
      "KSB32SG4", "KSB_2_50sf4", 32, "BS88A1", 0, "KSB80SG4", "KSB_3_100sf4", 80, "BS88A1/A3", 0, _
      "KSB160SG4", "KSB_7_160sg4", 160, "BS88BA/B2", 0, _
      1311, 16330S, 20, 0, 0, "KSB125HD5", "KSB_3_100SV", 125, "", 0, _
      "KSB125HD502", "KSB_3_100SV", 125, "", 0, "KSA25HD502", "KSA_25HD5", 250, "", 0, _
      "KSB250HD502", "KSB_250HD502", 250, "", 0, "KSA40HD502", "KSA_25HD5", 400, "", 0, _
      "KSB400HD502", "KSB_400HD502", 400, "", 0, _
      1311, 16300S, 55, 0, 0, "KSB630SE4", "KSB_630SE", 630, "3", 0, _
      1311, 16298S, 55, 0, 0, "KSB630SE5", "KSB_630SE", 630, "3", 0, _
      1312, 16396S, 55, 0, 0, "KSB32CM55", "KSB_8_32cm55", 32, "", 5, _
      "KSB63SM48", "KSB_9_63sm48", 63, "", 8, "KSB100SM412", "KSB_10_100sm412", 100, "", 12, _
      "KSB160SM413", "KSB_11_160sm413", 160, "", 13, "KSB160SM424", "KSB_11_160sm413", 160, "", 24, _
      1312, 16394S, 55, 0, 0, "KSB63SM58", "KSB_9_63sm48", 63, "", 8, _
      "KSB100SM512", "KSB_10_100sm412", 100, "", 12, "KSB160SM513", "KSB_11_160sm413", 160, "", 13, _
      "KSB160SM524", "KSB_11_160sm413", 160, "", 24, _
      1313, 17004S, 55, 0, 0, "KSB160DC4", "KSB_11_160dc4", 160, "NS/NSX 100/160 N, H, L", 0, _
      "KSB250DC4", "KSB_12_250dc4", 250, "NS/NSX 250 N, H, L", 0, _
      "KSB400DC4", "KSB_13_400dc4", 400, "NS/NSX 400 N, H, L", 0, _
      1313, 17002S, 55, 0, 0, "KSB160DC5", "KSB_11_160dc4", 160, "NS/NSX 100/160 N, H, L", 0, _
      "KSB250DC5", "KSB_12_250dc4", 250, "NS/NSX 250 N, H, L", 0, _
      "KSB400DC5", "KSB_13_400dc4", 400, "NS/NSX 400 N, H, L", 0, _
      1313, 17036S, 55, 0, 0, "KSB160DM4", "KSB_160DM", 160, "", 0, _
      1313, 17034S, 55, 0, 0, "KSB160DM5", "KSB_160DM", 160, "", 0, _
      1313, 17068S, 55, 0, 0, "KSB160DB412", "KSB_12_250dc4", 160, "", 0, _
      "KSB250DB412", "KSB_13_400dc4", 250, "", 0, "KSB400DB412", "KSB_13_400dc4", 400, "", 0, _
      1313, 17066S, 55, 0, 0, "KSB160DB512", "KSB_12_250dc4", 160, "", 0, _
      "KSB250DB512", "KSB_13_400dc4", 250, "", 0, "KSB400DB512", "KSB_13_400dc4", 400, "", 0, _
      1313, 17100S, 55, 0, 0, "KSB250DC4SP", "KSB_12_250dc4", 250, "", 0, _
      "KSB250SM428", "KSB_250sm428", 250, "", 0, _
      1318, 18956S, 55, 0, 0, "KSB32CP11D", "KSB_14_32cp11d", 32, "2 x Schuko", 0, _
      "KSB32CP11F", "KSB_14_32cp11d", 32, "2 x NF", 0, _
      "KSB32CP15F", "KSB_14_32cp11d", 32, "1 x NF + 1 x 415V 5P", 0, _
      "KSB32CP15D", "KSB_14_32cp11d", 32, "1 x Schuko + 1 x 415V 5P", 0, _
      "KSB32CP35", "KSB_14_32cp11d", 32, "1 X 415V 5P + 1 X 230V 3P", 0, _
      "KSB32CP", "KSB_14_32cp11d", 32, "-", 0, _
      1319, 19468S, 55, 0, 0, "KSB250DC4TRE", "KSB_12_250dc4", 250, "", 0, _
      "KSB400DC4TRE", "KSB_13_400dc4", 400, "", 0, _
      1319, 19465S, 55, 0, 0, "KSB250DC5TRE", "KSB_12_250dc4", 250, "", 0, _
      "KSB400DC5TRE", "KSB_13_400dc4", 400, "", 0, _
      1341, 20749S, 55, 0, 0, "KSBQPF", "KSB_8_QPF", 32, "TYP2-ICC6", 0, _
      "KSBQPRD", "KSB_9_QPRD", 63, "TYP2-ICC25>6", 0, _
      1341, 20781S, 55, 0, 0, "KSBQPRD", "KSB_9_QPRD", 63, "TYP2-ICC25", 0, _
      1354, 30753S, 55, 0, 0, "KSB3X1P16XWS1XM", "KSB_3_100apc", 16, "MSG1368", 0, _
      "KSB1X3P16XWS1XM", "KSB_3_100apc", 16, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30754S, 55, 0, 0, "KSB1X1P16AWS1XX", "KSB_8_32apc", 16, "MSG1365", 0, _
      "KSB1X1P16BWS1XX", "KSB_8_32apc", 16, "MSG1366", 0, _
      "KSB1X1P16CWS1XX", "KSB_8_32apc", 16, "MSG1367", 0, _
      "KSB3X1P16XWS1XX", "KSB_9_63apc", 16, "MSG1368", 0, _
      "KSB1X3P16XWS1XX", "KSB_8_32apc", 16, "MSG1369", 0, _
      "KSB2X3P16XWS1XX", "KSB_9_63apc", 16, "MSG1370", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30755S, 55, 0, 0, "KSB3X1P32XWS1XM", "KSB_3_100apc", 32, "MSG1368", 0, _
      "KSB1X3P32XWS1XM", "KSB_3_100apc", 32, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30756S, 55, 0, 0, "KSB1X1P32AWS1XX", "KSB_8_32apc", 32, "MSG1365", 0, _
      "KSB1X1P32BWS1XX", "KSB_8_32apc", 32, "MSG1366", 0, _
      "KSB1X1P32CWS1XX", "KSB_8_32apc", 32, "MSG1367", 0, _
      "KSB3X1P32XWS1XX", "KSB_9_63apc", 32, "MSG1368", 0, _
      "KSB1X3P32XWS1XX", "KSB_8_32apc", 32, "MSG1369", 0, _
      "KSB2X3P32XWS1XX", "KSB_9_63apc", 32, "MSG1370", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30757S, 55, 0, 0, "KSB1X3P63XWS1XM", "KSB_3_100apc", 63, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30758S, 55, 0, 0, "KSB1X3P63XWS1XX", "KSB_9_63apc", 63, "MSG1369", 0, _
      "KSB2X3P63XWS1XX", "KSB_9_63apc", 63, "MSG1370", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30785S, 55, 0, 0, "KSB3X2P16XWS1RM", "KSB_3_100apc", 16, "MSG1368", 0, _
      "KSB1X4P16XWS1RM", "KSB_3_100apc", 16, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30786S, 55, 0, 0, "KSB3X2P16XWS1RX", "KSB_10_100apc", 16, "MSG1368", 0, _
      "KSB1X4P16XWS1RX", "KSB_9_63apc", 16, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30787S, 55, 0, 0, "KSB3X2P32XWS1RM", "KSB_3_100apc", 32, "MSG1368", 0, _
      "KSB1X4P32XWS1RM", "KSB_3_100apc", 32, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30788S, 55, 0, 0, "KSB3X2P32XWS1RX", "KSB_10_100apc", 32, "MSG1368", 0, _
      "KSB1X4P32XWS1RX", "KSB_9_63apc", 32, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30817S, 55, 0, 0, "KSB3X2P16XWS1XM", "KSB_3_100apc", 16, "MSG1368", 0, _
      "KSB1X4P16XWS1XM", "KSB_3_100apc", 16, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30818S, 55, 0, 0, "KSB1X2P16AWS1XX", "KSB_8_32apc", 16, "MSG1365", 0, _
      "KSB1X2P16BWS1XX", "KSB_8_32apc", 16, "MSG1366", 0, _
      "KSB1X2P16CWS1XX", "KSB_8_32apc", 16, "MSG1367", 0, _
      "KSB3X2P16XWS1XX", "KSB_9_63apc", 16, "MSG1368", 0, _
      "KSB1X4P16XWS1XX", "KSB_8_32apc", 16, "MSG1369", 0, _
      "KSB2X4P16XWS1XX", "KSB_9_63apc", 16, "MSG1370", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30819S, 55, 0, 0, "KSB3X2P32XWS1XM", "KSB_3_100apc", 32, "MSG1368", 0, _
      "KSB1X4P32XWS1XM", "KSB_3_100apc", 32, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30820S, 55, 0, 0, "KSB1X2P32AWS1XX", "KSB_8_32apc", 32, "MSG1365", 0, _
      "KSB1X2P32BWS1XX", "KSB_8_32apc", 32, "MSG1366", 0, _
      "KSB1X2P32CWS1XX", "KSB_8_32apc", 32, "MSG1367", 0, _
      "KSB3X2P32XWS1XX", "KSB_9_63apc", 32, "MSG1368", 0, _
      "KSB1X4P32XWS1XX", "KSB_8_32apc", 32, "MSG1369", 0, _
      "KSB2X4P32XWS1XX", "KSB_9_63apc", 32, "MSG1370", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30821S, 55, 0, 0, "KSB1X4P63XWS1XM", "KSB_3_100apc", 63, "MSG1369", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1354, 30822S, 55, 0, 0, "KSB1X4P63XWS1XX", "KSB_9_63apc", 63, "MSG1369", 0, _
      "KSB2X4P63XWS1XX", "KSB_9_63apc", 63, "MSG1370", 0, _
      "KSB63EGX1", "KSB_7_63egx", 63, "MSG1371", 0, _
      1372, 31244S, 55, 0, 0, "KSB50SV4", "KSB_2_50SV", 50, "MSG1373", 0, _
      "KSB100SV4", "KSB_3_100SV", 100, "MSG1373", 0, _
      "KSB160SV4", "KSB_7_160SV", 160, "MSG1373", 0, _
      1372, 31242S, 55, 0, 0, "KSB50SV5", "KSB_2_50SV", 50, "MSG1373", 0, _
      "KSB100SV5", "KSB_3_100SV", 100, "MSG1373", 0, _
      "KSB160SV5", "KSB_7_160SV", 160, "MSG1373", 0}
   End Sub

   ''' <summary>
   ''' KSC uses the KSA tap-off list as is.
   ''' </summary>
   Public Sub KSC_Tapoffs_()
      KSA_Tapoffs_()
   End Sub

#End Region

#Region "Accessories"

   ''' <summary>
   ''' Rows are 10 values: a code, three numbers, a reference, a block name, two more numbers, a
   ''' zero and a flag word. The 10 passed to Modif below must match that width.
   ''' </summary>
   Public Sub KSA_Accs_()
      'Joints 400, 1000
      KVar = New Object() _
      {20993S, 1411, 0, 0, "KSA?!ZJ4", "KS_joint250plus", 0, 400, 0, 1024S, _
       20993S, 1411, 0, 0, "KSA?!ZJ4", "KS_joint800plus", 500, 1000, 0, 1024S, _
       21505S, 1414, 0, 0, "KSB400ZB2", "KS_kitspk400", 0, 400, 0, 8192S, _
       21505S, 1414, 0, 0, "KSB1000ZB2", "KS_kitspk1000", 500, 1000, 0, 8192S, _
       22017S, 1440, 0, 1441, "KSA250ABZFL21", "KS_fl21ab250", 0, 250, 0, 0, _
       22017S, 1440, 0, 1441, "KSA400ABZFL21", "KS_fl21ab400", 400, 400, 0, 0, _
       22017S, 1440, 0, 1441, "KSA630ABZFL21", "KS_fl21ab630", 500, 630, 0, 0, _
       22017S, 1440, 0, 1441, "KSA1000ABZFL21", "KS_fl21ab1000", 800, 1000, 0, 0, _
       22018S, 1440, 0, 1442, "KSA250ABTZFL21", "KS_fl21abt250", 0, 250, 0, 2048S, _
       22018S, 1440, 0, 1442, "KSA400ABTZFL21", "KS_fl21abt400", 400, 400, 0, 2048S, _
       22018S, 1440, 0, 1442, "KSA630ABTZFL21", "KS_fl21abt630", 500, 630, 0, 0, _
       22018S, 1440, 0, 1442, "KSA1000ABTZFL21", "KS_fl21abt1000", 800, 1000, 0, 0, _
       22019S, 1440, 0, 1443, "KSA160SFZFL21", "KS_fl21sf160", 0, 0, 0, 2048S, _
       22020S, 1440, 0, 1444, "KSA250DCZFL21", "KS_fl21dc250", 0, 0, 0, 0, _
       22021S, 1440, 0, 1445, "KSA400DCZFL21", "KS_fl21dc400", 0, 0, 0, 0, _
       22529S, 1448, 0, 0, "KSA?!ABCB4", "KS_abcb", 0, 400, 0, 0, _
       23553S, 0, 0, 0, "KSB1000ZV2", "KS_fixV", 0, 0, 0, 1024S, _
       23554S, 0, 0, 0, "KSB250ZV1", "KS_fixV0", 100, 250, 0, 1024S, _
       23554S, 0, 0, 0, "KSB400ZV1", "KS_fixV0", 400, 400, 0, 1024S, _
       23554S, 0, 0, 0, "KSB1000ZV1", "KS_fixV0", 500, 1000, 0, 1024S, _
       23555S, 0, 0, 0, "KSB1000ZV3", "KS_fixV3", 0, 0, 0, 0, _
       23556S, 0, 0, 0, "KFBCA81200", "KS_fixVc200L", 0, 0, 0, 0, _
       23557S, 0, 0, 0, "KFBCA81200", "KS_fixVc200R", 0, 0, 0, 0}

      ' Unlike the other tables, this one is passed with 0 rather than 1 as the second argument.
      Modif(KVar, 0, 10)

      ' The ZFL21 rows (family 22016, &H5600, covering codes 22017 to 22021) get -1 unless
      ' GaltaZo.CFG has a non-blank KSA/ZFL21 entry. The KSC range always gets it.
      Dim Result As String = GetParam("GaltaZo.CFG", "KSA", "ZFL21")
      If CurrentRun(1) = "KSC" Then Result = ""
      ' Trim makes a KSA entry that holds only spaces count as blank.
      If Trim(Result) = "" Then _
         Modif(22016S, -1S, 0)

   End Sub


   ''' <summary>
   ''' Adds one call on top of the KSA list, for 21504, the code just below the two 21505 rows of
   ''' the table.
   ''' </summary>
   Public Sub KSC_Accs_()
      KSA_Accs_()
      Modif(21504S, -1S, 0)
   End Sub

#End Region

#Region "Definirajmo damn REFERENCES !!!"

   ''' <summary>
   ''' Triples of code, a number and a reference template. KS__FinishRef_ reads the ? and ! marks at
   ''' fixed positions, expands a trailing ll, and strips a trailing a or _inv.
   ''' </summary>
   Public Sub KS__Refs_()
      KVar = New Object() {6144S, 0, "KS???ED?ll", _
      5632S, 0, "KS??tET4ll", 6664S, 0, "KS??vEV4ll", 6659S, 0, "KS??vED4ll", 7680S, 0, _
      "KS??!ET4AF", 10816S, 0, "KS??!DLC4a", 10784S, 0, "KS??!DLC4a_inv", 10880S, 0, "KS??!DLF4a", 10848S, _
      0, "KS??!DLE4a", 11328S, 0, "KSA?!DTC40", 11296S, 0, "KSA?!DTC40", 13312S, 0, "KSA?!DXC40", _
      11840S, 0, "KSA?!DZCH4a", 11808S, 0, "KSA?!DZCG4a", 11904S, 0, "KSA?!DZE4a_inv", _
      11872S, 0, "KSA?!DZE4a", 12544S, 0, "KSA?!DMCK4a_inv", 12512S, 0, "KSA?!DMCL4a_inv", _
      12480S, 0, "KSA?!DMBK4a_inv", 12448S, 0, "KSA?!DMBL4a_inv", 12672S, 0, "KSA?!DMBK4a", _
      12640S, 0, "KSA?!DMCK4a", 12608S, 0, "KSA?!DMBL4a", 12576S, _
      0, "KSA?!DMCL4a", 2400S, 0, "KSA100AB4", 2432S, 400, "KS??!AB4", _
      2439S, 0, "KS??!ABG4", 2441S, 0, "KS??!ABG4", 2440S, 0, "KS??!ABD4", _
      2442S, 0, "KS??!ABD4", 2471S, 0, "KSA?!ABGD4", 2473S, 0, "KSA?!ABGD4", 2472S, 0, "KSA?!ABDD4", _
      2474S, 0, "KSA?!ABDD4", 2560S, 0, "KS??!ABT4", 512S, 0, "KS??!AE4", 5056S, 400, "KSA?!AB4", 5088S, 400, _
      "KSA??EGX1", 3584S, 0, "MSG01220"}

   End Sub

#End Region

#Region "Rename and Finish Refference"

   ''' <summary>
   ''' Turns the template in KVar into a finished reference using the parameter list in KVar2, and
   ''' writes both back. The steps run in a fixed order (range letter, pole, length suffix, tap-off
   ''' swap, rating, _inv, the a suffix, M marking, final renames), and later steps match text the
   ''' earlier ones produced, so reordering them changes the results.
   ''' </summary>
   Public Sub KS__FinishRef_()
      Dim RefName1 As String = KVar
      Dim ValueA As String
      Dim ParamVal As Object
      Dim Params As Object = KVar2
      ' KVar is emptied once read and is only filled again at the end of the sub.
      KVar = ""
      Dim ParamVal2 As Object
      Dim Length As Short
      Dim Profile As Short = CurrentRun(2)
      Dim Pole As Short = CurrentRun(3)
      Dim pDs, Wr As Short
      Dim MorePlugs, Norm, Newstep0 As Boolean
      Dim FbLeg As Short

      If GetProp(CurrentRun(0), "KS_STEP", ParamVal) Then
         Newstep0 = (ParamVal = 0)
      End If

      ' Norm is taken from the raw template before its third character is filled, so every non-KSC
      ' range is Norm and a KSC element is Norm only when its template has a literal A there.
      Norm = CurrentRun(1) <> "KSC" Or Mid(RefName1, 3, 1) = "A"

      ' Only the third character of the range name is used: with range KSC, KS???ED?ll becomes
      ' KSC??ED?ll.
      If Mid(RefName1, 3, 1) = "?" Then RefName1 = Left(RefName1, 2) & Mid(CurrentRun(1), 3, 1) & Mid(RefName1, 4)

      If Mid(RefName1, 8, 1) = "?" Then
         ' A pole count of 3 is written as 4 for profile 1000 or outside Norm; other counts are
         ' written as given.
         If Pole = 3 And (Profile = 1000 Or (Not Norm)) Then Pole = 4
         RefName1 = Left(RefName1, 7) & Format(Pole, "0") & Mid(RefName1, 9)
      End If

      'Finished Element
      If Right(RefName1, 2) = "ll" And FindParam(LEG1, Params, ParamVal, ParamVal2) Then
         ' Only templates ending in ll reach this branch, and only when LEG1 is present.
         Length = CShort(ParamVal)

         ' pDs marks where the two ll characters start; from there on the name is replaced by
         ' ValueA at the end of the branch, e.g. KSC??ED4ll keeps KSC??ED4.
         pDs = Len(RefName1) - 2
         ' With SPEC the suffix is just A, and the ED and EV rules below are skipped.
         If FindParam(SPEC, Params, ParamVal, ParamVal2) Then
            ValueA = "A"
         Else
            ' The first two digits of the length: 3000 gives 30, 1500 gives 15 and 800 gives 80.
            ValueA = Left(Format(Length, "00"), 2)

            ' Reads the two characters just before the ll, positions 6 and 7 in a ten-character
            ' template.
            If Mid(RefName1, pDs - 2, 2) = "ED" Then
               If Length = 3000 Or Length = 5000 Then
                  If Not Pole = 3 Then
                     ' Pole here may already have been raised from 3 to 4 above. With a count
                     ' other than 3, MorePlugs follows the element's plug kind; with 3 it depends
                     ' only on the profile being up to 400.
                     MorePlugs = (Params(0) And MASKP) = PLUG4PM
                  Else
                     MorePlugs = Profile <= 400
                  End If
               Else
                  MorePlugs = False
               End If

               ' For example, 3000 with MorePlugs set and a profile up to 400 gives "3012", so
               ' "KSC??ED4ll" ends as "KSC??ED43012".
               If MorePlugs Then
                  ' With MorePlugs, 5000 gives 5020 up to profile 400 and 5018 above, and 3000
                  ' above 400 gives 3010.
                  If Length = 5000 Then
                     If Profile <= 400 Then ValueA = ValueA & "20" Else ValueA = ValueA & "18"
                  End If
                  If Length = 3000 Then
                     If Profile <= 400 Then ValueA = ValueA & "12" Else ValueA = ValueA & "10"
                  End If
               Else
                  ' Without extra plugs: 5000 gives 5010, 3000 gives 306, 2000 gives 208 or 206,
                  ' 1500 gives 156 or 154, and 800 gives 081, dropping the 80 from the length.
                  If Length = 5000 Then ValueA = ValueA & "10"
                  If Length = 3000 Then ValueA = ValueA & "6"
                  If Length = 2000 Then
                     If Profile <= 400 Then ValueA = ValueA & "8" Else ValueA = ValueA & "6"
                     ' Also rewrites characters 5 to 8 as !ED4 while keeping the first four and
                     ' the tail, so pDs still fits: KSC??ED4ll becomes KSC?!ED4ll, and the
                     ' direction step later sees the ! and picks rating slot 3.
                     RefName1 = Left(RefName1, 4) & "!ED4" & Mid(RefName1, 9)
                  End If
                  If Length = 1500 Then
                     If Profile <= 400 Then ValueA = ValueA & "6" Else ValueA = ValueA & "4"
                     RefName1 = Left(RefName1, 4) & "!ED4" & Mid(RefName1, 9)
                  End If
                  If Length = 800 Then ValueA = "081"
               End If
            End If

            ' For EV templates: 2500 gives 254, 2000 gives 203 and 1500 gives 153; other lengths
            ' keep just the two digits.
            If Mid(RefName1, pDs - 2, 2) = "EV" Then
               If Length = 2500 Then ValueA = ValueA & "4"
               If Length = 2000 Or Length = 1500 Then ValueA = ValueA & "3"
            End If
         End If

         RefName1 = Left(RefName1, pDs) & ValueA

      End If

      'Tap-Off
      If (RefName1.IndexOf("ET4A") > 0) And Not Newstep0 Then
         ' Old step only; MASKT bits equal to 4 give CM4A, any other value ET43A.
         If (Params(0) And MASKT) = &H4S Then ValueA = "CM4A" Else ValueA = "ET43A"
         RefName1 = RefName1.Replace("ET4A", ValueA)
         RefName1 = RefName1.Replace("KS??t", "KS??!")
      End If

      'Direction
      If Mid(RefName1, 4, 1) = "?" Then
         pDs = 0
         ValueA = Mid(RefName1, 5, 1)
         If ValueA = "v" Then pDs = 1
         If ValueA = "t" Then pDs = 2
         If ValueA = "!" Then pDs = 3
         ' Length is set only by the "ll" branch above; otherwise it is 0 and this test fails.
         If Mid(RefName1, 6, 3) = "ED3" And (Profile < 250) And (Length = 3000 Or Length = 5000) Then
            ' An ED3 piece of 3000 or 5000 under profile 250 is forced to slot 3.
            pDs = 3
         End If

         ' With SPEC, a second value of 1 forces slot 1, then a Norm t forces 3, then a non-Norm
         ' ET or CM forces 4; a later test overrides an earlier one.
         If FindParam(SPEC, Params, ParamVal, ParamVal2) Then
            If ParamVal2 = 1 Then pDs = 1
            If Norm And ValueA = "t" Then pDs = 3
            If (Not Norm) And ((Mid(RefName1, 6, 2) = "ET") Or (Mid(RefName1, 6, 2) = "CM")) Then pDs = 4
         End If

         ' Worked example: slot 3 at profile 630 gives 800 in the KSC range (Norm false) but 630
         ' for a KSA element; slot 1 at profile 160 gives 250.
         ValueA = TxtRating(pDs, Norm)

         'Ratings
         If Mid(RefName1, 6, 5) = "ED408" Then
            ' Only an ED4 piece of length 800, whose suffix is 081, matches here; its rating moves
            ' from 500 to 630, and from 800 to 1000 only when Norm.
            If ValueA = "500" Then ValueA = "630"
            If (ValueA = "800") And Norm Then ValueA = "1000"
         End If

         ' The rating replaces characters 4 and 5: at profile 250, KSC?!ED4208 becomes
         ' KSC250ED4208.
         RefName1 = Left(RefName1, 3) & ValueA & Mid(RefName1, 6)
      End If

      ' _inv is removed before the a test below, so a template ending in a_inv still reaches the a
      ' branch.
      If Right(RefName1, 4) = "_inv" Then
         RefName1 = Left(RefName1, Len(RefName1) - 4)
         ' The LINV change to Params reaches the caller through KVar2 at the end.
         Call UpdateParam(LINV, Params, 1, 0)
      End If

      If Right(RefName1, 1) = "a" Then
         ' pDs is reused here to hold the element family from the MASKU bits.
         pDs = Params(0) And MASKU
         RefName1 = Left(RefName1, Len(RefName1) - 1)

         'Ratings
         If (Not Newstep0) And FindParam(SPEC, Params, ParamVal, ParamVal2) Then
            ' Wr is the leg length compared against, 250 up to profile 400 and 300 above; ValueA
            ' stays 3 when no leg matches.
            If Profile <= 400 Then Wr = 250 Else Wr = 300
            ValueA = "3"

            If pDs = ELBOW Then
               If Norm And Not FindParam(ANGL, Params, ParamVal, ParamVal2) Then
                  If FindParam(LEG1, Params, ParamVal, ParamVal2) And (ParamVal = Wr) Then ValueA = "1"
                  ' LEG2 is tested after LEG1, so when both equal Wr the suffix is 2.
                  If FindParam(LEG2, Params, ParamVal, ParamVal2) And (ParamVal = Wr) Then ValueA = "2"

                  ParamVal = Params(0) And MASKP
                  ' RGT always becomes DLR; LFT becomes DLR only with suffix 3, and otherwise DLL
                  ' with LINV updated. For example, KSA250DLC4 for a left elbow with LEG1 = 250
                  ' becomes KSA250DLL41 once the 1 is appended.
                  If (ParamVal = RGT) Or ((ParamVal = LFT) And (ValueA = "3")) Then
                     RefName1 = RefName1.Replace("DLC", "DLR")
                  Else
                     If ParamVal = LFT Then
                        RefName1 = RefName1.Replace("DLC", "DLL")
                        Call UpdateParam(LINV, Params, Nothing, 0)
                     End If
                  End If
               End If
            Else
               ' Non-elbow families get 1 only when both LEG1 and LEG3 equal Wr; the nested If
               ' checks LEG3 only after LEG1 matches.
               If FindParam(LEG1, Params, ParamVal, ParamVal2) And (ParamVal = Wr) _
               Then If FindParam(LEG3, Params, ParamVal, ParamVal2) And (ParamVal = Wr) Then ValueA = "1"
            End If

            RefName1 = RefName1 & ValueA
         End If

         'Ekscentar
         FbLeg = 0
         ' FBL1 wins over FBL2 and FBL2 over FBL3; only whether one is found matters, not its
         ' value.
         If FindParam(FBL1, Params, ParamVal, ParamVal2) Then
            FbLeg = 1
         Else
            If FindParam(FBL2, Params, ParamVal, ParamVal2) Then
               FbLeg = 2
            Else
               If FindParam(FBL3, Params, ParamVal, ParamVal2) Then
                  FbLeg = 3
               End If
            End If
         End If

         ' Suffix precedence is a fire-barrier leg, then ANGL (B), then SPEC (A), then 0, with 01
         ' only for old-step elbows. Continuing the example, KSA250DLL41 with SPEC and no FBL or
         ' ANGL ends as KSA250DLL41A.
         If FbLeg > 0 Then
            If Newstep0 Then RefName1 = RefName1 & "CF" Else RefName1 = RefName1 & "F"
         Else
            If FindParam(ANGL, Params, ParamVal, ParamVal2) Then
               RefName1 = RefName1 & "B"
            Else
               If FindParam(SPEC, Params, ParamVal, ParamVal2) Then
                  RefName1 = RefName1 & "A"
               Else
                  If Newstep0 Or (Not (pDs = ELBOW)) Then
                     RefName1 = RefName1 & "0"
                  Else
                     RefName1 = RefName1 & "01"
                  End If
               End If
            End If
         End If
      End If

      'M-Observation
      If (Not Newstep0) And Norm And FindParam(MLNK, Params, ParamVal, ParamVal2) Then
         ' pDs is read again from MASKU here, as the a branch may not have run.
         pDs = Params(0) And MASKU
         If pDs = ELBOW And RefName1.IndexOf("DL") > 0 Then
            ValueA = Right(RefName1, 3)
            ' Only suffixes 1 to 3 followed by A or F qualify. The example KSA250DLL41A becomes
            ' KSA250DLL41AM, then KSA250DLC41AM, then KSA250DLC4AM; an F form ends in 4CFM.
            If ValueA = "41A" Or ValueA = "42A" Or ValueA = "43A" Or _
               ValueA = "41F" Or ValueA = "42F" Or ValueA = "43F" Then
               RefName1 = RefName1 & "M"
               RefName1 = RefName1.Replace("DLL", "DLC").Replace("DLR", "DLC")
               RefName1 = RefName1.Replace("41A", "4A").Replace("42A", "4A").Replace("43A", "4A")
               RefName1 = RefName1.Replace("41F", "4CF").Replace("42F", "4CF").Replace("43F", "4CF")
            End If
         End If

         ' These match the ET43A forms made by the old-step tap-off swap, which is why this block
         ' is also limited to the old step.
         If pDs = TRANSPORT And Right(RefName1, 5) = "ET43A" Then RefName1 = RefName1.Replace("ET43A", "ET4AM")
         If pDs = FIREBARRIER And Right(RefName1, 6) = "ET43AF" Then RefName1 = RefName1.Replace("ET43AF", "ET4AFM")
      End If

      ' Only these exact names under profile 400 take the 250 form; other names containing 400ET
      ' are left as they are.
      If (RefName1 = "KSA400ET430" Or RefName1 = "KSA400ET450" Or RefName1 = "KSC400ET430") And Profile < 400 Then
         RefName1 = RefName1.Replace("400ET", "250ET")
      End If
      ' Runs after every other step, so it sees the final name; only these three full names move
      ' from KSC250 to KSC400.
      If RefName1 = "KSC250DLC4A" Or RefName1 = "KSC250DLE4A" Or RefName1 = "KSC250DLF4A" Then _
         RefName1 = RefName1.Replace("KSC250", "KSC400")

      ' Both outputs are written back together, since Params may have been changed by UpdateParam
      ' above.
      KVar = RefName1
      KVar2 = Params

   End Sub 'KS__FinishRef_

#End Region

   ''' <summary>
   ''' Rewrites the dimension text in KVar. On the old step it renames the l, a, b and c keys to
   ''' capitals and turns each 7= key into an X key plus a matching Y key equal to the full value
   ''' minus the offset; on the new step it only turns the 7 of the first 7= into x.
   ''' </summary>
   Public Sub KS__FinishDim_()
      Dim RefName1 As String
      Dim ValueA As String
      Dim StepVal As Object
      Dim pDs, i, Full, Offset As Short
      Dim Newstep0 As Boolean

      If GetProp(CurrentRun(0), "KS_STEP", StepVal) Then
         Newstep0 = (StepVal = 0)
      End If

      RefName1 = KVar

      If Not Newstep0 Then
         ' The replacements are case-sensitive and run in this order, so keys already written as
         ' A=, B= or C= are left alone.
         RefName1 = RefName1.Replace("l=", "A=").Replace("a=", "A=").Replace("b=", "B=").Replace("c=", "C=")
      End If

      ' pDs is the 1-based position of the first 7=, or 0 when there is none.
      pDs = InStr(1, RefName1, "7=")

      If pDs > 0 Then
         If Newstep0 Then
            ' Left keeps the text before the 7 and Mid from pDs + 1 keeps everything from the =
            ' on, so only that one character changes: 7=120 becomes x=120. Any later 7= is left as
            ' is.
            RefName1 = Left(RefName1, pDs - 1) & "x" & Mid(RefName1, pDs + 1)
         Else
            ' The 7=a, 7=b and 7=c forms are replaced first; a bare 7= left after them is taken as
            ' Xa=.
            RefName1 = RefName1.Replace("7=a", "Xa=").Replace("7=b", "Xb=").Replace("7=c", "Xc=")
            RefName1 = RefName1.Replace("7=", "Xa=")

            ' For A, B and C in turn: Full is read after the capital key, Offset after the
            ' matching X key, and Y = Full - Offset is inserted right after the offset digits.
            ' Example: A=1200,Xa=300 becomes A=1200,Xa=300,Ya=900.
            For i = 0 To 2
               ValueA = Chr(65 + i) & "="
               pDs = InStr(RefName1, ValueA)
               If pDs > 0 Then
                  ' Val reads digits until the first non-numeric character, so the comma ends the
                  ' number; CShort raises an OverflowException for a value outside the Short
                  ' range.
                  Full = CShort(Val(Mid(RefName1, pDs + 2)))
                  ValueA = "X" & Chr(97 + i) & "="
                  pDs = InStr(RefName1, ValueA)
                  If pDs > 0 Then
                     Offset = CShort(Val(Mid(RefName1, pDs + 3)))
                     ValueA = CStr(Offset)
                     ' pDs + 2 is the = sign, so adding the digit count of CStr(Offset) lands on
                     ' the last digit; this holds when the digits after the X key read back
                     ' exactly as CStr(Offset).
                     pDs = pDs + 2 + ValueA.Length
                     ValueA = CStr(Full - Offset)
                     RefName1 = Left(RefName1, pDs) & ",Y" & Chr(97 + i) & "=" & ValueA & Mid(RefName1, pDs + 1)
                  End If
               End If
            Next
         End If
      End If

      pDs = InStr(1, RefName1, "W=")

      ' The rewritten text goes back through KVar for the caller.
      KVar = RefName1

   End Sub 'KS__FinishDim_

   ''' <summary>
   ''' Maps the profile in CurrentRun(2) to rating text by slot k. Slots 0 to 2 give the profile's
   ''' own digits with two raises, slots 3 and 4 map by profile group, and slot 5 and up return the
   ''' group's second value.
   ''' </summary>
   Private Function TxtRating(ByRef k As Short, ByVal bAlu As Boolean) As String
      Dim ValueA As Object, y As String
      Dim Profile As Short = CurrentRun(2)
      If k < 3 Then
         ' Str puts a leading space before a positive number, which Mid from 2 drops: 630 gives
         ' 630.
         y = Mid(Str(Profile), 2)
         ' Slot 1 raises 160 to 250, and slot 2 raises anything below 400 to 400.
         If (k = 1) And (Profile = 160) Then y = "250"
         If (k = 2) And (Profile < 400) Then y = "400"
      Else
         ' Slots 3 and 4: 100 to 250 give 250, 400 gives 400, 500 and 630 give 630 with bAlu or
         ' slot 4 and 800 otherwise, 800 and 1000 give 1000 with bAlu and 800 otherwise. Slot 5
         ' gives 250 up to 400 and 800 from 500. Any other profile leaves y unassigned, so slots 3
         ' and 4 return Nothing.
         Select Case Profile
            Case 100, 160, 250
               ValueA = "250" : y = "250"
            Case 400
               ValueA = "250" : y = "400"
            Case 500, 630
               ValueA = "800"
               If bAlu Or (k = 4) Then y = "630" Else y = "800"
            Case 800, 1000
               ValueA = "800"
               If bAlu Then y = "1000" Else y = "800"
         End Select
      End If
      ' k is ByRef but never assigned here.
      If k < 5 Then TxtRating = y Else TxtRating = CStr(ValueA)
   End Function

   ''' <summary>
   ''' Places the start snap (begin True) or end snap, then the joint block chosen by profile (250
   ''' up to 400, 800 above) and the ending block, all at the current UCS origin. Only after these
   ''' inserts does it read retract and width, return them through the ByRef arguments, and move the
   ''' UCS along X by retract.
   ''' </summary>
   Public Sub KS_Begin3D(ByRef retract As Short, ByRef width As Short, ByRef begin As Boolean)
      Dim Cpr As AcadBlockReference
      Dim BlockName As String

      If begin Then
         Insert("devsnap1", PT000, 30, 180)
      Else
         Insert("devsnap2", PT000, 30, 180)
      End If

      BlockName = "KS_joint"
      If CurrentRun(2) <= 400 Then BlockName = BlockName & "250" Else BlockName = BlockName & "800"
      Cpr = Insert(BlockName, PT000, 1, 0)
      ExplodeStretch(Cpr, True, True, "0")
      Cpr = Insert("KS_ending", PT000, 1, 0)
      ExplodeStretch(Cpr, True, False, "0")

      ' Read after the inserts and ExplodeStretch calls, so these are the values KVar and KVar2
      ' hold at this point, not necessarily what the caller loaded.
      retract = KVar
      width = KVar2(0)
      ' Callers draw from this moved origin, which is why the straight piece subtracts retract at
      ' both ends of its length.
      UCS("TRANSX", retract, Nothing, Nothing)
   End Sub

   ''' <summary>
   ''' Far-end counterpart of KS_Begin3D: ending and joint turned 180 and the end snap at 0, with no
   ''' UCS move, so the UCS stays where the caller left it.
   ''' </summary>
   Public Sub KS_End3D()
      Dim BlockName As String
      Dim Cpr As AcadBlockReference

      Cpr = Insert("KS_ending", PT000, 1, 180)
      ExplodeStretch(Cpr, True, True, "0")
      BlockName = "KS_joint"
      If CurrentRun(2) <= 400 Then BlockName = BlockName & "250" Else BlockName = BlockName & "800"
      Cpr = Insert(BlockName, PT000, 1, 180)
      ExplodeStretch(Cpr, True, True, "0")
      Insert("devsnap2", PT000, 30, 0)
   End Sub

#Region "Straight3D"

   ''' <summary>
   ''' Draws a straight piece from the parameter list in KVar: start joint, a profile of length
   ''' minus two retracts, side plugs from a position table picked by family, length, plug kind and
   ''' profile, an optional fire-barrier block, then the end joint.
   ''' </summary>
   Public Sub KS__Straight3D_()

      Dim L As Short
      Dim Wv As Short
      Dim Retract As Short
      Dim Length As Short
      Dim ParamVal2 As Object
      Dim Plugs As Object
      Dim Params As Object
      Dim ElemCode As Short
      Dim D As Short
      Dim Pls As Short
      Dim Cpr As AcadBlockReference
      'POINT3D
      Dim pol As Double() = New Double(2) {}
      Dim Plug3D As String
      Dim CalcBars As Boolean
      Dim Conc1 As Boolean

      ' CalcBars selects the 250 plug block and positions for profiles up to 400, and the 800 ones
      ' above.
      CalcBars = CurrentRun(2) <= 400
      Params = KVar
      ElemCode = Params(0)
      Conc1 = (ElemCode And MASKP) = PLUG4PM
      KS_Begin3D(Retract, Wv, True)

      FindParam(LEG1, Params, Plugs, ParamVal2)
      Length = Plugs
      ' A 3000 piece gets a profile of 3000 - 2 × retract, since the UCS was moved by retract in
      ' KS_Begin3D and is moved by retract again below.
      L = Length - Retract - Retract
      ' The extra parentheses pass a copy of L, so InsertProfile cannot change it even through a
      ' ByRef parameter.
      InsertProfile((L), False, "")

      UCS("TRANSX", Retract, Nothing, Nothing)
      ' Plugs is cleared so that a family or length without a plug list draws no plugs.
      Plugs = Nothing

      Select Case ElemCode And MASKU
         Case DISTRIB
            Select Case Length
               Case 3000, 5000
                  ' For three poles outside the KSC range the plug kind is ignored, and the
                  ' concentrated layout is used exactly when the profile is up to 400.
                  If (CurrentRun(3) = 3S) And (CurrentRun(1) <> "KSC") Then Conc1 = CalcBars

                  If Conc1 Then
                     If CalcBars Then
                        ' Values come in pairs, the first placed on one side and the second on the
                        ' other; these 20 values give 10 pairs for 5000.
                        Plugs = New Object() {365, 135, 865, 635, 1365, 1135, 1865, 1635, 2365, 2135, _
                        2865, 2635, 3365, 3135, 3865, 3635, 4365, 4135, 4865, 4635}

                        ' Index 11 keeps the first 12 values, 6 pairs, the last at 2865 and 2635,
                        ' all inside a 3000 piece.
                        If Length = 3000 Then ReDim Preserve Plugs(11)
                     Else
                        If Length = 5000 Then
                           Plugs = New Object() {500, 250, 1000, 750, 1500, 1250, 2000, 1750, 2750, _
                           2250, 3250, 3000, 3750, 3500, 4250, 4000, 4750, 4500}
                        Else
                           Plugs = New Object() {500, 250, 1000, 750, 1750, 1250, 2250, 2000, 2750, 2500}
                        End If
                     End If
                  Else
                     If CalcBars Then
                        Plugs = New Object() {865, 135, 1865, 1135, 2865, 2135, 3865, 3135, 4865, 4135}
                     Else
                        Plugs = New Object() {750, 250, 1750, 1250, 2750, 2250, 3750, 3250, 4750, 4250}
                     End If

                     ' Index 5 keeps 3 pairs; for profiles up to 400 these are 865/135, 1865/1135
                     ' and 2865/2135.
                     If Length = 3000 Then ReDim Preserve Plugs(5)
                  End If
               Case 1500, 2000
                  If CalcBars Then
                     Plugs = New Object() {365, 135, 865, 635, 1365, 1135, 1865, 1635}
                  Else
                     Plugs = New Object() {500, 250, 1250, 750, 1750, 1500}
                  End If

                  ' 1500 drops the last pair: 4 pairs become 3 with CalcBars (last 1365/1135) and
                  ' 3 become 2 without (last 1250/750).
                  If Length = 1500 Then ReDim Preserve Plugs(UBound(Plugs) - 2)
            End Select
         Case FLOORDISTRIB
            ' For floor distribution the MASKT bits, not the length, pick the layout.
            Pls = ElemCode And MASKT
            Select Case Pls
               Case 8
                  If CalcBars Then
                     ' A 0 in a pair skips that side, so these layouts put plugs on the second
                     ' side only.
                     Plugs = New Object() {0, 135, 0, 635, 0, 1135, 0, 1635}

                     ' Only profile exactly 400 moves the first plug from 135 to 150.
                     If CurrentRun(2) = 400 Then Plugs(1) = 150
                  Else
                     Plugs = New Object() {0, 250, 0, 750, 0, 1250, 0, 1750}
                  End If

                  ' 2000 and 1500 keep 3 of the 4 plugs.
                  If (Length = 2000) Or (Length = 1500) Then ReDim Preserve Plugs(5)
               Case 3
                  Plugs = New Object() {0, 250}

               Case 9
                  Plugs = New Object() {0, 250, 0, 750, 0, 1250}
                  ' Layout 9 also sets D = 2250 for the KS_fb block, unless FBL1 gives a value
                  ' below.
                  D = 2250
            End Select
         Case Else
      End Select

      ' Plugs is still Nothing for other families, unlisted lengths and other MASKT values, so no
      ' plugs are inserted.
      If Plugs IsNot Nothing Then
         Plug3D = "KS_plug"
         If CalcBars Then Plug3D = Plug3D & "250" Else Plug3D = Plug3D & "800"

         ' Every table above has an even count, so stepping by 2 keeps K + 1 in range.
         For K As Short = 0 To UBound(Plugs) Step 2
            'Plug 1
            If Plugs(K) > 0 Then
               ' Side-one plugs go at X = -position and Y = -Wv/2 turned -90, side-two plugs at
               ' +Wv/2 turned 90; pol is reused for each.
               pol(0) = -Plugs(K)
               pol(1) = -Wv / 2
               pol(2) = 0
               Insert(Plug3D, pol, 1, -90)
               ' pol is shifted in place after the plug insert, so for the 800 block the snap sits
               ' 13 further along -X on side one and +X on side two.
               If Not CalcBars Then pol(0) = pol(0) - 13
               Insert("plugsnap", pol, 30, -90)
            End If
            'Plug 2
            If Plugs(K + 1) > 0 Then
               pol(0) = -Plugs(K + 1)
               pol(1) = Wv / 2
               pol(2) = 0
               Insert(Plug3D, pol, 1, 90)
               If Not CalcBars Then pol(0) = pol(0) + 13
               Insert("plugsnap", pol, 30, 90)
            End If
         Next K
      End If

      ' Plugs now holds the &H80 parameter, not the plug list. For example, 3000 - 1000 places the
      ' block at 2000.
      If FindParam(FBL1, Params, Plugs, ParamVal2) Then D = (Length - Plugs)
      ' D stays 0 unless layout 9 or FBL1 set it; an FBL1 value at or above Length gives D of zero
      ' or less and skips the block.
      If D > 0 Then
         pol(0) = -D
         pol(1) = 0
         pol(2) = 0
         Cpr = Insert("KS_fb", pol, 1, 0)
         ExplodeStretch(Cpr, True, True, "0")
      End If
      KS_End3D()
   End Sub

#End Region


   ''' <summary>
   ''' Draws each leg of an elbow, tee or cross from the same start: leg 1 always, leg 3 for a cross
   ''' and leg 2 for a tee or cross, each as a path from GetPathFromParams followed by its end
   ''' joint.
   ''' </summary>
   Public Sub KS__Elbow3D_()

      Dim Family As Short
      Dim Params As Object
      Dim Retract As Short
      Dim Wid As Short
      Params = KVar
      Family = Params(0) And MASKU
      KS_Begin3D(Retract, Wid, True)

      Dim Path As Object

      'Plane 1
      UCS("PUSH", Nothing, Nothing, Nothing)
      ' The path is built with retract at both ends, matching the UCS moves made by KS_Begin3D and
      ' the TRANSX after the path.
      Path = GetPathFromParams(Params, Retract, Retract, 1S)
      InsertProfile(Path, False, "")
      UCS("TRANSX", Retract, Nothing, Nothing)

      KS_End3D()
      If Family = CROSS Then
         ' POP+PUSH returns to the start saved before leg 1 and saves it again, so each further
         ' leg starts from the same point; FORGET at the end drops the saved entry.
         UCS("POP+PUSH", Nothing, Nothing, Nothing)
         Path = GetPathFromParams(Params, Retract, Retract, 3S)
         InsertProfile(Path, False, "")
         UCS("TRANSX", Retract, Nothing, Nothing)
         KS_End3D()
      End If

      ' A cross draws its legs in the order 1, 3, 2.
      If (Family = TEE) Or (Family = CROSS) Then
         UCS("POP+PUSH", Nothing, Nothing, Nothing)
         Path = GetPathFromParams(Params, Retract, Retract, 2S)
         InsertProfile(Path, False, "")
         UCS("TRANSX", Retract, Nothing, Nothing)
         KS_End3D()
      End If

      UCS("FORGET", Nothing, Nothing, Nothing)

   End Sub

   ''' <summary>
   ''' Draws an end feed, cable box, control box or end cover from the parameter list in KVar. The
   ''' block name, bar sizes and lead are chosen first; then directions 1, 7 and 8 draw the joint
   ''' reversed at the far end, and every other direction draws from the start. Any other family
   ''' returns without drawing.
   ''' </summary>
   Public Sub KS__Alim3D_()

      Dim Params As Object
      Dim Retract As Short
      Dim Wid As Short
      Dim ParamVal As Object
      Dim ParamVal2 As Object
      Dim BlockName As String
      Dim Profile As Short
      Dim Kind As Short
      Dim Direction As Short
      Dim BlockRef As AcadBlockReference
      Dim UcsPushed As Boolean
      Dim Family As Short
      Dim N As Short
      Dim Kop As Boolean
      Dim Bars1 As Short() = New Short(2) {}
      Dim Bars2 As Short() = New Short(2) {}
      Dim Gap As Short
      Dim Pos_x As Double() = New Double(2) {}
      Params = KVar
      Family = Params(0) And MASKU
      Kind = Params(0) And MASKP
      Profile = CurrentRun(2)
      ' Measuring boxes are drawn as cable boxes.
      If Family = BOX_MEASURE Then Family = BOX_CBL
      N = 0
      Select Case Family
         Case ALIM
            'Alim
            BlockName = TxtRating(5S, True)
            ' Every end feed gets a 5 lead; in the 250 case N starts at 5, and N = N - Bars1(0)
            ' below takes it off again.
            Bars1(0) = 5
            If BlockName = "250" Then
               Bars1(1) = &H126S
               Bars1(2) = &H51S
               BlockName = "KS_alim250"
               N = Bars1(0)
               If CurrentRun(3) = 3S Then BlockName = BlockName & "tri"
            End If
            If BlockName = "500" Then
               Bars1(1) = &H172S
               Bars1(2) = &HFAS
               Bars2(0) = &H8FS
               Bars2(1) = &H5S
               Bars2(2) = &H25S
               BlockName = ""
            End If
            ' The 250 bars are 294 (&H126) and 81 (&H51); the 800 case uses 370 (&H172), 290
            ' (&H122) and a second set of 166, 5 and 73, and clears BlockName so that only
            ' MakeBars draws.
            If BlockName = "800" Then
               Bars1(1) = &H172S
               Bars1(2) = &H122S
               Bars2(0) = &HA6S
               Bars2(1) = &H5S
               Bars2(2) = &H49S
               BlockName = ""
            End If
         Case BOX_CBL
            'Cables
            If Kind = &H160S Then
               ' Kind &H160 uses a fixed block; other kinds build KS_cbl, plus d for kind &H1A0,
               ' plus the slot-3 rating, e.g. KS_cbld250 at profile 250.
               BlockName = "KS_cbl100"
            Else
               BlockName = "KS_cbl"
               If Kind = &H1A0S Then BlockName = BlockName & "d"
               BlockName = BlockName & TxtRating(3S, True)
            End If
         Case BOX_CTRL
            ' Slot 3 with bAlu True gives 630 for profiles 500 and 630, e.g. KS_ctrl630.
            BlockName = "KS_ctrl" & TxtRating(3S, True)
            If Kop Then BlockName = BlockName & "SE"
         Case ENDCOVER
            'Closing devices
            If Profile <= 400 Then BlockName = "KS_close250" Else BlockName = "KS_close800"
         Case Else
            Exit Sub
      End Select

      UcsPushed = False
      ' N is LEG1 plus any lead; without LEG1 it is 0, which drops the lead as well.
      If FindParam(LEG1, Params, ParamVal, ParamVal2) Then
         N = N + ParamVal
      Else
         N = 0
      End If
      If Kop Then N = 1144S
      Direction = Params(0) And MASKT
      ' Directions 1, 7 and 8 take the second branch; every other value, including 9, takes this
      ' one.
      If Not (Direction = 1) And Not (Direction = 7) And Not (Direction = 8) Then
         ' With N at 0 only the start snap is placed.
         If N > 0 Then
            KS_Begin3D(Retract, Wid, True)

            If Family = BOX_CTRL Then

               ' The control block is centred N / 2 from the run start, which lies retract behind
               ' this origin; the two profile halves are each N / 2 - retract - Gap long with 2 ×
               ' Gap between them.
               Pos_x(0) = N / 2 - Retract
               Pos_x(1) = 0
               Pos_x(2) = 0
               BlockRef = Insert(BlockName, Pos_x, 1, 0)
               BlockName = ""
               ' The profile is set to 800 only around this ExplodeStretch and restored straight
               ' after, so every later CurrentRun(2) read, including the joint size in KS_End3D,
               ' sees the real profile.
               CurrentRun(2) = 800
               ExplodeStretch(BlockRef, True, True, "0")
               CurrentRun(2) = Profile
               ' Gap is read from KVar after the insert and explode, and BlockName was cleared so
               ' the block is not inserted a second time at the end.
               Gap = KVar

               InsertProfile(N / 2 - Retract - Gap, False, "")
               UCS("TRANSX", Gap + Gap, Nothing, Nothing)
               InsertProfile(N / 2 - Retract - Gap, False, "")
               UCS("TRANSX", Retract, Nothing, Nothing)
               KS_End3D()
            Else
               ' Example with the 250 lead: LEG1 of 500 gives N = 505, back to 500 here; a profile
               ' of N - retract is drawn only when N exceeds retract, then the UCS moves 5 for the
               ' bars.
               N = N - Bars1(0)
               If N > Retract Then InsertProfile(N - Retract, False, "")
               If Bars1(0) > 0 Then _
                  UCS("TRANSX", Bars1(0), Nothing, Nothing)
            End If
         Else
            Insert("devsnap1", PT000, 30, 180)
         End If
      Else
         If N > 0 Then
            If Family = ALIM Then
               ' KS_alim250 blocks, including the tri form, first step back the 5 lead before
               ' moving the full N forward.
               If Left(BlockName, 10) = "KS_alim250" Then UCS("TRANSX", -Bars1(0), Nothing, Nothing)
               UCS("TRANSX", N, Nothing, Nothing)
            End If
            ' Rotating 180 before KS_Begin3D makes its blocks face back toward the start, and the
            ' PUSH/POP pair around it keeps that rotation and its retract move from reaching the
            ' rest of this branch.
            UCS("PUSH+ROTZ", Nothing, 180, 0)
            KS_Begin3D(Retract, Wid, False)
            UCS("POP", Nothing, Nothing, Nothing)
            ' Moves back to the start of the run and leaves one pushed entry, which the final POP
            ' removes.
            UCS("PUSH+TRANSX", -N, Nothing, Nothing)
            ' UcsPushed records that a UCS PUSH made in this branch is still open; it is popped at the
            ' end of the sub. Each path that sets it must push exactly once.
            UcsPushed = True
            ' The bars offset is taken off N here and then applied only inside its own PUSH/POP,
            ' so the profile is drawn from it without shifting the origin the rest of the sub
            ' uses.
            N = N - Bars1(0)
            If N > Retract Then
               UCS("PUSH", Nothing, Nothing, Nothing)
               If Bars1(0) > 0 Then _
                  UCS("TRANSX", Bars1(0), Nothing, Nothing)
               InsertProfile(N - Retract, False, "")
               UCS("POP", Nothing, Nothing, Nothing)
            End If
         Else
            ' With no length only the end snap is placed, but a PUSH is still made so the final
            ' POP has an entry to remove.
            UCS("PUSH", Nothing, Nothing, Nothing)
            UcsPushed = True
            Insert("devsnap2", PT000, 30, 0)
         End If
         ' Every direction 1, 7 or 8 case ends turned 180 about Z, so the bars and block below
         ' face the other way.
         UCS("ROTZ", Nothing, 180, 0)
      End If
      ' Only the end-feed cases set Bars1(1), so MakeBars runs for end feeds only.
      If Bars1(1) <> 0 Then
         UCS("PUSH+ROTX", Nothing, -90, Nothing)
         MakeBars(Params, Bars1, Bars2, 2S)
         UCS("POP", Nothing, Nothing, Nothing)
      End If
      If BlockName <> "" Then
         ' Cable boxes in directions 7 and 9 are flipped about X for the block and the KS_abcb
         ' insert; the matching POP follows them.
         If (Family = BOX_CBL) And ((Direction = 7) Or (Direction = 9)) _
            Then UCS("PUSH+ROTX", Nothing, 180, Nothing)

         BlockRef = Insert(BlockName, PT000, 1, 0)
         ' Kind &H1E0 adds a KS_abcb block 203 along X, turned -90 and moved 150 or 190 further,
         ' the same offsets KS__FinishDev_ uses.
         If Kind = &H1E0S Then
            UCS("PUSH+TRANSX", 203.0, Nothing, Nothing)
            UCS("ROTZ", Nothing, -90, Nothing)
            ' Below 400, not up to 400: profile 400 uses 190.
            If Profile < 400 Then N = 150 Else N = 190
            UCS("TRANSX", N, Nothing, Nothing)
            If (Direction = 7) Or (Direction = 9) Then UCS("ROTX", Nothing, 180, Nothing)
            Insert("KS_abcb", PT000, 1, 0)
            UCS("POP", Nothing, Nothing, Nothing)
         End If
         If (Family = BOX_CBL) And ((Direction = 7) Or (Direction = 9)) _
            Then UCS("POP", Nothing, Nothing, Nothing)
         ' Only end covers are exploded; the other blocks stay as block references.
         If Family = ENDCOVER Then _
            ExplodeStretch(BlockRef, True, True, "0")
      End If

      If UcsPushed Then UCS("POP", Nothing, Nothing, Nothing)


   End Sub

#Region "FLEXIBLE3D"

   Public Sub KS__Flex3D_()
   End Sub

#End Region

   ''' <summary>
   ''' Both insert subs hand straight off to Insert3D with nothing of their own.
   ''' </summary>
   Public Sub KS__Insert3D_()
      Insert3D()
   End Sub

   Public Sub KS__TapOff3D_()
      Insert3D()
   End Sub

   ''' <summary>
   ''' For a parameter list whose code falls in the 5056 group, looks up a 22529 device through
   ''' FindUdev and, when that returns 0, places it with InsertDev3D after UCS moves set by LEG1,
   ''' the direction bits and the profile.
   ''' </summary>
   Public Sub KS__FinishDev_()
      Dim Params As Object = KVar
      Dim ElemCode As Short = Params(0)
      Dim ParamVal2, ParamVal, Udev As Object
      Dim Direction As Short = ElemCode And MASKT
      ' And 32736 (&H7FE0) clears the five low bits and the sign bit, so codes 5056 to 5087 match;
      ' for example 5063 And 32736 gives 5056.
      If (ElemCode And 32736) = 5056 Then
         Udev = New Object() {22529S}
         Dim Shift As Short
         If FindUdev(22529S, Udev) = 0 Then
            ' Directions 7 and 8 are turned 180 first.
            If Direction = 7 Or Direction = 8 Then UCS("ROTZ", Nothing, 180, Nothing)
            ' LEG1 is parameter &HC8 (200), as used elsewhere.
            FindParam(LEG1, Params, ParamVal, ParamVal2)
            ' Shift is a Short, so LEG1 + 203.0 is rounded on assignment; LEG1 of 500 moves the
            ' UCS 703.
            Shift = ParamVal + 203.0
            UCS("TRANSX", Shift, Nothing, Nothing)
            ' Directions 7 and 9 turn +90 and the rest -90, so direction 7 gets both this turn and
            ' the 180 above.
            If Direction = 7 Or Direction = 9 Then Shift = 90 Else Shift = -90
            UCS("ROTZ", Nothing, Shift, Nothing)
            ' The 150 and 190 offsets, like the 203 above, are the ones used for the KS_abcb
            ' placement in KS__Alim3D_.
            If CurrentRun(2) < 400 Then Shift = 150 Else Shift = 190
            UCS("TRANSX", Shift, Nothing, Nothing)
            InsertDev3D(Udev, False)
         End If
      End If
   End Sub

End Module
