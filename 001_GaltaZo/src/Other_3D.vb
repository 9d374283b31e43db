' Creates and maintains the annotation objects tied to a named run in the active AutoCAD drawing:
' run labels, bills of material, device labels with leaders, and support blocks. Text comes from
' the run's XRecord and from device block attributes (REF, DIM, COM, POS, RUN), and the results
' are written back into attributes or new anonymous blocks. Labels and supports find their device
' through a constant DEV attribute that holds the device handle. A device finds its label through
' a 1005 XData entry. Most inserting routines push the UCS and save system variables first, then
' restore them. In GenSupp, GetSupportInfos measures each device and the result goes into Run.KVar
' before Run.Execute runs; InsertSupport then reads Run.KVar as a string of five-character tokens.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports System.Math

Module Other_3D

'Extension RunLabel
 '----------------------------------------------------------------------------------------------------------------
 Public Sub InsertRunLabel(ByRef name As String)

  Dim rlbl() As AcadEntity
  Dim blref As AcadBlockReference
  Dim scale As Double
  Dim pt0(2) As Double
  Dim sset As AcadSelectionSet

   ' Deletes every LABEL block already present for this run before the new one is made, so
   ' repeated calls do not pile up labels.
   sset = ToolsACAD.GetEntities(name, "LABEL")

   If Not sset Is Nothing Then
    For Each blref In sset
     blref.Delete()
    Next
   End If

   ' The block is inserted far away at -1000000,-1000000,0, and copybase below uses the same
   ' coordinates as its base point, so the pasted copy is positioned relative to its own insertion
   ' point.
   pt0(0) = -1000000 : pt0(1) = -1000000 : pt0(2) = 0

   ' Val gives 0 for an empty or non-numeric setting, and the next line turns that into 1; a
   ' setting of "0.5" gives a half-size label.
   scale = Val(Tools.GetParam("GaltaZo.CFG", "Preferences", "LabelScale"))
   If scale <= 0 Then scale = 1

   ' In a layout with no active model space viewport the label is inserted at scale 1 regardless
   ' of the setting.
   If ThisDrawing.ActiveSpace = AcActiveSpace.acPaperSpace AndAlso Not ThisDrawing.MSpace Then scale = 1

   blref = ToolsACAD.Insert("RunLabel", pt0, scale)

   If Not blref Is Nothing Then

    ' The set returned here serves only as a container: it is cleared and then holds just the new
    ' block, so UpdateRunLabel fills in that one label and no other.
    sset = ToolsACAD.GetEntities("", "LABEL")    'nur  LABEL - löscht nicht namensbezogen
    sset.Clear()

    ReDim rlbl(0)
    rlbl(0) = blref
    sset.AddItems(rlbl)
    ' bconst is True so that constant MSG attributes of the fresh insertion also get their
    ' translated text.
    UpdateRunLabel(name, sset, True)

    ThisDrawing.SetVariable("CMDECHO", 0)

    'copybase aufrufen
    Dim cmd As String
    ' The handent expression resolves the new block through its handle, so only that block is
    ' copied to the clipboard; the trailing spaces finish the object selection.
    cmd = "._copybase " & "-1000000,-1000000,0 (handent " & Chr(34) & blref.Handle & Chr(34) & ")  "
    ThisDrawing.SendCommand(cmd)

    ' The temporary insertion is erased after copying, so only the copy placed by pasteclip
    ' remains in the drawing.
    cmd = "._erase (handent " & Chr(34) & blref.Handle & Chr(34) & ")  "
    ThisDrawing.SendCommand(cmd)

    'pasteclip aufrufen
    ThisDrawing.SendCommand("._pasteclip ")

  End If

 End Sub

 ''' <summary>
 ''' Reads the run's XRecord once and then fills each block in sset. Index 0 feeds RUN, 1 is the
 ''' product key for GetProdName, 2 is the rating, 3 the polarity, 4 the option and 5 the comment. A
 ''' non-zero result from GetXRecord leaves every block untouched.
 ''' </summary>
 Public Sub UpdateRunLabel(ByRef name As String, ByRef sset As AcadSelectionSet, ByRef bconst As Boolean)

  Dim i As Short
  Dim rlbl, atts As Object
  Dim blref As AcadBlockReference
  Dim text, msgText As String

   If sset Is Nothing Then Exit Sub
   If sset.Count = 0 Then Exit Sub

   If ToolsACAD.GetXRecord("Run", name, rlbl) <> 0 Then Exit Sub

   For Each blref In sset

    ' Constant attributes whose tag starts with MSG get the message numbered by the rest of the
    ' tag; for tag MSG1730, GetMsg(1730) is used. If the message is empty, the tag text itself is
    ' shown.
    If bconst Then
     atts = blref.GetConstantAttributes
     For i = UBound(atts) To 0 Step -1
      text = atts(i).TagString
      If Left(text, 3) = "MSG" Then
       msgText = Language.GetMsg(Val(Mid(text, 4)))
       If msgText = "" Then msgText = text
       atts(i).TextString = msgText
      End If
     Next
    End If

    atts = blref.GetAttributes
    For i = UBound(atts) To 0 Step -1
     Select Case atts(i).TagString
      Case "RUN"
       text = rlbl(0)
      Case "PRODUCT-RATING"
       ' Format "0" rounds the rating to a whole number, so a rating of 63.4 shows as "63 A".
       text = Run.GetProdName(rlbl(1), 1) & " - " & Format(rlbl(2), "0") & " A"
      Case "PRODUCT"
       text = Run.GetProdName(rlbl(1), 1)
      Case "RATING"
       text = Format(rlbl(2), "0") & " A"
      Case "POLARITY"
       text = Run.GetPolName(rlbl(3), rlbl(1))
      Case "OPTION"
       text = Run.GetOptName(rlbl(4))
      Case "COMMENT"
       text = rlbl(5)
      Case Else
       text = ""
     End Select
     ' An empty result leaves the attribute as it was, so unknown tags and empty XRecord fields
     ' never blank existing text.
     If text <> "" Then atts(i).TextString = text
    Next

   Next

 End Sub

 ''' <summary>
 ''' Sets only the RUN attribute, taken from XRecord index 0. bconst selects constant or normal
 ''' attributes; the scan runs from the last attribute and stops at the first RUN tag it meets.
 ''' </summary>
 Public Sub UpdateAttRun(ByRef name As String, ByRef sset As AcadSelectionSet, ByRef bconst As Boolean)

  Dim i As Short
  Dim rlbl, atts As Object
  Dim blref As AcadBlockReference

   If sset Is Nothing Then Exit Sub
   If sset.Count = 0 Then Exit Sub

   If ToolsACAD.GetXRecord("Run", name, rlbl) <> 0 Then Exit Sub

   For Each blref In sset

    If bconst Then
     atts = blref.GetConstantAttributes 'Merkmal
    Else
     atts = blref.GetAttributes
    End If

    For i = UBound(atts) To 0 Step -1
     If atts(i).TagString = "RUN" Then
      atts(i).TextString = rlbl(0)
      Exit For
     End If
    Next

   Next

 End Sub

'BOM
 '----------------------------------------------------------------------------------------------------------------
 Public Function CreateBOM(ByRef name As String, ByRef bGroup As Boolean, ByRef bExport As Boolean)

  ' k counts the rows written so far and starts at 0. Each row of bom holds 0 the position label,
  ' 1 the quantity, 2 REF, 3 DIM and 4 COM.
  Dim i, j, k, pos As Short
  Dim prop As String
  Dim bom(,) As String
  Dim sset As AcadSelectionSet
  Dim ent As AcadEntity
  Dim atts As Object
  Dim blk2 As AcadBlock
  Dim blref As AcadBlockReference
  Dim pref As String
  Dim pdim As String
  Dim pcom As String
  Dim qty As String

   ' Export mode reads the rows back from the BOMLine blocks inside the existing BOM block.
   ' Otherwise, or when no BOM block is found, the rows are built from the run's device blocks.
   If bExport Then 'Stückliste aus Attribut
    sset = ToolsACAD.GetEntities(name, "BOM")
   End If

   If Not sset Is Nothing Then

    blref = sset.Item(0)
    blk2 = ThisDrawing.Blocks.Item(blref.Name)
    ' The entity count of the block definition caps the number of BOMLine rows; the unused columns
    ' are trimmed at the end.
    ReDim bom(4, blk2.Count - 1)

    For Each ent In blk2

     If ent.ObjectName = "AcDbBlockReference" Then
      ' A BOMLine inserted at or too close to the block origin is skipped.
      If ent.name = "BOMLine" And Not Tools.TooClosed(ent.InsertionPoint, blk2.Origin) Then
       blref = ent
       atts = blref.GetAttributes
       pos = 0
       qty = ""
       pref = ""
       pdim = ""
       pcom = ""
       For i = 0 To UBound(atts)
        Select Case atts(i).TagString
         Case "POS"
          prop = atts(i).TextString
          ' Finds the last dot in the POS text and parses the number after it, so "X.12" gives 12.
          ' Text without a dot leaves j at 0, and the whole text is parsed. The label is then
          ' rebuilt with the current run name as its prefix.
          For j = Len(prop) To 1 Step -1
           If Mid(prop, j, 1) = "." Then Exit For
          Next
          pos = Val(Mid(prop, j + 1)) ' in POS Stelle von Punkt in Lageposition
          prop = name & "." & Format(pos, "0")
         Case "QTY"
          qty = atts(i).TextString
         Case "REF"
          pref = atts(i).TextString
         Case "DIM"
          pdim = atts(i).TextString
         Case "COM"
          pcom = atts(i).TextString
        End Select
       Next
       ' Lines whose position parses to 0 are left out of the list.
       If pos > 0 Then

        ' Insertion sort by the number after the name and dot. With rows numbered 1, 3, 5 and pos
        ' 4, the row numbered 5 moves one slot down, the scan stops at 3, and the new row fills
        ' slot 2. A row whose number equals pos also moves down, so the new row lands before it.
        For i = k - 1 To 0 Step -1
         j = Val(Mid(bom(0, i), Len(name) + 2))
         If j < pos Then Exit For
         For j = 0 To 4
          bom(j, i + 1) = bom(j, i)
         Next
        Next
        i += 1
        bom(0, i) = prop
        bom(1, i) = qty
        bom(2, i) = pref
        bom(3, i) = pdim
        bom(4, i) = pcom
        k += 1
       End If
      End If
     End If
    Next

   Else 'Stückliste für Label generieren, nimm alle Produktsymbole (DEV)

    k = 0

    sset = ToolsACAD.GetEntities(name, "DEV")
    If sset Is Nothing Then Exit Function

    ReDim bom(4, sset.Count - 1)

    ' Devices are walked from the last selection item to the first, and row numbers are given in
    ' order of first appearance along that walk.
    For j = sset.Count - 1 To 0 Step -1
     ent = sset.Item(j)

     pref = ""
     pdim = ""
     pcom = ""
     atts = ent.GetAttributes

     For i = 0 To UBound(atts)
      Select Case atts(i).TagString
       Case "REF"
        pref = RTrim(atts(i).TextString)
       Case "DIM"
        pdim = RTrim(atts(i).TextString)
       Case "COM"
        pcom = RTrim(atts(i).TextString)
      End Select
     Next

     ' Devices with an empty REF get POS "0" and are not counted in any row.
     If pref <> "" Then

      i = k
      ' With bGroup set, a device whose REF and DIM both match an existing row raises that row's
      ' quantity. If the search runs through without a match, i ends at k and a new row is made.
      If bGroup Then
       For i = 0 To k - 1
        If pref = bom(2, i) And pdim = bom(3, i) Then Exit For
       Next
      End If

      If i = k Then
       k += 1
       ' A new row takes the next number; with name "R1" the third distinct row becomes "R1.3"
       ' with quantity "1".
       bom(0, i) = name & "." & Format(k, "0")
       bom(1, i) = "1"
       bom(2, i) = pref
       bom(3, i) = pdim
       bom(4, i) = pcom
      Else
       bom(1, i) = Format(Val(bom(1, i)) + 1, "0")
       ' A grouped row keeps the first non-empty comment among its devices.
       If bom(4, i) = "" And pcom <> "" Then bom(4, i) = pcom
      End If
      prop = Mid(bom(0, i), Len(name) + 2)

     Else
      prop = "0"
     End If

     ' Writes the row number back to each device's POS attribute, and only when the text differs.
     ' In export mode a device list is built without touching the drawing.
     If Not bExport Then
      atts = ent.GetAttributes
      For i = 0 To UBound(atts)
       If atts(i).TagString = "POS" And atts(i).TextString <> prop Then atts(i).TextString = prop
      Next
     End If

    Next j

   End If

   ' ReDim Preserve may only change the last dimension, which is why rows are indexed by the
   ' second dimension; this trims the array to k rows.
   If k > 0 And k - 1 < UBound(bom, 2) Then ReDim Preserve bom(4, k - 1)

   If k > 0 Then
    CreateBOM = bom
   Else
    CreateBOM = Nothing
   End If

 End Function

 ''' <summary>
 ''' Prompts until the user picks a BOMLine inside a BOM_ block or cancels; a cancel returns 0. Any
 ''' other pick prompts again. Ext 0 uses prompt 1730, any other value uses 1731.
 ''' </summary>
 Public Function EditBOM(ByRef Ext As Short) As Short
  Dim i As Short
  Dim pos As Short
  Dim pickpt As Object
  Dim vert, vvar As Object
  Dim ent As AcadEntity
  Dim blref As AcadBlockReference
  Dim blk As AcadBlock
  Dim name As String
  Dim ok As Boolean
  Dim msg As Short

   Do

    If Ext = 0 Then
     msg = 1730 'Bauteilposition
    Else
     msg = 1731
    End If

    ok = ToolsACAD.GetEntity(ent, pickpt, Language.GetMsg(msg))

    If Not ok Then Exit Do

    ok = False

    If ent.ObjectName = "AcDbBlockReference" Then

     blref = ent

     If Left(blref.Name, 4) = "BOM_" Then

      blk = ThisDrawing.Blocks.Item(ent.name)
      name = Mid(ent.name, 5)

      ' Moves the pick point into block definition coordinates by taking away the insertion point
      ' and adding the block origin. With the insert at (100,50), origin (0,0) and a pick at
      ' (130,60), the result is (30,10).
      pickpt(0) = pickpt(0) - blref.InsertionPoint(0) + blk.Origin(0)
      pickpt(1) = pickpt(1) - blref.InsertionPoint(1) + blk.Origin(1)

      For Each ent In blk

       If ent.ObjectName = "AcDbBlockReference" Then
        If ent.name = "BOMLine" And Not Tools.TooClosed(ent.InsertionPoint, blk.Origin) Then
         ent.GetBoundingBox(vert, vvar)
         ' vert and vvar receive the min and max corners of the line's bounding box; both
         ' variables are reused afterwards for the attributes and the result.
         If pickpt(0) >= vert(0) And pickpt(0) <= vvar(0) And pickpt(1) >= vert(1) And pickpt(1) <= vvar(1) Then
          blref = ent
          vert = blref.GetAttributes
          ' Result layout: 0 the BOMLine reference, 1 POS, 2 QTY, 3 REF, 4 DIM, 5 COM, 6 the run
          ' name taken from the block name after "BOM_".
          vvar = New Object() {blref, "", "", "", "", "", name}
          For i = 0 To UBound(vert)
           Select Case vert(i).TagString
            Case "POS"
             vvar(1) = vert(i).TextString
            Case "QTY"
             vvar(2) = vert(i).TextString
            Case "REF"
             vvar(3) = vert(i).TextString
            Case "DIM"
             vvar(4) = vert(i).TextString
            Case "COM"
             vvar(5) = vert(i).TextString
           End Select
          Next
          ok = True
          ' Exit Do leaves both the For Each scan and the prompt loop once a line is hit.
          Exit Do
         End If
        End If
       End If
      Next
     End If
    End If
   Loop

   If Not ok Then
    EditBOM = 0
   Else
    ' Returns the number after the last dot of POS, using the same parse as CreateBOM.
    For pos = Len(vvar(1)) To 1 Step -1
     If Mid(vvar(1), pos, 1) = "." Then Exit For
    Next

    EditBOM = Val(Mid(vvar(1), pos + 1))

    ' Ext 0 hands the row to DlgEditBOM through the shared DlgVar. Otherwise DlgVar receives the
    ' BOM block definition.
    If Ext = 0 Then
     DlgVar = vvar
     Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New DlgEditBOM)
    Else
     DlgVar = blk
    End If

   End If

 End Function

 ''' <summary>
 ''' Gives the block of the first selected entity the name "BOM_" plus the run name. An existing
 ''' definition with that name is deleted first, and errors from either step are ignored.
 ''' </summary>
 Public Sub UpdateBOM(ByRef name As String, ByRef sset As AcadSelectionSet)

  Dim blref As AcadBlockReference
  Dim blk As AcadBlock


   If sset Is Nothing Then Exit Sub
   If sset.Count = 0 Then Exit Sub

   blref = sset.Item(0)
   blk = ThisDrawing.Blocks.Item(blref.Name)

   On Error Resume Next
   ThisDrawing.Blocks.Item("BOM_" & name).Delete()
   blk.Name = "BOM_" & name
   On Error GoTo 0

 End Sub

'Label
 '-------------------------------------------------------------------------------------------------------------------------------------------
 Public Sub GenDevLabel(ByRef name As String, ByRef bsel As Boolean, ByRef opts As Short)

  Dim i, j, k, l, m As Short
  Dim sset As AcadSelectionSet
  Dim blrefs() As AcadBlockReference
  Dim blref As AcadBlockReference
  Dim nblk As AcadBlockReference
  Dim nlabel As AcadBlock
  Dim label(0) As AcadEntity
  Dim el() As AcadEntity
  Dim ent As AcadEntity
  Dim leader As AcadLeader
  Dim str As String
  Dim vert As String
  Dim labtext As String
  Dim pname As String
  Dim scale As Double
  Dim vlead(5) As Double
  Dim xtype, xdata, vlab, vdat, vpos, voff As Object
  Dim bFirst As Boolean

   ' A negative opts removes every device label of the run. Otherwise bit 1 takes the POS number,
   ' bit 2 takes letters from REF, and bit 4 takes the constant LAB_ text.
   If opts < 0 Then

    sset = ToolsACAD.GetEntities(name, "DEVLABEL")

    If Not sset Is Nothing Then
     For Each ent In sset
      DelOneDevLabel(ent)
     Next
    End If

   Else

    ' The suffix "sel" limits the search to selected devices when bsel is set.
    pname = name : str = "DEV" : If bsel Then str &= "sel"

    sset = ToolsACAD.GetEntities(name, str)
    If sset Is Nothing Then Exit Sub

    ' The devices are copied into an array because sset is reused inside the loop for each
    ' device's label.
    ReDim blrefs(sset.Count - 1)
    For k = 0 To sset.Count - 1
     blrefs(k) = sset.Item(k)
    Next k

    bFirst = True
    ThisDrawing.ActiveSpace = AcActiveSpace.acModelSpace

    ' After the copy loop k equals the device count, so i walks every device from last to first.
    For i = k - 1 To 0 Step -1

     blref = blrefs(i)
     j = 0 : vert = "" : labtext = ""
     vlab = blref.GetAttributes
     For k = 0 To UBound(vlab)
      If (opts And 1) = 1 And vlab(k).TagString = "POS" Then j = Val(vlab(k).TextString)
      If (opts And 2) = 2 And vlab(k).TagString = "REF" Then
       ' Keeps the first run of uppercase letters from REF starting at character 6. Leading
       ' characters that are not uppercase letters are stripped, and the text is cut at the first
       ' such character after a letter. "ABCDE-K12M" gives "-K12M", then "K12M", then "K".
       vert = Mid(vlab(k).TextString, 6)
       l = 1
       Do While l <= Len(vert)
        m = Asc(Mid(vert, l))
        If m < 65 Or m > 90 Then
         If l = 1 Then
          vert = Mid(vert, 2)
          l = 0
         Else
          vert = Left(vert, l - 1)
         End If
        End If
        l += 1
       Loop
      End If
     Next
     If (opts And 4) = 4 Then
      vlab = blref.GetConstantAttributes 'Merkmal
      For k = 0 To UBound(vlab)
       If vlab(k).TagString = "LAB_" Then
        labtext = vlab(k).TextString
       End If
      Next
     End If

     ' The label offset starts as the PT000 value. A 1012 XData entry replaces it with the stored
     ' offset, and a 1005 entry names the label currently linked to the device.
     vdat = PT000.Clone

     sset = Nothing : nblk = Nothing

     blref.GetXData("GaltaZo", xtype, xdata)

     If Not xdata Is Nothing Then
      For k = UBound(xdata) To 0 Step -1
       If xtype(k) = 1005 Then 'RUN
        On Error Resume Next
        ' HandleToObject raises for an unknown or erased handle; the error is turned into Nothing.
        nblk = ThisDrawing.HandleToObject(xdata(k))
        If Err.Number <> 0 Then nblk = Nothing
        On Error GoTo 0
       End If
       If xtype(k) = 1012 Then
        vdat = xdata(k)
       End If
      Next
     End If

     ' An existing label is reused only when its constant DEV attribute holds this device's
     ' handle. The first DEV tag decides either way.
     If Not nblk Is Nothing Then
      vlab = nblk.GetConstantAttributes
      For k = 0 To UBound(vlab)
       If vlab(k).TagString = "DEV" Then
        If vlab(k).TextString = blref.Handle Then
         sset = ThisDrawing.SelectionSets.Item("CanCADsset")
         label(0) = nblk
         sset.Clear()
         sset.AddItems(label)
         Exit For
        Else
         Exit For
        End If
       End If
      Next
     End If

     If j > 0 Then 'Set Label

      If sset Is Nothing Then
       ' The first new label of this call inserts DevLabel and reads LabelScale; later labels
       ' insert BLOCK_DevLabel and keep that scale.
       If bFirst Then
        str = "DevLabel"
        scale = Val(Tools.GetParam("GaltaZo.CFG", "Preferences", "LabelScale"))
        If scale <= 0 Then scale = 1
        bFirst = False
       Else
        str = "BLOCK_DevLabel"
       End If

       ' The stored offset is converted from the device's OCS into UCS as a displacement, and the
       ' insertion point from WCS into UCS. Their sum is where the leader starts, and the label
       ' sits 10 * scale higher in UCS Y.
       voff = ThisDrawing.Utility.TranslateCoordinates(vdat, AcCoordinateSystem.acOCS, AcCoordinateSystem.acUCS, True, blref.Normal)
       vdat = ThisDrawing.Utility.TranslateCoordinates(blref.InsertionPoint, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)

       vdat(0) += voff(0)
       vdat(1) += voff(1)
       vdat(2) += voff(2)

       vpos = vdat.Clone
       vpos(1) += 10 * scale

       nblk = ToolsACAD.Insert(str, vpos)

       ' The insertion only supplies the definition. Its entities are copied into a new anonymous
       ' *L block, so each label has its own definition carrying RUN and DEV.
       nlabel = ThisDrawing.Blocks.Item(nblk.Name) : nblk.Delete()

       k = nlabel.Count : ReDim el(k - 1)

       For k = k - 1 To 0 Step -1 : el(k) = nlabel.Item(k) : Next k

       nlabel = ThisDrawing.Blocks.Add(PT000, "*L")
       ThisDrawing.CopyObjects(el, nlabel)

       'Attribute einfügen
       k = 3 'acAttributeModeInvisible + acAttributeModeConstant

       nlabel.AddAttribute(100, k, "RUN", nlabel.Origin, "RUN", name)
       nlabel.AddAttribute(100, k, "DEV", nlabel.Origin, "DEV", blref.Handle)

       'Block einfügen
       str = "BLOCK_" & nlabel.Name
       nblk = ToolsACAD.Insert(str, vpos, scale)

       sset = ThisDrawing.SelectionSets.Item("CanCADsset")

       label(0) = nblk
       sset.Clear()
       sset.AddItems(label)

       ' Stores the new label's handle in the device's 1005 XData entries so a later call finds
       ' and reuses it. A device without XData gets no link back.
       If Not xdata Is Nothing Then
        For k = UBound(xdata) To 0 Step -1
         If xtype(k) = 1005 Then 'RUN
          xdata(k) = nblk.Handle
         End If
        Next
        blref.SetXData(xtype, xdata)
       End If

       ' The leader is built in WCS from the device point to the label and uses the label block as
       ' its annotation; DelOneDevLabel relies on that link.
       vdat = ThisDrawing.Utility.TranslateCoordinates(vdat, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, False)
       vpos = ThisDrawing.Utility.TranslateCoordinates(vpos, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, False)

       For k = 0 To 2
        vlead(k) = vdat(k)
        vlead(k + 3) = vpos(k)
       Next

       leader = ThisDrawing.ModelSpace.AddLeader(vlead, nblk, AcLeaderType.acLineNoArrow)
       leader.color = ACAD_COLOR.acWhite
       On Error Resume Next
       leader.Layer = "LABEL"
       On Error GoTo 0

      End If

      ' Fills the label text. POS is underlined with %%U, so name "R1" and position 7 give
      ' "%%UR1.7".
      If Not sset Is Nothing Then

       For Each nblk In sset

        vlab = nblk.GetConstantAttributes 'Merkmal

        For k = 0 To UBound(vlab)
         Select Case vlab(k).TagString
         Case "POS" : vlab(k).TextString = "%%U" & pname & "." & Format(j, "0")
         Case "REF" : vlab(k).TextString = " " & vert
         Case "DIM" : vlab(k).TextString = " " & labtext
         End Select
        Next

       Next

      End If

     ElseIf Not sset Is Nothing Then  'Del Labels
      For Each nblk In sset
       DelOneDevLabel(nblk)
      Next
     End If

    Next i

    ' Final sweep: labels whose DEV handle no longer resolves to an object are deleted together
    ' with their leaders.
    sset = ToolsACAD.GetEntities(name, "DEVLABEL")

    If Not sset Is Nothing Then

     For Each blref In sset
      vert = ""
      vlab = blref.GetConstantAttributes
      For k = 0 To UBound(vlab)
       If vlab(k).TagString = "DEV" Then
        vert = vlab(k).TextString
        On Error Resume Next
        ThisDrawing.HandleToObject(vert)
        If Err.Number <> 0 Then vert = ""
        On Error GoTo 0
        Exit For
       End If
      Next
      If vert = "" Then DelOneDevLabel(blref)
     Next

     On Error Resume Next
     ThisDrawing.SelectionSets.Item("GenDevLabel").Delete()
     On Error GoTo 0

    End If

    ThisDrawing.Regen(AcRegenType.acAllViewports)

   End If

 End Sub

 ''' <summary>
 ''' Deletes the first leader whose annotation is this label, then the label itself. The filter
 ''' {0,"LEADER"} selects by DXF entity type, and the named selection set is removed afterwards.
 ''' </summary>
 Public Sub DelOneDevLabel(ByRef ent As AcadBlockReference)

  Dim sset As AcadSelectionSet
  Dim leader As AcadLeader

   sset = ToolsACAD.SelectionSet("DelDevLabel", New Object() {0, "LEADER"}, False)

   If Not sset Is Nothing Then
    For Each leader In sset
     If leader.Annotation Is ent Then
      leader.Delete()
      Exit For
     End If
    Next
   End If

   ent.Delete()

   On Error Resume Next
   ThisDrawing.SelectionSets.Item("DelDevLabel").Delete()
   On Error GoTo 0

 End Sub

'Modify produce symbol
 '-------------------------------------------------------------------------------------------------------------------------------------------
 Public Sub EditProp(ByRef Ext As Short)

  Dim ok As Boolean
  Dim i, l As Short
  Dim answer As MsgBoxResult
  Dim msg As String
  Dim basept, ary As Object
  Dim ent As AcadEntity
  Dim blref As AcadBlockReference
  Dim myblk As AcadBlock
  Dim el() As AcadEntity
  Dim sset As AcadSelectionSet
  Dim vert As Object
  Dim xtype(2) As Short
  Dim vvar(2) As Object

   ' Repeats the pick. A *D block without usable RUN and REF/MSG data prompts again silently. Any
   ' other object asks a Yes/No/Cancel question: No prompts again, Yes builds a new device and
   ' Cancel ends.
   Do

    ok = ToolsACAD.GetEntity(ent, basept, Language.GetMsg(2280)) 'Bauteil selektieren

    If Not ok Then Exit Sub

    If ent.ObjectName = "AcDbBlockReference" Then
     blref = ent
     If Left(blref.Name, 2) = "*D" Then
      vert = blref.GetAttributes
      ary = New Object() {blref, "", "", "", "", ""}
      For i = 0 To UBound(vert)
       Select Case vert(i).TagString
       Case "REF" : ary(1) = vert(i).TextString
       Case "DIM" : ary(2) = vert(i).TextString
       Case "COM" : ary(3) = vert(i).TextString
       Case "POS" : ary(4) = vert(i).TextString
       Case "RUN" : ary(5) = vert(i).TextString
       End Select
      Next
      ' ary layout: 0 the block, 1 REF, 2 DIM, 3 COM, 4 POS, 5 RUN. A device is usable when RUN is
      ' set and it has a REF or a COM starting with MSG.
      ok = (ary(5) <> "" And (ary(1) <> "" Or Left(ary(3), 3) = "MSG"))
      If ok Then
       Exit Do
      End If
      Continue Do
     End If
    End If

    msg = Language.GetMsg(2281) & Chr(13) & Language.GetMsg(2282)

    answer = MsgBox(msg, MsgBoxStyle.YesNoCancel, "GaltaZo")

    If answer <> MsgBoxResult.No Then Exit Do

   Loop

   ' After a valid pick, answer keeps its default value, which is neither Cancel nor Yes, so
   ' control goes straight to the dialog.
   If answer = MsgBoxResult.Cancel Then
     ok = False
   ElseIf answer = MsgBoxResult.Yes Then

    msg = "" & Chr(10) & Language.GetMsg(2283)
    ThisDrawing.Utility.Prompt(msg)

    ent.Highlight(True)
    ' The filter leaves out inserts whose name matches *D; the backquote makes the asterisk
    ' literal. This keeps existing devices from being nested, and the picked object is added back
    ' explicitly.
    vert = New Object() {-4, "<NOT", -4, "<AND", 0, "INSERT", 2, "`*D*", -4, "AND>", -4, "NOT>"}
    sset = ToolsACAD.SelectionSet("", vert, True)
    ent.Highlight(False)

    ReDim el(0) : el(0) = ent : sset.AddItems(el)

    msg = "" & Chr(10) & Language.GetMsg(2284) & " "
    ' BLIPMODE is turned off only while the base point is picked and is restored right after.
    vert = ThisDrawing.GetVariable("BLIPMODE") : ThisDrawing.SetVariable("BLIPMODE", 0)
    basept = ToolsACAD.GetPoint(Nothing, msg) ' Nothing on cancel, where Utility.GetPoint raises
    ok = Not basept Is Nothing : ThisDrawing.SetVariable("BLIPMODE", vert)

    If ok Then

     l = sset.Count - 1 : ReDim el(l)

     For i = 0 To l
      el(i) = sset.Item(i)
     Next

     ' The new anonymous *D block has its base at the picked point. The selected objects are
     ' copied into it, and the originals are erased once the attributes are added.
     myblk = ThisDrawing.Blocks.Add(basept, "*D")
     ThisDrawing.CopyObjects(el, myblk)

     ary = New Object() {Nothing, "?", "", "", "", Run.CurrentRun(0)}

     ' Mode 1 makes RUN, REF, DIM, COM and POS invisible but editable. Mode 3 adds constant to
     ' REF_ and DIM_, whose values GetSupportInfos reads later.
     i = 1
     myblk.AddAttribute(100, i, "RUN", myblk.Origin, "RUN", ary(5))
     myblk.AddAttribute(100, i, "REF", myblk.Origin, "REF", ary(1))
     myblk.AddAttribute(100, i + 2, "REF_", myblk.Origin, "REF_", ary(1))
     myblk.AddAttribute(100, i, "DIM", myblk.Origin, "DIM", ary(2))
     myblk.AddAttribute(100, i + 2, "DIM_", myblk.Origin, "DIM_", ary(2))
     myblk.AddAttribute(100, i, "COM", myblk.Origin, "COM", ary(3))
     myblk.AddAttribute(100, i, "POS", myblk.Origin, "POS", ary(4))

     For i = 0 To l : el(i).Delete() : Next

     ' UCSICON is capped at 3 before it is restored. The insertion happens with the world UCS
     ' pushed and then popped, so the block lines up with the world axes.
     vert = ThisDrawing.GetVariable("UCSICON")
     If vert > 3 Then vert = 3
     ThisDrawing.SetVariable("UCSICON", 0)

     ToolsACAD.UCS("PUSH+WCS", PT000, PT100, PT010)

     msg = "BLOCK_" & myblk.Name

     blref = ToolsACAD.Insert(msg, basept)

     ToolsACAD.UCS("POP")

     ThisDrawing.SetVariable("UCSICON", vert)

     ' XData gets the application name, a zero label offset under 1012 and handle "0" under 1005.
     ' GenDevLabel later reads the offset and replaces the handle with its label's.
     xtype(0) = 1001 : vvar(0) = "GaltaZo"
     xtype(1) = 1012 : vvar(1) = PT000.Clone
     xtype(2) = 1005 : vvar(2) = "0"
     blref.SetXData(xtype, vvar)

     blref.Update()

     ary(0) = blref

    End If

   End If

  If ok Then
   DlgVar = ary
   Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New DlgProp)
  End If

 End Sub

'supports manually
 '-------------------------------------------------------------------------------------------------------------------------------------------
 Public Sub GenSupp(ByRef name As String, ByRef bsel As Boolean, ByRef opts As Short)

  Dim j As Short
  Dim vvar, ucsicon As Object
  Dim sset As AcadSelectionSet
  Dim blrefs() As AcadBlockReference
  Dim blref As AcadBlockReference
  Dim str As String
  Dim runrec As Object
  Dim pt(2) As Double

   ' A negative opts removes all supports of the run and places none.
   If opts < 0 Then
    DelSupp(name, False, Nothing)
    Exit Sub
   End If

   str = "DEV" : If bsel Then str &= "sel"

   sset = ToolsACAD.GetEntities(name, str)

   If Not sset Is Nothing Then

    ReDim blrefs(sset.Count - 1)
    For j = 0 To sset.Count - 1
     blrefs(j) = sset.Item(j)
    Next j

    ' With opts bit 8, pt is taken as a UCS direction and expressed in world; the translated UCS
    ' origin is subtracted so that only the direction remains.
    pt = PT001.Clone

    If (opts And 8) = 8 Then
     pt = ThisDrawing.Utility.TranslateCoordinates(pt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, False)
     vvar = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, False)
     pt(0) -= vvar(0) : pt(1) -= vvar(1) : pt(2) -= vvar(2)
    End If

    ThisDrawing.ActiveSpace = AcActiveSpace.acModelSpace

    ucsicon = ThisDrawing.GetVariable("UCSICON")
    If ucsicon > 3 Then ucsicon = 3
    ThisDrawing.SetVariable("UCSICON", 0)
    ToolsACAD.UCS("PUSH")

    For j = sset.Count - 1 To 0 Step -1

     blref = blrefs(j)

     ' Supports already linked to this device are removed before the new ones are built.
     DelSupp(name, True, blref) 'vorhandene Supports löschen

     vvar = GetSupportInfos(blref, pt)
     Run.KVar = vvar

     ' The support script is chosen by the first three characters of the run's product (XRecord
     ' index 1), or of the device REF_ when the run has no record. Product "ABC123" runs
     ' "ABC__Supports_".
     If ToolsACAD.GetXRecord("Run", name, runrec) = 0 Then
      str = runrec(1)
     Else
      str = vvar(0)
     End If

     Run.Execute(Left(str, 3) & "__Supports_")

     ' Run.KVar, as left by the script, is passed on as the support token string.
     InsertSupport(name, blref, Run.KVar, vvar)

    Next

    ToolsACAD.UCS("POP")
    ThisDrawing.SetVariable("UCSICON", ucsicon)

   End If

   ' A final pass without a device deletes supports whose DEV handle no longer resolves.
   DelSupp(name, True, Nothing)
   ThisDrawing.Regen(AcRegenType.acAllViewports)

 End Sub

 ''' <summary>
 ''' bHandle False deletes every DEVSUPP block of the run. bHandle True with a device deletes those
 ''' whose DEV matches its handle; with Nothing it deletes those whose DEV handle fails to resolve.
 ''' </summary>
 Public Sub DelSupp(ByVal name As String, ByVal bHandle As Boolean, ByRef blref As AcadBlockReference)

  Dim i As Integer
  Dim delOK As Boolean
  Dim ent As AcadEntity
  Dim atr As Object
  Dim sset As AcadSelectionSet

   sset = ToolsACAD.GetEntities(name, "DEVSUPP")
   If sset Is Nothing Then Exit Sub

   For Each ent In sset
    delOK = Not bHandle
    If bHandle Then
     atr = ent.GetConstantAttributes
     For i = 0 To UBound(atr)
      If atr(i).TagString = "DEV" Then
       If blref Is Nothing Then
        On Error Resume Next
        blref = ThisDrawing.HandleToObject(atr(i).TextString)
        delOK = (Err.Number <> 0)
        On Error GoTo 0
        ' blref is reset so the next block again takes the resolve test instead of a handle
        ' comparison against the object just looked up.
        blref = Nothing
       Else
        delOK = (blref.Handle = atr(i).TextString)
       End If
      End If
     Next
    End If
    If delOK Then ent.Delete()
   Next

 End Sub

 ''' <summary>
 ''' Scans the device block for snap blocks and meshes. It builds a local UCS from the snaps,
 ''' derives the profile direction codes and measurements, and returns them in one array for the
 ''' support script and InsertSupport.
 ''' </summary>
 Public Function GetSupportInfos(ByVal ent As AcadBlockReference, ByVal vert() As Double)

  Dim idx, jsup As Integer
  Dim imin, nmin, hmin, mmin, msize, nsz As Integer
  Dim x, y, zdir, Hauptcosz As Integer
  Dim iloc, jloc As Double

  Dim vref(2) As Double
  Dim pz(2) As Double
  Dim pdir(2) As Double
  Dim vva2(2) As Double
  Dim vvar(2) As Double
  Dim vva1(2) As Double
  Dim vtxt(2) As Double
  Dim vtex(2) As Double
  Dim vdir(2) As Double

  Dim sup(11) As Double

  Dim atr As Object
  Dim blk, myblk As AcadBlock
  Dim entity, subent As AcadEntity
  Dim blref, myblref As AcadBlockReference
  Dim pmesh1, pmesh2 As AcadPolygonMesh
  Dim bname, devref As String
  Dim pos, pname As String

   atr = ent.GetConstantAttributes 'Merkmal
   For idx = 0 To UBound(atr)
    If atr(idx).TagString = "REF_" Then devref = RTrim(atr(idx).TextString)
   Next

  'jsup: location of support for button1
  '  1 --> located at button 1
  ' 10 --> located at button 2
  '  0 --> free position

   blk = ThisDrawing.Blocks.Item(ent.Name)

   For Each entity In blk

     If entity.ObjectName = "AcDbBlockReference" Then

      bname = UCase(entity.name)
      If Left(bname, 7) = "DEVSNAP" Then

       blref = entity

       ' jsup adds 10 per DEVSNAP1 and 1 per other snap. Values 1, 10, 11 and 12 lead to a result;
       ' a second DEVSNAP1 turns 20 into 11. For 10, 11 and 12 the reference is the first
       ' DEVSNAP1, and the others fill vva2 and then vvar.
       If bname = "DEVSNAP1" Then

        jsup += 10

        If jsup <> 20 Then
         myblref = blref
         vref = ToolsACAD.GetBlockRefCoord(ent, blref.InsertionPoint, False)
         iloc = blref.Rotation
        Else
         vva2 = ToolsACAD.GetBlockRefCoord(ent, blref.InsertionPoint, False)
         jsup = 11
        End If

       Else

        jsup += 1
        If jsup = 1 Or jsup = 11 Then
         vva2 = ToolsACAD.GetBlockRefCoord(ent, blref.InsertionPoint, False)
         jloc = blref.Rotation
        Else
         vvar = ToolsACAD.GetBlockRefCoord(ent, blref.InsertionPoint, False)
        End If

       End If

      ElseIf Left(bname, 1) = "K" And (Right(bname, 1) = "0" Or Val(Right(bname, 1)) > 0) Then

       myblk = ThisDrawing.Blocks.Item(entity.Name)

       For Each subent In myblk

        If subent.ObjectName = "AcDbPolygonMesh" Then

         pmesh2 = subent

         ' A flat 6 by 3 mesh is measured along three edges, and each length outside 50..5000
         ' counts as 0. Edges of 120, 80 and 30 give a volume of 288000. Edges of 120, 80 and 4
         ' give 0, which never beats the stored box. The largest box wins.
         If pmesh2.MDensity = 0 And pmesh2.NDensity = 0 And pmesh2.MVertexCount = 6 And pmesh2.NVertexCount = 3 Then

          imin = Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(3))
          If imin < 50 Or imin > 5000 Then imin = 0

          nmin = Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(9))
          If nmin < 50 Or nmin > 5000 Then nmin = 0

          hmin = Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(1))
          If hmin < 50 Or hmin > 5000 Then hmin = 0

          If CDbl(imin) * nmin * hmin > sup(0) * sup(1) * sup(2) Then

           sup(0) = imin : sup(1) = nmin : sup(2) = hmin

           ' sup(3..5) is the midpoint of vertices 8 and 9 in the device's parent space. sup(6..8)
           ' and sup(9..11) add the edge vectors from vertex 8 to vertices 1 and 7; the True flag
           ' marks these differences.
           vva1 = pmesh2.Coordinate(8) : vtxt = pmesh2.Coordinate(9)
           vtex(0) = (vva1(0) + vtxt(0)) / 2 : vtex(1) = (vva1(1) + vtxt(1)) / 2 : vtex(2) = (vva1(2) + vtxt(2)) / 2

           vtex = ToolsACAD.GetBlockRefCoord(entity, vtex, False)
           vtex = ToolsACAD.GetBlockRefCoord(ent, vtex, False)

           sup(3) = vtex(0) : sup(4) = vtex(1) : sup(5) = vtex(2)

           vtxt = pmesh2.Coordinate(1)
           vtex(0) = vtxt(0) - vva1(0) : vtex(1) = vtxt(1) - vva1(1) : vtex(2) = vtxt(2) - vva1(2)
           vtex = ToolsACAD.GetBlockRefCoord(entity, vtex, True)
           vtex = ToolsACAD.GetBlockRefCoord(ent, vtex, True)

           sup(6) = sup(3) + vtex(0) : sup(7) = sup(4) + vtex(1) : sup(8) = sup(5) + vtex(2)

           vtxt = pmesh2.Coordinate(7)
           vtex(0) = vtxt(0) - vva1(0) : vtex(1) = vtxt(1) - vva1(1) : vtex(2) = vtxt(2) - vva1(2)
           vtex = ToolsACAD.GetBlockRefCoord(entity, vtex, True)
           vtex = ToolsACAD.GetBlockRefCoord(ent, vtex, True)

           sup(9) = sup(3) + vtex(0) : sup(10) = sup(4) + vtex(1) : sup(11) = sup(5) + vtex(2)

          End If

         End If

        End If

       Next

      End If

     End If

     If entity.ObjectName = "AcDbPolygonMesh" Then

      pmesh2 = entity

      atr = pmesh2.NVertexCount

      ' Contact meshes need densities of at least 3, at least 4 vertices per column and more than
      ' one column. A 4-column mesh with an edge under 50 is rejected.
      If pmesh2.MDensity >= 3 And pmesh2.NDensity >= 3 And atr >= 4 And pmesh2.MVertexCount > 1 Then 'groesser 3 um zu unterscheiden von button 3, beide VCount=4

       If atr = 4 Then
        If Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(1)) < 50 Or Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(3)) < 50 Then atr = 0
       End If

       If atr > 0 Then
        ' For a "KR" REF with "RU" at character 8, the two latest contact meshes are compared.
        ' sup(3..5) is overwritten with both spans and a sign, and the mesh with the longer half
        ' span is kept.
        If Not pmesh1 Is Nothing And Left(devref, 2) = "KR" And Mid(devref, 8, 2) = "RU" Then
         sup(3) = Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(atr))
         sup(4) = Tools.GetDistance(pmesh1.Coordinate(0), pmesh1.Coordinate(atr))
         If Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(atr / 2)) > Tools.GetDistance(pmesh1.Coordinate(0), pmesh1.Coordinate(atr / 2)) Then
          pmesh2 = pmesh1 : sup(5) = 1
         Else
          sup(5) = -1
         End If
        End If
        pmesh1 = pmesh2
       End If

      End If

      ' A flat 6 by 3 mesh placed directly in the device block is measured the same way, with only
      ' the device's transform applied.
      If pmesh2.MDensity = 0 And pmesh2.NDensity = 0 And pmesh2.MVertexCount = 6 And atr = 3 Then

       imin = Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(3))
       If imin < 50 Or imin > 5000 Then imin = 0

       nmin = Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(9))
       If nmin < 50 Or nmin > 5000 Then nmin = 0

       hmin = Tools.GetDistance(pmesh2.Coordinate(0), pmesh2.Coordinate(1))
       If hmin < 50 Or hmin > 5000 Then hmin = 0

       If CDbl(imin) * nmin * hmin > sup(0) * sup(1) * sup(2) Then

        sup(0) = imin : sup(1) = nmin : sup(2) = hmin

        vva1 = pmesh2.Coordinate(8) : vtxt = pmesh2.Coordinate(9)
        vtex(0) = (vva1(0) + vtxt(0)) / 2 : vtex(1) = (vva1(1) + vtxt(1)) / 2 : vtex(2) = (vva1(2) + vtxt(2)) / 2

        vtex = ToolsACAD.GetBlockRefCoord(ent, vtex, False)

        sup(3) = vtex(0) : sup(4) = vtex(1) : sup(5) = vtex(2)

        vtxt = pmesh2.Coordinate(1)
        vtex(0) = vtxt(0) - vva1(0) : vtex(1) = vtxt(1) - vva1(1) : vtex(2) = vtxt(2) - vva1(2)
        vtex = ToolsACAD.GetBlockRefCoord(ent, vtex, True)

        sup(6) = sup(3) + vtex(0) : sup(7) = sup(4) + vtex(1) : sup(8) = sup(5) + vtex(2)

        vtxt = pmesh2.Coordinate(7)
        vtex(0) = vtxt(0) - vva1(0) : vtex(1) = vtxt(1) - vva1(1) : vtex(2) = vtxt(2) - vva1(2)
        vtex = ToolsACAD.GetBlockRefCoord(ent, vtex, True)

        sup(9) = sup(3) + vtex(0) : sup(10) = sup(4) + vtex(1) : sup(11) = sup(5) + vtex(2)

       End If

      End If

     End If

   Next

   pos = "" : pname = ""

   ' With a single ordinary snap, that snap's position and rotation serve as the reference.
   If jsup = 1 Then vref = vva2 : iloc = jloc : myblref = blref

   If jsup = 1 Or jsup >= 10 And jsup <= 12 Then

    ' Builds the local UCS at the reference snap. X points opposite the snap rotation, and Y is
    ' turned 90 degrees (+ for jsup 1, - otherwise). Both axes are 1000 long in the snap's OCS
    ' before conversion to the device's parent space.
    atr = ThisDrawing.Utility.PolarPoint(PT000, iloc + PI, 1000)
    pz = ThisDrawing.Utility.TranslateCoordinates(atr, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, False, myblref.Normal)
    pz = ToolsACAD.GetBlockRefCoord(ent, pz, True)

    If jsup = 1 Then
     iloc += 1.570796326794895
    Else
     iloc -= 1.570796326794895
    End If

    atr = ThisDrawing.Utility.PolarPoint(PT000, iloc, 1000)
    pdir = ThisDrawing.Utility.TranslateCoordinates(atr, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, False, myblref.Normal)
    pdir = ToolsACAD.GetBlockRefCoord(ent, pdir, True)

    pz(0) += vref(0) : pz(1) += vref(1) : pz(2) += vref(2)
    pdir(0) += vref(0) : pdir(1) += vref(1) : pdir(2) += vref(2)

    ToolsACAD.UCS("WCS", vref, pz, pdir)

    ' The incoming direction is moved into the new UCS, and the converted origin is subtracted so
    ' only the direction remains.
    vdir = ThisDrawing.Utility.TranslateCoordinates(vert, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)

    vtex = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)

    vdir(0) -= vtex(0)
    vdir(1) -= vtex(1)
    vdir(2) -= vtex(2)

    'jetzt die groesste Komponente herausfinden...
    x = GetZ(vdir, PT000, PT001, 1)
    y = GetZ(vdir, PT000, PT100, 1)

    If Abs(y) > Abs(x) Then x = y : vtex = PT100 Else vtex = PT001

    y = GetZ(vdir, PT000, PT010, 1)
    If Abs(y) > Abs(x) Then x = y : vtex = PT010

    vdir = vtex.Clone

    'vektor möglichst richtung +x richten
    If x < 0 Then vdir(0) = -vdir(0) : vdir(1) = -vdir(1) : vdir(2) = -vdir(2)

    x = GetZ(vdir, PT000, PT001, 1)
    y = GetZ(vdir, PT000, PT100, 1)

    If Not pmesh1 Is Nothing Then
     If pmesh1.MVertexCount > 1 Then

      atr = pmesh1.NVertexCount

      ' For jsup 1 with 20 vertices per column, the second-to-last column is used, otherwise the
      ' second. The contact point is the midpoint between vertex idx and vertex idx + N/2.
      If jsup = 1 And atr = 20 Then idx = (pmesh1.MVertexCount - 2) * atr Else idx = atr

      vtex = ToolsACAD.GetBlockRefCoord(ent, pmesh1.Coordinate(idx), False)
      vva1 = ToolsACAD.GetBlockRefCoord(ent, pmesh1.Coordinate(idx + atr / 2), False)

      vva1(0) = (vva1(0) + vtex(0)) / 2
      vva1(1) = (vva1(1) + vtex(1)) / 2
      vva1(2) = (vva1(2) + vtex(2)) / 2

      If jsup = 1 Or jsup = 10 Then vva2 = vva1

      vva1 = ThisDrawing.Utility.TranslateCoordinates(vva1, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)
      vtex = ThisDrawing.Utility.TranslateCoordinates(vtex, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)

      ' nmin and hmin are twice the absolute Y and Z of the contact in the local UCS. A "KR" REF
      ' with F at character 8 adds 40 to each.
      nmin = vtex(1) * 2 : If nmin < 0 Then nmin = -nmin
      hmin = vtex(2) * 2 : If hmin < 0 Then hmin = -hmin

      If Left(devref, 2) = "KR" And Mid(devref, 8, 1) = "F" Then nmin += 40 : hmin += 40

      ' The matching point of the neighbouring column (left for jsup 1, right otherwise) is taken,
      ' and mmin becomes the spacing between the two columns.
      If pmesh1.MVertexCount > 2 Then 'Nur Exportart 1 (die Spalten mit mehr als 2 Kontakte vergleichen)

       If jsup = 1 Then idx = idx - atr Else idx = idx + atr '2 Spalten rechts / links

       vtex = ToolsACAD.GetBlockRefCoord(ent, pmesh1.Coordinate(idx), False)
       vtxt = ToolsACAD.GetBlockRefCoord(ent, pmesh1.Coordinate(idx + atr / 2), False)

       vtxt(0) = (vtxt(0) + vtex(0)) / 2
       vtxt(1) = (vtxt(1) + vtex(1)) / 2
       vtxt(2) = (vtxt(2) + vtex(2)) / 2

       If jsup = 1 Or jsup = 10 Then vva2 = vtxt

       vtxt = ThisDrawing.Utility.TranslateCoordinates(vtxt, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)

       mmin = Tools.GetDistance(vva1, vtxt)

      End If

     End If
    End If

    vva2 = ThisDrawing.Utility.TranslateCoordinates(vva2, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)

    If jsup = 12 Then vvar = ThisDrawing.Utility.TranslateCoordinates(vvar, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)

    ' A second point lying on the local X axis within 0.5 means no offset. For jsup 12 the two
    ' free snaps swap instead.
    If Abs(vva2(1)) < 0.5 And Abs(vva2(2)) < 0.5 Then

     If jsup <> 12 Then
      imin = vva2(0) : mmin = 0
     Else
      vtex = vva2 : vva2 = vvar : vvar = vtex
     End If

    End If

    ' nsz starts at 90 degrees. When the second point lies more than 1 further along X, the Atan2
    ' angle is added: dx 10 and a side offset of 10 give 45, so nsz is 135 and pos reads like
    ' "L0135".
    If mmin > 0 Then

     imin = vva1(0) 'X-Ursprung
     nsz = 90

     vtex = vva2

     If jsup = 12 Then
      msize = Tools.GetDistance(vva1, vvar)
      Hauptcosz = y
     ElseIf pmesh1.MVertexCount = 4 Then

      msize = Tools.GetDistance(vtxt, vva2)
      vtex = vtxt
      Hauptcosz = GetZ(vdir, vtxt, vva2, msize)

     ElseIf vva2(0) - vva1(0) > 1 Then

      If vva2(2) < 1 And vva2(2) > -1 Then jloc = vva2(1) Else jloc = vva2(2)
      If jloc < 0 Then jloc = -jloc

      'atan2(x, y): The four-quadrant inverse tangent, giving (-pi, pi]. Uses the sign of each argument to determine which quadrant to return a value for.
      nsz = nsz + Atan2(vva2(0) - vva1(0), jloc) * 180 / PI

     End If

     If vtex IsNot vtxt Then mmin = Tools.GetDistance(vva1, vtex) 'Richtung

     zdir = GetZ(vdir, vva1, vtex, mmin)

     ' The letter follows the larger of the Y and Z components: +Y gives L, -Y gives R, +Z gives U
     ' and -Z gives D.
     If Abs(vtex(1)) > Abs(vtex(2)) Then
      If vtex(1) > 0 Then pos = "L" Else pos = "R"
     Else
      If vtex(2) > 0 Then pos = "U" Else pos = "D"
     End If

     pos = pos & Format(nsz, "0000")

     ' When a size was measured, the second point is expressed in the profile UCS set by
     ' Dev_3D.UCSProfile to choose pname's letter. The UCS is pushed and popped around this.
     If msize > 0 Then

      vtex = ThisDrawing.Utility.TranslateCoordinates(vva2, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, False)
      atr = New Object() {imin, pos, 0}
      ToolsACAD.UCS("PUSH")
      Dev_3D.UCSProfile(atr)
      vtex = ThisDrawing.Utility.TranslateCoordinates(vtex, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)
      ToolsACAD.UCS("POP")

      If Abs(vtex(1)) > Abs(vtex(2)) Then
       If vtex(1) > 0 Then pname = "L0090" Else pname = "R0090"
      Else
       If vtex(2) > 0 Then pname = "U0090" Else pname = "D0090"
      End If

     End If

    End If

   End If

   ' Result layout: 0 REF_, 1 X origin, 2 profile code, 3 spacing, 4 second profile code, 5 size,
   ' 6 width, 7 height, 8 y angle, 9 zdir, 10 Hauptcosz, 11 x angle, 12 the sup array of the
   ' measured box.
   atr = New Object() {devref, imin, pos, mmin, pname, msize, nmin, hmin, y, zdir, Hauptcosz, x, sup}

  GetSupportInfos = atr

 End Function

 ''' <summary>
 ''' Returns 90 minus the angle between pz and p2-p1 in degrees, after dividing their dot product by
 ''' l and clamping it to [-1,1]. Parallel with the right length gives 90, perpendicular gives 0,
 ''' opposite gives -90.
 ''' </summary>
 Public Function GetZ(ByVal pz() As Double, ByVal p1() As Double, ByVal p2() As Double, ByVal l As Double) As Short
  Dim z As Double
   z = (pz(0) * (p2(0) - p1(0)) + pz(1) * (p2(1) - p1(1)) + pz(2) * (p2(2) - p1(2))) / l
   If z > 1 Then z = 1
   If z < -1 Then z = -1
   GetZ = 90 - Acos(z) * 180 / PI
 End Function

 Public Sub InsertSupport(ByVal name As String, ByVal ent As AcadBlockReference, ByVal supp As String, ByVal infos As Object)

  Dim j, m As Integer
  Dim tokenChar As String
  Dim token As String
  Dim vsupp As Object
  Dim blref As AcadBlockReference
  Dim mblk As AcadBlock
  Dim el() As AcadEntity

  Dim bx, by As Integer
  Dim width, height As Integer

  Dim v1(2) As Double
  Dim v2(2) As Double
  Dim v3(2) As Double
  Dim v4(2) As Double

  ' Consumes supp five characters at a time and runs at least once. R/L/U/D tokens and S values
  ' set the profile. B shifts the UCS to the measured box, W and H override width and height, and
  ' +, >, <, ^, v insert a support.
  If Not supp Is Nothing Then

   Dim kont As Double()

   ToolsACAD.UCS("PUSH")

   bx = infos(6)
   by = infos(7)
   kont = infos(12)

   Do

    token = Left(supp, 5) : tokenChar = Left(token, 1)
    supp = Mid(supp, 6)

    vsupp = Nothing

    Select Case tokenChar
    Case "R", "L", "U", "D" : vsupp = New Object() {0, token, 0}
    Case "S" : vsupp = Val(Mid(token, 2))
    Case "B" 'Checken ob eine Konturverschiebung stattfinden soll
     ' B acts only when a box was measured. w and h flag which sizes to take. Comparing the box
     ' corner with its axis endpoints in the UCS decides which measured edge becomes width and
     ' which becomes height.
     If kont(0) > 0 Then 'Kontureckpunkte Supports für Konturverschiebung
      v1(0) = kont(3) : v1(1) = kont(4) : v1(2) = kont(5) 'Vector gemessenes Bauteil
      v2 = ThisDrawing.Utility.TranslateCoordinates(v1, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)
      If InStr(token, "w") > 0 Then width = 1 Else width = -1 'X-achse
      If InStr(token, "h") > 0 Then height = 1 Else height = -1 'Y-achse
      If width > 0 Or height > 0 Then
       v1(0) = kont(6) : v1(1) = kont(7) : v1(2) = kont(8) 'Vector X-achse
       v3 = ThisDrawing.Utility.TranslateCoordinates(v1, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False)
       v1(0) = kont(9) : v1(1) = kont(10) : v1(2) = kont(11) 'Vector Y-achse
       v4 = ThisDrawing.Utility.TranslateCoordinates(v1, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, False) 'Vector Y-achse
       If (Abs(v3(1) - v2(1)) < 1) And (Abs(v3(2) - v2(2)) < 1) Then 'Vergleich X-achse
        If (Abs(v4(2) - v2(2)) < 1) Then 'Vergleich Y-achse
         width = width * kont(1) : height = height * kont(2)
        Else
         width = width * kont(2) : height = height * kont(1)
        End If
       ElseIf (Abs(v4(1) - v2(1)) < 1) And (Abs(v4(2) - v2(2)) < 1) Then 'Vergleich Y-achse zuerst
        If (Abs(v3(2) - v2(2)) < 1) Then 'Vergleich X-achse
         width = width * kont(0) : height = height * kont(2)
        Else
         width = width * kont(2) : height = height * kont(0)
        End If
       Else
        If (Abs(v4(2) - v2(2)) < 1) Then 'Vergleich Y-achse
         width = width * kont(1) : height = height * kont(0)
        Else
         width = width * kont(0) : height = height * kont(1)
        End If
       End If
       If width > 0 Then bx = width
       If height > 0 Then by = height
       ' l, r, u and d move the origin by half the width or height: width 120 with "l" adds 60 to
       ' Y. Each one also marks the token with c, so the UCS origin is moved.
       If InStr(token, "l") > 0 Then
        v2(1) += bx / 2
        token = token & "c"
       End If
       If InStr(token, "r") > 0 Then
        v2(1) -= bx / 2
        token = token & "c"
       End If
       If InStr(token, "u") > 0 Then
        v2(2) += by / 2
        token = token & "c"
       End If
       If InStr(token, "d") > 0 Then
        v2(2) -= by / 2
        token = token & "c"
       End If
       If InStr(token, "c") > 0 Then
        ToolsACAD.UCS("TRANSX", v2(0))
        ToolsACAD.UCS("TRANSY", v2(1))
        ToolsACAD.UCS("TRANSZ", v2(2))
       End If
      End If
     End If
    ' A W or H token sets the size from four digits, so "W0200" gives 200. The 10000 mark makes
    ' the size be passed on even when it is 0.
    Case "W" : bx = Val(Mid(token, 2, 4)) : width = 10000 'Breite
    Case "H" : by = Val(Mid(token, 2, 4)) : height = 10000 'Höhe
    Case "+", ">", "<", "^", "v"
     v1 = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, False)
     ' The entity count is taken before inserting, so the newly added objects at the end of model
     ' space can be collected and moved into the block.
     j = ThisDrawing.ModelSpace.Count
     v2 = PT000.Clone
     ToolsACAD.Insert("suppsnap", v2)
     If token = "+ D!R" Then v2(2) = v2(2) - 50
     blref = ToolsACAD.Insert("support", v2)
     If Not blref Is Nothing Then
      'Check size w, h
      If bx > 0 Or width = 10000 Then token = token & ",w=" & Format(bx, "0")
      If by > 0 Or height = 10000 Then token = token & ",h=" & Format(by, "0")
      Dev_3D.ExplodeStretch(blref, True, True, token)
     End If
     j = ThisDrawing.ModelSpace.Count - j - 1
     If j >= 0 Then
      ReDim el(j)
      For m = 0 To j
       el(m) = ThisDrawing.ModelSpace.Item(ThisDrawing.ModelSpace.Count - m - 1)
      Next m
      ' The new anonymous *S block is based at the UCS origin expressed in world. Its constant RUN
      ' and DEV attributes let DelSupp find it by run and device handle.
      mblk = ThisDrawing.Blocks.Add(v1, "*S")
      ThisDrawing.CopyObjects(el, mblk)
      m = 3 'acAttributeModeInvisible + acAttributeModeConstant
      mblk.AddAttribute(100, m, "RUN", mblk.Origin, "RUN", name)
      mblk.AddAttribute(100, m, "DEV", mblk.Origin, "DEV", ent.Handle)
      For m = 0 To j : el(m).Delete() : Next m
      'Block einfügen
      ToolsACAD.UCS("WCS", PT000, PT100, PT010)
      token = "BLOCK_" & mblk.Name
      blref = ToolsACAD.Insert(token, v1)
      blref.Update()
     End If

     ' Restores the UCS saved on entry and saves it again, so every support token starts from that
     ' UCS. Profile tokens only affect the next insert. bx and by return to the device values,
     ' and the W and H marks are cleared.
     ToolsACAD.UCS("POP+PUSH")
     bx = infos(6) : by = infos(7)
     width = 0 : height = 0
    End Select

    ' Profile tokens are applied after the Select Case and shape the UCS for the next insertion.
    If Not vsupp Is Nothing Then Dev_3D.UCSProfile(vsupp)

   Loop While supp <> ""

   ' The final POP removes the UCS pushed at entry, so the caller's UCS is back in place.
   ToolsACAD.UCS("POP")

  End If

 End Sub

 End Module
