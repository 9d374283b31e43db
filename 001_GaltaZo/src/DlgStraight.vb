''' <summary>
''' Lets the user pick one straight item from the records that Execute("_Straights") leaves in KVar,
''' along with its length and Fb position, and returns the choice through DlgVar and DlgRet. Load
''' copies each 9-value record into a row of dims and fills one radio for each code group. The
''' choice then cascades from the radios through CbProp, CbTyp and CbDims: each handler narrows
''' index to a dims row, fills the next list and sets its SelectedIndex to 0, which fires the next
''' handler. The row at index supplies the standard sizes, length bounds and option word that the
''' later handlers read. BtnOption may copy that row into the spare row 0 with new limits from the
''' options dialog, and BtnOK packs the result into triples.
''' </summary>
Friend Class DlgStraight
	Inherits System.Windows.Forms.Form
''' <summary>
''' One row per record, starting at row 1 so that row 0 stays spare. Column 0 holds the code, whose
''' bits carry the group (32256), subgroup (480) and type (31). Columns 1-4 hold standard sizes,
''' with 3 and 4 also read as first Fb position and offset in group 7680. Columns 5-6 hold
''' free-length min and max, and column 7 holds the option word.
''' </summary>
Dim dims(,) As Short

Dim ndims As Short
''' <summary>
''' The dims row on show, or -1 after a failed lookup; every handler exits early on -1.
''' </summary>
Dim index As Short
''' <summary>
''' Row to return to when index leaves row 0.
''' </summary>
Dim oldindex As Short
''' <summary>
''' Set while code changes BtnOption or reloads the sizes, so the options dialog is not reopened and
''' CbDims keeps the options and the typed length.
''' </summary>
Dim bRecurs As Boolean

Private Sub DlgStraight_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
	' Stays 3 unless BtnOK sets 1 or BtnCancel sets 2.
	DlgRet = 3
	Dim i, iop, j, k, nitem, maxitem, og, nop As Short
	Dim radio As System.Windows.Forms.RadioButton
	Dim s As String

	Dim ctrlFocus As System.Windows.Forms.Control
	Dim x, xFocus As Single

	Translate(Me)
	RunInCaption(Me)
	KVar = CurrentRun(2)
	KVar2 = CurrentRun(3)

	Execute("_Straights")
	maxitem = 9
	' Each record is 9 values; ReDim makes rows 0..nitem and columns 0..7.
	nitem = (UBound(KVar) + 1) \ maxitem
	ReDim dims(nitem, maxitem - 2)

	'******************* Fill header and replace each type matrix into dims matrix
	
	xFocus = 2
	ndims = 0
	k = 1
	og = 0
For i = 0 To UBound(KVar) Step maxitem
	iop = KVar(i + 1)
	' A code of -1 marks a record with no dims row.
	If iop <> -1 Then
		iop = iop And 32256
		' A radio is filled only when the group differs from the previous record's, so a group
		' must be contiguous to share one radio; a sixth group stops the reading.
		If iop <> og Then
			If k > 5 Then Exit For
			s = "OptUtil" & Format(k, "0")
			radio = Frame1.Controls(s)
			radio.Text = GetMsg(KVar(i))
			' Str adds a leading space for positive values, and Val in OptUtil reads it back.
			radio.Tag = Str(iop)
			radio.Visible = True

			og = iop
			k = k + 1
			If iop = 7680 And xFocus < 2.5 Then xFocus = 2.5
		End If

		ndims = ndims + 1
		For j = 0 To maxitem - 2
			nop = KVar(1 + i + j)
			' Column j takes KVar(i+1+j), so the message id at KVar(i) is not stored.
			dims(ndims, j) = nop
			Select Case j
				Case 1
				Case 2
				Case 3
				Case 4
				Case Else
					GoTo NextJ
			End Select
			' xFocus ends as 2, as 2.5 when group 7680 exists (Fb box), or as the highest column
			' 2-4 holding a size outside group 7680. For example, a size in column 3 selects
			' OptStd3.
			If nop > 0 And iop <> 7680 And xFocus < j Then xFocus = j
NextJ:
		Next j
	End If
