''' <summary>
''' A dialog that collects a height and a span for each floor of a stack and keeps both inside
''' limits that depend on the product, then builds the matching 3D assembly from them. Load takes
''' the two-letter product code from CurrentRun(1); that code decides which controls are shown and,
''' through MinMaxK, sets the limits. The floors array holds the shared state: column 0 is the
''' height, column 1 the span, column 2 a second span. Floor 0 is the bottom, but listFloor shows
''' the top floor first, so list indices and floor indices are mirrored. MinMaxH and MinMaxP write
''' the allowed ranges into labels, and VerifHP parses those labels back to validate and store the
''' edits. BtnOK captures the option flags, and InsertRising walks the stored floors, moving the UCS
''' and inserting parts.
''' </summary>
Friend Class DlgWizard2
	''' <summary>
	''' Indices run 0 to 50. A negative span in column 1 marks a pending default: MinMaxP clamps its
	''' magnitude into range and stores it back as a positive value.
	''' </summary>
	Dim floors(50, 2) As Short
	''' <summary>
	''' floor is the selected floor, or -1 when nothing is selected. nfloor is the index of the top
	''' floor, so nfloor = 0 means a single floor.
	''' </summary>
	Dim floor, nfloor As Short
	''' <summary>
	''' Set only by MinMaxK. Height limits per floor, plus the offset Pdelta that is applied to
	''' floor 0 and to floor 1's span.
	''' </summary>
	Dim rmax As Short, rmin As Short
	Dim Pdelta As Short, Pdef As Short
	''' <summary>
	''' The 1 pair bounds a single span and the 2 pair a double span. Only the KV case of MinMaxK
	''' assigns Pmin2, Pmax2 and Pdef2; for every other product they stay 0.
	''' </summary>
	Dim Pmin2 As Short, Pmin1 As Short, Pmax1 As Short, Pmax2 As Short
	Dim Pdef2 As Short
	Dim prod As String
	''' <summary>
	''' While True, text written into EdtH or EdtP by code is not validated or stored by the
	''' TextChanged handlers.
	''' </summary>
	Dim bRecurs As Boolean
	Dim b2PGinv As Boolean
	''' <summary>
	''' BtnOK fills these from the visible controls for InsertRising to read. Load sets bDbl.
	''' </summary>
	Dim b2PG, bSpring, bSpk, bFeeder, bCantilever, bOpt1, bOpt2, bDbl As Boolean
	
	Private Sub DlgWizard2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim tmp As Single
		Dim tableau(4) As String
		Dim vStep As VariantType
		
		' Stays 3 if the form closes by any route other than BtnOK (which sets 1) or BtnCancel
		' (which sets 2).
		DlgRet = 3
		
		Translate(Me)
		RunInCaption(Me)
		
		Chk2P.Text = "- " & Chk2P.Text
		prod = Strings.Left(CurrentRun(1), 2)
		If prod = "KV" Then 'Carrosserie bords pliés
			' Grows Frame2 by the vertical gap between the min label and Chk2P, so the checkbox
			' fits.
			Frame2.Height = Frame2.Height + (Chk2P.Top - TxtMinP.Top)
			Chk2P.Visible = True
		End If
		If prod = "KS" Then 'Silo
			Frame3.Visible = True
			Chk2PG.Visible = False
			ChkSpring.Visible = True
			ChkCantilever.Visible = True
			ChkCantilever.Enabled = False
			ChkSpk.Visible = True
		End If
		If prod = "KH" Then 'Doseur/reprise
			Frame3.Visible = True
			ChkFeeder.Visible = True
		End If
		If prod = "KT" Then 'Tri
			Frame3.Visible = True
			Opt1.Checked = True
			Opt1.Visible = True
			Opt2.Visible = True
			ChkSpk.Text = GetMsg(1446)
			ChkSpk.Visible = True
			ChkPLUG1.Checked = True
			ChkPLUG1.Visible = True
			' When the run's KT_ED_STEP property exists and equals 0, the Spk and PLUG1 options
			' are hidden and PLUG1 is unchecked.
			If GetProp(CurrentRun(0), "KT_ED_STEP", vStep) AndAlso vStep = 0 Then
				ChkSpk.Visible = False
				ChkPLUG1.Checked = False
				ChkPLUG1.Visible = False
			End If
			' True for size 6300, or for KTA at size 5000. InsertRising then doubles each support
			' with a Z offset.
			bDbl = CurrentRun(2) = 6300 Or (CurrentRun(1) = "KTA" And CurrentRun(2) = 5000)
			If bDbl Then
				Opt2.Enabled = False
				ChkPLUG1.Checked = False
				ChkPLUG1.Enabled = False
			End If
		End If
		If prod = "KR" Then 'Roue vidangeuse
			ChkFeeder.Checked = True
			Frame3.Visible = True
			ChkSpk.Text = GetMsg(1446)
			ChkSpk.Top = Opt1.Top
			ChkSpk.Visible = True
			' tmp is the height difference between Frame3 and FrmJct. The frame, both buttons and
			' the form all move up or shrink by it.
			tmp = Frame3.Height - FrmJct.Height
			Frame3.Height = Frame3.Height - tmp
			BtnOK.Top = BtnOK.Top - tmp
			BtnCancel.Top = BtnCancel.Top - tmp
			Height = Height - tmp
		End If
		DisplayJct(Me, False, True)
		If prod <> "KR" Then
			BtnNinv.Visible = False
			BtnNinv.Enabled = False
		End If
		b2PGinv = False 'Option modif modèle nouveau système double portée; reportée
		
		' Must run before the first row is selected below. Selecting the row raises
		' SelectedIndexChanged, which computes the ranges from these limits.
		MinMaxK()
		
		tableau(0) = GetMsg(2113)
		listFloor.Items.Add(New ListViewItem(tableau))
		listFloor.Items(0).Selected = True
	End Sub
	
	Private Sub listFloor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listFloor.SelectedIndexChanged
		Dim h, p As Short
		
		If listFloor.SelectedIndices.Count > 0 Then
			floor = listFloor.SelectedIndices(0)
		Else
			floor = -1
		End If
		If floor >= 0 Then
			' Mirrors the list index. For example, with 3 rows, list index 0 is floor 2.
			floor = listFloor.Items.Count - 1 - floor
			' MinMaxH and MinMaxP run before the fields are filled because VerifHP reads its
			' bounds from the labels they write. The span is read after MinMaxP because MinMaxP
			' resolves a negative pending span.
			bRecurs = True
			MinMaxH()
			EdtH.Text = ""
			h = floors(floor, 0)
			If h > 0 Then EdtH.Text = Format(h, "0")
			MinMaxP()
			EdtP.Text = ""
			p = floors(floor, 1)
			If p > 0 Then EdtP.Text = Format(p, "0")
			If Chk2P.Visible Then
				Enbl2P()
				Chk2P.Checked = (floors(floor, 2) > 0)
			End If
			bRecurs = False
			' Passing -1 validates both fields without storing anything and refreshes BtnAdd and
			' BtnOK.
			VerifHP(-1)
			EdtH.Focus()
		End If
		' The Chk2PG box can be changed only while the stack has a single floor.
		If Chk2PG.Visible Then Chk2PG.Enabled = (floor = 0 And nfloor = 0)
		' Only the top floor can be deleted, and floor 0 never can.
		BtnDel.Enabled = (floor > 0 And floor = nfloor)
	End Sub
	
	Private Sub MinMaxH()
		Dim m2PC As Short
		Dim Pmin, Pmax, Hmin, Hmax, Pup As Short
		Dim msg As Short
		Dim bEdit As Boolean
		
		' The current floor's total span, including any second span.
		m2PC = floors(floor, 1) + floors(floor, 2) 'la portée de l'étage courant
		Pup = 0
		' Pup is the span of the floor above. It stays 0 on the top floor.
		If floor < nfloor Then Pup = floors(floor + 1, 1)
		If floors(floor, 2) > 0 Or Chk2PG.Checked Then
			Pmin = Pmin2
			Pmax = Pmax2
		Else
			Pmin = Pmin1
			Pmax = Pmax1
		End If
		' Floor 0's height range starts from a product base range. It is then shifted by the span
		' above (or by the widest span range when no floor is above) and by Pdelta.
		If floor = 0 Then
			If prod = "KS" Then
				msg = 2122
				Hmin = 900
				Hmax = 2300
			Else
				msg = 2121
				Hmin = rmin
				Hmax = rmax
				If prod = "KT" Then
					Hmin = 500
					If Opt1.Checked Then
						Hmax = 3000
					Else
						Hmax = 2000
					End If
				End If
				If prod = "KH" Then
					msg = 2122
				End If
				If prod = "KR" Then
					Hmin = 500
					Hmax = 3000
				End If
			End If
			
			If floor < nfloor Then
				Hmin = Hmin - Pup + Pdelta
				Hmax = Hmax - Pup + Pdelta
			Else
				Hmin = Hmin - Pmax + Pdelta
				Hmax = Hmax - Pmin + Pdelta
			End If
			If Chk2PG.Checked And Not b2PGinv Then 'Option modif modèle nouveau système double portée; reportée
				Hmin = Hmin - rmin
				Hmax = Hmax - rmax
			End If
			If Hmin < 200 Then Hmin = 200
		Else
			msg = 2123
			Hmin = rmin
			Hmax = rmax
			' On upper floors, the range rmin..rmax is shifted by m2PC - Pup and then clamped back
			' into rmin..rmax, so it can only narrow. Example: m2PC 1700 and Pup 1500 give
			' 2700..4200, which is clamped to 2700..4000.
			If floor < nfloor Then
				Hmin = Hmin + m2PC - Pup
				If Hmin < rmin Then Hmin = rmin
				Hmax = Hmax + m2PC - Pup
				If Hmax > rmax Then Hmax = rmax
			End If
		End If
		TxtH.Text = "- " & GetMsg(msg)
		
		' When the bounds are equal, the height cannot be edited.
		bEdit = Not (Hmin = Hmax)
		TxtMinH.Visible = bEdit
		TxtMaxH.Visible = bEdit
		' The labels show exclusive bounds (min-1 and max+1). VerifHP relies on this format: it
		' reads the leading number and skips the "< " prefix, then adds or removes the 1.
		TxtMinH.Text = Format(Hmin - 1, "0") & " mm <"
		TxtMaxH.Text = "< " & Format(Hmax + 1, "0") & " mm"
		EdtH.ReadOnly = Not bEdit
		If bEdit Then
			EdtH.BackColor = System.Drawing.SystemColors.Window
		Else
			EdtH.BackColor = BackColor
		End If
	End Sub
	
	Private Sub MinMaxP()
		Dim Phigh, PminH, PmaxH, Plow, Pmin, Pmax, Pbelow, Pcur, Hcur, Pup, Hbelow As Short
		Dim msg As Short
		Dim bShow As Boolean
		
		Hcur = floors(floor, 0)
		Pcur = floors(floor, 1)
		If floor > 0 Then
			Hbelow = floors(floor - 1, 0)
			Pbelow = floors(floor - 1, 1) + floors(floor - 1, 2)
		End If
		Pup = 0
		If floor < nfloor Then Pup = floors(floor + 1, 1)
		If floors(floor, 2) > 0 Or Chk2PG.Checked Then
			Pmin = Pmin2
			Pmax = Pmax2
		Else
			Pmin = Pmin1
			Pmax = Pmax1
		End If
		' msg 0 hides the span field on floor 0, because floor 0 has no editable span.
		If floor = 0 Then
			msg = 0
			Plow = 0
			Phigh = 0
		Else
			msg = 2124
			' Floor 1's span is relative to floor 0's height. Example for KT with Opt1, Hbelow
			' 1200 and Pdelta 600: the range 500..3000 becomes -100..2400, and clamping to
			' Pmin1..Pmax1 leaves 1000..1200.
			If floor = 1 Then
				If prod = "KS" Then
					Plow = 900
					Phigh = 2300
				Else
					Plow = rmin
					Phigh = rmax
					If prod = "KT" Then
						Plow = 500
						If Opt1.Checked Then
							Phigh = 3000
						Else
							Phigh = 2000
						End If
					End If
					If prod = "KR" Then
						Plow = 500
						Phigh = 3000
					End If
				End If
				Plow = Plow - Hbelow + Pdelta
				Phigh = Phigh - Hbelow + Pdelta
				If Chk2PG.Checked And Not b2PGinv Then 'Option modif modèle nouveau système double portée; reportée
					Plow = Plow - rmin
					Phigh = Phigh - rmax
				End If
			Else
				' Floors above 1 use the per-floor height range, shifted by the total span below
				' minus the height below.
				Plow = rmin + Pbelow - Hbelow
				Phigh = rmax + Pbelow - Hbelow
			End If
			' When a floor sits above, the span must also keep Hcur + Pup - span within
			' rmin..rmax.
			If floor < nfloor Then
				PminH = Hcur + Pup - rmax
				If PminH > Plow Then Plow = PminH
				PmaxH = Hcur + Pup - rmin
				If PmaxH < Phigh Then Phigh = PmaxH
			End If
			If Plow < Pmin Then Plow = Pmin
			If Phigh > Pmax Then Phigh = Pmax
		End If
		
		' The span field is also hidden when the feeder option is checked.
		bShow = msg > 0 And Not ChkFeeder.Checked
		TxtP.Visible = bShow
		EdtP.Visible = bShow
		TxtP.Text = "- " & GetMsg(msg)
		bShow = bShow And Not (Plow = Phigh)
		TxtMinP.Visible = bShow
		TxtMaxP.Visible = bShow
		TxtMinP.Text = Format(Plow - 1, "0") & " mm <"
		TxtMaxP.Text = "< " & Format(Phigh + 1, "0") & " mm"
		EdtP.ReadOnly = Not bShow
		If bShow Then
			EdtP.BackColor = System.Drawing.SystemColors.Window
		Else
			EdtP.BackColor = BackColor
		End If
		
		' A pending negative span, set by BtnAdd, BtnDel or Chk2P, is clamped into range here and
		' stored as positive.
		If Pcur < 0 Then
			Pcur = -Pcur
			If Pcur < Plow Then Pcur = Plow
			If Pcur > Phigh Then Pcur = Phigh
			floors(floor, 1) = Pcur
		End If
	End Sub
	
	Private Sub MinMaxK()
		Dim wSpk As Short
		
		' A product that no case matches keeps its previous limit values.
		Select Case prod
			Case "KS"
				rmin = 2400
				rmax = 4800
				' The run size in CurrentRun(2) chooses between the two Pdelta values.
				If CurrentRun(2) <= 400 Then
					Pdelta = 865
				Else
					Pdelta = 763
				End If
				Pmin1 = 450 + Pdelta
				' With Pmin1 equal to Pmax1, MinMaxP produces equal bounds, so the span field
				' becomes read-only.
				Pmax1 = Pmin1
				Pdef = Pmin1
			Case "KT"
				Pdelta = 600
				Pmin1 = 1000
				Pmax1 = 1200
				Pdef = 1000
				' wSpk depends on the model and size: 650 by default, and for KTC at size 2000 or
				' more, 750, or 950 from size 4000.
				If ChkSpk.Checked Then
					wSpk = 650
					If CurrentRun(1) = "KTC" And CurrentRun(2) >= 2000 Then
						If CurrentRun(2) >= 4000 Then
							wSpk = 950
						Else
							wSpk = 750
						End If
					End If
					If Opt1.Checked Then
						rmin = wSpk + 2400
						rmax = 5200
						' For example, with wSpk 650 the default is 325 + 100 + 600 = 1025.
						Pdef = wSpk / 2 + 100 + Pdelta
					Else
						rmin = 2500
						rmax = 4000
						' With Spk and Opt2, the minimum span is half of wSpk, for example 325.
						Pmin1 = wSpk / 2
					End If
				Else
					If Opt1.Checked Then
						rmin = 2600
						rmax = 5200
					Else
						rmin = 2500
						rmax = 4000
					End If
				End If
			Case "KV"
				rmin = 2500
				rmax = 4000
				Pdelta = 0
				Pmin1 = 1400
				Pmax1 = 2000
				Pdef = 1700
				Pmin2 = 800
				Pmax2 = 1200
				Pdef2 = 1000
			Case "KH"
				rmin = 2570
				rmax = 4200
				Pdelta = -1230
				Pmin1 = 820
				Pmax1 = Pmin1
				Pdef = Pmin1
			Case "KR"
				Pdelta = 0
				' With Spk, Pmin1 is 425 and Pmax1 is 3000 - 425 - 200 = 2375. Without it, Pmin1
				' is 200 and Pmax1 is 2600.
				If ChkSpk.Checked Then wSpk = 650 Else wSpk = 200
				Pmin1 = wSpk / 2 + 100 + Pdelta
				Pmax1 = 3000 - Pmin1 - 200
				Pdef = 1000
				rmin = 2500
				rmax = 5000
		End Select
	End Sub
	
	Private Sub Enbl2P()
		Dim Hcur, Hbelow, m2, Plow, PmaxH, PminH, Pup, dn As Short
		Dim bEnable As Boolean
		
		If Not Chk2P.Visible Then Exit Sub
		Hcur = floors(floor, 0)
		If floor > 0 Then
			Hbelow = floors(floor - 1, 0)
			dn = floors(floor - 1, 1) + floors(floor - 1, 2)
		End If
		Pup = 0
		If floor < nfloor Then Pup = floors(floor + 1, 1)
		' A floor that already has a second span keeps the box enabled so it can be unchecked.
		If floors(floor, 2) > 0 Then
			bEnable = True
		Else
			' With no height entered yet, bEnable stays False.
			If Hcur > 0 Then
				If floor = 0 Then
					If floor < nfloor Then
						' m2 is the height left for the double span. Example for KV floor 0 alone,
						' with Hcur 2000, Pmax1 2000 and Pdelta 0: m2 is 4000, and since 3000 >=
						' 2500 the box is enabled.
						m2 = Hcur + Pup - Pdelta
					Else
						m2 = Hcur + Pmax1 - Pdelta
					End If
				Else
					' Repeats MinMaxP's single-span window for this floor, then tests it against
					' the double-span range.
					If floor = 1 Then
						Plow = rmin - Hbelow + Pdelta
						m2 = rmax - Hbelow + Pdelta
					Else
						Plow = rmin + dn - Hbelow
						m2 = rmax + dn - Hbelow
					End If
					If floor < nfloor Then
						PminH = Hcur + Pup - rmax
						If PminH > Plow Then Plow = PminH
						PmaxH = Hcur + Pup - rmin
						If PmaxH < m2 Then m2 = PmaxH
					End If
					' No span fits within Pmin2..Pmax2, so bEnable stays False.
					If Plow > Pmax2 Or m2 < Pmin2 Then GoTo Fin
					' Takes the smallest allowed double span, and m2 becomes the height remaining
					' after it.
					If Plow < Pmin2 Then Plow = Pmin2
					If floor < nfloor Then
						m2 = Hcur + Pup - Plow
					Else
						m2 = Hcur + Pmax1 - Plow
					End If
				End If
				' The 1000 matches the second span that chk2P_CheckedChanged stores, and what
				' remains must still reach rmin.
				bEnable = (m2 - 1000) >= rmin
			End If
		End If
		
