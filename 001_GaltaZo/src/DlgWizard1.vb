' Dialog that builds a straight run from a chosen utility, property and unit length, then inserts
' it into the drawing. Load keeps the matching 9-value records from KVar in dims and fills CbUtil.
' Each selection then fills the next list: CbUtil fills CbProp, and CbProp sets index and fills
' CbDev. The length edit, count edit and scroll bar are kept in step under the bRecurs guard. OK
' packs dims(index, 0), the unit length and the count into DlgVar and inserts the device, and a
' sprinkler after it when that box is ticked.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class DlgWizard1
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' One row per kept record, holding KVar(i+1..i+8) of that record; only rows 0 to ndims-1 are
	''' filled.
	''' </summary>
	Dim dims(,) As Short
	Dim ndims As Short
	Dim index As Short
	''' <summary>
	''' Set while one handler writes into another control, so the change events it raises return at
	''' once and do not loop.
	''' </summary>
	Dim bRecurs As Boolean
	Dim bSprinkler As Boolean
	Dim bKR As Boolean
	
	Private Sub DlgWizard1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim p, ndev, code, i, u, k As Short
		Dim msg As String
		Dim offset As Single
		
		' DlgRet stays 3 unless OK sets it to 1 or cancel or a failed pre-insert sets it to 2.
		DlgRet = 3
		
		Call Translate(Me)
		Call RunInCaption(Me)
		
		If CurrentRun(1) <> "KSAnew" Then
			Frame4.Visible = False
			offset = BtnOK.Top - Frame4.Top
			BtnOK.Top = BtnOK.Top - offset
			BtnCancel.Top = BtnCancel.Top - offset
			Me.Height = Me.Height - offset
			bSprinkler = False
		Else
			bSprinkler = True
		End If
		bKR = (VB.Left(CurrentRun(1), 2) = "KR")
		
		Call DisplayJct(Me, False, True)
		
		KVar = CurrentRun(2)
		KVar2 = CurrentRun(3)
		Call Execute("_Straights")
		
		p = 9
		' Records are 9 values long, so 27 values give 3 records and 3 rows of 8 columns.
		ndev = (UBound(KVar) + 1) \ p
		ReDim dims(ndev - 1, p - 2)
		
		ndims = 0
		u = 0
		For i = 0 To UBound(KVar) Step p
			code = KVar(i + 1)
			If code = -1 Then GoTo next_i
			code = code And 32256 'remove variant
			' Masking with 32256 keeps bits 9 to 14 only, so any value in the low 9 bits still
			' matches one of the three accepted codes.
			If code <> 22 * 256 And code <> 24 * 256 And code <> 34 * 256 Then GoTo next_i
			For k = 0 To p - 2
				dims(ndims, k) = KVar(1 + i + k)
			Next k
			If bKR Then
				dims(ndims, 1) = dims(ndims, p - 3)
				' Copies the low 5 bits up into bits 5 to 9, so later masks with 480 see them as
				' the property; low bits of 7 add 224.
				dims(ndims, 0) = dims(ndims, 0) + (dims(ndims, 0) And 31) * 32
			End If
			If dims(ndims, 1) > 0 Or dims(ndims, 2) > 0 Then
				ndims = ndims + 1
				' u holds the last code listed, so consecutive records of one utility give a
				' single CbUtil entry.
				If code <> u Then
					msg = GetMsg(KVar(i))
					CbUtil.Items.Add(msg)
					SetItemData(CbUtil, CStr(code))
					u = code
				End If
			End If
