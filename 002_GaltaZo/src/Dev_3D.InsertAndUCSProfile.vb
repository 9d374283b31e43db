' Sweeps profile meshes along a path of straight lengths and bends, and walks the UCS along the
' same kind of path. InsertProfile inserts and explodes a profile block. For each two-row polygon
' mesh it takes the first row, flattens it onto the UCS YZ plane, and repeats it as one row per
' path joint, placing each row as the UCS is bent and shifted along X by each length. The rows
' become a new 3D mesh or, for cyan parts when Run.CurrentRun(3) is 3, outline lines. UCSProfile
' reads the same dims list but only moves the UCS, so the order of dims entries sets the path in
' both.
Imports System.Math
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Partial Module Dev_3D
    Function InsertProfile(ByRef dims As Object, Optional ByRef binv As Boolean = False, Optional ByVal prof As String = "") As Boolean
        ' The block name is the first two characters of Run.CurrentRun(1), then "_profile", then
        ' prof; base is reused later for other strings.
        Dim base As String = Left(Run.CurrentRun(1), 2) & "_profile" & prof
        Dim i, j, angpts, sdi, sdj, k As Short
        Dim outpts() As Double
        Dim pt10 As Object
        Dim rot, angx, dx As Double
        Dim rotax, rotbs As String
        Dim ppts(2), pt(2) As Double

        Dim pd As AcadPolygonMesh
        Dim bref As AcadBlockReference
        Dim da As Object
        Dim sm As Boolean = False
        Dim ents As Object

        If binv Then
            angpts = 180
        Else
            angpts = 0
        End If
        bref = ToolsACAD.Insert(base, PT000, 1, angpts)

        ents = ExplodeStretch(bref)
        ' Only an Object array is used as it is, and then da shares the caller's array, so the Abs
        ' below changes the caller's values. Any other value, including a typed Double array, is
        ' wrapped as one element; a wrapped array is not numeric and is ignored.
        If VarType(dims) = (VariantType.Array Or VariantType.Object) Then
            da = dims
        Else
            ReDim da(0)
            da(0) = dims
        End If
        j = 1
        ' j ends as the count of numeric entries plus one, which is the rows needed. For example
        ' {100, "L90", 50} gives j = 3.
        For i = UBound(da) To 0 Step -1
            Select Case VarType(da(i))
                Case VariantType.Single, VariantType.Double, VariantType.Integer, VariantType.Short
                Case Else
                    GoTo NextStep
            End Select
            da(i) = Math.Abs(CDbl(da(i)))
            j = j + 1
