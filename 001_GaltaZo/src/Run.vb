' Tracks the drawing's current run, kept in extension records, and answers catalogue queries about
' a product's ratings, polarities, options and capabilities. Catalogue data comes from public
' methods of the Cat_ modules, which Execute finds by name. Data passes through the shared
' variables KVar, KVar2 and KVar3: a caller puts its input in KVar, runs the method and reads the
' resulting list back from KVar. SetRun loads a run and checks it against the catalogue to set
' RunEnabled, then IsDisabled enables or disables the command items. SetProp, GetProp and DelProp
' keep per-run properties as name/value pairs in RunProp records.
Imports System.Windows.Forms
Imports System.Reflection

Imports acCmColor = Autodesk.AutoCAD.Colors.Color
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime

Module Run
  ''' <summary>
  ''' GRAYED also marks a polarity or option that GetProdPol or GetProdOpt filtered out through
  ''' GaltaZo.CFG; GetOptName looks up the negatives of the second group of codes.
  ''' </summary>
  Public Const GRAYED As Short = -1
  Public Const TRINPPE As Short = 1
  Public Const TRIPEN As Short = 2
  Public Const TRIPE As Short = 3
  Public Const TRINPE As Short = 4
  Public Const TRIN2PE As Short = 5
  Public Const TRINNPE As Short = 6
  Public Const TRINPER As Short = 7
  Public Const TRIPEN8 As Short = 8
  Public Const NONE As Short = 1
  Public Const IP54 As Short = 2
  Public Const N120 As Short = 3
  Public Const PEN As Short = 4
  Public Const RALG As Short = 5

  ''' <summary>
  ''' CurrentRun holds the loaded Run record: index 1 is the product, 2 the rating, 3 the polarity
  ''' and 4 the option. When no run is loaded it is reset to a seven-entry blank array.
  ''' </summary>
  Public CurrentRun, KVar, KVar2, KVar3

  Dim RunEnabled As Boolean
  Dim DrawingRun As AcadDocument

  Function SetRun(ByVal name As String) As Boolean
    Dim ok = False
    Dim curr, rd
    Dim prod As String, rating As Short
    Dim i As Short
    ' "_CURRENT" resolves to the run name stored in the Current/Run record, or to "" when there is
    ' none.
    If name = "_CURRENT" Then
      If GetXRecord("Current", "Run", curr) = 0 Then
        name = curr(1)
      Else
        name = ""
      End If
    End If
    If name <> "" Then
      If GetXRecord("Run", name, rd) = 0 Then
        CurrentRun = rd
        If GetXRecord("Current", "Run", curr) = 0 Then
          curr(1) = name
          ModifyXRecord("Current", "Run", curr)
        Else
          curr = New Object() {"Run", name}
          AddXRecord("Current", "Run", curr)
        End If
        ' A KT product stored with rating 1200 is treated as 1250, and the array is updated to
        ' match.
        prod = CurrentRun(1)
        rating = CurrentRun(2)
        If Left(prod, 2) = "KT" AndAlso rating = 1200 Then rating = 1250 : CurrentRun(2) = rating
        RunEnabled = False
        If Not (GetProdRating(prod, 1) = 0 Or rating = 0) Then 'Dev is auto
          ' Each of the three scans below leaves i at the matching position, so an index of 21 or
          ' more counts as no match.
          For i = 1 To 21
            If GetProdRating(prod, i) = rating Then Exit For
          Next
          If Not (i >= 21 Or CurrentRun(3) = 0) Then 'Run is auto
            For i = 1 To 21
              If GetProdPol(prod, rating, i) = CurrentRun(3) Then Exit For
            Next
            If Not (i >= 21 Or CurrentRun(4) = 0) Then 'Run is auto
              For i = 1 To 21
                If GetProdOpt(prod, rating, CurrentRun(3), i) = CurrentRun(4) Then Exit For
              Next
              If i < 21 Then RunEnabled = True
            End If
          End If
        End If
        ok = True
      End If
    End If
    If Not ok Then
      CurrentRun = {"", "", 0, 0, 0, "", ""}
      DelXRecord("Current", "Run")
      RunEnabled = False
      ' Clearing the run with an empty name counts as success, while a name with no Run record
      ' returns False.
      ok = (name = "")
    End If
    If ok Then
      ' Recording the document lets IsDisabled notice a switch to another drawing and reload that
      ' drawing's run.
      DrawingRun = ThisDrawing
      IsDisabled("")
    End If
    SetRun = ok
  End Function

  Function IsDisabled(ByRef func As String) As Boolean
    Dim visible As Boolean, state
    Dim i As Short, func_found As Boolean, penVisible As Boolean, globvis = True
    Dim lastlevel As Short, vis As String
    ' After a drawing switch, the run is reloaded and no menu items change in this call.
    If DrawingRun IsNot ThisDrawing Then SetRun("_CURRENT") : globvis = False
    state = {"Dev", "Alim", "Straight", "DirChg", "TapOff", _
      "Acc", "Prop", "Wizard", "Line", "Rising", "RunLabel", "BOM", "NewBOM", "EditBOM", _
      "DevLabel", "Supp", "Run", "NewRun", "AllRuns", "NewCart", "EditCart"}
    func_found = False
    ' The items are walked from last to first; lastlevel drops after NewRun, Run, RunLabel, Wizard
    ' and Dev. So EditCart to NewRun are at level 5 and always enabled, Run at 4 and Supp to
    ' RunLabel at 3 follow RunEnabled, Rising to Wizard at 2 and Prop to Dev at 1 need a product
    ' capability.
    lastlevel = 5
    For i = UBound(state) To 0 Step -1
      Dim enabled As Boolean
      'Initial visibility by level
      If lastlevel = 5 Then enabled = True Else enabled = RunEnabled
      If enabled And lastlevel <= 2 Then 'Line,Rising... it is a product
        If state(i) <> "Prop" Then enabled = (GetProdCap(CurrentRun(1), CurrentRun(2), state(i)) > 0)
        ' Wizard is enabled if any level-2 item passes its capability check, and Dev if any
        ' level-1 item does.
        If enabled And (lastlevel = 2) Then penVisible = True 'Wizard
        If enabled And (lastlevel = 1) Then visible = True 'Dev
      End If
      If state(i) = "Wizard" Then enabled = penVisible
      If state(i) = "Dev" Then enabled = visible
      If state(i) = func Then func_found = enabled
      ' Items at levels 5 and 4 are never sent to ModifyCapItem.
      If globvis And lastlevel <= 3 Then
        If enabled Then vis = "ENBL" Else vis = "DSBL"
        ModifyCapItem(state(i), vis)
      End If
      Select Case state(i)
        Case "NewRun", "Run", "RunLabel", "Wizard", "Dev"
          lastlevel -= 1
      End Select
    Next
    ' A func that is not in the list counts as disabled.
    IsDisabled = Not func_found
  End Function

  Function GetProdName(ByVal vprod As Object, ByVal fmt As Short) As String
    Dim i As Short, name As String, prod As String, firstRating As String, lastRating As String, is_f As Boolean
    Dim prods As Object = {"KSAnew", "KSC", "KVA", "KVC", "KHF", "KTA", "KTC", "KRA", "KRC"}
    name = ""
    ' A Short is a 1-based index into prods; a String must equal an entry exactly. Anything else
    ' gives "".
    If VarType(vprod) = VariantType.Short Then
      i = vprod - 1 : If i >= 0 And i <= UBound(prods) Then name = prods(i)
    End If
    If VarType(vprod) = VariantType.String Then
      For i = 0 To UBound(prods)
        If prods(i) = vprod Then name = vprod : Exit For
      Next
    End If
    is_f = (name = "KSAold")
    ' fmt 0 gives the catalogue name, or "" if unknown. fmt 1 gives a display name ("KSAnew"
    ' becomes "KSA"; an unknown value is returned as passed). Above 1, it adds message 611+index
    ' and the first and last ratings, for example 612 for KSC.
    If fmt > 0 Then
      If name = "" Then
        name = vprod
      Else
        prod = name
        If Right(name, 3) = "new" Then name = Left(name, 3)
        If fmt > 1 Then
          name = name & "   " & GetMsg(i + 611)
          Dim Kvar_saved
          Kvar_saved = KVar : KVar3 = True : Execute(prod & "_Profiles")
          ' Profiles come in groups of three per rating, so the last rating sits at UBound-2. KVar
          ' is restored afterwards because callers may still be using it.
          firstRating = Format(KVar(0), "0") : lastRating = Format(KVar(UBound(KVar) - 2), "0")
          Format2(name, firstRating, lastRating)
          KVar = Kvar_saved
        End If
      End If
    End If
    KVar2 = Not is_f
    GetProdName = name
  End Function

  Function GetPolName(ByVal pol As Short, ByVal prod As String) As String
    Dim name As String, msgNum As Short
    Select Case pol
      ' The message number starts at 638+pol and is shifted per product. For example, KTA with pol
      ' 6 gives 646, and KRA with pol 5 gives 643-6=637.
      Case 3 To 8
        msgNum = 638 + pol
        If prod = "KHF" And pol = 4 Then msgNum = 637
        If (prod = "KTA" Or prod = "KTC") AndAlso pol >= 5 Then msgNum = 645 + pol - 5
        If prod = "KRA" Or prod = "KRC" Then msgNum = msgNum - 6
        name = GetMsg(msgNum)
      Case 41
        name = GetMsg(641)
      Case 42
        name = GetMsg(638)
      Case Else
        name = "?"
    End Select
    GetPolName = name
  End Function

  Function GetOptName(ByVal opt As Short) As String
    Dim name As String
    Select Case opt
      Case 1 To 6
        name = GetMsg(650 + opt)
      Case GRAYED
        name = ""
      Case -IP54
        name = "IP54"
      Case -N120
        name = "120mm2"
      Case -PEN
        name = "PEN(TNC)"
      Case -RALG
        name = "RAL7035"
      Case Else
        name = "?"
    End Select
    GetOptName = name
  End Function

  Function GetProdRating(ByVal vprod As Object, ByVal num As Short) As Short
    Dim prod As String, rating As Short
    rating = 0
    prod = GetProdName(vprod, 0)
    ' With filtering on, a product with no Polarity entry in GaltaZo.CFG reports 0 as its first
    ' rating, which SetRun treats as an auto device.
    If KVar2 AndAlso ((num = 1) And GetParam("GaltaZo.CFG", prod, "Polarity") = "") Then prod = ""
    If prod <> "" Then
      KVar3 = True
      Execute(prod & "_Profiles")
      ' num is 1-based over rating triples, so num 2 reads KVar(3).
      num = (num - 1) * 3
      If num >= 0 And num <= UBound(KVar) Then
        rating = KVar(num)
      End If
    End If
    GetProdRating = rating
  End Function

  Function GetProdPol(ByVal vprod As Object, ByVal rating As Short, ByVal num As Short) As Short
    Dim prod As String, pol As Short, ppol As String, cpol As Short
    pol = 0
    prod = GetProdName(vprod, 0)
    If prod <> "" Then
      KVar = rating : Execute(prod & "_Polarities")
      num = num - 1
      If num >= 0 And num <= UBound(KVar) Then
        pol = KVar(num)
        If KVar2 Then
          cpol = pol
          ' Codes of 40 and above are checked in the config string as polarity 4. The check is a
          ' plain substring search, and a code that is not found becomes GRAYED.
          If cpol >= 40 Then cpol = 4 ' Ninv
          ppol = GetParam("GaltaZo.CFG", prod, "Polarity")
          If InStr(1, ppol, CStr(cpol)) = 0 Then pol = GRAYED
        End If
      End If
    End If
    GetProdPol = pol
  End Function

  Function GetProdOpt(ByVal vprod As Object, ByVal rating As Short, ByVal pol As Short, ByVal num As Short) As Short
    Dim prod As String, opt As Short, kv2, popt As String
    opt = 0
    prod = GetProdName(vprod, 0)
    If prod <> "" Then
      ' The polarity is passed to the catalogue through KVar2 only for the call, and the filter
      ' flag is restored before it is tested below.
      KVar = rating : kv2 = KVar2 : KVar2 = pol : Execute(prod & "_Options") : KVar2 = kv2
      num = num - 1
      If num >= 0 And num <= UBound(KVar) Then
        opt = KVar(num)
        If KVar2 Then
          popt = GetParam("GaltaZo.CFG", prod, "Option")
          If InStr(1, popt, CStr(opt)) = 0 Then opt = GRAYED
        End If
      End If
    End If
    GetProdOpt = opt
  End Function

  Function GetProdCap(ByVal vprod As Object, ByVal rating As Short, ByVal cap As String) As Short
    Dim prod As String, f As Short, s As Short
    f = 0
    prod = GetProdName(vprod, 0)
    If prod <> "" Then
      KVar = rating : Execute(prod & "_Caps")
      ' Returns 1 when cap appears anywhere in the product's capability list for that rating.
      For s = UBound(KVar) To 0 Step -1
        If KVar(s) = cap Then f = 1 : Exit For
      Next
    End If
    GetProdCap = f
  End Function

  Public Sub RunInCaption(ByRef dlg As Object)
    If CurrentRun(0) <> "" Then
      Dim s As String
      ' Str adds a leading space to a positive number, so this gives, for example, "KSA 630 A".
      s = GetProdName(CurrentRun(1), 1) & Str(CurrentRun(2)) & " A"
      dlg.Text += "  -  " & s
    End If
  End Sub

  Function SetProp(ByVal name As String, ByVal prop As String, ByVal val As Object) As Boolean
