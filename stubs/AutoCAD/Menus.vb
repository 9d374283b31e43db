' Stand-in for AutoCAD's API (Autodesk.AutoCAD.Interop menus), not AutoCAD: menu groups loaded from a
' plain .mnu file, their popup menus and toolbars, and the application's menu bar.
Imports Autodesk.AutoCAD.Interop.Common

Namespace Autodesk.AutoCAD.Interop

    Public Class AcadMenuGroups
        Implements IEnumerable
        Private ReadOnly App As AcadApplication
        Friend List As New List(Of AcadMenuGroup)
        Friend Sub New(ByVal a As AcadApplication)
            App = a
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Public Function Item(ByVal Index As Object) As AcadMenuGroup
            Dim g As AcadMenuGroup = Nothing
            If TypeOf Index Is String Then g = List.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase)) Else If CInt(Index) < List.Count Then g = List(CInt(Index))
            If g Is Nothing Then Throw New ArgumentException("Menu group not found: " & CStr(Index))
            Return g
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function

        ' Reads an .mnu file: ***MENUGROUP=NAME, ***POPn sections (first line "TAG [Label]" names the popup,
        ' then "TAG [Label]macro" items, [--] separators, [->Label] opens and [<-Label] closes a submenu),
        ' ***TOOLBARS with **NAME sections of [_Toolbar(...)], [_Button(...)]macro and [_Flyout(...)] lines;
        ' lines starting with // are comments, other sections are skipped.
        Public Function Load(ByVal MenuFileName As String, Optional ByVal BaseMenu As Object = Nothing) As AcadMenuGroup
            ' BaseMenu is never read here, so every group is loaded the same way; in AutoCAD a
            ' True BaseMenu loads the group as the base menu rather than as a partial menu.
            Dim f As String = MenuFileName
            If Not IO.File.Exists(f) Then f = f.Replace("\", "/")
            Dim g As New AcadMenuGroup(Me, MenuFileName)
            Dim section As String = "", pop As AcadPopupMenu = Nothing, stack As New Stack(Of AcadPopupMenu), tb As AcadToolbar = Nothing
            Dim rx As New Text.RegularExpressions.Regex("^\s*([^\s\[]*)\s*\[(.*)\](.*)$")
            For Each raw As String In IO.File.ReadAllLines(f)
                Dim line As String = raw.Trim()
                If line = "" Or line.StartsWith("//") Then Continue For
                If line.StartsWith("***") Then
                    section = line.Substring(3).ToUpperInvariant()
                    If section.StartsWith("MENUGROUP=") Then g.Name = line.Substring(13).Trim()
                    pop = Nothing : tb = Nothing : stack.Clear()
                    Continue For
                End If
                If line.StartsWith("**") Then
                    If section = "TOOLBARS" Then tb = New AcadToolbar(g, line.Substring(2).Trim()) : g.Bars.Add(tb)
                    Continue For
                End If
                Dim m As Text.RegularExpressions.Match = rx.Match(line)
                If Not m.Success Then Continue For
                Dim tag As String = m.Groups(1).Value, label As String = m.Groups(2).Value, macro As String = m.Groups(3).Value
                If section.StartsWith("POP") Then
                    If pop Is Nothing Then
                        pop = New AcadPopupMenu(label, tag, App.MenuBar)
                        g.Pops.Add(pop) : stack.Push(pop)
                        Continue For
                    End If
                    Dim it As New AcadPopupMenuItem(stack.Peek(), tag, macro)
                    If label = "--" Then
                        it.mType = AcMenuItemType.acMenuSeparator
                    ElseIf label.StartsWith("->") Then
                        it.Label = label.Substring(2)
                        it.mType = AcMenuItemType.acMenuSubMenu
                        it.mSub = New AcadPopupMenu(it.Label, tag, App.MenuBar)
                    Else
                        Dim closes As Integer = 0
                        While label.StartsWith("<-") : label = label.Substring(2) : closes += 1 : End While
                        it.Label = label
                        stack.Peek().Items.Add(it)
                        For i As Integer = 1 To closes
                            If stack.Count > 1 Then stack.Pop()
                        Next
                        Continue For
                    End If
                    stack.Peek().Items.Add(it)
                    If it.mSub IsNot Nothing Then stack.Push(it.mSub)
                ElseIf tb IsNot Nothing Then
                    Dim a As String() = Args(label)
                    Select Case a(0).ToUpperInvariant()
                        Case "_TOOLBAR"
                            tb.Name = a(1) : tb.TagString = tag
                            tb.Visible = a.Length > 3 AndAlso a(3).ToUpperInvariant() = "_SHOW"
                        Case "_BUTTON", "_FLYOUT"
                            Dim it As New AcadToolbarItem(tb, tag, a(1), macro)
                            If a.Length > 2 Then it.Small = a(2)
                            If a.Length > 3 Then it.Large = a(3)
                            If a(0).ToUpperInvariant() = "_FLYOUT" Then
                                it.mType = AcToolbarItemType.acToolbarFlyout
                                If a.Length > 5 Then it.FlyoutName = a(5).Substring(a(5).IndexOf("."c) + 1)
                            End If
                            tb.Items.Add(it)
                        Case "--"
                            Dim it As New AcadToolbarItem(tb, tag, "", "")
                            it.mType = AcToolbarItemType.acToolbarSeparator
                            tb.Items.Add(it)
                    End Select
                End If
            Next
            If g.Name = "" Then Throw New ArgumentException("No ***MENUGROUP in " & MenuFileName)
            If List.Any(Function(x) String.Equals(x.Name, g.Name, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("Menu group already loaded: " & g.Name)
            List.Add(g)
            Return g
        End Function

        ' "_Button("Name", "a.bmp", "b.bmp")" gives {"_Button", "Name", "a.bmp", "b.bmp"}.
        Private Shared Function Args(ByVal s As String) As String()
            Dim i As Integer = s.IndexOf("("c)
            If i < 0 Then Return {s.Trim()}
            Dim r As New List(Of String) From {s.Substring(0, i).Trim()}
            Dim cur As New Text.StringBuilder, q As Boolean = False
            For Each c As Char In s.Substring(i + 1).TrimEnd().TrimEnd(")"c)
                If c = """"c Then
                    q = Not q
                ElseIf c = ","c And Not q Then
                    r.Add(cur.ToString().Trim()) : cur.Clear()
                Else
                    cur.Append(c)
                End If
            Next
            r.Add(cur.ToString().Trim())
            Return r.ToArray()
        End Function
    End Class

    Public Class AcadMenuGroup
        Private ReadOnly Parent As AcadMenuGroups
        Friend Pops As New List(Of AcadPopupMenu)
        Friend Bars As New List(Of AcadToolbar)
        Public Property Name As String = ""
        Public ReadOnly Property MenuFileName As String
        Friend Sub New(ByVal p As AcadMenuGroups, ByVal file As String)
            Parent = p : MenuFileName = file
        End Sub
        Public ReadOnly Property Menus As AcadPopupMenus
            Get
                Return New AcadPopupMenus(Pops)
            End Get
        End Property
        Public ReadOnly Property Toolbars As AcadToolbars
            Get
                Return New AcadToolbars(Bars)
            End Get
        End Property
        ' Takes the group's popups off the menu bar and the group out of the application.
        Public Sub Unload()
            For Each p As AcadPopupMenu In Pops
                If p.Bar IsNot Nothing Then p.Bar.List.Remove(p) : p.Bar = Nothing
            Next
            Parent.List.Remove(Me)
        End Sub
    End Class

    ' A list of popups or toolbars, found by index or by name (case ignored).
    Public Class MenuList(Of T)
        Implements IEnumerable
        Friend List As List(Of T)
        Friend Sub New(ByVal l As List(Of T))
            List = l
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Public Function Item(ByVal Index As Object) As T
            If TypeOf Index Is String Then Return List.First(Function(x) String.Equals(CObj(x).Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
            Return List(CInt(Index))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class AcadMenuBar
        Inherits MenuList(Of AcadPopupMenu)
        Friend Sub New()
            MyBase.New(New List(Of AcadPopupMenu))
        End Sub
    End Class

    Public Class AcadPopupMenus
        Inherits MenuList(Of AcadPopupMenu)
        Friend Sub New(ByVal l As List(Of AcadPopupMenu))
            MyBase.New(l)
        End Sub
    End Class

    Public Class AcadPopupMenu
        Implements IEnumerable
        Friend Items As New List(Of AcadPopupMenuItem)
        Friend Bar As AcadMenuBar
        Private ReadOnly MB As AcadMenuBar
        Public Property Name As String
        Public ReadOnly Property TagString As String
        Friend Sub New(ByVal n As String, ByVal tag As String, ByVal appBar As AcadMenuBar)
            Name = n : TagString = tag : MB = appBar
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Public Function Item(ByVal Index As Object) As AcadPopupMenuItem
            Return Items(CInt(Index))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function
        ' Index: the position in the application's menu bar (or the name of the popup to go before).
        Public Sub InsertInMenuBar(ByVal Index As Object)
            If Bar IsNot Nothing Then Throw New InvalidOperationException("Already on the menu bar")
            Dim i As Integer = If(TypeOf Index Is String, MB.List.FindIndex(Function(p) p.Name = CStr(Index)), CInt(Index))
            If i < 0 Or i > MB.List.Count Then i = MB.List.Count
            MB.List.Insert(i, Me)
            Bar = MB
        End Sub
    End Class

    Public Class AcadPopupMenuItem
        Friend mType As AcMenuItemType = AcMenuItemType.acMenuItem
        Friend mSub As AcadPopupMenu
        Public ReadOnly Property Parent As AcadPopupMenu
        Public Property Label As String = ""
        Public Property TagString As String
        Public Property Macro As String
        Public Property Enable As Boolean = True
        Public Property Check As Boolean
        Friend Sub New(ByVal p As AcadPopupMenu, ByVal tag As String, ByVal mac As String)
            Parent = p : TagString = tag : Macro = mac
        End Sub
        Public ReadOnly Property Type As AcMenuItemType
            Get
                Return mType
            End Get
        End Property
        Public ReadOnly Property SubMenu As AcadPopupMenu
            Get
                If mSub Is Nothing Then Throw New InvalidOperationException("Not a submenu")
                Return mSub
            End Get
        End Property
    End Class

    Public Class AcadToolbars
        Inherits MenuList(Of AcadToolbar)
        Friend Sub New(ByVal l As List(Of AcadToolbar))
            MyBase.New(l)
        End Sub
    End Class

    Public Class AcadToolbar
        Implements IEnumerable
        Friend ReadOnly Group As AcadMenuGroup
        Friend Items As New List(Of AcadToolbarItem)
        Public Property Name As String
        Public Property TagString As String = ""
        ''' <summary>
        ''' Visible only holds the flag (set from a _Show argument when loaded); in AutoCAD setting
        ''' it shows or hides the toolbar on screen.
        ''' </summary>
        Public Property Visible As Boolean
        Friend Sub New(ByVal g As AcadMenuGroup, ByVal n As String)
            Group = g : Name = n
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Public Function Item(ByVal Index As Object) As AcadToolbarItem
            Return Items(CInt(Index))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class AcadToolbarItem
        Friend mType As AcToolbarItemType = AcToolbarItemType.acToolbarButton
        Friend FlyoutName As String
        Friend Small As String = "", Large As String = ""
        Public ReadOnly Property Parent As AcadToolbar
        Public Property Name As String
        Public Property TagString As String
        Public Property Macro As String
        Friend Sub New(ByVal p As AcadToolbar, ByVal tag As String, ByVal n As String, ByVal mac As String)
            Parent = p : TagString = tag : Name = n : Macro = mac
        End Sub
        Public ReadOnly Property Type As AcToolbarItemType
            Get
                Return mType
            End Get
        End Property
        ' The toolbar of the same group this flyout opens.
        Public ReadOnly Property Flyout As AcadToolbar
            Get
                If mType <> AcToolbarItemType.acToolbarFlyout Then Throw New InvalidOperationException("Not a flyout")
                Return Parent.Group.Bars.First(Function(b) String.Equals(b.Name, FlyoutName, StringComparison.OrdinalIgnoreCase) Or String.Equals(b.TagString, FlyoutName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Public Sub GetBitmaps(ByRef SmallIconName As String, ByRef LargeIconName As String)
            SmallIconName = Small : LargeIconName = Large
        End Sub
        Public Sub SetBitmaps(ByVal SmallIconName As String, ByVal LargeIconName As String)
            Small = SmallIconName : Large = LargeIconName
        End Sub
    End Class

End Namespace