NextStep:
        Next i
        ' With no numbers the path is a single zero length, which gives two rows.
        If j = 1 Then
            ReDim da(0)
            da(0) = 0.0#
            j = 2
        End If
        ToolsACAD.UCS("PUSH", Nothing, Nothing, Nothing)
        ' i now indexes the exploded entities, and the block insert below tests it.
        For i = UBound(ents) To 0 Step -1
            sm = False
            If ents(i).color = AcColor.acCyan And Run.CurrentRun(3) = 3 Then sm = True
            If ents(i).ObjectName <> "AcDbPolygonMesh" Then
                GoTo NextStep1
            End If
            ' Each mesh moves the UCS during its walk, so this call before each mesh returns it to
            ' the pushed starting UCS.
            ToolsACAD.UCS("POP+PUSH", Nothing, Nothing, Nothing)
            pd = ents(i)
            ' Only meshes with exactly two M rows are swept; others stay as exploded.
            If pd.MVertexCount = 2 Then
                angpts = pd.NVertexCount
                ReDim outpts(j * angpts * 3 - 1)
                ' Coordinate(0..N-1) is the first row only. Its x is forced to 0 so the profile
                ' lies in the UCS YZ plane, and it is copied into every row as a template.
                For sdi = 0 To angpts - 1 '측면수 만큼
                    pt10 = ThisDrawing.Utility.TranslateCoordinates(pd.Coordinate(sdi), AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)

                    For sdj = 0 To j - 1
                        ' Point p of row r starts at index (r*angpts + p)*3.
                        k = (sdj * angpts + sdi) * 3
                        outpts(k) = 0
                        outpts(k + 1) = pt10(1)
                        outpts(k + 2) = pt10(2)
                    Next sdj
                Next sdi
                ' From here j counts rows already placed along the path.
                j = 0
                rotax = ""
                For sdi = 0 To UBound(da)
                    ' A string seen before the first length is ignored because j is still 0.
                    If VarType(da(sdi)) = VariantType.String And j > 0 Then
                        base = Left(da(sdi), 1)
                        If base = "U" Or base = "D" Or base = "L" Or base = "R" Then
                            rotax = ""
                            rot = Val(Mid(da(sdi), 2))
                            If rot = 0 Then rot = 90.0#
                            ' Only 90 up to but not including 180 is accepted, stored as 180 minus
                            ' the value in radians. For example "L90" gives pi/2 and "R135" gives
                            ' -pi/4; out-of-range values leave rotax empty, so no bend happens.
                            If rot >= 90 And rot < 180 Then
                                rot = Deg2Rad(180 - rot)
                                If base = "L" Or base = "R" Then
                                    rotax = "ROTZ"
                                Else
                                    rotax = "ROTY"
                                End If
                                If base = "R" Or base = "D" Then
                                    rot = -rot
                                End If
                                ' This equals (1-cos)/sin, that is tan(rot/2): the shear that lays
                                ' the joint row on the bisecting miter plane. For 90 degrees it is
                                ' 1; for 45 degrees it is about 0.414.
                                angx = (Math.Cos(rot) - 1) / Math.Tan(rot) + Math.Sin(rot)
                            End If
                        End If
                        If base = "I" Then
                            rotbs = Mid(da(sdi), 2)
                        Else
                            rotbs = ""
                        End If
                    End If

                    If VarType(da(sdi)) = VariantType.Double Then
                        If Not rotbs = "" Then
                            ' This runs only while handling ents(0), so the block goes in once
                            ' rather than once per mesh. The UCS already sits at the end of the
                            ' previous length, so previous length 100 and offset 30 give x = -70.
                            If i = 0 Then
                                pt10(0) = da(sdi) - dx
                                pt10(1) = 0
                                pt10(2) = 0
                                bref = ToolsACAD.Insert(rotbs, pt10, 1, 0)
                                If Not bref Is Nothing Then
                                    ExplodeStretch(bref)
                                End If
                            End If
                            rotbs = ""
                        Else
                            ' The joint row is sheared in the current UCS before the bend is
                            ' applied, then converted to world coordinates.
                            For sdj = 0 To angpts - 1
                                k = (j * angpts + sdj) * 3
                                pt10(0) = outpts(k)
                                pt10(1) = outpts(k + 1)
                                pt10(2) = outpts(k + 2)

                                Select Case rotax
                                    Case "ROTZ"
                                        pt10(0) = pt10(0) - angx * pt10(1)
                                    Case "ROTY"
                                        pt10(0) = pt10(0) - angx * pt10(2)
                                End Select
                                pt10 = ThisDrawing.Utility.TranslateCoordinates(pt10, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                                outpts(k) = pt10(0)
                                outpts(k + 1) = pt10(1)
                                outpts(k + 2) = pt10(2)
                            Next sdj
                            j = j + 1
                            ' The bend is applied after the joint row is placed, then the shift by
                            ' this length puts the next row at the segment's end.
                            If rotax <> "" Then
                                ToolsACAD.UCS(rotax, Nothing, Nothing, rot)
                                rotax = ""
                            End If
                            dx = da(sdi)
                            ToolsACAD.UCS("TRANSX", dx, Nothing, Nothing)
                        End If
                    End If
                Next sdi
                ' The last row lies at the end of the final length and needs no shear.
                For sdi = 0 To angpts - 1
                    k = (j * angpts + sdi) * 3
                    pt10(0) = outpts(k)
                    pt10(1) = outpts(k + 1)
                    pt10(2) = outpts(k + 2)

                    pt10 = ThisDrawing.Utility.TranslateCoordinates(pt10, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                    outpts(k) = pt10(0)
                    outpts(k + 1) = pt10(1)
                    outpts(k + 2) = pt10(2)
                Next sdi
                j = j + 1
                ReDim Preserve outpts(j * angpts * 3 - 1)
                If sm Then
                    If angpts = 2 Then
                        base = "ACAD_ISO03W100"
                        ' Item raises an error for a missing name; Resume Next leaves liT as
                        ' Nothing, so the linetype is loaded and looked up again.
                        On Error Resume Next
                        Dim liT As AcadLineType = ThisDrawing.Linetypes.Item(base)

                        If liT Is Nothing Then
                            ThisDrawing.Linetypes.Load(base, "acadiso.lin")
                            liT = ThisDrawing.Linetypes.Item(base)
                        End If
                        On Error GoTo 0
                        ' If loading also failed, the lines fall back to BYLAYER in colour 8.
                        If liT Is Nothing Then
                            base = "BYLAYER"
                            pd.color = CType(8, ACAD_COLOR)
                        End If

                        ' This first line closes the start edge between the two points of row 0.
                        ppts(0) = outpts(0)
                        ppts(1) = outpts(1)
                        ppts(2) = outpts(2)

                        pt(0) = outpts(3)
                        pt(1) = outpts(4)
                        pt(2) = outpts(5)

                        Dim l1r As AcadLine = GaltaZo.ThisDrawing.ModelSpace.AddLine(ppts, pt)
                        l1r.color = pd.color
                        l1r.Linetype = base
                        ' Each row is 6 doubles wide here, so k+6 and k+9 are the next row's two
                        ' points. Each length adds its two sides and its far edge, closing a
                        ' rectangle with the previous edge.
                        For sdi = 0 To j - 2
                            k = sdi * angpts * 3
                            ppts(0) = outpts(k)
                            ppts(1) = outpts(k + 1)
                            ppts(2) = outpts(k + 2)
                            pt(0) = outpts(k + 6)
                            pt(1) = outpts(k + 7)
                            pt(2) = outpts(k + 8)

                            l1r = GaltaZo.ThisDrawing.ModelSpace.AddLine(ppts, pt)
                            l1r.color = pd.color
                            l1r.Linetype = base
                            ppts(0) = outpts(k + 9)
                            ppts(1) = outpts(k + 10)
                            ppts(2) = outpts(k + 11)
                            l1r = GaltaZo.ThisDrawing.ModelSpace.AddLine(pt, ppts)
                            l1r.color = pd.color
                            l1r.Linetype = base
                            pt(0) = outpts(k + 3)
                            pt(1) = outpts(k + 4)
                            pt(2) = outpts(k + 5)
                            l1r = GaltaZo.ThisDrawing.ModelSpace.AddLine(ppts, pt)
                            l1r.color = pd.color
                            l1r.Linetype = base
                        Next
                    End If

                    ' The source mesh is deleted even when angpts is not 2, and then nothing is
                    ' drawn in its place.
                    pd.Delete()
                Else
                    ' M is the j rows along the path and N is the angpts profile points.
                    Dim pm As AcadPolygonMesh = ThisDrawing.ModelSpace.Add3DMesh(j, angpts, outpts)
                    pm.color = pd.color
                    pm.Layer = pd.Layer
                    pm.Linetype = pd.Linetype
                    pm.LinetypeScale = pd.LinetypeScale
                    pm.Lineweight = pd.Lineweight
                    pm.MClose = pd.MClose
                    ' Densities on the source are clamped to 3 through 201 before being copied.
                    If pd.MDensity < 3 Then pd.MDensity = 3
                    If pd.MDensity > 201 Then pd.MDensity = 201
                    pm.MDensity = pd.MDensity
                    pm.NClose = pd.NClose
                    If pd.NDensity < 3 Then pd.NDensity = 3
                    If pd.NDensity > 201 Then pd.NDensity = 201
                    pm.NDensity = pd.NDensity
                    pm.Visible = pd.Visible

                    pd.Delete()
                End If
            End If
NextStep1:
        Next i
        ToolsACAD.UCS("FORGET", Nothing, Nothing, Nothing)
        sm = True
        ' sm is set True just above, so the result never reports failure.
        InsertProfile = sm

    End Function

    ''' <summary>
    ''' This parses dims like InsertProfile, but only moves the UCS and builds no geometry. It makes
    ''' no PUSH, so the moved UCS stays in effect. The result is always True.
    ''' </summary>
    Function UCSProfile(ByRef dims As Object) As Boolean
        'dims parameter could be double, string or array of double and string
        Dim bOk As Boolean = False
        Dim base As String
        Dim i, j, sdi As Short
        Dim outpts As Object
        Dim pd As Double
        Dim rot As Double
        Dim rotax, rotbs As String

        If VarType(dims) = (VariantType.Array Or VariantType.Object) Then
            outpts = dims
        Else
            ReDim outpts(0)
            outpts(0) = dims
        End If

        j = 1
        For i = UBound(outpts) To 0 Step -1
            Select Case VarType(outpts(i))
                Case VariantType.Single, VariantType.Double, VariantType.Integer, VariantType.Short
                Case Else
                    GoTo NextStep
            End Select
            outpts(i) = Math.Abs(CDbl(outpts(i)))
            j = j + 1
NextStep:
        Next i
        ' j is reset below, so unlike InsertProfile it is not raised to 2 here.
        If j = 1 Then
            ReDim outpts(0)
            outpts(0) = 0.0#
        End If
        j = 0
        For sdi = 0 To UBound(outpts)
            If VarType(outpts(sdi)) = VariantType.String And j > 0 Then
                base = Left(outpts(sdi), 1)
                If base = "U" Or base = "D" Or base = "L" Or base = "R" Then
                    rotax = ""
                    rot = Val(Mid(outpts(sdi), 2))
                    ' "L" or "L0" means 90. The order of the two checks makes "L-180" become 0,
                    ' which then gives a full 180 degree turn. Values from 0 up to 180 are
                    ' accepted, a wider range than InsertProfile allows.
                    If rot = 0 Then rot = 90.0#
                    If rot = -180 Then rot = 0
                    If rot >= 0 And rot < 180 Then
                        rot = Deg2Rad(180 - rot)
                        If base = "L" Or base = "R" Then
                            rotax = "ROTZ"
                        Else
                            rotax = "ROTY"
                        End If
                        If base = "R" Or base = "D" Then
                            rot = -rot
                        End If
                    End If
                End If
                ' T takes its degrees as given rather than as 180 minus them, with 0 meaning 180,
                ' and feeds them to the ROTX call.
                If base = "T" Then
                    rot = Val(Mid(outpts(sdi), 2))
                    If rot = 0 Then rot = 180
                    rot = Deg2Rad(rot)
                    rotax = "ROTX"
                End If
                If base = "I" Then
                    rotbs = Mid(outpts(sdi), 2)
                Else
                    rotbs = ""
                End If
            End If

            If VarType(outpts(sdi)) = VariantType.Double Then
                If Not rotbs = "" Then
                    rotbs = ""
                Else
                    ' The bend comes first, then the shift by the length, in the same order as
                    ' InsertProfile's walk.
                    j = j + 1
                    If Not rotax = "" Then
                        ToolsACAD.UCS(rotax, Nothing, Nothing, rot)
                        rotax = ""
                    End If
                    pd = outpts(sdi)
                    ToolsACAD.UCS("TRANSX", pd, Nothing, Nothing)
                End If

            End If
        Next sdi
        bOk = True
        UCSProfile = bOk

    End Function
End Module
