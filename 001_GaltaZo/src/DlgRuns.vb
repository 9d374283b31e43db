Option Strict Off
Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Lists the runs stored as "Run" records, marks the current one and lets the user pick, create,
''' edit or delete a run. The result goes back through DlgRet: 1 for OK, 2 for cancel, 3 by default.
''' </summary>
Friend Class DlgRuns
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Device count of the selected run, set when the selection changes; zero when no row is
	''' selected or the run has no devices. Used by the edit and delete buttons.
	''' </summary>
	Dim ndev As Short
	
	Private Sub DlgRuns_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' chargement dialogue

        ' par defaut
        DlgRet = 3

        ' traduction du formulaire
        Translate(Me)

        LoadList(Run.CurrentRun(0))

        ' focus sur boutton OK
        BtnOK.Focus()
	End Sub
	
	Private Sub LoadList(ByVal selname As String)
		
		Dim k As Short
		Dim nrec As Object
		Dim found As Short
		Dim line(6) As String
		
		' vide la listview
		k = 0
		ListRun.Items.Clear()
		
        ' lecture des enregistrements
        found = GetXRecord("Run", "_FIRST", nrec)
		While found = 0
			' idem ?
			If nrec(0) = Run.CurrentRun(0) Then
				line(0) = ">"
			Else
				line(0) = " "
			End If
			line(1) = nrec(0)
			line(2) = GetProdName(nrec(1), 1)
			' Str keeps a leading space for positive values, so 16 gives " 16 A".
			line(3) = Str(nrec(2)) & " A"
			line(4) = GetPolName(nrec(3), nrec(1))
			' The option value is negated before the name is looked up.
			line(5) = GetOptName(-nrec(4))
			
			ListRun.Items.Add(New System.Windows.Forms.ListViewItem(line))
			
			' selection de la ligne
			If nrec(0) = selname Then
				' k equals the index of the item just added, because the list was cleared and
				' items are only appended here.
				ListRun.Items.Item(k).Selected = True
			End If
			
			k = k + 1
			
			' next
            found = GetXRecord("Run", "_NEXT", nrec)
        End While
	End Sub
	
	Private Sub ListRun_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListRun.SelectedIndexChanged
		Dim nselected As Short
		Dim txt1, txt2, name As String
		Dim nrec As Object
		Dim sset As Autodesk.AutoCAD.Interop.AcadSelectionSet

		' initialise
		If ListRun.SelectedIndices.Count > 0 Then
			nselected = ListRun.SelectedIndices(0)
		Else
			nselected = -1
		End If
        txt1 = "" : txt2 = ""

		If nselected >= 0 Then
			' affiche des infos complementaires
			name = ListRun.Items.Item(nselected).SubItems(1).Text
			txt1 = GetMsg(511)
			txt2 = name
			If name = Run.CurrentRun(0) Then txt2 = txt2 & Space(17) & GetMsg(512)
			
			' calcule le nombre de composants
            sset = GetEntities(name, "DEV")
			If sset Is Nothing Then ndev = 0 Else ndev = sset.Count
			
			' lecture des enregistrement
            If GetXRecord("Run", name, nrec) = 0 Then
                txt1 = txt1 & vbLf & GetMsg(513)
                ' Each vbLf in txt1 is matched by one in txt2, so the two labels stay aligned line
                ' by line.
                txt2 = txt2 & ControlChars.Lf + nrec(5)
                txt1 = txt1 & vbLf & GetMsg(514)
                txt2 = txt2 & vbLf & Format(ndev, "0")
                txt1 = txt1 & vbLf & GetMsg(515)
                txt2 = txt2 & ControlChars.Lf + nrec(6)
            End If
		Else
			ndev = 0
		End If
		
		' affichage
        TxtInfo1.Text = txt1
        TxtInfo2.Text = txt2

        ' activation des boutons
        BtnModif.Enabled = (nselected >= 0)
		BtnDel.Enabled = (nselected >= 0)
		
	End Sub

	Private Sub BtnNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnNew.Click
		
		' affichage dialogue de création direct
		DlgVar = ""
		' DlgVar is cleared first; on an OK exit the reload selects the row whose name equals
		' DlgVar.
		Application.ShowModalDialog(New DlgNewRun)
		
		' sortie OK ?
		If DlgRet = 1 Then
			' recharge la liste
            LoadList(DlgVar)
		End If
		
		' par default
		DlgRet = 3
		
		' focus sur boutton OK
        BtnOK.Focus()
    End Sub

    Private Sub BtnModif_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnModif.Click
        Dim selectedrun As Short

        ' pas de ligne selectionnée ?
        If ListRun.SelectedIndices.Count = 0 Then Exit Sub

        ' recupère le numero de la ligne
        selectedrun = ListRun.SelectedIndices(0)

        ' affichage dialogue de modification direct
        DlgVar = ListRun.Items.Item(selectedrun).SubItems(1).Text
        ' pas grave pour cela ?
        If ndev = 0 Then DlgVar = DlgVar + "?"

        Dim frm As New DlgNewRun

        ' DlgRet is tested right after the form is created, so a value of 2 skips showing it.
        If DlgRet = 2 Then
            ' erreur
            frm = Nothing

        Else

            ' affiche le dialogue en modal
            Application.ShowModalDialog(frm)

            ' sortie OK ?
            If DlgRet = 1 Then
                ' recharge la liste
                LoadList(DlgVar)
            End If

        End If

        ' par default
        DlgRet = 3

        ' focus sur boutton OK
        BtnOK.Focus()
    End Sub
	
	Private Sub BtnDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnDel.Click
		Dim selectedrun As Short
		Dim name, msg As String
		Dim sset As Autodesk.AutoCAD.Interop.AcadSelectionSet
		Dim block As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim ent As Autodesk.AutoCAD.Interop.Common.AcadEntity
        Dim modif As Boolean

        ' pas de ligne selectionnée ?
        If ListRun.SelectedIndices.Count = 0 Then Exit Sub

        ' recupère le numero de la ligne
        selectedrun = ListRun.SelectedIndices(0)
		name = ListRun.Items.Item(selectedrun).SubItems(1).Text
		
		' confirmation de la suppression
        msg = GetMsg(511) & " " & name & vbLf
		If ndev > 0 Then msg = msg & GetMsg(514) & Str(ndev) & vbLf
		msg = msg & vbLf & GetMsg(550)
		' Any answer but Yes leaves the drawing unchanged.
		If MsgBox(msg, MsgBoxStyle.YesNo, "GaltaZo") <> MsgBoxResult.Yes Then Exit Sub
		
		' reinitialise les entites et le bloc unique
        modif = False

        ' Devices
        sset = GetEntities(name, "DEV")
        If sset IsNot Nothing Then
            For Each ent In sset
                ent.Delete()
            Next
            modif = True
        End If

        ' Device labels
        sset = GetEntities(name, "DEVLABEL")
        If sset IsNot Nothing Then
            For Each ent In sset
                block = ent
                DelOneDevLabel(block)
                ent = block
            Next
            modif = True
        End If

        ' Wire Labels
        DelSupp(name, False, Nothing)

        ' Labels
        sset = GetEntities(name, "LABEL")
		If sset IsNot Nothing Then
			For Each ent In sset
                ent.Delete()
            Next
            modif = True
        End If

        ' biblio
        sset = GetEntities(name, "BOM")
        If sset IsNot Nothing Then
            ' nom du block unique
            Dim nomblock As String
            ' The block name is read from the first BOM entity before the loop below deletes them
            ' all.
            nomblock = CObj(sset.Item(0)).name
            For Each ent In sset
                ent.Delete()
            Next
            ' efface le block unique
            ' pas de gestion d'erreur si le block a deja ete efface
            On Error Resume Next
            ThisDrawing.Blocks.Item(nomblock).Delete()
            ' Restores normal error handling so later failures still raise.
            On Error GoTo 0
            modif = True
        End If

        ' regen si modifié
        If modif Then
            ' One regen after all the deletions, instead of one per entity.
            ThisDrawing.Regen(Autodesk.AutoCAD.Interop.Common.AcRegenType.acAllViewports)
        End If
		
		' effacement de l'enregistrement
		If DelXRecord("Run", name) = 0 Then
			
			' si c'etait la run courante, on efface
            If Run.CurrentRun(0) = name Then SetRun("")
			
			' choisi une autre ligne a selectionner
			If selectedrun = ListRun.Items.Count - 1 Then
				' The index is taken before the reload, while the deleted row is still in the
				' list. The last row falls back to the previous one, any other row to the next
				' one, and a single remaining row gives -1.
				selectedrun = selectedrun - 1
			Else
				selectedrun = selectedrun + 1
			End If
			
			' recharge la liste
			If selectedrun >= 0 Then
                LoadList(ListRun.Items.Item(selectedrun).SubItems(1).Text)
            Else
                ' An empty name leaves no row selected.
                LoadList("")
            End If
			
			' efface les eventuels enregistrements de proprietes
            DelXRecord("RunProp", name)
		End If
		
		' focus sur boutton OK
        BtnOK.Focus()
    End Sub

    Private Sub ListRun_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListRun.DoubleClick
        ' on ferme la fenetre si une ligne est active
        If ListRun.SelectedIndices.Count > 0 Then
            ' A double-click reuses OK, so it sets the current run and closes the dialog.
            BtnOK_Click(BtnOK, New System.EventArgs())
        End If
	End Sub
	
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		Dim nselected As Short
		Dim name As String
		
        ' initialise
        If ListRun.SelectedIndices.Count > 0 Then
            nselected = ListRun.SelectedIndices(0)
        Else
            nselected = -1
        End If

        If nselected >= 0 Then
            ' change la geo courante
            name = ListRun.Items.Item(nselected).SubItems(1).Text
            ' SetRun is called only when the choice differs from the current run.
            If name <> Run.CurrentRun(0) Then SetRun(name)
        End If

        ' valide
        DlgRet = 1

        ' fermeture de la fenetre
        Close()
	End Sub

    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		
		' annule
		DlgRet = 2
		
		' fermeture de la fenetre
        Close()
	End Sub
End Class
