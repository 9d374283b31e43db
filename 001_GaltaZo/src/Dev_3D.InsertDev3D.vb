' InsertDev3D builds one 3D device from a parameter array. The family bits of params(0) pick a
' drawing routine, which is run through Execute with params passed in the shared KVar. Every
' entity it adds to model space is copied into a new anonymous block with attributes, then the
' originals are deleted and the block is inserted. The insert gets xdata and can be arrayed.
' Before that, a companion device named by param 218's neighbour, param 217, may be inserted
' recursively. Each UCS PUSH is matched by a later POP or POPUSH.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Partial Module Dev_3D

#Region "INSERT Dev 3D"
    Public Function InsertDev3D(ByRef params As Object, ByVal binv As Boolean) As AcadBlockReference
        Dim j As Short, i As Short, k As Short, l As Short, sizemode As Short
        Dim blname As String, msg As String
        Dim w As Object, s2 As Object, pt As Object, ptWcs As Object
        Dim obj() As AcadEntity, blc As AcadBlock
        Dim blk As AcadBlockReference, blk2 As AcadBlockReference
        Dim rot As Double
        Dim norm As Boolean, legacy As Boolean
        Const FP40MON As Short = 218

        Dim t() As Short, v() As Object

        'Force a byte swap here on inverted inserts
        If FindParam(FP40MON, params, w, s2) Then
            binv = w > 0
        ElseIf binv Then
            UpdateParam(FP40MON, params, 1, 0)
        End If

        ' Legacy runs, where CurrentRun(1) starts with "KR", skip the inverted-insert transform
        ' further down.
        legacy = Left(CurrentRun(1), 2) = "KR"

        j = 0

        ' k keeps bits 9–14 of params(0), which give the device family, and l keeps the low five
        ' bits, which give the orientation.
        k = params(0) And &H7E00S
        l = params(0) And &H1FS

        ' j marks what later steps do: 0 means no companion and no inversion, 1 or 2 sets the
        ' profile index and pass count, and 10 is the flex case.
        Select Case k

            Case &H200S, &H400S, &H600S, &H800S, &HA00S, &HE00S, &H1000S, &H1200S, &H1400S

                blname = "__Alim3D"
                If k <> &HE00S Then j = 1
                If k = &H200S Or k = &H1000S Or k = &H400S Then 'took out 1200 from list above to be constant size (or 600)
                    sizemode = 2 'derate size
                Else
                    sizemode = 1 'scale = size
                End If
                If k = &HA00S Then sizemode = 0 'reducers - jut scale on sides that change size - stays constant size on other sides
                ' For example, params(0) = &H1203 gives k = &H1200 and l = 3, so j = 1 and
                ' sizemode is 1, which becomes -1.
                If l = 1 Or l = 4 Or l = 3 Or l = 7 Or l = 8 Then sizemode = -sizemode 'vertical orientation or bottom orientation

            Case &H1600S, &H1800S, &H1A00S, &H1C00S, &H1E00S, &H2000S, &H2200S

                blname = "__Straight3D"
                j = 1

            Case &H2A00S, &H2C00S, &H2E00S, &H3000S, &H3200S, &H3400S

                blname = "__Elbow3D"
                If k = &H2C00S Or k = &H3400S Then j = 2 Else j = 1
                'U-bends and 4-way elbows are name "elbow" by directed to create type 2 devices (left/right bends)

            Case &HC00S, &H3600S

                blname = "__Flex3D"
                If k = &H3600S Then j = 10

            Case &H3E00S, &H4000S, &H4200S, &H4400S, &H4600S, &H4800S, &H4A00S, &H4C00S, &H4E00S, &H5000S, &H7800S, &H7A00S

                blname = "__TapOff3D"
                If (params(0) And &H1E0S) = &H1A0S Then j = 1 'special case with 5 depths

            Case &H5200S, &H5400S, &H5600S, &H5800S, &H5A00S, &H5C00S, &H6600S, &H6800S, &H6A00S, &H6C00S, &H6E00S

                blname = "__Insert3D"

            Case Else : blname = ""

        End Select


        If j >= 1 And j <= 2 And FindParam(217, params, w, s2) Then
            i = w
            pt = New Object() {i}

            ' The companion is skipped when its code equals this device's own code, so the call
            ' cannot recurse into itself.
            If FindUdev(i, pt) = 0 And i <> params(0) Then
                ' With s2 = 0 there is one pass, or none when sizemode is negative. Otherwise
                ' there are j passes (3 for &H3400), or none when sizemode is positive. A start of
                ' 0 leaves the loop body unrun.
                If s2 = 0 Then
                    i = 1
                    If sizemode < 0 Then i = 0
                Else
                    If k = &H3400S Then i = 3 Else i = j
                    If sizemode > 0 Then i = 0
                End If

                For i = i To 1 Step -1
                    UCS("PUSH") 'changed 1/31/13

                    If sizemode = 0 Or sizemode = -2 Then 'size will change
                        UCSProfile(GetPathFromParams(params, 0, 0, i))
                    End If

                    ' The recursive call gets a copy of the array, and blk2 keeps the last
                    ' companion so it can be arrayed with this block.
                    blk2 = InsertDev3D(pt.Clone(), binv)

                    UCS("POP")
                Next i

            End If
        End If


        If binv And j > 0 Then
            If Not legacy Then

                'HACK TO GO AROUND POLYLINE SIDE EFFECT
                If j < 10 Then
                    If sizemode <> 1 And sizemode <> -1 Then
                        UCSProfile(GetPathFromParams(params, 0, 0, j))
                    End If
                    UCS("ROTZ", , 180, 0)
                Else
                    UCS("ROTZ", , 180, 0)
                    UCS("POPUSH")
                    UCS("ROTZ", , 180, 0)
                End If


                ReverseParams(params)

            End If
        End If

        ' The insertion point is the current UCS origin in world coordinates, taken before the UCS
        ' is pushed.
        ptWcs = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)

        UCS("PUSH")
        UCS("PUSH") 'RESET AT INSERT IN CASE BAD UCS CODE

        norm = True

        If blname <> "" Then
            ' Comparing the entity count before and after gives the last index of the new
            ' entities. For example, 50 before and 53 after gives j = 2, which means indexes 52,
            ' 51 and 50. If no routine ran, j is -1.
            j = ThisDrawing.ModelSpace.Count
            KVar = params
            Execute(blname)
            j = CShort(ThisDrawing.ModelSpace.Count - j - 1)
        Else
            j = -1
        End If

        ReDim t(2), v(2)

        If j >= 0 Then

            ReDim obj(0 To j)
            blc = ThisDrawing.Blocks.Add(ptWcs, "*D")
            For i = 0 To j
                obj(i) = ThisDrawing.ModelSpace.Item(ThisDrawing.ModelSpace.Count - i - 1)
            Next
            ThisDrawing.CopyObjects(obj, blc)

            i = 1
            ' Mode 1 makes an attribute invisible, and mode 3 (i + 2) makes it invisible and
            ' constant.
            blc.AddAttribute(100, i, "RUN", blc.Origin, "RUN", CurrentRun(0))

            msg = GetRef(params)
            blname = ""
            ' A reference starting with "MSG" goes into COM instead of REF. References ending in
            ' "SP", apart from the one excluded, take message 1725 as their COM text.
            If Left(msg, 3) = "MSG" Then
                blname = msg
                msg = ""
            End If
            If Right(msg, 2) = "SP" And msg <> "KSB250DC4SP" Then
                blname = GetMsg(1725)
            End If
            blc.AddAttribute(100, i, "REF", blc.Origin, "REF", msg)
            blc.AddAttribute(100, i + 2, "REF_", blc.Origin, "REF_", msg)
            msg = GetDim(params)
            blc.AddAttribute(100, i, "DIM", blc.Origin, "DIM", msg)
            blc.AddAttribute(100, i + 2, "DIM_", blc.Origin, "DIM_", msg)
            msg = GetDim(params, True)
            blc.AddAttribute(100, i + 2, "LAB_", blc.Origin, "LAB_", msg)

            blc.AddAttribute(100, i, "COM", blc.Origin, "COM", blname)
            blc.AddAttribute(100, i, "POS", blc.Origin, "POS", "")

            For i = 0 To j
                obj(i).Delete()
            Next

            UCS("PUSH+WCS", PT000, PT100, PT010)
            blk = Insert("BLOCK_" & blc.Name, ptWcs, 1, 0)
            UCS("POP")

            ' The xdata holds the application name (1001), an offset point (1012) and a handle
            ' value "0" (1005).
            t(0) = 1001
            v(0) = "GaltaZo"
            pt = PT000.Clone()


            ' The X offset is 140 for the flex families and the param 200 value for the others,
            ' halved when there is no param 201. For example, 300 becomes 150. It is then
            ' converted to the block's OCS, and norm = False keeps the UCS from being forgotten.
            If FindParam(200, params, w, s2) Then
                If k = &H3600S Or k = &HC00S Then
                    i = 140
                Else
                    i = CShort(w)
                End If
                If Not FindParam(201, params, w, s2) Then i = CShort(i / 2)
                pt(0) = i
                UCS("POPUSH")
                norm = False
                pt = ThisDrawing.Utility.TranslateCoordinates(pt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acOCS, -1, blk.Normal)
                UCS("POP")
            End If
            t(1) = 1012
            v(1) = pt

            t(2) = 1005
            v(2) = "0" 'dictionary

            blk.SetXData(t, v)
            blk.Update()

            If FindParam(213, params, w, s2) Then
                i = CShort(w)
                ' The device is arrayed i times, s2 apart along X, with snap rotation set to zero
                ' for the duration. The UCS then moves to the last copy. For example, i = 3 and s2
                ' = 500 gives copies at 0, 500 and 1000, and the UCS moves by 1000.
                If i > 1 And s2 > 0 Then
                    rot = ThisDrawing.ActiveViewport.SnapRotationAngle
                    ThisDrawing.ActiveViewport.SnapRotationAngle = 0
                    blk.ArrayRectangular(1, i, 1, 0, s2, 0)

                    If blk2 IsNot Nothing Then
                        blk2.ArrayRectangular(1, i, 1, 0, s2, 0)
                    End If

                    ThisDrawing.ActiveViewport.SnapRotationAngle = rot
                    UCS("TRANSX", (i - 1) * s2)
                End If
            End If
        End If

        If norm Then UCS("FORGET")

        'in case other post work needs to be done
        UCS("POPUSH")

        ' __FinishDev runs with params in KVar, and any error it raises is ignored. The previous
        ' KVar is then put back.
        w = KVar
        KVar = params
        On Error Resume Next
        Execute("__FinishDev")
        On Error GoTo 0
        KVar = w

        UCS("POP") 'removes the pushed ucs



        ' The result is Nothing when no family matched, since blk is never assigned in that case.
        Return blk
    End Function
#End Region

End Module
