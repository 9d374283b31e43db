' Dialog that creates or edits a named run record stored under the "Run" key through GetXRecord,
' AddXRecord and ModifyXRecord. On load, DlgVar selects the mode: an array is a template whose
' name is made unique, a non-empty string names an existing run to edit, and an empty string
' starts a new run. The product, rating, polarity and option lists cascade: each selection handler
' refills the next list, and bStop damps re-entry. OK checks the name and layer and writes the
' record. On an edit it also carries the new name into entities, the RunProp record and the
' current run, then returns the result through DlgVar and DlgRet.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class DlgNewRun
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Holds the name of the run being edited, without any trailing "?". It stays empty in the
	''' other modes, and BtnOK_Click uses that to choose between add and modify.
	''' </summary>
	Dim strModif As String
	''' <summary>
	''' Product code of the loaded record; on OK its first two characters decide whether the RunProp
	''' record survives.
	''' </summary>
	Dim strProd As String
	''' <summary>
	''' Product codes parallel to CbProduct, so combo index i maps to product(i). Load fills at most
	''' 20 slots.
	''' </summary>
	Dim product(20) As String
	''' <summary>
	''' Set while CbPolarity's handler resets CbRating, so the rating and polarity handlers return
	''' early instead of rebuilding their lists again.
	''' </summary>
	Dim bStop As Boolean
	
	Private Sub DlgNewRun_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim en As String = ""
		Dim layer As Autodesk.AutoCAD.Interop.Common.AcadLayer
		Dim i, j, n As Short
		Dim v As Object
		Dim m As Object, b, bArr As Boolean
		
		bStop = False
		' Starts at 3, becomes 2 whenever the loaded record cannot be shown, and becomes 1 only
		' after a successful OK.
		DlgRet = 3
		
		Language.Translate(Me)
		' For a template array, m keeps the array and DlgVar becomes its name element, so the
		' later DlgVar <> "" branch fills the fields from m.
		bArr = (VB.VarType(DlgVar) And VariantType.Array) = VariantType.Array
		If bArr Then
			m = DlgVar
			DlgVar = m(0)
			b = False
			' A blank template name becomes a space so that the fill-in branch below still runs.
			If DlgVar = "" Then DlgVar = " "
			' Tries "A", "A_001" … "A_999" and keeps the first for which GetXRecord returns
			' XREC_NEXIST; if none does, "A_999" is kept.
			For i = 0 To 999
				en = m(0)
				If i > 0 Then en = en & "_" & Format(i, "000")
				If GetXRecord("Run", en, v) = XREC_NEXIST Then
					Exit For
				End If
			Next i
			m(0) = en
		End If
		
		n = 0
		' Lists a product only when its first rating is positive and KVar2 is set or a template
		' was passed; an empty name ends the scan. Example: if products 1 and 3 qualify,
		' product(0) and product(1) hold their codes, and CbProduct shows their GetProdName(en, 2)
		' texts in that order.
		For i = 1 To 20
			If GetProdRating(i, 1) > 0 Then
				en = GetProdName(i, 0)
				If en = "" Then Exit For
				If KVar2 Or bArr Then
					product(n) = en
					CbProduct.Items.Add(GetProdName(en, 2))
					n = n + 1
				End If
			End If
		Next 
		
		' Layers
		CbLayer.Items.Add("L_")
		' Item 0 ("L_") is a placeholder that EdtName_TextChanged rewrites; every layer except
		' DEVSNAP and PLUGSNAP follows it.
		For	Each layer In ThisDrawing.Layers
			If layer.Name <> "DEVSNAP" And layer.Name <> "PLUGSNAP" Then
				CbLayer.Items.Add(layer.Name)
			End If
		Next layer
		
		If DlgVar <> "" Then
			If Not bArr Then
				strModif = DlgVar
				' A trailing "?" leaves the product, rating, polarity, option, plus and layer
				' controls editable; without it they are shown read-only.
				b = (VB.Right(strModif, 1) = "?")
				If b Then strModif = VB.Left(strModif, Len(strModif) - 1)
				' Any non-zero result from GetXRecord ends loading with DlgRet 2.
				If GetXRecord("Run", strModif, m) Then
					DlgRet = 2
					Exit Sub
				End If
				Me.Text = Language.GetMsg(601)
			End If
			
			' Record layout: 0 name, 1 product code, 2 rating, 3 polarity code, 4 option code, 5
			' comment, 6 layer, the same order BtnOK_Click writes.
			EdtName.Text = m(0)
			EdtComment.Text = m(5)
			strProd = m(1)
			
			' Selecting the product fires its handler, which fills CbRating, and each later
			' selection likewise fills the next list, so every search below runs on a list built
			' by the previous one. A value that is not found stops loading with DlgRet 2.
			i = CbProduct.Items.Count - 1
			Do While i >= 0
				If product(i) = m(1) Then
					CbProduct.SelectedIndex = i
					Exit Do
				End If
				i = i - 1
			Loop 
			If CbProduct.SelectedIndex < 0 Then
				DlgRet = 2
				Exit Sub
			End If
			CbProduct.Enabled = b
			
			i = CbRating.Items.Count - 1
			Do While i >= 0
				If Val(CbRating.Items(i)) = m(2) Then
					CbRating.SelectedIndex = i
					Exit Do
				End If
				i = i - 1
			Loop 
			If CbRating.SelectedIndex < 0 Then
				DlgRet = 2
				Exit Sub
			End If
			CbRating.Enabled = b
			
			i = CbPolarity.Items.Count - 1
			Do While i >= 0
				If Val(GetItemData(CbPolarity, i)) = m(3) Then
					CbPolarity.SelectedIndex = i
					Exit Do
				End If
				i = i - 1
			Loop 
			If CbPolarity.SelectedIndex < 0 Then
				DlgRet = 2
				Exit Sub
			End If
			CbPolarity.Enabled = b
			
			i = CbOption1.Items.Count - 1
			Do While i >= 0
				If Val(GetItemData(CbOption1, i)) = m(4) Then
					CbOption1.SelectedIndex = i
					Exit Do
				End If
				i = i - 1
			Loop 
			If CbOption1.SelectedIndex < 0 Then
				DlgRet = 2
				Exit Sub
			End If
			CbOption1.Enabled = b And (CbOption1.Items.Count > 1)
			
			If ChkPlus.Visible Then
				If strProd.StartsWith("KT") Then
					' Ticks the box when the stored step property equals 0. A template is looked
					' up under its original name in DlgVar, an edit under m(0).
					If GetProp(If(bArr, DlgVar, m(0)), "KT_ED_STEP", v) Then
						ChkPlus.Checked = (v = 0)
					End If
				End If
				If strProd.StartsWith("KS") Then
					If GetProp(If(bArr, DlgVar, m(0)), "KS_STEP", v) Then
						ChkPlus.Checked = (v = 0)
					End If
				End If
				ChkPlus.Enabled = b
			End If
			
			' A template keeps its layer derived from the name, and OK waits for the name handler.
			If Not bArr Then
				CbLayer.Text = m(6)
				CbLayer.Enabled = b
				BtnOK.Enabled = True
			End If
		Else
			' A new run gets the first letter A–Z for which GetXRecord returns XREC_NEXIST; if
			' none does, the name stays empty and OK stays disabled.
			For i = 65 To 90
				If GetXRecord("Run", Chr(i), m) = XREC_NEXIST Then
					Exit For
				End If
			Next i
			If i <= 90 Then
				EdtName.Text = Chr(i)
				EdtName.SelectionStart = 0
				EdtName.SelectionLength = 50
			End If
		End If
		EdtName.Focus()
	End Sub
	
	Private Sub EdtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtName.TextChanged
		' Blocks the re-entry caused by assigning EdtName.Text and CbLayer.Text inside this
		' handler.
		Static bInside As Boolean = False
		Dim e, a As String
		Dim p, t As Short
		
		If bInside Then Exit Sub
		bInside = True
		
		e = LTrim(EdtName.Text)
		EdtName.Text = e
		' While the layer is editable, it follows the name: "L_" plus the trimmed name with spaces
		' turned into underscores, so "Run 2 a" gives "L_Run_2_a". An empty name clears both the
		' layer text and item 0.
		If CbLayer.Enabled Then
			a = ""
			e = RTrim(e)
			If e <> "" Then
				a = "L_" & e
				p = InStr(1, a, " ")
				Do While p > 0
					a = VB.Left(a, p - 1) & "_" & Mid(a, p + 1)
					p = InStr(p, a, " ")
				Loop 
			End If
			CbLayer.Text = a
			CbLayer.Items.Item(0) = a
		End If
		BtnOK.Enabled = (e <> "") And (CbProduct.SelectedIndex >= 0)
		bInside = False
	End Sub
	
	Private Sub CbProduct_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbProduct.SelectedIndexChanged
		Dim i, j As Short
		Dim en As String
		
		i = CbProduct.SelectedIndex
		If i < 0 Or bStop Then Exit Sub
		en = product(i)
		
		' Polarities depend on the rating, so they are cleared too. Up to 20 ratings are added
		' until GetProdRating returns 0.
		CbPolarity.Items.Clear()
		CbRating.Items.Clear()
		For j = 1 To 20
			i = GetProdRating(en, j)
			If i = 0 Then Exit For
			CbRating.Items.Add(Str(i) & " A")
		Next j
		CbRating.Enabled = True
		' Selecting the first rating fires CbRating_SelectedIndexChanged, which rebuilds the
		' polarities.
		CbRating.SelectedIndex = 0
		ChkPlus.Visible = (en = "KSAnew" Or en = "KSC")
		BtnOK.Enabled = (EdtName.Text <> "")
	End Sub
	
	Private Sub CbRating_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbRating.SelectedIndexChanged
		Dim en As String
		Dim i, j, k As Short
		Dim rVal, pVal, pol As Short
		
		i = CbProduct.SelectedIndex
		If i < 0 Or bStop Then Exit Sub
		en = product(i)
		
		i = CbRating.SelectedIndex
		If i >= 0 Then
			rVal = Val(CbRating.Items(i))
			' The previous polarity code is read before the list is cleared so it can be selected
			' again.
			pol = CbPolarity.SelectedIndex
			If pol >= 0 Then
				pol = Val(GetItemData(CbPolarity, pol))
			End If
			pVal = -1
			CbPolarity.Items.Clear()
			For j = 1 To 20
				i = GetProdPol(en, rVal, j)
				If i = 0 Then Exit For
				If i <> GRAYED Then
					CbPolarity.Items.Add(GetPolName(i, en))
					SetItemData(CbPolarity, CStr(i))
					' Keeps the earlier polarity if it is still offered, else the first code 4,
					' else the first entry. A 0 ends the list and GRAYED skips an entry.
					If i = pol Or (i = 4 And pVal < 0) Then
						pVal = CbPolarity.Items.Count - 1
					End If
				End If
			Next j
			CbPolarity.Enabled = True
			
			If pVal < 0 Then pVal = 0
			' Fires CbPolarity_SelectedIndexChanged, which rebuilds the options.
			CbPolarity.SelectedIndex = pVal
		End If
	End Sub
	
	Private Sub CbPolarity_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbPolarity.SelectedIndexChanged
		Dim en As String
		Dim i, j, k As Short
		Dim rVal, pVal, opt, oVal As Short
		
		i = CbProduct.SelectedIndex
		If i < 0 Or bStop Then Exit Sub
		en = product(i)
		
		i = CbRating.SelectedIndex
		If i < 0 Then Exit Sub
		rVal = Val(CbRating.Items(i))
		
		i = CbPolarity.SelectedIndex
		If i < 0 Then Exit Sub
		pVal = Val(GetItemData(CbPolarity, i))
		
		' The previous option code is kept and reselected if it is still offered; otherwise the
		' first option is used.
		opt = CbOption1.SelectedIndex
		If opt >= 0 Then
			opt = Val(GetItemData(CbOption1, opt))
		End If
		oVal = -1
		CbOption1.Items.Clear()
		For j = 1 To 20
			i = GetProdOpt(en, rVal, pVal, j)
			If i = 0 Then Exit For
			If i <> GRAYED Then
				CbOption1.Items.Add(GetOptName(i))
				SetItemData(CbOption1, CStr(i))
				If i = opt Then
					oVal = CbOption1.Items.Count - 1
				End If
			End If
		Next j
		CbOption1.Enabled = (CbOption1.Items.Count > 1)
		
		If oVal < 0 Then oVal = 0
		CbOption1.SelectedIndex = oVal
		
		' For KTA the ratings are rebuilt for the chosen polarity: polarity 6 keeps 2500 and 3200,
		' polarity 8 keeps only 2500, and other codes keep all. Example: polarity 8 with rating
		' 3200 leaves only 2500, selected at index 0; bStop stops that change from running the
		' rating handler.
		If en = "KTA" Then
			opt = rVal
			oVal = -1
			CbRating.Items.Clear()
			For j = 1 To 20
				rVal = GetProdRating(en, j)
				If rVal = 0 Then Exit For
				If (pVal <> 6 Or rVal = 2500 Or rVal = 3200) And (pVal <> 8 Or rVal = 2500) Then
					CbRating.Items.Add(Str(rVal) & " A")
					If rVal = opt Then
						oVal = CbRating.Items.Count - 1
					End If
				End If
			Next j
			If oVal < 0 Then oVal = 0
			bStop = True
			CbRating.SelectedIndex = oVal
			bStop = False
		End If
	End Sub
	
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		Dim Name, s, camt, c, chars As String
		Dim prodt, Rat, pola As Short
		Dim opt1, i, j, k As Short
		Dim mRun As Object, v As Object
		Dim st As Autodesk.AutoCAD.Interop.AcadSelectionSet
		
		Name = Trim(EdtName.Text)
		If Name = "" Then
			EdtName.Focus()
			Exit Sub
		End If
		
		prodt = CbProduct.SelectedIndex
		If prodt < 0 Then
			CbProduct.Focus()
			Exit Sub
		End If
		camt = Trim(EdtComment.Text)
		
		s = product(prodt)
		Rat = Val(CbRating.Items(CbRating.SelectedIndex))
		pola = Val(GetItemData(CbPolarity, CbPolarity.SelectedIndex))
		opt1 = Val(GetItemData(CbOption1, CbOption1.SelectedIndex))
		
		' Checks the name, then the trimmed layer text, against these characters and the double
		' quote. The first hit shows message 691 and focuses the field that holds it.
		chars = "<>/\:?*|,`" & Chr(34)
		c = Name
		For j = 0 To 1
			For i = Len(chars) To 1 Step -1
				If InStr(1, c, Mid(chars, i, 1)) Then
					MsgBox(Language.GetMsg(691), MsgBoxStyle.OkOnly, "GaltaZo")
					If j = 0 Then
						EdtName.Focus()
						EdtName.SelectionStart = 0
						EdtName.SelectionLength = 50
					Else
						CbLayer.Focus()
						CbLayer.SelectionStart = 0
						CbLayer.SelectionLength = 50
					End If
					Exit Sub
				End If
			Next i
			c = Trim(CbLayer.Text)
		Next j
		
		mRun = New Object() {Name, s, Rat, pola, opt1, camt, c}
		If strModif = "" Then
			' When AddXRecord returns 0, any RunProp record already under the new name is removed.
			j = AddXRecord("Run", Name, mRun)
			If j = 0 Then DelXRecord("RunProp", Name)
		Else
			' Replaces the record stored under the old name; the follow-up updates run only when
			' ModifyXRecord returns 0.
			j = ModifyXRecord("Run", strModif, mRun)
			If j = 0 Then
				' Entities of the old run in the DEV, DEVLABEL, LABEL and BOM groups get the new
				' name.
				st = GetEntities(strModif, "DEV")
				If Not st Is Nothing Then
					UpdateAttRun(Name, st, False)
				End If
				st = GetEntities(strModif, "DEVLABEL")
				If Not st Is Nothing Then
					UpdateAttRun(Name, st, True)
				End If
				st = GetEntities(strModif, "LABEL")
				If Not st Is Nothing Then
					UpdateRunLabel(Name, st, False)
				End If
				st = GetEntities(strModif, "BOM")
				If Not st Is Nothing Then
					UpdateBOM(Name, st)
				End If
				
				If Name <> strModif Then
					DelXRecord("Runprop", Name)
				End If
				' The RunProp record is dropped if the first two product characters changed; if
				' only the name changed, it is renamed through element 0.
				If GetXRecord("RunProp", strModif, v) = 0 Then
					If VB.Left(mRun(1), 2) <> VB.Left(strProd, 2) Then
						DelXRecord("RunProp", strModif)
					Else
						If Name <> strModif Then
							v(0) = Name
							ModifyXRecord("RunProp", strModif, v)
						End If
					End If
				End If
				
				' Keeps the current run pointing at the renamed run.
				If CurrentRun(0) = strModif Then
					SetRun(Name)
				End If
			End If
		End If
		
		' Result 2 shows message 690, any other non-zero result shows 691, and the dialog stays
		' open.
		If j Then
			If j = 2 Then
				j = 690
			Else
				j = 691
			End If
			MsgBox(Language.GetMsg(j), MsgBoxStyle.OkOnly, "GaltaZo")
			EdtName.Focus()
			EdtName.SelectionStart = 0
			EdtName.SelectionLength = 50
			Exit Sub
		End If
		
		If ChkPlus.Visible Then
			camt = ""
			If s.StartsWith("KT") Then camt = "KT_ED_STEP"
			If s.StartsWith("KS") Then camt = "KS_STEP"
			
			If camt <> "" Then
				' Stores the step property as 0 when ticked and as Nothing otherwise, under the
				' new name.
				If ChkPlus.Checked = True Then v = 0 Else v = Nothing
				SetProp(Name, camt, v)
			End If
		End If
		' On success the caller reads the run name from DlgVar and 1 from DlgRet.
		DlgVar = Name
		DlgRet = 1
		Me.Close()
	End Sub
	
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		' Cancel reports 2 without saving anything.
		DlgRet = 2
		Me.Close()
	End Sub
End Class
