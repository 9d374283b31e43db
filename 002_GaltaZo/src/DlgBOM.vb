' Builds a bill of materials for a run stored in the drawing, and either writes it to a CSV file
' or places it as a block in a paper-space layout. The run list comes from the "Run" xrecords.
' Layout entry 0 selects CSV export, and any later entry selects insertion into that layout.
' BtnOK_Click fetches the data from Other_3D.CreateBOM and passes it to ExportBOM or InsertBOM.
' The shared DlgRet is 3 while the dialog is open, 1 on success, and 2 on cancel or failed export.
Imports Autodesk.AutoCAD.Interop.Common

Friend Class DlgBOM
    Inherits System.Windows.Forms.Form
    '----------------------------------------------------------------------------------------------------------------------------
    '                                           PROCEDURES D'INITIALISATION DE LA DCL
    '----------------------------------------------------------------------------------------------------------------------------
    Private i As Short
    Private ret As Short
    Private txt As String
    ''' <summary>
    ''' Loop variable for the layout scan in the Load handler.
    ''' </summary>
    Private lay As Autodesk.AutoCAD.Interop.Common.AcadLayout

    Private Sub DlgBOM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bums As Object
        ' Stays 3 if the form closes without BtnOK or BtnCancel setting it.
        DlgRet = 3
        Call Language.Translate(Me)

        '-Choix Run
        i = 0
        ' Reads the "Run" records with "_FIRST" and then "_NEXT"; a return of 0 means a record
        ' came back, and its first element is listed.
        ret = ToolsACAD.GetXRecord("Run", "_FIRST", bums)
        Do While ret = 0
            CbRun.Items.Add(bums(0))
            ' CurrentRun is compared only when it holds an array; otherwise i stays 0 and the
            ' first run is preselected.
            If VarType(CurrentRun) = (vbArray Or vbObject) Then
                If bums(0) = CurrentRun(0) Then i = CShort(CbRun.Items.Count - 1)
            End If
            ret = ToolsACAD.GetXRecord("Run", "_NEXT", bums)
        Loop
        CbRun.SelectedIndex = i

        '-Choix Layout
        i = 1
        ' Entry 0 is the export choice; i starts at 1, so the first paper layout is the default
        ' unless the active layout is found.
        CbLayout.Items.Add(Language.GetMsg(1713))
        For Each lay In GaltaZo.ThisDrawing.Layouts
            ' The model-space layout is skipped, because only paper layouts can receive the table.
            If lay.ModelType = False Then
                CbLayout.Items.Add(lay.Name)
                If lay Is GaltaZo.ThisDrawing.ActiveLayout Then i = CShort(CbLayout.Items.Count - 1)
            End If
        Next lay
        CbLayout.SelectedIndex = i
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    '                                           GESTION DES EVENEMENTS DE L'INTERFACE
    '----------------------------------------------------------------------------------------------------------------------------
    Private Sub CbRun_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CbRun.SelectedIndexChanged
        ' ChkGroup depends on the run's existing "BOM" entities, so changing the run re-runs the
        ' layout check.
        CbLayout_SelectedIndexChanged(CbLayout, New System.EventArgs())
    End Sub

    Private Sub CbLayout_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CbLayout.SelectedIndexChanged
        Dim i As Short = CbLayout.SelectedIndex
        Dim j As Boolean

        ' For a layout (index > 0) both boxes are enabled; for export (index 0) only ChkGroup can
        ' be, and only if the run has no "BOM" entities; with no selection (-1) both are disabled.
        j = i > 0
        ChkLabel.Enabled = j
        If i = 0 Then j = ToolsACAD.GetEntities(CStr(CbRun.SelectedItem), "BOM") Is Nothing
        ChkGroup.Enabled = j
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    '                                           CREE UN TABLEAU DANS L'ONGLET
    '----------------------------------------------------------------------------------------------------------------------------
    Private Sub InsertBOM(ByRef name As String, ByRef bom As Object)
        '-DECLARATION DES VARIABLES
        Dim i, j, k, l As Short, nb, lmax As Short
        Dim pt, dir, constants, objs As Object
        Dim ins(2) As Double
        Dim objBlock As Autodesk.AutoCAD.Interop.Common.AcadBlock
        Dim sset As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim objAttributes As Autodesk.AutoCAD.Interop.Common.AcadBlockReference()
        Dim energyval As Autodesk.AutoCAD.Interop.Common.AcadEntity
        Dim txt, blk As String
        Dim ang As Double

        '-SELECTION DE L'ONGLET
        txt = CbLayout.SelectedItem
        ' The selected layout name is looked up and made active before anything is drawn.
        GaltaZo.ThisDrawing.ActiveLayout = GaltaZo.ThisDrawing.Layouts.Item(txt)

        '-BASCULE EN ESPACE PAPIER
        If GaltaZo.ThisDrawing.MSpace = True Then GaltaZo.ThisDrawing.MSpace = False

        '-RECHERCHE DES ENTITES PRECEDENTES
        sset = ToolsACAD.GetEntities(name, "BOM")
        blk = "BOM_" & name
        If Not (sset Is Nothing) Then
            For Each energyval In sset
                energyval.Delete()
            Next energyval
        End If
        ' The earlier "BOM_" block definition may not exist, so an error from Item or Delete is
        ' ignored.
        On Error Resume Next
        GaltaZo.ThisDrawing.Blocks.Item(blk).Delete()
        On Error GoTo 0

        '-DEFINITION DU NOMBRE DE LIGNES
        If bom Is Nothing Then nb = 1 Else nb = CShort(UBound(bom, 2) + 2)
        ReDim objAttributes(nb - 1)

        '-INITIALISATION DES VARIABLES
        constants = New Object() {"POS", "QTY", "REF", "DIM", "COM"}

        '-REGLE DES ATTRIBUTS
        ins(0) = -1000000.0# : ins(1) = -1000000.0 : ins(2) = 0.0#
        For i = 0 To nb - 1
            If i > 0 Then ins(1) = ins(1) - ang

            pt = GaltaZo.ThisDrawing.Utility.TranslateCoordinates(ins, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
            objAttributes(i) = ToolsACAD.Insert("BOMLine", pt, 1, 0)

            '-CALCUL DU POSITIONNEMENT
            If i = 0 Then
                objAttributes(i).GetBoundingBox(pt, dir)
                ang = System.Math.Abs(dir(1) - pt(1))
            End If

            '-MODIFICATION DES ATTRIBUTS
            objs = objAttributes(i).GetAttributes()
            ' Each of the first five attributes of the insert is matched to a tag; if none
            ' matches, l ends at 5 and the attribute is left unchanged.
            For k = 0 To UBound(constants)
                For l = 0 To 4
                    If objs(k).TagString = constants(l) Then Exit For
                Next l

                If l <= 4 Then
                    If i = 0 Then
                        txt = Language.GetMsg(1720 + l)
                    Else
                        txt = bom(l, i - 1)
                    End If

                    ' A first-column value longer than 10 characters is shortened to 10, keeping
                    ' its tail from the last dot found in the final six characters.
                    ' "ABCDEFGHIJKL.MN" becomes "ABCDE...MN". With no dot there, "ABCDEFGHIJKL"
                    ' becomes "..EFGHIJKL".
                    j = CShort(Len(txt))
                    lmax = 10
                    If l = 0 And j > lmax Then
                        lmax = CShort(lmax - 4)
                        j = CShort(j - 1)
                        Do While j >= 1 And lmax > 0
                            If Mid(txt, j, 1) = "." Then Exit Do
                            lmax = CShort(lmax - 1)
                            j = CShort(j - 1)
                        Loop
                        txt = Microsoft.VisualBasic.Left(txt, lmax) & ".." & Mid(txt, j)
                    End If
                    objs(k).TextString = txt
                End If
            Next k
        Next i

        '-CREATION DU BLOC
        ins(1) = -1000000.0
        objBlock = GaltaZo.ThisDrawing.Blocks.Add(ins, blk)
        ' The temporary inserts are copied into the new block definition and then deleted from the
        ' layout.
        GaltaZo.ThisDrawing.CopyObjects(objAttributes, objBlock)

        '-DELETE LES ATTRIBUTS
        For i = 0 To nb - 1
            objAttributes(i).Delete()
        Next i

        '-CREATION LABEL SI BESOIN
        If ChkLabel.Checked = True Then
            ' Label generation may change the active space, so paper space is restored afterwards.
            Call Other_3D.GenDevLabel(name, False, 0)
            GaltaZo.ThisDrawing.ActiveSpace = AcActiveSpace.acPaperSpace
        End If

        '-INSERTION DE LA NOMENCLATURE
        GaltaZo.ThisDrawing.SetVariable("CMDECHO", (0))
        txt = "._-insert " & blk & vbLf & "_s 1 _r 0 "
        GaltaZo.ThisDrawing.SendCommand(txt)
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    '                                   EXPORT LA NOMENCLATURE DANS UN FICHIER EXTERNE
    '----------------------------------------------------------------------------------------------------------------------------
    Private Sub ExportBOM(ByRef name As String, ByRef bom As Object)
        Dim i, j, k As Short
        Dim str, obj As String
        ' Starts as success; a cancelled save dialog or an error sets 2, which BtnOK_Click checks.
        DlgRet = 1
        obj = CanCADdir & name & ".CSV"
        DlgSaveFile.Filter = "*.CSV|*.CSV"
        DlgSaveFile.FileName = name & ".CSV"
        DlgSaveFile.OverwritePrompt = True
        DlgSaveFile.RestoreDirectory = True
        ' Starts in the user's Documents folder, and RestoreDirectory restores the working
        ' directory afterwards.
        DlgSaveFile.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
        If DlgSaveFile.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            DlgRet = 2
            Exit Sub
        End If

        ' Any error from this point jumps to fin; on success execution also falls through to fin,
        ' where Err.Number is 0, so the file is closed on both paths.
        On Error GoTo fin
        obj = DlgSaveFile.FileName
        FileOpen(1, obj, OpenMode.Output)
        ' Same row count as InsertBOM: a header from messages 1720 to 1724, then each row's five
        ' fields joined by ";", with the line written after the fifth field.
        If bom Is Nothing Then k = 1 Else k = CShort(UBound(bom, 2) + 2)
        For i = 0 To k - 1
            str = ""
            For j = 0 To 4
                If i = 0 Then
                    obj = Language.GetMsg(1720 + j)
                Else
                    obj = bom(j, i - 1)
                End If
                str = str & obj
                If j = 4 Then
                    PrintLine(1, str)
                Else
                    str = str & ";"
                End If
            Next j
        Next i

fin:
        If Err.Number <> 0 Then DlgRet = 2 : MsgBox(Err.Description, MsgBoxStyle.Exclamation)
        FileClose(1)
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    '                                                UTILITAIRES
    '----------------------------------------------------------------------------------------------------------------------------
    'Effacement des données techniques sur les symboles des onglets dispositions
    Private Sub RAZBOM(ByRef name As String)
        Dim i As Short
        Dim sset As Autodesk.AutoCAD.Interop.AcadSelectionSet
        Dim energyval As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim objs As Object
        Dim bufr, ref As String

        ' For each "DEV" block reference of the run, the constant REF_ and DIM_ values are copied
        ' into the editable REF and DIM attributes, and COM is set to a space.
        sset = ToolsACAD.GetEntities(name, "DEV")
        If Not (sset Is Nothing) Then
            For Each energyval In sset
                ref = ""
                bufr = ""
                objs = energyval.GetConstantAttributes()
                For i = 0 To UBound(objs)
                    Select Case objs(i).TagString
                        Case "REF_"
                            ref = RTrim(objs(i).TextString)
                        Case "DIM_"
                            bufr = RTrim(objs(i).TextString)
                            ' An empty DIM_ becomes a single space, so DIM is still overwritten
                            ' with a space.
                            If bufr = "" Then bufr = " "
                    End Select
                Next i

                ' References without a REF_ value keep their attributes as they are.
                If ref <> "" Then
                    objs = energyval.GetAttributes()
                    For i = 0 To UBound(objs)
                        Select Case objs(i).TagString
                            Case "REF"
                                objs(i).TextString = ref
                            Case "DIM"
                                objs(i).TextString = bufr
                            Case "COM"
                                objs(i).TextString = " "
                        End Select
                    Next i
                End If
            Next energyval
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    '                                           CLICK SUR LE BOUTTON OK 
    '----------------------------------------------------------------------------------------------------------------------------
    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
        '-DECLARATION DES VARIABLES
        Dim result As Object, name As String, ind As Boolean

        '-NOM DU RUN
        name = CbRun.SelectedItem

        '-LE TYPE ANALYSE
        ind = CbLayout.SelectedIndex = 0

        '-GENERATION DES DONNEES BOM
        result = Other_3D.CreateBOM(name, ChkGroup.Checked, ind)

        '-EXPORTATION SI NECESSAIRE
        If ind = True Then
            ' On cancel or a failed export the dialog stays open, so the user can choose again.
            Call ExportBOM(name, result)
            If DlgRet = 2 Then Exit Sub
        Else
            ' The form is hidden before the drawing is changed and the insert command is sent.
            Me.Hide()
            Call InsertBOM(name, result)
        End If

        ' The insertion path has no failure code, so reaching this point always reports success.
        DlgRet = 1
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
        ' Reports cancellation to the caller through DlgRet.
        DlgRet = 2
        Me.Close()
    End Sub
End Class
