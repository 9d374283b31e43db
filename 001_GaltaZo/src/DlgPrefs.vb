' Preferences dialog that loads its choices from the config file and the host menu group on open,
' and applies them when OK is pressed. CodeLang links each language list row to the code taken
' from its file name, so the load step and the OK step must keep the same row order. DlgRet
' reports the outcome: 1 when a language was loaded, 2 after OK without a language or after
' Cancel, and 3 if the form closes another way.
Option Strict Off
Option Explicit On

Imports Autodesk.AutoCAD.Interop

Friend Class DlgPrefs
	Inherits System.Windows.Forms.Form
	
	' --------------------------------------------------------------------------------
	' This dialog lists preferences that may be set within the program
	' GaltaZo version 4
	' --------------------------------------------------------------------------------
	
	Private CodeLang(20) As Short
	
	' --------------------------------------------------------------------------------
	' 'LOAD' The Dialog
	' --------------------------------------------------------------------------------
	Private Sub DlgPrefs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim FileName, S As String
		Dim n, Code As Short
		Dim val1 As Double
		Dim v(2) As String
		Dim mg As AcadMenuGroup
		
		' Stays 3 unless OK or Cancel overwrites it.
		DlgRet = 3
		
		' Translate the form
		Language.Translate(Me)
		
		' Langage file
		' ____________
		Code = CShort(Val(Tools.GetParam("GaltaZo.CFG", "Preferences", "Language")))
		n = 0
		FileName = Dir(CanCADdir & "CNC_???.txt", FileAttribute.Normal)
		Do While FileName <> ""
			
			S = Tools.GetParam(FileName, "LANG", "00000")
			' Files with no LANG entry are skipped without advancing n, so CodeLang indices stay
			' aligned with list rows.
			If S <> "" Then
				v(1) = S
				' Code Langage
				CodeLang(n) = CShort(Val(Mid(FileName, 5, 3)))
				' Selected ?
				If CodeLang(n) = Code Then
					v(0) = ">"
				Else : v(0) = " "
				End If
				listLang.Items.Add(New ListViewItem(v))
				' Selected ?
				If v(0) = ">" Then
					' The row just added sits at index n, because n still equals the row count
					' before it is incremented.
					listLang.Items(n).Selected = True
				End If
                ' incremente n
                n = n + 1
			End If
			FileName = Dir()
            ' limits to 20 languages
            If n = 20 Then
                FileName = ""
            End If
		Loop 
		
		' Tutorial toolbar
		' ________________
		mg = CanCADmg
		If mg Is Nothing = False Then
			chkTB1.Checked = mg.Toolbars.Item(0).Visible
			chkTB2.Checked = mg.Toolbars.Item(1).Visible
			chkTB3.Checked = mg.Toolbars.Item(2).Visible
		End If
		
		' Label scale
		' ___________
		val1 = Val(Tools.GetParam("GaltaZo.CFG", "Preferences", "LabelScale"))
		' Val returns 0 for non-numeric text, so a missing or invalid scale falls back to 1.
		If val1 <= 0 Then val1 = 1
		edtScale.Text = val1.ToString
		
	End Sub
	
	' --------------------------------------------------------------------------------
	' Execute a double-click on the language list
	' --------------------------------------------------------------------------------
	Private Sub listLang_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listLang.DoubleClick
		If listLang.SelectedIndices.Count > 0 Then
			BtnOK_Click(BtnOK, New System.EventArgs())
		End If
	End Sub

	' --------------------------------------------------------------------------------
	' Button 'OK' clicked
	' --------------------------------------------------------------------------------
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		Dim index As Short
		Dim val1 As Double
		Dim ret As Boolean = False
		Dim mg As AcadMenuGroup
		
		' Language
		' ________
		If listLang.SelectedIndices.Count > 0 Then
			' Only the first selected row is used, and its index points into CodeLang as it was
			' filled at load.
			index = CShort(listLang.SelectedIndices(0))
            Language.LoadLanguage(CodeLang(index))
            ret = True
		End If
		
		' Tutorial toolbar
		' ________________
		
		mg = CanCADmg
		If mg Is Nothing = False Then
			mg.Toolbars.Item(0).Visible = chkTB1.Checked
			mg.Toolbars.Item(1).Visible = chkTB2.Checked
			mg.Toolbars.Item(2).Visible = chkTB3.Checked
			If chkTB1.Checked Or chkTB2.Checked Or chkTB3.Checked Then
				Run.IsDisabled("")
			End If
		End If
		
		' Label scale
		' ___________
		
		val1 = Val(edtScale.Text)
		' A zero, negative or non-numeric entry leaves the saved scale unchanged.
		If val1 > 0 Then
			Call Tools.SaveParam("GaltaZo.CFG", "Preferences", "LabelScale", Trim(Str(val1)))
		End If
		
		' Toolbar or scale changes alone still return 2, the same value Cancel gives.
		If ret Then
			DlgRet = 1
		Else
			DlgRet = 2
		End If
		Me.Close()
		
	End Sub
	
	' --------------------------------------------------------------------------------
	' Button 'Cancel' clicked
	' --------------------------------------------------------------------------------
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		DlgRet = 2
		Me.Close()
	End Sub
	
End Class
