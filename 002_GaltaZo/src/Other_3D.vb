' Creates and maintains run annotations in an AutoCAD drawing through the COM interop API: the run
' label, RUN attribute text, bill-of-materials rows, per-device position labels with leaders,
' device blocks and generated supports. Each routine gathers the run's objects through GetEntities
' with a keyword such as DEV, LABEL, BOM, DEVLABEL or DEVSUPP, and reads run data from the "Run"
' XRecord. Device blocks built by EditProp carry RUN, REF, DIM, COM and POS attributes plus XData.
' CreateBOM numbers these devices, GenDevLabel labels them, and GenSupp builds their supports
' through GetSupportInfos and InsertSupport. Labels and supports store their device handle in a
' constant DEV attribute, which is how orphans are found and removed.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime
Module Other_3D

    ''' <summary>
    ''' Replaces the run's label: every existing LABEL entity of the run is deleted first, so
    ''' calling it twice still leaves one label. The new label is inserted far away at (-1e6,-1e6,0)
    ''' and filled by UpdateRunLabel. It is then handed to the user through the command line:
    ''' COPYBASE with that same point as base, ERASE of the original and PASTECLIP, so the user
    ''' places the finished label.
    ''' </summary>
    Sub InsertRunLabel(ByRef name As String)
        Dim sset As AcadSelectionSet = GetEntities(name, "LABEL")
        Dim ent As AcadBlockReference
        Dim pt As Double() = {-1.0E+06, -1.0E+06, 0.0}
        Dim lscale As Double
        Dim blref(0) As AcadEntity
        Dim fn As String

        If Not sset Is Nothing Then
            For Each ent In sset
                ent.Delete()
            Next
        End If

        ' Val gives 0 for a missing or non-numeric setting, so any value that is not positive
        ' falls back to scale 1; for example "0.5" gives 0.5 and "" gives 1.
        lscale = Val(GetParam("GaltaZo.CFG", "Preferences", "LabelScale"))
        If lscale <= 0 Then lscale = 1.0#
        ' In paper space with no model-space viewport active, the label is inserted at scale 1
        ' whatever the setting says.
        If ThisDrawing.ActiveSpace = AcActiveSpace.acPaperSpace AndAlso Not ThisDrawing.MSpace Then lscale = 1.0#
        ent = Insert("RunLabel", pt, lscale, 0)
        ' When Insert returns Nothing the routine ends, with the old labels already deleted.
        If ent Is Nothing Then Exit Sub
        ' The LABEL selection set serves only as a container: it is cleared and refilled with just
        ' the new reference, because UpdateRunLabel works on a selection set.
        sset = GetEntities("", "LABEL")
        sset.Clear()
        blref(0) = ent
        sset.AddItems(blref)
        ' bconst True makes UpdateRunLabel also resolve the MSG constant attributes, not only the
        ' ordinary ones.
        UpdateRunLabel(name, sset, True)
        ' CMDECHO 0 keeps the scripted commands quiet. In each string the ._ prefix requests the
        ' built-in English command name, (handent ...) is the AutoLISP lookup of the entity by its
        ' handle, and the trailing spaces end object selection and the command.
        ThisDrawing.SetVariable("CMDECHO", 0)
        fn = "._copybase -1000000,-1000000,0 (handent """ & ent.Handle & """)  "

        ' The COPYBASE base point equals the insertion point, so during PASTECLIP the label is
        ' carried by its insertion point.
        ThisDrawing.SendCommand(fn)
        fn = "._erase (handent """ & ent.Handle & """)  "
        ThisDrawing.SendCommand(fn)
        ThisDrawing.SendCommand("._pasteclip ")
    End Sub

    ''' <summary>
    ''' Writes run data into the attributes of every block reference in sset. Nothing happens when
    ''' sset is Nothing or empty, or when GetXRecord for the run returns nonzero; the GoTo jumps
    ''' straight to the end label. The values array is used by position: 0 run name, 1 product, 2
    ''' rating, 3 polarity, 4 option, 5 comment.
    ''' </summary>
    Sub UpdateRunLabel(ByRef name As String, ByRef sset As AcadSelectionSet, ByRef bconst As Boolean)
        Dim k As Short
        Dim ln, txt As String
        Dim values As Object
        Dim atts As Object

        Dim ent As AcadBlockReference

        If sset Is Nothing Then GoTo UpdateRunLabelErr
        If sset.Count = 0 Then GoTo UpdateRunLabelErr

        If GetXRecord("Run", name, values) <> 0 Then GoTo UpdateRunLabelErr

        For Each ent In sset

            ' Constant attributes whose tag starts with MSG get the text of the message numbered
            ' by the rest of the tag, so tag MSG1234 becomes GetMsg(1234). When GetMsg returns an
            ' empty string, the tag itself is shown. Attributes are walked from the last index
            ' down to 0.
            If bconst Then
                atts = ent.GetConstantAttributes
                k = UBound(atts)
                Do While k >= 0
                    txt = atts(k).TagString
                    If Left(txt, 3) = "MSG" Then
                        ln = GetMsg(Val(Mid(txt, 4)))
                        If ln = "" Then ln = txt
                        atts(k).TextString = ln
                    End If
                    k = k - 1
                Loop
            End If

            atts = ent.GetAttributes
            k = UBound(atts)
            Do While k >= 0

                ' Each known tag maps to XRecord values. RATING formats values(2) with no decimals
                ' plus " A", so 15.6 becomes "16 A", and PRODUCT-RATING joins product and rating
                ' with " - ". Polarity is looked up from both the polarity and the product value.
                Select Case atts(k).TagString
                    Case "RUN"
                        txt = values(0)
                    Case "PRODUCT-RATING"
                        txt = GetProdName(values(1), 1) & " - " & Format(values(2), "0") & " A"
                    Case "PRODUCT"
                        txt = GetProdName(values(1), 1)
                    Case "RATING"
                        txt = Format(values(2), "0") & " A"
                    Case "POLARITY"
                        txt = GetPolName(values(3), values(1))
                    Case "OPTION"
                        txt = GetOptName(values(4))
                    Case "COMMENT"
                        txt = values(5)
                    Case Else
                        txt = ""
                End Select
                ' An empty result, including any unknown tag, leaves the attribute's current text
                ' in place rather than blanking it.
                If txt <> "" Then atts(k).TextString = txt
                k = k - 1
            Loop
        Next
UpdateRunLabelErr:
    End Sub

    ''' <summary>
    ''' Sets only the RUN attribute of each block reference to the run name in values(0). bconst
    ''' chooses between constant and ordinary attributes, and the search stops at the first RUN tag
    ''' found scanning from the end. An empty or missing sset, or a failing XRecord read, skips
    ''' everything.
    ''' </summary>
    Sub UpdateAttRun(ByRef name As String, ByRef sset As AcadSelectionSet, ByRef bconst As Boolean)
        Dim k As Short
        Dim values As Object
        Dim atts As Object
        Dim ent As AcadBlockReference

        If sset Is Nothing Then GoTo UpdateAttRunErr
        If sset.Count = 0 Then GoTo UpdateAttRunErr

        If GetXRecord("Run", name, values) <> 0 Then GoTo UpdateAttRunErr

        For Each ent In sset
            If bconst = True Then
                atts = ent.GetConstantAttributes
            Else
                atts = ent.GetAttributes
            End If

            k = UBound(atts)
            Do While k >= 0

                If atts(k).TagString = "RUN" Then
                    atts(k).TextString = values(0)
                    Exit Do
                End If
                k = k - 1
            Loop
        Next
UpdateAttRunErr:
    End Sub

    '-----------------------------------------------------------------
    Function CreateBOM(ByRef name As String, ByRef bGroup As Boolean, ByRef bExport As Boolean) As Object
        ' Returns a string array with five rows and one column per BOM line, or Nothing when there
        ' are no lines. The rows are position (run.N), quantity, REF, DIM and COM. With bExport
        ' and an existing BOM block for the run, the lines are read back from that block.
        ' Otherwise they are built from the run's devices, and unless bExport is set each device's
        ' POS attribute is rewritten with its number. bGroup merges devices with equal REF and DIM
        ' into one line with a summed quantity.
        Dim Refsarr(,) As String
        Dim k As Short
        Dim NoRef As Short
        Dim ref As Short
        Dim lnref As Short
        Dim m As Short
        Dim tgf As Short
        Dim qty As String
        Dim ref_ As String
        Dim dim_ As String
        Dim com As String
        Dim v As String
        Dim atts As Object
        Dim sset As AcadSelectionSet
        Dim dev As AcadEntity
        Dim blk As AcadBlock
        Dim blref As AcadBlockReference
        Dim tg As String

        '
        ' BOM for multiple run
        '
        If bExport = True Then

            ' When the run has no BOM block, control falls through to the device-based branch
            ' below even in export mode.
            sset = GetEntities(name, "BOM")
            If Not sset Is Nothing Then

                blref = sset.Item(0)
                blk = ThisDrawing.Blocks.Item(blref.Name)

                ' Columns are sized by the block's entity count, an upper bound on its BOMLine
                ' references; unused columns are cut off before returning.
                ReDim Refsarr(4, blk.Count - 1)

                For Each dev In blk
                    If dev.ObjectName = "AcDbBlockReference" Then
                        ' A BOMLine whose insertion point is too close to the block origin is
                        ' skipped, as EditBOM also does.
                        If dev.name = "BOMLine" And Not TooClosed(dev.InsertionPoint, blk.Origin) Then
                            blref = dev
                            atts = blref.GetAttributes
                            ref = 0

                            qty = ""
                            ref_ = ""
                            dim_ = ""
                            com = ""
                            tgf = UBound(atts)

                            For m = 0 To tgf
                                tg = atts(m).TagString
                                Select Case tg
                                    Case "POS"
                                        v = atts(m).TextString
                                        lnref = Len(v)
                                        ' Finds the last period in POS and reads the number after
                                        ' it, so "R1.12" gives 12; text without a period is read
                                        ' whole. The stored position is rebuilt from the current
                                        ' run name and that number.
                                        Do While lnref >= 1
                                            If Mid(v, lnref, 1) = "." Then Exit Do
                                            lnref = lnref - 1
                                        Loop
                                        ref = Val(Mid(v, lnref + 1))
                                        v = name & "." & Format(ref, "0")
                                    Case "QTY"
                                        qty = atts(m).TextString
                                    Case "REF"
                                        ref_ = atts(m).TextString
                                    Case "DIM"
                                        dim_ = atts(m).TextString
                                    Case "COM"
                                        com = atts(m).TextString
                                End Select
                            Next

                            ' Lines with no positive position number are dropped. The rest are
                            ' kept sorted ascending by an insertion sort, in which columns with a
                            ' larger number shift one place right until a smaller one is found.
                            ' Example for run R1 holding R1.1 and R1.4 with a new 3: R1.4 moves to
                            ' column 2, the scan stops at R1.1, and R1.3 goes into column 1.
                            If ref > 0 Then

                                m = NoRef - 1
                                Do While m >= 0
                                    ' Mid from Len(name)+2 skips the run name and its period,
                                    ' leaving only the number part.
                                    lnref = Val(Mid(Refsarr(0, m), Len(name) + 2))
                                    If lnref < ref Then Exit Do
                                    lnref = 0
                                    Do
                                        Refsarr(lnref, m + 1) = Refsarr(lnref, m)
                                        lnref = lnref + 1
                                    Loop Until lnref > 4

                                    m = m - 1
                                Loop

                                m = m + 1
                                Refsarr(0, m) = v
                                Refsarr(1, m) = qty
                                Refsarr(2, m) = ref_
                                Refsarr(3, m) = dim_
                                Refsarr(4, m) = com

                                NoRef = NoRef + 1
                            End If
                        End If
                    End If
                Next

                ' In export mode with a BOM block, the device scan is skipped entirely and control
                ' goes straight to trimming the array.
                GoTo trtwoarraysareidentical
            End If

        End If

        '
        ' BOM for separate run
        '
        NoRef = 0
        ' Devices are visited from the last selection entry to the first, so numbering follows
        ' that order: the first new REF met gets run.1.
        sset = GetEntities(name, "DEV")
        If sset Is Nothing Then GoTo BOM_is_empty

        ReDim Refsarr(4, sset.Count - 1)

        For k = sset.Count - 1 To 0 Step -1

            dev = sset.Item(k)
            ref_ = ""
            dim_ = ""
            com = ""

            atts = dev.GetAttributes
            tgf = UBound(atts)
            For m = 0 To tgf
                tg = atts(m).TagString

                Select Case tg
                    Case "REF"
                        ref_ = RTrim(atts(m).TextString)
                    Case "DIM"
                        dim_ = RTrim(atts(m).TextString)
                    Case "COM"
                        com = RTrim(atts(m).TextString)
                End Select
            Next

            ' Devices with an empty REF get no BOM line, and their POS is set to "0". With bGroup,
            ' a linear search looks for an existing column with the same REF and DIM. m stays
            ' equal to NoRef when nothing matches or grouping is off, and that means a new column.
            If Not ref_ = "" Then
                m = NoRef
                If bGroup Then
                    lnref = NoRef - 1
                    m = 0
                    Do While m <= lnref
                        If ref_ = Refsarr(2, m) And dim_ = Refsarr(3, m) Then Exit Do
                        m = m + 1
                    Loop
                End If

                ' Example with bGroup and run R1: devices (A,10), (B,5), (A,10) give R1.1 with
                ' quantity 2 and R1.2 with quantity 1, and the three devices get POS 1, 2, 1. A
                ' merged line keeps the first non-empty COM it meets.
                If m = NoRef Then
                    NoRef = NoRef + 1
                    Refsarr(0, m) = name & "." & Format(NoRef, "0")
                    Refsarr(1, m) = "1"
                    Refsarr(2, m) = ref_
                    Refsarr(3, m) = dim_
                    Refsarr(4, m) = com
                Else
                    Refsarr(1, m) = Format(Val(Refsarr(1, m)) + 1.0#, "0")
                    If Refsarr(4, m) = "" And Not com = "" Then Refsarr(4, m) = com
                End If
                ' v is the number without the run name, which is what the device's POS attribute
                ' stores.
                v = Mid(Refsarr(0, m), Len(name) + 2)
            Else
                v = "0"
            End If

            ' POS is written only when its text differs from v, so unchanged devices are not
            ' modified.
            If Not bExport Then
                atts = dev.GetAttributes
                tgf = UBound(atts)
                For m = 0 To tgf
                    If atts(m).TagString = "POS" And atts(m).TextString <> v Then
                        atts(m).TextString = v
                    End If
                Next
            End If
        Next

trtwoarraysareidentical:

        ' Both branches meet here. The array is shrunk to exactly NoRef columns, and ReDim
        ' Preserve can only change the last dimension, which is why lines are columns.
        If NoRef > 0 And NoRef - 1 < UBound(Refsarr, 2) Then ReDim Preserve Refsarr(4, NoRef - 1)

BOM_is_empty:

        ' An empty result is returned as Nothing, never as an empty array.
        If NoRef > 0 Then
            CreateBOM = Refsarr
        Else
            CreateBOM = Nothing
        End If
    End Function

    '
    ' Edit BOM (move BOM in drawing or block definition)
    ' k==0 BOM in drawing, k==1 BOM block
    ' return BOM current number
    '
    Function EditBOM(ByRef k As Short) As Short
        ' Lets the user pick a line of a placed BOM block and returns that line's position number,
        ' or 0 if picking is cancelled. k chooses the prompt and what follows. For k = 0 the
        ' line's values go to the DlgEditBOM dialog through DlgVar; otherwise DlgVar receives the
        ' BOM block definition and no dialog is shown here. A pick on anything other than a BOM_
        ' block reference, or outside every line, prompts again.
        Dim f1 As Object
        Dim lab As Object
        Dim ent As AcadEntity
        Dim blref As AcadBlockReference
        Dim blk As AcadBlock
        Dim bPrompt As Boolean
        Dim tg As String
        Dim id As Short
        Dim m As Short
        Dim tgf As Short
        Dim atts As Object
        Dim p1 As Object
        Dim p2 As Object

        Do
            If k = 0 Then id = 1730 Else id = 1731
            ' GetEntity returning False leaves the loop with bPrompt False, which makes the result
            ' 0.
            bPrompt = GetEntity(ent, f1, GetMsg(id))
            If Not bPrompt Then Exit Do
            bPrompt = False

            If ent.ObjectName = "AcDbBlockReference" Then
                blref = ent
                If Left(blref.Name, 4) = "BOM_" Then

                    blk = ThisDrawing.Blocks.Item(ent.name)
                    ' lab first holds the run name taken from the block name after the "BOM_"
                    ' prefix; it later becomes the last item of the line array.
                    lab = Mid(ent.name, 5)
                    ' The pick point is moved into block-definition coordinates by subtracting the
                    ' reference's insertion point and adding the block origin, in X and Y only.
                    f1(0) = f1(0) - blref.InsertionPoint(0) + blk.Origin(0)
                    f1(1) = f1(1) - blref.InsertionPoint(1) + blk.Origin(1)
                    ' The loop variable ent is reused for the block's contents. Only BOMLine
                    ' references away from the origin are tested against their bounding box.
                    For Each ent In blk
                        If ent.ObjectName = "AcDbBlockReference" Then
                            If ent.name = "BOMLine" And Not TooClosed(ent.InsertionPoint, blk.Origin) Then
                                ent.GetBoundingBox(p1, p2)
                                If f1(0) >= p1(0) And f1(0) <= p2(0) And f1(1) >= p1(1) And f1(1) <= p2(1) Then
                                    blref = ent
                                    atts = blref.GetAttributes
                                    ' Line array layout: 0 the BOMLine reference, 1 POS, 2 QTY, 3
                                    ' REF, 4 DIM, 5 COM, 6 run name. This array is what DlgVar
                                    ' carries to DlgEditBOM.
                                    lab = {blref, "", "", "", "", "", lab}
                                    tgf = UBound(atts)
                                    For m = 0 To tgf
                                        tg = atts(m).TagString
                                        Select Case tg
                                            Case "POS"
                                                lab(1) = atts(m).TextString
                                            Case "QTY"
                                                lab(2) = atts(m).TextString
                                            Case "REF"
                                                lab(3) = atts(m).TextString
                                            Case "DIM"
                                                lab(4) = atts(m).TextString
                                            Case "COM"
                                                lab(5) = atts(m).TextString
                                        End Select
                                    Next

                                    bPrompt = True
                                    ' Jumping out of both loops ends the search at the first line
                                    ' whose box contains the point.
                                    GoTo prompt_blk
                                End If
                            End If
                        End If
                    Next

                End If
            End If
        Loop
prompt_blk:
        If bPrompt = False Then
            EditBOM = 0
            GoTo EditBomExit
        End If

        ' The result is the number after the last period of POS, so "R2.7" gives 7.
        m = Len(lab(1))
        Do While m >= 1
            If Mid(lab(1), m, 1) = "." Then Exit Do
            m = m - 1
        Loop
        EditBOM = Val(Mid(lab(1), m + 1))

        If k = 0 Then
            DlgVar = lab
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New DlgEditBOM)
        Else
            DlgVar = blk
        End If

EditBomExit:
    End Function

    '
    ' Update BOM name in newer version
    ' Only for single run
    '
    Sub UpdateBOM(ByRef name As String, ByRef sset As AcadSelectionSet)
        ' Renames the block definition behind the first reference in sset to BOM_ plus the run
        ' name. Any existing definition with that name is deleted first. Errors from both the
        ' delete and the rename are ignored, so a rename that fails leaves the old name without
        ' any message.
        Dim blref As AcadBlockReference
        Dim blk As AcadBlock

        If sset Is Nothing Then Exit Sub
        If sset.Count = 0 Then Exit Sub

        blref = sset.Item(0)
        blk = ThisDrawing.Blocks.Item(blref.Name)

        On Error Resume Next
        ThisDrawing.Blocks.Item("BOM_" & name).Delete()
        blk.Name = "BOM_" & name
        On Error GoTo 0
    End Sub


    '****************************************************************
    ' Dev label in the run
    '**********************************************************
    Sub GenDevLabel(ByRef name As String, ByRef bsel As Boolean, ByRef opts As Short)
        ' Creates, refreshes or removes the position labels of a run's devices. A negative opts
        ' deletes every DEVLABEL of the run together with its leader. Otherwise opts is a bit set:
        ' 1 shows the POS number, 2 the letter code from REF, and 4 the LAB_ constant text. A
        ' device whose number is 0, or any device when bit 1 is clear, loses its label. bsel
        ' limits the work to the selected devices. Afterwards, labels whose device no longer
        ' exists are deleted and all viewports are regenerated.
        Dim n As Short
        Dim k As Short
        Dim sset As AcadSelectionSet
        Dim el() As AcadBlockReference
        Dim ents() As AcadEntity
        Dim xtn As String
        Dim lab As AcadEntity
        Dim bl1 As AcadBlockReference
        Dim blref As AcadBlockReference
        Dim atts As Object
        Dim pt0 As Object
        Dim pt1 As Object
        Dim pt2 As Object
        Dim ln As String
        Dim runname As String
        Dim com As String
        Dim tg As Short
        Dim ch As Short
        Dim ta As Short
        Dim tb As Short
        Dim blk As AcadBlock
        Dim blrefs(0) As AcadEntity
        Dim leader As AcadLeader
        Dim pts(5) As Double
        Dim lscale As Double
        Dim m As Short
        Dim ereasable As Boolean
        Dim ardx As Object
        Dim arprops As Object


        ' If operation was delete
        If opts < 0 Then
            sset = GetEntities(name, "DEVLABEL")
            If Not sset Is Nothing Then
                For Each lab In sset
                    DelOneDevLabel(lab)
                Next
            End If

        Else

            runname = name
            xtn = "DEV"
            If bsel = True Then xtn = xtn & "sel"
            sset = GetEntities(name, xtn)
            If sset Is Nothing Then Exit Sub
            n = sset.Count - 1
            ' Devices are copied to an array because sset is reused for each device's label below.
            ReDim el(n)
            For k = 0 To n
                el(k) = sset.Item(k)
            Next
            ' ereasable marks the first label created in this call. That label inserts the
            ' DevLabel template and reads the scale setting; later ones insert BLOCK_DevLabel and
            ' reuse the scale already read.
            ereasable = True
            ThisDrawing.ActiveSpace = AcActiveSpace.acModelSpace

            ' Update Dev labels for each device
            For k = n To 0 Step -1
                bl1 = el(k)
                tg = 0
                ln = ""
                com = ""

                atts = bl1.GetAttributes
                tb = UBound(atts)
                For ta = 0 To tb
                    ' tg stays 0 unless bit 1 is set and POS holds a number, and a 0 later means
                    ' no label for this device.
                    If ((opts And 1) = 1) And atts(ta).TagString = "POS" _
                    Then tg = Val(atts(ta).TextString)
                    If ((opts And 2) = 2) And atts(ta).TagString = "REF" Then
                        ' The label text starts at the sixth character of REF and is cut down to a
                        ' run of capital letters A to Z. Leading non-letters are dropped one at a
                        ' time, with m reset to 0 so the new first character is tested. The first
                        ' non-letter after a letter ends the text. Example: REF text "ABCD-12XY-Z"
                        ' gives "12XY-Z", then "XY-Z", then "XY".
                        ln = Mid(atts(ta).TextString, 6)
                        ' Check if this is valid label
                        m = 1
                        Do While m <= Len(ln)
                            ch = Asc(Mid(ln, m))
                            ' A .. Z
                            If ch < 65 Or ch > 90 Then
                                If m = 1 Then
                                    ln = Mid(ln, 2)
                                    m = 0
                                Else
                                    ln = Left(ln, m - 1)
                                End If
                            End If
                            m = m + 1
                        Loop
                    End If
                Next

                ' Get <LAB_> device name
                If (opts And 4) = 4 Then
                    atts = bl1.GetConstantAttributes
                    tb = UBound(atts)
                    For ta = 0 To tb
                        If atts(ta).TagString = "LAB_" Then
                            com = atts(ta).TextString
                        End If
                    Next
                End If

                ' Now add new or update old dev label


                pt0 = PT000.Clone
                sset = Nothing
                blref = Nothing

                ' The device's XData, written by EditProp, supplies two kinds of items: group code
                ' 1005 entries hold the handle of its current label, and a 1012 entry holds the
                ' label offset. A handle that HandleToObject rejects leaves blref Nothing.
                bl1.GetXData("GaltaZo", arprops, ardx)
                If Not ardx Is Nothing Then
                    For m = UBound(ardx) To 0 Step -1
                        If arprops(m) = 1005 Then
                            On Error Resume Next
                            blref = ThisDrawing.HandleToObject(ardx(m))
                            If Err.Number <> 0 Then blref = Nothing
                            On Error GoTo 0
                        End If
                        If arprops(m) = 1012 Then pt0 = ardx(m)
                    Next
                End If
                ' The stored label is used only if its constant DEV attribute names this device;
                ' in that case it is put alone into the shared named selection set. The first DEV
                ' tag found decides either way.
                If Not blref Is Nothing Then
                    atts = blref.GetConstantAttributes
                    tb = UBound(atts)
                    For ta = 0 To tb
                        If atts(ta).TagString = "DEV" Then
                            If atts(ta).TextString = bl1.Handle Then
                                sset = ThisDrawing.SelectionSets.Item("CanCADsset")
                                blrefs(0) = blref
                                sset.Clear()
                                sset.AddItems(blrefs)
                            End If
                            Exit For
                        End If
                    Next
                End If


                If tg > 0 Then
                    ' If label is not already here
                    If sset Is Nothing Then

                        If ereasable Then
                            xtn = "DevLabel"
                            lscale = Val(GetParam("GaltaZo.CFG", "Preferences", "LabelScale"))
                            If lscale <= 0 Then lscale = 1.0#
                            ereasable = False
                        Else
                            xtn = "BLOCK_DevLabel"
                        End If

                        ' Label anchor: the stored offset is converted from the device's OCS to
                        ' UCS as a displacement (True flag) and added to the device insertion
                        ' point in UCS. The label goes 10 units times lscale above the anchor in
                        ' UCS Y, so anchor (100,200,0) with lscale 2 puts it at (100,220,0).
                        pt1 = ThisDrawing.Utility.TranslateCoordinates _
                        (pt0, AcCoordinateSystem.acOCS, AcCoordinateSystem.acUCS, True, bl1.Normal)
                        pt0 = ThisDrawing.Utility.TranslateCoordinates _
                        (bl1.InsertionPoint, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)
                        pt0(0) = pt0(0) + pt1(0)
                        pt0(1) = pt0(1) + pt1(1)
                        pt0(2) = pt0(2) + pt1(2)

                        pt2 = pt0.Clone
                        pt2(1) = pt2(1) + 10.0 * lscale
                        blref = Insert(xtn, pt2, 1.0#, 0)

                        ' The template reference is used only to reach its definition. It is
                        ' deleted, and the definition's entities are copied into a new anonymous
                        ' block based at PT000. That block then gets invisible constant RUN and
                        ' DEV attributes, so the label records its run and its device handle.
                        blk = ThisDrawing.Blocks.Item(blref.Name)
                        blref.Delete()
                        n = blk.Count
                        ReDim ents(n - 1)
                        n = n - 1
                        For ta = n To 0 Step -1
                            ents(ta) = blk.Item(ta)
                        Next

                        blk = ThisDrawing.Blocks.Add(PT000, "*L")
                        ThisDrawing.CopyObjects(ents, blk)
                        ta = AcAttributeMode.acAttributeModeInvisible Or AcAttributeMode.acAttributeModeConstant
                        blk.AddAttribute(100.0#, ta, "RUN", blk.Origin, "RUN", name)
                        blk.AddAttribute(100.0#, ta, "DEV", blk.Origin, "DEV", bl1.Handle)

                        ' The anonymous block is inserted through Insert with the BLOCK_ prefix at
                        ' the label point and the label scale. The new reference is placed alone
                        ' in the shared selection set, so the update step below fills it.
                        xtn = "BLOCK_" & blk.Name
                        blref = Insert(xtn, pt2, lscale, 0)
                        sset = ThisDrawing.SelectionSets.Item("CanCADsset")
                        blrefs(0) = blref
                        sset.Clear()
                        sset.AddItems(blrefs)
                        ' The new label handle replaces the existing 1005 entries only; no XData
                        ' is added to a device that had none.
                        If Not ardx Is Nothing Then
                            For m = UBound(ardx) To 0 Step -1
                                If arprops(m) = 1005 Then ardx(m) = blref.Handle
                            Next
                            bl1.SetXData(arprops, ardx)
                        End If

                        ' Leader
                        pt0 = ThisDrawing.Utility.TranslateCoordinates _
                        (pt0, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, False)
                        pt2 = ThisDrawing.Utility.TranslateCoordinates _
                        (pt2, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, False)

                        For ta = 0 To 2
                            pts(ta) = pt0(ta)
                            pts(ta + 3) = pt2(ta)
                        Next
                        ' The leader runs from the anchor to the label insertion point in world
                        ' coordinates, with no arrowhead, and has the label as its annotation;
                        ' DelOneDevLabel relies on that link to find it. Setting the LABEL layer
                        ' ignores errors, so on failure the leader stays on the layer it was
                        ' created on.
                        leader = ThisDrawing.ModelSpace.AddLeader _
                        (pts, blref, AcLeaderType.acLineNoArrow)
                        leader.color = ACAD_COLOR.acWhite
                        On Error Resume Next
                        leader.Layer = "LABEL"
                        On Error GoTo 0
                    End If

                    ' Update dev label
                    If Not sset Is Nothing Then
                        ' Label text: POS gets %%U, the AutoCAD underline code, plus run.number,
                        ' such as %%UR1.3. REF and DIM get the letter code and the LAB_ text after
                        ' a leading space. These are constant attributes of the label block.
                        For Each blref In sset
                            atts = blref.GetConstantAttributes
                            tb = UBound(atts)
                            For ta = 0 To tb
                                Select Case atts(ta).TagString
                                    Case "POS"
                                        atts(ta).TextString = "%%U" & runname & "." & Format(tg, "0")
                                    Case "REF"
                                        atts(ta).TextString = " " & ln
                                    Case "DIM"
                                        atts(ta).TextString = " " & com
                                End Select
                            Next
                        Next
                    End If
                Else
                    ' Delete dev label
                    If Not sset Is Nothing Then
                        ' A device now numbered 0, or processed without bit 1, has its existing
                        ' label and leader removed.
                        For Each blref In sset
                            DelOneDevLabel(blref)
                        Next
                    End If
                End If
            Next

            ' Cleanup pass over all of the run's labels: a label with no DEV attribute, or whose
            ' DEV handle HandleToObject cannot resolve, is deleted together with its leader.
            sset = GetEntities(name, "DEVLABEL")
            If Not sset Is Nothing Then

                For Each bl1 In sset
                    xtn = ""
                    atts = bl1.GetConstantAttributes
                    tb = UBound(atts)
                    For ta = 0 To tb
                        If atts(ta).TagString = "DEV" Then
                            xtn = atts(ta).TextString
                            On Error Resume Next
                            ThisDrawing.HandleToObject(xtn)
                            If Err.Number <> 0 Then xtn = ""
                            On Error GoTo 0
                            Exit For
                        End If
                    Next

                    If xtn = "" Then
                        DelOneDevLabel(bl1)
                    End If
                Next

                ' The named selection set is deleted with errors ignored, which covers the case
                ' where it does not exist.
                On Error Resume Next
                ThisDrawing.SelectionSets.Item("GenDevLabel").Delete()
                On Error GoTo 0
            End If
            ThisDrawing.Regen(AcRegenType.acAllViewports)
        End If
    End Sub

    ''' <summary>
    ''' Deletes one device label and the first leader whose annotation is that label. All leaders
    ''' are gathered into a temporary DelDevLabel selection set filtered on type LEADER, and that
    ''' set is deleted afterwards with errors ignored. The label itself is deleted even when no
    ''' leader matches.
    ''' </summary>
    Sub DelOneDevLabel(ByRef ent As AcadBlockReference)
        Dim sset As AcadSelectionSet
        Dim atts As Object
        Dim blref As AcadLeader
        atts = {0, "LEADER"}

        sset = SelectionSet("DelDevLabel", atts, False)
        If Not sset Is Nothing Then
            For Each blref In sset
                If blref.Annotation Is ent Then
                    blref.Delete()
                    Exit For
                End If
            Next
        End If
        ent.Delete()
        On Error Resume Next
        ThisDrawing.SelectionSets.Item("DelDevLabel").Delete()
        On Error GoTo 0
    End Sub

    ' Edit properties (devices, cables ...)
    Sub EditProp(ByRef k As Short)
        ' Opens the property dialog for a device, creating the device first if needed. A pick on a
        ' *D block reference with a RUN value and either a REF or a COM starting with MSG goes
        ' straight to DlgProp, while any other *D pick prompts again. Picking anything else asks
        ' Yes/No/Cancel: No picks again, Cancel stops, and Yes turns the pick plus further
        ' selected objects into a new *D device block before opening the dialog.
        Dim loc As Short
        Dim cnt As Short
        Dim pt As Object
        Dim lab As Object
        Dim ent As AcadEntity
        Dim atts As Object
        Dim ln As String
        Dim bln As AcadBlockReference
        Dim bresult As Boolean
        Dim blk As AcadBlock
        Dim pts() As AcadEntity
        Dim sset As AcadSelectionSet
        Dim j(2) As Short
        Dim arprops(2) As Object

        Do
            bresult = GetEntity(ent, pt, GetMsg(2280))
            If Not bresult Then GoTo TryToSelectAgain
            If ent.ObjectName = "AcDbBlockReference" Then
                bln = ent
                ln = Left(bln.Name, 2)
                If ln = "*D" Then
                    atts = bln.GetAttributes
                    ' lab layout handed to DlgProp through DlgVar: 0 the reference, 1 REF, 2 DIM,
                    ' 3 COM, 4 POS, 5 RUN.
                    lab = {bln, "", "", "", "", ""}
                    For loc = 0 To UBound(atts)
                        Select Case atts(loc).TagString
                            Case "REF"
                                lab(1) = atts(loc).TextString
                            Case "DIM"
                                lab(2) = atts(loc).TextString
                            Case "COM"
                                lab(3) = atts(loc).TextString
                            Case "POS"
                                lab(4) = atts(loc).TextString
                            Case "RUN"
                                lab(5) = atts(loc).TextString
                        End Select
                    Next
                    ' A device that fails this test is not accepted; Continue Do skips the
                    ' Yes/No/Cancel question and prompts for another pick.
                    bresult = lab(5) <> "" And (lab(1) <> "" Or Left(lab(3), 3) = "MSG")
                    If Not bresult Then Continue Do
                    GoTo TryToSelectAgain
                End If
            End If
            ln = GetMsg(2281) & vbCr & GetMsg(2282)
            loc = MsgBox(ln, MsgBoxStyle.YesNoCancel, "GaltaZo")
            If loc <> vbNo Then Exit Do
        Loop

        If loc = vbCancel Then
            bresult = False
        Else

            ln = vbLf & GetMsg(2283)
            ThisDrawing.Utility.Prompt(ln)
            ent.Highlight(True)
            ' Selection filter in AutoCAD group-code form: the -4 brackets build NOT(AND(type
            ' INSERT, block name `*D*)). The backquote makes the first asterisk literal, so
            ' existing device blocks cannot be pulled into the new one.
            atts = {-4, "<NOT", -4, "<AND", 0, "INSERT", 2, "`*D*", -4, "AND>", -4, "NOT>"}
            sset = SelectionSet("", atts, True)
            ent.Highlight(False)
            ReDim pts(0)
            pts(0) = ent
            ' The picked object is always part of the new block, even when the user selects
            ' nothing more.
            sset.AddItems(pts)
            ln = vbLf & GetMsg(2284) & " "
            ' BLIPMODE is off only during the base-point prompt and is restored afterwards. A
            ' cancelled GetPoint raises an error that is swallowed, leaving pt Nothing, and the
            ' routine then ends without a dialog.
            atts = ThisDrawing.GetVariable("BLIPMODE")
            ThisDrawing.SetVariable("BLIPMODE", 0)
            pt = Nothing
            On Error Resume Next
            pt = ThisDrawing.Utility.GetPoint(, ln)
            On Error GoTo 0
            bresult = Not pt Is Nothing
            ThisDrawing.SetVariable("BLIPMODE", atts)
            If Not bresult Then GoTo TryToSelectAgain

            cnt = sset.Count - 1
            ReDim pts(cnt)
            For loc = 0 To cnt
                pts(loc) = sset.Item(loc)
            Next

            ' The selected objects are copied into a new anonymous *D block whose base is the
            ' picked point. The originals are then deleted, so the drawing keeps only the
            ' reference inserted at that same point.
            blk = ThisDrawing.Blocks.Add(pt, "*D")
            ThisDrawing.CopyObjects(pts, blk)

            ' A new device starts with REF "?" and the current run's name. All attributes are
            ' invisible, and REF_ and DIM_ add 2 to the mode, which also makes them constant
            ' because acAttributeModeConstant is 2.
            lab = New Object() {Nothing, "?", "", "", "", CurrentRun(0)}
            loc = AcAttributeMode.acAttributeModeInvisible
            blk.AddAttribute(100.0#, loc, "RUN", blk.Origin, "RUN", lab(5))
            blk.AddAttribute(100.0#, loc, "REF", blk.Origin, "REF", lab(1))
            blk.AddAttribute(100.0#, loc + 2, "REF_", blk.Origin, "REF_", lab(1))
            blk.AddAttribute(100.0#, loc, "DIM", blk.Origin, "DIM", lab(2))
            blk.AddAttribute(100.0#, loc + 2, "DIM_", blk.Origin, "DIM_", lab(2))
            blk.AddAttribute(100.0#, loc, "COM", blk.Origin, "COM", lab(3))
            blk.AddAttribute(100.0#, loc, "POS", blk.Origin, "POS", lab(4))

            For loc = 0 To cnt
                pts(loc).Delete()
            Next

            ' UCSICON is turned off while the UCS is pushed to world for the insertion, then
            ' restored afterwards, with values above 3 clamped to 3 first.
            atts = ThisDrawing.GetVariable("UCSICON")
            If atts > 3 Then atts = 3
            ThisDrawing.SetVariable("UCSICON", 0)
            UCS("PUSH+WCS", PT000, PT100, PT010)
            ln = "BLOCK_" & blk.Name
            bln = Insert(ln, pt, 1.0#, 0)
            UCS("POP", Nothing, Nothing, Nothing)
            ThisDrawing.SetVariable("UCSICON", atts)

            ' This XData is what GenDevLabel reads: application GaltaZo, label offset 0,0,0, and
            ' label handle "0" for no label yet.
            j(0) = 1001
            arprops(0) = "GaltaZo"
            j(1) = 1012
            arprops(1) = PT000.Clone
            j(2) = 1005
            arprops(2) = "0"
            bln.SetXData(j, arprops)
            bln.Update()
            lab(0) = bln
        End If

TryToSelectAgain:
        If bresult Then
            ' bresult is True only for an accepted existing device or a newly created one; lab
            ' then travels to DlgProp through DlgVar.
            DlgVar = lab
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New DlgProp)
        End If
    End Sub


    '
    ' Generate support in the run
    ' opts < 0 -> remove all supports
    Sub GenSupp(ByRef name As String, ByRef bsel As Boolean, ByRef opts As Short)
        ' Rebuilds the supports of a run's devices, or deletes all of them when opts is negative.
        ' For each device, taken from all DEV entities or only the selected ones with bsel, old
        ' supports are deleted and GetSupportInfos measures the device. A macro named after the
        ' first three characters of the product is then executed, and InsertSupport builds the
        ' support from the code left in KVar. Finally, supports whose device no longer exists are
        ' deleted and the drawing is regenerated.
        Dim n As Short
        Dim k As Short
        Dim sset As AcadSelectionSet
        Dim el() As AcadBlockReference
        Dim xtn As String
        Dim bl1 As AcadBlockReference
        Dim ln As String
        Dim ucst As Object
        Dim ptd(2) As Double
        Dim px As Short
        Dim ptb As Object
        Dim prun As Object

        ' Remove current support
        If opts < 0 Then

            DelSupp(name, False, Nothing)
            Exit Sub

        End If

        ln = "DEV"
        If bsel = True Then ln = ln & "sel"
        sset = GetEntities(name, ln)
        If Not sset Is Nothing Then

            n = sset.Count - 1
            ReDim el(n)
            For k = 0 To n
                el(k) = sset.Item(k)
            Next

            ' ptd is the vertical direction handed to GetSupportInfos. With bit 8 of opts it is
            ' taken in the current UCS instead of world: both the direction point and the UCS
            ' origin are translated to world and subtracted, leaving a pure direction unaffected
            ' by the UCS origin.
            ptd = PT001.Clone
            If (opts And 8) = 8 Then
                ptd = _
                    ThisDrawing.Utility.TranslateCoordinates(ptd, _
                                    AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                ptb = _
                    ThisDrawing.Utility.TranslateCoordinates(PT000, _
                                    AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)


                ptd(0) = ptd(0) - ptb(0)
                ptd(1) = ptd(1) - ptb(1)
                ptd(2) = ptd(2) - ptb(2)
            End If

            ThisDrawing.ActiveSpace = AcActiveSpace.acModelSpace
            ' UCSICON is hidden and the UCS saved around the whole loop, because GetSupportInfos
            ' and InsertSupport change the current UCS for every device; the POP afterwards
            ' restores the user's UCS.
            ucst = ThisDrawing.GetVariable("UCSICON")
            If ucst > 3 Then ucst = 3
            ThisDrawing.SetVariable("UCSICON", 0)
            UCS("PUSH", Nothing, Nothing, Nothing)
            For px = n To 0 Step -1
                bl1 = el(px)

                ' Only this device's old supports, matched by DEV handle, are removed before new
                ' ones are inserted.
                DelSupp(name, True, bl1)

                ptb = GetSupportInfos(bl1, ptd)
                ' The measurements go into the global KVar before the macro runs. Whatever the
                ' macro leaves in KVar is what InsertSupport receives as its support code string,
                ' while ptb still holds the measurements.
                KVar = ptb
                ln = "Run"
                ' The product code normally comes from values(1) of the run XRecord. If that read
                ' fails, the device's REF_ text from GetSupportInfos is used instead. Its first
                ' three characters plus "__Supports_" form the macro name.
                If GetXRecord(ln, name, prun) = 0 Then
                    xtn = prun(1)
                Else
                    xtn = ptb(0)
                End If
                Run.Execute(Left(xtn, 3) & "__Supports_")
                InsertSupport(name, bl1, KVar, ptb)
            Next
            UCS("POP", Nothing, Nothing, Nothing)
            ThisDrawing.SetVariable("UCSICON", ucst)
        End If

        ' This runs even when no device was found: with bHandle True and no reference, DelSupp
        ' removes supports whose DEV handle no longer resolves.
        DelSupp(name, True, Nothing)
        ThisDrawing.Regen(AcRegenType.acAllViewports)
    End Sub

    '****************************************************
    ' Delete device support if
    ' bHandle=TRUE - support for just one devices should be deleted
    ' bHandle=FALSE - all supports of the run are deleted
    '*************************************************************
    Sub DelSupp(ByVal name As String, ByVal bHandle As Boolean, _
        ByRef blref As AcadBlockReference)
        ' Deletes DEVSUPP entities of the run in three modes. With bHandle False it deletes every
        ' one. With bHandle True and a reference, it deletes those whose constant DEV attribute
        ' equals that reference's handle. With bHandle True and Nothing, it deletes those whose
        ' DEV handle HandleToObject cannot resolve. A support with no DEV attribute is deleted
        ' only in the first mode.
        Dim k As Integer
        Dim bDelete As Boolean
        Dim ent As AcadEntity
        Dim atts As Object
        Dim sset As AcadSelectionSet

        sset = GetEntities(name, "DEVSUPP")
        If sset Is Nothing Then Exit Sub

        For Each ent In sset
            bDelete = Not bHandle
            If bHandle Then
                atts = ent.GetConstantAttributes
                For k = 0 To UBound(atts)
                    If atts(k).TagString = "DEV" Then
                        If blref Is Nothing Then
                            On Error Resume Next
                            ' blref is ByRef, so it is reset to Nothing right after the lookup.
                            ' Otherwise the found object would be returned to the caller and would
                            ' switch the next supports into handle-comparison mode.
                            blref = ThisDrawing.HandleToObject(atts(k).TextString)
                            bDelete = Err.Number <> 0
                            On Error GoTo 0
                            blref = Nothing
                        Else
                            bDelete = blref.Handle = atts(k).TextString
                        End If
                    End If
                Next
            End If

            If bDelete Then ent.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Measures a device block for support generation and returns 13 items: 0 REF_ text, 1 l, 2 dy
    ''' code, 3 w, 4 dx code, 5 hgt, 6 h, 7 u, 8 trans, 9 angw, 10 angh, 11 suppvert, 12 box. It
    ''' reads the DEVSNAP references, the device base mesh and the largest 6-by-3 box mesh in the
    ''' block. For pos 1 or 10 to 12 it also sets the current UCS to a frame on the snap, which
    ''' stays active for InsertSupport. Integer fields round distances to whole units.
    ''' </summary>
    Function GetSupportInfos(ByVal ent As AcadBlockReference, ByVal vert As Double()) As Object
        Dim k As Integer
        Dim pos As Integer
        Dim l As Integer
        Dim h As Integer
        Dim u As Integer
        Dim w As Integer
        Dim v As Integer
        Dim nh As Integer
        Dim hgt As Integer
        Dim trans As Integer
        Dim angw As Integer
        Dim angh As Integer
        Dim suppvert As Integer
        Dim bl As AcadBlockReference
        Dim blk As AcadBlockReference
        Dim blk1 As AcadBlock
        Dim blk2 As AcadBlock
        Dim ent1 As AcadEntity
        Dim ent2 As AcadEntity
        Dim pm As AcadPolygonMesh
        Dim devbase As AcadPolygonMesh
        Dim tg As String
        Dim atts As Object
        Dim prop As Object
        Dim lab As String
        Dim dx As String
        Dim dy As String
        Dim d1 As Double
        Dim d2 As Double
        Dim start As Double
        Dim xoff As Double
        Dim pt1(2) As Double
        Dim pt2(2) As Double
        Dim pt3(2) As Double
        Dim pt4(2) As Double
        Dim pt5(2) As Double
        Dim pt6(2) As Double
        Dim pt7(2) As Double
        Dim pt8(2) As Double
        Dim pt9(2) As Double
        Dim box(11) As Double

        atts = ent.GetConstantAttributes
        For k = 0 To UBound(atts)
            If atts(k).TagString = "REF_" Then
                lab = RTrim(atts(k).TextString)
            End If
        Next

        '
        ' Find dimension of the supports and distance from profile to the support
        '
        pos = 0
        ' pos records which snap references were found: each DEVSNAP1 adds 10 and each other
        ' DEVSNAP adds 1. DEVSNAP1, DEVSNAP2, DEVSNAP3 in that order give 10, 11, 12, taking pt1
        ' from the first, pt4 from the second and pt5 from the third. One other snap alone gives
        ' 1. A second DEVSNAP1, which would make 20, is stored as pt4 and sets pos to 11.
        blk1 = ThisDrawing.Blocks.Item(ent.Name)
        For Each ent1 In blk1
            If ent1.ObjectName = "AcDbBlockReference" Then

                tg = UCase(ent1.name)

                If Left(tg, 7) = "DEVSNAP" Then
                    bl = ent1
                    If tg = "DEVSNAP1" Then
                        pos = pos + 10
                        If pos <> 20 Then
                            blk = bl
                            pt1 = GetBlockRefCoord(ent, bl.InsertionPoint, False)
                            ' start keeps the DEVSNAP1 rotation. With pos 1, xoff holds the only
                            ' snap's rotation and takes its place later.
                            start = bl.Rotation
                        Else
                            pt4 = GetBlockRefCoord(ent, bl.InsertionPoint, False)
                            pos = 11
                        End If
                    Else
                        pos = pos + 1
                        If pos = 1 Or pos = 11 Then
                            pt4 = GetBlockRefCoord(ent, bl.InsertionPoint, False)
                            xoff = bl.Rotation
                        Else
                            pt5 = GetBlockRefCoord(ent, bl.InsertionPoint, False)
                        End If
                    End If
                ElseIf Left(tg, 1) = "K" And (Right(tg, 1) = "0" Or Val(Right(tg, 1)) > 0) Then
                    ' Nested references whose name starts with K and ends in a digit are searched
                    ' for a box mesh; Val of a letter is 0, so only "0" to "9" pass.
                    blk2 = ThisDrawing.Blocks.Item(ent1.Name)

                    For Each ent2 In blk2
                        If ent2.ObjectName = "AcDbPolygonMesh" Then
                            pm = ent2
                            ' A 6-by-3 mesh with zero densities counts as a box. Its edges 0→3,
                            ' 0→9 and 0→1 give l, h and u, and each is zeroed outside 50 to 5000.
                            ' The product is computed in Double because 5000 cubed overflows
                            ' Integer, and only a larger product replaces the stored box.
                            If pm.MDensity = 0 And pm.NDensity = 0 And pm.MVertexCount = 6 And pm.NVertexCount = 3 Then
                                l = GetDistance(pm(0), pm(3))
                                If l < 50 Or l > 5000 Then l = 0

                                h = GetDistance(pm(0), pm(9))
                                If h < 50 Or h > 5000 Then h = 0

                                u = GetDistance(pm(0), pm(1))
                                If u < 50 Or u > 5000 Then u = 0

                                If (CDbl(l) * h * u) > (box(0) * box(1) * box(2)) Then
                                    box(0) = l
                                    box(1) = h
                                    box(2) = u

                                    ' box(3..5) is the midpoint of vertices 8 and 9, mapped
                                    ' through the nested reference and then the device reference.
                                    ' box(6..8) and box(9..11) add the edge vectors 8→1 and 8→7,
                                    ' mapped as directions (True flag), so all three points share
                                    ' the same coordinates.
                                    pt2 = pm(8)
                                    pt3 = pm(9)
                                    pt7(0) = (pt2(0) + pt3(0)) / 2.0#
                                    pt7(1) = (pt2(1) + pt3(1)) / 2.0#
                                    pt7(2) = (pt2(2) + pt3(2)) / 2.0#

                                    pt7 = GetBlockRefCoord(ent1, pt7, False)
                                    pt7 = GetBlockRefCoord(ent, pt7, False)
                                    box(3) = pt7(0)
                                    box(4) = pt7(1)
                                    box(5) = pt7(2)

                                    pt3 = pm(1)

                                    pt7(0) = pt3(0) - pt2(0)
                                    pt7(1) = pt3(1) - pt2(1)
                                    pt7(2) = pt3(2) - pt2(2)
                                    pt7 = GetBlockRefCoord(ent1, pt7, True)
                                    pt7 = GetBlockRefCoord(ent, pt7, True)
                                    box(6) = box(3) + pt7(0)
                                    box(7) = box(4) + pt7(1)
                                    box(8) = box(5) + pt7(2)

                                    pt3 = pm(7)

                                    pt7(0) = pt3(0) - pt2(0)
                                    pt7(1) = pt3(1) - pt2(1)
                                    pt7(2) = pt3(2) - pt2(2)
                                    pt7 = GetBlockRefCoord(ent1, pt7, True)
                                    pt7 = GetBlockRefCoord(ent, pt7, True)
                                    box(9) = box(3) + pt7(0)
                                    box(10) = box(4) + pt7(1)
                                    box(11) = box(5) + pt7(2)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            ' A direct mesh with densities of at least 3, at least 4 vertices per row and more
            ' than one row is a candidate device base. A 4-wide one is rejected when edge 0→1 or
            ' 0→3 is shorter than 50.
            If ent1.ObjectName = "AcDbPolygonMesh" Then
                pm = ent1

                prop = pm.NVertexCount
                If (pm.MDensity >= 3 And pm.NDensity >= 3) And (prop >= 4) And (pm.MVertexCount > 1) Then
                    If prop = 4 Then
                        If GetDistance(pm(0), pm(1)) < 50 Or GetDistance(pm(0), pm(3)) < 50 Then prop = 0
                    End If

                    If prop > 0 Then
                        ' For REF_ texts starting with KR and having RU at characters 8 and 9, a
                        ' second candidate is compared with the earlier base by the distance from
                        ' vertex 0 to vertex prop/2, and the one with the smaller distance is
                        ' kept. box(3) and box(4) record the distances to vertex prop, and box(5)
                        ' is 1 when the earlier base was kept, -1 otherwise.
                        If Not devbase Is Nothing And Left(lab, 2) = "KR" And Mid(lab, 8, 2) = "RU" Then
                            box(3) = GetDistance(pm(0), pm(prop))
                            box(4) = GetDistance(devbase(0), devbase(prop))
                            d1 = GetDistance(pm(0), pm(prop / 2))
                            d2 = GetDistance(devbase(0), devbase(prop / 2))
                            If d1 > d2 Then
                                pm = devbase
                                box(5) = 1.0#
                            Else
                                box(5) = -1.0#
                            End If
                        End If
                        devbase = pm
                    End If
                End If

                ' The same box search as for nested references, applied to a 6-by-3 mesh placed
                ' directly in the device block, so points are mapped through the device reference
                ' only. prop holds this mesh's vertex count per row.
                If pm.MDensity = 0 And pm.NDensity = 0 And pm.MVertexCount = 6 And prop = 3 Then
                    l = GetDistance(pm(0), pm(3))
                    If l < 50 Or l > 5000 Then l = 0

                    h = GetDistance(pm(0), pm(9))
                    If h < 50 Or h > 5000 Then h = 0

                    u = GetDistance(pm(0), pm(1))
                    If u < 50 Or u > 5000 Then u = 0

                    If (CDbl(l) * h * u) > (box(0) * box(1) * box(2)) Then
                        box(0) = l
                        box(1) = h
                        box(2) = u

                        pt2 = pm(8)
                        pt3 = pm(9)
                        pt7(0) = (pt2(0) + pt3(0)) / 2.0#
                        pt7(1) = (pt2(1) + pt3(1)) / 2.0#
                        pt7(2) = (pt2(2) + pt3(2)) / 2.0#
                        pt7 = GetBlockRefCoord(ent, pt7, False)
                        box(3) = pt7(0)
                        box(4) = pt7(1)
                        box(5) = pt7(2)

                        pt3 = pm(1)

                        pt7(0) = pt3(0) - pt2(0)
                        pt7(1) = pt3(1) - pt2(1)
                        pt7(2) = pt3(2) - pt2(2)
                        pt7 = GetBlockRefCoord(ent, pt7, True)
                        box(6) = box(3) + pt7(0)
                        box(7) = box(4) + pt7(1)
                        box(8) = box(5) + pt7(2)
                        pt3 = pm(7)

                        pt7(0) = pt3(0) - pt2(0)
                        pt7(1) = pt3(1) - pt2(1)
                        pt7(2) = pt3(2) - pt2(2)
                        pt7 = GetBlockRefCoord(ent, pt7, True)
                        box(9) = box(3) + pt7(0)
                        box(10) = box(4) + pt7(1)
                        box(11) = box(5) + pt7(2)
                    End If
                End If
            End If
        Next

        dy = ""
        dx = ""
        ' With a single ordinary snap, that snap supplies the frame origin and rotation, and bl,
        ' the last snap reference seen, supplies the normal.
        If pos = 1 Then
            pt1 = pt4
            start = xoff
            blk = bl
        End If

        ' Local frame: pt8 points opposite the snap rotation, and pt9 a quarter turn from it, +90°
        ' for pos 1 and −90° otherwise. Both are 1000 units long in the snap's OCS, are mapped as
        ' directions into the device, and are shifted to pt1. UCS is then called with pt1, pt8 and
        ' pt9.
        If pos = 1 Or (pos >= 10 And pos <= 12) Then

            prop = ThisDrawing.Utility.PolarPoint _
            (PT000, start + 3.14159265358979, 1000.0#)
            pt8 = ThisDrawing.Utility.TranslateCoordinates _
            (prop, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, 0, blk.Normal)
            pt8 = GetBlockRefCoord(ent, pt8, True)

            If pos = 1 Then
                start = start + 3.14159265358979 / 2.0#
            Else
                start = start - 3.14159265358979 / 2.0#
            End If
            prop = ThisDrawing.Utility.PolarPoint(PT000, start, 1000.0#)

            pt9 = ThisDrawing.Utility.TranslateCoordinates _
            (prop, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, 0, blk.Normal)

            pt9 = GetBlockRefCoord(ent, pt9, True)

            pt8(0) = pt8(0) + pt1(0)
            pt8(1) = pt8(1) + pt1(1)
            pt8(2) = pt8(2) + pt1(2)
            pt9(0) = pt9(0) + pt1(0)
            pt9(1) = pt9(1) + pt1(1)
            pt9(2) = pt9(2) + pt1(2)

            UCS("WCS", pt1, pt8, pt9)
            ' pt6 is the vertical direction vert expressed in that UCS, taken as the difference of
            ' two translated points so that the UCS origin cancels out.
            pt6 = ThisDrawing.Utility.TranslateCoordinates _
            (vert, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
            pt7 = ThisDrawing.Utility.TranslateCoordinates _
            (PT000, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
            pt6(0) = pt6(0) - pt7(0)
            pt6(1) = pt6(1) - pt7(1)
            pt6(2) = pt6(2) - pt7(2)

            ' GetZ measures how far each of PT001, PT100 and PT010 tilts out of the plane
            ' perpendicular to pt6. The one with the largest absolute angle is closest to pt6, and
            ' pt6 becomes that axis, negated when its angle is negative. suppvert and trans then
            ' hold the chosen axis's angles against PT001 and PT100.
            suppvert = GetZ(pt6, PT000, PT001, 1.0#)
            trans = GetZ(pt6, PT000, PT100, 1.0#)
            If Math.Abs(trans) > Math.Abs(suppvert) Then
                suppvert = trans
                pt7 = PT100
            Else
                pt7 = PT001
            End If
            trans = GetZ(pt6, PT000, PT010, 1.0#)
            If Math.Abs(trans) > Math.Abs(suppvert) Then
                suppvert = trans
                pt7 = PT010
            End If

            pt6 = pt7.Clone()
            If suppvert < 0 Then
                pt6(0) = -pt6(0)
                pt6(1) = -pt6(1)
                pt6(2) = -pt6(2)
            End If

            suppvert = GetZ(pt6, PT000, PT001, 1.0#)
            trans = GetZ(pt6, PT000, PT100, 1.0#)

            ' Base-mesh measurements: row v is row 1 (index prop), except for pos 1 with 20
            ' vertices per row, where it is the next-to-last row at index (M-2)·N. pt2 is the
            ' midpoint of vertex v and vertex v+N/2, the opposite point of the same row. Example:
            ' N 20, M 5 and pos 10 give v 20, the midpoint of vertices 20 and 30, and a next row
            ' starting at 40.
            If Not devbase Is Nothing AndAlso devbase.MVertexCount > 1 Then
                prop = devbase.NVertexCount
                If pos = 1 And prop = 20 Then
                    v = (devbase.MVertexCount - 2) * prop
                Else
                    v = prop
                End If
                pt7 = GetBlockRefCoord(ent, devbase(v), False)
                pt2 = GetBlockRefCoord(ent, devbase(v + prop / 2), False)
                pt2(0) = (pt2(0) + pt7(0)) / 2.0#
                pt2(1) = (pt2(1) + pt7(1)) / 2.0#
                pt2(2) = (pt2(2) + pt7(2)) / 2.0#
                If pos = 1 Or pos = 10 Then pt4 = pt2

                pt2 = ThisDrawing.Utility.TranslateCoordinates(pt2, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
                pt7 = ThisDrawing.Utility.TranslateCoordinates _
                (pt7, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
                ' h and u are twice the absolute UCS Y and Z of the row's first vertex, the
                ' section's extent across the frame. KR labels with F at character 8 add 40 to
                ' both.
                h = pt7(1) * 2
                If h < 0 Then h = -h
                u = pt7(2) * 2
                If u < 0 Then u = -u
                If Left(lab, 2) = "KR" And Mid(lab, 8, 1) = "F" Then
                    h = h + 40
                    u = u + 40
                End If
                '
                If devbase.MVertexCount > 2 Then
                    ' With more than two rows, w is the distance between this row's centre and the
                    ' centre of the neighbouring row, the previous one for pos 1 and the next one
                    ' otherwise. For pos 1 and 10, pt4 becomes the latest centre.
                    If pos = 1 Then
                        v = v - prop
                    Else
                        v = v + prop
                    End If
                    pt7 = GetBlockRefCoord(ent, devbase(v), False)
                    pt3 = GetBlockRefCoord(ent, devbase(v + prop / 2), False)
                    pt3(0) = (pt3(0) + pt7(0)) / 2.0#
                    pt3(1) = (pt3(1) + pt7(1)) / 2.0#
                    pt3(2) = (pt3(2) + pt7(2)) / 2.0#
                    If pos = 1 Or pos = 10 Then pt4 = pt3
                    pt3 = ThisDrawing.Utility.TranslateCoordinates(pt3, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
                    w = GetDistance(pt2, pt3)
                End If
            End If

            pt4 = ThisDrawing.Utility.TranslateCoordinates(pt4, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
            If pos = 12 Then pt5 = ThisDrawing.Utility.TranslateCoordinates(pt5, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
            ' A pt4 lying on the UCS X axis, with Y and Z both within 0.5, sets l to its X and w
            ' to 0, so no direction code is produced. For pos 12, pt4 and pt5 are swapped instead.
            If Math.Abs(pt4(1)) < 0.5 And Math.Abs(pt4(2)) < 0.5 Then
                If pos <> 12 Then
                    l = pt4(0)
                    w = 0
                Else
                    pt7 = pt4
                    pt4 = pt5
                    pt5 = pt7
                End If
            End If

            ' nh starts at 90. When pt4 lies more than 1 unit beyond pt2 in X, nh becomes 90 plus
            ' atan2(ΔX, lateral offset) in degrees, so ΔX 100 with offset 100 gives 135. The
            ' lateral offset is Y when Z is within ±1, else Z. For pos 12 the height comes from
            ' pt5, and for a 4-row mesh from pt3 to pt4.
            If w > 0 Then
                l = pt2(0)
                nh = 90
                pt7 = pt4
                If pos = 12 Then
                    hgt = GetDistance(pt2, pt5)
                    angh = trans
                ElseIf devbase.MVertexCount = 4 Then
                    hgt = GetDistance(pt3, pt4)
                    pt7 = pt3
                    angh = GetZ(pt6, pt3, pt4, hgt)
                ElseIf (pt4(0) - pt2(0)) > 1 Then
                    If pt4(2) < 1 And pt4(2) > -1 Then
                        xoff = pt4(1)
                    Else
                        xoff = pt4(2)
                    End If
                    If xoff < 0 Then xoff = -xoff
                    nh = nh + Math.Atan2(pt4(0) - pt2(0), xoff) * 180 / 3.14159265358979
                End If
                If Not pt7 Is pt3 Then w = GetDistance(pt2, pt7)
                angw = GetZ(pt6, pt2, pt7, w)

                ' The letter gives the dominant side of pt7 in the UCS: positive Y gives L and
                ' negative Y gives R; otherwise positive Z gives U and negative Z gives D. The
                ' four digits of nh follow, as in "L0090" or "U0135".
                If Math.Abs(pt7(1)) > Math.Abs(pt7(2)) Then
                    If pt7(1) > 0 Then
                        dy = "L"
                    Else
                        dy = "R"
                    End If
                Else
                    If pt7(2) > 0 Then
                        dy = "U"
                    Else
                        dy = "D"
                    End If
                End If
                dy = dy & Format(nh, "0000")

                ' With a height, pt4 is re-expressed after UCSProfile is applied to {l, dy, 0}
                ' inside a PUSH/POP pair. Its dominant side there gives dx with the fixed digits
                ' 0090.
                If hgt > 0 Then
                    pt7 = ThisDrawing.Utility.TranslateCoordinates(pt4, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)

                    atts = New Object() {l, dy, 0}
                    UCS("PUSH", Nothing, Nothing, Nothing)
                    UCSProfile(atts)
                    pt7 = ThisDrawing.Utility.TranslateCoordinates _
                    (pt7, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
                    UCS("POP", Nothing, Nothing, Nothing)
                    If Math.Abs(pt7(1)) > Math.Abs(pt7(2)) Then
                        If pt7(1) > 0 Then
                            dx = "L0090"
                        Else
                            dx = "R0090"
                        End If
                    Else
                        If pt7(2) > 0 Then
                            dx = "U0090"
                        Else
                            dx = "D0090"
                        End If
                    End If
                End If
            End If
        End If
        GetSupportInfos = New Object() {lab, l, dy, _
            w, dx, hgt, h, u, trans, angw, angh, suppvert, box}
    End Function

    ''' <summary>
    ''' Returns, in whole degrees, the angle between segment p1→p2 and the plane perpendicular to
    ''' pz: 90 minus the angle between pz and the segment. The dot product is divided by l, the
    ''' segment length, so pz must be a unit vector. The cosine is clamped to ±1, so rounding cannot
    ''' push Acos outside its domain. Example: pz (0,0,1), p1 at the origin and l 5 give 90 for p2
    ''' (0,0,5), 0 for (5,0,0) and -90 for (0,0,-5).
    ''' </summary>
    Function GetZ(ByVal pz As Double(), ByVal p1 As Double(), ByVal p2 As Double(), ByVal l As Double) As Short
        Dim cosa As Double
        cosa = (pz(0) * (p2(0) - p1(0)) + pz(1) * (p2(1) - p1(1)) + _
                pz(2) * (p2(2) - p1(2))) / l
        If cosa > 1 Then cosa = 1.0#
        If cosa < -1 Then cosa = -1.0#
        GetZ = 90.0# - Math.Acos(cosa) * 180.0# / 3.14159265358979
    End Function

    ''' <summary>
    ''' Builds the supports described by supp, a string of five-character tokens processed left to
    ''' right, in the UCS left by GetSupportInfos. R, L, U, D and S tokens re-orient the UCS through
    ''' UCSProfile, and B moves it onto the mesh box. W and H set width and height. The tokens +,
    ''' &gt;, &lt;, ^ and v insert a support block and return to the UCS saved on entry. Width and
    ''' height default to infos(6) and infos(7), the h and u of GetSupportInfos.
    ''' </summary>
    Sub InsertSupport(ByVal name As String, ByVal ent As AcadBlockReference,
            ByVal supp As String, ByVal infos As Object)
        Dim ptu(2) As Double
        Dim pto(2) As Double
        Dim ptd(2) As Double
        Dim ptr(2) As Double
        Dim r As Integer
        Dim prop As Double()
        Dim v As Integer
        Dim i As Integer
        Dim k As Integer
        Dim cl As Integer
        Dim opt As Object
        Dim dx As String
        Dim sdx As String
        Dim bl As AcadBlockReference
        Dim blk As AcadBlock
        Dim el() As AcadEntity
        Dim width As Integer
        Dim height As Integer

        If supp Is Nothing Then Exit Sub

        UCS("PUSH", Nothing, Nothing, Nothing)

        width = infos(6)
        height = infos(7)
        prop = infos(12)

        Do
            ' Each pass takes the next five characters, a shorter final token is taken as it is,
            ' and the loop ends once supp is empty. Example: "W0300+ D!R" first sets width 300,
            ' then inserts a support.
            dx = Left(supp, 5)
            sdx = Left(dx, 1)
            supp = Mid(supp, 6)
            opt = Nothing
            Select Case sdx
                Case "R", "L", "U", "D"
                    ' Direction tokens pass {0, token, 0}, the same form GetSupportInfos uses. S
                    ' tokens pass their number, so S0200 gives 200.
                    opt = {0, dx, 0}
                Case "S"
                    opt = Val(Mid(dx, 2))
                Case "B"
                    ' B tokens use the box only when one was found, that is when box(0) > 0. A w
                    ' or h in the token makes v or r +1, otherwise -1. Which box edge runs along
                    ' UCS X is decided by which edge end shares Y and Z with the box point, and
                    ' only a positive product becomes the new width or height.
                    If prop(0) > 0 Then
                        ptr(0) = prop(3)
                        ptr(1) = prop(4)
                        ptr(2) = prop(5)
                        ptd = ThisDrawing.Utility.TranslateCoordinates _
                        (ptr, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
                        If InStr(dx, "w") > 0 Then
                            v = 1
                        Else
                            v = -1
                        End If
                        If InStr(dx, "h") > 0 Then
                            r = 1
                        Else
                            r = -1
                        End If
                        If v > 0 Or r > 0 Then
                            ptr(0) = prop(6)
                            ptr(1) = prop(7)
                            ptr(2) = prop(8)
                            ptu = ThisDrawing.Utility.TranslateCoordinates _
                            (ptr, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)

                            ptr(0) = prop(9)
                            ptr(1) = prop(10)
                            ptr(2) = prop(11)
                            pto = ThisDrawing.Utility.TranslateCoordinates _
                            (ptr, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)

                            If Math.Abs(ptu(1) - ptd(1)) < 1 And Math.Abs(ptu(2) - ptd(2)) < 1 Then
                                If Math.Abs(pto(2) - ptd(2)) < 1 Then
                                    v = v * prop(1)
                                    r = r * prop(2)
                                Else
                                    v = v * prop(2)
                                    r = r * prop(1)
                                End If
                            ElseIf Math.Abs(pto(1) - ptd(1)) < 1 And Math.Abs(pto(2) - ptd(2)) < 1 Then
                                If Math.Abs(ptu(2) - ptd(2)) < 1 Then
                                    v = v * prop(0)
                                    r = r * prop(2)
                                Else
                                    v = v * prop(2)
                                    r = r * prop(0)
                                End If
                            Else
                                If Math.Abs(pto(2) - ptd(2)) < 1 Then
                                    v = v * prop(1)
                                    r = r * prop(0)
                                Else
                                    v = v * prop(0)
                                    r = r * prop(1)
                                End If
                            End If
                            If v > 0 Then width = v
                            If r > 0 Then height = r
                            ' The letters l, r, u and d shift the point by half the width or
                            ' height toward +Y, −Y, +Z and −Z. Any shift, or a c in the token,
                            ' leads to UCS TRANSX, TRANSY and TRANSZ calls to that point. Example:
                            ' width 300 with an l gives a shift of 150 along Y.
                            If InStr(dx, "l") > 0 Then
                                ptd(1) = ptd(1) + width / 2.0#
                                dx = dx & "c"
                            End If

                            If InStr(dx, "r") > 0 Then
                                ptd(1) = ptd(1) - width / 2.0#
                                dx = dx & "c"
                            End If
                            If InStr(dx, "u") > 0 Then
                                ptd(2) = ptd(2) + height / 2.0#
                                dx = dx & "c"
                            End If
                            If InStr(dx, "d") > 0 Then
                                ptd(2) = ptd(2) - height / 2.0#
                                dx = dx & "c"
                            End If
                            If InStr(dx, "c") > 0 Then
                                UCS("TRANSX", ptd(0), Nothing, Nothing)
                                UCS("TRANSY", ptd(1), Nothing, Nothing)
                                UCS("TRANSZ", ptd(2), Nothing, Nothing)
                            End If
                        End If
                    End If

                Case "W"
                    ' W and H read the four digits after the letter, so W0250 gives 250. Setting v
                    ' or r to 10000 marks the value as explicit, so it is passed on even when it
                    ' is 0.
                    width = Val(Mid(dx, 2, 4))
                    v = 10000
                Case "H"
                    height = Val(Mid(dx, 2, 4))
                    r = 10000
                Case "+", ">", "<", "^", "v"
                    ' pto is the UCS origin in world, and the model-space count taken before
                    ' inserting lets every entity created afterwards be collected. suppsnap and
                    ' support are inserted at the UCS origin, and the token "+ D!R" places the
                    ' support 50 lower in UCS Z. ExplodeStretch receives the token with ,w= and
                    ' ,h= appended, for example "+ D!R,w=300,h=100".
                    pto = ThisDrawing.Utility.TranslateCoordinates _
                    (PT000, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                    cl = ThisDrawing.ModelSpace.Count
                    ptd = PT000.Clone()
                    Insert("suppsnap", ptd, 1.0#, 0)

                    If dx = "+ D!R" Then
                        ptd(2) = ptd(2) - 50.0#
                    End If
                    bl = Insert("support", ptd, 1.0#, 0)

                    If Not bl Is Nothing Then
                        If (width > 0 Or v = 10000) Then dx = dx & ",w=" & Format(width, "0")
                        If (height > 0 Or r = 10000) Then dx = dx & ",h=" & Format(height, "0")
                        Call ExplodeStretch(bl, True, True, dx)
                    End If
                    ' cl is the index of the last new entity counted from the end, so two new
                    ' entities give 1 and are read back as the last two model-space items. They
                    ' are copied into an anonymous *S block based at pto with invisible constant
                    ' RUN and DEV attributes, and the originals are deleted. The block is then
                    ' inserted at pto under a world UCS, carrying the device handle that DelSupp
                    ' compares.
                    cl = ThisDrawing.ModelSpace.Count - cl - 1

                    If cl >= 0 Then

                        ReDim el(cl)
                        For k = 0 To cl
                            el(k) = ThisDrawing.ModelSpace.Item(ThisDrawing.ModelSpace.Count - k - 1)
                        Next
                        blk = ThisDrawing.Blocks.Add(pto, "*S")
                        ThisDrawing.CopyObjects(el, blk)
                        i = AcAttributeMode.acAttributeModeInvisible Or AcAttributeMode.acAttributeModeConstant
                        blk.AddAttribute(100.0#, i, "RUN", blk.Origin, "RUN", name)
                        blk.AddAttribute(100.0#, i, "DEV", blk.Origin, "DEV", ent.Handle)
                        For k = 0 To cl
                            el(k).Delete()
                        Next

                        UCS("WCS", PT000, PT100, PT010)
                        bl = Insert("BLOCK_" & blk.Name, pto, 1.0#, 0)
                        bl.Update()
                    End If
                    ' POP+PUSH returns to the UCS saved on entry and saves it again, so the next
                    ' token starts from the device frame. Width, height and the explicit-value
                    ' flags are reset for the next support.
                    UCS("POP+PUSH", Nothing, Nothing, Nothing)
                    width = infos(6)
                    height = infos(7)
                    v = 0
                    r = 0
            End Select
            ' opt is set only by R, L, U, D and S tokens, so only those reach UCSProfile.
            If Not opt Is Nothing Then UCSProfile(opt)
        Loop Until supp = ""
        ' Matches the PUSH made on entry.
        UCS("POP", Nothing, Nothing, Nothing)
    End Sub
End Module
