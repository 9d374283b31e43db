' Explodes a block reference and moves the resulting vertices toward or away from its insertion
' point, so that the geometry fits a profile size. Red and green circles are replaced by inserted
' snap blocks, and the reference can be deleted afterwards. Profile data is read from the shared
' KVar array after Run.Execute calls, and the entry matching CurrentRun(2) supplies the width and
' height. The function then works in UCS coordinates: it loops over the exploded entities by type,
' stretches each vertex, and tracks the largest X seen. Along the way KVar is reused, first as the
' profile list and then as a scalar. It ends as the largest X offset from the insertion point, and
' KVar2 keeps the matched width and height.
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Interop.Common.AcCoordinateSystem
Imports Autodesk.AutoCAD.Interop.Common.ACAD_COLOR

Partial Module Dev_3D

    ''' <summary>
    ''' The st argument carries several settings: a leading number (read by Val), "w=" and "h=" size
    ''' overrides for support blocks, "!W" and "!H" to cancel the border, and direction letters in
    ''' its first five characters. The exploded entity array is returned in every case.
    ''' </summary>
    Function ExplodeStretch(ByRef bl As AcadBlockReference, _
                                        ByRef bDel As Boolean, _
                                        ByRef bDelBlock As Boolean, _
                                        Optional ByRef st As String = "0") As Object
        Dim oEnts, v, Obj1, Obj2, MVc As Object
        Dim nx, ny, td, pw, ph As Double
        Dim c, s As Short
        Dim b, bo As Boolean
        Dim oSs, ss As String
        Dim oMesh As AcadPolygonMesh
        Dim oFace As Acad3DFace
        Dim oPoly As Acad3DPolyline
        Dim oCircle As AcadCircle

        ' v is the insertion point in UCS, and every vertex is compared with it to decide which
        ' side it lies on.
        v = ThisDrawing.Utility.TranslateCoordinates(bl.InsertionPoint, acWorld, acUCS, 0)
        oEnts = bl.Explode
        bo = bl.Name = "support" 'check for support blocks

        Run.Execute("__ProfileMax")
        ' After "__ProfileMax" the code reads KVar(0) and KVar(1) as the overall maximum width and
        ' height.
        nx = KVar(0)
        ny = KVar(1)

        KVar3 = False
        Run.Execute("_Profiles")
        ' KVar is read as flat triples of name, width and height, walked backward. For example, a
        ' UBound of 8 gives c = 6, 3, 0, and with no match the loop leaves c at -3.
        s = UBound(KVar)
        For c = s - 2 To 0 Step -3
            If CurrentRun(2) = KVar(c) Then
                pw = KVar(c + 1)
                ph = KVar(c + 2)
                Exit For
            End If
        Next

        ' With no matching profile, the entities are returned unstretched and bl is kept, whatever
        ' bDel says.
        If c < 0 Then Return oEnts

        ' Support blocks use fixed 100 by 100 maxima, and "w=" or "h=" override the profile size.
        ' For example, st "w=40;h=60" gives pw 40, because Val stops at the semicolon.
        If bo Then 'get support block w, h if synced default sizes
            nx = 100
            ny = 100
            s = InStr(st, "w=")
            If s > 0 Then pw = Val(Mid(st, s + 2))
            s = InStr(st, "h=")
            If s > 0 Then ph = Val(Mid(st, s + 2))
        End If

        ' Example: nx 100 and pw 60 give nx 20, so vertices on either side of v move 20 toward it.
        nx = (nx - pw) / 2 'amount for even border on both sides
        If InStr(st, "!W") > 0 Then nx = 0
        ny = (ny - ph) / 2 'amount for even border on both sides
        If InStr(st, "!H") > 0 Then ny = 0
        ' Val reads only the leading number of st, so the default "0", or an st starting with a
        ' flag, gives td 0.
        td = Val(st) / 2 'half resize value of mirrors, etc.
        ' When b is False no coordinate changes; the loop then only records the maximum X and
        ' converts circles.
        b = nx <> 0 Or ny <> 0 Or td <> 0

        ' Stores the matched profile width and height before KVar is overwritten, so for support
        ' blocks these are not the w=/h= overrides.
        KVar2 = New Object() {KVar(c + 1), KVar(c + 2)}
        Obj2 = ThisDrawing.Utility.TranslateCoordinates(bl.InsertionPoint, acWorld, acUCS, 0)

        ' KVar now holds the insertion X in UCS and grows to the largest vertex X found in the
        ' loop below.
        KVar = Obj2(0)

        'get the max size
        For c = UBound(oEnts) To 0 Step -1
            Select Case oEnts(c).ObjectName
                Case "AcDbPolygonMesh"
                    oMesh = oEnts(c)
                    For s = oMesh.MVertexCount * oMesh.NVertexCount - 1 To 0 Step -1
                        Obj2 = ThisDrawing.Utility.TranslateCoordinates(oMesh(s), acWorld, acUCS, 0)
                        If Obj2(0) > KVar Then KVar = Obj2(0)
                        If b Then

                            ' Each axis is compared with the insertion point at 1e-7 tolerance,
                            ' and vertices level with it stay put. X moves by td, Y by nx and Z by
                            ' ny, so profile width is applied on UCS Y and height on Z.
                            If Math.Abs(Obj2(0) - v(0)) > 0.0000001 Then
                                If Obj2(0) > v(0) Then Obj2(0) = Obj2(0) - td Else Obj2(0) = Obj2(0) + td
                            End If

                            If Math.Abs(Obj2(1) - v(1)) > 0.0000001 Then
                                If Obj2(1) > v(1) Then Obj2(1) = Obj2(1) - nx Else Obj2(1) = Obj2(1) + nx
                            End If

                            If Math.Abs(Obj2(2) - v(2)) > 0.0000001 Then
                                If Obj2(2) > v(2) Then Obj2(2) = Obj2(2) - ny Else Obj2(2) = Obj2(2) + ny
                            End If

                            ' Points are converted back to world coordinates before being written
                            ' to the entity.
                            Obj2 = ThisDrawing.Utility.TranslateCoordinates(Obj2, acUCS, acWorld, 0)
                            oMesh(s) = Obj2

                        End If
                    Next s
                Case "AcDbFace"
                    oFace = oEnts(c)
                    ' Vertex count comes from the flat coordinate array; for example, 12 doubles
                    ' give 4 vertices.
                    s = (1 + UBound(oFace.Coordinates)) \ 3
                    oSs = ""
                    ss = ""
                    ' On support blocks an invisible edge marks a stretch direction, and that edge
                    ' is made visible. If several edges are invisible, the last one checked wins,
                    ' in the order U, R, D, L.
                    If bo Then  'support stretch direction below

                        If Not oFace.VisibilityEdge1 Then 'top stretch
                            ss = "U"
                            oFace.VisibilityEdge1 = True
                        End If

                        If Not oFace.VisibilityEdge2 Then 'right stretch
                            ss = "R"
                            oFace.VisibilityEdge2 = True
                        End If

                        If Not oFace.VisibilityEdge3 Then 'bottom stretch
                            ss = "D"
                            oFace.VisibilityEdge3 = True
                        End If

                        If Not oFace.VisibilityEdge4 Then 'left stretch
                            ss = "L"
                            oFace.VisibilityEdge4 = True
                        End If

                        If ss <> "" Then 'continue check full edges
                            ' An uppercase letter among the first five characters of st leaves the
                            ' face as it is. A lowercase letter turns ss lowercase, which enables
                            ' the support stretch further down. If the letter is absent, the face
                            ' is deleted and s is set to 0, so the vertex loop does not run.
                            oSs = Left(st, 5)
                            If InStr(oSs, ss) = 0 Then 'is it uppercase?
                                ss = ss.ToLower
                                If InStr(oSs, ss) = 0 Then 'is it invisible?
                                    oFace.Delete()
                                    s = 0
                                End If
                            End If
                            'check invisible support stretch disable flag
                            oSs = Left(st, 1)
                            If Mid(st, 2, 4) = "RDUL" Then oSs = oSs & "Z"
                        End If

                    End If
                    For s = s - 1 To 0 Step -1
                        Obj2 = ThisDrawing.Utility.TranslateCoordinates(oFace(s), acWorld, acUCS, 0)
                        If Obj2(0) > KVar Then KVar = Obj2(0)
                        If b Then

                            If Math.Abs(Obj2(0) - v(0)) > 0.0000001 Then 'resize mirrors (td)
                                If Obj2(0) > v(0) Then Obj2(0) = Obj2(0) - td Else Obj2(0) = Obj2(0) + td
                            End If

                            If Math.Abs(Obj2(1) - v(1)) > 0.0000001 Then
                                If Obj2(1) > v(1) Then
                                    Obj2(1) = Obj2(1) - nx
                                    ' With "<" or ">", vertices on one Y side get X pinned to v +
                                    ' pw/2 + 1 (and Y moved a further 50 if they lay beyond v in
                                    ' X). On the other side X drops by pw/2 - 25. Example: pw 60
                                    ' pins X at v+31 and shifts the other side by 5.
                                    If oSs = "<" Then
                                        If Obj2(0) > v(0) Then Obj2(1) -= 50
                                        Obj2(0) = v(0) + pw / 2 + 1
                                    ElseIf oSs = ">" Then
                                        Obj2(0) -= pw / 2 - 25
                                    End If

                                Else
                                    Obj2(1) = Obj2(1) + nx
                                    If oSs = ">" Then
                                        If Obj2(0) > v(0) Then Obj2(1) += 50
                                        Obj2(0) = v(0) + pw / 2 + 1
                                    ElseIf oSs = "<" Then
                                        Obj2(0) -= pw / 2 - 25
                                    End If
                                End If

                                ' With a "Z" suffix, X shifts by pw/2 instead, in a direction set
                                ' by the Y side and reversed for ">Z".
                                If oSs = "<Z" Or oSs = ">Z" Then
                                    If Obj2(1) > v(1) Xor (oSs = ">Z") Then
                                        Obj2(0) += pw / 2
                                    Else
                                        Obj2(0) -= pw / 2
                                    End If
                                End If

                            End If

                            ' Same scheme as the Y block above, on UCS Z using ph and the "^" and
                            ' "v" markers.
                            If Math.Abs(Obj2(2) - v(2)) > 0.0000001 Then
                                If Obj2(2) > v(2) Then
                                    Obj2(2) = Obj2(2) - ny
                                    If oSs = "^" Then
                                        If Obj2(0) > v(0) Then Obj2(2) -= 50
                                        Obj2(0) = v(0) + ph / 2 + 1
                                    ElseIf oSs = "v" Then
                                        Obj2(0) -= ph / 2 - 25
                                    End If
                                Else
                                    Obj2(2) = Obj2(2) + ny
                                    If oSs = "v" Then
                                        If Obj2(0) > v(0) Then Obj2(2) += 50
                                        Obj2(0) = v(0) + ph / 2 + 1
                                    ElseIf oSs = "^" Then
                                        Obj2(0) -= ph / 2 - 25
                                    End If
                                End If

                                If oSs = "^Z" Or oSs = "vZ" Then
                                    If Obj2(2) > v(2) Xor (oSs = "vZ") Then
                                        Obj2(0) += ph / 2
                                    Else
                                        Obj2(0) -= ph / 2
                                    End If
                                End If

                            End If

                            ' Lowercase r or l pulls Z by ph - 70 toward v unless st allows that
                            ' direction. For example, ph 100 moves such vertices by 30.
                            If ss = "r" Or ss = "l" Then 'support stretch
                                If InStr(Left(st, 5), "D") = 0 And Obj2(2) < v(2) Then Obj2(2) += ph - 70
                                If InStr(Left(st, 5), "U") = 0 And Obj2(2) > v(2) Then Obj2(2) -= ph - 70
                            End If

                            ' Lowercase u or d does the same on Y with pw - 70, gated by R and L.
                            If ss = "u" Or ss = "d" Then 'support stretch
                                If InStr(Left(st, 5), "R") = 0 And Obj2(1) < v(1) Then Obj2(1) += pw - 70
                                If InStr(Left(st, 5), "L") = 0 And Obj2(1) > v(1) Then Obj2(1) -= pw - 70
                            End If

                            Obj2 = ThisDrawing.Utility.TranslateCoordinates(Obj2, acUCS, acWorld, 0)
                            oFace(s) = Obj2
                        End If
                    Next s
                Case "AcDb3dPolyline"
                    oPoly = oEnts(c)
                    s = (1 + UBound(oPoly.Coordinates)) \ 3
                    ' 3D polylines get the same plain three-axis stretch as meshes, without the
                    ' marker handling.
                    For s = s - 1 To 0 Step -1
                        Obj2 = ThisDrawing.Utility.TranslateCoordinates(oPoly(s), acWorld, acUCS, 0)
                        If Obj2(0) > KVar Then KVar = Obj2(0)
                        If b Then

                            If Math.Abs(Obj2(0) - v(0)) > 0.0000001 Then
                                If Obj2(0) > v(0) Then Obj2(0) = Obj2(0) - td Else Obj2(0) = Obj2(0) + td
                            End If

                            If Math.Abs(Obj2(1) - v(1)) > 0.0000001 Then
                                If Obj2(1) > v(1) Then Obj2(1) = Obj2(1) - nx Else Obj2(1) = Obj2(1) + nx
                            End If

                            If Math.Abs(Obj2(2) - v(2)) > 0.0000001 Then
                                If Obj2(2) > v(2) Then Obj2(2) = Obj2(2) - ny Else Obj2(2) = Obj2(2) + ny
                            End If

                            Obj2 = ThisDrawing.Utility.TranslateCoordinates(Obj2, acUCS, acWorld, 0)
                            oPoly(s) = Obj2

                        End If
                    Next s

                Case "AcDbCircle"
                    oCircle = oEnts(c)
                    ' Only the circle centre moves; the radius is unchanged.
                    If b Then
                        Obj2 = ThisDrawing.Utility.TranslateCoordinates(oCircle.Center, acWorld, acUCS, 0)
                        If Math.Abs(Obj2(0) - v(0)) > 0.0000001 Then
                            If Obj2(0) > v(0) Then Obj2(0) = Obj2(0) - td Else Obj2(0) = Obj2(0) + td
                        End If

                        If Math.Abs(Obj2(1) - v(1)) > 0.0000001 Then
                            If Obj2(1) > v(1) Then Obj2(1) = Obj2(1) - nx Else Obj2(1) = Obj2(1) + nx
                        End If

                        If Math.Abs(Obj2(2) - v(2)) > 0.0000001 Then
                            If Obj2(2) > v(2) Then Obj2(2) = Obj2(2) - ny Else Obj2(2) = Obj2(2) + ny
                        End If

                        Obj2 = ThisDrawing.Utility.TranslateCoordinates(Obj2, acUCS, acWorld, 0)
                        oCircle.Center = Obj2
                    End If

                    ' Red circles become "plugsnap" inserts and green ones "devsnap2", placed in a
                    ' UCS built from the circle, after which the circle is deleted.
                    If oCircle.color = acRed Or oCircle.color = acGreen Then

                        Obj1 = ThisDrawing.Utility.TranslateCoordinates(oCircle.Center, acWorld, acUCS, 0)
                        ' The last argument marks the normal as a displacement, so it is rotated
                        ' into UCS without being offset.
                        Obj2 = ThisDrawing.Utility.TranslateCoordinates(oCircle.Normal, acWorld, acUCS, -1)

                        MVc = Obj1.clone
                        ' MVc is the centre plus a unit step across the normal. A normal with a Z
                        ' part gives an X step of ∓1, an XY normal is turned 90° to (-y, x), and a
                        ' pure X normal gives a Y step. Example: normal (0,1,0) gives centre +
                        ' (-1,0,0).
                        If Obj2(2) > 0.0000001 Then
                            MVc(0) -= 1
                        ElseIf Obj2(2) < -0.0000001 Then
                            MVc(0) += 1
                        Else
                            If Math.Abs(Obj2(1)) > 0.0000001 Then
                                MVc(0) -= Obj2(1)
                                MVc(1) += Obj2(0)
                            ElseIf Obj2(0) > 0.0000001 Then
                                MVc(1) += 1
                            Else
                                MVc(1) -= 1
                            End If
                        End If
                        ' Obj2 becomes centre + normal, a point on the circle's axis, passed to
                        ' UCS with the centre and MVc.
                        Obj2(0) += Obj1(0)
                        Obj2(1) += Obj1(1)
                        Obj2(2) += Obj1(2)

                        If oCircle.color = acRed Then
                            oSs = "plugsnap"
                        Else
                            oSs = "devsnap2"
                        End If

                        ' PUSH and POP bracket the insertion, so the changed UCS applies only to
                        ' the Insert call, which receives the circle radius.
                        UCS("PUSH", Obj1, Obj2, MVc)
                        Insert(oSs, PT000, oCircle.Radius, 0)
                        UCS("POP", Nothing, Nothing, Nothing)
                        oCircle.Delete()
                    End If
            End Select
        Next c

        Obj2 = ThisDrawing.Utility.TranslateCoordinates(bl.InsertionPoint, acWorld, acUCS, 0)
        ' Example: insertion X 10 and largest X 45 leave KVar 35. It is never negative, since the
        ' maximum started at the insertion X.
        KVar = KVar - Obj2(0) 'keep basepoint 0 off-set value

        If bDel Then
            oSs = bl.Name
            bl.Delete()
            ' The block definition is deleted by name only when bDelBlock is also set, and any
            ' error from that deletion is ignored.
            If bDelBlock Then
                On Error Resume Next
                ThisDrawing.Blocks.Item(oSs).Delete()
                On Error GoTo 0
            End If
        End If

        ' Callers get the same array Explode produced; its entries are not pruned of faces or
        ' circles deleted above.
        Return oEnts
    End Function

End Module
