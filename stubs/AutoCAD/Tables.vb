' Stand-in for AutoCAD's API (Autodesk.AutoCAD.Interop.Common), not AutoCAD: blocks and spaces, layers,
' linetypes, layouts, user coordinate systems, dictionaries and xrecords of the in-memory drawing.
Imports System.Math
Imports Autodesk.AutoCAD.Interop

Namespace Autodesk.AutoCAD.Interop.Common

    ' A named list of table objects, found by name (case ignored) or index.
    Public Class AcadTable(Of T As AcadObject)
        Inherits AcadObject
        Implements IEnumerable
        Friend List As New List(Of T)
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Friend Function Find(ByVal name As String) As T
            Return List.FirstOrDefault(Function(o) String.Equals(o.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function Item(ByVal Index As Object) As T
            Dim o As T = Nothing
            If TypeOf Index Is String Then o = Find(CStr(Index)) Else If CInt(Index) >= 0 And CInt(Index) < List.Count Then o = List(CInt(Index))
            If o Is Nothing Then Throw New ArgumentException("Key not found: " & CStr(Index))
            Return o
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class AcadBlock
        Inherits AcadObject
        Implements IEnumerable
        Friend Items As New List(Of AcadEntity)
        Friend Org As Double() = {0, 0, 0}
        Friend LayoutObj As AcadLayout
        Friend Sub New(ByVal d As AcadDocument, ByVal name As String)
            MyBase.New(d)
            mName = name
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbBlockTableRecord"
            End Get
        End Property
        Public Property Origin As Object
            Get
                Return Geo.Clone(Org)
            End Get
            Set(ByVal value As Object)
                Org = Geo.P(value)
            End Set
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Public Function Item(ByVal Index As Object) As AcadEntity
            Return Items(CInt(Index))
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().Where(Function(e) Not e.Erased).GetEnumerator()
        End Function
        Public ReadOnly Property IsLayout As Boolean
            Get
                Return LayoutObj IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property Layout As AcadLayout
            Get
                Return LayoutObj
            End Get
        End Property
        Friend Function Append(Of E As AcadEntity)(ByVal ent As E) As E
            ent.Owner = Me
            Items.Add(ent)
            Return ent
        End Function
        ' A block with references, or a layout's block, cannot be deleted.
        Public Overrides Sub Delete()
            If IsLayout OrElse Doc.References(mName).Any() Then Throw New InvalidOperationException("Object is referenced")
            For Each e As AcadEntity In Items.ToArray() : e.Delete() : Next
            Doc.Blocks.List.Remove(Me)
            MyBase.Delete()
        End Sub
        Public Overrides Property Name As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                If Doc.Blocks.Find(value) IsNot Nothing Then Throw New ArgumentException("Duplicate record name")
                For Each r As AcadBlockReference In Doc.References(mName).ToArray() : r.mName = value : Next
                mName = value
            End Set
        End Property

        Public Function AddLine(ByVal StartPoint As Object, ByVal EndPoint As Object) As AcadLine
            Return Append(New AcadLine(Doc, StartPoint, EndPoint))
        End Function
        Public Function AddCircle(ByVal Center As Object, ByVal Radius As Double) As AcadCircle
            If Radius <= 0 Then Throw New ArgumentException("Invalid input")
            Return Append(New AcadCircle(Doc, Center, Radius))
        End Function
        Public Function Add3DMesh(ByVal M As Integer, ByVal N As Integer, ByVal PointsMatrix As Object) As AcadPolygonMesh
            Return Append(New AcadPolygonMesh(Doc, M, N, PointsMatrix))
        End Function
        Public Function AddLeader(ByVal PointsArray As Object, ByVal Annotation As AcadEntity, ByVal Type As AcLeaderType) As AcadLeader
            Return Append(New AcadLeader(Doc, PointsArray, Annotation, Type))
        End Function
        Public Function AddAttribute(ByVal Height As Double, ByVal Mode As AcAttributeMode, ByVal Prompt As String, ByVal InsertionPoint As Object,
                                     ByVal Tag As String, ByVal Value As String) As AcadAttribute
            If Tag Is Nothing OrElse Tag = "" OrElse Tag.Contains(" ") Then Throw New ArgumentException("Invalid tag")
            Dim a As New AcadAttribute(Doc)
            a.Height = Height : a.Mode = Mode : a.PromptString = Prompt : a.InsertionPoint = InsertionPoint
            a.TagString = Tag.ToUpperInvariant() : a.TextString = Value
            Return Append(a)
        End Function

        ' Name is a block of the drawing, or a drawing file that defines (once) the block named after it.
        Public Function InsertBlock(ByVal InsertionPoint As Object, ByVal Name As String, ByVal Xscale As Double, ByVal Yscale As Double,
                                    ByVal Zscale As Double, ByVal Rotation As Double, Optional ByVal Password As Object = Nothing) As AcadBlockReference
            ' Password is ignored here; in AutoCAD it is used to open a password-protected drawing
            ' file given as Name.
            Return Place(New AcadBlockReference(Doc, Doc.Blocks.Define(Name).Name), InsertionPoint, Xscale, Yscale, Zscale, Rotation)
        End Function
        Public Function AddMInsertBlock(ByVal InsertionPoint As Object, ByVal Name As String, ByVal Xscale As Double, ByVal Yscale As Double,
                                        ByVal Zscale As Double, ByVal Rotation As Double, ByVal NumRows As Integer, ByVal NumColumns As Integer,
                                        ByVal RowSpacing As Integer, ByVal ColumnSpacing As Integer, Optional ByVal Password As Object = Nothing) As AcadMInsertBlock
            Dim m As New AcadMInsertBlock(Doc, Doc.Blocks.Define(Name).Name)
            m.Rows = NumRows : m.Columns = NumColumns : m.RowSpacing = RowSpacing : m.ColumnSpacing = ColumnSpacing
            Return Place(m, InsertionPoint, Xscale, Yscale, Zscale, Rotation)
        End Function
        ' Places a new reference in the UCS plane and gives it the attributes its block defines.
        Private Function Place(Of R As AcadBlockReference)(ByVal b As R, ByVal ins As Object, ByVal xs As Double, ByVal ys As Double, ByVal zs As Double, ByVal rot As Double) As R
            If xs = 0 Or ys = 0 Or zs = 0 Then Throw New ArgumentException("Invalid scale")
            b.Ins = Geo.P(ins) : b.N = Doc.UcsToWorld(Geo.V(0, 0, 1), True) : b.Rot = rot
            b.SX = xs : b.SY = ys : b.SZ = zs
            Dim m As Xform = b.Matrix()
            For Each a As AcadAttribute In b.Block.Items.OfType(Of AcadAttribute)()
                If a.Constant Then Continue For
                Dim ar As New AcadAttributeReference(Doc)
                ar.TagString = a.TagString : ar.TextString = a.TextString : ar.Height = a.Height : ar.Invisible = a.Invisible
                ar.Ins = Geo.Clone(a.Ins) : ar.N = Geo.Clone(a.N) : ar.Rot = a.Rot : ar.mLayer = a.mLayer
                ar.TransformBy(m)
                ar.Owner = Me
                b.Atts.Add(ar)
            Next
            Return Append(b)
        End Function
    End Class

    Public Class AcadModelSpace
        Inherits AcadBlock
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d, "*Model_Space")
        End Sub
    End Class

    Public Class AcadPaperSpace
        Inherits AcadBlock
        Friend ActiveVp As AcadPViewport
        Friend Sub New(ByVal d As AcadDocument, ByVal name As String)
            MyBase.New(d, name)
        End Sub
        Public Function AddPViewport(ByVal Center As Object, ByVal Width As Double, ByVal Height As Double) As AcadPViewport
            If Width <= 0 Or Height <= 0 Then Throw New ArgumentException("Invalid input")
            Dim v As AcadPViewport = Append(New AcadPViewport(Doc, Center, Width, Height))
            If ActiveVp Is Nothing OrElse ActiveVp.Erased Then ActiveVp = v
            Return v
        End Function
        ' The layout's own viewport (the sheet), made when the layout is first made current, as AutoCAD
        ' does; it is the active viewport while working on the layout itself.
        Friend Sheet As AcadSheetViewport
        Friend Sub Initialize()
            If Sheet IsNot Nothing Then Return
            Dim w, h As Double
            LayoutObj.GetPaperSize(w, h)
            If LayoutObj.PlotRotation = AcPlotRotation.ac90degrees Or LayoutObj.PlotRotation = AcPlotRotation.ac270degrees Then
                Dim t As Double = w : w = h : h = t
            End If
            If LayoutObj.PaperUnits = AcPlotPaperUnits.acInches Then w /= 25.4 : h /= 25.4
            Sheet = Append(New AcadSheetViewport(Doc, New Double() {w / 2, h / 2, 0}, w, h))
            ActiveVp = Sheet
        End Sub
    End Class

    ' A layout's own viewport: the sheet has no extents of its own, so it is neither picked nor counted
    ' in extents.
    Public Class AcadSheetViewport
        Inherits AcadPViewport
        Friend Sub New(ByVal d As AcadDocument, ByVal center As Object, ByVal w As Double, ByVal h As Double)
            MyBase.New(d, center, w, h)
        End Sub
        Friend Overrides Function Extent() As List(Of Double())
            Return New List(Of Double())
        End Function
    End Class

    Public Class AcadBlocks
        Inherits AcadTable(Of AcadBlock)
        Private anon As Integer
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        ' "*D", "*U" ... give a new anonymous name "*D<n>"; a named block that exists is returned as it is.
        Public Function Add(ByVal InsertionPoint As Object, ByVal Name As String) As AcadBlock
            If Name.StartsWith("*") And Name.Length = 2 Then
                Do
                    anon += 1
                Loop While Find(Name & anon) IsNot Nothing
                Name &= anon
            End If
            Dim b As AcadBlock = Find(Name)
            If b Is Nothing Then
                If Name = "" Then Throw New ArgumentException("Invalid name")
                b = New AcadBlock(Doc, Name)
                b.Origin = InsertionPoint
                List.Add(b)
            End If
            Return b
        End Function
        ' The block for InsertBlock: a block of the drawing or, for a path, a block file (BlockFile.vb).
        Friend Function Define(ByVal name As String) As AcadBlock
            If Not (name.Contains("\") Or name.Contains("/") Or name.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase)) Then Return Item(name)
            Dim bn As String = IO.Path.GetFileNameWithoutExtension(name.Replace("\", "/"))
            Dim b As AcadBlock = Find(bn)
            If b IsNot Nothing Then Return b
            Dim lines As String() = BlockFile.ReadLines(name)
            b = Add(New Double() {0, 0, 0}, bn)
            BlockFile.Fill(b, lines, name)
            Return b
        End Function
    End Class

    Public Class AcadLayer
        Inherits AcadObject
        Public Property color As AcColor = AcColor.acWhite
        Public Property LayerOn As Boolean = True
        Public Property Freeze As Boolean
        Public Property Lock As Boolean
        Public Property Linetype As String = "Continuous"
        Friend Sub New(ByVal d As AcadDocument, ByVal name As String)
            MyBase.New(d)
            mName = name
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbLayerTableRecord"
            End Get
        End Property
        Public Overrides Sub Delete()
            ' Only layer 0 and the active layer are refused here; AutoCAD also refuses to delete a
            ' layer that objects still use.
            If mName = "0" OrElse Doc.ActiveLayer Is Me Then Throw New InvalidOperationException("Object is referenced")
            Doc.Layers.List.Remove(Me)
            MyBase.Delete()
        End Sub
    End Class

    Public Class AcadLayers
        Inherits AcadTable(Of AcadLayer)
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        ' An existing layer of that name is returned.
        Public Function Add(ByVal Name As String) As AcadLayer
            If Name Is Nothing OrElse Name.Trim() = "" OrElse Name.IndexOfAny("<>/\"":;?*|,=`".ToCharArray()) >= 0 Then Throw New ArgumentException("Invalid layer name")
            Dim l As AcadLayer = Find(Name)
            If l Is Nothing Then l = New AcadLayer(Doc, Name) : List.Add(l)
            Return l
        End Function
    End Class

    Public Class AcadLineType
        Inherits AcadObject
        Friend Sub New(ByVal d As AcadDocument, ByVal name As String)
            MyBase.New(d)
            mName = name
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbLinetypeTableRecord"
            End Get
        End Property
    End Class

    Public Class AcadLineTypes
        Inherits AcadTable(Of AcadLineType)
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        ' No .lin file is read: the named linetype is added (a loaded one raises, as in AutoCAD).
        Public Sub Load(ByVal Name As String, ByVal FileName As String)
            ' Any name is accepted here, where AutoCAD raises for a linetype the given file does
            ' not define.
            If Find(Name) IsNot Nothing Then Throw New ArgumentException("Duplicate record name")
            List.Add(New AcadLineType(Doc, Name))
        End Sub
    End Class

    Public Class AcadLayout
        Inherits AcadObject
        Friend Blk As AcadBlock
        ' Paper sizes (width x height, mm) of the stand-in's plot device.
        Friend Shared ReadOnly Media As New Dictionary(Of String, Double()) From {
            {"A4", {210, 297}}, {"A3", {297, 420}}, {"A2", {420, 594}}, {"A1", {594, 841}}, {"A0", {841, 1189}}}
        Friend Sub New(ByVal d As AcadDocument, ByVal name As String, ByVal b As AcadBlock)
            MyBase.New(d)
            mName = name : Blk = b : b.LayoutObj = Me
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbLayout"
            End Get
        End Property
        Public ReadOnly Property Block As AcadBlock
            Get
                Return Blk
            End Get
        End Property
        Public ReadOnly Property ModelType As Boolean
            Get
                Return TypeOf Blk Is AcadModelSpace
            End Get
        End Property
        Public Property CanonicalMediaName As String = "A4"
        Public Property PlotRotation As AcPlotRotation = AcPlotRotation.ac0degrees
        Public Property PaperUnits As AcPlotPaperUnits = AcPlotPaperUnits.acMillimeters
        Public Property StandardScale As AcPlotScale = AcPlotScale.ac1_1
        Public Property PlotType As AcPlotType = AcPlotType.acLayout
        Public Property CenterPlot As Boolean
        Public Function GetCanonicalMediaNames() As Object
            ' A fixed list of five ISO sizes; in AutoCAD the names come from the plot device
            ' configured for the layout.
            Return Media.Keys.ToArray()
        End Function
        ''' <summary>
        ''' An empty body in this stub; in AutoCAD it refreshes the layout's plot device, media and
        ''' plot style information.
        ''' </summary>
        Public Sub RefreshPlotDeviceInfo()
        End Sub
        Public Sub GetPaperSize(ByRef Width As Double, ByRef Height As Double)
            Dim s As Double() = Media(CanonicalMediaName)
            Width = s(0) : Height = s(1)
        End Sub
        Public Overrides Sub Delete()
            If ModelType Then Throw New InvalidOperationException("Cannot delete the Model layout")
            If Doc.ActiveLayout Is Me Then Doc.ActiveLayout = Doc.Layouts.List.First(Function(l) Not l.ModelType And l IsNot Me)
            For Each e As AcadEntity In Blk.Items.ToArray() : e.Delete() : Next
            Doc.Layouts.List.Remove(Me)
            Doc.Blocks.List.Remove(Blk)
            MyBase.Delete()
        End Sub
    End Class

    Public Class AcadLayouts
        Inherits AcadTable(Of AcadLayout)
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        Public Function Add(ByVal Name As String) As AcadLayout
            If Find(Name) IsNot Nothing Then Throw New ArgumentException("Duplicate record name")
            Dim n As Integer = 0
            While Doc.Blocks.Find("*Paper_Space" & n) IsNot Nothing : n += 1 : End While
            Dim b As New AcadPaperSpace(Doc, "*Paper_Space" & n)
            Doc.Blocks.List.Add(b)
            Dim l As New AcadLayout(Doc, Name, b)
            List.Add(l)
            Return l
        End Function
    End Class

    Public Class AcadUCS
        Inherits AcadObject
        Friend O As Double() = {0, 0, 0}, X As Double() = {1, 0, 0}, Y As Double() = {0, 1, 0}
        Friend Sub New(ByVal d As AcadDocument, ByVal name As String)
            MyBase.New(d)
            mName = name
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbUCSTableRecord"
            End Get
        End Property
        Public Property Origin As Object
            Get
                Return Geo.Clone(O)
            End Get
            Set(ByVal value As Object)
                O = Geo.P(value)
            End Set
        End Property
        Public Property XVector As Object
            Get
                Return Geo.Clone(X)
            End Get
            Set(ByVal value As Object)
                X = Geo.Unit(Geo.P(value))
            End Set
        End Property
        Public Property YVector As Object
            Get
                Return Geo.Clone(Y)
            End Get
            Set(ByVal value As Object)
                Y = Geo.Unit(Geo.P(value))
            End Set
        End Property
        ' UCS to world: the X axis, then Y made square to it, then Z = X x Y.
        Friend Function Matrix() As Xform
            Dim z As Double() = Geo.Unit(Geo.Cross(X, Y))
            Return Xform.Axes(O, X, Geo.Cross(z, X), z)
        End Function
        Public Overrides Sub Delete()
            Doc.UserCoordinateSystems.List.Remove(Me)
            MyBase.Delete()
        End Sub
    End Class

    Public Class AcadUCSs
        Inherits AcadTable(Of AcadUCS)
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        ' Points in world coordinates; a UCS of that name is redefined.
        Public Function Add(ByVal Origin As Object, ByVal XAxisPoint As Object, ByVal YAxisPoint As Object, ByVal Name As String) As AcadUCS
            Dim o As Double() = Geo.P(Origin)
            Dim x As Double() = Geo.Unit(Geo.Subt(Geo.P(XAxisPoint), o)), y As Double() = Geo.Subt(Geo.P(YAxisPoint), o)
            y = Geo.Subt(y, Geo.Mul(x, Geo.Dot(x, y)))
            If Geo.Norm(y) < 0.000000001 Then Throw New ArgumentException("Invalid input")
            Dim u As AcadUCS = Find(Name)
            If u Is Nothing Then u = New AcadUCS(Doc, Name) : List.Add(u)
            u.O = o : u.X = x : u.Y = Geo.Unit(y)
            Return u
        End Function
    End Class

    Public Class AcadViewport
        Inherits AcadObject
        Public Property SnapRotationAngle As Double
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
            mName = "*ACTIVE"
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbViewportTableRecord"
            End Get
        End Property
    End Class

    ' Objects of a dictionary, kept in key order; keys are found regardless of case.
    Public Class AcadDictionary
        Inherits AcadObject
        Implements IEnumerable
        Friend Entries As New SortedList(Of String, AcadObject)(StringComparer.OrdinalIgnoreCase)
        Friend Parent As AcadDictionary
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbDictionary"
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return Entries.Count
            End Get
        End Property
        Friend Function Adopt(Of T As AcadObject)(ByVal key As String, ByVal o As T) As T
            If key Is Nothing OrElse key = "" Then Throw New ArgumentException("Invalid key")
            o.mName = key
            Entries(key) = o
            If TypeOf o Is AcadDictionary Then CType(CObj(o), AcadDictionary).Parent = Me
            If TypeOf o Is AcadXRecord Then CType(CObj(o), AcadXRecord).Parent = Me
            Return o
        End Function
        ' An existing xrecord of that key is returned.
        Public Function AddXRecord(ByVal Keyword As String) As AcadXRecord
            If Entries.ContainsKey(Keyword) AndAlso TypeOf Entries(Keyword) Is AcadXRecord Then Return CType(Entries(Keyword), AcadXRecord)
            Return Adopt(Keyword, New AcadXRecord(Doc))
        End Function
        Public Function GetObject(ByVal Name As String) As AcadObject
            If Not Entries.ContainsKey(Name) Then Throw New ArgumentException("Key not found: " & Name)
            Return Entries(Name)
        End Function
        Public Function Item(ByVal Index As Object) As AcadObject
            If TypeOf Index Is String Then Return GetObject(CStr(Index))
            Dim i As Integer = CInt(Index)
            If i < 0 Or i >= Entries.Count Then Throw New ArgumentException("Index out of range")
            Return Entries.Values(i)
        End Function
        Public Function Remove(ByVal Name As String) As AcadObject
            Dim o As AcadObject = GetObject(Name)
            Entries.Remove(Name)
            Return o
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entries.Values.ToArray().GetEnumerator()
        End Function
        Public Overrides Sub Delete()
            If Parent IsNot Nothing Then Parent.Entries.Remove(mName)
            MyBase.Delete()
        End Sub
    End Class

    ' The named object dictionary of the drawing.
    Public Class AcadDictionaries
        Inherits AcadDictionary
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        Public Function Add(ByVal Name As String) As AcadDictionary
            If Entries.ContainsKey(Name) Then Return CType(Entries(Name), AcadDictionary)
            Return CType(Adopt(Name, New AcadDictionary(Doc)), AcadDictionary)
        End Function
    End Class

    Public Class AcadXRecord
        Inherits AcadObject
        Friend Parent As AcadDictionary
        Private codes As Short()
        Private vals As Object()
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbXrecord"
            End Get
        End Property
        ' Values keep the type of their group code (1 String, 40 Double, 60 and 170 Short, 90 Integer...).
        Public Sub SetXRecordData(ByVal XRecordDataType As Object, ByVal XRecordDataValue As Object)
            Dim t As Array = CType(XRecordDataType, Array), d As Array = CType(XRecordDataValue, Array)
            If t.Length <> d.Length Then Throw New ArgumentException("Invalid input")
            Dim c(t.Length - 1) As Short, v(t.Length - 1) As Object
            For i As Integer = 0 To t.Length - 1
                c(i) = CShort(t.GetValue(i))
                Dim x As Object = d.GetValue(i)
                Select Case c(i)
                    Case 0 To 9, 100 To 109, 300 To 309, 410 To 419, 430 To 439, 470 To 479, 999 : v(i) = CStr(x)
                    Case 10 To 39, 110 To 139, 210 To 239 : v(i) = Geo.P(x)
                    Case 40 To 59, 140 To 149, 460 To 469 : v(i) = CDbl(x)
                    Case 60 To 79, 170 To 179, 270 To 289, 370 To 389, 400 To 409 : v(i) = CShort(x)
                    Case 90 To 99, 420 To 429, 440 To 449 : v(i) = CInt(x)
                    Case 160 To 169, 450 To 459 : v(i) = CLng(x)
                    Case 290 To 299 : v(i) = CBool(x)
                    Case Else : v(i) = x
                End Select
            Next
            codes = c : vals = v
        End Sub
        Public Sub GetXRecordData(ByRef XRecordDataType As Object, ByRef XRecordDataValue As Object)
            If codes Is Nothing OrElse codes.Length = 0 Then
                XRecordDataType = Nothing : XRecordDataValue = Nothing
            Else
                XRecordDataType = codes.Clone() : XRecordDataValue = vals.Clone()
            End If
        End Sub
        Public Overrides Sub Delete()
            If Parent IsNot Nothing Then Parent.Entries.Remove(mName)
            MyBase.Delete()
        End Sub
    End Class

End Namespace