next_i: 
		Next i
		
		CbUtil.SelectedIndex = 0
		
	End Sub
	Private Sub CbUtil_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbUtil.SelectedIndexChanged
		Dim code, i, k, prop, nval As Short
		Dim msg As String
		
		nval = CbUtil.SelectedIndex
		If nval < 0 Then Exit Sub
		k = Val(GetItemData(CbUtil, nval))
		
		index = -1
		nval = 0
		CbProp.Items.Clear()
		For i = 0 To ndims - 1
			code = dims(i, 0)
			' Row 0 of the utility found becomes index, so CbProp_SelectedIndexChanged can read
			' its utility bits.
			If (code And 32256) <> k Then GoTo next_i
			If index < 0 Then index = i
			prop = code And 480
			If prop > 0 Then
				If bKR Then
					If (code And 31) = 7 Then
						msg = "ET"
					Else
						msg = "FT"
					End If
				Else
					' prop is bits 5 to 8, so prop 64 gives 64 \ 32 = 2 and message 1022.
					msg = GetMsg(1020 + prop \ 2 ^ 5)
				End If
				CbProp.Items.Add(msg)
				SetItemData(CbProp, CStr(prop))
				nval = nval + 1
			End If
next_i: 
		Next i
		If nval = 0 Then
			CbProp.Items.Add(GetMsg(1060))
			SetItemData(CbProp, CStr(0))
		End If
		' With one property or none there is nothing to choose, but the single entry is still
		' selected.
		CbProp.Enabled = nval > 1
		
		CbProp.SelectedIndex = 0
		
	End Sub
	Private Sub CbProp_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbProp.SelectedIndexChanged
		Dim j, i, k, nval As Short
		Dim len, valdev, iDevMin As Short
		
		If index < 0 Then Exit Sub
		k = dims(index, 0) And 32256
		
		nval = CbProp.SelectedIndex
		' k is utility bits plus property bits, compared below under mask 32736 (32256 + 480).
		If nval >= 0 Then k = k + Val(GetItemData(CbProp, nval))
		
		nval = CbDev.SelectedIndex
		' Keeps the previous unit length so it can stay selected once the list is rebuilt.
		If nval >= 0 Then valdev = Val(CbDev.Items(nval))
		
		index = -1
		CbDev.Items.Clear()
		For i = 0 To ndims - 1
			If (dims(i, 0) And 32736) <> k Then GoTo next_i
			If index < 0 Then index = i
			For j = 1 To 2
				len = dims(index, j)
				If len > 0 Then
					CbDev.Items.Add(Format(len \ 1000, "0") & " m")
					If len \ 1000 = valdev Then iDevMin = CbDev.Items.Count - 1
				End If
			Next j
			' Only the first matching row is used, so index stays on it and at most two lengths
			' (columns 1 and 2) are listed.
			Exit For 'existing utility
