' Shows a dialog where the user picks a run and chooses to generate or delete device labels, or
' support labels when DlgVar is 1 on entry. The choice goes back through the shared DlgVar and
' DlgRet. On load the run list is filled from the drawing's "Run" extended records. Picking a run
' enables only the options that apply: delete when label entities exist, and generate when the run
' has something to label. OK packs the choice into DlgVar.
Option Strict Off
Option Explicit On


Friend Class DlgDevLabel
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Support mode, fixed at load and read again by the run selection handler.
    ''' </summary>
    Dim bSupp As Boolean
    Private Sub DlgDevLabel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Short
        Dim k As Short
        Dim RetList As Object

        ' DlgVar is read as input here and overwritten in BtnOK. DlgRet starts at 3, so closing
        ' the window any other way stays distinct from OK (1) and Cancel (2).
        bSupp = DlgVar = 1
        DlgRet = 3

        If bSupp = True Then
            Me.Text = "MSG1901"
            Frame1.Text = "MSG1902"
            ChkType.Visible = False : ChkDim.Visible = False
            optWCS.Visible = True : optWCS.Checked = True
            optUCS.Visible = True
        End If
        Language.Translate(Me)
        i = 0
        ' "_FIRST" and then "_NEXT" walk the records while the call returns 0. i keeps the index
        ' of the current run; if the third entry matches, index 2 is preselected, and otherwise
        ' index 0.
        k = ToolsACAD.GetXRecord("Run", "_FIRST", RetList)
        Do While k = 0
            CbRun.Items.Add(RetList(0))
            If RetList(0) = Run.CurrentRun(0) Then i = CbRun.Items.Count - 1
            k = ToolsACAD.GetXRecord("Run", "_NEXT", RetList)
        Loop
        ' Applies the option toggle's designer state once, so an unchecked toggle shrinks the form
        ' by Frame2's space.
        BtnOption_CheckStateChanged(BtnOption, New System.EventArgs)

        ' Setting the index fires CbRun_SelectedIndexChanged, which sets up the option states.
        CbRun.SelectedIndex = i
    End Sub
    Private Sub CbRun_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbRun.SelectedIndexChanged
        Dim j As Short
        Dim k As Short
        Dim RetList As Object
        Dim sRun As String
        Dim InsSS As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim bGen As Boolean
        Dim vAtt As Object
        Dim bOK As Boolean

        j = CbRun.SelectedIndex
        If j >= 0 Then
            sRun = CbRun.Items(j)
            bGen = False

            If bSupp = True Then
                ' Generation is allowed only when the run's "Supp" product capability, taken from
                ' record fields 1 and 2, is positive.
                If ToolsACAD.GetXRecord("Run", sRun, RetList) = 0 Then bGen = (Run.GetProdCap(RetList(1), RetList(2), "Supp") > 0)
                InsSS = ToolsACAD.GetEntities(sRun, "DEVSUPP")
            Else
                ' Generation needs a BOM entity plus a DEV block whose POS attribute is a positive
                ' number. The first such block jumps out of both loops. j is reused here as
                ' scratch.
                InsSS = ToolsACAD.GetEntities(sRun, "BOM")
                If InsSS IsNot Nothing Then
                    InsSS = ToolsACAD.GetEntities(sRun, "DEV")
                    If InsSS IsNot Nothing Then
                        For Each Ins As Autodesk.AutoCAD.Interop.Common.AcadBlockReference In InsSS
                            vAtt = Ins.GetAttributes
                            For k = 0 To UBound(vAtt)
                                If vAtt(k).TagString = "POS" Then
                                    j = Val(vAtt(k).TextString)
                                    If j > 0 Then bGen = True : GoTo EndSearch
                                End If
                            Next
                        Next
                    End If
                End If
EndSearch:
                ' InsSS now holds the label set, so bOK means there are labels to delete.
                InsSS = ToolsACAD.GetEntities(sRun, "DEVLABEL")
            End If

            bOK = (InsSS IsNot Nothing)

            OptDel.Checked = bOK : OptDel.Enabled = bOK
            OptGenSel.Checked = bGen : OptGenSel.Enabled = bGen
            OptGen.Checked = bGen : OptGen.Enabled = bGen
            ChkType.Enabled = bGen : ChkDim.Enabled = bGen
        End If

        ' OK stays disabled when the run allows neither generating nor deleting.
        BtnOK.Enabled = OptGen.Enabled Or OptDel.Enabled
    End Sub
    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		
        Dim i As Short
        Dim j As Short
        Dim sRun As String

        i = CbRun.SelectedIndex : If i < 0 Then Exit Sub
        sRun = CbRun.Items(i)
        j = 0

        ' Bit code: 1 generate, 2 type, 4 dimensions, 8 UCS, and -1 delete. Generating with type
        ' and UCS gives 1 Or 2 Or 8 = 11.
        If OptGen.Checked Or OptGenSel.Checked Then
            j = 1
            If ChkType.Checked Then j = j Or 2
            If ChkDim.Checked Then j = j Or 4
            If optUCS.Checked Then j = j Or 8
        ElseIf OptDel.Checked Then
            j = -1
        End If
        DlgVar = New Object() {sRun, OptGenSel.Checked, j} : DlgRet = 1
        Me.Close()
        Return

    End Sub

    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click

        DlgRet = 2 : Me.Close()
        Return

    End Sub
    Private Sub OptGen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptGen.CheckedChanged
        ' Only the generate options use the type and dimension checkboxes; deleting disables them.
        ChkType.Enabled = True : ChkDim.Enabled = True
    End Sub
    Private Sub OptGenSel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptGenSel.CheckedChanged
        ChkType.Enabled = True : ChkDim.Enabled = True
    End Sub
    Private Sub OptDel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptDel.CheckedChanged
        ChkType.Enabled = False : ChkDim.Enabled = False
    End Sub
    Private Sub BtnOption_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOption.CheckStateChanged
        Dim k As Single
        Frame2.Visible = BtnOption.CheckState
        ' k is the height from the toggle's bottom to Frame2's bottom. The form grows or shrinks
        ' by k as Frame2 is shown or hidden.
        k = Frame2.Height + Frame2.Top - (BtnOption.Top + BtnOption.Height)
        If BtnOption.Checked Then
            Me.Height = Me.Height + k
        Else
            Me.Height = Me.Height - k
        End If
    End Sub
End Class
