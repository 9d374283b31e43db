' Lets the user pick one entry from the ten-field records that the "_Accs" run script returns,
' after keeping only the records that fit the current run's rating and family. Load copies the
' kept records into dims and gives each a code whose bits &H7E00 mark its group and bits &H1E0 its
' subgroup. SetUtils then shows one OptUtil button per group, and checking a button makes OptUtil
' refill CbProp with that group's subgroups. A change in CbProp then lists up to five matching
' rows on the OptAcc buttons. BtnOK turns the checked row into DlgVar. These steps share dims,
' ndims and index and must run in that order.
Option Strict Off
Option Explicit On
Friend Class DlgAcc
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' dims has one row per kept record: column 0 holds the group/subgroup code and columns 1 to 9
    ''' copy the record's fields. ndims is the last filled row (-1 when none), and index is the
    ''' first row of the current selection (-1 when nothing is selected).
    ''' </summary>
    Dim dims(,) As Object, ndims, index As Short
    Dim bRecurs As Boolean

    Private Sub DlgAcc_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ihs As Short, fam As Short
        Dim ti As Short, n As Short, v As Short, v1 As Short, v2 As Short, p As Short, j As Short, h As Short, ty As Short
        Dim code As Short, i As Short, o As Short, t As Short
        Dim hdif As Single, m As Single
        ' DlgRet stays 3 when the form is closed without OK (1) or Cancel (2).
        DlgRet = 3
        Language.Translate(Me)
        Run.RunInCaption(Me)
        ihs = CShort(Run.CurrentRun(2))
        ' The rating and family are passed to "_Accs" through KVar and KVar2, and the script's
        ' results come back in KVar as a flat array with ti fields per record.
        Run.KVar = ihs
        fam = CShort(Run.CurrentRun(3))
        Run.KVar2 = fam
        Run.Execute("_Accs")
        ti = 10
        v1 = CShort((UBound(Run.KVar) + 1) \ ti)
        ReDim dims(v1 - 1, ti - 1)
        m = 2
        ndims = -1
        v1 = 1
        v = 0
        p = 0
        ' Field 1 is the group key and field 2 the subgroup key. A change in either is only
        ' noticed between consecutive records, so records of one group are expected to lie
        ' together.
        For j = 0 To UBound(Run.KVar) Step ti
            code = CShort(Run.KVar(j))
            v2 = CShort(Run.KVar(j + 1))
            h = CShort(Run.KVar(j + 2))
            ' Fields 6 and 7 give a rating range, where zero means no limit. With 1000 and 2500, a
            ' rating of 3200 drops the record. Field 8 names a required family when positive and
            ' an excluded family when negative.
            If Run.KVar(j + 6) > 0 And ihs < Run.KVar(j + 6) Then v2 = 0
            If Run.KVar(j + 7) > 0 And ihs > Run.KVar(j + 7) Then v2 = 0
            If Run.KVar(j + 8) > 0 And fam <> Run.KVar(j + 8) Then v2 = 0
            If Run.KVar(j + 8) < 0 And fam = Math.Abs(Run.KVar(j + 8)) Then v2 = 0
            ty = code And &H7E00
            Select Case ty
                Case &H5200, &H5400, &H5600, &H5800, &H5A00, &H5C00
                Case Else
                    ' Outside the six fixed types, a record is kept only if its key fields 1, 2
                    ' and 3 are each zero or at least 20000 (field 1 must be at least 20000). It
                    ' then gets a made-up code, shown by ty = 0.
                    If v2 < 20000 Or (h <> 0 And h < 20000) Or (Run.KVar(j + 3) <> 0 And Run.KVar(j + 3) < 20000) Then v2 = 0
                    ty = 0
            End Select
            If v2 > 0 Then
                If v2 <> v Then
                    ' v1 starts at 1 and grows once per group, so the loop stops when a sixth
                    ' group would begin. This matches the five OptUtil buttons.
                    If v1 > 5 Then Exit For
                    If ty = 0 Then
                        If p = 0 Then
                            ' Made-up groups are numbered &H6600, &H6800 and so on, the same
                            ' values that SetUtils tests for k = 1.
                            p = &H6600
                        Else
                            p = p + &H200
                        End If
                    End If
                    n = 0
                    v = v2
                    i = 0
                    o = 0
                    v1 = v1 + 1
                End If
                ' i is set back to 0 when a group starts, so a nonzero subgroup key always steps n
                ' by &H20. The first made-up group's first subgroup gives codes &H6621, &H6622,
                ' and its next subgroup gives &H6641.
                If h <> i Then
                    If ty = 0 Then
                        If n = 0 Then
                            n = &H20
                        Else
                            n = n + &H20
                        End If
                    End If
                    i = h
                    o = 0
                End If
                o = o + 1
                ' m is the largest number of rows in any one subgroup, with at least 2. It decides
                ' how many OptAcc rows the frame keeps.
                If o > m Then m = o
                ndims = ndims + 1
                If ty = 0 Then
                    dims(ndims, 0) = p + n + o
                Else
                    dims(ndims, 0) = Run.KVar(j)
                End If
                For t = 1 To ti - 1
                    dims(ndims, t) = Run.KVar(j + t)
                Next t
            End If
        Next j
        If m < 5 Then
            ' The frame, buttons and form shrink by one OptAcc spacing for each unused row. With m
            ' = 3, they shrink by two spacings.
            hdif = (5 - m) * (OptAcc2.Top - OptAcc1.Top)
            Frame4.Height = CInt(Frame4.Height - hdif)
            BtnOK.Top = CInt(BtnOK.Top - hdif)
            BtnCancel.Top = CInt(BtnCancel.Top - hdif)
            Me.Height = CInt(Me.Height - hdif)
        End If
        SetUtils(CShort(0))
    End Sub
	''' <summary>
	''' Only one group family is shown: the fixed types when k is 0 and the made-up &amp;H6600 to
	''' &amp;H6E00 types when k is 1. Rows of the other family get ti = 0 and are skipped.
	''' </summary>
	Private Sub SetUtils(ByRef k As Short)
		
		Dim ti As Short
        Dim i, v As Short, h As Short
        Dim c As String
		index = - 1
		v = 0
		h = 0
		For i = 0 To ndims
			ti = (dims(i, 0)) And &H7E00
			Select Case ti
				Case &H5200, &H5400, &H5600, &H5800, &H5A00, &H5C00
					If k <> 0 Then ti = 0
				Case &H6600, &H6800, &H6A00, &H6C00, &H6E00
					If k <> 1 Then ti = 0
			End Select
			' One button is added each time the group code changes from the previous row. Its
			' caption is the message numbered by field 1, and its Tag keeps the group code.
			If ti > 0 And ti <> v Then
				v = ti
				h = h + 1
				c = "OptUtil" & Format(h, "0")
                With CType(Frame1.Controls(c), System.Windows.Forms.RadioButton)
                    .Text = Language.GetMsg(CShort(dims(i, 1)))
                    .Tag = Str(ti)
                    .Visible = True
                End With
			End If
		Next i
		h = h + 1
		Do While h <= 5
			c = "OptUtil" & Format(h, "0")
			CType(Frame1.Controls(c), System.Windows.Forms.RadioButton).Visible = False
			h = h + 1
		Loop 
		DlgVar = Nothing
		' Checking the first button raises its CheckedChanged handler, which fills CbProp for that
		' group.
		OptUtil1.Checked = True
	End Sub
	Private Sub OptUtil(ByRef n As Short)
		
        Dim c As String, ti As Short, h As Short, v As Short, i As Short, m As Short, u As Short
        c = "OptUtil" & Format(n, "0")
        h = CShort(Val(CType(Frame1.Controls(c), System.Windows.Forms.RadioButton).Tag))
        index = - 1
        m = 0
        v = 0
        CbProp.Items.Clear()
        For i = 0 To ndims
            u = CShort(dims(i, 0))
            ' The first row of the chosen group becomes index. Later, CbProp_SelectedIndexChanged
            ' reads the group code from that row.
            If (u And &H7E00) = h Then
                If index < 0 Then index = i
                ti = u And &H1E0
                If ti > 0 And ti <> m Then
                    CbProp.Items.Add(Language.GetMsg(CShort(dims(i, 2))))
                    ' Each entry in the list stores its subgroup bits as item data. The caption is
                    ' the message numbered by field 2.
                    Tools.SetItemData(CbProp, CStr(CInt(ti)))
                    v = v + 1
                    m = ti
                End If
            End If
        Next i
        ' A group with no subgroup bits gets one placeholder entry (message 1060) whose data is 0.
        ' The list can be changed only when there are two or more entries.
        If v = 0 Then
            CbProp.Items.Add(Language.GetMsg(1060))
            Tools.SetItemData(CbProp, CStr(0))
        End If
        CbProp.Enabled = v > 1
        ' Clear leaves no selection, so setting the index to 0 raises SelectedIndexChanged and
        ' fills the OptAcc buttons.
        CbProp.SelectedIndex = 0
	End Sub
	Private Sub OptUtil1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil1.CheckedChanged
		OptUtil(CShort(1))
	End Sub
	Private Sub OptUtil2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil2.CheckedChanged
		 OptUtil(CShort(2))
	End Sub
	Private Sub OptUtil3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil3.CheckedChanged
		OptUtil(CShort(3))
	End Sub
	Private Sub OptUtil4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil4.CheckedChanged
		 OptUtil(CShort(4))
	End Sub
	Private Sub OptUtil5_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptUtil5.CheckedChanged
		 OptUtil(CShort(5))
	End Sub
    Private Sub CbProp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CbProp.SelectedIndexChanged
        Dim ti As Short, ty As Short, i As Short, v As Short, c As Short, fam As Short
        Dim ic As Boolean
        Dim n As String, s As String
        If index >= 0 Then
            ty = dims(index, 0) And &H7E00
            i = CShort(CbProp.SelectedIndex)
            If i >= 0 Then
                ' ty adds the group bits to the chosen subgroup bits. For example, &H5800 plus
                ' &H40 gives &H5840, which is compared with each row's code masked by &H7FE0.
                ty = CShort(ty + Val(Tools.GetItemData(CbProp, i)))
            End If
            index = -1
            v = 0
            ic = True
            For i = 0 To ndims
                If (CShort(dims(i, 0)) And &H7FE0) = ty Then
                    If v = 5 Then Exit For
                    If index < 0 Then index = i
                    v = v + 1
                    n = "OptAcc" & Format(v, "0")
                    With CType(Frame4.Controls(n), System.Windows.Forms.RadioButton)
                        ' The caption uses field 3, then field 2, then field 1, taking the first
                        ' that is nonzero. ic stays True only while every shown row falls back to
                        ' field 1.
                        c = CShort(dims(i, 3))
                        If c = 0 Then c = CShort(dims(i, 2))
                        If c = 0 Then
                            c = CShort(dims(i, 1))
                        Else
                            ic = False
                        End If
                        .Visible = True
                        n = Language.GetMsg(c)
                        ' Messages 1416 to 1420 get a size text for the run's rating; for other
                        ' ratings s is left empty.
                        If c >= 1416 And c <= 1420 Then
                            s = ""
                            fam = CShort(Run.CurrentRun(2))
                            If Run.CurrentRun(1) = "KTA" Then
                                If c = 1416 Then
                                    If fam = 1000 Then s = "KHF 14 : 1000 A"
                                    If fam = 1250 Then s = "KHF 16 : 1200 A"
                                    If fam = 1600 Then s = "KHF 18 : 1450 A"
                                End If
                                If c = 1417 And fam = 2500 Then s = "KHF 26 : 2200 A, KHF 28 : 2500 A"
                                If c = 1418 Then
                                    If fam = 3200 Then s = "KHF 36 : 3000 A"
                                    If fam = 4000 Then s = "KHF 38 : 3400 A"
                                End If
                                If c = 1419 And fam = 4000 Then s = "KHF 46 : 4000 A"
                            Else
                                If c = 1416 And fam = 1600 Then s = "KGF 16 : 1600 A"
                                If c = 1417 And fam = 3200 Then s = "KGF 26 : 2750 A"
                                If c = 1418 And fam = 4000 Then s = "KGF 36 : 3750 A"
                                If c = 1419 And fam = 5000 Then s = "KGF 46 : 5000 A, KHF 48 : 4500 A"
                                If c = 1420 And fam = 5000 Then s = "KHF 56 : 5000 A"
                            End If
                            If s <> "" Then Tools.Format1(n, s)
                        End If
                        .Text = n
                        ' The Tag keeps the dims row, which BtnOK reads back.
                        .Tag = Str(i)
                    End With
                End If
            Next i
            v = v + 1
            Do While v <= 5
                n = "OptAcc" & Format(v, "0")
                With CType(Frame4.Controls(n), System.Windows.Forms.RadioButton)
                    .Visible = False
                End With
                v = v + 1
            Loop
            Msg.Text = ""
            ' When only one row is shown and its caption came from field 1, that single choice is
            ' hidden too. For "KT" runs with type &H5800 and no subgroup, message 1447 is shown in
            ' its place.
            If Not OptAcc2.Visible And ic Then
                OptAcc1.Visible = False
                n = CStr(Run.CurrentRun(1))
                n = Microsoft.VisualBasic.Left(n, 2)
                If n = "KT" Then
                    If ty = &H5800 Then Msg.Text = Language.GetMsg(1447)
                End If
            End If
            Frame4.Enabled = OptAcc1.Visible
            Msg.Visible = (Msg.Text <> "")
            If index >= 0 Then
                ti = CShort(dims(index, 0))
                Tools.UpdateImg(Img, ty, CShort(0))
                OptAcc1.Checked = True
            End If
        End If
    End Sub
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		 Dim ty As Short, v As Short, n As String
        Dim radio As System.Windows.Forms.RadioButton
		If index >= 0 And Tools.VerifEdts(Me) Then
			v = 1
			Do 
				n = "OptAcc" & Format(v, "0")
                radio = CType(Frame4.Controls(n), System.Windows.Forms.RadioButton)
                ' The first button counts even when hidden, so a hidden single choice can still be
                ' accepted.
                If (v = 1 Or radio.Visible) And radio.Checked Then Exit Do
				v = v + 1
			Loop While v <= 5
			If v <= 5 Then
                v = CShort(Val(radio.Tag))
                ty = dims(v, 0)
                ' After the code, DlgVar holds groups of three: 210 with field 4, 209 with field
                ' 5, and 211 with the bits of field 9 that fall in &H2C00.
                DlgVar = New Object() {ty, 210S, dims(v, 4), 0, 209S, dims(v, 5), 0, 211S, 0, 0}
                v = CShort(dims(v, 9) And &H2C00)
                ' When those bits are 0, the array is cut to seven items, which drops the whole
                ' 211 group.
                If v = 0 Then
                    ReDim Preserve DlgVar(6)
                Else
                    DlgVar(8) = v
                End If
                DlgRet = 1
                Me.Close()
            End If
		End If
	End Sub
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		DlgRet = 2
		Me.Close()
	End Sub
End Class