Fin:
		Chk2P.Enabled = bEnable
	End Sub
	
	''' <summary>
	''' k selects what is stored: 0 stores the height, 1 stores the span, and -1 stores nothing. A
	''' height store can raise k to 1 so the span is stored in the same pass. Returns False without
	''' checking anything when no floor is selected or bRecurs is set.
	''' </summary>
	Private Function VerifHP(ByRef k As Short) As Boolean
		Dim nDec, vmax, vmin, Hcur, Pcur, idx, wSpk As Short
		Dim OK, OK_j As Boolean
		
		If floor < 0 Or bRecurs Then Exit Function
		' Bounds come back from the labels written by MinMaxH. Val reads the leading number, and
		' the +1 or -1 undoes the exclusive display.
		vmin = Val(TxtMinH.Text) + 1
		vmax = Val(Mid(TxtMaxH.Text, 3)) - 1
		If prod = "KS" Then nDec = 5 Else nDec = 0
		OK = VerifEdt(EdtH, vmin, vmax, nDec)
		If k = 0 And OK Then
			Hcur = Val(EdtH.Text)
			floors(floor, 0) = Hcur
			' Updates the height column of the mirrored list row.
			idx = listFloor.Items.Count - 1 - floor
			listFloor.Items(idx).SubItems(1).Text = Format(Hcur, "0")
			' For KS with a fixed span, the displayed span is stored too.
			If prod = "KS" And EdtP.ReadOnly Then
				k = 1
			End If
			If prod = "KT" And ChkSpk.Checked Then 'on ajuste la portée courante
				wSpk = 650
				If CurrentRun(1) = "KTC" And CurrentRun(2) >= 2000 Then
					If CurrentRun(2) >= 4000 Then
						wSpk = 950
					Else
						wSpk = 750
					End If
				End If
				Pcur = Pdef
				If Opt1.Checked Then
					' Example with wSpk 650 and Pdelta 600: Opt1 raises the span to at least 1025.
					' With Opt2 and Hcur 3500, the maximum is 3500 - 325 - 2300 + 600 = 1475.
					vmin = wSpk / 2 + 100 + Pdelta
					If Pcur < vmin Then Pcur = vmin
				Else
					vmax = Hcur - wSpk / 2 - 2300 + Pdelta
					If Pcur > vmax Then Pcur = vmax
				End If
				EdtP.Text = Pcur
				k = 1
			End If
		End If
		vmin = Val(TxtMinP.Text) + 1
		vmax = Val(Mid(TxtMaxP.Text, 3)) - 1
		OK_j = VerifEdt(EdtP, vmin, vmax, nDec)
		If k = 1 And OK_j Then
			Pcur = Val(EdtP.Text)
			floors(floor, 1) = Pcur
		End If
		
		' BtnAdd needs a valid top-floor height and fewer than 50 floors above floor 0. BtnOK also
		' needs at least two floors and a top-floor span.
		BtnAdd.Enabled = (OK And OK_j And nfloor < 50 And floors(nfloor, 0) > 0)
		BtnOK.Enabled = (OK And OK_j And nfloor > 0 And floors(nfloor, 0) > 0 And floors(nfloor, 1) > 0)
		VerifHP = (OK And OK_j)
	End Function
	
	Private Sub EdtH_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EdtH.TextChanged
		If bRecurs Or floor < 0 Then Exit Sub
		' The order matters. Storing the height first lets MinMaxP and Enbl2P see it, and the
		' final pass revalidates both fields against the new bounds.
		VerifHP(0)
		MinMaxP()
		Enbl2P()
		VerifHP(-1)
	End Sub
	
	Private Sub EdtP_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EdtP.TextChanged
		If bRecurs Then Exit Sub
		VerifHP(1)
		' The height range depends on the floor's own span through m2PC, so it is recomputed after
		' the span is stored.
		MinMaxH()
		VerifHP(-1)
	End Sub
	
	Private Sub BtnAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnAdd.Click
		Dim n, h As Short
		Dim tableau(4) As String
		Dim msg As String
		
		' The second floor gets the default span. Later floors copy the height and span of the
		' selected floor if it is above 0, or else of the previous top floor. The span is negated
		' so MinMaxP re-clamps it for its new position. Example: adding floor 1 for KV stores
		' -1700.
		nfloor = nfloor + 1
		If nfloor > 1 Then
			n = nfloor - 1
		Else
			n = -1
		End If
		If floor > 0 Then n = floor
		If n >= 0 Then
			floors(nfloor, 0) = floors(n, 0)
			floors(nfloor, 1) = -floors(n, 1)
		Else
			If Chk2PG.Checked Then
				floors(nfloor, 1) = -Pdef2
			Else
				floors(nfloor, 1) = -Pdef
			End If
		End If
		
		msg = GetMsg(2114)
		Format1(msg, CStr(nfloor))
		tableau(0) = msg
		' Inserted at row 0 because the top floor is listed first. Selecting it loads the new
		' floor into the fields.
		listFloor.Items.Insert(0, New ListViewItem(tableau))
		
		h = floors(nfloor, 0)
		If h > 0 Then listFloor.Items(0).SubItems(1).Text = Format(h, "0")
		listFloor.Items(0).Selected = True
		EdtH.SelectionStart = 0
		EdtH.SelectionLength = Len(EdtH.Text)
		
		' The options that drive MinMaxK are locked while more than one floor exists. BtnDel
		' re-enables them when nfloor returns to 0.
		If prod = "KT" Then
			Opt1.Enabled = False
			Opt2.Enabled = False
			ChkSpk.Enabled = False
		End If
		If prod = "KR" Then
			ChkSpk.Enabled = False
		End If
	End Sub
	
	Private Sub BtnDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnDel.Click
		Dim n As Short
		
		For n = 0 To 2
			floors(nfloor, n) = 0
		Next n
		nfloor = nfloor - 1
		' The new top floor has no floor above any more, so its span is made pending again for
		' MinMaxP to re-clamp.
		floors(nfloor, 1) = -floors(nfloor, 1)
		' BtnDel is enabled only when the top floor is selected, and that floor is list row 0.
		n = listFloor.SelectedIndices(0)
		listFloor.Items.RemoveAt(n)
		If n > 0 Then n = n - 1
		listFloor.Items(n).Selected = True
		
		If prod = "KT" Then
			Opt1.Enabled = (nfloor = 0)
			Opt2.Enabled = (nfloor = 0)
			ChkSpk.Enabled = (nfloor = 0)
		End If
		If prod = "KR" Then
			ChkSpk.Enabled = (nfloor = 0)
		End If
	End Sub
	
	Private Sub chk2P_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Chk2P.CheckedChanged
		Dim n As Short
		Dim [lib] As String
		If bRecurs Then Exit Sub
		
		If Chk2P.Checked Then
			[lib] = "X"
			' The second span is fixed at 1000, and the span resets to the pending default for the
			' new range. Writing EdtP with bRecurs off then stores it through EdtP_TextChanged.
			floors(floor, 2) = 1000
			floors(floor, 1) = -Pdef2
		Else
			[lib] = ""
			floors(floor, 2) = 0
			floors(floor, 1) = -Pdef
		End If
		MinMaxP()
		EdtP.Text = Format(floors(floor, 1), "0")
		VerifHP(-1)
		n = listFloor.Items.Count - 1 - floor
		' Column 2 of the list row marks floors that have a second span.
		listFloor.Items(n).SubItems(2).Text = [lib]
	End Sub
	
	Private Sub chk2PG_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Chk2PG.CheckedChanged
		If b2PGinv Then
			If Chk2PG.Checked Then
				Pdelta = -2 * Pdelta
			Else
				Pdelta = -Pdelta / 2
			End If
		Else
			' When the double span is fixed, the height is prefilled under bRecurs. VerifHP(0)
			' below then validates and stores it.
			If Chk2PG.Checked And Pmin2 = Pmax2 Then
				bRecurs = True
				EdtH.Text = Format(Pdelta - Pmin2, "0")
				bRecurs = False
			End If
		End If
		MinMaxH()
		' An invalid height after the change clears floor 0's stored height and its list cell.
		If Not VerifHP(0) Then
			floors(0, 0) = 0
			listFloor.Items(listFloor.Items.Count - 1).SubItems(1).Text = ""
			BtnAdd.Enabled = False
		End If
	End Sub
	
	Private Sub ChkSpring_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkSpring.CheckedChanged
		If ChkCantilever.Visible Then
			' The cantilever option follows the spring option and is usable only while spring is
			' checked.
			ChkCantilever.Checked = ChkSpring.Checked
			ChkCantilever.Enabled = ChkSpring.Checked
		End If
	End Sub
	
	Private Sub ChkFeeder_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkFeeder.CheckedChanged
		' Shows or hides the span field according to the feeder option.
		MinMaxP()
	End Sub
	
	Private Sub Opt1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Opt1.CheckedChanged
		' Limits change with the option, so MinMaxK, MinMaxH and VerifHP run in that order. Only
		' floor 0 is cleared, because the options are locked once more floors exist.
		MinMaxK()
		MinMaxH()
		If Not VerifHP(0) And listFloor.Items.Count > 0 Then
			floors(0, 0) = 0
			listFloor.Items(listFloor.Items.Count - 1).SubItems(1).Text = ""
		End If
	End Sub
	
	Private Sub Opt2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Opt2.CheckedChanged
		Call Opt1_CheckedChanged(Opt1, New System.EventArgs())
	End Sub
	
	Private Sub ChkSpk_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ChkSpk.CheckedChanged
		' Spk changes wSpk in MinMaxK, so it reuses the option handler.
		If prod = "KT" Or prod = "KR" Then Call Opt1_CheckedChanged(Opt1, New System.EventArgs())
	End Sub
	
	Private Sub BtnNinv_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnNinv.CheckedChanged
		ClickNinv(Me, 0)
	End Sub
	
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		bSpk = ChkSpk.Visible And ChkSpk.Checked
		If (prod = "KT" Or prod = "KR") And bSpk Then
			' Choosing Cancel leaves the dialog open with nothing captured.
			If MsgBox(GetMsg(1446) & vbCr & GetMsg(1447), MsgBoxStyle.OkCancel, "GaltaZo") = MsgBoxResult.Cancel Then Exit Sub
		End If
		
		' Each flag requires its control to be visible, so options hidden for this product read as
		' False.
		b2PG = Chk2PG.Visible And Chk2PG.Checked
		bSpring = ChkSpring.Visible And ChkSpring.Checked
		bCantilever = ChkCantilever.Visible And ChkCantilever.Checked
		bOpt1 = Opt1.Visible And Opt1.Checked
		bOpt2 = Opt2.Visible And Opt2.Checked
		bFeeder = ChkFeeder.Visible And ChkFeeder.Checked
		
		DlgRet = 1
		Close()
	End Sub
	
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		DlgRet = 2
		Close()
	End Sub
	
	Public Sub InsertRising()
		Dim j, n, h, m, jlast, xSupp, Hcur, nSupp As Short
		Dim dev, riser, jct, vProp, vOpt As Object
		Dim OK, binv, bSilo As Boolean
		
		bSilo = False
		If prod = "KS" Then
			' When the KS_STEP property is 0, the part index used below is 7 instead of 4.
			If GetProp(CurrentRun(0), "KS_STEP", vProp) Then bSilo = vProp = 0
		End If
		' If preparation fails, the junction state is reset and DlgRet becomes 2, so nothing is
		' inserted.
		If Not PreInsertDev3D(New Object() {6656S}, 1, 32) Then
			DlgVar = Nothing
			ClickJct(Me, 1)
			ClickNinv(Me, 1)
			DlgRet = 2
			Exit Sub
		End If
		
		jlast = nfloor
		m = 6656
		If prod = "KT" Then
			If ChkPLUG1.Checked Then
				m = m + 192
			Else
				m = m + 96
			End If
		End If
		If prod = "KH" Then
			UCS("ROTX", Nothing, Nothing, PI)
			m = m + 32
			jlast = jlast - 1
		End If
		' KS, KT, KR and KH stop the loop one floor below the top.
		If prod = "KS" Or prod = "KT" Or prod = "KR" Then jlast = jlast - 1 Else FindUdev(m, Nothing)
		DlgVar = New Object() {m, 200S, 0, 0, 208S, 1, 0}
		ClickJct(Me, 1)
		ClickNinv(Me, 1)
		' riser is the template after ClickJct and ClickNinv have adjusted it. riser(2) is later
		' used as the UCS advance.
		riser = DlgVar
		OK = FindParam(JCTS, riser, vProp, vOpt)
		If OK Then jct = New Object() {0, JCTS, vProp, vOpt}
		' And binds tighter than Or, so this reads (b2PG And b2PGinv) Or KT Or KH.
		binv = b2PG And b2PGinv Or prod = "KT" Or prod = "KH"
		
		' Floor 0's span slot now holds Pdelta, so the per-floor formulas below subtract the
		' offset at j = 0.
		floors(0, 1) = Pdelta
		For j = 0 To jlast
			xSupp = 0
			h = 0
			' The second span is inserted first and the origin is moved past it. h starts negative
			' so the main riser excludes that length, and xSupp becomes negative so a support is
			' placed.
			If prod = "KV" And floors(j, 2) > 0 Then
				riser(2) = floors(j, 2)
				riser(4) = 1S
				UCS("PUSH", Nothing, Nothing, Nothing)
				InsertDev3D(riser, binv)
				UCS("POP", Nothing, Nothing, Nothing)
				UCS("TRANSX", riser(2), Nothing, Nothing)
				h = -riser(2)
				xSupp = h + 500
			End If
			
			If prod = "KS" Then
				Hcur = floors(j, 0)
				If j = 0 Then
					h = Hcur + 450
				Else
					' Example: Hcur 3000 gives 2000, Hcur 2800 gives 1500, and Hcur 3400 gives
					' 2500.
					If Hcur >= 3400 Then
						h = Hcur - 2500
					Else
						h = Hcur - 2000
					End If
					If Hcur < 2900 Then h = Hcur - 1500
				End If
				If bSilo Then n = 7 Else n = 4
				dev = New Object() {7680S + n, 200S, h, 0, 128S, h - 450, 0, 208S, 1, 1}
				InsertDev3D(dev, binv)
				' Chooses the support variant: 2 on floor 0 without spring, 1 for heights above
				' 3500, and otherwise none.
				If j = 0 And Not bSpring Then
					n = 2
					h = -h + 65
				ElseIf Hcur > 3500 Then
					n = 1
					h = -700
				Else
					n = 0
				End If
				If n > 0 Then
					dev = New Object() {23552S + n}
					FindUdev(CShort(23552 + n), dev)
					UCS("PUSH+TRANSX", h, Nothing, Nothing)
					InsertDev3D(dev, binv)
					UCS("POP", Nothing, Nothing, Nothing)
				End If
				If bSpk Then
					dev = New Object() {21505S}
					FindUdev(21505S, dev)
					InsertDev3D(dev, binv)
				End If
				riser(0) = 6664S
				' The next riser's length uses the same height thresholds, applied to the floor
				' above.
				If floors(j + 1, 0) >= 3400 Then
					h = 2500
				Else
					h = 2000
				End If
				If floors(j + 1, 0) < 2900 Then
					h = 1500
					If CurrentRun(2) <= 400 Then riser(0) = 6147S
				End If
			End If
			
			If prod = "KT" Then
				Hcur = floors(j, 0)
				If j = 0 Then
					h = Hcur + floors(j + 1, 1) - Pdelta
				Else
					h = Hcur + floors(j + 1, 1) - floors(j, 1) - 2000
				End If
				' With Opt1, a section of length h is inserted and the origin moved past it,
				' leaving a riser of 2000. With Opt2, a single riser of h + 2000 is used.
				If bOpt1 Then
					dev = New Object() {5639S, 200S, h, 0, 208S, 1, 1}
					UCS("PUSH", Nothing, Nothing, Nothing)
					InsertDev3D(dev, binv)
					UCS("POP", Nothing, Nothing, Nothing)
					UCS("TRANSX", dev(2), Nothing, Nothing)
					h = 2000
				Else
					h = h + 2000
				End If
			End If
			
			If prod = "KR" Then
				Hcur = floors(j, 0)
				If j = 0 Then
					h = Hcur + floors(j + 1, 1) - Pdelta
					m = h
				Else
					h = Hcur + floors(j + 1, 1) - floors(j, 1)
				End If
				' Heights over 3000 are split into a first section and 2500. For example, 3800
				' becomes 1300 and then 2500.
				If h > 3000 Then
					m = h - 2500
					dev = New Object() {5639S, 200S, m, 0, 208S, 1, 1}
					If OK Then dev = AddOptionsParam(dev, jct)
					UCS("PUSH", Nothing, Nothing, Nothing)
					InsertDev3D(dev, binv)
					UCS("POP", Nothing, Nothing, Nothing)
					UCS("TRANSX", dev(2), Nothing, Nothing)
					h = h - m
				End If
			End If
			
			' From here, a nonzero m selects the support part.
			m = 0
			If j < nfloor Then
				If prod <> "KS" And prod <> "KT" And prod <> "KR" Then
					h = h + floors(j, 0) + floors(j + 1, 1) - floors(j, 1)
				End If
			Else
				' Top floor: the remaining height must reach 1000 for KV or rmin otherwise. KV
				' falls back to a 350 riser. If the height is still too short, a message is shown
				' and no riser is inserted.
				Hcur = h + floors(j, 0) - floors(j, 1) + Pdelta
				If prod = "KV" Then
					h = 1000
				Else
					h = rmin
				End If
				If Hcur < h Then
					If prod = "KV" Then
						h = 350
						riser(0) = 5639S
					End If
					If Hcur < h Then
						MsgBox(GetMsg(2180), MsgBoxStyle.Exclamation, "GaltaZo")
						h = 0
					End If
				End If
			End If
			
			If h > 0 Then
				riser(2) = h
				riser(4) = 208S
				'Cas particuliers
				If prod = "KS" And (h = 2500 Or h = 2000 Or h = 1500) Then riser(4) = 1S
				If prod = "KT" And h = 2000 Then riser(4) = 1S
				If prod = "KV" And (h = 3000 Or h = 2000 Or h = 1000) Then riser(4) = 1S
				' KH picks the riser code by position: +64 on the bottom floor, +128 on the last
				' floor, and +32 between.
				If prod = "KH" Then
					If bFeeder Then m = 8192S Else m = 6656S
					If j = 0 Then
						m = m + 64
						nSupp = 1
					ElseIf j = jlast Then
						m = m + 128
						nSupp = 3
					Else
						m = m + 32
						nSupp = 2
					End If
					FindUdev(m, Nothing)
					riser(0) = m
					xSupp = -600
					' This presets the part so the support block below uses 23552 + nSupp instead of
					' its default.
					m = 23552S + nSupp
				End If
				If prod = "KR" Then
					riser(0) = 5632S
					If h = 4000 Then riser(4) = 1S
				End If
				
				UCS("PUSH", Nothing, Nothing, Nothing)
				InsertDev3D(riser, binv)
				' The KS Spk part is placed at the riser's start, inside the PUSH and POP.
				If prod = "KS" And bSpk And j < jlast Then
					dev = New Object() {21505S}
					FindUdev(21505S, dev)
					InsertDev3D(dev, binv)
				End If
				UCS("POP", Nothing, Nothing, Nothing)
				If (prod = "KT" Or prod = "KR") And bSpk Then
					dev = New Object() {22529S}
					FindUdev(22529S, dev)
					' Example for KT: h 3000 with a span above of 1000 gives an offset of 3000 -
					' 1000 - 100 - 1400 = 500.
					m = h - floors(j + 1, 1) - 100
					If prod = "KT" Then m = m - 1400
					UCS("PUSH+TRANSX", m, Nothing, Nothing)
					InsertDev3D(dev, binv)
					UCS("POP", Nothing, Nothing, Nothing)
					' m held the barrier's offset; cleared so the support below gets its default part.
					m = 0
				End If
				If prod = "KV" And riser(0) = 5639S Then
					dev = New Object() {21505S}
					FindUdev(21505S, dev)
					UCS("PUSH+ROTX", Nothing, 180, Nothing)
					UCS("ROTZ", Nothing, 180, Nothing)
					InsertDev3D(dev, binv)
					UCS("POP", Nothing, Nothing, Nothing)
				End If
				' Advances the origin by the riser length so the next floor starts at its top.
				UCS("TRANSX", h, Nothing, Nothing)
				If prod = "KS" Then
					If bSpring Then
						xSupp = -h - 250
					Else
						xSupp = -165S
					End If
				End If
				If prod = "KT" Then xSupp = -1150S
				If prod = "KV" Then xSupp = -h + 500
			End If
			
			' A negative xSupp places a support behind the current origin.
			If xSupp < 0 Then
				If m = 0 Then
					m = 23553S
					If bSpring Then m = 23555S
				End If
				dev = New Object() {m}
				FindUdev(m, dev)
				UCS("PUSH+TRANSX", xSupp, Nothing, Nothing)
				' The extra copy sits 188 below in Z, and the origin is raised 188 before the main
				' copy. The outer POP restores both.
				If bDbl Then
					UCS("PUSH+TRANSZ", -188, Nothing, Nothing)
					InsertDev3D(dev, binv)
					UCS("POP", Nothing, Nothing, Nothing)
					UCS("TRANSZ", 188, Nothing, Nothing)
				End If
				InsertDev3D(dev, binv)
				If bCantilever Then
					dev = New Object() {23556S}
					FindUdev(23556S, dev)
					InsertDev3D(dev, binv)
					dev = New Object() {23557S}
					FindUdev(23557S, dev)
					InsertDev3D(dev, binv)
				End If
				UCS("POP", Nothing, Nothing, Nothing)
			End If
		Next j
		
		' Adds a final part for every product except KR, then ends the insertion session that
		' began with PreInsertDev3D.
		dev = New Object() {3584S}
		If prod <> "KR" Then InsertDev3D(dev, binv)
		PreInsertDev3D(Nothing, 2, 0)
	End Sub
End Class
