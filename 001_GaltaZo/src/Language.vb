' Loads numbered messages from a per-language text file and uses them to relabel AutoCAD menus,
' toolbars and WinForms controls whose text starts with "MSG" and a number. LoadLanguage fills two
' parallel arrays and saves the chosen code, then passes the first menu to TranslateMenu and every
' toolbar to TranslateToolbar. GetMsg looks up a number in those arrays and loads the saved
' language on first use. On first translation a nine-character "_MSG" suffix is added to each
' item's tag, so the number survives once the label has been replaced. ModifyCapItem finds an item
' by its base tag through GetMenuItem and GetToolbarItem, which strip that suffix, then enables,
' disables, checks or renames it.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Module Language

Const NBMSG As Short = 500
''' <summary>
''' Slots 0 to NBMSG (501 in all), filled in file order rather than by number; slot i of numMessages
''' gives the message number of slot i of Messages.
''' </summary>
Dim numMessages(NBMSG) As Short
Dim Messages(NBMSG) As String
Dim loadedLang As Boolean

''' <summary>
''' A zero code is replaced by the saved preference, and since code is ByRef the caller's variable
''' changes too.
''' </summary>
Public Sub LoadLanguage(ByRef code As Short)
Dim fileName As String
Dim sLine As String
Dim pos As Short
Dim numMsg As Short
Dim numlig As Short
Dim eqPos As Short
Dim popup As AcadPopupMenu
Dim toolbars As AcadToolbars
Dim Toolbar As AcadToolbar
Dim helpState As String

If code = 0 Then
    code = CShort(Val(GetParam("GaltaZo.CFG", "Preferences", "Language")))
End If

    'Ouverture du fichier Langue
    fileName = Dir(CanCADdir & "CNC_" & Format(code, "000") & ".txt")
    If fileName = "" Then 'Si le fichier n'existe pas,utilise les messages anglais.
        ' A missing file falls back to code 44 once; if that is also missing, loadedLang stays
        ' False and every later GetMsg call tries again.
        If code <> 44 Then
            LoadLanguage(44)
        End If
        Exit Sub
    End If

    'Stock le numéro message, message pour les 500 premières lignes
    For pos = 0 To NBMSG
        numMessages(pos) = 0
        Messages(pos) = ""
    Next
    ' If the file has no valid line, GetMsg(0) returns "?".
    Messages(0) = "?"
    ' Set before reading so that GetMsg, called below for the help file name, does not reload.
    loadedLang = True
    FileOpen(1, CanCADdir & fileName, OpenMode.Input)
    numlig = 0
    While Not EOF(1)
        sLine = LineInput(1)
        ' The "=" must fall within the first six characters: "15=help.chm" gives eqPos 3, number
        ' 15 and text "help.chm". A line starting with "=" or lacking one is skipped.
        eqPos = CShort(InStr(1, Left(sLine, 6), "="))
        If eqPos > 1 Then
            numMsg = CShort(Val(Left(sLine, eqPos - 1)))
            ' At most NBMSG lines are stored, so slot NBMSG is never filled.
            If numMsg >= 0 And numlig < NBMSG Then
                numMessages(numlig) = numMsg
                Messages(numlig) = Mid(sLine, eqPos + 1)
                numlig = numlig + 1
            End If
        End If
    End While
    FileClose(1)
    ' Characters 5 to 7 of "CNC_033.txt" are "033", the code that gets saved.
    sLine = Mid(fileName, 5, 3)
    SaveParam("GaltaZo.CFG", "Preferences", "Language", sLine)
    'Modifications pour le menu
    On Error Resume Next
    popup = CanCADmg.Menus.Item(0)
    On Error GoTo 0
    If popup Is Nothing Then GoTo suite
    TranslateMenu(popup)
    helpState = "DSBL" 'Desactiver Help
    ' Message 15 names the help file; help is enabled only when that file exists and is not empty.
    fileName = CanCADdir & GetMsg(15)   'Le fichier de la rubrique aide est-il disponible?
    If Dir(fileName) <> "" Then
        If FileLen(fileName) > 0 Then helpState = "ENBL" 'Activer Help
    End If
    ModifyCapItem("Help", helpState)
    ModifyCapItem("HelpInd", helpState)
    ModifyCapItem("HelpTut", helpState)
    'Modifications pour les barres d'outils
suite:
    On Error Resume Next
    toolbars = CanCADmg.Toolbars

    On Error GoTo 0
    If toolbars Is Nothing Then Exit Sub
    For Each Toolbar In toolbars
        TranslateToolbar(Toolbar)
    Next Toolbar
End Sub

Public Function GetMsg(ByVal num As Short) As String
Dim numm As Short
Dim res As String

res = ""
' Until a file has been loaded, passing 0 makes LoadLanguage use the
' saved choice.
If Not loadedLang Then LoadLanguage(CShort(0))
' A linear search that stops at the first match, so the earliest duplicate in the file wins; no
' match leaves numm at NBMSG + 1 and the result empty.
For numm = 0 To NBMSG
    If numMessages(numm) = num Then
        Exit For
    End If
Next numm
If numm < NBMSG Then
    res = Messages(numm)
