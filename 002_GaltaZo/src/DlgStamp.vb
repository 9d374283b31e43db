' Edits the title-block attribute values on the paper-space layouts of ThisDrawing and sets the
' scale of each layout's BKG_VIEW viewport. Load runs Init, which builds the tag table vtag and
' the scale table vzoom, lists the layouts that hold a matching attribute in spin, and then drives
' SpinLayout_ValueChanged. That handler sets the shared lay, pvp and pvpzoom and calls
' UpdateFields(0) to read the attributes into the controls and DlgVar. OK calls UpdateFields(1),
' which writes the values back and applies the combo's scale through UpdateZoom. DlgRet tells the
' caller how the dialog closed.
Option Strict Off
Option Explicit On
Partial Friend Class DlgStamp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Marker stored in DlgVar for a DlgVar-backed field that no scanned attribute supplied;
    ''' entries holding it are never written back to the drawing.
    ''' </summary>
    Private Const UNV As String = "#Unavailable#"

    ''' <summary>
    ''' Signature of ScaleText, so that it can be posted through BeginInvoke.
    ''' </summary>
    Delegate Sub delegateText(ByVal text As String)

    ''' <summary>
    ''' Layout chosen by the spinner, or the active layout when none qualifies; UpdateFields and
    ''' UpdateZoom compare against it to tell the current layout from the others.
    ''' </summary>
    Dim lay As Autodesk.AutoCAD.Interop.Common.AcadLayout
    ''' <summary>
    ''' First viewport on layer BKG_VIEW in lay, or Nothing.
    ''' </summary>
    Dim pvp As Autodesk.AutoCAD.Interop.Common.AcadPViewport
    ''' <summary>
    ''' Custom scale captured from pvp when the layout changes; any combo selection resets it to 0
    ''' and only re-reads it when no standard scale matches.
    ''' </summary>
    Dim pvpzoom As Double

    'N° layou->N° TextListe
    Dim spin(100) As Short
    'TextListe->Champ
    '---------
    'N° page
    'Nb page(s)
    'Echelle
    'Folio 1
    'Folio 2
    'Folio 3
    'Folio 4
    'Folio 5
    'Projet 1
    'Projet 2
    'Projet 3
    'Projet 4
    'Projet 5
    'Unit
    'Code diffusion
    'Projet
    'Numéro
    'Variante
    'Index
    'Indice 0
    'Date 0
    'Modif 0
    'Dessinateur 0
    'Verificateur 0
    'Approbateur 0
    'Architecte 0
    'Indice 1 etc.
    Dim vtag As Object

    'TextListe->Valeur , position ="driver"
    Dim vzoom As Object

    Private Sub DlgStamp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' DlgRet starts at 3 and keeps that value if the form closes other than through OK (1) or
        ' Cancel (2).
        DlgRet = 3

        Dim frm As Object = Me
        Language.Translate(frm)

        Init()
        ' Called after Init because the spinner handler skips ShowLayout while the form is not yet
        ' visible.
        Me.ShowLayout()

    End Sub

    Private Sub Init()

        Dim j As Object
        Dim i As Object
        Dim s As Object
        Dim u As Object
        Dim act As Object

        ' Indexes 0 to 69 hold ten revision rows of seven fields (IN, DA, MO, DE, VE, AP, AR), so
        ' row k starts at 7*k and its modification text is at 7*k+2; slot 70 is read into EdtInd
        ' after DlgRev returns 1.
        DlgVar = New String(70) {}
        DlgVar(70) = ""

        ' Triples of (control or DlgVar index, flags, attribute tag). Flag 1 marks a field shared
        ' by all layouts, flag 2 a value held in DlgVar instead of a control, and flag 4 lets the
        ' scale combo take its value from the viewport; flag 1024 is set only during a read pass.
        ' The tags sit at indexes 2, 5, 8 and so on, so loops step down by 3 from UBound, and
        ' vtag(8) is the scale tag used by UpdateZoom.
        vtag = New Object() {EdtNum, 0, "NUPAGE", EdtNb, 1, "NBPAGE", CbScale, 4, "ECHELLE", EdtF1, 1, "LIBFOLO1", EdtF2, 1, "LIBFOLO2", EdtF3, 1, "LIBFOLO3", EdtF4, 1, "LIBFOLO4", EdtF5, 1, "LIBFOLO5", EdtP1, 1, "LIBPROJ1", EdtP2, 1, "LIBPROJ2", EdtP3, 1, "LIBPROJ3", EdtP4, 1, "LIBPROJ4", EdtP5, 1, "LIBPROJ5", EdtDept, 1, "UNITE", EdtCode, 1, "CODEDIFFUS", EdtProject, 1, "PROJET", EdtDoc, 1, "DOCUMENT", EdtVar, 1, "VARIANTE", EdtInd, 1, "INDICE", 0, 3, "IN0", 1, 3, "DA0", 2, 3, "MO0", 3, 3, "DE0", 4, 3, "VE0", 5, 3, "AP0", 6, 3, "AR0", 7, 3, "IN1", 8, 3, "DA1", 9, 3, "MO1", 10, 3, "DE1", 11, 3, "VE1", 12, 3, "AP1", 13, 3, "AR1", 14, 3, "IN2", 15, 3, "DA2", 16, 3, "MO2", 17, 3, "DE2", 18, 3, "VE2", 19, 3, "AP2", 20, 3, "AR2", 21, 3, "IN3", 22, 3, "DA3", 23, 3, "MO3", 24, 3, "DE3", 25, 3, "VE3", 26, 3, "AP3", 27, 3, "AR3", 28, 3, "IN4", 29, 3, "DA4", 30, 3, "MO4", 31, 3, "DE4", 32, 3, "VE4", 33, 3, "AP4", 34, 3, "AR4", 35, 3, "IN5", 36, 3, "DA5", 37, 3, "MO5", 38, 3, "DE5", 39, 3, "VE5", 40, 3, "AP5", 41, 3, "AR5", 42, 3, "IN6", 43, 3, "DA6", 44, 3, "MO6", 45, 3, "DE6", 46, 3, "VE6", 47, 3, "AP6", 48, 3, "AR6", 49, 3, "IN7", 50, 3, "DA7", 51, 3, "MO7", 52, 3, "DE7", 53, 3, "VE7", 54, 3, "AP7", 55, 3, "AR7", 56, 3, "IN8", 57, 3, "DA8", 58, 3, "MO8", 59, 3, "DE8", 60, 3, "VE8", 61, 3, "AP8", 62, 3, "AR8", 63, 3, "IN9", 64, 3, "DA9", 65, 3, "MO9", 66, 3, "DE9", 67, 3, "VE9", 68, 3, "AP9", 69, 3, "AR9"}

        ' Pairs of (viewport scale, label). The entries are AcViewportScale values except 125,
        ' 150, 200 and 250, which UpdateZoom treats as denominators; the leading -1 pair becomes
        ' combo item 0, which CbScale_SelectedIndexChanged fills from the viewport.
        vzoom = New Object() {-1, "", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_1, "1:1", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_2, "1:2", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_4, "1:4", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_8, "1:8", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_10, "1:10", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_16, "1:16", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_20, "1:20", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_30, "1:30", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_40, "1:40", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_50, "1:50", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_100, "1:100", 125, "1:125", 150, "1:150", 200, "1:200", 250, "1:250", 500, "1:500", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp2_1, "2:1", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp4_1, "4:1", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp8_1, "8:1", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp10_1, "10:1", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp100_1, "100:1", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_128in_1ft, "1/128i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_64in_1ft, "1/64i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_32in_1ft, "1/32i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_16in_1ft, "1/16i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp3_32in_1ft, "3/32i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_8in_1ft, "1/8i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp3_16in_1ft, "3/16i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_4in_1ft, "1/4i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp3_8in_1ft, "3/8i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1_2in_1ft, "1/2i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp3_4in_1ft, "3/4i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1in_1ft, "1i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp3in_1ft, "3i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp6in_1ft, "6i=1'", Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVp1ft_1ft, "1i=1'"}

        j = UBound(vzoom)
        ' Only label indexes 1 to 31 are walked, so the combo gets the first 16 pairs, from the
        ' empty entry through 1:250.
        j = 31
        CbScale.Items.Clear()

        For i = 1 To j Step 2

            Dim rr As String
            If vzoom(i) <> "" Then
                rr = vzoom(i)
                s = InStr(1, rr, "i")
                ' A label containing i gets an inch mark in its place, e.g. 1/8i=1' would show as
                ' 1/8"=1'.
                If s > 0 Then rr = Strings.Left(rr, s - 1) & """" & Mid(rr, s + 1)
            Else
                rr = Language.GetMsg(1616)
            End If
            CbScale.Items.Add(rr)
            ' Compacts vzoom in place so that vzoom(k) holds the scale of combo item k; the write
            ' index (i-1)/2 never reaches cells still to be read, e.g. i = 5 copies vzoom(4) into
            ' vzoom(2).
            vzoom(CbScale.Items.Count - 1) = vzoom(i - 1)

        Next i

        'Init Tableau de layouts pour la remplir
        SpinLayout.Minimum = 0
        ' s ends as the number of qualifying layouts minus one; act becomes the spinner position
        ' of the active layout and defaults to the first listed one.
        s = -1
        act = 0
        For i = 0 To ThisDrawing.Layouts.Count - 1

            lay = ThisDrawing.Layouts.Item(i)
            ' Only paper-space layouts are scanned; a layout qualifies when a block reference in
            ' it carries an attribute whose tag appears in vtag.
            If Not (lay.ModelType) Then
                Dim ent As Autodesk.AutoCAD.Interop.Common.AcadEntity
                Dim f As Boolean : f = False
                For Each ent In lay.Block
                    If ent.ObjectName = "AcDbBlockReference" Then
                        'Verifie la presence de la nomenclature
                        Dim tt As Object : tt = ent.GetAttributes()
                        For j = UBound(tt) To 0 Step -1
                            For u = UBound(vtag) To 2 Step -3
                                If vtag(u) = tt(j).TagString Then f = True : Exit For
                            Next
                            If f Then Exit For
                        Next
                    End If
                    If f Then Exit For
                Next

                If f Then

                    'Si le layout contient la nomenclature, le memoriser
                    s = s + 1
                    spin(s) = i
                    'Et verifier s'il est trop tard pour continuer (trop de layouts)
                    If lay Is ThisDrawing.ActiveLayout Then act = s
                    ' spin has 101 slots, so scanning stops once position 100 is filled.
                    If s = 100 Then Exit For

                End If
            End If

        Next i

        ' With no qualifying layout the spinner is pinned at -1, which SpinLayout_ValueChanged
        ' maps to the active layout, and OK stays disabled; Minimum is lowered before Maximum so
        ' the range -1..-1 is valid.
        If s = -1 Then
            'Aucun layout n'a la nomenclature : bloquer
            SpinLayout.Minimum = -1
            act = -1
            BtnOK.Enabled = False
        End If

        SpinLayout.Maximum = s
        ' The layout name gets the highlight colour unless exactly one layout qualifies, matching
        ' the colour UpdateFields gives per-layout fields.
        If s <> 0 Then
            'Afficher la ligne du cartouche
            TxtLayout.BackColor = System.Drawing.SystemColors.Info
        End If

        ' ValueChanged fires only on an actual change, so when the spinner already sits on act the
        ' handler is called directly to load the fields.
        If SpinLayout.Value = act Then
            'Deja positionne sur ActiveLayout, forcer l'appel de l'event
            SpinLayout_ValueChanged(SpinLayout, New System.EventArgs())
        Else
            'Sinon se positionner sur ActiveLayout, puis sur le layout valide
            'qu'on verra en quittant des etats a traiter
            SpinLayout.Value = act
        End If
        SpinLayout.Value = act

    End Sub

    ''' <summary>
    ''' Selecting index 0 pulls the scale from pvp: a standard scale that matches a list entry
    ''' selects that entry's text, otherwise the custom scale is shown as 1:n. The static inakt flag
    ''' blocks the re-entry caused by setting CbScale.Text inside the handler.
    ''' </summary>
    Private Sub CbScale_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CbScale.SelectedIndexChanged
        'Appelee aussi pendant l'init ou le focus est mis sur l'echelle
        'pour le mettre sur la ligne du cartouche -> activite "retour"
        'avec autant de monde => securite necessaire
        Static inakt As Boolean = False

        If Not (inakt) Then
            inakt = True
            ' Clearing pvpzoom on every selection makes UpdateZoom use the list entry or the typed
            ' text, unless this handler just loaded a custom scale.
            pvpzoom = 0
            If CbScale.SelectedIndex = 0 Then
                If Not pvp Is Nothing Then
                    Dim j As Short, r As Double, zz As String
                    For j = CbScale.Items.Count - 1 To 1 Step -1
                        If pvp.StandardScale = vzoom(j) Then
                            CbScale.Text = CbScale.Items.Item(j) : Exit For
                        End If
                    Next
                    ' The downward search leaves j at 0 when no list entry matches.
                    If j < 1 Then
                        'Pas trouve -> mettre l'echelle personnalisee
                        pvpzoom = pvp.CustomScale
                        r = pvpzoom
                        If r <> 0 Then
                            ' Example: a custom scale of 0.02 gives r = 50 and the text 1:50;
                            ' 0.008 gives 1:125.
                            r = 1 / r
                            zz = "1:" & Format(r, "0.###")
                            j = Len(zz)
                            ' Drops a trailing decimal separator that the format may leave on a
                            ' whole number.
                            If Mid(zz, j, 1) = "." Or Mid(zz, j, 1) = "," Then
                                zz = Strings.Left(zz, j - 1)
                            End If
                            ' Posted with BeginInvoke so the text is set after this handler and
                            ' its guard have returned.
                            Me.BeginInvoke(New delegateText(AddressOf ScaleText), New Object() {zz})
                        End If
                    End If
                End If
            End If
            inakt = False
        End If

    End Sub

    ''' <summary>
    ''' Selecting the whole text lets the user's typing replace it.
    ''' </summary>
    Private Sub ScaleText(ByVal txt As String)
        CbScale.Text = txt
        CbScale.SelectionStart = 0
        CbScale.SelectionLength = txt.Length
    End Sub

    ''' <summary>
    ''' When DlgRev returns 1, EdtInd takes DlgVar(70) and EdtModif takes the modification text of
    ''' each revision row with that index, so a later matching row overrides an earlier one; row 0
    ''' with an unavailable text shows Language.GetMsg(1651) instead.
    ''' </summary>
    Private Sub BtnRev_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnRev.Click

        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New DlgRev)
        If DlgRet = 1 Then
            EdtInd.Text = DlgVar(70)
            Dim j As Short
            For j = 0 To 69 Step 7
                If DlgVar(j) = EdtInd.Text Then
                    If DlgVar(j + 2) <> UNV Then
                        EdtModif.Text = DlgVar(j + 2)
                    ElseIf j = 0 Then
                        EdtModif.Text = Language.GetMsg(1651)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Maps the spinner position through spin to a layout, sets lay and pvp from it, and reloads
    ''' every field with UpdateFields(0).
    ''' </summary>
    Private Sub SpinLayout_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpinLayout.ValueChanged

        Dim spv As Short = SpinLayout.Value
        If spv >= 0 Then
            spv = spin(SpinLayout.Value) : lay = ThisDrawing.Layouts.Item(spv)
            TxtLayout.Text = lay.Name
            If Me.Visible Then
                'Si la procedure est appelee pendant le load, des methodes
                '"non implementees" echouent, ne pas les executer
                ShowLayout()
            End If
        Else
            ' Position -1 means no layout qualifies, so the active layout is used for the viewport
            ' lookup.
            lay = ThisDrawing.ActiveLayout
            TxtLayout.Text = Language.GetMsg(1630)
        End If
        'Trouver le viewport dans le layout
        pvpzoom = 0 : pvp = Nothing
        Dim ent As Autodesk.AutoCAD.Interop.Common.AcadEntity
        For Each ent In lay.Block
            ' Only the first viewport on layer BKG_VIEW is taken; pvpzoom keeps its custom scale
            ' for UpdateZoom.
            If ent.ObjectName = "AcDbViewport" And ent.Layer = "BKG_VIEW" Then
                pvp = ent
                pvpzoom = pvp.CustomScale
                Exit For
            End If
        Next
        UpdateFields(0)

    End Sub

    ''' <summary>
    ''' Makes lay the drawing's active layout, so lay must already be set.
    ''' </summary>
    Public Sub ShowLayout()
        'Si spin negatif, pas de layout a afficher
        If SpinLayout.Value >= 0 Then ThisDrawing.ActiveLayout = lay
    End Sub

    ''' <summary>
    ''' bsave chooses the pass: a negative value reruns Init and then reads; 0 reads the attributes
    ''' of every listed layout into the controls and DlgVar; 1 writes them back to every listed
    ''' layout; 2 writes to the active layout only. Write passes end with UpdateZoom.
    ''' </summary>
    Public Sub UpdateFields(ByVal bsave As Short)

        If (bsave < 0) Then
            Init()
            bsave = 0
        End If

        Dim ilmax As Short = SpinLayout.Maximum
        Dim j As Short, il As Short
        Dim fld As Short
        Dim onel As Boolean
        Dim oldl As Autodesk.AutoCAD.Interop.Common.AcadLayout
        For il = 0 To ilmax
            ' With bsave = 2 the first iteration uses the active layout and the loop ends after
            ' it; with no listed layout the loop does not run at all.
            If bsave <> 2 Then oldl = ThisDrawing.Layouts.Item(spin(il)) Else oldl = ThisDrawing.ActiveLayout
            ' onel marks the chosen layout; fields without flag 1 are read from and written to
            ' this layout only.
            onel = oldl Is lay

            Dim ent As Autodesk.AutoCAD.Interop.Common.AcadEntity
            For Each ent In oldl.Block
                If ent.ObjectName = "AcDbBlockReference" Then
                    Dim tt As Object : tt = ent.GetAttributes()
                    For j = UBound(tt) To 0 Step -1
                        Dim ba As Autodesk.AutoCAD.Interop.Common.AcadAttributeReference : ba = tt(j)
                        For fld = UBound(vtag) To 2 Step -3
                            If vtag(fld) = ba.TagString Then
                                Dim f As Short = vtag(fld - 1), noproact As Boolean, noprobut As Boolean
                                ' noproact means the field is shared across layouts (flag 1);
                                ' noprobut means a control holds the value (flag 2 clear). For
                                ' DlgVar fields BtnOK stands in as c, so its Enabled state gates
                                ' the write.
                                noproact = (f And 1) <> 0 : noprobut = (f And 2) = 0
                                Dim c As System.Windows.Forms.Control
                                If noprobut Then c = vtag(fld - 2) Else c = BtnOK
                                If bsave > 0 Then
                                    If (noproact Or onel) And c.Enabled Then
                                        'Recopier le champ dans le layout
                                        Dim v As String : v = ""
                                        If noprobut Then
                                            v = c.Text
                                        ElseIf DlgVar(vtag(fld - 2)) <> UNV Then
                                            v = DlgVar(vtag(fld - 2))
                                        End If
                                        If v <> "" Then ba.TextString = v
                                    End If
                                Else
                                    If noproact Or onel Then
                                        'Recopier le layout dans le champ s'il n'est pas "deja ok"
                                        If (f And 1024) = 0 Or onel Then
                                            If noprobut Then
                                                c.Text = ba.TextString
                                            Else
                                                DlgVar(vtag(fld - 2)) = ba.TextString
                                            End If
                                        End If
                                        'Sauvegarder le fait que la valeur a ete recopiee
                                        vtag(fld - 1) = f Or 1024
                                        If noprobut Then
                                            c.Enabled = True
                                            'Changer bgcol si ce n'est ni un bouton ni un champ "unavail" vers "pas renseigne"
                                            If Not (c Is EdtInd) And Not (c Is EdtModif) Then
                                                ' Shared fields, or any field when only one layout
                                                ' is listed, get the normal window colour;
                                                ' per-layout fields on a multi-layout drawing get
                                                ' the highlight colour.
                                                If noproact Or ilmax = 0 Then c.BackColor = System.Drawing.SystemColors.Window Else c.BackColor = System.Drawing.SystemColors.Info
                                            End If
                                        End If
                                    End If 'noproact
                                End If 'bsave>0
                            End If
                        Next
                    Next
                End If
            Next
            If bsave = 2 Then Exit For
        Next
        ' Fields that no attribute supplied are cleared and disabled, or marked unavailable in
        ' DlgVar; found fields have flag 1024 cleared, so the flag is clear again between calls.
        If bsave = 0 Then
            'Marquer tous les champs qui n'ont pas d'objet dans le layout
            '"pas renseigne" ou desactive si bouton
            For fld = UBound(vtag) To 2 Step -3
                Dim f As Short = vtag(fld - 1), noprobut As Boolean
                noprobut = (f And 2) = 0
                If (f And 1024) = 0 Then
                    If noprobut Then
                        Dim c As System.Windows.Forms.Control : c = vtag(fld - 2)
                        'Remettre a vide/desactive si ce n'est pas un champ "unavail" et (pas un bouton OU le  pvp n'existe pas)
                        If (f And 4) = 0 Or (c Is CbScale And pvp Is Nothing) Then
                            c.Text = "" : c.Enabled = False
                            'Remettre bgcol s'il ne s'agit ni d'un bouton ni d'un champ "unavail"
                            If Not (c Is EdtInd) And Not (c Is EdtModif) Then c.BackColor = Me.BackColor
                        Else
                            'L'echelle correspond a un champ DlgVar "unavailable", attendre une echelle
                            'de viewport, d'ou le comportement special de la combo.
                            c.BackColor = Me.BackColor
                            ' Selecting index 0 fires CbScale_SelectedIndexChanged, which fills
                            ' the combo from the viewport's scale.
                            If c Is CbScale And Not pvp Is Nothing Then CbScale.SelectedIndex = 0
                        End If
                    Else
                        'Bouton OK ou annuler, mettre dans DlgVar
                        DlgVar(vtag(fld - 2)) = "#Unavailable#"
                    End If
                Else
                    'Sinon reset le flag
                    vtag(fld - 1) = f And Not 1024
                End If
            Next
            'Mettre l'indication de modif si la case mod est pas vide
            If EdtInd.Text <> "" Then
                ' Same lookup as BtnRev_Click: EdtModif takes the modification text of the
                ' revision row whose index equals EdtInd.
                For j = 0 To 69 Step 7
                    If DlgVar(j) = EdtInd.Text Then
                        If DlgVar(j + 2) <> UNV Then
                            EdtModif.Text = DlgVar(j + 2)
                        ElseIf j = 0 Then
                            EdtModif.Text = Language.GetMsg(1651)
                        End If
                    End If
                Next
            End If
        Else
            'Cas general : mettre a jour les objets zoom dans les layouts
            If bsave = 2 Then
                oldl = ThisDrawing.ActiveLayout
            Else
                oldl = lay
            End If
            ' The viewport scale is applied only on write passes: to the active layout for bsave =
            ' 2, and otherwise to lay.
            UpdateZoom(oldl)
        End If

    End Sub

    ''' <summary>
    ''' Sets the scale of the first BKG_VIEW viewport in tlay from CbScale. For a layout other than
    ''' lay, or when the combo is empty, the combo text is first replaced with the layout's scale
    ''' attribute, or 1:1 if it has none, so the combo changes as a side effect.
    ''' </summary>
    Private Sub UpdateZoom(ByRef tlay As Autodesk.AutoCAD.Interop.Common.AcadLayout)

        Dim zz As String
        If Not tlay.ModelType Then
            Dim j As Short, n As Short
            Dim r As Double, d As Double
            Dim vp As Autodesk.AutoCAD.Interop.Common.AcadPViewport
            Dim ent As Autodesk.AutoCAD.Interop.Common.AcadEntity
            Dim tt As Object
            Dim onel As Boolean = tlay Is lay
            vp = Nothing
            'Trouver le viewport et l'echelle inscrite dans le cartouche
            For Each ent In tlay.Block
                If ent.ObjectName = "AcDbViewport" And ent.Layer = "BKG_VIEW" And vp Is Nothing Then
                    vp = ent
                    ' Stops early once both the viewport and a non-empty scale attribute have been
                    ' found; an unassigned zz compares equal to the empty string.
                    If zz <> "" Then Exit For
                End If
                If ent.ObjectName = "AcDbBlockReference" Then
                    tt = ent.GetAttributes()
                    For j = UBound(tt) To 0 Step -1
                        If tt(j).TagString = vtag(8) Then
                            zz = tt(j).TextString
                            Exit For
                        End If
                    Next
                End If
            Next
            If Not vp Is Nothing Then
                If CbScale.Text = "" Or Not onel Then
                    If zz = "" Then zz = "1:1"
                    CbScale.Text = zz
                End If
                r = 0
                n = CbScale.SelectedIndex
                ' A list entry below 100 is an AcViewportScale value; 125, 150, 200 and 250 become
                ' custom scales, e.g. 200 gives r = 0.005.
                If n > 0 Then
                    'Echelle de la liste : standard ou 1/n
                    n = vzoom(n)
                    If n < 100 Then
                        vp.StandardScale = n
                    Else
                        r = 1 / n
                    End If
                ElseIf onel And pvpzoom > 0 Then
                    r = pvpzoom
                Else
                    'Echelle saisie : "a:b" avec virgule ou point decimal
                    zz = CbScale.Text
                    n = InStr(1, zz, ",")
                    Do While n > 0
                        zz = Strings.Left(zz, n - 1) & "." & Mid(zz, n + 1)
                        n = InStr(n, zz, ",")
                    Loop
                    r = Val(zz)
                    n = InStr(1, zz, ":")
                    If n > 0 Then
                        d = Val(Mid(zz, n + 1))
                        If d > 0 Then r = r / d
                    End If
                End If
                ' r stays 0 after a standard scale was set or when the text cannot be parsed, so
                ' only positive custom results reach the viewport.
                If r > 0 Then
                    vp.StandardScale = Autodesk.AutoCAD.Interop.Common.AcViewportScale.acVpCustomScale
                    vp.CustomScale = r
                End If
            End If
        End If

    End Sub

    Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
        ' Writes every listed layout and its viewport before the regeneration shows the result.
        UpdateFields(1)
        ThisDrawing.Regen(Autodesk.AutoCAD.Interop.Common.AcRegenType.acAllViewports)
        DlgRet = 1
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
        ' DlgRet 2 tells the caller that nothing was written.
        DlgRet = 2
        Me.Close()
    End Sub
End Class
