' Explodes an AutoCAD block reference and shrinks or stretches its exploded meshes, 3D faces, 3D
' polylines and circles to the profile size matched to CurrentRun(2), working in UCS coordinates
' relative to the block's insertion point. Profile data arrives in KVar after Run.Execute calls;
' KVar is then reused as a running maximum of UCS x and ends as the block's depth beyond the
' insertion point, while KVar2 receives the matched width and height. Blocks named "support" also
' get face deletion and corner reshaping driven by the option string st. Red and green circles
' become snap block inserts, and the reference and its definition can then be deleted.
Option Strict Off
Option Explicit On

Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Partial Module Dev_3D
    '************************* ExplodeStretch
    'fx Block
    '       it handles explode, delete block, delete original block.
    ':: V5 18/apr/2019
    Public Function ExplodeStretch(ByRef bl As AcadBlockReference, ByRef bDel As Boolean, ByRef bDelBlock As Boolean, Optional ByRef st As String = "0") As Object
        ' Tolerance for "on the insertion axis": a coordinate within this distance of the
        ' insertion point's coordinate is never shifted on that axis.
        Const cLive = EPSILON
        Dim pw As Double, ph As Double, ents As Object
        Dim o As Object, nv As Object, j As Short, j2 As Short, t As Object
        Dim r As Object, p As AcadPolygonMesh, f As Acad3DFace, pl As Acad3DPolyline
        Dim c As AcadCircle, ar As String, edgeLetter As String, bSupport As Boolean
        Dim wx As Double, wy As Double, wz As Double, bMove As Boolean
        ' Insertion point in UCS; every vertex is compared with t per axis to decide which way it
        ' moves.
        t = ThisDrawing.Utility.TranslateCoordinates(bl.InsertionPoint, 0, 1)

        ' Explode leaves the reference in place and returns the new entities; this same array is
        ' returned on every path.
        ents = bl.Explode 'arr
        bSupport = (bl.Name = "support")
        Run.Execute("__ProfileMax")
        ' The two values left in KVar by the call are the full width and height the geometry is
        ' sized to; pw and ph are measured against them below.
        wx = KVar(0)
        wy = KVar(1)
        KVar3 = False
        Run.Execute("_Profiles")
        ' "_Profiles" leaves KVar as a flat list of name, width, height triples, so the search
        ' starts at the last name and steps back by 3; with 9 items j tries 6, 3, 0, and the last
        ' matching entry wins.
        j2 = UBound(KVar)
        j = j2 - 2
        Do While j >= 0
            If CurrentRun(2) = KVar(j) Then
                pw = KVar(j + 1)
                ph = KVar(j + 2)
                Exit Do
            End If
            j = j - 3
        Loop
        ' No profile matches, so the entities come back unmoved, the reference is kept and KVar
        ' still holds the profile list.
        If j < 0 Then Return ents
        If bSupport Then
            wx = 100
            wy = 100
            ' Supports use a fixed 100 by 100 base, and "w=" or "h=" in st overrides the profile
            ' size; Val reads the number after "=", so "w=80" gives pw 80.
            j2 = InStr(st, "w=")
            If j2 > 0 Then pw = Val(Mid(st, j2 + 2))
            j2 = InStr(st, "h=")
            If j2 > 0 Then ph = Val(Mid(st, j2 + 2))
        End If
        ' Half the size difference is how far each side moves inward: base 100 and pw 60 give wx
        ' 20, so a vertex at +50 on UCS y ends at +30 and one at -50 at -30. A larger pw gives a
        ' negative value and stretches outward.
        wx = (wx - pw) / 2
        If InStr(st, "!W") > 0 Then wx = 0
        wy = (wy - ph) / 2
        If InStr(st, "!H") > 0 Then wy = 0
        ' Val reads only the leading number of st, so the default "0" or text starting with a
        ' non-digit gives 0, while "30" moves vertices 15 toward the insertion point along UCS x
        ' from each side.
        wz = Val(st) / 2

        bMove = wx <> 0 Or wy <> 0 Or wz <> 0

        ' The matched size is saved before KVar is overwritten; j still points at the matched
        ' name. KVar then starts at the insertion x, so the maximum below never falls under it.
        KVar2 = New Object() {KVar(j + 1), KVar(j + 2)}
        r = ThisDrawing.Utility.TranslateCoordinates(bl.InsertionPoint, 0, 1)
        KVar = r(0)

        For j = UBound(ents) To 0 Step -1
            ' Entities of any other type are returned exactly as exploded.
            Select Case ents(j).ObjectName
                Case "AcDbPolygonMesh"
                    p = ents(j)
                    j2 = p.MVertexCount * p.NVertexCount - 1
                    Do While j2 >= 0
                        ' The maximum x is taken before the vertex is moved, so KVar reflects the
                        ' original depth. UCS x shifts by wz, y by wx and z by wy, each toward the
                        ' insertion point.
                        r = ThisDrawing.Utility.TranslateCoordinates(p.Coordinate(j2), 0, 1)
                        If r(0) > KVar Then KVar = r(0)
                        If bMove Then
                            If Math.Abs(r(0) - t(0)) > cLive Then
                                If r(0) > t(0) Then r(0) = r(0) - wz Else r(0) = r(0) + wz
                            End If
                            If Math.Abs(r(1) - t(1)) > cLive Then
                                If r(1) > t(1) Then r(1) = r(1) - wx Else r(1) = r(1) + wx
                            End If
                            If Math.Abs(r(2) - t(2)) > cLive Then
                                If r(2) > t(2) Then r(2) = r(2) - wy Else r(2) = r(2) + wy
                            End If
                            ' Converted back to world coordinates before writing, since the vertex
                            ' was read in world coordinates.
                            r = ThisDrawing.Utility.TranslateCoordinates(r, 1, 0)
                            p.Coordinate(j2) = r
                        End If
                        j2 = j2 - 1
                    Loop
                Case "AcDbFace"
                    f = ents(j)
                    ' Three doubles per vertex, so 12 values give 4 vertices.
                    j2 = (1 + UBound(f.Coordinates)) \ 3
                    ar = "" : edgeLetter = ""
                    If bSupport Then
                        ' Each hidden edge of a support face is made visible. If several edges are
                        ' hidden, the last one checked sets edgeLetter.
                        If f.VisibilityEdge1 = False Then edgeLetter = "U" : f.VisibilityEdge1 = True
                        If f.VisibilityEdge2 = False Then edgeLetter = "R" : f.VisibilityEdge2 = True
                        If f.VisibilityEdge3 = False Then edgeLetter = "D" : f.VisibilityEdge3 = True
                        If f.VisibilityEdge4 = False Then edgeLetter = "L" : f.VisibilityEdge4 = True
                        If edgeLetter <> "" Then
                            ' The face survives only if the first five characters of st contain
                            ' its edge letter in either case; a lowercase match leaves edgeLetter
                            ' lowercase, which enables the extra pulls further down.
                            ar = Left(st, 5)
                            If InStr(ar, edgeLetter) = 0 Then
                                edgeLetter = edgeLetter.ToLower()
                                If InStr(ar, edgeLetter) = 0 Then
                                    ' Setting j2 to 0 makes the vertex loop below run zero times
                                    ' for the deleted face.
                                    f.Delete()
                                    j2 = 0
                                End If
                            End If
                            'update ar var 4 1 options.
                            ar = Left(st, 1)
                            ' ar becomes the first character of st, with "Z" added when the next
                            ' four are exactly "RDUL"; "<RDUL" gives "<Z".
                            If Mid(st, 2, 4) = "RDUL" Then ar = ar & "Z"
                        End If
                    End If
                    ' ar stays empty for non-support faces and for faces with no hidden edge, so
                    ' those get only the plain shift.
                    For j2 = j2 - 1 To 0 Step -1
                        r = ThisDrawing.Utility.TranslateCoordinates(f.Coordinate(j2), 0, 1)
                        If r(0) > KVar Then KVar = r(0)
                        If bMove Then
                            If Math.Abs(r(0) - t(0)) > cLive Then
                                If r(0) > t(0) Then r(0) = r(0) - wz Else r(0) = r(0) + wz
                            End If
                            If Math.Abs(r(1) - t(1)) > cLive Then
                                If r(1) > t(1) Then
                                    r(1) = r(1) - wx
                                    ' Example with pw 60, t(0) 0 and ar "<": a vertex above the
                                    ' insertion in y at x 10 loses another 50 in y and has x set
                                    ' to 31; vertices below only have x reduced by pw/2-25, here
                                    ' 5. ">" swaps the sides.
                                    If ar = "<" Then
                                        If r(0) > t(0) Then r(1) -= 50
                                        r(0) = t(0) + pw / 2 + 1
                                    ElseIf ar = ">" Then
                                        r(0) -= pw / 2 - 25
                                    End If
                                Else
                                    r(1) = r(1) + wx
                                    If ar = ">" Then
                                        If r(0) > t(0) Then r(1) += 50
                                        r(0) = t(0) + pw / 2 + 1
                                    ElseIf ar = "<" Then
                                        r(0) -= pw / 2 - 25
                                    End If
                                End If
                                ' With the "Z" suffix x moves by half the width instead: "<Z" adds
                                ' pw/2 above the insertion in y and subtracts it below, and ">Z"
                                ' reverses this through Xor.
                                If ar = "<Z" Or ar = ">Z" Then
                                    If (r(1) > t(1)) Xor ar = ">Z" Then
                                        r(0) += pw / 2
                                    Else
                                        r(0) -= pw / 2
                                    End If
                                End If
                            End If
                            '----- wy
                            If Math.Abs(r(2) - t(2)) > cLive Then
                                ' Same rules on UCS z using ph, with "^" acting as "<" and "v" as
                                ' ">".
                                If r(2) > t(2) Then
                                    r(2) = r(2) - wy
                                    If ar = "^" Then
                                        If r(0) > t(0) Then r(2) -= 50
                                        r(0) = t(0) + ph / 2 + 1
                                    ElseIf ar = "v" Then
                                        r(0) -= ph / 2 - 25
                                    End If
                                Else
                                    r(2) = r(2) + wy
                                    If ar = "v" Then
                                        If r(0) > t(0) Then r(2) += 50
                                        r(0) = t(0) + ph / 2 + 1
                                    ElseIf ar = "^" Then
                                        r(0) -= ph / 2 - 25
                                    End If
                                End If
                                If ar = "^Z" Or ar = "vZ" Then
                                    If (r(2) > t(2)) Xor ar = "vZ" Then
                                        r(0) += ph / 2
                                    Else
                                        r(0) -= ph / 2
                                    End If
                                End If
                            End If
                            If edgeLetter = "r" Or edgeLetter = "l" Then

                                ' For lowercase r or l, vertices below the insertion are raised by
                                ' ph-70 unless "D" is in the first five characters of st, and
                                ' those above lowered unless "U" is there; ph 100 gives 30.
                                If InStr(Left(st, 5), "D") = 0 And r(2) < t(2) Then
                                    r(2) += (ph - 70)
                                End If
                                If InStr(Left(st, 5), "U") = 0 And r(2) > t(2) Then
                                    r(2) -= (ph - 70)
                                End If

                            End If
                            If edgeLetter = "u" Or edgeLetter = "d" Then
                                ' For lowercase u or d the same pull works on y by pw-70, guarded
                                ' by "R" below and "L" above.
                                If InStr(Left(st, 5), "R") = 0 And r(1) < t(1) Then r(1) += (pw - 70)
                                If InStr(Left(st, 5), "L") = 0 And r(1) > t(1) Then r(1) -= (pw - 70)
                            End If

                            r = ThisDrawing.Utility.TranslateCoordinates(r, 1, 0)
                            f.Coordinate(j2) = r
                        End If
                    Next
                Case "AcDb3dPolyline"
                    pl = ents(j)
                    j2 = (1 + UBound(pl.Coordinates)) \ 3
                    ' Same per-axis shift as meshes, one vertex at a time.
                    For j2 = j2 - 1 To 0 Step -1
                        r = ThisDrawing.Utility.TranslateCoordinates(pl.Coordinate(j2), 0, 1)
                        If r(0) > KVar Then KVar = r(0)
                        If bMove Then
                            If Math.Abs(r(0) - t(0)) > cLive Then
                                If r(0) > t(0) Then r(0) = r(0) - wz Else r(0) = r(0) + wz
                            End If
                            If Math.Abs(r(1) - t(1)) > cLive Then
                                If r(1) > t(1) Then r(1) = r(1) - wx Else r(1) = r(1) + wx
                            End If
                            If Math.Abs(r(2) - t(2)) > cLive Then
                                If r(2) > t(2) Then r(2) = r(2) - wy Else r(2) = r(2) + wy
                            End If
                            r = ThisDrawing.Utility.TranslateCoordinates(r, 1, 0)
                            pl.Coordinate(j2) = r
                        End If
                    Next
                Case "AcDbCircle"
                    c = ents(j)
                    ' Only the center moves; the radius is kept.
                    If bMove Then
                        r = ThisDrawing.Utility.TranslateCoordinates(c.Center, 0, 1)
                        If Math.Abs(r(0) - t(0)) > cLive Then
                            If r(0) > t(0) Then r(0) = r(0) - wz Else r(0) = r(0) + wz
                        End If

                        If Math.Abs(r(1) - t(1)) > cLive Then
                            If r(1) > t(1) Then r(1) = r(1) - wx Else r(1) = r(1) + wx
                        End If

                        If Math.Abs(r(2) - t(2)) > cLive Then
                            If r(2) > t(2) Then r(2) = r(2) - wy Else r(2) = r(2) + wy
                        End If

                        r = ThisDrawing.Utility.TranslateCoordinates(r, 1, 0)
                        c.Center = r
                    End If
                    If c.color = ACAD_COLOR.acRed Or c.color = ACAD_COLOR.acGreen Then
                        ' The center is reread after any move, so the insert lands at the moved
                        ' position.
                        r = ThisDrawing.Utility.TranslateCoordinates(c.Center, 0, 1)
                        ' The normal is translated as a displacement, so it is only rotated into
                        ' the UCS, not offset.
                        nv = ThisDrawing.Utility.TranslateCoordinates(c.Normal, 0, 1, True)
                        ' o starts as a copy of the center, then is offset: by -1 or +1 in x when
                        ' the normal points up or down in UCS z, otherwise by (-ny, nx) in the xy
                        ' plane, or by ±1 in y.
                        o = r.clone
                        If nv(2) > cLive Then
                            o(0) = o(0) - 1
                        ElseIf nv(2) < -cLive Then
                            o(0) = o(0) + 1
                        Else
                            If Math.Abs(nv(1)) > cLive Then
                                o(0) = o(0) - nv(1)
                                o(1) = o(1) + nv(0)
                            ElseIf nv(0) > cLive Then
                                o(1) = o(1) + 1
                            Else
                                o(1) = o(1) - 1
                            End If
                        End If

                        ' Turns the normal from a direction into the point one normal length from
                        ' the center.
                        nv(0) = nv(0) + r(0)
                        nv(1) = nv(1) + r(1)
                        nv(2) = nv(2) + r(2)
                        ' Red circles become "plugsnap" and green ones "devsnap2", each scaled by
                        ' the circle's radius; the circle is deleted afterward.
                        If c.color = ACAD_COLOR.acRed Then 'red
                            ar = "plugsnap"
                        Else
                            ar = "devsnap2"
                        End If
                        UCS("PUSH", r, nv, o)
                        Insert(ar, PT000, c.Radius, 0)
                        UCS("POP", Nothing, Nothing, Nothing)
                        c.Delete()
                    End If
            End Select

        Next
        r = ThisDrawing.Utility.TranslateCoordinates(bl.InsertionPoint, 0, 1)
        ' Insertion x 0 and a farthest vertex at 120 leave KVar 120; it is never negative because
        ' its start value was the insertion x.
        KVar = KVar - r(0)
        'relates to piston do not delete.
        If bDel Then
            ' The name is saved first because the reference is unusable after Delete.
            ar = bl.Name
            bl.Delete()
            If bDelBlock Then
                ' Errors from deleting the definition are ignored, and On Error GoTo 0 restores
                ' normal error handling.
                On Error Resume Next
                ThisDrawing.Blocks.Item(ar).Delete()
                On Error GoTo 0
            End If
        End If
        ' The array still holds the faces and circles deleted above.
        Return ents
    End Function



End Module