Next i

	'******************* Put list of Std sizes at the same place as first size text box
	x = OptStd1.Top - EdtLength1.Top
	' Moves all standard radios up so OptStd1 takes EdtLength1's row; CbDims shows only one of the
	' two sets at a time.
	OptStd1.Top = OptStd1.Top - x
	OptStd2.Top = OptStd2.Top - x
	OptStd3.Top = OptStd3.Top - x
	OptStd4.Top = OptStd4.Top - x

	If xFocus = 1 Then ctrlFocus = EdtLength1
	If xFocus = 2 Then ctrlFocus = OptStd2
	If xFocus = 2.5 Then ctrlFocus = EdtFbPos 'Fb Pos test box
	If xFocus = 3 Then ctrlFocus = OptStd3
	If xFocus = 4 Then ctrlFocus = OptStd4

	'******************** optimise the general form
	If Not ctrlFocus Is Nothing Then
		' Puts the frame bottom one CbDims height below the focus control. For example, frame 300,
		' Top 150, Height 20 and CbDims 21 give x = 109, which is removed from the frame, buttons
		' and form.
		x = Frame4.Height - (ctrlFocus.Top + ctrlFocus.Height + CbDims.Height)
		Frame4.Height = Frame4.Height - x
		BtnOption.Top = BtnOption.Top - x
		BtnOK.Top = BtnOK.Top - x
		BtnCancel.Top = BtnCancel.Top - x
		Me.Height = Me.Height - x
	End If
	'**********************

	DisplayJct(Me, True, True)

	'******************* Init dialogs
	DlgVar = Nothing

	' Starts the cascade that sets index.
	OptUtil1.Checked = True
End Sub


