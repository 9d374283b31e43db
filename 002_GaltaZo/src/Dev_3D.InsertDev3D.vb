' Builds one 3D device from a parameter array. The family bits of the first entry choose a drawing
' script, and the model-space entities that script adds are gathered into an anonymous block. That
' block is tagged with attributes, inserted as a reference, given application xdata and optionally
' arrayed. A linked sub-device from parameter 217 is built first by recursive calls, and parameter
' 218 decides whether the device is turned 180°. The UCS stack is pushed and popped around each
' stage, and the shared KVar holds the parameters while each script runs, ending with __FinishDev.
Imports System.Math
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Partial Module Dev_3D
#Region "Functions"
#Region "Deviz Pipe"
    ''' <summary>
    ''' Returns the inserted reference, or Nothing when the family has no script or the script drew
    ''' nothing.
    ''' </summary>
    Public Function InsertDev3D(ByRef params As Object, ByVal binv As Boolean) As AcadBlockReference
        Dim nname As Short, jCur As Short
        Dim direct As Short, cod As Short, bEnd As Boolean

        Dim psp, pptr As Object
        Dim ent As AcadEntity(), id As AcadBlock
        Dim nid As AcadBlockReference
        Dim lsys As String, lref As String, msg As String
        Dim ang1 As Double
        Dim ksb As Boolean, bHorizontal As Boolean
        Dim PT000_ As Object, h As Object, k As Object
        Dim rdcod As Short
        Dim pt() As Short, xd() As Object, xdata As Object

        direct = 0
        nid = Nothing
        InsertDev3D = Nothing

        ' Parameter 218, when present, overrides binv; otherwise a requested inversion is written
        ' back into params as 218 = 1.
        bRES_Check(params, binv, k, psp)
        ksb = (Left(CurrentRun(1), 2) = "KR")

        ' Splits the code into the family (bits 9-14, as MASKU) and the type number (bits 0-4, as
        ' MASKT); e.g. &H0403 gives cod &H400 and rdcod 3.
        cod = params(0) And &H7E00
        rdcod = params(0) And &H1F

        Select Case cod
            'pipe
            Case &H200, &H400, &H600, &H800, &HA00, &HE00, &H1000, &H1200, &H1400
                lsys = "__Alim3D"
                ' direct is the path index used for the inversion UCS and for counting sub-device
                ' copies: 1 and 2 count as horizontal, 10 is flex, and 0 means none, which &HE00
                ' keeps.
                If cod <> 3584 Then direct = 1
                If cod = &H200 Or cod = &H1000 Or cod = &H400 Then nname = 2 Else nname = 1
                If cod = &HA00 Then nname = 0
                ' Type numbers 1, 3, 4, 7 and 8 negate nname, which later decides how many
                ' sub-device copies are placed and whether a profile UCS is set.
                If rdcod = 1 Or rdcod = 4 Or rdcod = 3 Or rdcod = 7 Or rdcod = 8 Then nname = -nname
                'rigidiz
            Case &H1600, &H1800, &H1A00, &H1C00, &H1E00, &H2000, &H2200
                lsys = "__Straight3D"
                direct = 1
                'coturi
            Case &H2A00, &H2C00, &H2E00, &H3000, &H3200, &H3400
                lsys = "__Elbow3D"
                If cod = &H2C00 Or cod = &H3400 Then
                    direct = 2
                Else
                    direct = 1
                End If
                'flexibiliz
            Case &HC00, &H3600
                lsys = "__Flex3D"
                ' Only FLEX gets path 10; KVKS_FLEX keeps 0, so it is never inverted.
                If cod = &H3600 Then direct = 10
                'teuuri
            Case &H3E00, &H4000, &H4200, &H4400, &H4600, &H4800, &H4A00, &H4C00, &H4E00, &H5000, &H7800, &H7A00
                lsys = "__TapOff3D"
                ' Among tap-offs, only subtype bits &H1A0 make the part horizontal.
                If (params(0) And &H1E0) = &H1A0 Then direct = 1
                'elemente INSERT
            Case &H5200, &H5400, &H5600, &H5800, &H5A00, &H5C00, &H6600, &H6800, &H6A00, &H6C00, &H6E00
                lsys = "__Insert3D"
            Case Else : lsys = ""
        End Select

        'multiplicare K pe directia J
        bHorizontal = (direct >= 1 And direct <= 2)
        ' Parameter 217 names a linked sub-device, expanded by FindUdev into h; it is skipped when
        ' it resolves to this same code, which would otherwise recurse without end.
        If bHorizontal And FindParam(217, params, k, psp) Then
            jCur = k : h = New Object() {jCur}
            If FindUdev(jCur, h) = 0 And jCur <> params(0) Then
                ' Copy count: with psp 0 it is 1, or 0 if nname < 0; otherwise CROSS gives 3 and
                ' others give direct, or 0 if nname > 0. E.g. ALIM (nname 2) with psp 500 gives
                ' none, while type 1 (nname -2) gives direct = 1.
                If psp = 0 Then
                    jCur = 1
                    If nname < 0 Then jCur = 0
                Else
                    If cod = &H3400 Then jCur = 3 Else jCur = direct
                    If nname > 0 Then jCur = 0
                End If

                ' Each copy runs inside its own UCS push/pop, following path jCur when nname is 0
                ' or -2; h is cloned because the ByRef call may alter it, and nid keeps the last
                ' copy for the array step.
                For jCur = jCur To 1 Step -1
                    UCS("PUSH", Nothing, Nothing, Nothing) : ' push
                    If nname = 0 Or nname = -2 Then
                        UCSProfile(CType(GetPathFromParams(params, 0, 0, jCur), Object)) 'set ucs for cleanSp
                    End If
                    nid = InsertDev3D(h.Clone(), binv)
                    UCS("POP", Nothing, Nothing, Nothing) : ' pop
                Next
            End If
        End If

        ' Inversion turns the UCS 180° about Z, along the path profile unless nname is ±1; flex
        ' turns before and after a POPUSH instead. params is then reversed. KR runs skip all of
        ' this.
        If binv And direct > 0 Then ' horizontal inv
            If ksb = False Then
                If direct < 10 Then
                    If nname <> 1 And nname <> -1 Then
                        UCSProfile(CType(GetPathFromParams(params, 0, 0, direct), Object)) 'set ucs
                    End If
                    UCS("ROTZ", Nothing, 180, 0)
                Else
                    UCS("ROTZ", Nothing, 180, 0)
                    UCS("POPUSH", Nothing, Nothing, Nothing) : ' pop push 
                    UCS("ROTZ", Nothing, 180, 0)
                End If
                ReverseParams(params)
            End If
        End If

        ' The insertion point is taken in world coordinates, so it stays valid for both the block
        ' base and the reference after later UCS changes.
        PT000_ = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)

        UCS("PUSH", Nothing, Nothing, Nothing) : ' push
        UCS("PUSH", Nothing, Nothing, Nothing) : ' push
        bEnd = True
        If lsys <> "" Then
            ' Counting ModelSpace before and after the script gives the index of the last new
            ' entity: 10 before and 13 after gives 2, i.e. three entities. Nothing new gives -1,
            ' and no block is built.
            direct = ThisDrawing.ModelSpace.Count
            KVar = params : Execute(lsys)
            ' last element on ModelSpace!!!
            direct = ThisDrawing.ModelSpace.Count - direct - 1

        Else
            direct = -1
        End If
        ReDim pt(2) : ReDim xd(2)
        If direct >= 0 Then
            ReDim ent(direct)

            'create a *D block with obtained elements
            id = ThisDrawing.Blocks.Add(PT000_, "*D")

            ' New entities sit at the end of ModelSpace, so Count-1-jCur walks back over exactly
            ' the ones the script added.
            For jCur = 0 To direct 'take last elements
                ent(jCur) = ThisDrawing.ModelSpace.Item(ThisDrawing.ModelSpace.Count - jCur - 1)
            Next

            ThisDrawing.CopyObjects(ent, id)

            'create references
            jCur = 1
            ' All attributes sit at the block origin; mode 1 is invisible, and mode 3 (REF_, DIM_,
            ' LAB_) is invisible and constant.
            id.AddAttribute(100, jCur, "RUN", id.Origin, "RUN", CurrentRun(0))
            lref = GetRef(params)
            msg = ""
            ' A reference starting with MSG is really a message: it goes to COM and REF stays
            ' empty. References ending in SP, except the one named, get message 1725 instead.
            If Left(lref, 3) = "MSG" Then
                msg = lref
                lref = ""
            End If
            If Right(lref, 2) = "SP" And lref <> "KSB250DC4SP" Then
                msg = GetMsg(1725)
            End If
            id.AddAttribute(100, jCur, "REF", id.Origin, "REF", lref)
            id.AddAttribute(100, jCur + 2, "REF_", id.Origin, "REF_", lref)

            lref = GetDim(params, False)
            id.AddAttribute(100, jCur, "DIM", id.Origin, "DIM", lref)
            id.AddAttribute(100, jCur + 2, "DIM_", id.Origin, "DIM_", lref)

            lref = GetDim(params, True)
            id.AddAttribute(100, jCur + 2, "LAB_", id.Origin, "LAB_", lref)

            ' update description
            id.AddAttribute(100, jCur, "COM", id.Origin, "COM", msg)

            id.AddAttribute(100, jCur, "POS", id.Origin, "POS", "")

            'erase primitives
            For jCur = 0 To direct
                ' The originals are removed once copied, so only the block reference remains in
                ' the drawing.
                ent(jCur).Delete()
            Next

            ' The insert runs under the world UCS because PT000_ is in world coordinates.
            UCS("PUSH+WCS", PT000, PT100, PT010)

            InsertDev3D = Insert("BLOCK_" & id.Name, PT000_, 1, 0)

            UCS("POP", Nothing, Nothing, Nothing)
            pt(0) = 1001 : xd(0) = "GaltaZo"
            xdata = CType(PT000.Clone(), Object)

            ' The xdata point's X is the parameter-200 length (140 for flex families), halved when
            ' parameter 201 is absent, e.g. 300 becomes 150. It is converted into the reference's
            ' OCS, and clearing bEnd skips FORGET below.
            If FindParam(200, params, k, psp) Then
                If cod = &H3600 Or cod = &HC00 Then
                    jCur = 140
                Else
                    jCur = k
                End If
                If FindParam(201, params, k, psp) = False Then
                    jCur /= 2
                End If
                xdata(0) = jCur
                UCS("POPUSH", Nothing, Nothing, Nothing)
                bEnd = False
                xdata = CType(ThisDrawing.Utility.TranslateCoordinates(xdata, AcCoordinateSystem.acUCS, AcCoordinateSystem.acOCS, -1, InsertDev3D.Normal), Object)
                UCS("POP", Nothing, Nothing, Nothing)
            End If
            ' Xdata layout: 1001 application name, 1012 point, 1005 handle "0".
            pt(1) = 1012 : pt(2) = 1005
            xd(1) = xdata : xd(2) = "0"
            InsertDev3D.SetXData(pt, xd)
            InsertDev3D.Update()

            ' Parameter 213 copies the device jCur times along X at spacing psp, the sub-device
            ' too. E.g. 3 at 500 adds copies at 500 and 1000, and the UCS then moves 1000 along X.
            If FindParam(213, params, k, psp) Then
                jCur = k
                If jCur > 1 And psp > 0 Then
                    ' Snap rotation is forced to 0 for the array and restored afterwards.
                    ang1 = ThisDrawing.ActiveViewport.SnapRotationAngle
                    ThisDrawing.ActiveViewport.SnapRotationAngle = 0

                    InsertDev3D.ArrayRectangular(1, jCur, 1, 0.0, psp, 0.0)
                    If nid IsNot Nothing Then nid.ArrayRectangular(1, jCur, 1, 0.0, psp, 0.0)

                    ThisDrawing.ActiveViewport.SnapRotationAngle = ang1

                    UCS("TRANSX", (jCur - 1) * psp, Nothing, Nothing)
                End If
            End If
        End If

        If bEnd Then UCS("FORGET", Nothing, Nothing, Nothing)
        UCS("POPUSH", Nothing, Nothing, Nothing) : ' pop push

        'set back Params values
        pptr = KVar : KVar = params 'use these local params
        On Error Resume Next
        Execute("__FinishDev")
        On Error GoTo 0
        KVar = pptr

        UCS("POP", Nothing, Nothing, Nothing) : ' pop

    End Function

    ''' <summary>
    ''' k and psp are FindParam outputs that the caller's later FindParam calls overwrite.
    ''' </summary>
    Private Sub bRES_Check(ByRef params As Object, ByRef binv As Boolean, ByRef k As Object, ByRef psp As Object)
        If FindParam(218, params, k, psp) Then
            binv = k > 0
        Else
            If binv = True Then UpdateParam(218, params, 1, 0)
        End If
    End Sub
#End Region
#End Region


End Module
