' Sweeps a cross-section taken from a profile block along a path described by a list of segment
' lengths, bend codes and fitting inserts. The block is inserted and exploded, and each two-row
' polygon mesh in it gives its first row as the section, flattened onto the UCS YZ plane. The path
' list is walked while the UCS is moved along X and rotated at bends; at each joint the section is
' sheared onto the miter plane and converted to world coordinates. Each such mesh is then rebuilt
' with the original's properties, or drawn as a dashed line outline, and the original is deleted.
' The UCS is pushed once, restored before each mesh and forgotten at the end, so every mesh
' follows the path from the same starting frame.
Imports Autodesk.AutoCAD.Interop.Common
Partial Module Dev_3D


    ''' <summary>
    ''' dims is a single value or an object array in which numbers are segment lengths,
    ''' "U"/"D"/"L"/"R" plus an optional angle set a bend before the next length, and "I" plus a
    ''' block name puts a fitting at the next number. binv turns the profile block by 180 degrees.
    ''' </summary>
    Public Function InsertProfile(ByRef dims As Object, Optional ByRef binv As Boolean = False, Optional ByVal prof As String = "") As Boolean

        Dim i As Short
        Dim j As Short
        Dim k As Short
        Dim m As Short
        Dim blk As AcadBlockReference
        Dim pt As Object
        Dim vals As Object
        Dim mblk As Object
        Dim cmd As String
        Dim o As AcadPolygonMesh
        Dim p As AcadPolygonMesh
        Dim tan As Double
        Dim dist As Double
        Dim ang As Double
        Dim fitname As String
        Dim rt As String
        Dim lastrt As String
        Dim linept1(0 To 2) As Double
        Dim linept2(0 To 2) As Double
        Dim nvert As Short
        Dim n As Short
        Dim vertidx As Short
        Dim sa() As Double
        Dim dashed As Boolean

        InsertProfile = False

        'Inserta y explota el perfil
        cmd = Left(Run.CurrentRun(1), 2) & "_profile" & prof
        If binv = True Then
            k = 180
        Else
            k = 0
        End If
        ' k holds the insertion rotation here and is then reused as the index over the exploded
        ' entities.
        blk = ToolsACAD.Insert(cmd, PT000, 1, k)

        mblk = ExplodeStretch(blk, True, True, "0")

        ' Wrapping a scalar lets the loops below always index an array.
        If VarType(dims) = vbArray + vbObject Then
            vals = dims
        Else
            vals = New Object() {dims}
        End If

        n = 1
        m = UBound(vals)

        ' Turns every numeric entry into a positive Double, which the later vbDouble checks depend
        ' on, and counts them. n becomes one more than that count, the most section rows the sweep
        ' can need.
        For i = m To 0 Step -1
            Select Case VarType(vals(i))
                Case vbDouble, vbSingle, vbInteger, vbLong, VariantType.Short
                    vals(i) = Math.Abs(CDbl(vals(i)))
                    n = n + 1
                Case Else
            End Select
        Next
        ' With no numbers at all, the path becomes a single zero-length segment. Any strings in
        ' dims are dropped here.
        If n = 1 Then

                vals = New Object() {0.0}
                n = 2

        End If

        ToolsACAD.UCS("PUSH", Nothing, Nothing, Nothing)

        ' k counts down to 0, so k = 0 is the last entity handled. Fittings are inserted only on
        ' that pass, which places each one once.
        For k = UBound(mblk) To 0 Step -1

            dashed = False
            ' Color 4 entities become dashed outlines only when the run's third setting is 3.
            If mblk(k).color = 4 And Run.CurrentRun(3) = 3 Then dashed = True
            If mblk(k).ObjectName <> "AcDbPolygonMesh" Then Continue For

            ' Goes back to the saved starting UCS so that each mesh is swept from the same frame.
            ToolsACAD.UCS("POP+PUSH", Nothing, Nothing, Nothing)

            o = mblk(k)

            ' Only meshes with exactly two rows are swept. The first row, vertices 0 to nvert-1,
            ' is the section, and all other entities stay as exploded.
            If o.MVertexCount = 2 Then
                nvert = o.NVertexCount

                ' Room for n rows of nvert vertices with three coordinates each; 3 rows of 4
                ' vertices need 36 doubles.
                ReDim sa(0 To (((n * nvert) * 3) - 1))

                ' Each row is seeded with the section in UCS coordinates with x forced to 0. Later
                ' passes overwrite rows in place with world coordinates.
                For j = 0 To nvert - 1
                    pt = ThisDrawing.Utility.TranslateCoordinates(o.Coordinate(j), AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
                    For i = 0 To n - 1
                        m = ((i * nvert) + (j)) * 3
                        sa(m) = 0
                        sa(m + 1) = pt(1)
                        sa(m + 2) = pt(2)
                    Next
                Next
                ' From here n is the index of the next row to fill rather than a count.
                n = 0
                lastrt = ""
                m = UBound(vals)

                For i = 0 To m
                    ' Bend and fitting codes take effect only after the first length, so a code
                    ' that comes before it is ignored.
                    If VarType(vals(i)) = vbString And n > 0 Then
                        rt = Left(vals(i), 1)

                        If rt = "U" Or rt = "D" Or rt = "L" Or rt = "R" Then
                            lastrt = ""
                            ang = Val(Mid(vals(i), 2))
                            ' A bare letter means 90 degrees. Only angles from 90 up to but not
                            ' including 180 bend, and the turn is 180 minus the given angle, so
                            ' "L120" turns 60 degrees.
                            If ang = 0 Then ang = 90
                            If ang >= 90 And ang < 180 Then
                                ang = Deg2Rad(180 - ang)
                                If rt = "L" Or rt = "R" Then
                                    lastrt = "ROTZ"
                                Else
                                    lastrt = "ROTY"
                                End If
                                If rt = "R" Or rt = "D" Then ang = -ang
                                ' This simplifies to tan(ang/2), the miter shear. For a 60 degree
                                ' turn it is about 0.577, so a section point 10 units off the axis
                                ' moves 5.77 units along x.
                                tan = (Math.Cos(ang) - 1) / Math.Tan(ang) + Math.Sin(ang)
                            End If
                        End If
                        If rt = "I" Then
                            fitname = Mid(vals(i), 2)
                        Else
                            fitname = ""
                        End If
                    End If
                    If VarType(vals(i)) = vbDouble Then
                        If fitname <> "" Then
                            ' A fitting's number does not advance the row or the UCS. It is placed
                            ' at that value minus the last segment length.
                            If k = 0 Then

                                pt(0) = vals(i) - dist
                                pt(1) = 0
                                pt(2) = 0
                                blk = ToolsACAD.Insert(fitname, pt, 1, 0)
                                If Not (blk Is Nothing) Then ExplodeStretch(blk, True, True, "0")
                            End If
                            fitname = ""
                        Else
                            ' Fills the row at the current joint. The shear puts the section on
                            ' the plane that bisects the bend, and the UCS is rotated only after
                            ' that, so the next segment leaves along the new direction.
                            For vertidx = 0 To nvert - 1

                                m = ((n * nvert) + (vertidx)) * 3
                                pt(0) = sa(m)
                                pt(1) = sa(m + 1)
                                pt(2) = sa(m + 2)
                                Select Case lastrt
                                    Case "ROTZ"
                                        pt(0) = pt(0) - (tan * pt(1))
                                    Case "ROTY"
                                        pt(0) = pt(0) - (tan * pt(2))
                                    Case Else
                                End Select
                                pt = ThisDrawing.Utility.TranslateCoordinates(pt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                                sa(m) = pt(0)
                                sa(m + 1) = pt(1)
                                sa(m + 2) = pt(2)
                            Next
                            n = n + 1
                            If lastrt <> "" Then
                                ToolsACAD.UCS(lastrt, Nothing, Nothing, ang)
                                lastrt = ""
                            End If
                            ' Moves the UCS origin to the end of this segment, where the next row
                            ' or the final row is placed.
                            dist = vals(i)
                            ToolsACAD.UCS("TRANSX", dist, Nothing, Nothing)
                        End If
                    End If
                Next

                ' Closing row at the path's end, with no shear.
                For vertidx = 0 To nvert - 1
                    m = ((n * nvert) + (vertidx)) * 3
                    pt(0) = sa(m)
                    pt(1) = sa(m + 1)
                    pt(2) = sa(m + 2)
                    pt = ThisDrawing.Utility.TranslateCoordinates(pt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                    sa(m) = pt(0)
                    sa(m + 1) = pt(1)
                    sa(m + 2) = pt(2)
                Next
                n = n + 1
                ' Trims the array to the rows actually filled, because fitting numbers were
                ' counted in the first estimate but add no rows.
                ReDim Preserve sa(0 To (((n * nvert) * 3) - 1))
                If dashed = True Then
                    ' A dashed outline is drawn only for a two-point section. If the linetype can
                    ' be neither found nor loaded, the lines fall back to BYLAYER in color 8.
                    If nvert = 2 Then
                        cmd = "ACAD_ISO03W100"
                        On Error Resume Next
                        Dim lts As AcadLineType
                        lts = ThisDrawing.Linetypes.Item(cmd)
                        If lts Is Nothing Then
                            ThisDrawing.Linetypes.Load(cmd, "acadiso.lin")
                            lts = ThisDrawing.Linetypes.Item(cmd)
                        End If
                        On Error GoTo 0
                        If lts Is Nothing Then
                            cmd = "BYLAYER"
                            o.color = 8
                        End If
                        linept1(0) = sa(0)
                        linept1(1) = sa(1)
                        linept1(2) = sa(2)
                        linept2(0) = sa(3)
                        linept2(1) = sa(4)
                        linept2(2) = sa(5)
                        Dim lin As AcadLine
                        lin = ThisDrawing.ModelSpace.AddLine(linept1, linept2)
                        lin.color = o.color
                        lin.Linetype = cmd
                        ' With two vertices a row spans 6 doubles. For each segment this draws
                        ' vertex 0 to the next row's vertex 0, across that row, and back along
                        ' vertex 1, so each segment is closed by the rows already drawn.
                        For vertidx = 0 To n - 2
                            m = (vertidx * nvert) * 3
                            linept1(0) = sa(m)
                            linept1(1) = sa(m + 1)
                            linept1(2) = sa(m + 2)
                            linept2(0) = sa(m + 6)
                            linept2(1) = sa(m + 7)
                            linept2(2) = sa(m + 8)
                            lin = ThisDrawing.ModelSpace.AddLine(linept1, linept2)
                            lin.color = o.color
                            lin.Linetype = cmd
                            linept1(0) = sa(m + 9)
                            linept1(1) = sa(m + 10)
                            linept1(2) = sa(m + 11)
                            lin = ThisDrawing.ModelSpace.AddLine(linept2, linept1)
                            lin.color = o.color
                            lin.Linetype = cmd
                            linept2(0) = sa(m + 3)
                            linept2(1) = sa(m + 4)
                            linept2(2) = sa(m + 5)
                            lin = ThisDrawing.ModelSpace.AddLine(linept1, linept2)
                            lin.color = o.color
                            lin.Linetype = cmd
                        Next
                    End If
                    o.Delete()
                Else

                    ' The new mesh has n rows of nvert vertices in the order sa was filled, and it
                    ' takes over the exploded mesh's display settings.
                    p = ThisDrawing.ModelSpace.Add3DMesh(n, nvert, sa)
                    p.color = o.color
                    p.Layer = o.Layer
                    p.Linetype = o.Linetype
                    p.LinetypeScale = o.LinetypeScale
                    p.Lineweight = o.Lineweight
                    p.MClose = o.MClose
                    ' Densities are clamped to 3 to 201 on the original before they are copied.
                    If o.MDensity < 3 Then o.MDensity = 3
                    If o.MDensity > 201 Then o.MDensity = 201
                    p.MDensity = o.MDensity
                    p.NClose = o.NClose
                    If o.NDensity < 3 Then o.NDensity = 3
                    If o.NDensity > 201 Then o.NDensity = 201
                    p.NDensity = o.NDensity
                    p.Visible = o.Visible
                    o.Delete()

                End If
            End If
        Next

        ' Drops the pushed UCS, leaving the UCS in the last frame the sweep set.
        ToolsACAD.UCS("FORGET", Nothing, Nothing, Nothing)
        InsertProfile = True

    End Function

End Module
