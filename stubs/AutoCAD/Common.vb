' Stand-in for AutoCAD's API (Autodesk.AutoCAD.Interop.Common), not AutoCAD: enums, objects and entities
' of a plain in-memory drawing, with the small geometry the calls need.
Imports System.Math
Imports Autodesk.AutoCAD.Interop

Namespace Autodesk.AutoCAD.Interop.Common

    Public Enum ACAD_COLOR
        acByBlock = 0 : acRed = 1 : acYellow = 2 : acGreen = 3 : acCyan = 4 : acBlue = 5 : acMagenta = 6 : acWhite = 7 : acByLayer = 256
    End Enum
    Public Enum AcColor
        acByBlock = 0 : acRed = 1 : acYellow = 2 : acGreen = 3 : acCyan = 4 : acBlue = 5 : acMagenta = 6 : acWhite = 7 : acByLayer = 256
    End Enum
    ''' <summary>
    ''' Only the three ByLayer, ByBlock and Default members are declared here, while AutoCAD's
    ''' ACAD_LWEIGHT also lists the fixed weights such as acLnWt000 and acLnWt025.
    ''' </summary>
    Public Enum ACAD_LWEIGHT
        acLnWtByLayer = -1 : acLnWtByBlock = -2 : acLnWtByLwDefault = -3
    End Enum
    ''' <summary>
    ''' The same three members as ACAD_LWEIGHT, without the fixed lineweights that AutoCAD's enum
    ''' has.
    ''' </summary>
    Public Enum AcLineWeight
        acLnWtByLayer = -1 : acLnWtByBlock = -2 : acLnWtByLwDefault = -3
    End Enum
    Public Enum AcActiveSpace
        acPaperSpace = 0 : acModelSpace = 1
    End Enum
    Public Enum AcAttributeMode
        acAttributeModeNormal = 0 : acAttributeModeInvisible = 1 : acAttributeModeConstant = 2 : acAttributeModeVerify = 4 : acAttributeModePreset = 8
    End Enum
    Public Enum AcCoordinateSystem
        acWorld = 0 : acUCS = 1 : acDisplayDCS = 2 : acPaperSpaceDCS = 3 : acOCS = 4
    End Enum
    Public Enum AcLeaderType
        acLineNoArrow = 0 : acSplineNoArrow = 1 : acLineWithArrow = 2 : acSplineWithArrow = 3
    End Enum
    Public Enum AcMenuItemType
        acMenuItem = 0 : acMenuSeparator = 1 : acMenuSubMenu = 2
    End Enum
    Public Enum AcToolbarItemType
        acToolbarButton = 0 : acToolbarSeparator = 1 : acToolbarControl = 2 : acToolbarFlyout = 3
    End Enum
    Public Enum AcPlotPaperUnits
        acInches = 0 : acMillimeters = 1 : acPixels = 2
    End Enum
    Public Enum AcPlotRotation
        ac0degrees = 0 : ac90degrees = 1 : ac180degrees = 2 : ac270degrees = 3
    End Enum
    ''' <summary>
    ''' Only fit-to-paper and 1:1 are declared here, while AutoCAD's AcPlotScale also names the
    ''' other standard plot scales.
    ''' </summary>
    Public Enum AcPlotScale
        acScaleToFit = 0 : ac1_1 = 16
    End Enum
    Public Enum AcPlotType
        acDisplay = 0 : acExtents = 1 : acLimits = 2 : acView = 3 : acWindow = 4 : acLayout = 5
    End Enum
    Public Enum AcRegenType
        acActiveViewport = 0 : acAllViewports = 1
    End Enum
    ''' <summary>
    ''' The window-polygon and crossing-polygon modes of AutoCAD's AcSelect are not declared in this
    ''' stub.
    ''' </summary>
    Public Enum AcSelect
        acSelectionSetWindow = 0 : acSelectionSetCrossing = 1 : acSelectionSetFence = 2 : acSelectionSetPrevious = 3
        acSelectionSetLast = 4 : acSelectionSetAll = 5
    End Enum
    Public Enum AcViewportScale
        acVpCustomScale = 0 : acVpScaleToFit = 1 : acVp1_1 = 2 : acVp1_2 = 3 : acVp1_4 = 4 : acVp1_8 = 6 : acVp1_10 = 7
        acVp1_16 = 8 : acVp1_20 = 9 : acVp1_30 = 10 : acVp1_40 = 11 : acVp1_50 = 12 : acVp1_100 = 13 : acVp2_1 = 14
        acVp4_1 = 15 : acVp8_1 = 16 : acVp10_1 = 17 : acVp100_1 = 18 : acVp1_128in_1ft = 19 : acVp1_64in_1ft = 20
        acVp1_32in_1ft = 21 : acVp1_16in_1ft = 22 : acVp3_32in_1ft = 23 : acVp1_8in_1ft = 24 : acVp3_16in_1ft = 25
        acVp1_4in_1ft = 26 : acVp3_8in_1ft = 27 : acVp1_2in_1ft = 28 : acVp3_4in_1ft = 29 : acVp1in_1ft = 30
        acVp3in_1ft = 31 : acVp6in_1ft = 32 : acVp1ft_1ft = 33
    End Enum

    ' Vector helpers and an affine transform (3x3 matrix M, then translation T).
    Friend Module Geo
        Function P(ByVal o As Object) As Double()
            Dim r(2) As Double
            If o Is Nothing Then Return r
            Dim a As Array = CType(o, Array)
            For i As Integer = 0 To Min(2, a.Length - 1) : r(i) = CDbl(a.GetValue(i)) : Next
            Return r
        End Function
        Function V(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double()
            Return New Double() {x, y, z}
        End Function
        Function Add(ByVal a As Double(), ByVal b As Double()) As Double()
            Return V(a(0) + b(0), a(1) + b(1), a(2) + b(2))
        End Function
        Function Subt(ByVal a As Double(), ByVal b As Double()) As Double()
            Return V(a(0) - b(0), a(1) - b(1), a(2) - b(2))
        End Function
        Function Mul(ByVal a As Double(), ByVal k As Double) As Double()
            Return V(a(0) * k, a(1) * k, a(2) * k)
        End Function
        Function Dot(ByVal a As Double(), ByVal b As Double()) As Double
            Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
        End Function
        Function Cross(ByVal a As Double(), ByVal b As Double()) As Double()
            Return V(a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0))
        End Function
        Function Norm(ByVal a As Double()) As Double
            Return Sqrt(Dot(a, a))
        End Function
        Function Unit(ByVal a As Double()) As Double()
            Dim l As Double = Norm(a)
            If l < 0.000000000001 Then Throw New ArgumentException("Zero vector")
            Return Mul(a, 1 / l)
        End Function
        ' AutoCAD's arbitrary axis rule: the OCS X axis of a normal.
        Function ArbX(ByVal n As Double()) As Double()
            n = Unit(n)
            If Abs(n(0)) < 1 / 64 And Abs(n(1)) < 1 / 64 Then Return Unit(Cross(V(0, 1, 0), n))
            Return Unit(Cross(V(0, 0, 1), n))
        End Function
        ' OCS of a normal as a transform from OCS to world (no origin).
        Function Ocs(ByVal n As Object) As Xform
            Dim z As Double() = Unit(P(n)), x As Double() = ArbX(z)
            Return Xform.Axes(V(0, 0, 0), x, Cross(z, x), z)
        End Function
        ' Angle in the OCS of normal n of world direction d.
        Function AngleIn(ByVal d As Double(), ByVal n As Double()) As Double
            Dim l As Double() = Ocs(n).Inverse.ApplyV(d)
            Return Angle(Atan2(l(1), l(0)))
        End Function
        ' An angle in 0..2 pi.
        Function Angle(ByVal a As Double) As Double
            a = a Mod (2 * PI)
            Return If(a < 0, a + 2 * PI, a)
        End Function
        Function Clone(ByVal a As Double()) As Double()
            Return CType(a.Clone(), Double())
        End Function
        Function Pts(ByVal o As Object) As List(Of Double())
            Dim a As Array = CType(o, Array), l As New List(Of Double())
            For i As Integer = 0 To a.Length - 3 Step 3
                l.Add(V(CDbl(a.GetValue(i)), CDbl(a.GetValue(i + 1)), CDbl(a.GetValue(i + 2))))
            Next
            Return l
        End Function
        Function Flat(ByVal l As List(Of Double())) As Double()
            Dim r(l.Count * 3 - 1) As Double
            For i As Integer = 0 To l.Count - 1 : r(i * 3) = l(i)(0) : r(i * 3 + 1) = l(i)(1) : r(i * 3 + 2) = l(i)(2) : Next
            Return r
        End Function
    End Module

    Friend Class Xform
        Public M(2, 2) As Double
        Public T(2) As Double
        Shared Function Identity() As Xform
            Dim x As New Xform
            x.M(0, 0) = 1 : x.M(1, 1) = 1 : x.M(2, 2) = 1
            Return x
        End Function
        Shared Function Move(ByVal d As Double()) As Xform
            Dim x As Xform = Identity()
            x.T = Geo.Clone(d)
            Return x
        End Function
        ' Columns are the axes: local (a, b, c) maps to o + a*ax + b*ay + c*az.
        Shared Function Axes(ByVal o As Double(), ByVal ax As Double(), ByVal ay As Double(), ByVal az As Double()) As Xform
            Dim x As New Xform
            For i As Integer = 0 To 2
                x.M(i, 0) = ax(i) : x.M(i, 1) = ay(i) : x.M(i, 2) = az(i)
            Next
            x.T = Geo.Clone(o)
            Return x
        End Function
        Shared Function RotZ(ByVal a As Double) As Xform
            Return Axes(Geo.V(0, 0, 0), Geo.V(Cos(a), Sin(a), 0), Geo.V(-Sin(a), Cos(a), 0), Geo.V(0, 0, 1))
        End Function
        Shared Function Scale(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double) As Xform
            Return Axes(Geo.V(0, 0, 0), Geo.V(sx, 0, 0), Geo.V(0, sy, 0), Geo.V(0, 0, sz))
        End Function
        Function ApplyV(ByVal p As Double()) As Double()
            Return Geo.V(M(0, 0) * p(0) + M(0, 1) * p(1) + M(0, 2) * p(2), M(1, 0) * p(0) + M(1, 1) * p(1) + M(1, 2) * p(2),
                         M(2, 0) * p(0) + M(2, 1) * p(1) + M(2, 2) * p(2))
        End Function
        Function Apply(ByVal p As Double()) As Double()
            Return Geo.Add(ApplyV(p), T)
        End Function
        ' Me after b (b applied first).
        Function Times(ByVal b As Xform) As Xform
            Dim x As New Xform
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    x.M(i, j) = M(i, 0) * b.M(0, j) + M(i, 1) * b.M(1, j) + M(i, 2) * b.M(2, j)
                Next
            Next
            x.T = Apply(b.T)
            Return x
        End Function
        Function Inverse() As Xform
            Dim d As Double = M(0, 0) * (M(1, 1) * M(2, 2) - M(1, 2) * M(2, 1)) - M(0, 1) * (M(1, 0) * M(2, 2) - M(1, 2) * M(2, 0)) +
                              M(0, 2) * (M(1, 0) * M(2, 1) - M(1, 1) * M(2, 0))
            Dim x As New Xform
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    Dim a As Integer = (j + 1) Mod 3, b As Integer = (j + 2) Mod 3, c As Integer = (i + 1) Mod 3, e As Integer = (i + 2) Mod 3
                    x.M(i, j) = (M(a, c) * M(b, e) - M(a, e) * M(b, c)) / d
                Next
            Next
            x.T = Geo.Mul(x.ApplyV(T), -1)
            Return x
        End Function
    End Class

    Public Class AcadObject
        Friend Doc As AcadDocument
        Friend mHandle As String
        Friend mName As String = ""
        Friend Erased As Boolean
        Friend XData As New List(Of Object())     ' one item an application: {app name, Short() codes, Object() values}

        Friend Sub New(ByVal d As AcadDocument)
            Doc = d
            If d IsNot Nothing Then mHandle = d.NewHandle(Me)
        End Sub

        Public ReadOnly Property Handle As String
            Get
                Return mHandle
            End Get
        End Property
        Public Overridable ReadOnly Property ObjectName As String
            Get
                Return "AcDbObject"
            End Get
        End Property
        ' Not on the real AcadObject: the callers read .name on dictionary items and on entities.
        Public Overridable Property Name As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property
        Public Overridable Sub Delete()
            Erased = True
            If Doc IsNot Nothing Then Doc.Objects.Remove(mHandle)
        End Sub

        Public Sub SetXData(ByVal XDataType As Object, ByVal XDataValue As Object)
            Dim t As Array = CType(XDataType, Array), d As Array = CType(XDataValue, Array)
            If t.Length = 0 OrElse CInt(t.GetValue(0)) <> 1001 OrElse t.Length <> d.Length Then Throw New ArgumentException("Invalid XData")
            Dim codes(t.Length - 1) As Short, vals(t.Length - 1) As Object
            For i As Integer = 0 To t.Length - 1
                codes(i) = CShort(t.GetValue(i))
                vals(i) = XValue(codes(i), d.GetValue(i))
            Next
            XData.RemoveAll(Function(x) String.Equals(CStr(x(0)), CStr(vals(0)), StringComparison.OrdinalIgnoreCase))
            If t.Length > 1 Then XData.Add(New Object() {CStr(vals(0)), codes, vals})
        End Sub

        ' AppName "" gives every application's data; none gives Nothing for both.
        Public Sub GetXData(ByVal AppName As String, ByRef XDataType As Object, ByRef XDataValue As Object)
            Dim codes As New List(Of Short), vals As New List(Of Object)
            For Each x As Object() In XData
                If AppName = "" OrElse LikeAny(CStr(x(0)), AppName) Then
                    codes.AddRange(CType(x(1), Short()))
                    For Each o As Object In CType(x(2), Object())
                        vals.Add(If(TypeOf o Is Double(), Geo.Clone(o), o))
                    Next
                End If
            Next
            If codes.Count = 0 Then
                XDataType = Nothing : XDataValue = Nothing
            Else
                XDataType = codes.ToArray() : XDataValue = vals.ToArray()
            End If
        End Sub

        ' XData values keep the type of their group code.
        Friend Shared Function XValue(ByVal code As Short, ByVal v As Object) As Object
            Select Case code
                Case 1000 To 1009 : Return CStr(v)
                Case 1010 To 1039 : Return Geo.P(v)
                Case 1040 To 1059 : Return CDbl(v)
                Case 1060 To 1070 : Return CShort(v)
                Case 1071 : Return CInt(v)
                Case Else : Return v
            End Select
        End Function

        ' AutoCAD's wildcard match (wcmatch): comma-separated patterns, ~ negates, ` escapes,
        ' # digit, @ letter, . non-alphanumeric, * any, ? one, [..] a class; case ignored.
        Friend Shared Function LikeAny(ByVal s As String, ByVal pattern As String) As Boolean
            Dim parts As New List(Of String), cur As New Text.StringBuilder, i As Integer = 0
            While i < pattern.Length
                Dim c As Char = pattern(i)
                If c = "`"c And i + 1 < pattern.Length Then
                    cur.Append(c).Append(pattern(i + 1)) : i += 2 : Continue While
                End If
                If c = ","c Then parts.Add(cur.ToString()) : cur.Clear() Else cur.Append(c)
                i += 1
            End While
            parts.Add(cur.ToString())
            For Each p As String In parts
                Dim neg As Boolean = p.StartsWith("~")
                If neg Then p = p.Substring(1)
                Dim rx As New Text.StringBuilder("^")
                i = 0
                While i < p.Length
                    Dim c As Char = p(i)
                    Select Case c
                        Case "`"c : i += 1 : If i < p.Length Then rx.Append(Text.RegularExpressions.Regex.Escape(p(i).ToString()))
                        Case "*"c : rx.Append(".*")
                        Case "?"c : rx.Append(".")
                        Case "#"c : rx.Append("[0-9]")
                        Case "@"c : rx.Append("[A-Za-z]")
                        Case "."c : rx.Append("[^A-Za-z0-9]")
                        Case "["c
                            Dim e As Integer = p.IndexOf("]"c, i + 1)
                            If e < 0 Then rx.Append("\[") Else rx.Append("[" & p.Substring(i + 1, e - i - 1).Replace("~", "^") & "]") : i = e
                        Case Else : rx.Append(Text.RegularExpressions.Regex.Escape(c.ToString()))
                    End Select
                    i += 1
                End While
                If Text.RegularExpressions.Regex.IsMatch(s, rx.ToString() & "$", Text.RegularExpressions.RegexOptions.IgnoreCase) Xor neg Then Return True
            Next
            Return False
        End Function
    End Class

    Public Class AcadEntity
        Inherits AcadObject
        Friend Owner As AcadBlock
        Friend mLayer As String = "0"
        Public Property color As ACAD_COLOR = ACAD_COLOR.acByLayer
        Public Property Linetype As String = "BYLAYER"
        Public Property LinetypeScale As Double = 1
        Public Property Lineweight As ACAD_LWEIGHT = ACAD_LWEIGHT.acLnWtByLayer
        Public Property Visible As Boolean = True
        Friend Highlighted As Boolean

        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
            If d IsNot Nothing Then mLayer = d.ActiveLayer.Name
        End Sub

        Public Property Layer As String
            Get
                Return mLayer
            End Get
            Set(ByVal value As String)
                Doc.Layers.Item(value)          ' raises for a missing layer
                mLayer = value
            End Set
        End Property

        ' DXF type name, for selection filters (group code 0).
        Friend Overridable ReadOnly Property DxfName As String
            Get
                Return "ENTITY"
            End Get
        End Property
        ' Points that span the entity, in world coordinates (bounding box, picks).
        Friend Overridable Function Extent() As List(Of Double())
            Return New List(Of Double())
        End Function
        ' Moves, turns or scales the entity's own geometry.
        Friend Overridable Sub TransformBy(ByVal x As Xform)
        End Sub
        ' Copies the object's own data (arrays deep), without a handle or owner.
        Friend Overridable Function CloneTo(ByVal d As AcadDocument) As AcadEntity
            Dim e As AcadEntity = CType(MemberwiseClone(), AcadEntity)
            e.Doc = d : e.Owner = Nothing : e.Erased = False : e.Highlighted = False
            e.XData = New List(Of Object())
            For Each x As Object() In XData : e.XData.Add(New Object() {x(0), x(1).Clone(), x(2).Clone()}) : Next
            e.mHandle = d.NewHandle(e)
            Return e
        End Function

        Public Overrides Sub Delete()
            If Owner IsNot Nothing Then Owner.Items.Remove(Me)
            MyBase.Delete()
        End Sub

        Public Function Copy() As Object
            If Erased Then Throw New InvalidOperationException("Object was erased")
            Dim e As AcadEntity = CloneTo(Doc)
            Owner.Append(e)
            Return e
        End Function

        Public Sub Move(ByVal FromPoint As Object, ByVal ToPoint As Object)
            TransformBy(Xform.Move(Geo.Subt(Geo.P(ToPoint), Geo.P(FromPoint))))
        End Sub

        ''' <summary>
        ''' Only records the flag here, and nothing is drawn, while AutoCAD shows the entity
        ''' highlighted on screen.
        ''' </summary>
        Public Sub Highlight(ByVal HighlightFlag As Boolean)
            Highlighted = HighlightFlag
        End Sub

        ''' <summary>
        ''' The body is empty in this stub, while AutoCAD's Update redraws the entity on screen.
        ''' </summary>
        Public Sub Update()
        End Sub

        Public Sub GetBoundingBox(ByRef MinPoint As Object, ByRef MaxPoint As Object)
            Dim l As List(Of Double()) = Extent()
            If l.Count = 0 Then Throw New InvalidOperationException("Null extents")
            Dim a As Double() = Geo.Clone(l(0)), b As Double() = Geo.Clone(l(0))
            For Each p As Double() In l
                For i As Integer = 0 To 2
                    a(i) = Min(a(i), p(i)) : b(i) = Max(b(i), p(i))
                Next
            Next
            MinPoint = a : MaxPoint = b
        End Sub

        ' Copies in rows (Y), columns (X) and levels (Z) of the UCS; the original stays first.
        Public Function ArrayRectangular(ByVal NumberOfRows As Integer, ByVal NumberOfColumns As Integer, ByVal NumberOfLevels As Integer,
                                         ByVal DistBetweenRows As Double, ByVal DistBetweenCols As Double, ByVal DistBetweenLevels As Double) As Object
            Dim r As New List(Of Object)
            For k As Integer = 0 To NumberOfLevels - 1
                For i As Integer = 0 To NumberOfRows - 1
                    For j As Integer = 0 To NumberOfColumns - 1
                        If i = 0 And j = 0 And k = 0 Then Continue For
                        Dim e As AcadEntity = CType(Copy(), AcadEntity)
                        e.TransformBy(Xform.Move(Doc.UcsToWorld(Geo.V(j * DistBetweenCols, i * DistBetweenRows, k * DistBetweenLevels), True)))
                        r.Add(e)
                    Next
                Next
            Next
            Return r.ToArray()
        End Function

        ' Block reference members that the callers reach through AcadEntity variables.
        Public Overridable Property InsertionPoint As Object
            Get
                Throw New MissingMemberException(ObjectName, "InsertionPoint")
            End Get
            Set(ByVal value As Object)
                Throw New MissingMemberException(ObjectName, "InsertionPoint")
            End Set
        End Property
        Public Overridable Function GetAttributes() As Object
            Throw New MissingMemberException(ObjectName, "GetAttributes")
        End Function
        Public Overridable Function GetConstantAttributes() As Object
            Throw New MissingMemberException(ObjectName, "GetConstantAttributes")
        End Function

        ' One line of the host's printout: the geometry.
        Friend Overridable Function Describe() As String
            Return ""
        End Function
        Friend Shared Function Fmt(ByVal p As Object) As String
            Dim a As Double() = Geo.P(p)
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.###},{1:0.###},{2:0.###})", a(0), a(1), a(2))
        End Function
    End Class

    ' Entities whose geometry is a list of world points.
    Public Class AcadPointsEntity
        Inherits AcadEntity
        Friend Pts As New List(Of Double())
        Friend Sub New(ByVal d As AcadDocument, ByVal p As Object)
            MyBase.New(d)
            If p IsNot Nothing Then Pts = Geo.Pts(p)
        End Sub
        Friend Overrides Function Extent() As List(Of Double())
            Return Pts
        End Function
        Friend Overrides Sub TransformBy(ByVal x As Xform)
            Pts = Pts.Select(Function(p) x.Apply(p)).ToList()
        End Sub
        Friend Overrides Function CloneTo(ByVal d As AcadDocument) As AcadEntity
            Dim e As AcadPointsEntity = CType(MyBase.CloneTo(d), AcadPointsEntity)
            e.Pts = Pts.Select(Function(p) Geo.Clone(p)).ToList()
            Return e
        End Function
        Default Public Property Coordinate(ByVal Index As Integer) As Object
            Get
                Return Geo.Clone(Pts(Index))
            End Get
            Set(ByVal value As Object)
                Pts(Index) = Geo.P(value)
            End Set
        End Property
        Public Property Coordinates As Object
            Get
                Return Geo.Flat(Pts)
            End Get
            Set(ByVal value As Object)
                Pts = Geo.Pts(value)
            End Set
        End Property
        Friend Overrides Function Describe() As String
            Return String.Join(" ", Pts.Take(4).Select(Function(p) Fmt(p))) & If(Pts.Count > 4, " ... " & Pts.Count & " points", "")
        End Function
    End Class

    Public Class AcadLine
        Inherits AcadPointsEntity
        Friend Sub New(ByVal d As AcadDocument, ByVal a As Object, ByVal b As Object)
            MyBase.New(d, Nothing)
            Pts.Add(Geo.P(a)) : Pts.Add(Geo.P(b))
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbLine"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "LINE"
            End Get
        End Property
        Public Property StartPoint As Object
            Get
                Return Geo.Clone(Pts(0))
            End Get
            Set(ByVal value As Object)
                Pts(0) = Geo.P(value)
            End Set
        End Property
        Public Property EndPoint As Object
            Get
                Return Geo.Clone(Pts(1))
            End Get
            Set(ByVal value As Object)
                Pts(1) = Geo.P(value)
            End Set
        End Property
    End Class

    Public Class AcadPoint
        Inherits AcadPointsEntity
        Friend Sub New(ByVal d As AcadDocument, ByVal p As Object)
            MyBase.New(d, p)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbPoint"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "POINT"
            End Get
        End Property
    End Class

    Public Class AcadPolygonMesh
        Inherits AcadPointsEntity
        Friend M, N As Integer
        Friend Sub New(ByVal d As AcadDocument, ByVal m As Integer, ByVal n As Integer, ByVal p As Object)
            MyBase.New(d, p)
            If Pts.Count <> m * n Then Throw New ArgumentException("Invalid input")
            Me.M = m : Me.N = n
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbPolygonMesh"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "POLYLINE"
            End Get
        End Property
        Public ReadOnly Property MVertexCount As Integer
            Get
                Return M
            End Get
        End Property
        Public ReadOnly Property NVertexCount As Integer
            Get
                Return N
            End Get
        End Property
        Public Property MClose As Boolean
        Public Property NClose As Boolean
        Public Property MDensity As Integer = 6
        Public Property NDensity As Integer = 6
    End Class

    Public Class Acad3DFace
        Inherits AcadPointsEntity
        Friend Sub New(ByVal d As AcadDocument, ByVal p As Object)
            MyBase.New(d, p)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbFace"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "3DFACE"
            End Get
        End Property
        Public Property VisibilityEdge1 As Boolean = True
        Public Property VisibilityEdge2 As Boolean = True
        Public Property VisibilityEdge3 As Boolean = True
        Public Property VisibilityEdge4 As Boolean = True
    End Class

    Public Class Acad3DPolyline
        Inherits AcadPointsEntity
        Friend Sub New(ByVal d As AcadDocument, ByVal p As Object)
            MyBase.New(d, p)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDb3dPolyline"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "POLYLINE"
            End Get
        End Property
        Public Property Closed As Boolean
    End Class

    ' A closed or open light polyline (block files' PLINE), kept with its 3D points.
    Public Class AcadLWPolyline
        Inherits AcadPointsEntity
        ''' <summary>
        ''' The points are taken and kept as x, y, z triples, like the other point entities, while
        ''' AutoCAD's light polyline Coordinates holds x, y pairs.
        ''' </summary>
        Friend Sub New(ByVal d As AcadDocument, ByVal p As Object)
            MyBase.New(d, p)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbPolyline"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "LWPOLYLINE"
            End Get
        End Property
        ''' <summary>
        ''' The default is True in this stub, while a light polyline that AutoCAD adds stays open
        ''' until Closed is set.
        ''' </summary>
        Public Property Closed As Boolean = True
    End Class

    Public Class AcadLeader
        Inherits AcadPointsEntity
        Private mAnnotation As AcadEntity
        Friend Sub New(ByVal d As AcadDocument, ByVal p As Object, ByVal ann As AcadEntity, ByVal t As AcLeaderType)
            MyBase.New(d, p)
            mAnnotation = ann : Type = t
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbLeader"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "LEADER"
            End Get
        End Property
        Public Property Type As AcLeaderType
        Public Property Annotation As AcadEntity
            Get
                If mAnnotation IsNot Nothing AndAlso mAnnotation.Erased Then Return Nothing
                Return mAnnotation
            End Get
            Set(ByVal value As AcadEntity)
                mAnnotation = value
            End Set
        End Property
    End Class

    Public Class AcadCircle
        Inherits AcadEntity
        Friend C As Double()
        Friend N As Double() = {0, 0, 1}
        Public Property Radius As Double
        Public Property Thickness As Double
        Friend Sub New(ByVal d As AcadDocument, ByVal center As Object, ByVal r As Double)
            MyBase.New(d)
            C = Geo.P(center) : Radius = r
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbCircle"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "CIRCLE"
            End Get
        End Property
        Public Property Center As Object
            Get
                Return Geo.Clone(C)
            End Get
            Set(ByVal value As Object)
                C = Geo.P(value)
            End Set
        End Property
        Public Property Normal As Object
            Get
                Return Geo.Clone(N)
            End Get
            Set(ByVal value As Object)
                N = Geo.Unit(Geo.P(value))
            End Set
        End Property
        Friend Overrides Function Extent() As List(Of Double())
            Dim l As New List(Of Double()), o As Xform = Geo.Ocs(N)
            For Each h As Double In New Double() {0, Thickness}
                For k As Integer = 0 To 7
                    l.Add(Geo.Add(C, o.ApplyV(Geo.V(Radius * Cos(k * PI / 4), Radius * Sin(k * PI / 4), h))))
                Next
            Next
            Return l
        End Function
        Friend Overrides Sub TransformBy(ByVal x As Xform)
            Dim r As Double() = x.ApplyV(Geo.Mul(Geo.ArbX(N), Radius))
            C = x.Apply(C) : N = Geo.Unit(x.ApplyV(N)) : Radius = Geo.Norm(r)
        End Sub
        Friend Overrides Function CloneTo(ByVal d As AcadDocument) As AcadEntity
            Dim e As AcadCircle = CType(MyBase.CloneTo(d), AcadCircle)
            e.C = Geo.Clone(C) : e.N = Geo.Clone(N)
            Return e
        End Function
        Friend Overrides Function Describe() As String
            Return "center " & Fmt(C) & " r " & Radius.ToString("0.###", Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    ' Text-like entities placed by an insertion point, a normal and a rotation.
    Public Class AcadPlaced
        Inherits AcadEntity
        Friend Ins As Double() = {0, 0, 0}
        Friend N As Double() = {0, 0, 1}
        Friend Rot As Double
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        Public Overridable Property Rotation As Double
            Get
                Return Rot
            End Get
            Set(ByVal value As Double)
                Rot = Geo.Angle(value)
            End Set
        End Property
        Public Overrides Property InsertionPoint As Object
            Get
                Return Geo.Clone(Ins)
            End Get
            Set(ByVal value As Object)
                Ins = Geo.P(value)
            End Set
        End Property
        Public Property Normal As Object
            Get
                Return Geo.Clone(N)
            End Get
            Set(ByVal value As Object)
                N = Geo.Unit(Geo.P(value))
            End Set
        End Property
        ' Scale factor along the entity's own X axis, for the subclasses.
        Friend Function TransformPlace(ByVal x As Xform) As Double()
            Dim o As Xform = Geo.Ocs(N)
            Dim dx As Double() = x.ApplyV(o.ApplyV(Geo.V(Cos(Rot), Sin(Rot), 0)))
            Dim dy As Double() = x.ApplyV(o.ApplyV(Geo.V(-Sin(Rot), Cos(Rot), 0)))
            Dim dz As Double() = x.ApplyV(N)
            Ins = x.Apply(Ins)
            N = Geo.Unit(Geo.Cross(dx, dy))
            Rot = Geo.AngleIn(dx, N)
            Return Geo.V(Geo.Norm(dx), Geo.Norm(dy), Geo.Norm(dz) * If(Geo.Dot(dz, N) < 0, -1, 1))
        End Function
        Friend Overrides Sub TransformBy(ByVal x As Xform)
            TransformPlace(x)
        End Sub
        Friend Overrides Function CloneTo(ByVal d As AcadDocument) As AcadEntity
            Dim e As AcadPlaced = CType(MyBase.CloneTo(d), AcadPlaced)
            e.Ins = Geo.Clone(Ins) : e.N = Geo.Clone(N)
            Return e
        End Function
    End Class

    Public Class AcadText
        Inherits AcadPlaced
        Public Property TextString As String = ""
        Public Property Height As Double = 1
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbText"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "TEXT"
            End Get
        End Property
        Friend Overrides Sub TransformBy(ByVal x As Xform)
            Height *= Abs(TransformPlace(x)(1))
        End Sub
        ' Box of the text: 0.8 height a character wide, one height tall.
        Friend Overrides Function Extent() As List(Of Double())
            ' The width is estimated from the character count, for example 5 characters at height
            ' 2 give 8 units, while AutoCAD measures the font's glyphs.
            Dim o As Xform = Geo.Ocs(N).Times(Xform.RotZ(Rot))
            Dim w As Double = Height * 0.8 * Math.Max(1, TextString.Length)
            Return New List(Of Double()) From {Ins, Geo.Add(Ins, o.ApplyV(Geo.V(w, 0, 0))), Geo.Add(Ins, o.ApplyV(Geo.V(w, Height, 0))), Geo.Add(Ins, o.ApplyV(Geo.V(0, Height, 0)))}
        End Function
        Friend Overrides Function Describe() As String
            Return """" & TextString & """ at " & Fmt(Ins)
        End Function
    End Class

    ' An attribute definition (ATTDEF).
    Public Class AcadAttribute
        Inherits AcadText
        Public Property TagString As String = ""
        Public Property PromptString As String = ""
        Public Property Mode As AcAttributeMode
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbAttributeDefinition"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ATTDEF"
            End Get
        End Property
        Public Property Constant As Boolean
            Get
                Return (Mode And AcAttributeMode.acAttributeModeConstant) <> 0
            End Get
            Set(ByVal value As Boolean)
                Mode = If(value, Mode Or AcAttributeMode.acAttributeModeConstant, Mode And Not AcAttributeMode.acAttributeModeConstant)
            End Set
        End Property
        Public Property Invisible As Boolean
            Get
                Return (Mode And AcAttributeMode.acAttributeModeInvisible) <> 0
            End Get
            Set(ByVal value As Boolean)
                Mode = If(value, Mode Or AcAttributeMode.acAttributeModeInvisible, Mode And Not AcAttributeMode.acAttributeModeInvisible)
            End Set
        End Property
        Friend Overrides Function Describe() As String
            Return TagString & "=""" & TextString & """" & If(Constant, " constant", "")
        End Function
    End Class

    ' An attribute of a block reference (ATTRIB), owned by the reference.
    Public Class AcadAttributeReference
        Inherits AcadText
        Public Property TagString As String = ""
        Public Property Invisible As Boolean
        Friend Sub New(ByVal d As AcadDocument)
            MyBase.New(d)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbAttribute"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ATTRIB"
            End Get
        End Property
        Public ReadOnly Property Constant As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    Public Class AcadBlockReference
        Inherits AcadPlaced
        Friend SX As Double = 1, SY As Double = 1, SZ As Double = 1
        Friend Atts As New List(Of AcadAttributeReference)
        Friend Sub New(ByVal d As AcadDocument, ByVal blockName As String)
            MyBase.New(d)
            mName = blockName
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbBlockReference"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "INSERT"
            End Get
        End Property
        ''' <summary>
        ''' These three factors are read-only in this stub, while AutoCAD lets a caller set the
        ''' effective scale factors too.
        ''' </summary>
        Public ReadOnly Property XEffectiveScaleFactor As Double
            Get
                Return SX
            End Get
        End Property
        Public ReadOnly Property YEffectiveScaleFactor As Double
            Get
                Return SY
            End Get
        End Property
        Public ReadOnly Property ZEffectiveScaleFactor As Double
            Get
                Return SZ
            End Get
        End Property
        Friend ReadOnly Property Block As AcadBlock
            Get
                Return Doc.Blocks.Item(mName)
            End Get
        End Property
        ' Block coordinates to world.
        ' A new place (insertion point, rotation) takes the attributes along.
        Public Overrides Property InsertionPoint As Object
            Get
                Return Geo.Clone(Ins)
            End Get
            Set(ByVal value As Object)
                Dim o As Xform = Matrix()
                Ins = Geo.P(value)
                Follow(o)
            End Set
        End Property
        Public Overrides Property Rotation As Double
            Get
                Return Rot
            End Get
            Set(ByVal value As Double)
                Dim o As Xform = Matrix()
                Rot = Geo.Angle(value)
                Follow(o)
            End Set
        End Property
        Private Sub Follow(ByVal old As Xform)
            Dim x As Xform = Matrix().Times(old.Inverse())
            For Each a As AcadAttributeReference In Atts : a.TransformBy(x) : Next
        End Sub
        Friend Function Matrix() As Xform
            Return Xform.Move(Ins).Times(Geo.Ocs(N)).Times(Xform.RotZ(Rot)).Times(Xform.Scale(SX, SY, SZ)).Times(Xform.Move(Geo.Mul(Block.Org, -1)))
        End Function
        Public Overrides Function GetAttributes() As Object
            Return Atts.Where(Function(a) Not a.Erased).Cast(Of Object)().ToArray()
        End Function
        ' The constant attribute definitions of the block.
        Public Overrides Function GetConstantAttributes() As Object
            Return Block.Items.OfType(Of AcadAttribute)().Where(Function(a) a.Constant).Cast(Of Object)().ToArray()
        End Function
        ' Copies of the block's entities placed as this reference places them, added to the same space;
        ' the reference stays.
        Public Overridable Function Explode() As Object
            Dim r As New List(Of Object), m As Xform = Matrix()
            For Each e As AcadEntity In Block.Items.ToArray()
                Dim c As AcadEntity = e.CloneTo(Doc)
                c.TransformBy(m)
                Owner.Append(c)
                r.Add(c)
            Next
            Return r.ToArray()
        End Function
        Friend Overrides Sub TransformBy(ByVal x As Xform)
            Dim s As Double() = TransformPlace(x)
            SX *= s(0) : SY *= s(1) : SZ *= s(2)
            For Each a As AcadAttributeReference In Atts : a.TransformBy(x) : Next
        End Sub
        Friend Overrides Function CloneTo(ByVal d As AcadDocument) As AcadEntity
            Dim e As AcadBlockReference = CType(MyBase.CloneTo(d), AcadBlockReference)
            e.Atts = Atts.Where(Function(a) Not a.Erased).Select(Function(a) CType(a.CloneTo(d), AcadAttributeReference)).ToList()
            Return e
        End Function
        Public Overrides Sub Delete()
            For Each a As AcadAttributeReference In Atts : a.Delete() : Next
            MyBase.Delete()
        End Sub
        Friend Overrides Function Extent() As List(Of Double())
            Dim l As New List(Of Double()), m As Xform = Matrix()
            For Each e As AcadEntity In Block.Items
                If TypeOf e Is AcadAttribute AndAlso Not CType(e, AcadAttribute).Constant Then Continue For
                l.AddRange(e.Extent().Select(Function(p) m.Apply(p)))
            Next
            For Each a As AcadAttributeReference In Atts
                If Not a.Erased And Not a.Invisible Then l.AddRange(a.Extent())
            Next
            Return l
        End Function
        Friend Overrides Function Describe() As String
            Dim s As String = "at " & Fmt(Ins)
            For Each a As AcadAttributeReference In Atts
                If Not a.Erased Then s &= " " & a.TagString & "=""" & a.TextString & """"
            Next
            Return s
        End Function
    End Class

    Public Class AcadMInsertBlock
        Inherits AcadBlockReference
        Public Property Rows As Integer = 1
        Public Property Columns As Integer = 1
        Public Property RowSpacing As Double
        Public Property ColumnSpacing As Double
        Friend Sub New(ByVal d As AcadDocument, ByVal blockName As String)
            MyBase.New(d, blockName)
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbMInsertBlock"
            End Get
        End Property
        ' Every row and column is a placed copy of the block.
        Friend Overrides Function Extent() As List(Of Double())
            Dim l As New List(Of Double()), b As List(Of Double()) = MyBase.Extent(), o As Xform = Geo.Ocs(N).Times(Xform.RotZ(Rot))
            For i As Integer = 0 To Rows - 1
                For j As Integer = 0 To Columns - 1
                    Dim d As Double() = o.ApplyV(Geo.V(j * ColumnSpacing, i * RowSpacing, 0))
                    l.AddRange(b.Select(Function(p) Geo.Add(p, d)))
                Next
            Next
            Return l
        End Function
        Public Overrides Function Explode() As Object
            Throw New InvalidOperationException("Cannot explode a minsert")
        End Function
        Friend Overrides Function Describe() As String
            Return MyBase.Describe() & " " & Rows & "x" & Columns
        End Function
    End Class

    Public Class AcadPViewport
        Inherits AcadEntity
        Friend C As Double()
        Public Property Width As Double
        Public Property Height As Double
        Friend mStd As AcViewportScale = AcViewportScale.acVpScaleToFit
        Friend mCustom As Double = 1
        Friend DisplayOn As Boolean
        Friend Sub New(ByVal d As AcadDocument, ByVal center As Object, ByVal w As Double, ByVal h As Double)
            MyBase.New(d)
            C = Geo.P(center) : Width = w : Height = h
        End Sub
        Public Overrides ReadOnly Property ObjectName As String
            Get
                Return "AcDbViewport"
            End Get
        End Property
        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "VIEWPORT"
            End Get
        End Property
        Public Property Center As Object
            Get
                Return Geo.Clone(C)
            End Get
            Set(ByVal value As Object)
                C = Geo.P(value)
            End Set
        End Property
        Public Sub Display(ByVal bStatus As Boolean)
            DisplayOn = bStatus
        End Sub
        ' Paper units per model unit of the standard scales.
        Private Shared ReadOnly Scales As New Dictionary(Of AcViewportScale, Double) From {
            {AcViewportScale.acVp1_1, 1}, {AcViewportScale.acVp1_2, 1 / 2}, {AcViewportScale.acVp1_4, 1 / 4}, {AcViewportScale.acVp1_8, 1 / 8},
            {AcViewportScale.acVp1_10, 1 / 10}, {AcViewportScale.acVp1_16, 1 / 16}, {AcViewportScale.acVp1_20, 1 / 20},
            {AcViewportScale.acVp1_30, 1 / 30}, {AcViewportScale.acVp1_40, 1 / 40}, {AcViewportScale.acVp1_50, 1 / 50},
            {AcViewportScale.acVp1_100, 1 / 100}, {AcViewportScale.acVp2_1, 2}, {AcViewportScale.acVp4_1, 4}, {AcViewportScale.acVp8_1, 8},
            {AcViewportScale.acVp10_1, 10}, {AcViewportScale.acVp100_1, 100}, {AcViewportScale.acVp1_128in_1ft, 1 / 1536},
            {AcViewportScale.acVp1_64in_1ft, 1 / 768}, {AcViewportScale.acVp1_32in_1ft, 1 / 384}, {AcViewportScale.acVp1_16in_1ft, 1 / 192},
            {AcViewportScale.acVp3_32in_1ft, 1 / 128}, {AcViewportScale.acVp1_8in_1ft, 1 / 96}, {AcViewportScale.acVp3_16in_1ft, 1 / 64},
            {AcViewportScale.acVp1_4in_1ft, 1 / 48}, {AcViewportScale.acVp3_8in_1ft, 1 / 32}, {AcViewportScale.acVp1_2in_1ft, 1 / 24},
            {AcViewportScale.acVp3_4in_1ft, 1 / 16}, {AcViewportScale.acVp1in_1ft, 1 / 12}, {AcViewportScale.acVp3in_1ft, 1 / 4},
            {AcViewportScale.acVp6in_1ft, 1 / 2}, {AcViewportScale.acVp1ft_1ft, 1}}
        Public Property StandardScale As AcViewportScale
            Get
                Return mStd
            End Get
            Set(ByVal value As AcViewportScale)
                mStd = value
                If Scales.ContainsKey(value) Then mCustom = Scales(value)
            End Set
        End Property
        Public Property CustomScale As Double
            Get
                Return mCustom
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then Throw New ArgumentException("Invalid input")
                mCustom = value : mStd = AcViewportScale.acVpCustomScale
            End Set
        End Property
        Friend Overrides Function Extent() As List(Of Double())
            Return New List(Of Double()) From {Geo.V(C(0) - Width / 2, C(1) - Height / 2, C(2)), Geo.V(C(0) + Width / 2, C(1) + Height / 2, C(2))}
        End Function
        Friend Overrides Sub TransformBy(ByVal x As Xform)
            C = x.Apply(C)
        End Sub
        Friend Overrides Function CloneTo(ByVal d As AcadDocument) As AcadEntity
            Dim e As AcadPViewport = CType(MyBase.CloneTo(d), AcadPViewport)
            e.C = Geo.Clone(C)
            Return e
        End Function
        Friend Overrides Function Describe() As String
            Return "center " & Fmt(C) & String.Format(Globalization.CultureInfo.InvariantCulture, " {0:0.###}x{1:0.###} scale {2:0.#####}", Width, Height, mCustom)
        End Function
    End Class

End Namespace