End If
GetMsg = Trim(res)
End Function

Public Sub TranslateMenu(ByRef popup As AcadPopupMenu)
Dim popItem As AcadPopupMenuItem
Dim chaine As String
Dim Macro As String
Dim num As Short

For Each popItem In popup
    num = -1
    ' A tagged tag ends in "_MSG" plus five digits, for example "ID_Help_MSG00012"; on later
    ' passes the number comes from there, because the label no longer starts with "MSG".
    chaine = Right(popItem.TagString, 9)
    If Left(chaine, 4) <> "_MSG" Then
        chaine = popItem.Label
        If Left(chaine, 3) = "MSG" Then
            num = CShort(Val(Mid(chaine, 4)))
            If num > 999 Then num = 999
            Macro = popItem.Macro
            ' Label "MSG012" gives number 12 and the suffix "_MSG00012".
            popItem.TagString = popItem.TagString & "_MSG" & Format(num, "00000")
            If Macro <> "" Then
                popItem.Macro = Macro
            End If
        End If
    Else
        num = CShort(Val(Mid(chaine, 5)))
    End If
    If num >= 0 Then
        chaine = GetMsg(num)
        ' A missing message gives " MSG012", with a leading space, so the item is still visible.
        If chaine = "" Then chaine = " MSG" & Format(num, "000")
        If popItem.Label <> chaine Then popItem.Label = chaine

    End If
    If popItem.Type = AcMenuItemType.acMenuSubMenu Then TranslateMenu(popItem.SubMenu)
Next popItem
End Sub

Public Sub TranslateToolbar(ByRef tb As AcadToolbar)
Dim tbNum As Short
Dim ToolbarItem As AcadToolbarItem
Dim chaine As String
Dim Macro As String
Dim num As Short

' A toolbar named "MSG07" has number 7, capped at 99. Its items are tagged "_MSG" plus two toolbar
' digits plus three item digits, for example "_MSG07123".
tbNum = 0
chaine = tb.Name
If Left(chaine, 3) = "MSG" Then
    tbNum = CShort(Val(Mid(chaine, 4)))
    If tbNum > 99 Then tbNum = 99
End If
For Each ToolbarItem In tb
    num = -1
    chaine = Right(ToolbarItem.TagString, 9)
    If Left(chaine, 4) <> "_MSG" Then
        chaine = ToolbarItem.Name
        If Left(chaine, 3) = "MSG" Then
            num = CShort(Val(Mid(chaine, 4)))
            If num > 999 Then num = 999
            Macro = ToolbarItem.Macro
            ToolbarItem.TagString = ToolbarItem.TagString & "_MSG" & Format(tbNum, "00") & Format(num, "000")
            If Macro <> "" Then
                ToolbarItem.Macro = Macro
            End If
        End If
    Else
        ' Once renamed, the toolbar no longer starts with "MSG", so its number is taken from the
        ' first tagged item, for example "07" from "_MSG07123", and "123" gives the item number.
        If tbNum = 0 Then tbNum = CShort(Val(Mid(chaine, 5, 2)))
        num = CShort(Val(Mid(chaine, 7)))
    End If
    If num >= 0 Then
        chaine = GetMsg(num)
        If chaine = "" Then chaine = " MSG" & Format(num, "000")
        If ToolbarItem.Name <> chaine Then
            On Error Resume Next
            ToolbarItem.Name = chaine
            ' If the name is refused, it is retried with a leading space.
            If Err.Number <> 0 Then
                ToolbarItem.Name = " " & chaine
            End If
            On Error GoTo 0
        End If
    End If
    If ToolbarItem.Type = AcToolbarItemType.acToolbarFlyout Then
        TranslateToolbar(ToolbarItem.Flyout)
    End If
Next ToolbarItem
' The toolbar itself is renamed only after all its items, using message tbNum.
If tbNum > 0 Then
    chaine = GetMsg(tbNum)
    If chaine = "" Then chaine = " MSG" & Format(tbNum, "00")
    If tb.Name <> chaine Then tb.Name = chaine
End If
End Sub

Public Sub Translate(ByRef obj As Object)
Dim chaine As String
Dim num As Short

    On Error Resume Next
    chaine = obj.Text
    On Error GoTo 0
    ' The Text property is read late-bound, and errors are ignored for objects that lack it; text
    ' is replaced only when a message exists, so unknown numbers keep "MSGnnn".
    If Left(chaine, 3) = "MSG" Then
        num = CShort(Val(Mid(chaine, 4)))
        chaine = GetMsg(num)
        If chaine <> "" Then obj.Text = chaine
    End If

    Dim ctrl As Control
    Dim tab As TabControl
    Dim page As TabPage

    On Error Resume Next
    Dim ctrls As Control.ControlCollection = obj.Controls
    On Error GoTo 0
    If ctrls Is Nothing Then Exit Sub
    ' Each child is translated recursively, and the tab pages of a TabControl are also passed to
    ' Translate.
    For Each ctrl In ctrls
        Translate(ctrl)
        On Error Resume Next
        tab = CType(ctrl, TabControl)
        On Error GoTo 0
        If tab IsNot Nothing Then
            For Each page In tab.TabPages
                Translate(page)
            Next
        End If
    Next ctrl
