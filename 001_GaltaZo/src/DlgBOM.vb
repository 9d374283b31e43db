' A dialog that builds a bill of materials for a chosen run and either writes it to a
' semicolon-separated file or places it as a block of BOMLine rows on a paper space layout. The
' load handler fills the run list from stored records and the layout list from the drawing's paper
' space layouts. BtnOK_Click gets the rows from Other_3D.CreateBOM and hands them to ExportBOM or
' InsertBOM. DlgRet, shared with the caller, is 3 while open, 1 after success and 2 after cancel
' or a failed export.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.DateAndTime
Imports VB = Microsoft.VisualBasic
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Partial Friend Class DlgBOM
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Form-level scratch values: i holds the combo index to preselect and ret the status of the
	''' last record lookup.
	''' </summary>
	Dim i As Short, ret As Short
	Dim txt As String
	Dim lay As AcadLayout
	
	
	Private Sub DlgBOM_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		DlgRet = 3
		Call Language.Translate(Me)
		
		'Get existing run record from database
		Dim vData As Object
		i = 0
		' GetXRecord walks the records with "_FIRST" then "_NEXT" and the loop stops at the first
		' nonzero status; i keeps the index of the record matching CurrentRun(0), or 0.
		ret = GetXRecord("Run", "_FIRST", vData)
		Do While ret = 0
            CbRun.Items.Add(vData(0))
            ' CurrentRun is read only when it holds an object array.
            If VarType(CurrentRun) = (VariantType.Array Or VariantType.Object) Then
                If vData(0) = CurrentRun(0) Then i = CbRun.Items.Count - 1
            End If
            ret = GetXRecord("Run", "_NEXT", vData)
		Loop 
		CbRun.SelectedIndex = i
		
		' Entry 0 is message 1713, which BtnOK_Click treats as file export; the default 1 is the
		' first paper space layout unless the active layout is found.
		i = 1
		CbLayout.Items.Add(GetMsg(1713))
		' lists every paper space layout of the current document
        For Each lay In ThisDrawing.Layouts
            If Not lay.ModelType Then
                CbLayout.Items.Add(lay.Name)
                If lay Is ThisDrawing.ActiveLayout Then _
                      i = CbLayout.Items.Count - 1
            End If
        Next
		CbLayout.SelectedIndex = i
	End Sub

    ''' <summary>
    ''' ChkGroup's state depends on the run as well as the layout, so a new run re-runs the layout
    ''' check.
    ''' </summary>
    Private Sub CbRun_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) _
Handles CbRun.SelectedIndexChanged
        CbLayout_SelectedIndexChanged(CbLayout, New System.EventArgs())
    End Sub

    Private Sub CbLayout_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) _