Retry:
    ' Nothing deletes the property, and Ninv 0 is treated the same way, so a stored Ninv is never
    ' zero.
    If val Is Nothing Then Return DelProp(name, prop)
    Select Case prop
      Case "Ninv"
        If val = 0 Then val = Nothing : GoTo Retry
    End Select

    SetProp = False
    Dim rd As Object, i As Short, l As Short
    ' rd(0) is the run name and the rest are prop/value pairs, with each name at an odd index.
    If GetXRecord("RunProp", name, rd) <> 0 Then
      rd = {name, prop, val}
      SetProp = AddXRecord("RunProp", name, rd) = 0
    Else
      l = UBound(rd)
      For i = l - 1 To 1 Step -2
        If rd(i) = prop Then
          ' A value of the same type and equal content returns False without writing the record.
          SetProp = Not (VarType(val) = VarType(rd(i + 1)))
          If Not SetProp Then SetProp = (val <> rd(i + 1))
          If Not SetProp Then Exit Function
          rd(i + 1) = val
          ' -10 ends the loop and marks the property as found, so it is not appended again.
          i = -10
        End If
      Next
      If i > -10 Then
        ReDim Preserve rd(l + 2)
        rd(l + 1) = prop
        rd(l + 2) = val
      End If
      SetProp = ModifyXRecord("RunProp", name, rd) = 0
    End If
  End Function

  Function GetProp(ByVal name As String, ByVal prop As String, ByRef val As Object) As Boolean
    Dim rd As Object, i As Short
    GetProp = False
    If GetXRecord("RunProp", name, rd) = 0 Then
      For i = UBound(rd) - 1 To 1 Step -2
        If rd(i) = prop Then
          val = rd(i + 1) : GetProp = True
          i = -10
        End If
      Next
    End If
    Select Case prop
      ' A missing Ninv reads as 0 but still returns False. KT_ED_STEP always reports not found,
      ' even when a value was copied into val.
      Case "Ninv" : If GetProp Then Exit Function
      Case "KT_ED_STEP" : GetProp = False : Exit Function
    End Select
    If prop = "Ninv" And Not GetProp Then val = 0
  End Function

  Function DelProp(ByVal name As String, ByVal prop As String) As Boolean
    Dim rd As Object, i As Short, j As Short, l As Short
    DelProp = False
    If GetXRecord("RunProp", name, rd) = 0 Then
      l = UBound(rd)
      For i = l - 1 To 1 Step -2
        If rd(i) = prop Then
          ' With only one pair left, the whole record is deleted; otherwise the later pairs are
          ' shifted down by two and the array is shortened.
          If l = 2 Then
            DelProp = DelXRecord("RunProp", name) = 0
          Else
            For j = i To l - 3
              rd(j) = rd(j + 2) : rd(j + 1) = rd(j + 3)
            Next
            ReDim Preserve rd(l - 2)
            DelProp = ModifyXRecord("RunProp", name, rd) = 0
          End If
          i = -10
        End If
      Next
    End If
  End Function


  Sub Execute(ByVal cmd As String)
    Dim prod As String = ""
    Dim catModule As String
    Dim i As Short
    ' A leading "_" adds the current run's product as a prefix; a leading "K" takes the product
    ' from the text before the first "_". The module is chosen from the product's first two
    ' letters.
    If Left(cmd, 1) = "_" Then
      prod = CurrentRun(1)
      cmd = prod + cmd
    ElseIf Left(cmd, 1) = "K" Then
      i = InStr(cmd, "_")
      prod = Left(cmd, i - 1)
    End If
    catModule = ""
    If prod <> "" Then
      catModule = Left(prod, 2)
      catModule = "Cat_" + catModule
    End If
    If catModule <> "" Then
      ' When "__" occurs anywhere, the third character is dropped.
      If InStr(cmd, "__") > 0 Then
        cmd = Left(cmd, 2) + Mid(cmd, 4)
      End If
      ' The method name must end in "_", and "new_" is reduced to "_". For example,
      ' "KSAnew_Profiles" becomes "KSA_Profiles_" in Cat_KS.
      If Right(cmd, 1) <> "_" Then cmd = cmd + "_"
      cmd = Replace(cmd, "new_", "_")
    End If
    Dim t As Type
    Select Case catModule
      Case "Cat_KS" : t = GetType(Cat_KS)
      Case "Cat_KT" : t = GetType(Cat_KT)
      Case "Cat_KR" : t = GetType(Cat_KR)
      Case "Cat_KV" : t = GetType(Cat_KV)
      Case "Cat_KH" : t = GetType(Cat_KHF)
      Case Else : Exit Sub
    End Select
    Dim m As MethodInfo = t.GetMethod(cmd)
    ' The method is called with no arguments and no instance. An unknown name or prefix does
    ' nothing, which leaves KVar unchanged for the caller.
    If Not m Is Nothing Then m.Invoke(Nothing, Nothing)
  End Sub
End Module
