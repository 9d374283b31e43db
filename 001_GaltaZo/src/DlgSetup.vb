' A dialog for choosing a paper layout, an A4 to A0 sheet size and an orientation. It lists
' matching model drawings from the Blocks\Models folder and, on OK, applies the chosen model as
' the layout's background. Choosing a layout preselects a size and orientation from its media and
' paper size. Size and orientation changes rebuild the model list through ListModel, gated by
' bListModel. SetBackground finds or creates the layout, fixes its media and rotation, clears
' paper space, inserts the model at the origin and adds a viewport fitted to the model's frame.
' DlgRet ends as 1 on success, 2 on Cancel, otherwise 3.
Imports Autodesk.AutoCAD.Interop.Common

Friend Class DlgSetup
	''' <summary>
	''' While False, the size and orientation handlers skip ListModel, so controls can be set
	''' without rebuilding the list on each change.
	''' </summary>
	Private bListModel As Boolean
	
	Private Sub DlgSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim maxsiz As Short
		
		Dim j As Short
		Dim k As String
		Dim lay0 As AcadLayout
		
		' Stays 3 unless OK succeeds (1) or Cancel is pressed (2).
		DlgRet = 3
		
		Translate(Me)
		
		maxsiz = 4
		' Sizes are added from A4 down to A0, so index 0 is A4 and index 4 is A0.
		For j = maxsiz To 0 Step - 1
			k = "A" & Format(j, "0")
			CbSize.Items.Add(k)
		Next j
		
		maxsiz = 1
		' Index 0 is a special entry, which BtnOK_Click passes as an empty layout name so
		' SetBackground creates a new layout.
		CbLayout.Items.Add(GetMsg(1522))
		
		For Each lay0 In ThisDrawing.Layouts
			If Not lay0.ModelType Then
				CbLayout.Items.Add(lay0.Name)
				' The active paper layout is preselected; when the model is active, the first
				' paper layout (index 1) is used instead.
				If lay0 Is ThisDrawing.ActiveLayout Then
					maxsiz = CShort(CbLayout.Items.Count - 1)
				End If
			End If
		Next lay0
		CbLayout.SelectedIndex = maxsiz
	End Sub
	
	Private Sub CbLayout_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbLayout.SelectedIndexChanged
		Dim i, maxsiz As Short
		Dim couch, couchcan As String
		Dim lay0 As AcadLayout
		Dim bHoriz As Boolean
		Dim w, h As Double
		
		' Turned off while the orientation buttons are set, so the model list is rebuilt once, at
		' the end.
		bListModel = False
		
		i = CbLayout.SelectedIndex
		If i > 0 Then
			couch = CbLayout.Items(i)
			lay0 = ThisDrawing.Layouts.Item(couch)
			couchcan = lay0.CanonicalMediaName
			
			' Searches from A0 down to A4 for the first size name found, case-sensitively, in the
			' media name; for example "ISO_A3_(420.00_x_297.00_MM)" gives index 1. With no match,
			' i ends at -1.
			For i = CbSize.Items.Count - 1 To 0 Step - 1
				If InStr(couchcan, CStr(CbSize.Items(i)), CompareMethod.Binary) > 0 Then Exit For
			Next 
			
			If i >= 0 Then
				maxsiz = i
				lay0.GetPaperSize(w, h)
				' Wider than tall means horizontal, inverted by a 90 or 270 degree rotation; for
				' example w=297, h=210 at rotation 0 gives horizontal.
				bHoriz = w > h
				If lay0.PlotRotation = AcPlotRotation.ac90degrees Or lay0.PlotRotation = AcPlotRotation.ac270degrees Then bHoriz = Not bHoriz
				If bHoriz Then
					OptOrientH.Checked = True
				Else
					OptOrientV.Checked = True
				End If
			Else
				maxsiz = 0
				OptOrientV.Checked = True
			End If
		Else
			maxsiz = 0
			OptOrientV.Checked = True
		End If
		
		bListModel = True
		' Assigning an unchanged index raises no event, so the handler is called directly to keep
		' the list current.
		If CbSize.SelectedIndex = maxsiz Then CbSize_SelectedIndexChanged(CbSize, System.EventArgs.Empty)
		CbSize.SelectedIndex = maxsiz
	End Sub
	
	Private Sub CbSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbSize.SelectedIndexChanged
		Dim tem As Boolean
		
		If bListModel Then
			ListModel()
			' With no models for this orientation, the other orientation is tried; its check
			' change fires the orientation handlers, which rebuild the list.
			If Not CbModel.Enabled Then
				tem = OptOrientH.Checked
				If tem Then
					OptOrientV.Checked = True
				Else
					OptOrientH.Checked = True
				End If
				' If neither orientation has models, the original orientation is restored with
				' rebuilding disabled.
				If Not CbModel.Enabled Then
					bListModel = False
					If tem Then
						OptOrientH.Checked = True
					Else
						OptOrientV.Checked = True
					End If
					bListModel = True
				End If
			End If
		End If
	End Sub
	
	Private Sub OptOrientH_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptOrientH.CheckedChanged
		UpdateImg(Img, 0, 1)
		If bListModel Then ListModel()
	End Sub
	
	Private Sub OptOrientV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptOrientV.CheckedChanged
		UpdateImg(Img, 0, 2)
		If bListModel Then ListModel()
	End Sub
	
	Private Sub ListModel()
		Dim maxsiz As Short
		Dim ret As String
		Dim frmt As String = Nothing
		
		' Busqueda de formatos de modelos
		maxsiz = CbSize.SelectedIndex
		If maxsiz >= 0 Then frmt = CbSize.Items(maxsiz)
		' Builds a pattern such as "A3h*.dwg".
		If OptOrientH.Checked Then frmt = frmt & "h*.dwg"
		If OptOrientV.Checked Then frmt = frmt & "v*.dwg"
		
		CbModel.Items.Clear()
		ret = Dir(CanCADdir & "Blocks\Models\" & frmt, FileAttribute.Normal)
		Do While ret <> ""
			' rutina para poner los formatos de modelo en un combo
			frmt = Mid(ret, 4, Len(ret) - 7)
			CbModel.Items.Add(frmt)
			' The full file name is kept as item data for BtnOK_Click.
			SetItemData(CbModel, ret)
			ret = Dir()
		Loop 
		maxsiz = CShort(CbModel.Items.Count)
		' With no matches a placeholder message is shown, and the combo and OK button are
		' disabled.
		If maxsiz <= 0 Then CbModel.Items.Add(GetMsg(1532))
		CbModel.SelectedIndex = 0
		CbModel.Enabled = maxsiz > 0
		BtnOK.Enabled = maxsiz > 0
	End Sub
	
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		Dim i As Short
		Dim couch, couchmod As String
		
		i = CbLayout.SelectedIndex
		If i >= 0 Then
			' Index 0 becomes an empty name, which SetBackground treats as a request for a new
			' layout.
			If i > 0 Then
				couch = CbLayout.Items(i)
			Else
				couch = ""
			End If
			i = CbModel.SelectedIndex
			' The Enabled test keeps the placeholder entry from being used.
			If i >= 0 And CbModel.Enabled Then
				couchmod = GetItemData(CbModel, i)
				If SetBackground(couchmod, couch) Then
					DlgRet = 1
				Else
					DlgRet = 3
				End If
				' The dialog closes whether or not SetBackground succeeded.
				Me.Close()
			End If
		End If
	End Sub
	
	Private Function SetBackground(ByRef model As String, ByRef txtlay As String) As Boolean
		Dim i, j As Short
		Dim chars, lay0 As String
		Dim lay1 As AcadLayout
		Dim init, pend As Object
		Dim w, h, f As Double
		Dim ent As AcadEntity
		Dim bref As AcadBlockReference
		Dim vpo As AcadPViewport
		Dim estV As Boolean
		Dim stamp As DlgStamp
		
		SetBackground = False
		
		' Returns False when no model name is given or the file is not in the models folder.
		If model = "" Then Exit Function
		If Dir(CanCADdir & "Blocks\Models\" & model, FileAttribute.Normal) = "" Then Exit Function
		If txtlay = "" Then
			
			lay0 = GetMsg(1521)
			' Characters not allowed in layout names are stripped from the base name.
			chars = "<>/\:?*|,`""" ' Invalidos
			
			For i = Len(chars) To 1 Step - 1
				j = InStr(1, lay0, Mid(chars, i, 1), CompareMethod.Binary)
				Do While j > 0
					lay0 = Strings.Left(lay0, j - 1) & Mid(lay0, j + 1)
					j = InStr(j, lay0, Mid(chars, i, 1), CompareMethod.Binary)
				Loop 
			Next i
			
			' Tries base1 to base100 and stops at the first name Item cannot find; the suppressed
			' error leaves lay1 as Nothing.
			For i = 1 To 100
				txtlay = lay0 & Format(i, "0")
				On Error Resume Next
				lay1 = ThisDrawing.Layouts.Item(txtlay)
				On Error GoTo 0
				If lay1 Is Nothing Then Exit For
				lay1 = Nothing
			Next i
			
			' When all 100 names exist, lay1 is cleared, so the function returns False.
			If lay1 Is Nothing Then
				On Error Resume Next
				lay1 = ThisDrawing.Layouts.Add(txtlay)
				On Error GoTo 0
			Else
				lay1 = Nothing
			End If
			
		Else
			On Error Resume Next
			lay1 = ThisDrawing.Layouts.Item(txtlay)
			On Error GoTo 0
		End If
		
		If lay1 Is Nothing Then Exit Function
		
		' Tipo de Formato
		lay0 = UCase(Mid(model, 1, 2))
		If InStr(lay1.CanonicalMediaName, lay0, CompareMethod.Binary) = 0 Then
			lay1.RefreshPlotDeviceInfo()
			pend = lay1.GetCanonicalMediaNames
			For j = 0 To UBound(pend)
				If InStr(pend(j), lay0, CompareMethod.Binary) > 0 Then
					lay1.CanonicalMediaName = pend(j)
					Exit For
				End If
			Next j
		End If
		
		
		' orientacion
		lay0 = UCase(Mid(model, 3, 1))
		lay1.GetPaperSize(w, h)
		estV = w > h
		If lay1.PlotRotation = AcPlotRotation.ac90degrees Or lay1.PlotRotation = AcPlotRotation.ac270degrees Then estV = Not estV
		' estV now means "currently horizontal". A mismatch with the model's H or V letter rotates
		' by 90 degrees; for example a horizontal layout at 0 degrees with a "V" model gets 90
		' degrees.
		If estV Xor lay0 = "H" Then
			Select Case lay1.PlotRotation
				Case AcPlotRotation.ac0degrees
					lay1.PlotRotation = AcPlotRotation.ac90degrees
				Case AcPlotRotation.ac90degrees
					lay1.PlotRotation = AcPlotRotation.ac0degrees
				Case AcPlotRotation.ac180degrees
					lay1.PlotRotation = AcPlotRotation.ac270degrees
				Case AcPlotRotation.ac270degrees
					lay1.PlotRotation = AcPlotRotation.ac180degrees
			End Select
		End If
		
		' The layout is activated and paper space selected so the deletions and insert below
		' target it.
		ThisDrawing.ActiveLayout = lay1
		ThisDrawing.MSpace = False
		stamp = New DlgStamp()
		stamp.UpdateFields(-1)
		
		j = 0
		' Every paper-space entity except the active viewport is deleted. j counts those whose
		' layer is not a substring of the background layer list.
		For Each ent In ThisDrawing.PaperSpace
			estV = True
			If ent.ObjectName = "AcDbViewport" Then
				If ent Is ThisDrawing.ActivePViewport Then
					estV = False
				End If
			End If
			If estV Then
				lay0 = ent.Layer
				If ("ATT_LINE,BKG_LINE,BKG_TEXT,BKG_LOGO,BKG_ATT,BKG_VIEW" Like "*" & lay0 & "*") Then
				Else
					j = j + 1
				End If
				If estV Then ent.Delete()
			End If
		Next ent
		
		' base de nuevo

        lay1.StandardScale = AcPlotScale.ac1_1
        UCS("WCS", PT000, PT100, PT010)
        bref = Insert(model, PT000, 1, 0)
		
		' Ajuste de Ventana en funcion del marco del modelo
		ThisDrawing.Regen(AcRegenType.acActiveViewport)
		lay1.PlotType = AcPlotType.acExtents
		lay1.CenterPlot = True

        If bref Is Nothing Then Exit Function
		
		' encontrar el viewfrom del bloque
		bref.GetBoundingBox(init, pend)
		For Each ent In ThisDrawing.Blocks.Item(bref.Name)
			If ent.ObjectName = "AcDbPolyline" And ent.Layer = "BKG_VIEW" Then
				ent.GetBoundingBox(init, pend)
				Exit For
			End If
		Next ent
		
		' Inch paper converts block units as millimetres: 254 becomes 10.
		If lay1.PaperUnits = AcPlotPaperUnits.acInches Then
			f = 1 / 25.4
		Else
			f = 1
		End If
		
		' Corners (10,10) and (200,287) give w=190, h=277 and centre (105,148.5).
		w = Math.Abs(pend(0) - init(0)) * f
		h = Math.Abs(pend(1) - init(1)) * f
		init(0) = (init(0) + pend(0)) / 2 * f
		init(1) = (init(1) + pend(1)) / 2 * f
		
		vpo = ThisDrawing.PaperSpace.AddPViewport(init, w, h)
		
		On Error Resume Next
		ThisDrawing.Layers.Add("BKG_VIEW")
		On Error GoTo 0
		' The layer is hidden so the viewport border does not show.
		ThisDrawing.Layers.Item("BKG_VIEW").LayerOn = False
		ThisDrawing.Layers.Item("BKG_VIEW").color = AcColor.acWhite
		
		vpo.Layer = "BKG_VIEW"
		vpo.Display(True)
		stamp.UpdateFields(2)
		
		' Success is set before the final regeneration and zoom.
		SetBackground = True
		
		ThisDrawing.Regen(AcRegenType.acAllViewports)
		AutoCAD.ZoomAll()
		
	End Function
	
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		DlgRet = 2
		Me.Close()
	End Sub
End Class