next_i: 
		Next i
		
		Call ClickJct(Me, dims(index, 0))
		
		CbDev.SelectedIndex = iDevMin
		EdtLength.Focus()
		
	End Sub
	
	Private Sub CbDev_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CbDev.SelectedIndexChanged
		Dim nvalue As Short
		Dim svalue As String
		
		nvalue = CbDev.SelectedIndex
		If nvalue < 0 Then Exit Sub
		nvalue = Val(CbDev.Items(nvalue))
		svalue = EdtLength.Text
		If svalue = "" Then
			EdtLength.Text = Format(nvalue, "0")
		Else
			Call EdtLength_TextChanged(EdtLength, New System.EventArgs())
		End If
		
	End Sub
	
	Private Sub EdtLength_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtLength.TextChanged
		Dim nvalue As Short
		Dim r As Integer
		
		nvalue = CbDev.SelectedIndex
		If nvalue < 0 Or bRecurs Then Exit Sub
		bRecurs = True
		nvalue = Val(CbDev.Items(nvalue))
		' The scroll bar runs backwards: its value is Maximum minus the length, clamped to Minimum
		' through Maximum - 1.
		r = ScrollLength.Maximum - Val(EdtLength.Text)
		If r < ScrollLength.Minimum Then
			r = ScrollLength.Minimum
		End If
		If r >= ScrollLength.Maximum Then
			r = ScrollLength.Maximum - 1
		End If
		ScrollLength.Value = r
		r = ScrollLength.Maximum - r
		' Rounds down to whole units: Maximum 1000, text 250, unit 6 gives r 750, back to 250,
		' then 41 units and 246 m.
		r = r \ nvalue
		EdtNb.Text = Format(r, "0")
		EdtResult.Text = Format(r * nvalue, "0") & " m"
		ChkSpk.Enabled = r > 1
		bRecurs = False
		
	End Sub
	
	Private Sub ScrollLength_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScrollLength.ValueChanged
		If bRecurs Then Exit Sub
		EdtLength.Text = ScrollLength.Maximum - ScrollLength.Value
	End Sub
	
	Private Sub EdtNb_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtNb.TextChanged
		Dim nvalue As Short
		Dim r As Integer
		
		nvalue = CbDev.SelectedIndex
		If nvalue < 0 Or bRecurs Then Exit Sub
		bRecurs = True
		nvalue = Val(CbDev.Items(nvalue))
		r = Val(EdtNb.Text)
		r = r * nvalue
		EdtLength.Text = Format(r, "0")
		' Same inverted scale, clamped so a large count cannot push Value outside the bar's range.
		ScrollLength.Value = Math.Max(ScrollLength.Minimum, Math.Min(ScrollLength.Maximum, ScrollLength.Maximum - r))
		EdtResult.Text = EdtLength.Text & " m"
		ChkSpk.Enabled = Val(EdtNb.Text) > 1
		bRecurs = False
		
	End Sub
	
	Private Sub BtnNinv_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnNinv.CheckStateChanged
		Call ClickNinv(Me, 0)
	End Sub
	
	Private Sub EdtResult_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtResult.TextChanged
		' OK is enabled only when the rounded total is above zero.
		BtnOK.Enabled = Val(EdtResult.Text) > 0
	End Sub
	
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		Dim [type], pipediam, qunit As Short
		
		DlgRet = 1
		Me.Hide()
		
		[type] = dims(index, 0)
		' The unit length is shown divided by 1000, so multiplying restores the value stored in
		' dims.
		pipediam = Val(CbDev.Items(CbDev.SelectedIndex)) * 1000
		qunit = Val(EdtNb.Text)
		
		If bKR Then
			' For KR the property bits (mask 480) that Load copied up are cleared again before
			' insertion.
			DlgVar = New Object() {CShort([type] And Not 480), CShort(200), pipediam, 0, CShort(213), qunit, pipediam, CShort(208), 1, 0}
		Else
			DlgVar = New Object() {[type], CShort(200), pipediam, 0, CShort(213), qunit, pipediam}
		End If
		Call ClickJct(Me, 1)
		
		Call ClickNinv(Me, 1)
		Dim ret As Object
		ret = DlgVar
		Dim RetPreInsertDev3D As Short
		' A false pre-insert skips all insertion and reports DlgRet 2, as cancel does.
		If (PreInsertDev3D(ret, 1, 0) = True) Then
			RetPreInsertDev3D = 1
		Else
			RetPreInsertDev3D = 0
		End If
		If RetPreInsertDev3D = 1 Then
			' The coordinate system is saved and restored around the insert.
			ToolsACAD.UCS("PUSH", Nothing, Nothing, Nothing)
			Call InsertDev3D(ret, False)
			ToolsACAD.UCS("POP", Nothing, Nothing, Nothing)
			If bSprinkler And ChkSpk.Enabled And ChkSpk.Checked Then
				ret = New Object() {CShort(21505)}
				Call FindUdev(21505S, ret)
				' The sprinkler gets the count minus one as its 213 option only when more than two
				' units were asked for.
				If qunit > 2 Then
					ret = AddOptionsParam(ret, New Object() {vbNullString, CShort(213), qunit - 1, pipediam})
				End If
				' Moves the origin along X by one unit length before the sprinkler is inserted.
				ToolsACAD.UCS("TRANSX", pipediam, Nothing, Nothing)
				Call InsertDev3D(ret, False)
			End If
			RetPreInsertDev3D = PreInsertDev3D(Nothing, 2, 0)
		Else
			DlgRet = 2
		End If
		Me.Close()
		
	End Sub
	
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		DlgRet = 2
		Me.Close()
	End Sub
End Class
