''' <summary>
''' Lets the user pick a dimensioned item from the records that the _DirChgs run leaves in KVar,
''' then choose standard or variable lengths for it. OK stores the result in DlgVar and sets DlgRet
''' to 1; Cancel sets it to 2. Each 15-value record becomes a row of dims, and the bit fields of the
''' row code drive a cascade. The OptUtil radio buttons pick a group, CbProp a subgroup, CbTyp a
''' type, and CbDims standard or variable lengths; each handler fills the next list and selects its
''' first entry, so the next handler runs. The field index names the selected row, while EdtLength
''' and the options dialog can copy that row into row 0 and keep the old row in oldindex. bRecurs is
''' raised around changes the code makes itself, so handlers that test it only refresh the display.
''' </summary>
Friend Class DlgDirChg
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Row 0 is a scratch copy built from another row; rows 1 to ndims hold one record each. Column
	''' 0 is the code whose bits 32256, 480 and 31 give group, subgroup and type. Columns 1, 4, 7
	''' and 10 are the standard lengths L1 to L4, and the two columns after each are that length's
	''' min and max. Column 12 is also read as the LMax limit, and column 13 holds the option flags.
	''' </summary>
	Private dims(,) As Short
	Private ndims As Short
	''' <summary>
	''' Selected row: -1 when no row matches the current choices, 0 when the scratch row is in use;
	''' handlers that read dims exit while it is negative.
	''' </summary>
	Private index As Short
	''' <summary>
	''' Row to go back to when the dialog leaves scratch row 0.
	''' </summary>
	Private oldindex As Short
	Private bRecurs As Boolean

	Private Sub DlgDirChg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' 3 marks the dialog as still open; the options dialog overwrites it, so it is reset to 3
		' after that dialog closes.
		DlgRet = 3

		Language.Translate(Me)
        Run.RunInCaption(Me)

		'get dimensions
		KVar = CurrentRun(2)
		KVar2 = CurrentRun(3)
        ' KVar is read afterwards as a flat list of 15-value records: a message number, then the
        ' 14 values stored in a dims row, the first of which is -1 for a record to skip.
        Run.Execute("_DirChgs")

		'build array
        Dim nparam As Short = 15
        Dim i, np, nd, j, n, n1 As Short
        Dim max As Single
        nd = (UBound(KVar) + 1) \ nparam
        ' nd counts whole records; row 0 comes extra, so dims has rows 0..nd and columns 0..13.
        ReDim dims(nd, nparam - 2)
		ndims = 0
        n1 = 1
        n = 0
        For i = 0 To UBound(KVar) Step nparam
            np = KVar(i + 1)
            If np <> -1 Then
                ' Only the group bits are kept. A new radio button is labelled each time the group
                ' differs from the previous record's, so records of one group must be adjacent;
                ' codes 12290 and 12295 both give 12288 and share one button.
                np = np And 32256
                ' Only five buttons exist; the loop stops at a sixth group, so its records and all
                ' later ones never reach dims.
                If np <> n Then
                    'updates the radiobuttons
                    If n1 > 5 Then Exit For
                    Dim s As String = "OptUtil" & Format(n1, "0")
                    With Frame1.Controls.Item(s)
                        .Text = GetMsg(KVar(i))
                        ' The tag keeps the group code for OptUtil, which reads it back with Val.
                        .Tag = Str(np)
                        .Visible = True
                    End With
                    n = np
                    n1 += 1
                End If
                'updates the array of dimensions
                ndims += 1
                ' Columns 0..13 receive KVar(i+1) to KVar(i+14).
                For j = 0 To nparam - 2
                    nd = KVar(1 + i + j)
                    dims(ndims, j) = nd
                    Select Case j
                        Case 4
                            If np = 13824 And nd > 0 And max < 1.5 Then max = 1.5
                        Case 2, 5, 8, 11
                            ' max ends as the highest length number with a range (min > 0 and max
                            ' >= min): j = 2, 5, 8, 11 give 1, 2, 3, 4. The value 1.5 marks a second
                            ' standard option in group 13824. max decides where Frame4 is cut off.
                            If nd > 0 And KVar(2 + i + j) >= nd And max < (j + 1) / 3 Then max = (j + 1) / 3
                    End Select
                Next j
            End If
        Next i

		'computes the position of input boxes...
		Dim hdif As Single = OptStd1.Top - EdtLength1.Top
		' OptStd1 and OptStd2 move up by the gap between OptStd1 and EdtLength1, so the standard
		' choices start at the first length row.
		OptStd1.Top = OptStd1.Top - hdif
		OptStd2.Top = OptStd2.Top - hdif
        Dim ed As Control = Nothing
		' The chosen control is the lowest one any record needs, and the frame is cut just below
		' it plus one combo-box height. Example: Frame4.Height 300, ed.Top 100, ed.Height 20 and
		' CbDims.Height 21 give hdif 159, so the frame becomes 141 and the buttons and form move
		' up by 159. When max stays 0, no control matches and the designed layout is kept.
		If max = 1 Then ed = EdtLength1
		If max = 1.5 Then ed = OptStd2
		If max = 2 Then ed = EdtLength2
		If max = 3 Then ed = EdtLength3
		If max = 4 Then ed = EdtLength4
        If Not ed Is Nothing Then
            hdif = Frame4.Height - (ed.Top + ed.Height + CbDims.Height)
            Frame4.Height = Frame4.Height - hdif
            BtnOption.Top = BtnOption.Top - hdif
            BtnOK.Top = BtnOK.Top - hdif
            BtnCancel.Top = BtnCancel.Top - hdif
            Height = Height - hdif
        End If
		TxtAng.Top = TxtMin3.Top

        Tools.DisplayJct(Me, True, True)

		' It stays Nothing if no row matches; otherwise the CbTyp handler replaces it with the
		' row's flag word.
		DlgVar = Nothing
		' Checking the first button fires its CheckedChanged, which starts the cascade through
		' CbProp, CbTyp and CbDims.
		OptUtil1.Checked = True

    End Sub

    ''' <summary>
    ''' Fills CbProp with the subgroups of the rows in group n, and points index at the first such
    ''' row so the CbProp handler has a row to read. A subgroup is added only when it differs from
    ''' the last one added, so equal subgroups must be adjacent. Example: f = 64 adds message 1122
    ''' with data 64.
    ''' </summary>
    Private Sub OptUtil(ByRef n As Short)
        Dim u, i, j, k, f, m As Short
        Dim s As String = "OptUtil" & Format(n, "0")
        u = Val(Frame1.Controls.Item(s).Tag)
        'updates the array of properties for the selected option
        index = -1 'means: invalid index
        m = 0
        j = 0
        CbProp.Items.Clear()
        For i = 1 To ndims
            k = dims(i, 0)
            If (k And 32256) = u Then
                'the item must be added in the list
                If index < 0 Then index = i
                f = k And 480
                If f > 0 And f <> m Then
                    CbProp.Items.Add(GetMsg(1120 + f \ 32))
                    SetItemData(CbProp, CStr(f))
                    j += 1
                    m = f
                End If
            End If
        Next i
        ' With no subgroup, a single entry with data 0 makes the CbProp handler match rows whose
        ' subgroup bits are 0.
        If j = 0 Then
            CbProp.Items.Add(GetMsg(1060))
            SetItemData(CbProp, "0")
        End If
        ' The list is disabled when there is only one entry; selecting entry 0 after Clear fires
        ' the handler that fills CbTyp.
        CbProp.Enabled = j > 1
        CbProp.SelectedIndex = 0
    End Sub

	''' <summary>
	''' These handlers don't test Checked, so the button being cleared also rebuilds the lists.
	''' </summary>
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

		If index < 0 Then Exit Sub

		Dim u, n, i, j, k, m As Short
        Dim w As Object
		' Group of the row that OptUtil picked; the choice of name table depends on it.
		u = dims(index, 0) And 32256
        If u = 12288 Or u = 12800 Then
            w = New Object() {"NB", "NC", "NE", "NF", "NH", "NG", "NK", "NL", "CP1", "CP2", "CP3", "CP4", _
                "DMBL", "DMCL", "DMCK", "DMBK", "ZL1", "ZL2", "ZL3", "ZL4"}
        Else
            w = New Object() {"FC", "LC", "TD", "FP", "LP1", "LP2", "TB", "TC", "TE", "TF", "TP1", "TP2", _
                "MB", "MC", "ME", "MF", "ZP", "ZC1", "ZC2", "DXC", _
                "EF", "DLC", "DLE", "DLF", "DTC", _
                "DZCH", "DZCG", "DZE"}
            ' For the KHF run, types 1, 3 and 4 get other labels.
            If CurrentRun(1) = "KHF" Then
                w(0) = "LB" : w(2) = "LE" : w(3) = "LF"
            End If
        End If

		j = CbProp.SelectedIndex
        ' Adding the subgroup gives the key compared with code And 32736, where 32736 is 32256
        ' plus 480.
        If j >= 0 Then u = u + Val(GetItemData(CbProp, j))
		index = -1 'means: invalid index
        n = 0
        CbTyp.Items.Clear()
		For i = 1 To ndims
			k = dims(i, 0)
			If (k And 32736) = u Then
				'the item must be added in the list
				If index < 0 Then index = i
				' Type number 1..31, whose label is table entry m-1; a type past the end of the
				' table still gets an entry, left blank.
				m = k And 31
                If m > 0 Then
                    CbTyp.Items.Add("")
                    If m - 1 <= UBound(w) Then
                        Dim s As String = w(m - 1)
                        ' Names not starting with D are cut to two letters, so LP1 shows as LP
                        ' while DMBL stays whole.
                        If Strings.Left(s, 1) <> "D" Then s = Strings.Left(s, 2)
                        CbTyp.Items(n) = s
                    End If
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
        ' Rebuilds the full code from group, subgroup and chosen type. The row with exactly that
        ' code becomes index; otherwise index stays -1 and the later handlers exit.
        u = dims(index, 0) And 32736
        j = CbTyp.SelectedIndex
        If j >= 0 Then u = u + Val(GetItemData(CbTyp, j))

		index = -1 'means: invalid index
		For i = 1 To ndims
			If dims(i, 0) = u Then
				index = i
				Exit For
			End If
		Next i

		'update Img
		If index >= 0 Then
            UpdateImg(Img, dims(index, 0), 0)

			'updates the flags
			DlgVar = dims(index, 13)

			'displays or hides the option button
			j = DlgVar And -6145
			' -6145 clears bits 2048 and 4096, and the button shows only when what remains is
			' above 1: flags 2050 leave 2 and show it, while 2049 leaves 1 and hides it.
			BtnOption.Visible = j > 1

            TxtAng.Visible = False

			'unchecks the option button...
			bRecurs = True
			' bRecurs keeps the BtnOption handler from opening the options dialog during this
			' reset.
			BtnOption.Checked = False
			bRecurs = False

            ClickJct(Me, dims(index, 0)) 'junction is displayed only if R1/R2 are both positive

			'updates the CbDims item list
			CbDims.Items.Clear()
			' Entry data 0 offers standard lengths and needs a standard L1.
			If dims(index, 1) > 0 Then
				CbDims.Items.Add(GetMsg(1005))
				SetItemData(CbDims, "0")
			End If
            ' Flag 8192 gives two variable entries, 1 and 2; otherwise variable entry 1 needs a
            ' valid L1 range (min > 0, max >= min).
            If dims(index, 13) And 8192 Then
                CbDims.Items.Add(GetMsg(1006) & " " & GetMsg(1140))
                SetItemData(CbDims, "1")
                CbDims.Items.Add(GetMsg(1006) & " " & GetMsg(1141))
                SetItemData(CbDims, "2")
            ElseIf dims(index, 2) > 0 And dims(index, 3) >= dims(index, 2) Then
                CbDims.Items.Add(GetMsg(1006))
                SetItemData(CbDims, "1")
            End If
			j = CbDims.Items.Count
			' Data -1 marks a row with neither choice; the CbDims handler then shows no length
			' boxes.
			If j = 0 Then
				CbDims.Items.Add(GetMsg(1005))
				SetItemData(CbDims, "-1")
			End If
			CbDims.Enabled = j > 1
			CbDims.SelectedIndex = 0
		End If

	End Sub

	Private Sub CbDims_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbDims.SelectedIndexChanged

		Dim j, i, k, n, d, m, f As Short
		Dim s As String
		Dim Lbl As Label
		Dim txt As TextBox
		Dim bCopy, b, bb As Boolean

		j = CbDims.SelectedIndex
		If j < 0 Or index < 0 Then Exit Sub
		n = Val(GetItemData(CbDims, j))

		' Flags are rebuilt only for user changes; refreshes started from EdtLength and BtnOption
		' skip this block.
		If Not bRecurs Then

            '-- This code were placed here to increment easily
            '-- the number of maximum parameters according to current dll.
            f = dims(index, 13)
            ' True when DlgVar holds an options array rather than the bare flag word.
            bCopy = VarType(DlgVar) <> VariantType.Short

            b = False
            If f And 8192 Then
                ' Flag 8192 leaves scratch row 0 for the saved row.
                If index = 0 Then index = oldindex
                b = True
            End If
            ' Bits 128, 256 and 512 are kept only for variable lengths; choosing standard drops
            ' them and leaves row 0.
            If f And 896 Then
                If n = 0 Then
                    f = f And -897
                    If index = 0 Then index = oldindex
                End If
                b = True
            End If
            m = f And 6
            If m <> 0 And Not (m = 6) Then
                ' Bit 2 is kept only for standard (n <= 0) and bit 4 only for variable. Example: m
                ' = 4 and n = 1 gives True Xor True, so the bit stays; m = 2 and n = 1 clears it.
                If (n >= 1) Xor (m = 4) Then
                    f = f And -7
                End If
                b = True
            End If
            If f And 16384 Then
                ' Bit 16384 is dropped for standard lengths.
                If n = 0 Then f = f And -16385
                b = True
            End If

            ' Only rows carrying one of these flags change DlgVar.
            If b Then
                If bCopy Then

                    'removes redoundant keywords
                    m = UBound(DlgVar)
                    ' The array holds the flag at 0, then triplets starting at 1, 4, 7 and so on.
                    ' Walking backward, each triplet whose first value shares no bit with f is
                    ' removed by shifting the rest down by three; with UBound 6, positions 4 and
                    ' then 1 are tested.
                    For j = m - 2 To 1 Step -3
                        If (DlgVar(j) And f) = 0 Then
                            For k = j + 3 To m
                                DlgVar(k - 3) = DlgVar(k)
                            Next k
                            m = m - 3
                        End If
                    Next j

                    ' If only the flag slot is left, DlgVar falls back to the bare flag word.
                    If m > 1 Then
                        ReDim Preserve DlgVar(m)
                    Else
                        bCopy = False
                    End If

                End If

                If bCopy Then
                    'inits keyword for the switch to standard dimension
                    DlgVar(0) = f
                Else : DlgVar = f
                End If

                ' -14337 clears 2048, 4096 and 8192; TxtAng shows only while bit 2 or 4 remains.
                i = f And -14337

                'displays or hides the option button
                BtnOption.Visible = i > 1
                TxtAng.Visible = (i And 6) > 0
                UpdateAngle()

                'checks
                bRecurs = True
                ' The button is checked when options survive, and bRecurs stops its handler from
                ' reopening the dialog.
                BtnOption.Checked = bCopy
                bRecurs = False

            End If
        End If

		'computes the percentages of total dimensions
        j = dims(index, 0) And 32256
        ' bCopy now means the first editable box still needs focus; bb turns True once a standard
        ' length is listed.
        bCopy = True
        bb = False 'True is used when we are using a Stdn -> the "Lk=" format is used
        If n = 0 Then
            'displays the standard dimensions
            For i = 1 To 10 Step 3
                k = dims(index, i)
                If k <= 0 Then Exit For
                If i > 1 Then s = s + ", "
                s = s & "L" & Format((i + 2) / 3, "0") & "=" & Format(k, "0") & " mm"
                ' When all four lengths are equal, the text collapses, so four 50s give
                ' "L1=L2=L3=L4=50 mm".
                If i = 10 Then
                    bb = (dims(index, 1) = dims(index, 4) And dims(index, 7) = k)
                    bb = bb And (dims(index, 1) = k)
                    If bb Then s = "L1=L2=L3=L4=" & Format(k, "0") & " mm"
                End If
                bb = True
            Next i
        End If

        'displays the standard dimensions
        If bb Then
            ' Group 13824 offers its two standard lengths, columns 1 and 4, as separate radio
            ' choices.
            If j = 13824 Then
                s = Format(dims(index, 1), "0") & " mm" 'only the first dimension in this case
                k = dims(index, 4)
                If k > 0 Then
                    OptStd2.Text = Format(k, "0") & " mm"
                    OptStd2.Visible = True
                End If
            Else : OptStd2.Visible = False
            End If
            OptStd1.Text = s
            OptStd1.Visible = True
            OptStd1.Checked = True
        Else
            OptStd1.Visible = False
            OptStd2.Visible = False
        End If

        For i = 1 To 4

            ' Length i uses min column 3i-1 and max column 3i. An invalid range sets n to -1, so
            ' this length and every later one stay hidden; a valid L1 with an L2 min of 0 shows
            ' only L1.
            If n >= 1 Then
                m = dims(index, i * 3 - 1)
                k = dims(index, i * 3)
                bb = m > 0 And k >= m
                If Not bb Then n = -1
            Else : bb = False
            End If

            s = "TxtL" & Format(i, "0")
            Lbl = Frame4.Controls.Item(s) : Lbl.Visible = bb
            s = "TxtMin" & Format(i, "0")
            Lbl = Frame4.Controls.Item(s) : Lbl.Visible = bb
            ' Labels show exclusive bounds around the inclusive range: min 10 and max 50 give "9
            ' mm <" and "< 51 mm". A fixed length (min = max) shows none.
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
                    ' A user change clears every editable box. A refresh clears only a box that
                    ' was locked and holds a value outside min..max, so typed values survive a row
                    ' switch.
                    d = Val(txt.Text)
                    'values that are not between m and k are reseted
                    If Not bRecurs Or (txt.ReadOnly And (d < m Or d > k)) Then txt.Text = ""
                    txt.ReadOnly = False
                    txt.BackColor = System.Drawing.SystemColors.Window 'white
                    If bCopy Then
                        txt.Focus() 'the first non-fixed dim has focus
                        bCopy = False
                    End If
                End If
                ' EdtLength runs with bRecurs forced on, so it only validates the box without
                ' rebuilding the row; the previous state is then restored.
                b = bRecurs : bRecurs = True
                EdtLength(i)
                bRecurs = b
            End If

            s = "TxtMax" & Format(i, "0")
            Lbl = Frame4.Controls.Item(s) : Lbl.Visible = bb
            If m = k Then
                Lbl.Text = ""
            Else : Lbl.Text = "< " & Format(k + 1, "0") & " mm" 'Max value
            End If

        Next i

        'L max
        If Strings.Left(CurrentRun(1), 2) = "KR" Then
            'M_Rk = Rk-r
            n = dims(index, 12)
            ' LMax comes from column 12 and shows only when L1 is visible, L4 is not, and the
            ' value is positive.
            bb = TxtL1.Visible And Not TxtL4.Visible And n > 0
            If bb Then
                LMax.Text = Format(n, "0") & " mm"
                LMax.ForeColor = System.Drawing.SystemColors.WindowText
                TxtLMax.ForeColor = LMax.ForeColor
            End If
            TxtLMax.Visible = bb
            LMax.Visible = bb
        End If

        'if option is off -> tries to initialize the focus on first dim
        If Not bRecurs And (f And 8192) Then EdtLength1.Focus()

	End Sub

	''' <summary>
	''' Validates box k against its row range; for user edits it also checks the LMax total and may
	''' switch to scratch row 0.
	''' </summary>
	Private Sub EdtLength(ByRef k As Short)

        Dim j, i, m, n As Short

        j = CbDims.SelectedIndex
        If j < 0 Then Exit Sub
        m = Val(GetItemData(CbDims, j))

        If index >= 0 Then

            Dim txt As TextBox
            Dim Obj As String = "EdtLength" & Format(k, "0")
            txt = Frame4.Controls.Item(Obj)

            ' Flag 4096 passes 5 to VerifEdt instead of 0.
            If (dims(index, 13) And 4096) <> 0 Then i = 5 Else i = 0
            VerifEdt(txt, dims(index, 3 * k - 1), dims(index, 3 * k), i)

            If Not bRecurs Then
                bRecurs = True

                'Max Limit...

                If LMax.Visible Then
                    'M_Rk = Rk-r

                    n = 0
                    ' Sums visible boxes 1..3. Val reads the leading number of the LMax text, so
                    ' "300 mm" gives 300 and a larger total turns the limit red.
                    For j = 1 To 3
                        Obj = "EdtLength" & Format(j, "0")
                        txt = Frame4.Controls.Item(Obj)
                        If txt.Visible Then n = n + Val(txt.Text)
                    Next j
                    ' The loop moved txt, so it is pointed back at box k for the row logic.
                    txt = Frame4.Controls.Item("EdtLength" & Format(k, "0"))

                    If n > Val(LMax.Text) Then
                        LMax.ForeColor = System.Drawing.Color.Red
                    Else
                        LMax.ForeColor = System.Drawing.SystemColors.WindowText
                    End If
                    TxtLMax.ForeColor = LMax.ForeColor

                End If

                'changes path format...
                j = dims(index, 13)
                Dim b As Boolean = False
                ' Flag 2048: an empty box takes row 0 back to the saved row, while a value on a
                ' regular row copies that row into row 0 and changes its ranges.
                If (j And 2048) Then
                    If txt.Text = "" Then 'changes to normal path format
                        If index = 0 Then
                            index = oldindex
                            b = True
                        End If
                    ElseIf index > 0 Then

                        'builds a new path in dim(0)
                        For i = 0 To 13
                            dims(0, i) = dims(index, i)
                        Next i
                        For i = 1 To 2
                            If i <> k Then
                                ' CbDims data below 2 locks each other length to its standard
                                ' value by setting both min and max to it.
                                If m < 2 Then
                                    'fixed dimensions
                                    dims(0, 3 * i - 1) = dims(0, 3 * i - 2)
                                    dims(0, 3 * i) = dims(0, 3 * i - 2)
                                Else
                                    If i = 1 Then j = 2 Else j = 1
                                    n = Val(txt.Text)
                                    ' Example: k = 1 and dims(0, 9) = 500, so for i = 2, j = 1. A
                                    ' value of 4 (within 2..5) raises L1's max to 500, while 8
                                    ' raises L2's max instead.
                                    If n >= 2 And n <= dims(0, 9) / 100 Then
                                        dims(0, 3 * j) = dims(0, 9)
                                    Else : dims(0, 3 * i) = dims(0, 9)
                                    End If
                                End If
                            End If
                        Next i

                        'changes index
                        oldindex = index
                        ' Switching to row 0 and refreshing CbDims while bRecurs is set redraws
                        ' the boxes without rebuilding flags or clearing typed values.
                        index = 0
                        b = True
                    End If
                    If b Then CbDims_SelectedIndexChanged(CbDims, New System.EventArgs())
                    ' Focus goes back to the edited box, since the refresh can move it.
                    txt.Focus()
                End If

                bRecurs = False
            End If
        End If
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

	Private Sub EdtLength4_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles EdtLength4.TextChanged
		EdtLength(4)
	End Sub

	Private Sub BtnOption_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles BtnOption.CheckStateChanged
		If Not bRecurs And index >= 0 Then
			bRecurs = True

			If Not BtnOption.Checked Then BtnOption.Checked = True 'must always be checked in this mode
			' KVar hands the row code to DlgOptions and is read back after it closes.
			KVar = dims(index, 0)
			Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New DlgOptions())

            ' A bare Short in DlgVar means no options were kept, so the button is unchecked.
            If VarType(DlgVar) = VariantType.Short Then BtnOption.Checked = False

            'translates the index
            If DlgRet = 1 And (Not KVar Is Nothing) Then
                ' An array result overrides the row values where its entries are positive, takes
                ' the rest from the current row, and switches to row 0. Any other result takes row
                ' 0 back to the saved row.
                If VarType(KVar) And VariantType.Array Then
                    Dim i As Short
                    For i = 0 To 13
                        If KVar(i) > 0 Then
                            dims(0, i) = KVar(i)
                        Else : dims(0, i) = dims(index, i)
                        End If
                    Next i
                    If index <> 0 Then
                        oldindex = index
                        index = 0
                    End If
                Else : If index = 0 Then index = oldindex
                End If
                ' Runs while bRecurs is set, so the boxes are only redrawn.
                CbDims_SelectedIndexChanged(CbDims, New System.EventArgs())
            End If

            'displays angle if any
            UpdateAngle()
            ' Marks this dialog as open again after DlgOptions set its own return value.
            DlgRet = 3
            bRecurs = False
        End If

	End Sub

	Private Sub BtnNinv_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles BtnNinv.CheckStateChanged
		ClickNinv(Me, 0)
	End Sub

    ''' <summary>
    ''' Shows the ANGL value from an options array. 90 counts as no angle and leaves the text empty;
    ''' 45 shows message 1811 followed by " 45".
    ''' </summary>
    Private Sub UpdateAngle()
        Dim v, v2 As Object
        Dim w As Short = 90
        Dim s As String
        If VarType(DlgVar) <> VariantType.Short Then
            If FindParam(ANGL, DlgVar, v, v2) Then w = v
        End If
        If w <> 90 Then s = GetMsg(1811) & Str(w)
        TxtAng.Text = s
    End Sub

	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click

        If index >= 0 And VerifEdts(Me) Then
            Dim flag, j, max As Short
            Dim edts(3) As Short
            Dim ob As String
            Dim txt As TextBox
            Dim b As Boolean

            'computes the total length and percent of step
            flag = dims(index, 0)
            j = CbDims.SelectedIndex
            ' max holds the CbDims data: 0 standard, 1 or 2 variable, -1 none.
            If j >= 0 Then max = Val(GetItemData(CbDims, j))

            ' Group 13824 stores only the chosen standard length, in edts(0), and counts one
            ' length.
            If (flag And 32256) = 13824 Then
                'nrf, nrs, knf, kns, kns -> standard dimensions -> fills edts()
                j = 0
                If OptStd1.Visible And OptStd1.Checked Then
                    edts(0) = dims(index, 1)
                    j = 1
                End If
                If OptStd2.Visible And OptStd2.Checked Then
                    edts(0) = dims(index, 4)
                    j = 1
                End If
            Else
                'dimensions are variables
                'reads EdtLength1..4 values for Edts
                If OptStd1.Visible And OptStd1.Checked Then
                    ' j ends as the number of standard lengths copied, so 100, 200, 0 gives 2.
                    For j = 0 To 3
                        edts(j) = dims(index, j * 3 + 1)
                        If edts(j) = 0 Then Exit For
                    Next j
                End If
            End If

            'For this special model the Ri values must always be present...
            If edts(0) = 0 And EdtLength1.Visible Then
                b = True
                For j = 0 To 3
                    ob = "EdtLength" & Format(j + 1, "0")
                    txt = Frame4.Controls.Item(ob)
                    If Not txt.Visible Then Exit For
                    edts(j) = Val(txt.Text)
                    If edts(j) <> dims(index, j * 3 + 1) Then b = False
                Next j
                If b Then max = 0
            End If


			' Layout: the flag, then triplets 200..203 with L1..L4 at positions 2, 5, 8 and 11,
			' then trailing zeros.
			Dim value As Object = New Object() {flag, CShort(200), edts(0), 0, CShort(201), edts(1), 0, CShort(202), edts(2), 0, CShort(203), edts(3), 0, 0, 0, 0}
			' j becomes the last index of the used triplets; two lengths give 6.
			j = j * 3
			' A variable choice adds a 208 triplet right after them. Max 2 becomes 3, and max 1
			' becomes 2 when L1 or L2 exceeds column 12; with column 12 = 300 and L1 = 350, the
			' result is 2.
			If max > 0 Then
				value(j + 1) = CShort(208)
				If max = 2 Then max = 3
				If max = 1 And (edts(0) > dims(index, 12) Or edts(1) > dims(index, 12)) Then max = 2
				value(j + 2) = max
				j = j + 3
			End If

            ' Cuts the array after the last used slot; two lengths plus the 208 triplet end at 9.
            If j < UBound(value) Then ReDim Preserve value(j)

			DlgVar = AddOptionsParam(value, DlgVar)
            ClickJct(Me, 1) 'junction retrieved in DlgVar if any
            ClickNinv(Me, 1) 'retrieve Ninv flag or add it if needed
            DlgRet = 1
            Me.Close()
        End If
	End Sub

	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		' 2 marks Cancel.
		DlgRet = 2
		Me.Close()
	End Sub

End Class
