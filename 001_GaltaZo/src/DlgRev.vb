Friend Class DlgRev
    ''' <summary>
    ''' Offset in DlgVar of the revision block this dialog edits; blocks start every 7 entries, at
    ''' offsets 0 to 63.
    ''' </summary>
    Dim rev As Short
    ''' <summary>
    ''' Marks a field that does not exist; such fields are shown disabled and are never written back
    ''' on OK.
    ''' </summary>
    Const UNV As String = "#Unavailable#"

#Region "Events"

    Private Sub DlgRev_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim c As Short
        Dim h As Short
        Dim x As String
        Dim y As String
        Dim lvi(3) As String
        Dim NewCol As Boolean

        ' DlgRet stays 3 if the input is rejected by the checks below; OK sets it to 1 and Cancel
        ' sets it to 2.
        DlgRet = 3
        Language.Translate(Me)
        If VarType(DlgVar) <> vbArray + vbString Then Exit Sub
        ' The array must hold ten 7-entry blocks (letter, date, modification, drawn, checked,
        ' approved, plus one unused here) and the current letter at index 70.
        If UBound(DlgVar) <> 70 Then Exit Sub

        c = Asc("A")
        rev = 0

        ' recupere les indices
        NewCol = True
        ' While no block matches the current letter, rev follows the last filled block and c
        ' becomes the letter after it; e.g. blocks "A", "B", then an empty one give rev = 7 and c
        ' = "C".
        For h = 0 To 63 Step 7
            x = DlgVar(h)
            If x <> "" And x <> "-" And x <> UNV Then
                If NewCol Then
                    rev = h
                    If Len(x) = 1 And Asc(x) >= c Then c = Asc(x) + 1
                End If
                ' The block matching the current letter is the one edited, so it stays out of the
                ' history list, and later blocks no longer move rev.
                If x = DlgVar(70) Then
                    NewCol = False
                    c = Asc(x)
                Else
                    lvi(0) = x
                    If DlgVar(h + 1) <> UNV Then
                        lvi(1) = CStr(DlgVar(h + 1))
                    Else
                        lvi(1) = ""
                    End If
                    If DlgVar(h + 2) <> UNV Then
                        lvi(2) = CStr(DlgVar(h + 2))
                    Else
                        If h = 0 Then
                            ' Only the first revision falls back to stock message 1651 when it has
                            ' no modification field.
                            lvi(2) = Language.GetMsg(1651)
                        Else
                            lvi(2) = ""
                        End If
                    End If
                    lstModif.Items.Add(New System.Windows.Forms.ListViewItem(lvi))
                End If
            End If
        Next

        ' traite dernier bloc
        y = DlgVar(rev + 2)
        If Not NewCol Then GoTo AutoDateModif

        ' Finds the first empty block after the last filled one; if there is none, h ends at 70.
        For h = rev To 63 Step 7
            If DlgVar(h) = "" Or DlgVar(h) = "-" Then Exit For
        Next
        ' In the example above, h = 14, so a new revision "C" opens at offset 14 with its
        ' modification text cleared.
        If h <= 63 And c <= Asc("Z") Then

            ' Si place libre pour une nouvelle révision
            rev = h
            NewCol = False
            y = DlgVar(rev + 2)
            If y <> UNV Then y = ""

        Else

            ' Si tous les indices sont utilisés
            c = c - 1

        End If
        ' traite indice en cours
AutoDateModif:

            EdtInd.Text = Chr(c)
            x = DlgVar(rev + 1)

            ' date
            If x <> UNV And _
            (NewCol Or x <> "" And x <> "-" And x <> "__-__-__") Then
                EdtDate.Text = x
            Else
                EdtDate.Text = Format(Today, "dd/MM/yy")
            End If
            If x = UNV Then EdtDate.Enabled = False

            ' approuvé
            x = DlgVar(rev + 5)
            If x <> UNV Then EdtApproved.Text = x
            If x = UNV Or NewCol Then
                ' Read-only mode keeps a field selectable, while a missing field is disabled.
                If NewCol Then EdtApproved.ReadOnly = True Else EdtApproved.Enabled = False
                EdtApproved.BackColor = MyBase.BackColor
            Else
                EdtApproved.Focus()
            End If

            ' verifié
            x = DlgVar(rev + 4)
            If x <> UNV Then EdtChecked.Text = x
            If x = UNV Or NewCol Then
                If NewCol Then EdtChecked.ReadOnly = True Else EdtChecked.Enabled = False
                EdtChecked.BackColor = MyBase.BackColor
            Else
                EdtChecked.Focus()
            End If

            ' dessiné
            x = DlgVar(rev + 3)
            If x <> UNV And _
            (NewCol Or x <> "" And x <> "-") Then
                EdtDrawn.Text = x
            Else
                ' Defaults to the drawing's LOGINNAME variable.
                EdtDrawn.Text = ThisDrawing.GetVariable("LOGINNAME")
            End If
            If x = UNV Or NewCol Then
                If NewCol Then EdtDrawn.ReadOnly = True Else EdtDrawn.Enabled = False
                EdtDrawn.BackColor = MyBase.BackColor
            Else
                EdtDrawn.Focus()
            End If

            ' modif
            x = y   'DlgVar(rev + 2) <- déjà pris en compte.
            If x <> UNV Then
                EdtModif.Text = x
            Else
                If rev = 0 Then
                    EdtModif.Text = Language.GetMsg(1651)
                    ' Locks the modification field for the first revision when it has no
                    ' modification text of its own.
                    NewCol = True
                End If
            End If

            If x = UNV Or NewCol Then
                If NewCol Then EdtModif.ReadOnly = True Else EdtModif.Enabled = False
                EdtModif.BackColor = MyBase.BackColor
            Else
                EdtModif.Focus()
            End If
    End Sub

    Private Sub EdtModif_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtModif.TextChanged
        Dim y As String, z As String
        Dim ok As Boolean

        ' A disabled field counts as "-", so it never blocks OK.
        If EdtModif.Enabled Then y = Trim(EdtModif.Text) Else y = "-"
        If EdtDrawn.Enabled Then z = Trim(EdtDrawn.Text) Else z = "-"

        ok = rev >= 0 And y <> "" And z <> ""
        If ok Then ok = ok And DlgVar(rev) <> UNV
        BtnOK.Enabled = ok
    End Sub

    Private Sub EdtDrawn_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtDrawn.TextChanged
        ' Editing either field re-evaluates whether OK is allowed.
        EdtModif_TextChanged(EdtModif, New System.EventArgs())
    End Sub

    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
        If rev < 0 Then
            DlgRet = 2
        Else
            ' The letter is stored both as the current index and in the block; fields marked
            ' unavailable keep their marker.
            DlgVar(70) = EdtInd.Text
            DlgVar(rev) = EdtInd.Text
            If DlgVar(rev + 1) <> UNV Then DlgVar(rev + 1) = EdtDate.Text
            If DlgVar(rev + 2) <> UNV Then DlgVar(rev + 2) = EdtModif.Text
            If DlgVar(rev + 3) <> UNV Then DlgVar(rev + 3) = EdtDrawn.Text
            If DlgVar(rev + 4) <> UNV Then DlgVar(rev + 4) = EdtChecked.Text
            If DlgVar(rev + 5) <> UNV Then DlgVar(rev + 5) = EdtApproved.Text
            DlgRet = 1
        End If
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
        DlgRet = 2
        Me.Close()
    End Sub

#End Region

End Class
