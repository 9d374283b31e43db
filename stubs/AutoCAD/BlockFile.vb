' Stand-in for AutoCAD's API, not AutoCAD: reads the "drawing files" that InsertBlock inserts, which are
' plain text files of the stand-in's own format (see BLOCKFILE.md), not DWG.
'
' Block file format: one line an entity or attribute definition, in block coordinates, numbers with '.':
'   BASE x y z                          the block's base point (default 0 0 0)
'   LAYER name                          the following lines' entities go on that layer (default 0)
'   LINE x1 y1 z1 x2 y2 z2
'   POINT x y z
'   CIRCLE x y z radius [thickness]
'   MESH m n x y z x y z ...            a polygon mesh of m x n vertices, row by row
'   FACE x y z x y z x y z x y z [hidden edges, e.g. 24]
'   POLY3D x y z x y z ...              an open 3D polyline
'   PLINE x y z x y z ...               a closed polyline
'   TEXT x y z height text...
'   ATTDEF tag x y z height [invisible] [constant] [default text...]
'   INSERT name x y z [rotation degrees]   the block file name.dwg of the same folder (or of ..\Common)
' Empty lines and lines starting with # are skipped; an empty file is an empty block.
Imports System.Globalization
Imports Autodesk.AutoCAD.Interop

Namespace Autodesk.AutoCAD.Interop.Common

    Friend Module BlockFile

        ' The file as given, or with '/' for '\', or found regardless of case; a missing file raises.
        Function Resolve(ByVal path As String) As String
            If IO.File.Exists(path) Then Return path
            path = path.Replace("\", "/")
            If IO.File.Exists(path) Then Return path
            Dim dir As String = IO.Path.GetDirectoryName(path)
            If IO.Directory.Exists(dir) Then
                Dim f As String = IO.Directory.GetFiles(dir).FirstOrDefault(Function(x) String.Equals(IO.Path.GetFileName(x), IO.Path.GetFileName(path), StringComparison.OrdinalIgnoreCase))
                If f IsNot Nothing Then Return f
            End If
            Throw New IO.FileNotFoundException("Filer error: file not found", path)
        End Function

        Function ReadLines(ByVal path As String) As String()
            Return IO.File.ReadAllLines(Resolve(path))
        End Function

        Sub Fill(ByVal b As AcadBlock, ByVal lines As String(), ByVal path As String)
            Dim d As AcadDocument = b.Doc, layer As String = "0"
            For Each raw As String In lines
                Dim t As String() = raw.Trim().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If t.Length = 0 OrElse t(0).StartsWith("#") Then Continue For
                Dim n As New List(Of Double)
                For i As Integer = 1 To t.Length - 1
                    Dim v As Double
                    If Not Double.TryParse(t(i), NumberStyles.Float, CultureInfo.InvariantCulture, v) Then Exit For
                    n.Add(v)
                Next
                Dim e As AcadEntity = Nothing
                Select Case t(0).ToUpperInvariant()
                    Case "BASE" : b.Org = n.Take(3).ToArray()
                    Case "LAYER" : layer = t(1) : d.Layers.Add(layer)
                    Case "LINE" : e = New AcadLine(d, n.Take(3).ToArray(), n.Skip(3).Take(3).ToArray())
                    Case "POINT" : e = New AcadPoint(d, n.Take(3).ToArray())
                    Case "CIRCLE"
                        Dim c As New AcadCircle(d, n.Take(3).ToArray(), n(3))
                        If n.Count > 4 Then c.Thickness = n(4)
                        e = c
                    Case "MESH" : e = New AcadPolygonMesh(d, CInt(n(0)), CInt(n(1)), n.Skip(2).ToArray())
                    Case "FACE"
                        Dim f As New Acad3DFace(d, n.Take(12).ToArray())
                        Dim h As String = If(n.Count > 12, CStr(n(12)), "")
                        f.VisibilityEdge1 = Not h.Contains("1") : f.VisibilityEdge2 = Not h.Contains("2")
                        f.VisibilityEdge3 = Not h.Contains("3") : f.VisibilityEdge4 = Not h.Contains("4")
                        e = f
                    Case "POLY3D" : e = New Acad3DPolyline(d, n.ToArray())
                    Case "PLINE" : e = New AcadLWPolyline(d, n.ToArray())
                    Case "TEXT"
                        Dim x As New AcadText(d)
                        x.Ins = n.Take(3).ToArray() : x.Height = n(3) : x.TextString = String.Join(" ", t.Skip(5))
                        e = x
                    Case "ATTDEF"
                        Dim a As New AcadAttribute(d)
                        a.TagString = t(1).ToUpperInvariant() : a.PromptString = a.TagString
                        a.Ins = {Val(t(2)), Val(t(3)), Val(t(4))} : a.Height = Val(t(5))
                        Dim k As Integer = 6
                        While k < t.Length AndAlso (t(k).ToLowerInvariant() = "invisible" Or t(k).ToLowerInvariant() = "constant")
                            If t(k).ToLowerInvariant() = "invisible" Then a.Invisible = True Else a.Constant = True
                            k += 1
                        End While
                        a.TextString = String.Join(" ", t.Skip(k))
                        e = a
                    Case "INSERT"
                        Dim dir As String = IO.Path.GetDirectoryName(path.Replace("\", "/"))
                        Dim f As String = IO.Path.Combine(dir, t(1) & ".dwg")
                        Try
                            Resolve(f)
                        Catch ex As IO.FileNotFoundException
                            f = IO.Path.Combine(IO.Path.Combine(IO.Path.GetDirectoryName(dir), "Common"), t(1) & ".dwg")
                        End Try
                        Dim r As New AcadBlockReference(d, d.Blocks.Define(f).Name)
                        r.Ins = n.Take(3).ToArray()
                        If n.Count > 3 Then r.Rotation = n(3) * Math.PI / 180
                        e = r
                    Case Else
                        Throw New FormatException("Block file " & path & ": unknown line " & raw)
                End Select
                If e IsNot Nothing Then e.mLayer = layer : b.Append(e)
            Next
        End Sub

    End Module

End Namespace