End Sub

''' <summary>
''' Modif values "ENBL", "DSBL", "CHK" and "UNCHK" change state; any other value becomes the new
''' label. Only the first matching menu item changes, plus the first match on each toolbar.
''' </summary>
Public Sub ModifyCapItem(ByVal cap As String, ByVal modif As String)
'modifie l'état ou le nom d'un bouton du menu ou d'une barre d'outils
'cap = nom de la commande de base
'modif = nouvel état ou nouveau nom
Dim popup As AcadPopupMenu
Dim popItem As AcadPopupMenuItem
Dim toolbars As AcadToolbars
Dim toolbar As AcadToolbar
Dim Toolbar_item As AcadToolbarItem
Dim i As Short
Dim bitmaps(2) As String

On Error Resume Next
popup = CanCADmg.Menus.Item(0)
On Error GoTo 0
If popup Is Nothing Then GoTo suite
popItem = GetMenuItem(popup, ("ID_" & cap))
If popItem IsNot Nothing Then
    Select Case modif
        Case "ENBL"
            popItem.Enable = True
        Case "DSBL"
            popItem.Enable = False
        Case "CHK"
            popItem.Check = True
        Case "UNCHK"
            popItem.Check = False
        Case Else
            popItem.Label = modif
    End Select
End If
suite:
On Error Resume Next
toolbars = CanCADmg.Toolbars
On Error GoTo 0
If toolbars Is Nothing Then Exit Sub
For Each toolbar In toolbars
    Toolbar_item = GetToolbarItem(toolbar, "TB_" & cap)
    If Toolbar_item IsNot Nothing Then
        Select Case modif
            ' A toolbar button is shown as disabled by giving its bitmap names a trailing "D"
            ' ("help" becomes "helpD"), and re-enabled by removing it; "CHK" and "UNCHK" have no
            ' effect on toolbars.
            Case "ENBL", "DSBL"
                'Pb avec la fonction GetBitmaps : renvoie 2 images même si icone unique utilisée pour état enabled et disabled
                Toolbar_item.GetBitmaps(bitmaps(0), bitmaps(1))
                For i = 0 To 1
                    If Right(bitmaps(i), 1) = "D" And modif = "ENBL" Then
                        bitmaps(i) = Left(bitmaps(i), Len(bitmaps(i)) - 1)
                    End If
                    If Right(bitmaps(i), 1) <> "D" And modif = "DSBL" Then
                        bitmaps(i) = bitmaps(i) & "D"
                    End If
                Next
                On Error Resume Next
                Toolbar_item.SetBitmaps(bitmaps(0), bitmaps(1))
                On Error GoTo 0
            Case "CHK", "UNCHK"
            Case Else
                Toolbar_item.Name = modif
        End Select
    End If
Next toolbar

End Sub

Function GetMenuItem(ByRef popup As AcadPopupMenu, ByRef tag As String) As AcadPopupMenuItem
Dim popItem As AcadPopupMenuItem
Dim popmenu As AcadPopupMenu
Dim ch As String
Dim res As AcadPopupMenuItem

For Each popItem In popup
    ch = popItem.TagString
    ' The nine-character translation suffix is removed, and a "TB_" prefix is read as "ID_", so a
    ' menu item tagged either way matches "ID_" & cap.
    If Left(Right(ch, 9), 4) = "_MSG" Then
        ch = Left(ch, Len(ch) - 9)
    End If
    If Left(ch, 3) = "TB_" Then
        ch = "ID_" & Mid(ch, 4)
    End If
    If tag = ch Then
        GetMenuItem = popItem
        Exit Function
    End If
    ' The search is depth-first and returns the first match, or Nothing.
    If popItem.Type = AcMenuItemType.acMenuSubMenu Then
        popmenu = popItem.SubMenu
        res = GetMenuItem(popmenu, tag)
        If res IsNot Nothing Then
            GetMenuItem = res
            Exit Function
        End If
    End If
Next popItem
GetMenuItem = Nothing
End Function

Public Function GetToolbarItem(ByRef tb As AcadToolbar, ByRef tag As String) As AcadToolbarItem
Dim TBItem As AcadToolbarItem
Dim flyout As AcadToolbar
Dim s As String
Dim res As AcadToolbarItem

For Each TBItem In tb
    s = TBItem.TagString
    If Left(Right(s, 9), 4) = "_MSG" Then s = Left(s, Len(s) - 9)
    ' The mirror of GetMenuItem: an "ID_" tag is read as "TB_", and flyouts are searched
    ' depth-first.
    If Left(s, 3) = "ID_" Then s = "TB_" & Mid(s, 4)
    If tag = s Then
        GetToolbarItem = TBItem
        Exit Function
    End If
    If TBItem.Type = AcToolbarItemType.acToolbarFlyout Then
        flyout = TBItem.Flyout
        res = GetToolbarItem(flyout, tag)
        If res IsNot Nothing Then
            GetToolbarItem = res
            Exit Function
        End If
    End If
Next TBItem
GetToolbarItem = Nothing
End Function

End Module
