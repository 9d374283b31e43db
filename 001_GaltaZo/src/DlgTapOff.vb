''' <summary>
''' Dialog that lets the user pick a tap-off in three cascading steps and returns the choice through
''' the shared DlgVar and DlgRet. On load it runs "_Tapoffs" and reads KVar five values per row,
''' copying kept rows into dims and labelling up to eight OptUtil buttons, one per category. A row
''' whose first value is not a string is a header holding a Short code: category in bits 9-14,
''' sub-category in bits 5-8 and type in bits 0-4. String rows after a header are its items.
''' Checking OptUtil1 fires OptUtil, which fills CbProp; CbProp's selection fills CbTyp, and CbTyp's
''' selection labels the OptTapOff buttons, with the index field carrying the current header row
''' down this chain.
''' </summary>
Friend Class DlgTapOff
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Kept rows from KVar: header rows keep the four values starting at the code, and item rows
	''' keep all five with the item name in column 0.
	''' </summary>
	Dim dims(,) As Object
	''' <summary>
	''' Last filled row of dims; -1 while empty.
	''' </summary>
	Dim ndims As Short
	''' <summary>
	''' Header row the current selection refers to, or -1 when nothing matched; each handler
	''' rewrites it for the next step.
	''' </summary>
	Dim index As Short
	Dim bRecurs As Boolean

	Private Sub DlgTapOff_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Stays 3 unless OK (1) or Cancel (2) closes the form.
		DlgRet = 3
		Call Translate(Me)
		Call RunInCaption(Me)
		KVar = CurrentRun(2)
		KVar2 = CurrentRun(3)
		Call Execute("_Tapoffs")
		Dim ncol As Short
		ncol = 5
		Dim nl As Short
		' Rows in KVar: for example, 20 values give 20 \ 5 - 1 = 3, so dims gets rows 0 to 3,
		' enough even if no row is skipped.
		nl = (UBound(KVar) + 1) \ ncol - 1
		ReDim dims(nl, ncol - 1)
		Dim nbr As Single
		' Largest item count of any group, starting at 3; it decides below how many option rows
		' the dialog keeps.
		nbr = 3
		ndims = (-1)
		Dim nc As Short
		nc = 1
		Dim lastutil As Short
		lastutil = 0
		Dim v As String
		Dim a As Short
		Dim i As Short
		Dim n As Short
		Dim nbcols As Short
		For i = 0 To UBound(KVar) Step ncol
			If VarType(KVar(i)) <> VariantType.String Then
				a = KVar(i + 1)
				nbcols = 0
				' A category 30720 header is dropped for a KSC run, and a = -1 also makes its
				' items be skipped.
				If (a And 32256) = 30720 And CurrentRun(1) = "KSC" Then a = (-1)
				If a <> (-1) Then
					a = a And 32256
					' A category value that differs from the previous header's takes the next
					' OptUtil button, and a ninth category ends the scan.
					If a <> lastutil Then
						If nc > 8 Then Exit For
						v = "OptUtil" & Format(nc, "0")
						With CType(Frame1.Controls(v), System.Windows.Forms.RadioButton)
							.Text = GetMsg(KVar(i))
							.Tag = Str(a)
							.Visible = True
						End With
						lastutil = a
						nc = nc + 1
						' Category 20480 keeps all eight option rows.
						If a = 20480 Then nbr = 8
					End If
					ndims = ndims + 1
					For n = 0 To ncol - 2
						dims(ndims, n) = KVar(i + n + 1)
					Next n
				End If
			Else
				' a still holds the last header's code, so items of a dropped header are left out.
				If a <> (-1) Then
					ndims = ndims + 1
					For n = 0 To ncol - 1
						dims(ndims, n) = KVar(i + n)
					Next n
					' Counts items of the current header; a header followed by 6 items raises nbr
					' to 6.
					nbcols = nbcols + 1
					If nbcols > nbr Then nbr = nbcols
				End If
			End If
		Next i
		Dim offset As Single
		' Each case moves lower-numbered options into the places of higher ones and sets how many
		' option rows to cut: nbr 5-6 cuts 1, 3-4 cuts 2, 1-2 cuts 3; 7 or 8 keeps the designed
		' layout.
		Select Case nbr
			Case 5, 6
				OptTapOff4.Left = OptTapOff5.Left
				OptTapOff4.Top = OptTapOff5.Top
				OptTapOff5.Top = OptTapOff6.Top
				OptTapOff6.Top = OptTapOff7.Top
				offset = 1
			Case 3, 4
				OptTapOff3.Left = OptTapOff5.Left
				OptTapOff3.Top = OptTapOff5.Top
				OptTapOff4.Left = OptTapOff6.Left
				OptTapOff4.Top = OptTapOff6.Top
				offset = 2
			Case 1, 2
				OptTapOff2.Left = OptTapOff5.Left
				OptTapOff2.Top = OptTapOff5.Top
				offset = 3
		End Select
		If offset > 0 Then
			' Rows become a height through the spacing of the first two options, so 2 rows of 20
			' px take 40 px off the frame, the buttons' positions and the form.
			offset = offset * (OptTapOff2.Top - OptTapOff1.Top)
			With Frame4
				.Height = .Height - offset
			End With
			With BtnOK
				.Top = .Top - offset
			End With
			With BtnCancel
				.Top = .Top - offset
			End With
			Me.Height = Me.Height - offset
		End If
		DlgVar = Nothing
		' Starts the OptUtil, CbProp, CbTyp, options cascade so the dialog opens fully filled.
		OptUtil1.Checked = True
	End Sub

	''' <summary>
	''' Scans headers of the category tagged on button n and adds a CbProp entry, with bits 5-8 as
	''' item data, whenever those bits differ from the previous header's; index becomes the
	''' category's first header or stays -1.
	''' </summary>
	Private Sub OptUtil(ByRef n As Short)
		Dim itm As Short
		Dim util As Short
		Dim a, old, nbvalids, i, v As Short
		Dim s As String
		s = "OptUtil" & Format(n, "0")
		util = Val(CType(Frame1.Controls(s), System.Windows.Forms.RadioButton).Tag)
		index = (-1)
		old = 0
		nbvalids = 0
		v = 0
		CbProp.Items.Clear()
		For i = 0 To ndims
			If VarType(dims(i, 0)) = VariantType.Short Then
				itm = dims(i, 0)
				If (itm And 32256) = util Then
					If index < 0 Then index = i
					a = itm And 480
					If a > 0 And a <> old Then
						If util = 19968 Then
							v = 1345
						Else
							v = 1320
						End If
						If util = 30720 Then v = 1354
						If util = 16896 Then v = 1332
						' Message number is a base chosen by category plus the sub-category
						' shifted down; a = 64 with base 1320 gives 1322.
						CbProp.Items.Add(GetMsg(v + a \ 32))
						SetItemData(CbProp, a)
						nbvalids = nbvalids + 1
						old = a
					End If
				End If
			End If
		Next i
		' No sub-category gives one placeholder with data 0, so the next step matches headers
		' whose sub-category bits are zero.
		If nbvalids = 0 Then
			CbProp.Items.Add(GetMsg(1060))
			SetItemData(CbProp, 0)
		End If
		CbProp.Enabled = nbvalids > 1
		' v is 1354 only when category 30720 produced an entry; it picks the Frame3 title.
		If v = 1354 Then v = 1305 Else v = 1303
		Frame3.Text = GetMsg(v)
		TxtRisk.Visible = (util = 20480)
		' Clear left no selection, so this raises SelectedIndexChanged and refreshes CbTyp.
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

	Private Sub OptUtil5_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil5.CheckedChanged
		OptUtil(5)
	End Sub

	Private Sub OptUtil6_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil6.CheckedChanged
		OptUtil(6)
	End Sub

	Private Sub OptUtil7_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil7.CheckedChanged
		OptUtil(7)
	End Sub

	Private Sub OptUtil8_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil8.CheckedChanged
		OptUtil(8)
	End Sub

	Private Sub CbProp_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbProp.SelectedIndexChanged
		If index < 0 Then Exit Sub
		Dim i, k, v As Short
		v = dims(index, 0) And 32256
		i = CbProp.SelectedIndex
		' v is now category plus sub-category, compared below with bits 5-14 of each header.
		If i >= 0 Then v = v + Val(GetItemData(CbProp, i))
		Dim a, b, n, itm As Short
		Dim s As String
		Dim pha As Object
		' Wiring labels indexed by the type bits; category 30720 swaps in six translated messages.
		pha = New Object() {"3L+Np+PE", "3L+PEN", "3L+PE", "3L+N+PE", "3L+N+PE/3L+PE(N)"}
		If (v And 32256) = 30720 Then
			pha = New Object() {1359, 1360, 1361, 1362, 1363, 1364}
			For i = 0 To 5
				s = GetMsg(pha(i))
				pha(i) = s
			Next i
		End If
		index = (-1)
		i = 0
		n = 0
		CbTyp.Items.Clear()
		For k = 0 To ndims
			If VarType(dims(k, 0)) = VariantType.Short Then
				itm = dims(k, 0)
				If (itm And 32736) = v Then
					If index < 0 Then index = k
					' Low five bits are the type; a header with type 0 adds no entry.
					a = itm And 31
					If a > 0 Then
						CbTyp.Items.Add("    ")
						b = dims(k, 1)
						If b > 0 Then
							' When CurrentRun(4) = 2, the first IP54 entry after position 0
							' becomes the default selection.
							If n = 0 And b = 54 And CurrentRun(4) = 2 Then n = i
							s = "IP" & Format(b, "0")
							CbTyp.Items(i) = s
						End If
						' Bit 3 is ignored for the label: a = 10 gives (10 And Not 8) - 1 = 1, the
						' label "3L+PEN".
						b = (a And Not 8) - 1
						If b >= 0 And b <= UBound(pha) Then CbTyp.Items(i) = CbTyp.Items(i) + ("  |  " + pha(b))
						SetItemData(CbTyp, a)
						i = i + 1
					End If
				End If
			End If
		Next k
		If i = 0 Then
			CbTyp.Items.Add(GetMsg(1060))
			SetItemData(CbTyp, 0)
		End If
		CbTyp.Enabled = i > 1
		CbTyp.SelectedIndex = n
	End Sub

	Private Sub CbTyp_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbTyp.SelectedIndexChanged
		If index < 0 Then Exit Sub
		Dim a, amp, i, j, k, n, p, pos As Short
		Dim line As String
		Dim s As String
		Dim unavail As Boolean
		Dim opt As System.Windows.Forms.RadioButton
		' Rebuilds the full code from the header's bits 5-14 plus the chosen type, then finds the
		' header with exactly that code.
		a = dims(index, 0) And 32736
		i = CbTyp.SelectedIndex
		If i >= 0 Then a = a + Val(GetItemData(CbTyp, i))
		index = (-1)
		For i = 0 To ndims
			If VarType(dims(i, 0)) = VariantType.Short Then
				If dims(i, 0) = a Then
					index = i
					Exit For
				End If
			End If
		Next i
		If index >= 0 Then
			a = dims(index, 0)
			UpdateImg(Img, a, 0)
			' unavail is True while slots still show items; it turns False at the next header,
			' past the end of dims, or after a KSB63EGX1 item.
			unavail = True
			Dim bodylimit As Boolean
			bodylimit = False
			Dim v As String
			If (a And 32256) = 20480 Then v = "TxtRisk" Else v = "OptTapOff8"
			For i = 1 To 8
				line = "OptTapOff" & Format(i, "0")
				opt = CType(Frame4.Controls(line), System.Windows.Forms.RadioButton)
				' Slot i shows the i-th row after the header.
				j = index + i
				If j > ndims Or bodylimit Then unavail = False
				If unavail Then
					If VarType(dims(j, 0)) = VariantType.String Then
						' Category 20480 items are labelled from column 3: a TYP number through
						' message 1343 and an ICC number plus the value after ">" through message
						' 1344.
						If (dims(index, 0) And 32256) = 20480 Then
							line = ""
							s = dims(j, 3)
							n = InStr(s, "TYP")
							If n > 0 Then
								n = Val(Mid(s, n + 3))
								line = GetMsg(1343)
								Call Format1(line, CStr(n))
								Call SubStr(line, "", ":")
							End If
							n = InStr(s, "ICC")
							If n > 0 Then
								p = InStr(n, s, ">")
								p = Val(Mid(s, p + 1))
								If p < 0 Then p = 0
								n = Val(Mid(s, n + 3))
								v = GetMsg(1344)
								Call Format2(v, CStr(n), CStr(p))
								n = InStr(v, ":")
								pos = InStr(n + 1, v, ":")
								' With two colons in the message, p = 0 keeps the text before the
								' second colon; otherwise the part between the two colons is cut
								' out.
								If pos > 0 Then
									If p = 0 Then
										v = Strings.Left(v, pos - 1)
									Else
										v = Strings.Left(v, n - 1) & Mid(v, pos)
									End If
								End If
								Call SubStr(v, "", ":")
								If Len(line) > 0 Then line = line & ", "
								line = line & v
							End If
							' v held message text, so it is reset to keep naming the width
							' reference control.
							v = "TxtRisk"
						Else
							' This item is shown one slot lower with the slot before it hidden,
							' and bodylimit hides every later slot; BtnOK undoes the shift.
							If dims(j, 0) = "KSB63EGX1" And i < 8 Then
								opt.Visible = False
								i = i + 1
								line = "OptTapOff" & Format(i, "0")
								opt = CType(Frame4.Controls(line), System.Windows.Forms.RadioButton)
								bodylimit = True
							End If
							' Label is the current from column 2, else column 3 when it already
							' ends with " A", else empty, followed by the item name.
							amp = dims(j, 2)
							If amp > 0 Then
								line = Format(amp, "0") & " A"
							Else
								line = dims(j, 3)
								If Strings.Right(line, 2) <> " A" Then line = ""
							End If
							v = "OptTapOff8"
						End If
						line = line & "  -  " + dims(j, 0)
						opt.Text = line
					Else
						unavail = False
					End If
				End If
				' Only the first three slots take the reference width.
				If i < 4 And Not opt.Width = Frame4.Controls(v).Width Then opt.Width = Frame4.Controls(v).Width
				opt.Visible = unavail
			Next i
			OptTapOff1.Checked = True
		End If
	End Sub
	''' <summary>
	''' Does nothing; BtnOK_Click reads the chosen option from Checked.
	''' </summary>
	Private Sub OptTapOff(ByRef k As Short)
	End Sub
	Private Sub OptTapOff1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptTapOff1.CheckedChanged
		OptTapOff(1)
	End Sub
	Private Sub OptTapOff2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptTapOff2.CheckedChanged
		OptTapOff(2)
	End Sub
	Private Sub OptTapOff3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptTapOff3.CheckedChanged
		OptTapOff(3)
	End Sub
	Private Sub OptTapOff4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptTapOff4.CheckedChanged
		OptTapOff(4)
	End Sub
	Private Sub OptTapOff5_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptTapOff5.CheckedChanged
		OptTapOff(5)
	End Sub
	Private Sub OptTapOff6_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptTapOff6.CheckedChanged
		OptTapOff(6)
	End Sub
	Private Sub OptTapOff7_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptTapOff7.CheckedChanged
		OptTapOff(7)
	End Sub
	Private Sub OptTapOff8_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptTapOff8.CheckedChanged
		OptTapOff(8)
	End Sub
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		Dim i, j As Short
		Dim line As String
		If index < 0 Or Not VerifEdts(Me) Then Exit Sub
		i = dims(index, 0)
		For j = 1 To 8
			line = "OptTapOff" & Format(j, "0")
			With CType(Frame4.Controls(line), System.Windows.Forms.RadioButton)
				If .Visible And .Checked Then
					' A KSB63EGX1 item sits one slot below its row offset, so a hidden slot before
					' it lowers j by one.
					If Strings.Right(.Text, 9) = "KSB63EGX1" And j > 1 Then
						line = "OptTapOff" & Format(j - 1, "0")
						If Not Frame4.Controls(line).Visible Then j = j - 1
					End If
					Exit For
				End If
			End With
		Next j
		' No visible option was checked, so the loop ended with j = 9.
		If j > 8 Then Exit Sub
		j = index + j
		' Header code, then tag 210 with the item name, tag 209 with the item's column 1 and tag
		' 211 with a flag.
		DlgVar = New Object() {i, 210S, dims(j, 0), 0, 209S, dims(j, 1), 0, 211S, 0, 0}
		j = dims(index, 3) And 2048S
		' Bit 11 of the header's column 3: when clear, only elements 0-6 are kept; when set, 2048
		' goes into element 8.
		If j = 0 Then ReDim Preserve DlgVar(6) Else DlgVar(8) = j
		DlgRet = 1 : Me.Close()
	End Sub
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		DlgRet = 2 : Me.Close()
	End Sub
End Class
