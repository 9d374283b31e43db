' Lets the user choose a paper layout or a new one, a size from A0 to A4, an orientation and a
' border drawing from CanCADdir's Blocks\Models folder, then sets that layout up as a plotting
' sheet. Picking a layout infers size and orientation from its media and plot rotation, and those
' choices drive ListModel, which fills the model list from file names. bListModel stops the
' chained change events from rebuilding the list until the choices have settled. On OK,
' SetBackground does the layout work, and DlgRet reports 1 for success, 2 for cancel and 3
' otherwise.
Imports Autodesk.AutoCAD.Interop.Common

Friend Class DlgSetup

	''' <summary>
	''' False while CbLayout code sets the radio buttons, so the orientation and size handlers skip
	''' ListModel until then.
	''' </summary>
	Dim bListModel As Boolean

	Private Sub DlgSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim i As Short
		Dim s As String
		Dim l As AcadLayout

		DlgRet = 3
        Translate(Me)

		'Size Series List
		'--------------------------------
		For i = 4 To 0 Step -1
			' Items run A4, A3, A2, A1, A0, so index 0 is A4 and index 4 is A0.
			s = "A" & Format(i, "0")
			CbSize.Items.Add(s)
		Next

		'Layout List
		'--------------------------------
		i = 1
        ' Index 0 is the entry that makes SetBackground create a layout; paper layouts follow from
        ' index 1, and Model is left out.
        CbLayout.Items.Add(GetMsg(1522))
        For Each l In ThisDrawing.Layouts
			If l.ModelType = False Then
				CbLayout.Items.Add(l.Name)
				If l Is ThisDrawing.ActiveLayout Then i = CbLayout.Items.Count - 1
			End If
		Next l
		' Defaults to the first paper layout unless the active layout is a paper one; this fires
		' CbLayout_SelectedIndexChanged, which sets size, orientation and models.
		CbLayout.SelectedIndex = i

	End Sub

	Private Sub CbLayout_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbLayout.SelectedIndexChanged

		Dim i As Short
		Dim sel As Short
		Dim found As Boolean
		Dim s As String
		Dim l As AcadLayout
		Dim PH As Double
		Dim PW As Double
		Dim rotate As Boolean

		bListModel = False
		found = False
		i = CbLayout.SelectedIndex

		If i > 0 Then
			s = CbLayout.Items(i)
			l = ThisDrawing.Layouts.Item(s)
			s = l.CanonicalMediaName

			' The loop ends at -1 when the media name holds none of A0 to A4.
			For i = CbSize.Items.Count - 1 To 0 Step -1
				' Binary comparison, so only upper-case names match; a media name containing "A3"
				' stops the search at index 1.
				If InStr(s, CStr(CbSize.Items(i)), CompareMethod.Binary) > 0 Then Exit For
			Next

			If i >= 0 Then
				found = True
				sel = i
				l.GetPaperSize(PW, PH)
				' Paper wider than tall is horizontal, and a 90 or 270 degree plot rotation swaps
				' that, e.g. 210 x 297 at 90 degrees reads as horizontal.
				rotate = PW > PH

				If (l.PlotRotation = AcPlotRotation.ac90degrees _
					Or l.PlotRotation = AcPlotRotation.ac270degrees) Then rotate = Not rotate

				If rotate Then
					OptOrientH.Checked = True
				Else
					OptOrientV.Checked = True
				End If

			End If

		End If

		If Not found Then

			sel = 0
			OptOrientV.Checked = True

		End If

		bListModel = True
		' Assigning the index it already has raises no event, so the handler is called directly to
		' rebuild the model list.
		If CbSize.SelectedIndex = sel Then
			CbSize_SelectedIndexChanged(CbSize, System.EventArgs.Empty)
		Else
			CbSize.SelectedIndex = sel
		End If

	End Sub

	Private Sub CbSize_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbSize.SelectedIndexChanged

		Dim Rotate As Boolean

		If Not bListModel Then Exit Sub

		'List Model
		'--------------------------------
		ListModel()
		' Enabled is False only when ListModel matched no file.
		If CbModel.Enabled Then Exit Sub

		'If no model / format, try the other orientation
		'------------------------------------------------
		Rotate = OptOrientH.Checked
		' Checking the other button fires both CheckedChanged handlers with bListModel True, so
		' ListModel reruns for the flipped orientation before the next test.
		If Rotate Then
			OptOrientV.Checked = True
		Else
			OptOrientH.Checked = True
		End If

		'List Model Again
		'--------------------------------
		If CbModel.Enabled Then Exit Sub

		'If not still, back to orientation
		'------------------------------------------------
		bListModel = False
		' bListModel is False here, so the first orientation comes back without a relist and the
		' disabled list stays.
		If Rotate Then
			OptOrientH.Checked = True
		Else
			OptOrientV.Checked = True
		End If
		bListModel = True

	End Sub

	Private Sub OptOrientH_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptOrientH.CheckedChanged

		UpdateImg(Img, 0, 1)
		If bListModel Then ListModel()

	End Sub

	Private Sub OptOrientV_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptOrientV.CheckedChanged

		UpdateImg(Img, 0, 2)
		If bListModel Then ListModel()

	End Sub

	Private Sub ListModel()

		Dim i As Short
		Dim mod_spec As String
		Dim fName As String

		'CbSize
		'--------------------------------
		i = CbSize.SelectedIndex
		' With no size selected mod_spec stays Nothing and the pattern becomes just "h*.dwg" or
		' "v*.dwg".
		If i >= 0 Then mod_spec = CbSize.Items(i)

		'Orient
		'--------------------------------
		If OptOrientH.Checked Then mod_spec = mod_spec & "h*.dwg"
		If OptOrientV.Checked Then mod_spec = mod_spec & "v*.dwg"

		'List
		'--------------------------------
		CbModel.Items.Clear()
        fName = Dir(CanCADdir + "Blocks\Models\" + mod_spec, FileAttribute.Normal)
		While fName <> ""
			' Drops the 3-character size/orientation prefix and ".dwg": "A3hFrame.dwg" (12 chars)
			' gives Mid from 4 for 5, "Frame". The full file name is kept as item data for BtnOK.
			mod_spec = Mid(fName, 4, Len(fName) - 7)
			CbModel.Items.Add(mod_spec)
			SetItemData(CbModel, fName)
			fName = Dir()
		End While
		i = CbModel.Items.Count
		' With no match a message goes in as index 0, and the list and OK are disabled;
		' CbSize_SelectedIndexChanged relies on that.
		If i <= 0 Then
            CbModel.Items.Add(GetMsg(1532))
		End If
		CbModel.SelectedIndex = 0
		CbModel.Enabled = (i > 0)
		BtnOK.Enabled = (i > 0)

	End Sub

    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click

        Dim i As Short
        Dim txtlay As String
        Dim model As String

        i = CbLayout.SelectedIndex
        If i < 0 Then Exit Sub
        ' An empty name tells SetBackground to create a new layout.
        If i > 0 Then
            txtlay = CbLayout.Items(i)
        Else
            txtlay = ""
        End If

        i = CbModel.SelectedIndex
        If i < 0 Or CbModel.Enabled = False Then Exit Sub
        model = GetItemData(CbModel, i)

        ' The dialog closes either way; DlgRet tells the caller whether setup worked.
        If SetBackground(model, txtlay) Then
            DlgRet = 1
        Else
            DlgRet = 3
        End If

        Me.Close()

    End Sub

	''' <summary>
	''' Returns True only once the viewport exists; each early exit jumps to Done. txtlay is ByRef,
	''' so a created layout's name goes back to the caller.
	''' </summary>
	Private Function SetBackground(ByRef model As String, ByRef txtlay As String) As Boolean
		Dim msg As String
		Dim tst As String
		Dim p As String
		Dim j As Short
		Dim i As Short
		Dim l As AcadLayout
		Dim mList As Object
		Dim ct As Short
		Dim rotate As Boolean
		Dim PH As Double
		Dim PW As Double
		Dim ent As AcadEntity
		Dim b As AcadBlockReference
		Dim v As AcadPViewport
		Dim delete As Boolean
		Dim dlgSt As DlgStamp
		Dim r As Double
		Dim pt0 As Object
		Dim pt1 As Object


		SetBackground = False

		'Validate Model
		If model = "" Then GoTo Done
		If Dir(CanCADdir & "Blocks\Models\" & model, FileAttribute.Normal) = "" Then GoTo Done

        'Create or Select Current Layout
        If txtlay = "" Then

            'Create the Layout
            '--------------------------------
            msg = GetMsg(1521)

            'Remove Forbidden Char
            '--------------------------------
            p = "<>/\:?*|,`"""
            ' Removes every occurrence of each listed character; the search resumes at i because
            ' the text shifted left.
            For j = Len(p) To 1 Step -1
                i = InStr(1, msg, Mid(p, j, 1), vbBinaryCompare)
                While i > 0
                    msg = Strings.Left(msg, i - 1) & Mid(msg, i + 1)
                    i = InStr(i, msg, Mid(p, j, 1), vbBinaryCompare)
                End While
            Next j

            'Create New Layout
            '--------------------------------
            For j = 1 To 100
                ' Tries msg1, msg2 and so on, keeping the first name Layouts.Item fails on; its
                ' error is swallowed, so l stays Nothing for a free name.
                txtlay = msg & Format(j, "0")
                On Error Resume Next
                l = ThisDrawing.Layouts.Item(txtlay)
                On Error GoTo 0
                If l Is Nothing Then Exit For
                l = Nothing
            Next j

            If l Is Nothing Then
                On Error Resume Next
                l = ThisDrawing.Layouts.Add(txtlay)
                On Error GoTo 0
            Else
                l = Nothing
            End If

        Else

            On Error Resume Next
            l = ThisDrawing.Layouts.Item(txtlay)
            On Error GoTo 0

        End If

        If l Is Nothing Then GoTo Done

        'Validate Paper Size / Valid Paper Size Name
        tst = UCase(Mid(model, 1, 2))
        ' The file name's first two characters give the size; if the media lacks it, the first
        ' media name of the refreshed device containing it is used, else nothing changes.
        If InStr(l.CanonicalMediaName, tst, vbBinaryCompare) = 0 Then
            Call l.RefreshPlotDeviceInfo()
            mList = l.GetCanonicalMediaNames
            For i = 0 To UBound(mList)
                If InStr(mList(i), tst, vbBinaryCompare) > 0 Then
                    l.CanonicalMediaName = mList(i)
                    Exit For
                End If
            Next
        End If

        'Rotated Paper Size
        tst = UCase(Mid(model, 3, 1))
        l.GetPaperSize(PW, PH)
        rotate = PW > PH
        If (l.PlotRotation = AcPlotRotation.ac90degrees _
            Or l.PlotRotation = AcPlotRotation.ac270degrees) Then rotate = Not rotate

		' The third character, H or V, is the wanted orientation; when the effective one differs,
		' rotation turns 90 degrees, e.g. 210 x 297 at 0 degrees with an "h" model becomes 90.
		If rotate Xor (tst = "H") Then
			Select Case l.PlotRotation
				Case Is = AcPlotRotation.ac0degrees : l.PlotRotation = AcPlotRotation.ac90degrees
				Case Is = AcPlotRotation.ac90degrees : l.PlotRotation = AcPlotRotation.ac0degrees
				Case Is = AcPlotRotation.ac180degrees : l.PlotRotation = AcPlotRotation.ac270degrees
				Case Is = AcPlotRotation.ac270degrees : l.PlotRotation = AcPlotRotation.ac180degrees
			End Select
		End If

		'Set Active Layout
		'--------------------------------
		ThisDrawing.ActiveLayout = l
		ThisDrawing.MSpace = False

		'Erase if any LayerOut Object
		'--------------------------------
		dlgSt = New DlgStamp
		' UpdateFields is called with -1 before paper space is cleared and with 2 once the
		' viewport is made.
		dlgSt.UpdateFields(-1)

		ct = 0
		For Each ent In ThisDrawing.PaperSpace

			delete = True
			' Every paper-space entity except the active paper viewport is erased, whatever its
			' layer.
			If ent.ObjectName = "AcDbViewport" Then
				If ent Is ThisDrawing.ActivePViewport Then delete = False
			End If

			If delete Then
				p = ent.Layer
				Select Case p
					Case Is = "BKG_LINE", "BKG_TEXT", "BKG_LOGO", "BKG_ATT", "BKG_VIEW"
					Case Else : ct += 1
				End Select
				If delete Then ent.Delete()
			End If
		Next

		'Insert Block
		'--------------------------------
		l.StandardScale = AcPlotScale.ac1_1
		' The border goes in at the world origin, then the plot is set to 1:1 on extents, centred.
		Call UCS("WCS", PT000, PT100, PT010)
		b = Insert(model, PT000, 1, 0)
		Call ThisDrawing.Regen(AcRegenType.acActiveViewport)
		l.PlotType = AcPlotType.acExtents
		l.CenterPlot = True
		If b Is Nothing Then GoTo Done

		'Create Viewport
		'--------------------------------
        Call b.GetBoundingBox(pt0, pt1)
		' The whole block's box is the default, but the first polyline on BKG_VIEW in the block
		' definition narrows it.
		For Each ent In ThisDrawing.Blocks.Item(b.Name)
			If ent.ObjectName = "AcDbPolyline" And ent.Layer = "BKG_VIEW" Then
                ent.GetBoundingBox(pt0, pt1)
				Exit For
			End If
		Next

		' PaperUnits 0 means inches, so 1/25.4 scales the coordinates; a 190-unit wide frame gives
		' a viewport about 7.48 wide.
		If l.PaperUnits = 0 Then
			r = 0.03937007874015748
		Else
			r = 1
		End If
        ' pt0 is reused as the scaled centre that AddPViewport takes.
        PW = Math.Abs(pt1(0) - pt0(0)) * r
        PH = Math.Abs(pt1(1) - pt0(1)) * r
        pt0(0) = (pt0(0) + pt1(0)) / 2 * r
        pt0(1) = (pt0(1) + pt1(1)) / 2 * r
		v = ThisDrawing.PaperSpace.AddPViewport(pt0, PW, PH)

		On Error Resume Next
		ThisDrawing.Layers.Add("BKG_VIEW")
		On Error GoTo 0

		' Turning the layer off hides the viewport's border while Display(True) keeps its view on.
		ThisDrawing.Layers.Item("BKG_VIEW").LayerOn = False
		ThisDrawing.Layers.Item("BKG_VIEW").color = AcColor.acWhite
		v.Layer = "BKG_VIEW"
		v.Display(True)
		dlgSt.UpdateFields(2)
		SetBackground = True

' Reached on success and on every failure, so the drawing is regenerated and zoomed either way.
Done:
		Call ThisDrawing.Regen(AcRegenType.acAllViewports)
		AutoCAD.ZoomAll()

	End Function

	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		
		' 2 marks a cancel, apart from 3 for a failed setup.
		DlgRet = 2
		Me.Close()

	End Sub

End Class
