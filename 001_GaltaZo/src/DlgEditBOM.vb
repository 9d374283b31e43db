' Edits one bill-of-materials row through the shared DlgVar array: position, quantity, reference,
' dimension and comment come from DlgVar(1) to DlgVar(5), and the row's block reference in
' DlgVar(0) receives the edited attribute values. The row number is the digits after the last dot
' of the position text, and on OK the reference, dimension and comment are also copied to every
' "DEV" entity (found by GetEntities with DlgVar(6)) whose POS equals that number. BtnMove gets a
' target row from EditBOM, then shifts and renumbers the BOMLine rows and the DEV entities so the
' numbering stays contiguous. DlgRet reports the outcome: 1 after OK, 2 after Cancel, and the 3
' set on load if the form closes any other way.
Option Strict Off
Option Explicit On
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Friend Class DlgEditBOM
    Inherits System.Windows.Forms.Form

    Private Sub DlgEditBOM_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        DlgRet = 3
        Translate(Me)

        ' The " :" suffix is appended after Translate so it follows the translated caption.
        TxtPos.Text = TxtPos.Text & " :"
        EdtPos.Text = DlgVar(1)
        TxtQty.Text = TxtQty.Text & " :"
        ' RTrim turns the single space stored for a blank attribute back into an empty box.
        EdtQty.Text = RTrim(DlgVar(2))
        TxtRef.Text = TxtRef.Text & " :"
        EdtRef.Text = RTrim(DlgVar(3))
        TxtDim.Text = TxtDim.Text & " :"
        EdtDim.Text = RTrim(DlgVar(4))
        TxtCom.Text = TxtCom.Text & " :"
        EdtCom.Text = RTrim(DlgVar(5))
    End Sub

    Private Sub EdtRef_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EdtRef.TextChanged
        ' Recomputed only when the reference text changes; the button needs a non-blank reference
        ' and a quantity whose Val is above zero.
        BtnOK.Enabled = Trim(EdtRef.Text) <> "" And Val(EdtQty.Text) > 0
    End Sub

    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
        Dim J As Short
        Dim Valeur As String
        Dim LigneTab As Object
        Dim BomSelBlock As AcadSelectionSet
        Dim BomBlock As AcadBlockReference
        Dim NoLigne As Short
        Dim Boucle As Boolean

        ' Attributes are matched by tag; any tag other than QTY, REF, DIM or COM is left
        ' untouched.
        LigneTab = DlgVar(0).GetAttributes
        For J = 0 To UBound(LigneTab)
            Boucle = True
            Select Case LigneTab(J).TagString
                Case "QTY"
                    ' A disabled quantity box means the QTY attribute is not written at all.
                    If EdtQty.Enabled Then Valeur = EdtQty.Text Else Boucle = False
                Case "REF" : Valeur = EdtRef.Text
                Case "DIM" : Valeur = EdtDim.Text
                Case "COM" : Valeur = EdtCom.Text
                Case Else : Boucle = False
            End Select
            Valeur = RTrim(Valeur)
            ' An attribute is written only when its value differs; an empty value is stored as a
            ' single space.
            If Boucle And Valeur <> LigneTab(J).TextString Then
                If Valeur = "" Then Valeur = " "
                LigneTab(J).TextString = Valeur
            End If
        Next

        ' The scan starts at Len - 1, so a dot in the last character is ignored. Example: "A12.3"
        ' finds the dot at 4 and Mid from 5 gives row 3; with no dot J ends at 0 and the whole
        ' text is read.
        Valeur = DlgVar(1)
        J = Len(Valeur) - 1
        Do While J >= 1
            If Mid(Valeur, J, 1) = "." Then Exit Do
            J = J - 1
        Loop
        ' Zero is changed to -1 so an unnumbered row does not match DEV entities whose POS is
        ' empty or zero.
        NoLigne = Val(Mid(Valeur, J + 1)) : If NoLigne = 0 Then NoLigne = -1

        Valeur = DlgVar(6)
        ' GetEntities may return Nothing, in which case no DEV entity is updated.
        BomSelBlock = GetEntities(Valeur, "DEV")
        If Not BomSelBlock Is Nothing Then
            For Each BomBlock In BomSelBlock
                Boucle = False
                LigneTab = BomBlock.GetAttributes
                For J = 0 To UBound(LigneTab)
                    ' Only REF, DIM and COM are copied to matching DEV entities; QTY is not.
                    If LigneTab(J).TagString = "POS" And Val(LigneTab(J).TextString) = NoLigne Then Boucle = True
                Next
                If Boucle Then
                    For J = 0 To UBound(LigneTab)
                        Boucle = True
                        Select Case LigneTab(J).TagString
                            Case "REF" : Valeur = EdtRef.Text
                            Case "DIM" : Valeur = EdtDim.Text
                            Case "COM" : Valeur = EdtCom.Text
                            Case Else : Boucle = False
                        End Select
                        Valeur = RTrim(Valeur)
                        If Boucle And Valeur <> LigneTab(J).TextString Then
                            If Valeur = "" Then Valeur = " "
                            LigneTab(J).TextString = Valeur
                        End If
                    Next
                End If
            Next
        End If

        DlgRet = 1
        Close()
        ' The regeneration makes the changed attribute text show in all viewports.
        ThisDrawing.Regen(AcRegenType.acAllViewports)
    End Sub

    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
        DlgRet = 2
        Close()
    End Sub

    Private Sub BtnMove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnMove.Click
        Dim NoLigneRef As Short = 0
        Dim Cpt, Cpt2, DLigne, NewDLigne, NewDLigneRef As Short
        Dim Retour, value As String
        Dim Pt1, Pt2 As Object
        Dim EntityBlock As AcadEntity
        Dim BomBlock, LigneBlock As AcadBlockReference
        Dim BlockBom As AcadBlock
        Dim BomSelBlock As AcadSelectionSet

        Retour = DlgVar(1)
        Cpt = Len(Retour)
        ' Unlike the OK handler, this scan starts at the last character.
        Do While Cpt >= 1
            If Mid(Retour, Cpt, 1) = "." Then Exit Do
            Cpt = Cpt - 1
        Loop
        NoLigneRef = Val(Mid(Retour, Cpt + 1))

        ' A position with no row number makes the move do nothing.
        If NoLigneRef Then

            ' EditBOM(1) replaces DlgVar with the BOM block, so the array is saved here and
            ' restored on every path.
            Dim LigneTab : LigneTab = DlgVar
            NewDLigneRef = EditBOM(1)
            If NewDLigneRef = 0 Or NewDLigneRef = NoLigneRef Then
                DlgVar = LigneTab
                Exit Sub
            End If
            BlockBom = DlgVar
            DlgVar = LigneTab

            For Each EntityBlock In BlockBom
                If EntityBlock.ObjectName = "AcDbBlockReference" Then
                    Dim IsBomLine As Boolean = CObj(EntityBlock).name = "BOMLine"
                    ' References sitting at the block origin, as judged by TooClosed, are not
                    ' treated as rows.
                    Dim TooC As Boolean = TooClosed(CObj(EntityBlock).InsertionPoint, BlockBom.Origin)

                    If IsBomLine And Not TooC Then
                        LigneBlock = EntityBlock
                        LigneTab = LigneBlock.GetAttributes
                        For Cpt = 0 To UBound(LigneTab)
                            If LigneTab(Cpt).TagString = "POS" Then
                                Retour = LigneTab(Cpt).TextString
                                Cpt2 = Len(Retour)
                                Do While Cpt2 >= 1
                                    If Mid(Retour, Cpt2, 1) = "." Then Exit Do
                                    Cpt2 = Cpt2 - 1
                                Loop
                                DLigne = Val(Mid(Retour, Cpt2 + 1))

                                ' Shift rule: moving row 5 to 2 gives row 5 a shift of -3 and rows
                                ' 2 to 4 a shift of +1 each (they become 3 to 5); moving 2 to 5
                                ' gives row 2 +3 and rows 3 to 5 -1 each.
                                NewDLigne = 0
                                If DLigne = NoLigneRef Then
                                    NewDLigne = NewDLigneRef - NoLigneRef
                                ElseIf NewDLigneRef < NoLigneRef And (DLigne >= NewDLigneRef) And DLigne < NoLigneRef Then
                                    NewDLigne = 1
                                ElseIf NewDLigneRef > NoLigneRef And DLigne > NoLigneRef And DLigne <= NewDLigneRef Then
                                    NewDLigne = -1
                                End If

                                If DLigne > 0 And NewDLigne Then
                                    LigneBlock.GetBoundingBox(Pt1, Pt2)
                                    Pt2(0) = 0
                                    ' Each row moves by its own bounding-box height per position,
                                    ' downward for a positive shift.
                                    Pt2(1) = -(Pt2(1) - Pt1(1)) * NewDLigne
                                    Pt2(2) = 0
                                    Pt1 = PT000.Clone
                                    LigneBlock.Move(Pt1, Pt2)
                                    DLigne = DLigne + NewDLigne

                                    ' The new POS text is DlgVar(6), a dot and the row number,
                                    ' shortened to 10 characters when longer.
                                    Retour = DlgVar(6) + "." + Format(DLigne, "0")
                                    Cpt2 = Len(Retour)
                                    NewDLigne = 10
                                    ' With d digits after the last dot the prefix keeps 7 - d
                                    ' characters. Example: "ABCDEFGHIJ.12" (13 characters) keeps
                                    ' "ABCDE" and becomes "ABCDE...12".
                                    If Cpt2 > NewDLigne Then
                                        NewDLigne = NewDLigne - 4
                                        Cpt2 = Cpt2 - 1
                                        Do While Cpt2 >= 1
                                            If Mid(Retour, Cpt2, 1) = "." Then Exit Do
                                            NewDLigne = NewDLigne - 1
                                            Cpt2 = Cpt2 - 1
                                        Loop
                                        Retour = Strings.Left(Retour, NewDLigne) + ".." + Mid(Retour, Cpt2)
                                    End If
                                    If LigneTab(Cpt).TextString <> Retour Then LigneTab(Cpt).TextString = Retour

                                    ' The row that landed on the target position also updates
                                    ' DlgVar(1) and the position box.
                                    If DLigne = NewDLigneRef Then
                                        DlgVar(1) = Retour
                                        EdtPos.Text = Retour
                                    End If

                                End If
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next

            Retour = DlgVar(6)
            BomSelBlock = GetEntities(Retour, "DEV")
            If Not BomSelBlock Is Nothing Then
                For Each BomBlock In BomSelBlock
                    LigneTab = BomBlock.GetAttributes
                    For Cpt = 0 To UBound(LigneTab)
                        If LigneTab(Cpt).TagString = "POS" Then
                            ' DEV entities store the row number as plain text, so Val reads it
                            ' directly with no dot scan.
                            DLigne = Val(LigneTab(Cpt).TextString)
                            NewDLigne = 0
                            If DLigne = NoLigneRef Then
                                NewDLigne = NewDLigneRef - NoLigneRef
                            ElseIf NewDLigneRef < NoLigneRef And (DLigne >= NewDLigneRef) And DLigne < NoLigneRef Then
                                NewDLigne = 1
                            ElseIf NewDLigneRef > NoLigneRef And (DLigne > NoLigneRef) And DLigne <= NewDLigneRef Then
                                NewDLigne = -1
                            End If
                            ' The same shift rule as for the rows keeps DEV numbering matched to
                            ' the moved rows.
                            If DLigne > 0 And NewDLigne Then
                                DLigne = DLigne + NewDLigne
                                value = Format(DLigne, "0")
                                If LigneTab(Cpt).TextString <> value Then
                                    LigneTab(Cpt).TextString = value
                                End If
                            End If
                            Exit For
                        End If
                    Next
                Next
            End If

            ThisDrawing.Regen(AcRegenType.acAllViewports)
            ' The regeneration shows the moved rows, and the form is shown again.
            Me.Show()
        End If
    End Sub
End Class
