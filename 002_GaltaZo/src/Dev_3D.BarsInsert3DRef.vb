' Builds AutoCAD 3D geometry and resolves a reference string from coded parameters. MakeBars reads
' up to five offsets from params through FindParam, treating 10000 as "absent", and draws a box
' with MakeBox for each offset that is present. Those boxes are either straight, possibly
' repeated, bars or, when dimb has six entries, two-piece bent bars; a box sized from dimp and a
' DEVSNAP circle marker may follow. Insert3D places the block named by parameter 209 at PT000.
' GetRef selects a reference and hands it to the "__Refs" and "__FinishRef" scripts through the
' shared KVar and KVar2 variables.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Partial Module Dev_3D
    Public Sub MakeBars(ByRef params As Object, ByRef dimp As Object, ByRef dimb As Object, ByRef k As Short)
        Dim ent As Object, r As Object
        Dim i1 As Double, k1 As Double, j1 As Double, l1 As Double, m1 As Double, n1 As Double, o1 As Double, p1 As Double, t As Double, v As Double, dsum As Double, a As Double, c As Double
        Dim a1 As Double, b1 As Double, c1 As Double
        Dim mov(2) As Double, hole As Boolean, cnt As Short, fl As Short, lim As Short, op As Short
        ' Each missing offset becomes 10000, and every later test compares against that value to
        ' mean "not present".
        If FindParam(204, params, ent, r) Then i1 = ent Else i1 = 10000
        If FindParam(205, params, ent, r) Then k1 = ent Else k1 = 10000
        If FindParam(206, params, ent, r) Then j1 = ent Else j1 = 10000
        If FindParam(207, params, ent, r) Then l1 = ent Else l1 = 10000
        If FindParam(219, params, ent, r) Then m1 = ent Else m1 = 10000
        ' hole is True when CurrentRun(3) is not 3. When bit 1 of k is clear, the fourth offset is
        ' drawn cyan; otherwise it is ByLayer, bit 2 forces hole, and "KR" runs drop l1.
        hole = CurrentRun(3) <> 3
        If hole And (k And 1) = 0 Then
            fl = AcColor.acCyan
        Else
            fl = AcColor.acByLayer
            If (k And 2) = 2 Then hole = True
            If Left(CurrentRun(1), 2) = "KR" Then l1 = 10000
        End If
        ' Bit 8 of k swaps i1 with the highest present of m1, l1 or j1, plus k1 with the next one
        ' down. For example, with m1=300 and i1=0, i1 becomes 300, m1 becomes 0, and k1 and l1
        ' trade places.
        If (k And 8) = 8 Then
            If m1 <> 10000 Then
                t = i1 : i1 = m1 : m1 = t
                t = k1 : k1 = l1 : l1 = t
            ElseIf l1 <> 10000 Then
                t = i1 : i1 = l1 : l1 = t
                t = k1 : k1 = j1 : j1 = t
            Else
                t = i1 : i1 = j1 : j1 = t
            End If
        End If
        ' op keeps bits 9 to 14 of params(0), and later tests compare it with 2, 4 or 6 times 256.
        op = params(0) And 32256
        mov(0) = 0 : mov(2) = 0
        a1 = dimb(0) : b1 = dimb(1) : c1 = dimb(2)
        If UBound(dimb) <> 5 Then
            ' c stays 0 when dimb has only three entries, so a single bar is drawn.
            cnt = 1 : dsum = 0 : If UBound(dimb) >= 3 Then c = dimb(3)
            If c > 1 Then cnt = c : dsum = (1 - cnt) * b1 / 2
            If c < 0 Then cnt = 2 : mov(2) = mov(2) + (c1 - c) / 2
            If CurrentRun(1) = "KHF" And (op <> 6 * 256 Or KVar3) Then lim = 0 Else lim = 1
            ' Bit 4 swaps width and height, moves the centring shift into Z and sets c=100, so
            ' repeats stack by c1 along Z instead of along Y.
            If (k And 4) = 4 Then t = b1 : b1 = c1 : c1 = t : mov(2) = dsum : dsum = 0 : c = 100 : lim = 5
            If (k And 16) = 16 Then lim = 0
            If UBound(dimb) >= 4 Then mov(2) += dimb(4)
            For cnt = cnt To 1 Step -1
                If i1 <> 10000 Then
                    mov(1) = i1 + dsum
                    MakeBox(mov, a1, b1, c1, AcColor.acByLayer, lim)
                End If
                If k1 <> 10000 Then
                    mov(1) = k1 + dsum
                    MakeBox(mov, a1, b1, c1, AcColor.acByLayer, lim)
                End If
                If j1 <> 10000 Then
                    mov(1) = j1 + dsum
                    MakeBox(mov, a1, b1, c1, AcColor.acByLayer, lim)
                End If
                ' The fourth offset is drawn only when hole is set, in colour fl.
                If hole And l1 <> 10000 Then
                    mov(1) = l1 + dsum
                    MakeBox(mov, a1, b1, c1, fl, lim)
                End If
                If m1 <> 10000 Then
                    mov(1) = m1 + dsum
                    MakeBox(mov, a1, b1, c1, AcColor.acByLayer, lim)
                End If
                If c > 1 And cnt > 1 Then If (k And 4) = 4 Then mov(2) = mov(2) + c1 Else dsum = dsum + b1
                If c < 0 Then mov(2) = mov(2) + c - c1
            Next
            If Left(CurrentRun(1), 2) = "KT" Then
                ' For "KT" runs with op 6*256, parameter 215 equal to 2 or 3 places an extra box
                ' at half of i1; otherwise it goes at half of j1.
                If (op = 6 * 256 And (params(0) And 480) <> 7 * 32) Then
                    If FindParam(215, params, ent, r) Then
                        If ent = 2 Or ent = 3 Then mov(1) = i1 / 2 Else mov(1) = j1 / 2
                        If (k And 16) = 0 Then a1 = 50
                        MakeBox(mov, a1, b1, c1, AcColor.acByLayer, 0)
                    End If
                End If
                If op = 2 * 256 Or op = 4 * 256 Then
                    If Not hole Then l1 = -i1
                    mov(1) = l1 - 45
                End If
            End If
        Else
            ' In the bent form, v is half the bar width. Each offset gets a box along X, at lane
            ' ±v or ±3v, out to dimb(3) or dimb(4), and a second box along Y from there to the
            ' offset extended by dimb(5). Only positive i1 and k1 and negative j1 and l1 qualify.
            v = b1 / 2
            If i1 <> 10000 And i1 > 0 Then
                mov(0) = 0 : mov(1) = 3 * v
                MakeBox(mov, dimb(3) - v, b1, c1, AcColor.acByLayer, 0)
                mov(0) = dimb(3) - v : mov(1) = (i1 + dimb(5)) / 2 + v
                MakeBox(mov, b1, i1 + dimb(5) - 2 * v, c1, AcColor.acByLayer, 2)
            End If
            If k1 <> 10000 And k1 > 0 Then
                mov(0) = 0 : mov(1) = v
                MakeBox(mov, dimb(4) - v, b1, c1, AcColor.acByLayer, 0)
                mov(0) = dimb(4) - v : mov(1) = (k1 + dimb(5)) / 2
                MakeBox(mov, b1, k1 + dimb(5), c1, AcColor.acByLayer, 2)
            End If
            If j1 <> 10000 And j1 < 0 Then
                mov(0) = 0 : mov(1) = -v
                MakeBox(mov, dimb(4) - v, b1, c1, AcColor.acByLayer, 0)
                mov(0) = dimb(4) - v : mov(1) = (j1 - dimb(5)) / 2
                MakeBox(mov, b1, dimb(5) - j1, c1, AcColor.acByLayer, 3)
            End If
            If hole And l1 <> 10000 And l1 < 0 Then
                mov(0) = 0 : mov(1) = -3 * v
                MakeBox(mov, dimb(3) - v, b1, c1, fl, 0)
                mov(0) = dimb(3) - v : mov(1) = (l1 - dimb(5)) / 2 - v
                MakeBox(mov, b1, dimb(5) - l1 - 2 * v, c1, fl, 3)
            End If
        End If
        n1 = -dimp(0) : p1 = dimp(1) : o1 = dimp(2)
        mov(0) = 0 : mov(1) = 0 : mov(2) = 0
        ' A negative p1 means the box spans all present offsets plus twice its magnitude. For
        ' offsets 100 and 400 with p1=-15, p1 becomes 330, centred at Y=250.
        If p1 < 0 Then
            v = 10000 : a = 0
            If i1 < v Then v = i1
            If i1 > a And i1 <> 10000 Then a = i1
            If k1 < v Then v = k1
            If k1 > a And k1 <> 10000 Then a = k1
            If j1 < v Then v = j1
            If j1 > a And j1 <> 10000 Then a = j1
            If l1 < v Then v = l1
            If l1 > a And l1 <> 10000 Then a = l1
            If m1 < v Then v = m1
            If m1 > a And m1 <> 10000 Then a = m1
            If v <> 10000 Then
                p1 = a - v - 2 * p1 : mov(1) = (a + v) / 2
            Else
                p1 = 0
            End If
        End If
        ' A negative o1 adds twice its magnitude to dimb(2), so dimb(2)=20 with o1=-5 gives 30.
        If o1 < 0 Then o1 = dimb(2) - 2 * o1
        If p1 > 0 Then
            MakeBox(mov, n1, p1, o1, AcColor.acByLayer, 0)
            ' The circle is created in a UCS rotated -90° about Y, using the UCS origin converted
            ' to world coordinates, and POP restores the previous UCS.
            ToolsACAD.UCS("PUSH+ROTY", Nothing, -90, 0)
            r = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
            ent = ThisDrawing.ModelSpace.AddCircle(r, 10)
            ToolsACAD.UCS("POP", Nothing, Nothing, Nothing)
            ent.layer = "DEVSNAP"
            ent.color = AcColor.acWhite
            ent.Linetype = "BYLAYER"
            ent.Lineweight = AcLineWeight.acLnWtByLayer
        End If
    End Sub
    Public Sub Insert3D()
        Dim ent As Object
        Dim pars As Object = KVar
        Dim r As Object
        Dim nm As String, k3 As AcadBlockReference
        If FindParam(209, pars, ent, r) Then
            nm = ent
            k3 = ToolsACAD.Insert(nm, GaltaZo.PT000, 1, 0)
            If k3 IsNot Nothing And FindParam(211, pars, ent, r) Then
                ' Bit 1024 of parameter 211 requests ExplodeStretch on the inserted block.
                If (ent And 1024S) <> 0 Then
                    ExplodeStretch(k3, True, True, "0")
                End If
            End If
        End If
    End Sub

    Public Function GetRef(ByRef params) As String
        Dim rr As String, c1 As Short, c2 As Short, l As Short, hole As Short
        Dim ent As Object, r As Object
        rr = ""
        If Not FindParam(210, params, ent, r) Then
            Run.Execute("__Refs")
            ' After "__Refs", KVar holds triples of mask, limit word and reference string.
            For l = 0 To UBound(KVar) - 2 Step 3
                c2 = KVar(l)
                c1 = params(0)
                ' A zero field in the mask acts as a wildcard, clearing bits 5–8 (480) or bits 0–4
                ' (31) of params(0) before the comparison.
                If (c2 And 480) = 0 Then c1 = c1 And Not 480
                If (c2 And 31) = 0 Then c1 = c1 And Not 31
                ' The low 12 bits cap CurrentRun(2), and the high part must equal CurrentRun(3).
                ' For example, 8195 requires CurrentRun(2) ≤ 3 and CurrentRun(3) = 2; a zero part
                ' is ignored.
                hole = KVar(l + 1) And 4095
                If hole > 0 And CurrentRun(2) > hole Then c1 = 0
                hole = KVar(l + 1) \ 4096
                If hole > 0 And CurrentRun(3) <> hole Then c1 = 0
                If c2 = c1 Then
                    rr = KVar(l + 2)
                    Dim s = Mid(rr, 3, 1)
                    ' References with "A" or "C" as their third character are accepted only for
                    ' "KSC" runs or runs whose third character matches; otherwise the scan
                    ' continues.
                    If Not ((s = "A" Or s = "C") And CurrentRun(1) <> "KSC" And Mid(CurrentRun(1), 3, 1) <> s) Then
                        Exit For
                    Else
                        rr = ""
                    End If
                End If
            Next
        Else
            rr = ent
        End If
        ' "__FinishRef" reads the reference from KVar and params from KVar2, and may rewrite both
        ' before they are returned.
        KVar = rr
        KVar2 = params
        Run.Execute("__FinishRef")
        params = KVar2
        GetRef = KVar
    End Function
End Module
