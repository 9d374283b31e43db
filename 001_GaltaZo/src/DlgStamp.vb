' Edits the attribute values of title-block references on the drawing's paper-space layouts, and
' sets the scale of a viewport on layer BKG_VIEW. Init builds the tag table vtag and the scale
' table vzoom, then lists in spin each layout holding a matching attribute. It drives SpinLayout
' so that its ValueChanged handler picks the layout and viewport and calls UpdateFields(0) to fill
' the dialog. OK calls UpdateFields(1), which writes the values back and then sets the viewport
' scale through UpdateZoom. Revision fields travel through the shared DlgVar array, and its slot
' 70 is read back after DlgRev closes.
Imports Autodesk.AutoCAD.Interop.Common

Partial Friend Class DlgStamp

    ''' <summary>
    ''' Marks a DlgVar slot whose tag was not found on any scanned layout; such slots are never
    ''' written to attributes.
    ''' </summary>
    Const UNV As String = "#Unavailable#"

    ''' <summary>
    ''' Layout currently shown by the spinner; UpdateFields and UpdateZoom compare sheets against it
    ''' to tell the selected layout apart.
    ''' </summary>
    Private lay As AcadLayout
    ''' <summary>
    ''' First viewport on layer BKG_VIEW in lay's block, or Nothing when there is none, which keeps
    ''' the scale combo disabled.
    ''' </summary>
    Private pvp As AcadPViewport
    ''' <summary>
    ''' Custom scale read from pvp when no listed standard scale matches it; 0 means no such value
    ''' is pending.
    ''' </summary>
    Private pvpzoom As Double
    ''' <summary>
    ''' Maps spinner positions 0..100 to indexes in ThisDrawing.Layouts, so at most 101 stamp
    ''' layouts are handled.
    ''' </summary>
    Private spin(100) As Short
    Private vtag, vzoom As Object

    'Dialog box loading

    Private Sub DlgStamp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' DlgRet stays 3 if the form closes through neither OK (1) nor Cancel (2).
        DlgRet = 3
        Translate(Me)
        Init()
        ShowLayout()
    End Sub

    Private Sub Init()

        Dim i, j, k, t, t2 As Object
        Dim s As String

        ' Slots 0..69 hold ten revision rows of seven fields each (IN, DA, MO, DE, VE, AP, AR);
        ' slot 70 receives the index chosen in DlgRev.
        DlgVar = New String(70) {}
        DlgVar(70) = ""

        ' Triples of (control or DlgVar slot, flags, attribute tag). Flag 1 shares the value
        ' across layouts, flag 2 stores it in DlgVar instead of a control, and flag 4 keeps
        ' CbScale enabled when its tag is absent. Flag 1024 is set at run time while a tag has
        ' been seen. The array has 267 items, so tag positions are 266, 263 … 2, and vtag(8) is
        ' "ECHELLE".
        vtag = New Object() {EdtNum, 0, "NUPAGE", _
                             EdtNb, 1, "NBPAGE", _
                             CbScale, 4, "ECHELLE", _
                             EdtF1, 1, "LIBFOLO1", _
                             EdtF2, 1, "LIBFOLO2", _
                             EdtF3, 1, "LIBFOLO3", _
                             EdtF4, 1, "LIBFOLO4", _
                             EdtF5, 1, "LIBFOLO5", _
                             EdtP1, 1, "LIBPROJ1", _
                             EdtP2, 1, "LIBPROJ2", _
                             EdtP3, 1, "LIBPROJ3", _
                             EdtP4, 1, "LIBPROJ4", _
                             EdtP5, 1, "LIBPROJ5", _
                             EdtDept, 1, "UNITE", _
                             EdtCode, 1, "CODEDIFFUS", _
                             EdtProject, 1, "PROJET", _
                             EdtDoc, 1, "DOCUMENT", _
                             EdtVar, 1, "VARIANTE", _
                             EdtInd, 1, "INDICE", _
                             0, 3, "IN0", 1, 3, "DA0", 2, 3, "MO0", 3, 3, "DE0", 4, 3, "VE0", 5, 3, "AP0", 6, 3, "AR0", _
                             7, 3, "IN1", 8, 3, "DA1", 9, 3, "MO1", 10, 3, "DE1", 11, 3, "VE1", 12, 3, "AP1", 13, 3, "AR1", _
                             14, 3, "IN2", 15, 3, "DA2", 16, 3, "MO2", 17, 3, "DE2", 18, 3, "VE2", 19, 3, "AP2", 20, 3, "AR2", _
                             21, 3, "IN3", 22, 3, "DA3", 23, 3, "MO3", 24, 3, "DE3", 25, 3, "VE3", 26, 3, "AP3", 27, 3, "AR3", _
                             28, 3, "IN4", 29, 3, "DA4", 30, 3, "MO4", 31, 3, "DE4", 32, 3, "VE4", 33, 3, "AP4", 34, 3, "AR4", _
                             35, 3, "IN5", 36, 3, "DA5", 37, 3, "MO5", 38, 3, "DE5", 39, 3, "VE5", 40, 3, "AP5", 41, 3, "AR5", _
                             42, 3, "IN6", 43, 3, "DA6", 44, 3, "MO6", 45, 3, "DE6", 46, 3, "VE6", 47, 3, "AP6", 48, 3, "AR6", _
                             49, 3, "IN7", 50, 3, "DA7", 51, 3, "MO7", 52, 3, "DE7", 53, 3, "VE7", 54, 3, "AP7", 55, 3, "AR7", _
                             56, 3, "IN8", 57, 3, "DA8", 58, 3, "MO8", 59, 3, "DE8", 60, 3, "VE8", 61, 3, "AP8", 62, 3, "AR8", _
                             63, 3, "IN9", 64, 3, "DA9", 65, 3, "MO9", 66, 3, "DE9", 67, 3, "VE9", 68, 3, "AP9", 69, 3, "AR9"}

        ' Pairs of (scale value, label). Item 0 is the blank entry. Values of 100 and above are
        ' denominators that UpdateZoom turns into custom scales.
        vzoom = New Object() {-1, "", _
                              AcViewportScale.acVp1_1, "1:1", AcViewportScale.acVp1_2, "1:2", AcViewportScale.acVp1_4, "1:4", _
                              AcViewportScale.acVp1_8, "1:8", AcViewportScale.acVp1_10, "1:10", AcViewportScale.acVp1_16, "1:16", _
                              AcViewportScale.acVp1_20, "1:20", AcViewportScale.acVp1_30, "1:30", AcViewportScale.acVp1_40, "1:40", _
                              AcViewportScale.acVp1_50, "1:50", AcViewportScale.acVp1_100, "1:100", _
                              125, "1:125", 150, "1:150", 200, "1:200", 250, "1:250", 500, "1:500", _
                              AcViewportScale.acVp2_1, "2:1", AcViewportScale.acVp4_1, "4:1", AcViewportScale.acVp8_1, "8:1", _
                              AcViewportScale.acVp10_1, "10:1", AcViewportScale.acVp100_1, "100:1", _
                              AcViewportScale.acVp1_128in_1ft, "1/128i=1'", AcViewportScale.acVp1_64in_1ft, "1/64i=1'", _
                              AcViewportScale.acVp1_32in_1ft, "1/32i=1'", AcViewportScale.acVp1_16in_1ft, "1/16i=1'", _
                              AcViewportScale.acVp3_32in_1ft, "3/32i=1'", AcViewportScale.acVp1_8in_1ft, "1/8i=1'", _
                              AcViewportScale.acVp3_16in_1ft, "3/16i=1'", AcViewportScale.acVp1_4in_1ft, "1/4i=1'", _
                              AcViewportScale.acVp3_8in_1ft, "3/8i=1'", AcViewportScale.acVp1_2in_1ft, "1/2i=1'", _
                              AcViewportScale.acVp3_4in_1ft, "3/4i=1'", AcViewportScale.acVp1in_1ft, "1i=1'", _
                              AcViewportScale.acVp3in_1ft, "3i=1'", AcViewportScale.acVp6in_1ft, "6i=1'", _
                              AcViewportScale.acVp1ft_1ft, "1i=1'"}

        ' Reads labels at odd indexes 1..31, so only the blank entry and the scales through 1:250
        ' reach the combo.
        For i = 1 To 31 Step 2
            If vzoom(i) <> "" Then
                s = vzoom(i)
                j = InStr(1, s, "i", CompareMethod.Binary)
                If j > 0 Then
                    ' Turns the inch marker "i" into a double quote in the displayed label.
                    s = Microsoft.VisualBasic.Left(s, j - 1) & Chr(Asc("""")) & Mid(s, j + 1)
                End If
            Else
                s = GetMsg(1616)
            End If
            CbScale.Items.Add(s)
            ' Compacts the values so that vzoom(item index) gives the scale of that combo item.
            ' For example, at i = 3 the "1:1" label becomes item 1 and vzoom(1) takes vzoom(2).
            ' The write index is always below the next read, so no unread value is lost.
            vzoom(CbScale.Items.Count - 1) = vzoom(i - 1)
        Next i

        'Recherche des présentations
        SpinLayout.Minimum = 0
        j = -1
        k = 0
        For i = 0 To ThisDrawing.Layouts.Count - 1
            lay = ThisDrawing.Layouts.Item(i)
            If Not lay.ModelType Then
                'Recherche de la présence du cartouche
                Dim ent As AcadEntity
                Dim p As Object
                Dim flag As Boolean
                flag = False
                ' A layout qualifies as soon as any block reference in it has an attribute whose
                ' tag appears in vtag. The two flag tests break out of the nested loops.
                For Each ent In lay.Block
                    If ent.ObjectName = "AcDbBlockReference" Then
                        p = CObj(ent).GetAttributes
                        For t = UBound(p) To 0 Step -1
                            For t2 = UBound(vtag) To 2 Step -3
                                If vtag(t2) = p(t).TagString Then
                                    flag = True
                                    Exit For
                                End If
                            Next t2
                            If flag Then Exit For
                        Next t
                    End If
                    If flag Then Exit For
                Next ent
                If flag Then
                    j = j + 1
                    spin(j) = i
                    If lay Is ThisDrawing.ActiveLayout Then
                        k = j
                    End If
                    ' spin holds 101 slots, so scanning stops once the last one is filled.
                    If j = 100 Then
                        Exit For
                    End If
                End If
            End If
        Next i
        ' With no stamp layout, the spinner sits at -1, the model-space branch of ValueChanged is
        ' used, and OK is disabled.
        If j = -1 Then
            SpinLayout.Minimum = -1
            k = -1
            BtnOK.Enabled = False
        End If
        SpinLayout.Maximum = j
        ' The info colour flags that several layouts, or none, can be stepped through.
        If j <> 0 Then
            TxtLayout.BackColor = System.Drawing.SystemColors.Info
        End If
        ' Setting Value to its current value raises no event, so the handler is called directly to
        ' fill the fields.
        If SpinLayout.Value = k Then 'Forçage d'appel pour init champs
            SpinLayout_ValueChanged(SpinLayout, New System.EventArgs())
        Else
            SpinLayout.Value = k
        End If

        SpinLayout.Value = k

    End Sub

    Private Sub CbScale_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbScale.SelectedIndexChanged
        ' Guards against re-entry, because setting CbScale.Text below changes the selection and
        ' raises this event again.
        Static Busy As Boolean = False

        If Busy Then Return
        Busy = True
        pvpzoom = 0
        ' The blank item means "use the viewport's current scale": a matching listed standard
        ' scale is shown, otherwise its custom scale is shown as a ratio.
        If CbScale.SelectedIndex = 0 AndAlso Not pvp Is Nothing Then
            Dim j As Double
            Dim s As Short
            Dim txt As String
            For s = CbScale.Items.Count - 1 To 1 Step -1
                If pvp.StandardScale = vzoom(s) Then
                    CbScale.Text = CbScale.Items.Item(s)
                    Exit For
                End If
            Next s
            ' The loop ends with s = 0 when no item matched. For example, CustomScale 0.3 gives j
            ' = 3.333… and the text "1:3.333".
            If s < 1 Then
                pvpzoom = pvp.CustomScale
                j = pvpzoom
                If j <> 0 Then
                    j = 1 / j
                    txt = "1:" & Format(j, "0.###")
                    s = Len(txt)
                    ' Drops a trailing decimal separator, whichever of the two the culture uses.
                    If Mid(txt, s, 1) = "." Or Mid(txt, s, 1) = "," Then
                        txt = Microsoft.VisualBasic.Left(txt, s - 1)
                    End If
                    ' Deferred, so the text is applied after the current selection handling
                    ' returns.
                    Me.BeginInvoke(New delegateText(AddressOf ScaleText), txt)
                End If
            End If
        End If
        Busy = False

    End Sub

    Delegate Sub delegateText(ByVal text As String)
    Private Sub ScaleText(ByVal txt As String)

        CbScale.Text = txt
        CbScale.SelectionStart = 0
        CbScale.SelectionLength = txt.Length

    End Sub

    Private Sub BtnRev_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnRev.Click

        Dim Dlg As New DlgRev
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(Dlg)

        ' Finds the revision row whose IN field equals the chosen index and shows its MO field. If
        ' no row matches, EdtModif keeps its text.
        If DlgRet = Windows.Forms.DialogResult.OK Then
            EdtInd.Text = DlgVar(70)
            Dim i As Short
            i = 0
            Do
                If DlgVar(i) = EdtInd.Text Then
                    If DlgVar(i + 2) <> UNV Then
                        EdtModif.Text = DlgVar(i + 2)
                    Else
                        ' Row 0 with no modification text gets the default "initial modification"
                        ' message.
                        If i = 0 Then
                            EdtModif.Text = GetMsg(1651) 'Modification initiale"
                        End If
                    End If
                End If
                i = i + 7
            Loop While i <= 69
        End If

    End Sub


    Private Sub SpinLayout_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpinLayout.ValueChanged

        Dim obj As AcadEntity
        Dim i As Short
        ' Value -1 only occurs when Init found no stamp layout.
        i = SpinLayout.Value
        If i >= 0 Then
            i = spin(SpinLayout.Value)
            lay = ThisDrawing.Layouts.Item(i)
            TxtLayout.Text = lay.Name
            ' During Init the form is not yet visible, so activation waits for the ShowLayout call
            ' in Load.
            If Visible Then
                ShowLayout()
            End If
        Else
            lay = ThisDrawing.ActiveLayout
            TxtLayout.Text = GetMsg(1630) '"Espace objet"
        End If
        pvpzoom = 0
        pvp = Nothing
        'Search view port in block
        For Each obj In lay.Block
            ' Only the first viewport on BKG_VIEW is kept; UpdateZoom applies the same rule.
            If obj.ObjectName = "AcDbViewport" And obj.Layer = "BKG_VIEW" Then
                pvp = obj
                Exit For
            End If
        Next obj
        UpdateFields(0) 'Mise à jour des champs
    End Sub

    Public Sub ShowLayout()

        ' At -1 the active layout is already lay, so nothing is switched.
        If SpinLayout.Value >= 0 Then
            ThisDrawing.ActiveLayout = lay
        End If

    End Sub

    ''' <summary>
    ''' bsave 0 loads attribute values into the dialog, 1 writes them to every listed layout, 2
    ''' writes them only to the active layout, and a negative value re-runs Init before loading.
    ''' </summary>
    Public Sub UpdateFields(ByVal bsave As Short)

        Dim ent As AcadEntity
        Dim attr As AcadAttributeReference
        Dim atts As Object
        Dim i, j, k, itag, flags As Short
        Dim sheet As AcadLayout
        Dim c As System.Windows.Forms.Control
        Dim bShared, bCtrl, bSelected As Boolean

        'Init 
        If bsave < 0 Then
            ' Init already reloads the fields through the spinner event; the pass below then runs
            ' as a plain load.
            Init()
            bsave = 0 'Ini->0
        End If

        ' i is the last spinner position; at -1 the layout loop does not run.
        i = SpinLayout.Maximum
        For j = 0 To i
            If bsave <> 2 Then
                sheet = ThisDrawing.Layouts.Item(spin(j))
            Else
                sheet = ThisDrawing.ActiveLayout
            End If
            bSelected = sheet Is lay 'Layout actif
            For Each ent In sheet.Block
                If ent.ObjectName = "AcDbBlockReference" Then
                    atts = CObj(ent).GetAttributes
                    'Scan items in tag array
                    For k = UBound(atts) To 0 Step -1
                        attr = atts(k)
                        ' Search Field
                        For itag = UBound(vtag) To 2 Step -3
                            If vtag(itag) = attr.TagString Then
                                'Find Field
                                flags = vtag(itag - 1)
                                bShared = (flags And 1) <> 0 'custom
                                bCtrl = (flags And 2) = 0 'between  block and dlg
                                If bCtrl Then
                                    c = vtag(itag - 2) 'access dlg field
                                Else
                                    ' DlgVar-backed fields take their enabled test from the OK
                                    ' button.
                                    c = BtnOK 'btn ok
                                End If

                                If bsave > 0 Then  'Save
                                    ' Per-layout fields are written only on the selected layout.
                                    ' An empty value leaves the attribute unchanged, so a field
                                    ' cannot be cleared from here.
                                    If (bShared Or bSelected) And c.Enabled Then
                                        Dim txt As String
                                        txt = ""
                                        If bCtrl Then
                                            txt = c.Text 'get text between dlg
                                        ElseIf DlgVar(vtag(itag - 2)) <> UNV Then
                                            txt = DlgVar(vtag(itag - 2)) 'get text between globals #Unavailable#
                                        End If
                                        If txt <> "" Then
                                            attr.TextString = txt 'Set text to attr
                                        End If
                                    End If
                                Else
                                    If bShared Or bSelected Then 'Init
                                        ' A shared value is taken from the first layout where its
                                        ' tag appears, but the selected layout always overrides
                                        ' it, since its copy is read regardless of flag 1024.
                                        If ((flags And 1024) = 0) Or bSelected Then 'Dlg mode
                                            If bCtrl Then
                                                c.Text = attr.TextString 'get from block
                                            Else
                                                DlgVar(vtag(itag - 2)) = attr.TextString 'set from block
                                            End If
                                        End If
                                        ' Records that the tag was seen, for the cleanup pass
                                        ' below.
                                        vtag(itag - 1) = (flags Or 1024)

                                        If bCtrl Then
                                            c.Enabled = True
                                            If Not (c Is EdtInd) And Not (c Is EdtModif) Then
                                                ' With several layouts, per-layout fields get the
                                                ' info colour to show they apply only to the shown
                                                ' layout.
                                                If bShared Or i = 0 Then
                                                    c.BackColor = System.Drawing.SystemColors.Window 'default
                                                Else
                                                    c.BackColor = System.Drawing.SystemColors.Info
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next itag
                    Next k
                End If
            Next ent
            If bsave = 2 Then
                Exit For 'Save Un seul layout
            End If
        Next j

        ' Tags never seen are disabled and blanked, or marked UNV for DlgVar slots. Seen tags have
        ' flag 1024 cleared so the next pass starts fresh.
        If bsave = 0 Then 'Clear custom flags for init and checkbox fields
            For itag = UBound(vtag) To 2 Step -3
                flags = vtag(itag - 1)
                bCtrl = (flags And 2) = 0 'between dlg and globals
                If (flags And 1024) = 0 Then
                    If bCtrl Then
                        c = vtag(itag - 2)
                        ' And binds tighter than Or here. CbScale, the only entry with flag 4,
                        ' stays enabled when its tag is absent, but only if a viewport exists.
                        If (flags And 4) = 0 Or c Is CbScale And pvp Is Nothing Then
                            c.Text = ""
                            c.Enabled = False
                            If Not Object.ReferenceEquals(c, EdtInd) And Not _
                            Object.ReferenceEquals(c, EdtModif) Then c.BackColor = BackColor
                        Else
                            c.BackColor = BackColor
                            If Object.ReferenceEquals(c, CbScale) And Not pvp Is Nothing Then
                                ' Selecting the blank item makes the combo show the viewport's own
                                ' scale.
                                CbScale.SelectedIndex = 0
                            End If
                        End If
                    Else
                        DlgVar(vtag(itag - 2)) = UNV
                    End If
                Else
                    vtag(itag - 1) = flags And (Not 1024)
                End If
            Next itag

            ' Same row lookup as in BtnRev_Click, so EdtModif matches the loaded index.
            If EdtInd.Text <> "" Then  'Recherche modification associée à l'indice
                i = 0
                Do
                    If DlgVar(i) = EdtInd.Text Then
                        If DlgVar(i + 2) <> UNV Then
                            EdtModif.Text = DlgVar(i + 2)
                        Else
                            If i = 0 Then
                                EdtModif.Text = GetMsg(1651) 'Modification initiale"
                            End If
                        End If
                    End If
                    i = i + 7
                Loop While i <= 69
            End If

        Else
            If bsave = 2 Then
                sheet = ThisDrawing.ActiveLayout
            Else
                sheet = lay
            End If
            ' The scale is applied only when saving, never on load.
            UpdateZoom(sheet)
        End If

    End Sub

    Private Sub UpdateZoom(ByRef l As AcadLayout)

        If Not l.ModelType Then
            Dim v As Short
            Dim s, s2 As Double
            Dim f As Boolean
            Dim e As AcadEntity
            Dim att, z As Object
            Dim vp2 As AcadPViewport

            ' The combo reflects only the selected layout, so the other layouts take their scale
            ' from their own ECHELLE attribute.
            f = (l Is lay) 'Layout actif

            vp2 = Nothing
            'Search view port area
            For Each e In l.Block
                ' The first viewport on BKG_VIEW is taken, and the scale attribute is read from the
                ' block references before or after it.
                If e.ObjectName = "AcDbViewport" And e.Layer = "BKG_VIEW" Then
                    If vp2 Is Nothing Then vp2 = e
                ElseIf e.ObjectName = "AcDbBlockReference" Then
                    att = CObj(e).GetAttributes
                    For v = UBound(att) To 0 Step -1

                        ' z keeps the value from the last block reference scanned that has the
                        ' scale tag.
                        If att(v).TagString = vtag(8) Then 'Scale tag
                            z = att(v).TextString 'Get scale text
                            Exit For
                        End If
                    Next v
                End If
            Next e
            If Not vp2 Is Nothing Then
                ' Empty attribute text defaults to "1:1".
                If CbScale.Text = "" Or Not f Then
                    If z = "" Then
                        z = "1:1"
                    End If
                    CbScale.Text = z
                End If
                s = 0

                v = CbScale.SelectedIndex
                If v > 0 Then  'Ajout a list
                    v = vzoom(v)
                    ' Values under 100 are AcViewportScale members. Larger ones are denominators,
                    ' so 125 gives a custom scale of 0.008.
                    If v < 100 Then
                        vp2.StandardScale = v 'Set scale
                    Else
                        s = 1 / v 'Set custom scale
                    End If
                ElseIf f And pvpzoom > 0 Then
                    s = pvpzoom
                Else
                    Dim z2 As String
                    z2 = CbScale.Text ', en .
                    ' Typed text is parsed as a ratio after turning commas into dots. Val stops at
                    ' ":", so "1:2,5" gives 1 / 2.5 = 0.4. Text with no numeric start yields 0 and
                    ' leaves the viewport unchanged.
                    v = InStr(1, z2, ",", CompareMethod.Binary)
                    While v > 0
                        z2 = Microsoft.VisualBasic.Left(z2, v - 1) & "." & Mid(z2, v + 1)
                        v = InStr(v, z2, ",", CompareMethod.Binary)
                    End While
                    s = Val(z2)
                    v = InStr(1, z2, ":", CompareMethod.Binary)
                    If v > 0 Then
                        s2 = Val(Mid(z2, v + 1))
                        If s2 > 0 Then
                            s = s / s2
                        End If
                    End If
                End If
                If s > 0 Then
                    vp2.StandardScale = AcViewportScale.acVpCustomScale
                    vp2.CustomScale = s
                End If

            End If
        End If

    End Sub

    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click

        UpdateFields(1)
        ' Regenerates every viewport so the new attribute texts and scale appear.
        ThisDrawing.Regen(AcRegenType.acAllViewports)
        DlgRet = 1
        Close()

    End Sub

    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click

        ' Nothing is written to the drawing on cancel.
        DlgRet = 2
        Close()

    End Sub

End Class
