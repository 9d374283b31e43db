' Stand-in for AutoCAD's API (Autodesk.AutoCAD.Interop), not AutoCAD: the application, its documents
' (an in-memory drawing each), the utility object and selection sets.
Imports System.Math
Imports System.Globalization
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.ApplicationServices

Namespace Autodesk.AutoCAD.Interop

    Public Class AcadApplication
        Private ReadOnly mGroups As New AcadMenuGroups(Me)
        Private ReadOnly mBar As New AcadMenuBar()
        Friend Sub New()
            ' The menu bar starts with plain popups of its own.
            For Each n As String In {"&File", "&Help"}
                Dim p As New AcadPopupMenu(n, "ID_" & n.Substring(1), mBar)
                p.InsertInMenuBar(mBar.Count)
            Next
        End Sub
        Public Property ActiveDocument As AcadDocument
            Get
                Return CType(Application.DocumentManager.MdiActiveDocument.AcadDocument, AcadDocument)
            End Get
            Set(ByVal value As AcadDocument)
                Application.DocumentManager.MdiActiveDocument = value.Owner
            End Set
        End Property
        Public ReadOnly Property MenuGroups As AcadMenuGroups
            Get
                Return mGroups
            End Get
        End Property
        Public ReadOnly Property MenuBar As AcadMenuBar
            Get
                Return mBar
            End Get
        End Property
        ''' <summary>
        ''' This body is empty, unlike AutoCAD, where ZoomAll zooms the active viewport to show the
        ''' whole drawing.
        ''' </summary>
        Public Sub ZoomAll()
        End Sub
    End Class

    Public Class AcadDocument
        Friend Owner As Document
        Friend Objects As New Dictionary(Of String, AcadObject)(StringComparer.OrdinalIgnoreCase)
        Private nextHandle As Long = &H100
        Private ReadOnly mName As String
        Private ReadOnly vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mLayers As AcadLayers
        Private ReadOnly mBlocks As AcadBlocks
        Private ReadOnly mLayouts As AcadLayouts
        Private ReadOnly mModel As AcadModelSpace
        Private ReadOnly mLinetypes As AcadLineTypes
        Private ReadOnly mDicts As AcadDictionaries
        Private ReadOnly mUcss As AcadUCSs
        Private ReadOnly mSets As AcadSelectionSets
        Private ReadOnly mUtility As AcadUtility
        Private ReadOnly mViewport As AcadViewport
        Private mLayer As AcadLayer
        Private mLayout As AcadLayout
        Private lastPaper As AcadLayout
        Private mMSpace As Boolean
        Private mUcs As AcadUCS
        Friend Ucs As Xform = Xform.Identity()
        ' Stand-in only: the strings SendCommand was given, in order (the host prints and clears them).
        Public ReadOnly SentCommands As New List(Of String)

        Friend Sub New(ByVal owner As Document, ByVal name As String)
            Me.Owner = owner : mName = name
            mLayers = New AcadLayers(Me)
            mLayer = New AcadLayer(Me, "0")
            mLayers.List.Add(mLayer)
            mLinetypes = New AcadLineTypes(Me)
            For Each n As String In {"ByBlock", "ByLayer", "Continuous"} : mLinetypes.List.Add(New AcadLineType(Me, n)) : Next
            mBlocks = New AcadBlocks(Me)
            mModel = New AcadModelSpace(Me)
            mBlocks.List.Add(mModel)
            mLayouts = New AcadLayouts(Me)
            mLayouts.List.Add(New AcadLayout(Me, "Model", mModel))
            Dim ps As New AcadPaperSpace(Me, "*Paper_Space")
            mBlocks.List.Add(ps)
            lastPaper = New AcadLayout(Me, "Layout1", ps)
            mLayouts.List.Add(lastPaper)
            mLayout = mLayouts.List(0)
            mDicts = New AcadDictionaries(Me)
            mUcss = New AcadUCSs(Me)
            mSets = New AcadSelectionSets(Me)
            mUtility = New AcadUtility(Me)
            mViewport = New AcadViewport(Me)
            For Each n As String In {"USERS1", "USERS2", "USERS3", "USERS4", "USERS5", "TRUSTEDPATHS", "DWGPREFIX"} : vars(n) = "" : Next
            vars("ACADVER") = "17.2s (LMS Tech)" : vars("LOGINNAME") = Environment.UserName : vars("DWGNAME") = name
            vars("OSMODE") = CShort(4133) : vars("UCSICON") = CShort(3) : vars("CMDECHO") = CShort(1) : vars("BLIPMODE") = CShort(0)
            vars("FILEDIA") = CShort(1) : vars("ATTREQ") = CShort(1) : vars("ATTDIA") = CShort(0)
        End Sub

        Friend Function NewHandle(ByVal o As AcadObject) As String
            Dim h As String = Hex(nextHandle)
            nextHandle += 1
            Objects(h) = o
            Return h
        End Function

        ' Every reference to a block, in any block of the drawing.
        Friend Function References(ByVal name As String) As IEnumerable(Of AcadBlockReference)
            Return mBlocks.List.SelectMany(Function(b) b.Items.OfType(Of AcadBlockReference)()).Where(Function(r) Not r.Erased AndAlso String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function UcsToWorld(ByVal p As Double(), Optional ByVal vector As Boolean = False) As Double()
            Return If(vector, Ucs.ApplyV(p), Ucs.Apply(p))
        End Function

        ' The space picks and "Last" work in.
        Friend ReadOnly Property CurrentSpace As AcadBlock
            Get
                If mLayout.ModelType Or mMSpace Then Return mModel
                Return mLayout.Block
            End Get
        End Property

        ' A typed point "x,y[,z]" (or "@dx,dy[,dz]" from base) in the UCS; Nothing when it is none.
        Friend Shared Function ParsePoint(ByVal s As String, Optional ByVal base As Double() = Nothing) As Double()
            If s Is Nothing Then Return Nothing
            s = s.Trim()
            Dim rel As Boolean = s.StartsWith("@")
            If rel Then s = s.Substring(1)
            Dim f As String() = s.Split(","c)
            If f.Length < 2 Or f.Length > 3 Then Return Nothing
            Dim r(2) As Double
            For i As Integer = 0 To f.Length - 1
                If Not Double.TryParse(f(i).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, r(i)) Then Return Nothing
            Next
            If rel And base IsNot Nothing Then r = Geo.Add(r, base)
            Return r
        End Function

        ' An entity answer: a handle, or a point (UCS) inside the entity's extents in the current space
        ' (the nearest one). pt gets the picked point (UCS).
        Friend Function Pick(ByVal s As String, ByRef pt As Double()) As AcadEntity
            Dim p As Double() = ParsePoint(s)
            If p Is Nothing Then
                Dim o As AcadObject = Nothing
                If s Is Nothing OrElse Not Objects.TryGetValue(s.Trim(), o) Then Return Nothing
                ' An attribute picks its block reference; only entities of the current space are picked.
                If TypeOf o Is AcadAttributeReference Then o = CurrentSpace.Items.OfType(Of AcadBlockReference)().FirstOrDefault(Function(r) r.Atts.Contains(CType(o, AcadAttributeReference)))
                If Not TypeOf o Is AcadEntity OrElse CType(o, AcadEntity).Owner IsNot CurrentSpace Then Return Nothing
                Dim e As AcadEntity = CType(o, AcadEntity), a As Object = Nothing, b As Object = Nothing
                pt = New Double(2) {}
                Try
                    e.GetBoundingBox(a, b)
                    pt = Ucs.Inverse.Apply(Geo.Mul(Geo.Add(Geo.P(a), Geo.P(b)), 0.5))
                Catch
                End Try
                Return e
            End If
            pt = p
            Dim w As Double() = Ucs.Apply(p), best As AcadEntity = Nothing, bd As Double = Double.MaxValue
            For Each e As AcadEntity In CurrentSpace
                Dim a As Object = Nothing, b As Object = Nothing
                Try
                    e.GetBoundingBox(a, b)
                Catch
                    Continue For
                End Try
                Dim lo As Double() = Geo.P(a), hi As Double() = Geo.P(b)
                If w(0) < lo(0) - 0.001 Or w(0) > hi(0) + 0.001 Or w(1) < lo(1) - 0.001 Or w(1) > hi(1) + 0.001 Then Continue For
                Dim d As Double = Geo.Norm(Geo.Subt(Geo.Mul(Geo.Add(lo, hi), 0.5), w))
                If d < bd Then bd = d : best = e
            Next
            Return best
        End Function

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property
        Public ReadOnly Property Utility As AcadUtility
            Get
                Return mUtility
            End Get
        End Property
        Public ReadOnly Property ModelSpace As AcadModelSpace
            Get
                Return mModel
            End Get
        End Property
        ' The block of the current (or last current) paper layout.
        Public ReadOnly Property PaperSpace As AcadPaperSpace
            Get
                Return CType(If(mLayout.ModelType, lastPaper, mLayout).Block, AcadPaperSpace)
            End Get
        End Property
        Public ReadOnly Property Blocks As AcadBlocks
            Get
                Return mBlocks
            End Get
        End Property
        Public ReadOnly Property Layers As AcadLayers
            Get
                Return mLayers
            End Get
        End Property
        Public ReadOnly Property Linetypes As AcadLineTypes
            Get
                Return mLinetypes
            End Get
        End Property
        Public ReadOnly Property Layouts As AcadLayouts
            Get
                Return mLayouts
            End Get
        End Property
        Public ReadOnly Property Dictionaries As AcadDictionaries
            Get
                Return mDicts
            End Get
        End Property
        Public ReadOnly Property UserCoordinateSystems As AcadUCSs
            Get
                Return mUcss
            End Get
        End Property
        Public ReadOnly Property SelectionSets As AcadSelectionSets
            Get
                Return mSets
            End Get
        End Property
        Public Property ActiveLayer As AcadLayer
            Get
                Return mLayer
            End Get
            Set(ByVal value As AcadLayer)
                If value.Freeze Then Throw New InvalidOperationException("Cannot make a frozen layer current")
                mLayer = value
            End Set
        End Property
        Public Property ActiveLayout As AcadLayout
            Get
                Return mLayout
            End Get
            Set(ByVal value As AcadLayout)
                If value.Erased Then Throw New InvalidOperationException("Object was erased")
                mLayout = value
                If Not value.ModelType Then lastPaper = value
                                If Not value.ModelType Then CType(value.Block, AcadPaperSpace).Initialize()
                mMSpace = False
            End Set
        End Property
        Public Property ActiveSpace As AcActiveSpace
            Get
                Return If(mLayout.ModelType, AcActiveSpace.acModelSpace, AcActiveSpace.acPaperSpace)
            End Get
            Set(ByVal value As AcActiveSpace)
                If value <> ActiveSpace Then ActiveLayout = If(value = AcActiveSpace.acModelSpace, mLayouts.List(0), lastPaper)
            End Set
        End Property
        ' Working in model space through a viewport of the paper layout.
        Public Property MSpace As Boolean
            Get
                Return mMSpace
            End Get
            Set(ByVal value As Boolean)
                If mLayout.ModelType Then Throw New InvalidOperationException("Not in paper space")
                If value AndAlso Not mLayout.Block.Items.OfType(Of AcadPViewport)().Any(Function(v) v.DisplayOn) Then Throw New InvalidOperationException("No active viewport")
                mMSpace = value
            End Set
        End Property
        Public Property ActivePViewport As AcadPViewport
            Get
                Dim ps As AcadPaperSpace = PaperSpace
                If ps.ActiveVp Is Nothing OrElse ps.ActiveVp.Erased Then Throw New InvalidOperationException("No active viewport")
                Return ps.ActiveVp
            End Get
            Set(ByVal value As AcadPViewport)
                CType(value.Owner, AcadPaperSpace).ActiveVp = value
            End Set
        End Property
        Public ReadOnly Property ActiveViewport As AcadViewport
            Get
                Return mViewport
            End Get
        End Property
        ' Raises when the current UCS has no name (the world, or one never saved).
        Public Property ActiveUCS As AcadUCS
            Get
                If mUcs Is Nothing OrElse mUcs.Erased Then Throw New InvalidOperationException("The current UCS has no name")
                Return mUcs
            End Get
            Set(ByVal value As AcadUCS)
                Ucs = value.Matrix()
                mUcs = value
            End Set
        End Property

        Public Function GetVariable(ByVal Name As String) As Object
            Select Case Name.ToUpperInvariant()
                Case "TILEMODE" : Return CShort(If(mLayout.ModelType, 1, 0))
                Case "CLAYER" : Return mLayer.Name
                Case "CTAB" : Return mLayout.Name
            End Select
            ' Only the few variables seeded in the constructor, plus TILEMODE, CLAYER and CTAB
            ' above, exist in this stub. Any other name throws here, unlike AutoCAD, which answers
            ' for all its system variables.
            If Not vars.ContainsKey(Name) Then Throw New ArgumentException("Error getting system variable " & Name)
            Return vars(Name)
        End Function
        ' Values are stored in the variable's own type.
        Public Sub SetVariable(ByVal Name As String, ByVal Value As Object)
            ' In AutoCAD, read-only variables such as ACADVER, LOGINNAME, DWGNAME and DWGPREFIX
            ' reject a new value, and TILEMODE, CLAYER and CTAB can be set. This stub does the
            ' reverse: it overwrites any seeded variable, and it throws for TILEMODE, CLAYER and
            ' CTAB because they are not in vars.
            If Not vars.ContainsKey(Name) Then Throw New ArgumentException("Error setting system variable " & Name)
            ' The value is only converted to the variable's type, with no range check, unlike
            ' AutoCAD, which rejects values outside a variable's allowed range.
            vars(Name) = If(TypeOf vars(Name) Is Short, CObj(CShort(Value)), CObj(CStr(Value)))
        End Sub

        ' Records the command; nothing is executed.
        Public Sub SendCommand(ByVal Command As String)
            SentCommands.Add(Command)
        End Sub
        ''' <summary>
        ''' The body is empty and WhichViewports is ignored, unlike AutoCAD, where Regen regenerates
        ''' the drawing in the chosen viewports.
        ''' </summary>
        Public Sub Regen(ByVal WhichViewports As AcRegenType)
        End Sub

        Public Function HandleToObject(ByVal Handle As String) As Object
            Dim o As AcadObject = Nothing
            If Handle Is Nothing OrElse Not Objects.TryGetValue(Handle, o) Then Throw New ArgumentException("Unknown handle " & Handle)
            Return o
        End Function
        Public Function ObjectIdToObject(ByVal ObjectID As Long) As AcadObject
            Return CType(HandleToObject(Hex(ObjectID)), AcadObject)
        End Function

        ' Copies of the entities into Owner (a block), or beside each original.
        Public Function CopyObjects(ByVal Objects As Object, Optional ByVal Owner As Object = Nothing, Optional ByRef IdPairs As Object = Nothing) As Object
            Dim r As New List(Of Object)
            ' IdPairs is never filled in this stub, unlike AutoCAD, which returns the pairs of
            ' source and copy object IDs through it.
            For Each e As AcadEntity In CType(Objects, IEnumerable)
                If e.Erased Then Throw New InvalidOperationException("Object was erased")
                Dim c As AcadEntity = e.CloneTo(Me)
                CType(If(Owner, e.Owner), AcadBlock).Append(c)
                r.Add(c)
            Next
            Return r.ToArray()
        End Function
    End Class

    Public Class AcadUtility
        Private ReadOnly Doc As AcadDocument
        Friend Sub New(ByVal d As AcadDocument)
            Doc = d
        End Sub

        ' World (0), UCS (1) and OCS (4, of OCSNormal by the arbitrary axis rule); a displacement
        ' (Displacement <> 0) is turned without the origins.
        Public Function TranslateCoordinates(ByVal Point As Object, ByVal FromCoordSystem As AcCoordinateSystem, ByVal ToCoordSystem As AcCoordinateSystem,
                                             Optional ByVal Displacement As Integer = 0, Optional ByVal OCSNormal As Object = Nothing) As Object
            Dim n As Object = If(OCSNormal, New Double() {0, 0, 1})
            Dim x As Xform
            Select Case FromCoordSystem
                Case AcCoordinateSystem.acWorld : x = Xform.Identity()
                Case AcCoordinateSystem.acUCS : x = Doc.Ucs
                Case AcCoordinateSystem.acOCS : x = Geo.Ocs(n)
                Case Else : Throw New ArgumentException("Invalid input")
            End Select
            ' Only world, UCS and OCS are handled. The display and paper-space DCS values throw
            ' "Invalid input" here, although AutoCAD translates them.
            Select Case ToCoordSystem
                Case AcCoordinateSystem.acWorld
                Case AcCoordinateSystem.acUCS : x = Doc.Ucs.Inverse.Times(x)
                Case AcCoordinateSystem.acOCS : x = Geo.Ocs(n).Inverse.Times(x)
                Case Else : Throw New ArgumentException("Invalid input")
            End Select
            Return If(Displacement <> 0, x.ApplyV(Geo.P(Point)), x.Apply(Geo.P(Point)))
        End Function

        Public Function PolarPoint(ByVal Point As Object, ByVal Angle As Double, ByVal Distance As Double) As Object
            Dim p As Double() = Geo.P(Point)
            Return Geo.V(p(0) + Distance * Cos(Angle), p(1) + Distance * Sin(Angle), p(2))
        End Function

        Public Function AngleFromXAxis(ByVal StartPoint As Object, ByVal EndPoint As Object) As Double
            Dim a As Double() = Geo.P(StartPoint), b As Double() = Geo.P(EndPoint)
            Dim r As Double = Atan2(b(1) - a(1), b(0) - a(0))
            Return If(r < 0, r + 2 * PI, r)
        End Function

        Public Sub Prompt(ByVal Message As String)
            ' The message goes to the console, where AutoCAD shows it on its command line.
            Console.Out.Write(Message)
        End Sub

        ' Reads a typed point (UCS, "@" relative to Point) and returns it in world coordinates; raises on
        ' cancel or a non-point answer.
        Public Function GetPoint(Optional ByVal Point As Object = Nothing, Optional ByVal Prompt As Object = Nothing) As Object
            Dim b As Double() = Nothing
            If Point IsNot Nothing Then b = Doc.Ucs.Inverse.Apply(Geo.P(Point))
            Dim p As Double() = AcadDocument.ParsePoint(Application.Ask(If(Prompt, "Specify point: ").ToString()), b)
            If p Is Nothing Then Throw New OperationCanceledException("User input is not a point")
            Return Doc.Ucs.Apply(p)
        End Function
    End Class

    Public Class AcadSelectionSets
        Implements IEnumerable
        Private ReadOnly Doc As AcadDocument
        Friend List As New List(Of AcadSelectionSet)
        Friend Sub New(ByVal d As AcadDocument)
            Doc = d
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Public Function Add(ByVal Name As String) As AcadSelectionSet
            If List.Any(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("Duplicate selection set name")
            Dim s As New AcadSelectionSet(Doc, Name, Me)
            List.Add(s)
            Return s
        End Function
        Public Function Item(ByVal Index As Object) As AcadSelectionSet
            Dim s As AcadSelectionSet = Nothing
            If TypeOf Index Is String Then s = List.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase)) Else If CInt(Index) < List.Count Then s = List(CInt(Index))
            If s Is Nothing Then Throw New ArgumentException("Key not found: " & CStr(Index))
            Return s
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class AcadSelectionSet
        Implements IEnumerable
        Private ReadOnly Doc As AcadDocument
        Private ReadOnly Parent As AcadSelectionSets
        Private ReadOnly Items As New List(Of AcadEntity)
        Public ReadOnly Property Name As String
        Friend Sub New(ByVal d As AcadDocument, ByVal n As String, ByVal p As AcadSelectionSets)
            Doc = d : Name = n : Parent = p
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Public Function Item(ByVal Index As Object) As AcadEntity
            Return Items(CInt(Index))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function
        Public Sub AddItems(ByVal Items As Object)
            For Each e As AcadEntity In CType(Items, IEnumerable)
                If Not Me.Items.Contains(e) Then Me.Items.Add(e)
            Next
        End Sub
        Public Sub RemoveItems(ByVal Objects As Object)
            For Each e As AcadEntity In CType(Objects, IEnumerable) : Items.Remove(e) : Next
        End Sub
        Public Sub Clear()
            Items.Clear()
        End Sub
        Public Sub Delete()
            Parent.List.Remove(Me)
        End Sub

        ' All: every entity of model space and the layouts; Last: the last entity of the current space.
        Public Sub [Select](ByVal Mode As AcSelect, Optional ByVal Point1 As Object = Nothing, Optional ByVal Point2 As Object = Nothing,
                            Optional ByVal FilterType As Object = Nothing, Optional ByVal FilterData As Object = Nothing)
            Dim f As New Filter(FilterType, FilterData)
            Select Case Mode
                Case AcSelect.acSelectionSetAll
                    Dim all As IEnumerable(Of AcadEntity) = Doc.Layouts.List.SelectMany(Function(l) l.Block.Items)
                    AddItems(all.Where(Function(e) Not e.Erased And f.Match(e)).OrderBy(Function(e) Convert.ToInt64(e.Handle, 16)).ToArray())
                Case AcSelect.acSelectionSetLast
                    Dim e As AcadEntity = Doc.CurrentSpace.Items.LastOrDefault(Function(x) Not x.Erased)
                    If e IsNot Nothing AndAlso f.Match(e) Then AddItems(New Object() {e})
                Case Else
                    Throw New NotSupportedException("Selection mode " & Mode.ToString())
            End Select
        End Sub

        ' One pick a line (a handle or a point); an empty line, "cancel" or the end of input ends.
        Public Sub SelectOnScreen(Optional ByVal FilterType As Object = Nothing, Optional ByVal FilterData As Object = Nothing)
            Dim f As New Filter(FilterType, FilterData)
            Do
                Dim s As String = Application.Ask("Select objects: ")
                If s Is Nothing OrElse s.Trim() = "" OrElse s.Trim().ToLowerInvariant() = "cancel" Then Exit Do
                Dim pt As Double() = Nothing
                Dim e As AcadEntity = Doc.Pick(s, pt)
                If e Is Nothing Then
                    Console.Out.WriteLine("0 found")
                ElseIf Not f.Match(e) Then
                    Console.Out.WriteLine("1 found, 1 was filtered out")
                Else
                    AddItems(New Object() {e})
                End If
            Loop
        End Sub

        ' A selection filter: group codes 0 (type), 2 (block name), 8 (layer), 1001 (XData application),
        ' with -4 "<AND" "<OR" "<NOT" "<XOR" groups; values are wildcard patterns.
        Private Class Filter
            Private ReadOnly codes As New List(Of Integer)
            Private ReadOnly vals As New List(Of Object)
            Private pos As Integer
            Sub New(ByVal t As Object, ByVal d As Object)
                If t Is Nothing Then Return
                Dim a As Array = CType(t, Array), b As Array = CType(d, Array)
                For i As Integer = 0 To a.Length - 1 : codes.Add(CInt(a.GetValue(i))) : vals.Add(b.GetValue(i)) : Next
            End Sub
            Function Match(ByVal e As AcadEntity) As Boolean
                pos = 0
                Dim r As Boolean = True
                While pos < codes.Count : r = Term(e) And r : End While
                Return r
            End Function
            Private Function Term(ByVal e As AcadEntity) As Boolean
                Dim c As Integer = codes(pos), v As Object = vals(pos)
                pos += 1
                Select Case c
                    Case -4
                        Dim op As String = CStr(v).Trim().ToUpperInvariant()
                        Dim l As New List(Of Boolean)
                        While pos < codes.Count AndAlso Not (codes(pos) = -4 AndAlso CStr(vals(pos)).Trim().EndsWith(">"))
                            l.Add(Term(e))
                        End While
                        pos += 1
                        Select Case op
                            Case "<AND" : Return l.All(Function(x) x)
                            Case "<OR" : Return l.Any(Function(x) x)
                            Case "<NOT" : Return Not l(0)
                            Case "<XOR" : Return l(0) Xor l(1)
                        End Select
                        Throw New NotSupportedException("Filter operator " & op)
                    Case 0 : Return AcadObject.LikeAny(e.DxfName, CStr(v))
                    Case 2 : Return TypeOf e Is AcadBlockReference AndAlso AcadObject.LikeAny(e.Name, CStr(v))
                    Case 8 : Return AcadObject.LikeAny(e.Layer, CStr(v))
                    Case 1001 : Return e.XData.Any(Function(x) AcadObject.LikeAny(CStr(x(0)), CStr(v)))
                End Select
                ' Any group code other than 0, 2, 8, 1001 and -4 throws here, unlike AutoCAD
                ' filters, which also accept codes such as 62 (colour) and many others.
                Throw New NotSupportedException("Filter group code " & c)
            End Function
        End Class
    End Class

End Namespace