Handles CbLayout.SelectedIndexChanged
        Dim idx As Short = CbLayout.SelectedIndex
        Dim enable As Boolean = (idx > 0)
        ChkLabel.Enabled = enable
        ' For a layout both boxes are enabled; for file export grouping is offered only when the
        ' run has no "BOM" entities yet.
        If idx = 0 Then enable = (GetEntities(CStr(CbRun.SelectedItem), "BOM") Is Nothing)
        ChkGroup.Enabled = enable
    End Sub

    Private Sub InsertBOM(ByRef name As String, ByRef bom As Object)
        Dim j As Short, k As Short, n As Short, f As Short, strt As Short, cnt As Short
        Dim blk As AcadBlock
        Dim pntbl As Object, pnt As Object, attval As Object, src As Object
        Dim SelSet As AcadSelectionSet
        Dim cpy() As AcadBlockReference
        Dim basept(2) As Double
        Dim height As Double
        Dim ent As AcadEntity
        Dim txt As String
        Dim blkname As String

        txt = CbLayout.SelectedItem
        ThisDrawing.ActiveLayout = ThisDrawing.Layouts.Item(txt)
        If ThisDrawing.MSpace Then ThisDrawing.MSpace = False
        ' Earlier BOM entities and the "BOM_" block of this run are removed so the name can be
        ' reused for the new block.
        SelSet = GetEntities(name, "BOM")
        blkname = "BOM_" & name
        If Not SelSet Is Nothing Then
            For	Each ent In SelSet
                ent.Delete()
            Next ent
        End If
        ' Deleting a block that does not exist raises an error, which is ignored here.
        On Error Resume Next
        ThisDrawing.Blocks.Item(blkname).Delete()
        On Error GoTo 0

        ' bom is indexed (field, item) with fields 0 to 4; one header row is added, so UBound(bom,
        ' 2) = 2 gives 3 items and cnt = 4.
        If bom Is Nothing Then cnt = 1 Else cnt = UBound(bom, 2) + 2

        ReDim cpy(0 To cnt - 1)

        src = New Object() {"POS", "QTY", "REF", "DIM", "COM"}

        basept(0) = -1000000 : basept(1) = -1000000 : basept(2) = 0

        For j = 0 To cnt - 1
            ' Rows are stacked downward from a far-off world point, each one row height lower; the
            ' height comes from the header's bounding box.
            If j > 0 Then basept(1) = basept(1) - height
            pntbl = ThisDrawing.Utility.TranslateCoordinates(basept, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
            cpy(j) = Insert("BOMLine", pntbl, 1, 0)

            If j = 0 Then
                cpy(j).GetBoundingBox(pntbl, pnt)
                height = Math.Abs(pnt(1) - pntbl(1))
            End If

            attval = cpy(j).GetAttributes
            ' Each attribute is matched to a column by its tag; n reaches 5 when the tag is not in
            ' src and that attribute is left unchanged.
            For k = 0 To UBound(src)
                n = 0
                Do
                    If attval(k).TagString = src(n) Then Exit Do
                    n = n + 1
                Loop While n <= 4

                If n <= 4 Then
                    If j = 0 Then txt = GetMsg(1720 + n) Else txt = bom(n, j - 1)
                    f = Len(txt) : strt = 10
                    ' POS text longer than 10 characters keeps its head and the tail from the
                    ' nearest "." found scanning back; "A.BB.CCC.DDDD" finds "." at 9 with strt 3,
                    ' giving "A.B...DDDD".
                    If ((n = 0) And (f > strt)) Then	' Truncate POS
                        strt = strt - 4 : f = f - 1
                        Do Until f < 1 Or strt < 1
                            If VB.Mid(txt, f, 1) = "." Then Exit Do
                            strt = strt - 1 : f = f - 1
                        Loop 
                        txt = VB.Left(txt, strt) & ".." & VB.Mid(txt, f)
                    End If
                    attval(k).TextString = txt
                End If
            Next k
        Next j
	
		' Y is reset to the header row's world position before that point becomes the block's base
		' point.
		basept(1) = -1000000
		blk = ThisDrawing.Blocks.Add(basept, blkname)
        ' The temporary row references are copied into the block definition and then deleted.
        ThisDrawing.CopyObjects(cpy, blk)

        For j = 0 To cnt - 1
            cpy(j).Delete()
        Next j

        If ChkLabel.Checked Then
            Call GenDevLabel(name, False, 0)
            ThisDrawing.ActiveSpace = AcActiveSpace.acPaperSpace
        End If
		' Echo is turned off and -insert is sent with scale 1 and rotation 0, leaving the
		' insertion point for the user to pick.
		ThisDrawing.SetVariable("CMDECHO", 0)
		txt = "._-insert " & blkname & vbLf & "_s 1 _r 0 "
		ThisDrawing.SendCommand(txt)
	End Sub
	
	''' <summary>
	''' The first line holds the headers from messages 1720 to 1724, then one line per item with
	''' five fields joined by ";"; DlgRet becomes 2 on cancel or error.
	''' </summary>
	Private Sub ExportBOM(ByRef name As String, ByRef bom As Object)
		Dim txt As String, i As Short, j As Short, f As Short
        Dim msg As String
		DlgRet = 1
		txt = CanCADdir & name & ".CSV"
        DlgSaveFile.Filter = "*.CSV|*.CSV"
        DlgSaveFile.FileName = name & ".CSV"
        DlgSaveFile.OverwritePrompt = True
        DlgSaveFile.RestoreDirectory = True
        DlgSaveFile.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        If DlgSaveFile.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then DlgRet = 2 : Exit Sub
        On Error GoTo EXPORTBOM_ERROR
        txt = DlgSaveFile.FileName
        FileOpen(1, txt, OpenMode.Output)

        If bom Is Nothing Then j = 1 Else j = UBound(bom, 2) + 2

        For i = 0 To j - 1
            msg = ""
            For f = 0 To 4
                If i = 0 Then
                    txt = GetMsg(1720 + f)
                Else
                    txt = bom(f, i - 1)
                End If

                msg = msg & txt
                If f = 4 Then
                    PrintLine(1, msg)
                Else
                    msg = msg & ";"
                End If
            Next f
        Next i
        FileClose(1)
        Exit Sub


		' Closes the file and reports the error; DlgRet 2 keeps the dialog open.
		EXPORTBOM_ERROR: 


		FileClose(1)
		DlgRet = 2
		MsgBox(Err.Description, MsgBoxStyle.Exclamation)
	End Sub
	
	''' <summary>
	''' For each "DEV" entity of the run that has a nonblank constant REF_, copies REF_ and DIM_
	''' into the editable REF and DIM attributes and sets COM to a space; an empty DIM_ is written
	''' as a space.
	''' </summary>
	Private Sub RAZBOM(ByRef name As String)
		
        Dim i As Short, slide As AcadBlockReference, ot As Object, ref As String, dim_Renamed As String
		Dim tg As Object
		Dim SelSet As AcadSelectionSet
		
		SelSet = GetEntities(name, "DEV")
		If Not SelSet Is Nothing Then
            For Each slide In SelSet
                ref = "" : dim_Renamed = ""
                ot = slide.GetConstantAttributes
                For i = 0 To UBound(ot)
                    tg = ot(i).TagString
                    If tg = "REF_" Then
                        ref = RTrim(ot(i).TextString)
                    ElseIf tg = "DIM_" Then
                        dim_Renamed = RTrim(ot(i).TextString)
                        If dim_Renamed = "" Then dim_Renamed = " "
                    End If
                Next i

                If ref <> "" Then
                    ot = slide.GetAttributes
                    For i = 0 To UBound(ot)
                        tg = ot(i).TagString
                        If tg = "REF" Then
                            ot(i).TextString = ref
                        ElseIf tg = "DIM" Then
                            ot(i).TextString = dim_Renamed
                        ElseIf tg = "COM" Then
                            ot(i).TextString = " "
                        End If
                    Next i
                End If
            Next slide
        End If
	End Sub
	
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		Dim layout As Boolean
		Dim bomdata As Object
		Dim txt As String
		
		txt = CbRun.SelectedItem
		' Selecting entry 0 means file export, which CreateBOM is told through its third argument.
		layout = CbLayout.SelectedIndex = 0
		bomdata = Other_3D.CreateBOM(txt, ChkGroup.Checked, layout)
		
		If layout Then
			Call ExportBOM(txt, bomdata)
			' A cancelled or failed export leaves the dialog open for another try.
			If DlgRet = 2 Then Exit Sub
		Else
            ' The dialog is hidden so the user can reach the drawing while the block is inserted.
            Me.Hide()
			Call InsertBOM(txt, bomdata)
		End If
		DlgRet = 1
		Me.Close()
	End Sub
	
	
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		DlgRet = 2
		Me.Close()
	End Sub
End Class