''' <summary>
''' Fills CbProp with the subgroups of radio n's group and points index at the group's first row.
''' </summary>
Private Sub OptUtil(ByRef n As Short)
	Dim radio As System.Windows.Forms.RadioButton
	Dim s As String
	Dim i, iop, j, nop, og, nprop, v As Short

	s = "OptUtil" & Format(n, "0")
	radio = Frame1.Controls(s)
	iop = Val(radio.Tag)
	index = -1
	og = 0
	nprop = 0
	CbProp.Items.Clear()
	For i = 1 To ndims
		nop = dims(i, 0)
		If (nop And 32256) <> iop Then GoTo NextI
		If index < 0 Then index = i
		j = nop And 480
		' Subgroup 0 adds nothing, and repeats are dropped only when they are adjacent. For
		' example, code 7232 gives group 7168 and subgroup 64, so message 1030 + 2 = 1032.
		If j = 0 Or j = og Then GoTo NextI
		If iop = 7168 Then
			v = 1030
		Else
			v = 1020
		End If
		' Groups 6656 and 8192 use base 1060 unless CurrentRun(1) starts with "KT".
		If (iop = 6656 Or iop = 8192) And Strings.Left(CurrentRun(1), 2) <> "KT" Then
			v = 1060
		End If
		CbProp.Items.Add(GetMsg(v + j \ 32))
		SetItemData(CbProp, CStr(j))
		nprop = nprop + 1
		og = j
NextI:
	Next i
	If nprop = 0 Then
		' The fallback item's data of 0 then matches rows with subgroup 0.
		CbProp.Items.Add(GetMsg(1060)) 'if no end range is yet retained, null value
		SetItemData(CbProp, CStr(0))
	End If
	' Enabled only when there is a real choice.
	CbProp.Enabled = nprop > 1
	CbProp.SelectedIndex = 0
End Sub

Private Sub OptUtil1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil1.CheckedChanged
	OptUtil(1)
End Sub

Private Sub OptUtil2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil2.CheckedChanged
	OptUtil(2)
End Sub

Private Sub OptUtil3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil3.CheckedChanged
	OptUtil(3)
End Sub

Private Sub OptUtil4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil4.CheckedChanged
	OptUtil(4)
End Sub

Private Sub OptUtil5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptUtil5.CheckedChanged
	OptUtil(5)
End Sub

Private Sub CbProp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbProp.SelectedIndexChanged
	Dim i As Short
	Dim j, nop As Short
	Dim iop, nprop, v As Short
	Dim typ As Object = New String() {"EA", "EB", "ED", "CM", "?", "FT", "ET", "EV", "VD", "DB", "?", "?", "VA", "VF", "VE", "VG", "VK", "VH", "EH"}
	Dim k As Short
	If index < 0 Then Exit Sub
	' The group plus the chosen subgroup is matched against rows with mask 32736.
	iop = dims(index, 0) And 32256
	j = CbProp.SelectedIndex
	If j >= 0 Then
		iop = iop + Val(GetItemData(CbProp, j))
	End If

	index = -1
	k = 0
	CbTyp.Items.Clear()
For i = 1 To ndims
	nop = dims(i, 0)
	If (nop And 32736) <> iop Then GoTo NextI

	If index < 0 Then index = i

	nprop = nop And 31
	' Type 0 is skipped except in group 7168, where the name comes from the subgroup.
	If nprop = 0 And (iop And 32256) <> 7168 Then GoTo NextI
	CbTyp.Items.Add("")
	If (iop And 32256) = 7168 Then
		typ = New String() {"DB", "AJ", "TN", "TP", "SL", "PL", "RL", "GK", "TO", "", "RU", "HC"}
		' For example, subgroup 64 gives 2, which selects "AJ".
		nprop = Val(GetItemData(CbProp, CbProp.SelectedIndex)) / 32
		If CurrentRun(1) = "KHF" And nprop = 5 Then
			typ(4) = "CM"
			v = (nop And 31) - 3
			' Type bits 3 to 6 add messages 1263 to 1266.
			If v >= 0 And v <= 3 Then typ(4) = typ(4) + " " + GetMsg(1263 + v)
		End If
		If nprop = 7 Then typ(6) = typ(6) + Str(nop And 31)

		If nprop = 11 Then typ(10) = typ(10) & " " & GetMsg(1072 + (nop And 31))
	End If
	' An index past the list leaves the empty text. For example, type 3 in the default list gives
	' typ(2) "ED".
	If nprop - 1 <= UBound(typ) Then
		CbTyp.Items(k) = typ(nprop - 1)
	End If
	' The type bits are added to the code in CbTyp's handler.
	SetItemData(CbTyp, CStr(nop And 31))

	k = k + 1
NextI:
Next i
	If k = 0 Then
		CbTyp.Items.Add(GetMsg(1060)) 'if no end range is yet retained, null value
		SetItemData(CbTyp, CStr(0))
	End If
	' Enabled only when more than one type exists.
	CbTyp.Enabled = k > 1
	CbTyp.SelectedIndex = 0
End Sub

Private Sub CbTyp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbTyp.SelectedIndexChanged
	Dim i As Short
	Dim j As Short
	Dim iop As Short
	Dim v As Object

	If index < 0 Then Exit Sub
	' The group, subgroup and chosen type form an exact code, and the first row with that code
	' becomes index.
	iop = dims(index, 0) And 32736
	j = CbTyp.SelectedIndex
	If j >= 0 Then
		iop = iop + Val(GetItemData(CbTyp, j))
	End If

	index = -1
	For i = 1 To ndims
		If dims(i, 0) = iop Then
			index = i
			Exit For
		End If
	Next
	' With no match, index stays -1 and the later handlers do nothing.
	If index < 0 Then Exit Sub

	j = 0
	If dims(index, 0) = 6179 Then 'EH
		If GetProp(CurrentRun(0), "KT_ED_STEP", v) Then
			' Variant 1 of the image is used when the KT_ED_STEP property of CurrentRun(0) reads
			' 0.
			If v = 0 Then j = 1
		End If
	End If
	UpdateImg(Img, dims(index, 0), j)
	' DlgVar starts as the row's option word, a Short. BtnOption shows only when the bits other
	' than 6144 exceed 1.
	DlgVar = dims(index, 7)
	j = DlgVar And Not 6144
	BtnOption.Visible = j > 1

	bRecurs = True
	BtnOption.Checked = False
	bRecurs = False

	ClickJct(Me, dims(index, 0))

	'****** Load dims
	CbDims.Items.Clear()
	' After the loop, i is the first size column in use, or 5 when there is none; in group 7680 a
	' first size beyond column 1 also counts as none.
	For i = 1 To 4
		If dims(index, i) > 0 Then
			'200327
			'Remove redondance
			If i > 1 And (iop And 32256) = 7680 Then i = 5
			Exit For
		End If
	Next
	' Item data is 0 for standard sizes, 1 for free length, and -1 for nothing.
	If i < 5 Then
		CbDims.Items.Add(GetMsg(1005))
		SetItemData(CbDims, CStr(0))
	End If
	If dims(index, 5) > 0 And dims(index, 6) >= dims(index, 5) Then
		CbDims.Items.Add(GetMsg(1006)) 'First line
		SetItemData(CbDims, CStr(1))
	End If
	j = CbDims.Items.Count
	If j = 0 Then
		CbDims.Items.Add(GetMsg(1005)) 'Second line if no std
		SetItemData(CbDims, CStr(-1))
	End If

	' j was counted before the fallback, so the list is enabled only when both entries exist.
	CbDims.Enabled = (j > 1)
	CbDims.SelectedIndex = 0

End Sub

Private Sub CbDims_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbDims.SelectedIndexChanged
	Dim j As Short
	Dim k As Short
	Dim l, sel, lmin, lmax As Short
	k = CbDims.SelectedIndex
	Dim strname As String = ""
	Dim std As System.Windows.Forms.RadioButton
	Dim lg As Short
	Dim op As Short
	Dim opNotImp, DlgVarArray As Boolean

	If k < 0 Or index < 0 Then Exit Sub
	sel = Val(GetItemData(CbDims, k))
	' Reloads from BtnOption set bRecurs and skip the option reset.
	If bRecurs = False Then
		op = dims(index, 7)
		' DlgVar is either a Short, or an array holding the option word at 0 and then triples
		' whose first element is a mask.
		DlgVarArray = VarType(DlgVar) <> VariantType.Short
		'As option are jointed with version, if current config  version are lower than options version
		'and if user delete some std dims, we should delete all options.
		opNotImp = False
		' Bits 896 and 16384 are cleared only when standard sizes are chosen; either bit makes the
		' triples be rechecked against the new word.
		If (op And 896) <> 0 Then
			If sel = 0 Then 'Reset init only if dims remove (only send from der tan)
				op = op And Not 896
				' Row 0 is BtnOption's copy; choosing standard sizes returns to oldindex.
				If index = 0 Then index = oldindex
			End If
			opNotImp = True
		End If
		If (op And 16384) <> 0 Then
			If sel = 0 Then op = op And Not 16384
			opNotImp = True
		End If

		If opNotImp Then
			'**************** reset options ******************
			If DlgVarArray Then
				k = UBound(DlgVar)
				j = k - 2
				' Walks the triples from last to first and drops any whose mask shares no bit with
				' op. For example, with UBound 6, dropping the triple at 4 leaves DlgVar(0..3).
				Do While j >= 1 'Search each option defintion
					If (DlgVar(j) And op) = 0 Then
						For l = (j + 3) To k
							DlgVar(l - 3) = DlgVar(l)
						Next
						k -= 3
					End If
					j = j - 3
				Loop
				If k > 1 Then
					ReDim Preserve DlgVar(k)
				Else
					' With no triple left, DlgVar becomes the bare word.
					DlgVarArray = False
				End If
			End If
			If DlgVarArray Then
				DlgVar(0) = op
			Else
				DlgVar = op
			End If
			'rectify resident option checkbox except for ni
			k = (op And Not 6144)
			BtnOption.Visible = k > 1
			bRecurs = True
			' Checked shows whether any triples remain.
			BtnOption.Checked = DlgVarArray
			bRecurs = False

		End If
	End If

	' Reused as a first-time flag: the first visible radio is checked and EdtLength1 is focused
	' once.
	DlgVarArray = True
	For j = 1 To 4
		If sel = 0 Then
			lmin = dims(index, j)
			opNotImp = (lmin > 0)
		Else
			opNotImp = False
		End If
		strname = "OptStd" & Format(j, "0")
		std = Frame4.Controls.Item(strname)
		If opNotImp Then
			std.Visible = True
			' The last two digits are a code: 2403 shows "2400 mm" plus message 1072 formatted
			' with 3.
			lg = lmin Mod 100
			std.Text = Format(lmin - lg, "0") & " mm"
			If lg > 0 Then
				strname = GetMsg(1072)
				Format1(strname, CStr(lg))
				std.Text = std.Text & " - " & strname
			End If
			If DlgVarArray Then
				std.Checked = True
				DlgVarArray = False
			End If
			If dims(index, 0) = 7232 Then _
				std.Text = std.Text & " " & GetMsg(1071)
		Else
			std.Visible = False
		End If

	Next

	If sel = 1 Then
		lmin = dims(index, 5)
		lmax = dims(index, 6)
		' Free length needs a positive minimum that is not above the maximum.
		opNotImp = (lmin > 0 And lmax >= lmin)
	Else
		opNotImp = False
	End If
	TxtL1.Visible = opNotImp
	TxtMin1.Visible = opNotImp

	If lmin = lmax Then
		TxtMin1.Text = ""
	Else
		' The labels show exclusive bounds: 500 to 6000 gives "499 mm <" and "< 6001 mm".
		TxtMin1.Text = Format(lmin - 1, "0") & " mm <"
	End If
	EdtLength1.Visible = opNotImp
	If opNotImp Then
		If lmin = lmax Then
			EdtLength1.Text = Format(lmin, "0")
			' Equal bounds give a fixed, read-only length.
			EdtLength1.ReadOnly = True
			EdtLength1.BackColor = BackColor
		Else
			If bRecurs = False Then EdtLength1.Text = ""
			EdtLength1.ReadOnly = False
			EdtLength1.BackColor = System.Drawing.SystemColors.Window
			If DlgVarArray Then
				EdtLength1.Focus()
				DlgVarArray = False
			End If
		End If
		' Validates the value and refreshes the Fb bounds.
		EdtLength1_TextChanged(EdtLength1, New System.EventArgs())
	End If

	TxtMax1.Visible = opNotImp
	If lmin = lmax Then
		TxtMax1.Text = ""
	Else
		TxtMax1.Text = "< " & Format(lmax + 1, "0") & " mm"
	End If

	opNotImp = ((dims(index, 0) And 32256) = 7680)
	If opNotImp Then EdtLength1_TextChanged(EdtLength1, New System.EventArgs())
	TxtFb.Visible = opNotImp
	TxtFbMin.Visible = opNotImp
	EdtFbPos.Visible = opNotImp
	TxtFbMax.Visible = opNotImp
End Sub

Private Sub OptStd1_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptStd1.CheckedChanged
	' Under "KHF" in group 5632 with a second size shown, rebuilds the size section, which checks
	' the first visible radio again and reapplies the option reset.
	If CurrentRun(1) = "KHF" And (dims(index, 0) And 32256) = 5632 And OptStd2.Visible Then
		CbDims_SelectedIndexChanged(CbDims, New System.EventArgs())
	End If
End Sub

Private Sub EdtLength1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtLength1.TextChanged
	Dim lmax, k As Short
	Dim lstd, lfb As Short

	If index < 0 Then Exit Sub
	' Bit 4096 passes 5 instead of 0 to VerifEdt.
	If (dims(index, 7) And 4096) <> 0 Then k = 5 Else k = 0

	VerifEdt(EdtLength1, dims(index, 5), dims(index, 6), k)

	If (dims(index, 0) And 32256) <> 7680 Then Exit Sub
	If (EdtLength1.Visible) Then
		lmax = dims(index, 6)
		lstd = Val(EdtLength1.Text)
		If lstd > lmax Then lstd = 0
	Else
		lstd = dims(index, 1)
	End If
	' The usable length is the typed length (0 when above max) or the column 1 size, minus the
	' column 4 offset.
	lstd = lstd - dims(index, 4) 'Minus Offset

	lfb = dims(index, 3)
	' For example, length 3000, offset 200 and first Fb 500 give 2800, so the labels read "499 mm
	' <" and "< 2801 mm".
	If lstd < lfb Then
		TxtFbMin.Text = ""
		TxtFbMax.Text = ""
		EdtFbPos.Text = ""
		EdtFbPos.Enabled = False
		EdtFbPos.BackColor = BackColor
		EdtFbPos.ReadOnly = False
		Exit Sub
	ElseIf lstd = lfb Then
		TxtFbMin.Text = ""
		TxtFbMax.Text = ""
		EdtFbPos.Text = Format(lfb, "0")
		EdtFbPos.Enabled = True
		EdtFbPos.BackColor = BackColor
		EdtFbPos.ReadOnly = True
		Exit Sub
	End If

	TxtFbMin.Text = Format(lfb - 1, "0") + " mm <"
	TxtFbMax.Text = "< " + Format(lstd + 1, "0") + " mm"

	EdtFbPos.Enabled = True
	EdtFbPos.BackColor = System.Drawing.SystemColors.Window
	EdtFbPos.ReadOnly = False
End Sub

Private Sub EdtFbPos_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtFbPos.TextChanged
	Dim lmin, lmax, k As Short

	If index < 0 Then Exit Sub
	lmin = dims(index, 3) 'First Fb

	If EdtLength1.Visible Then
		' The upper bound is the usable length, computed as in EdtLength1's handler.
		lmax = Val(EdtLength1.Text) - dims(index, 4)
	Else
		lmax = dims(index, 1) - dims(index, 4)
	End If

	If (dims(index, 7) And 4096) <> 0 Then k = 5 Else k = 0

	VerifEdt(EdtFbPos, lmin, lmax, k)

End Sub

Private Sub BtnOption_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOption.CheckStateChanged
	Dim i As Short
	Dim ret As Boolean

	' Setting Checked below fires this handler again; bRecurs stops it.
	If bRecurs Or index < 0 Then Exit Sub

	bRecurs = True
	If Not BtnOption.Checked Then BtnOption.Checked = True
	' KVar carries the row's code into the dialog; an array result brings new min and max at
	' indexes 2 and 3.
	KVar = dims(index, 0)

	' Under these conditions the option word is reset to the row's own.
	ret = CurrentRun(1) = "KHF" And (KVar And 32256) = 5632 And OptStd2.Visible And OptStd2.Checked 'Reseet Expand/compress combined type
	If ret Then
		If VarType(DlgVar) <> VariantType.Short Then
			DlgVar(0) = dims(index, 7)
		Else
			DlgVar = dims(index, 7)
		End If
	End If

	Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New DlgOptions())

	If VarType(DlgVar) = VariantType.Short Then
		' Released when no triples remain.
		BtnOption.Checked = False
	End If

	If DlgRet = 1 And Not KVar Is Nothing Then
		If (VarType(KVar) And VariantType.Array) <> 0 Then
			For i = 0 To 7
				dims(0, i) = dims(index, i)
			Next
			' Positive limits override row 0's free-length range.
			If KVar(2) > 0 Then dims(0, 5) = KVar(2)
			If KVar(3) > 0 Then dims(0, 6) = KVar(3)
			If index <> 0 Then
				oldindex = index
				index = 0
			End If
		Else
			If index = 0 Then index = oldindex
		End If
		' Reloads with bRecurs set, so the options and typed length survive; the reload checks
		' OptStd1, so OptStd2 is set again.
		CbDims_SelectedIndexChanged(CbDims, New System.EventArgs())
		If ret Then OptStd2.Checked = True
	End If
	' The options dialog also sets DlgRet; this restores the pending value.
	DlgRet = 3
	bRecurs = False
End Sub

Private Sub BtnNinv_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnNinv.CheckStateChanged
	ClickNinv(Me, 0)
End Sub

Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
	Dim name As String
	Dim std, iop, i, j, k As Short
	Dim param As Object
	Dim radio As System.Windows.Forms.RadioButton

	If index < 0 Or Not VerifEdts(Me) Then Exit Sub

	iop = dims(index, 0)
	j = CbDims.SelectedIndex
	If j >= 0 Then std = Val(GetItemData(CbDims, j))

	' Forces std to 1 for this code under "KHF".
	If CurrentRun(1) = "KHF" And (iop And 32736) = 7328 Then std = 1

	'*************************** Reset
	j = 0
	k = 0

	'*************** Get length
	For i = 1 To 4
		name = "OptStd" & Format(i, "0")
		radio = Frame4.Controls.Item(name)
		' Takes the length from the checked radio without its two-digit code.
		If radio.Visible And radio.Checked Then
			j = dims(index, i)
			k = j Mod 100
			j = j - k
			Exit For
		End If
	Next
	If j = 0 And EdtLength1.Visible Then
		j = Val(EdtLength1.Text)
		' And binds tighter than Or: std is cleared when the typed length equals column 1 rounded
		' down to hundreds (2403 to 2400) while std > 0, or equals column 2 rounded for any std.
		If (std > 0 And j = dims(index, 1) \ 100 * 100 _
		 Or j = dims(index, 2) \ 100 * 100) Then std = 0
	End If

	'*********************** Get Fb pos
	If EdtFbPos.Visible Then
		k = Val(EdtFbPos.Text)
	Else
		k = 0
	End If
	' Triples follow the code: (200, length, 0), then (128, Fb position, 0) and (208, std, 0) when
	' positive. i is the next free slot. For example, no Fb and std 1 give code, 200, length, 0,
	' 208, 1, 0.
	param = New Object() {iop, CShort(200), j, 0, 0, 0, 0, 0, 0, 0}
	i = 4
	If k > 0 Then
		param(i) = CShort(128)
		param(i + 1) = k
		i += 3
	End If
	If std > 0 Then
		param(i) = CShort(208)
		param(i + 1) = std
		i += 3
	End If
	If i - 1 < UBound(param) Then ReDim Preserve param(i - 1)

	'*** Add Array in dlg params
	DlgVar = AddOptionsParam(param, DlgVar)

	ClickJct(Me, 1)
	ClickNinv(Me, 1)

	DlgRet = 1
	Me.Close()
End Sub

Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
	DlgRet = 2
	Me.Close()
End Sub

End Class
