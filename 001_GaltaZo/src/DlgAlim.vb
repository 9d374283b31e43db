Friend Class DlgAlim
	Inherits System.Windows.Forms.Form

	' Rows 1..ndims hold the feed-unit records (row 0 is not used). Columns: 0 the code, 1-3, 4-6
	' and 7-9 the (standard, min, max) triples of the lengths L1 to L3, 10 the option word.
	Private dims(,) As Short
	Private ndims As Short
	Private index As Short

	Private Sub DlgAlim_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' 3 remains when the form is closed by neither OK (1) nor Cancel (2).
		DlgRet = 3

		Language.Translate(Me)
		Run.RunInCaption(Me)

		'get dimensions
		KVar = CurrentRun(2)
		KVar2 = CurrentRun(3)
		Run.Execute("_Alims")

		'build array
		Dim nparam As Short = 12
		Dim i, np, nd, j, n, n1 As Short
		nd = (UBound(KVar) + 1) \ nparam
		ReDim dims(nd, nparam - 2)
		ndims = 0
		n1 = 1
		n = 0
		' Each record is 12 values: a message number for the group label, then the 11 values copied
		' into dims columns 0..10. A record whose code is -1 is skipped.
		For i = 0 To UBound(KVar) Step nparam
			np = KVar(i + 1)
			If np <> -1 Then
				np = np And 32256
				' A new radio button is made each time the family bits change, so records of one
				' family must be adjacent. A ninth family stops reading.
				If np <> n Then
					If n1 > 8 Then Exit For
					Dim s As String = "OptUtil" & Format(n1, "0")
					With Frame1.Controls.Item(s)
						.Text = GetMsg(KVar(i))
						.Tag = Str(np)
						.Visible = True
					End With
					n = np
					n1 += 1
				End If
				ndims += 1
				For j = 0 To nparam - 2
					dims(ndims, j) = KVar(1 + i + j)
				Next j
			End If
		Next i

		Tools.DisplayJct(Me, True, True)

		DlgVar = Nothing
		OptUtil1.Checked = True

	End Sub

	Private Sub OptUtil(ByRef n As Short)
		Dim u, i, j, k, f, m As Short
		Dim s As String = "OptUtil" & Format(n, "0")
		u = Val(Frame1.Controls.Item(s).Tag)
		index = -1 'means: invalid index
		m = 0
		j = 0
		CbProp.Items.Clear()
		For i = 1 To ndims
			k = dims(i, 0)
			If (k And 32256) = u Then
				If index < 0 Then index = i
				' The property bits (k And 480) are listed by their number: 96 shows "3".
				f = k And 480
				If f > 0 And f <> m Then
					CbProp.Items.Add(Format(f \ 32, "0"))
					SetItemData(CbProp, CStr(f))
					j += 1
					m = f
				End If
			End If
		Next i
		If j = 0 Then
			CbProp.Items.Add(GetMsg(1060))
			SetItemData(CbProp, "0")
		End If
		CbProp.Enabled = j > 1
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

	Private Sub CbProp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbProp.SelectedIndexChanged

		If index < 0 Then Exit Sub

		Dim u, n, i, j, k, m As Short
		u = dims(index, 0) And 32256
		j = CbProp.SelectedIndex
		If j >= 0 Then u = u + Val(GetItemData(CbProp, j))
		index = -1 'means: invalid index
		n = 0
		CbTyp.Items.Clear()
		For i = 1 To ndims
			k = dims(i, 0)
			' 32736 keeps the family and property bits; the low 5 bits (k And 31) are the variant,
			' listed by its number.
			If (k And 32736) = u Then
				If index < 0 Then index = i
				m = k And 31
				If m > 0 Then
					CbTyp.Items.Add(Format(m, "0"))
					SetItemData(CbTyp, CStr(m))
					n = n + 1
				End If
			End If
		Next i
		If n = 0 Then
			CbTyp.Items.Add(GetMsg(1060))
			SetItemData(CbTyp, "0")
		End If
		CbTyp.Enabled = n > 1
		CbTyp.SelectedIndex = 0

	End Sub

	Private Sub CbTyp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbTyp.SelectedIndexChanged

		If index < 0 Then Exit Sub

		Dim u, i, j As Short
		u = dims(index, 0) And 32736
		j = CbTyp.SelectedIndex
		If j >= 0 Then u = u + Val(GetItemData(CbTyp, j))

		index = -1 'means: invalid index
		For i = 1 To ndims
			' Only an exact code match is taken, and the first matching row wins.
			If dims(i, 0) = u Then
				index = i
				Exit For
			End If
		Next i

		'update Img
		If index >= 0 Then
			UpdateImg(Img, dims(index, 0), 0)

			'updates the flags
			DlgVar = dims(index, 10)

			ClickJct(Me, dims(index, 0)) 'junction choices of this feed unit

			'updates the CbDims item list
			CbDims.Items.Clear()
			' Item data is "0" for standard, "1" for custom, and "-1" when no choice exists.
			If dims(index, 1) > 0 Then
				CbDims.Items.Add(GetMsg(1005))
				SetItemData(CbDims, "0")
			End If
			If dims(index, 2) > 0 And dims(index, 3) >= dims(index, 2) Then
				CbDims.Items.Add(GetMsg(1006))
				SetItemData(CbDims, "1")
			End If
			j = CbDims.Items.Count
			If j = 0 Then
				CbDims.Items.Add(GetMsg(1005))
				SetItemData(CbDims, "-1")
			End If
			CbDims.Enabled = j > 1
			CbDims.SelectedIndex = 0
		End If

	End Sub

	Private Sub CbDims_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbDims.SelectedIndexChanged

		Dim j, i, k, n, m As Short
		Dim s As String = ""
		Dim Lbl As Label
		Dim txt As TextBox
		Dim bFocus, bb As Boolean

		j = CbDims.SelectedIndex
		If j < 0 Or index < 0 Then Exit Sub
		n = Val(GetItemData(CbDims, j))

		'displays the standard dimensions
		bb = False
		If n = 0 Then
			For i = 1 To 7 Step 3
				k = dims(index, i)
				If k <= 0 Then Exit For
				If i > 1 Then s = s + ", "
				s = s & "L" & Format((i + 2) / 3, "0") & "=" & Format(k, "0") & " mm"
				bb = True
			Next i
		End If
		If bb Then
			OptStd1.Text = s
			OptStd1.Visible = True
			OptStd1.Checked = True
		Else
			OptStd1.Visible = False
		End If

		bFocus = True
		For i = 1 To 3

			If n >= 1 Then
				m = dims(index, i * 3 - 1)
				k = dims(index, i * 3)
				bb = m > 0 And k >= m
				' A length without a range hides itself and, through n = -1, every later length.
				If Not bb Then n = -1
			Else : bb = False
			End If

			s = "TxtL" & Format(i, "0")
			Lbl = Frame4.Controls.Item(s) : Lbl.Visible = bb
			s = "TxtMin" & Format(i, "0")
			Lbl = Frame4.Controls.Item(s) : Lbl.Visible = bb
			' The inclusive range is shown as strict bounds: a range of 200..534 reads "199 mm <"
			' and "< 535 mm".
			If m = k Then
				Lbl.Text = "" 'fixed dimensions
			Else : Lbl.Text = Format(m - 1, "0") & " mm <" 'dims are variables
			End If

			s = "EdtLength" & Format(i, "0")
			txt = Frame4.Controls.Item(s) : txt.Visible = bb
			If bb Then
				If m = k Then
					txt.Text = Format(m, "0")
					txt.ReadOnly = True
					txt.BackColor = BackColor
				Else
					txt.Text = ""
					txt.ReadOnly = False
					txt.BackColor = System.Drawing.SystemColors.Window 'white
					If bFocus Then
						txt.Focus() 'the first non-fixed dim has focus
						bFocus = False
					End If
				End If
				EdtLength(i)
			End If

			s = "TxtMax" & Format(i, "0")
			Lbl = Frame4.Controls.Item(s) : Lbl.Visible = bb
			If m = k Then
				Lbl.Text = ""
			Else : Lbl.Text = "< " & Format(k + 1, "0") & " mm" 'Max value
			End If

		Next i

	End Sub

	Private Sub EdtLength(ByRef k As Short)
		If index < 0 Then Exit Sub
		Dim txt As TextBox = Frame4.Controls.Item("EdtLength" & Format(k, "0"))
		VerifEdt(txt, dims(index, 3 * k - 1), dims(index, 3 * k), 0)
	End Sub

	Private Sub EdtLength1_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles EdtLength1.TextChanged
		EdtLength(1)
	End Sub

	Private Sub EdtLength2_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles EdtLength2.TextChanged
		EdtLength(2)
	End Sub

	Private Sub EdtLength3_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles EdtLength3.TextChanged
		EdtLength(3)
	End Sub

	Private Sub BtnNinv_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles BtnNinv.CheckStateChanged
		ClickNinv(Me, 0)
	End Sub

	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click

		If index >= 0 And VerifEdts(Me) Then
			Dim j, max As Short
			Dim edts(2) As Short
			Dim ob As String
			Dim txt As TextBox
			Dim b As Boolean

			j = CbDims.SelectedIndex
			If j >= 0 Then max = Val(GetItemData(CbDims, j))

			'standard dimensions -> fills edts()
			j = 0
			If OptStd1.Visible And OptStd1.Checked Then
				For j = 0 To 2
					edts(j) = dims(index, j * 3 + 1)
					If edts(j) = 0 Then Exit For
				Next j
			End If

			'dimensions are variables: reads EdtLength1..3
			If edts(0) = 0 And EdtLength1.Visible Then
				b = True
				For j = 0 To 2
					ob = "EdtLength" & Format(j + 1, "0")
					txt = Frame4.Controls.Item(ob)
					If Not txt.Visible Then Exit For
					edts(j) = Val(txt.Text)
					If edts(j) <> dims(index, j * 3 + 1) Then b = False
				Next j
				' Lengths equal to all the standard ones are sent as standard, without the 208
				' keyword.
				If b Then max = 0
			End If

			' Element 0 carries the code, then one (keyword, length, 0) triple per length at 1..9.
			' The three spare slots let the 208 triple follow a full set of three lengths.
			Dim value As Object = New Object() {dims(index, 0), CShort(200), edts(0), 0, CShort(201), edts(1), 0, CShort(202), edts(2), 0, 0, 0, 0}
			' j holds the number of lengths filled, so j*3 is the last index of their triples.
			j = j * 3
			If max > 0 Then
				value(j + 1) = CShort(208)
				value(j + 2) = max
				j = j + 3
			End If

			If j < UBound(value) Then ReDim Preserve value(j)

			DlgVar = AddOptionsParam(value, DlgVar)
			ClickJct(Me, 1) 'junction retrieved in DlgVar if any
			ClickNinv(Me, 1) 'retrieve Ninv flag or add it if needed
			DlgRet = 1
			Me.Close()
		End If
	End Sub

	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		DlgRet = 2
		Me.Close()
	End Sub

End Class
