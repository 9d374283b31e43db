' Two routines that work relative to the current UCS. UCSProfile walks a list of distances and
' letter codes in order. It turns each pending rotation code into a UCS rotation and each distance
' into an X translation, moving the UCS step by step along a profile. MakeBars reads bar levels
' from params, with 10000 meaning absent, and lets the bit flags in k choose colour, side flip and
' hole placement. It draws each bar with MakeBox, as repeated or stacked copies or as stretched
' pairs chosen by the length of dimb, then draws one enclosing box from dimp and marks it with a
' snap circle on layer DEVSNAP.
Imports Autodesk.AutoCAD.Interop.Common

Partial Module Dev_3D
    ''' <summary>
    ''' Always returns True; dims may be a single value or an Object array, and entries are handled
    ''' in array order.
    ''' </summary>
    Public Function UCSProfile(ByRef dims As Object) As Boolean
        Dim i, j, k As Short
        Dim n As Double
        Dim ucode As String
        Dim rotcmd, fitname As String
        Dim ang As Double
        Dim vals As Object
        ' An Object array is used as it is; any other value is wrapped as a one-element array so the loops
        ' below handle both alike.
        If VarType(dims) = (VariantType.Array Or VariantType.Object) Then
            vals = dims
        Else
            vals = New Object() {dims}
        End If
        'remove neg values and count numeric entries
        i = 1
        ' Walks backwards and turns every numeric entry into an absolute Double, so the second
        ' loop only has to test for Double; i starts at 1 and stays 1 only when no entry is
        ' numeric.
        For k = UBound(vals) To 0 Step -1
            Select Case VarType(vals(k))
                Case VariantType.Short, VariantType.Integer, VariantType.Single, VariantType.Double
                    vals(k) = System.Math.Abs(CDbl(vals(k)))
                    i += 1
                Case VariantType.Currency, VariantType.Date, VariantType.String
            End Select
        Next
        ' With no distances the list becomes one zero move, giving a single TRANSX of 0.
        If i = 1 Then vals = New Object() {0.0}

        'scan for rots and ints. Turn and perform translations
        i = 0
        For j = 0 To UBound(vals)
            If VarType(vals(j)) = VariantType.String And i > 0 Then
                ucode = Left(vals(j), 1)
                If ucode = "U" Or ucode = "D" Or ucode = "L" Or ucode = "R" Then
                    rotcmd = ""
                    ' Example: "U" gives 90, so 180 - 90 = 90 degrees about Y; "D45" gives 180 -
                    ' 45 = 135, negated for D; "U-180" becomes 0 and turns 180. Other angles
                    ' outside 0 to under 180 leave rotcmd empty, so no turn is made.
                    ang = Val(Mid(vals(j), 2))
                    If ang = 0 Then ang = 90
                    If ang = -180 Then ang = 0
                    If ang >= 0 And ang < 180 Then
                        ang = Deg2Rad(180 - ang)
                        If ucode = "L" Or ucode = "R" Then
                            rotcmd = "ROTZ"
                        Else
                            rotcmd = "ROTY"
                        End If
                        If ucode = "R" Or ucode = "D" Then ang = -ang
                    End If
                End If
                ' T rolls about X, by 180 degrees when no angle follows.
                If ucode = "T" Then
                    ang = Val(Mid(vals(j), 2))
                    If ang = 0 Then ang = 180
                    ang = Deg2Rad(ang)
                    rotcmd = "ROTX"
                End If
                If ucode = "I" Then
                    fitname = Mid(vals(j), 2)
                Else
                    fitname = ""
                End If
            End If
            If VarType(vals(j)) = VariantType.Double Then
                If fitname <> "" Then
                    fitname = ""
                Else
                    i += 1
                    ' The pending rotation is applied just before the move that follows it, then
                    ' cleared so it is used once.
                    If rotcmd <> "" Then
                        UCS(rotcmd, , , ang)
                        rotcmd = ""
                    End If
                    n = vals(j)
                    UCS("TRANSX", n)
                End If
            End If
        Next
        UCSProfile = True
    End Function
    ''' <summary>
    ''' dimp gives the enclosing box length, width and height; dimb gives bar length, wall and
    ''' thickness, then optional count, Z offset and stretch sizes; k is a bit set read by the tests
    ''' below.
    ''' </summary>
    Public Sub MakeBars(ByRef params As Object, ByRef dimp As Object, ByRef dimb As Object, ByRef k As Short)
        Dim boxlen, highest, hi, i, lo, ki, ys, mult, pp, wall, wid, ht, lgt, th, ty As Double
        Dim nx(2) As Double
        Dim v, pt As Object
        Dim drawki As Boolean
        Dim kicolor, family, holepos, n As Short
        ' A level missing from params keeps the 10000 sentinel, which every later test treats as
        ' no bar.
        If FindParam(204, params, v, pt) = True Then hi = v Else hi = 10000 'hi
        If FindParam(205, params, v, pt) = True Then lo = v Else lo = 10000 'lo
        If FindParam(206, params, v, pt) = True Then i = v Else i = 10000 'i
        If FindParam(207, params, v, pt) = True Then ki = v Else ki = 10000 'ki
        If FindParam(219, params, v, pt) = True Then ys = v Else ys = 10000 'ys

        drawki = Run.CurrentRun(3) <> 3S
        ' When ki is drawn and bit 1 of k is clear it gets colour 4; otherwise 256, the AutoCAD
        ' ByLayer index, is used, bit 2 can still switch the ki bar on, and KR runs drop ki.
        If drawki And (k And 1) = 0 Then
            kicolor = 4
        Else
            kicolor = 256
            If (k And 2) = 2 Then drawki = True
            If Left(Run.CurrentRun(1), 2) = "KR" Then ki = 10000
        End If

        ' Bit 8 mirrors the bars: with ys present hi swaps with ys and lo with ki; else with ki
        ' present hi swaps with ki and lo with i; otherwise only hi and i swap.
        If (k And 8) = 8 Then
            'flip sides
            If ys <> 10000 Then
                ty = hi
                hi = ys
                ys = ty
                ty = lo
                lo = ki
                ki = ty
            ElseIf ki <> 10000 Then
                ty = hi
                hi = ki
                ki = ty
                ty = lo
                lo = i
                i = ty
            Else
                ty = hi
                hi = i
                i = ty
            End If
        End If

        ' Keeps bits 9 to 14 of the first parameter for the family tests below.
        family = params(0) And &H7E00S
        nx(0) = 0
        nx(2) = 0
        lgt = dimb(0)
        wall = dimb(1)
        th = dimb(2)

        ' Exactly six dimb entries select the stretched layout; any other count uses the scribed
        ' one.
        If UBound(dimb) <> 5 Then
            'scribed 1 hole
            n = 1
            ty = 0
            ' pp stays 0 when dimb has no fourth entry, which gives a single copy.
            If UBound(dimb) >= 3 Then pp = dimb(3)
            If pp > 1 Then
                n = CShort(pp)
                ' Copies are centred across the wall: pp 3 with wall 10 starts ty at -10, and the
                ' loop steps it to 0 and then 10.
                ty = (1 - n) * wall / 2
            End If
            If pp < 0 Then
                n = 2
                ' A negative pp stacks two layers in Z: th 5 and pp -10 start at 7.5, and the loop
                ' moves the second to 7.5 - 15 = -7.5, symmetric about 0.
                nx(2) = nx(2) + (th - pp) / 2
            End If
            If (Run.CurrentRun(1) = "KHF") And (Not family = &H600 Or KVar3) Then
                holepos = 0
            Else
                holepos = 1
            End If

            ' Bit 4 swaps wall and thickness and moves the centring offset from Y to Z; setting pp
            ' to 100 only makes the loop step copies by th in Z.
            If (k And 4) = 4 Then
                'place hole in the profile
                mult = wall
                wall = th
                th = mult
                nx(2) = ty
                ty = 0
                pp = 100
                holepos = 5
            End If
            If (k And 16) = 16 Then holepos = 0

            If UBound(dimb) >= 4 Then nx(2) += dimb(4)

            ' Each pass draws one box per present level, placed at that level plus ty.
            While n >= 1
                If hi <> 10000 Then
                    nx(1) = hi + ty
                    MakeBox(nx, lgt, wall, th, 256, holepos)
                End If
                If lo <> 10000 Then
                    nx(1) = lo + ty
                    MakeBox(nx, lgt, wall, th, 256, holepos)
                End If
                If i <> 10000 Then
                    nx(1) = i + ty
                    MakeBox(nx, lgt, wall, th, 256, holepos)
                End If
                If drawki And ki <> 10000 Then
                    nx(1) = ki + ty
                    MakeBox(nx, lgt, wall, th, kicolor, holepos)
                End If
                If ys <> 10000 Then
                    nx(1) = ys + ty
                    MakeBox(nx, lgt, wall, th, 256, holepos)
                End If
                If pp > 1 And n > 1 Then
                    If (k And 4) = 4 Then
                        nx(2) += th
                    Else
                        ty += wall
                    End If
                End If
                If pp < 0 Then nx(2) = nx(2) + pp - th
                n -= 1
            End While

            ' On KT runs a family &H600 part with param 215 gets one more box at half of hi
            ' (values 2 or 3) or half of i, cut to length 50 unless bit 16 is set.
            If Left(Run.CurrentRun(1), 2) = "KT" Then
                If (family = &H600) And ((params(0) And &H1E0S) <> &HE0S) Then
                    If FindParam(215, params, v, pt) = True Then
                        If v = 2 Or v = 3 Then
                            nx(1) = hi / 2
                        Else
                            nx(1) = i / 2
                        End If
                        If (k And 16) = 0 Then lgt = 50
                        MakeBox(nx, lgt, wall, th, 256, 0)
                    End If
                End If
                If family = &H200 Or family = &H400 Then
                    If Not drawki Then ki = -i
                    nx(1) = ki - 45
                End If
            End If

        Else
            'stretched 1 hole
            mult = wall / 2

            ' Each level of the tested sign gets a horizontal box from X 0 on its own Y track (3,
            ' 1, -1 or -3 half-walls) and an upright box at dimb(3) or dimb(4) less half a wall,
            ' reaching dimb(5) past the level. Example: wall 10, hi 100, dimb(5) 20 gives the
            ' upright a Y position of 65 and a Y size of 110.
            If hi <> 10000 And hi > 0 Then
                nx(0) = 0
                nx(1) = 3 * mult
                MakeBox(nx, dimb(3) - mult, wall, th, 256, 0)
                nx(0) = dimb(3) - mult
                nx(1) = (hi + dimb(5)) / 2 + mult
                MakeBox(nx, wall, (hi + dimb(5)) - (2 * mult), th, 256, 2)
            End If

            If lo <> 10000 And lo > 0 Then
                nx(0) = 0
                nx(1) = mult
                MakeBox(nx, dimb(4) - mult, wall, th, 256, 0)
                nx(0) = dimb(4) - mult
                nx(1) = (lo + dimb(5)) / 2
                MakeBox(nx, wall, lo + dimb(5), th, 256, 2)
            End If
            If i <> 10000 And i < 0 Then
                nx(0) = 0
                nx(1) = -mult
                MakeBox(nx, dimb(4) - mult, wall, th, 256, 0)
                nx(0) = dimb(4) - mult
                nx(1) = (i - dimb(5)) / 2
                MakeBox(nx, wall, dimb(5) - i, th, 256, 3)
            End If
            If drawki And ki <> 10000 And ki < 0 Then
                nx(0) = 0
                nx(1) = -3 * mult
                MakeBox(nx, dimb(3) - mult, wall, th, kicolor, 0)
                nx(0) = dimb(3) - mult
                nx(1) = (ki - dimb(5)) / 2 - mult
                MakeBox(nx, wall, dimb(5) - ki - (2 * mult), th, kicolor, 3)
            End If
        End If

        ' The enclosing box is drawn with the negated dimp(0) as its length.
        boxlen = -dimp(0)
        wid = dimp(1)
        ht = dimp(2)
        nx(0) = 0 : nx(1) = 0 : nx(2) = 0
        ' A negative width acts as a margin around the lowest and highest present levels. Example:
        ' hi 100, i -50 and wid -20 give width 150 + 40 = 190 at Y 25; highest starts at 0, so it
        ' never drops below zero.
        If wid < 0 Then
            mult = 10000
            highest = 0
            If i < mult Then mult = i
            If i > highest And i <> 10000 Then highest = i
            If lo < mult Then mult = lo
            If lo > highest And lo <> 10000 Then highest = lo
            If ki < mult Then mult = ki
            If ki > highest And ki <> 10000 Then highest = ki
            If ys < mult Then mult = ys
            If ys > highest And ys <> 10000 Then highest = ys
            If hi < mult Then mult = hi
            If hi > highest And hi <> 10000 Then highest = hi
            If mult <> 10000 Then
                wid = highest - mult - 2 * wid
                nx(1) = (highest + mult) / 2
            Else
                ' With no level present the width stays 0 and no enclosing box is drawn.
                wid = 0
            End If
        End If

        ' A negative height is likewise a margin on each side of dimb(2), read afresh rather than
        ' the possibly swapped th.
        If ht < 0 Then ht = dimb(2) - 2 * ht
        If wid > 0 Then
            MakeBox(nx, boxlen, wid, ht, 256, 0)
            ' Between the PUSH+ROTY and POP calls, PT000 is translated from the rotated UCS to
            ' world coordinates to centre the circle.
            UCS("PUSH+ROTY", , -90, 0)
            pt = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
            v = ThisDrawing.ModelSpace.AddCircle(pt, 10)
            UCS("POP")
            v.layer = "DEVSNAP"
            v.color = AcColor.acWhite
            v.Linetype = "BYLAYER"
            v.Lineweight = AcLineWeight.acLnWtByLayer
        End If

    End Sub

End Module
