' Stores and reads typed value arrays as xrecords in the drawing's "GaltaZo" dictionary, builds
' filtered selection sets and narrows them by block attributes, runs an interactive pick sequence
' that returns an origin and two world points framing a local axis system, keeps a stack of user
' coordinate systems, inserts blocks resolved from a folder by name prefix, and draws boxes as 3D
' meshes with optional hole blocks. Record arrays passed in and out hold the record name in
' element 0 and the data from element 1 on. The UCS stack lives in Static locals inside UCS, so
' each "PUSH" needs a later "POP"; Get3DStart counts its pushes and pops them all on exit, and
' MakeBox pops after its rotated cases. Most routines catch errors with On Error and report
' failure as a return code or Nothing.
Imports System.Math
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Module ToolsACAD

    ''' <summary>
    ''' Result codes shared by AddXRecord, DelXRecord, GetXRecord and ModifyXRecord; XREC_NAME comes
    ''' only from AddXRecord, and XREC_EXIST only from AddXRecord and ModifyXRecord.
    ''' </summary>
    Public Const XREC_OK As Short = 0
    Public Const XREC_FAIL As Short = 1
    Public Const XREC_EXIST As Short = 2
    Public Const XREC_NEXIST As Short = 3
    Public Const XREC_NAME As Short = 4

    ''' <summary>
    ''' Bit flags for Get3DStart's mode, combined with Or and tested with And; each is a distinct
    ''' power of two, so for example ST_TAPOFF Or ST_90 = 6 sets both tests.
    ''' </summary>
    Public Const ST_AUTO As Short = 1
    Public Const ST_TAPOFF As Short = 2
    Public Const ST_90 As Short = 4
    Public Const ST_FLEX As Short = 8
    Public Const ST_N As Short = 16
    Public Const ST_FLOOR As Short = 32
    Public Const ST_Z As Short = 64

    ''' <summary>
    ''' Finds xrecord "group_name" in the GaltaZo dictionary. mode 0 only opens an existing one,
    ''' mode 1 also creates dictionary and xrecord, mode 10 walks records starting with "group_"
    ''' using name "_FIRST", "_NEXT" or "_CURRENT". Returns Nothing when not found or blank. group
    ''' and name are trimmed in the caller's variables.
    ''' </summary>
    Private Function GetXRec(ByRef group As String, ByRef name As String, ByRef mode As Short) As AcadXRecord

        ' Cursor for mode 10 that survives between calls and is shared by every group, so a
        ' "_NEXT" continues from the index where the last walk stopped, whichever group that was.
        Static irec As Short = 0

        group = Trim(group)                                                         'remove spaces
        name = Trim(name)                                                           'remove spaces

        ' A blank group or name returns Nothing, the function's default value, before any
        ' dictionary access.
        If group = "" Or name = "" Then Exit Function

        Dim dic As AcadDictionary
        Dim xrecname As String
        Dim namefound As String
        Dim xrecord As AcadXRecord

        ' Modes 0 and 1 reject the three cycling names, and mode 10 accepts only them.
        Dim nc As Boolean = (name = "_FIRST" Or name = "_NEXT" Or name = "_CURRENT")    'name cycling
        If mode <> 10 Then
            If nc Then Exit Function                                                    'cannot cycle on a single xrecord
            ' For example, group "G" and name "N" look up the xrecord "G_N".
            xrecname = group & "_" & name                                               'xrecord name
        Else
            If Not nc Then Exit Function                                                'cannot cycle without using "_" commands
            ' Mode 10 uses only the prefix "G_", so every xrecord whose name starts with it is a
            ' candidate.
            xrecname = group & "_"                                                      'xrecord name
        End If

        ' Item raises when the dictionary is absent; Resume Next leaves dic as Nothing so the test
        ' below can decide.
        On Error Resume Next
        dic = ThisDrawing.Dictionaries.Item("GaltaZo")                               'if exists, open the GaltaZo dictionary
        On Error GoTo 0

        If dic Is Nothing Then                                                      'if GaltaZo dictionary not exist
            If mode <> 1 Then Exit Function                                         'cannot get/modify, exit
            dic = ThisDrawing.Dictionaries.Add("GaltaZo")                            'cannot set, create dictionary
        End If

        If mode <> 10 Then
            On Error Resume Next
            ' When the xrecord already exists in mode 1, it is returned as it is, which is why
            ' AddXRecord checks existence with mode 0 first.
            xrecord = dic.GetObject(xrecname)                                       'if exists, open the xrecord
            On Error GoTo 0

            If xrecord Is Nothing Then
                If mode <> 1 Then Exit Function                                     'cannot get/modify, exit
                xrecord = dic.AddXRecord(xrecname)                                  'cannot set, create xrecord
            ElseIf mode = 1 Then
                'xrecord name already exist
            End If

        Else
            ' "_FIRST" restarts at index 0, "_NEXT" moves one past the last hit, and "_CURRENT"
            ' looks only at the index already held.
            If name = "_FIRST" Or irec < 0 Then irec = 0                            'reset
            If name = "_NEXT" Then irec = irec + 1                                  'step
            Dim n As Short = Len(xrecname)
            ' Linear scan over every dictionary entry by index; entries without the prefix are
            ' stepped over.
            While irec < dic.Count                                                  'search

                namefound = ""
                On Error Resume Next
                ' An entry whose name cannot be read keeps "" and never matches.
                namefound = dic.Item(irec).name                                     'find name
                On Error GoTo 0

                ' Prefix match: with xrecname "G_" (n = 2) and entry "G_ABC", the caller's name
                ' becomes "ABC".
                If Left(namefound, n) = xrecname Then
                    xrecord = dic.Item(irec)
                    name = Mid(namefound, n + 1)                                    'return rec name
                    Exit While
                ElseIf name = "_CURRENT" Then
                    ' "_CURRENT" stops at the first index it checks, matching or not, so irec is
                    ' not moved.
                    Exit While 'not found
                End If
                irec = irec + 1
            End While
        End If

        ' Nothing when no entry matched; after a full miss irec equals dic.Count.
        Return xrecord

    End Function

    ''' <summary>
    ''' Turns rec(1) onward into parallel group-code and value arrays and writes them over the
    ''' xrecord's data; rec(0), the name, is not stored.
    ''' </summary>
    Private Function SetXRec(ByRef xrecord As AcadXRecord, ByRef rec As Object) As Boolean

        SetXRec = False

        If xrecord Is Nothing Then Exit Function                                    'xrecord doesn't exist
        ' Only an Object() array passes; a typed array or a scalar returns False.
        If VarType(rec) <> vbArray + vbObject Then Exit Function                    'array

        ' One code per element after the name: rec = {"N", 1.5, "x"} gives UBound 2, n = 1 and two
        ' entries; a rec with only the name gives n = -1 and returns False.
        Dim n As Short = UBound(rec) - 1                                            'two bounds (one hidden) -1 (namer)
        If n < 0 Then Exit Function                                                 'less than two bounds

        Dim t(n) As Short
        Dim d(n) As Object
        Dim i As Short

        For i = 0 To n
            ' The group code chosen here fixes the stored type; GetXRecord later returns only the
            ' values, so the codes do not travel back to callers.
            Select Case VarType(rec(i + 1))
                Case vbString
                    t(i) = 1                                                        'string or name
                Case vbByte
                    t(i) = 170                                                      'boolean
                Case VariantType.Short
                    t(i) = 60                                                       'short
                Case vbInteger
                    t(i) = 90                                                       'long
                Case vbDouble
                    t(i) = 140                                                      'double
                Case Else
                    t(i) = 175                                                      'empty
            End Select
            ' Any type not listed, Boolean and Nothing included, is written as the Byte 63 under
            ' code 175, so its own value is not kept.
            If t(i) <> 175 Then
                d(i) = rec(i + 1)                                                   'data
            Else
                d(i) = CByte(63)                                                    'blank
            End If
        Next

        ' If SetXRecordData raises, the jump skips the True assignment and the result stays False.
        On Error GoTo L0
        xrecord.SetXRecordData(t, d)
        SetXRec = True
L0:

    End Function

    ''' <summary>
    ''' Creates a new xrecord only when rec(0) equals name and no record of that name exists, then
    ''' writes rec into it. If the write fails after creation, the empty xrecord stays in the
    ''' dictionary and the result is XREC_FAIL; any raised error, such as rec not being an array,
    ''' also gives XREC_FAIL.
    ''' </summary>
    Public Function AddXRecord(ByRef group As String, ByRef name As String, ByRef rec As Object) As Short

        Dim xrecord As AcadXRecord

        'return values
        'XREC_OK = 0
        'XREC_FAIL = 1
        'XREC_EXIST = 2
        'XREC_NEXIST = 3
        'XREC_NAME = 4

        AddXRecord = XREC_FAIL 'failed

        On Error GoTo L0

        ' Compared before GetXRec trims name, so rec(0) = "A" with name " A" returns XREC_NAME.
        If rec(0) <> name Then
            AddXRecord = XREC_NAME 'name on rec, different from the one given in arg
            Exit Function
        End If

        ' Mode 0 never creates anything, so this is a pure existence check; cycling names such as
        ' "_FIRST" find nothing here and nothing in mode 1, ending as XREC_FAIL.
        xrecord = GetXRec(group, name, 0)
        If Not xrecord Is Nothing Then
            AddXRecord = XREC_EXIST 'already exist!
            Exit Function
        End If

        ' Mode 1 also creates the GaltaZo dictionary when it is missing.
        xrecord = GetXRec(group, name, 1) 'add the xrecord
        If SetXRec(xrecord, rec) Then AddXRecord = XREC_OK

L0:
    End Function

    ''' <summary>
    ''' Deletes one named xrecord; a missing dictionary, missing record or blank name gives
    ''' XREC_NEXIST, and an error raised by Delete gives XREC_FAIL.
    ''' </summary>
    Public Function DelXRecord(ByRef group As String, ByRef name As String) As Short

        Dim xrecord As AcadXRecord

        'return values
        'XREC_OK = 0
        'XREC_FAIL = 1
        'XREC_EXIST = 2
        'XREC_NEXIST = 3
        'XREC_NAME = 4

        DelXRecord = XREC_FAIL 'failed

        On Error GoTo L0

        xrecord = GetXRec(group, name, 0)
        If xrecord Is Nothing Then
            DelXRecord = XREC_NEXIST 'doesn't exist!
            Exit Function
        End If

        xrecord.Delete()
        DelXRecord = XREC_OK 'ok

L0:
    End Function

    ''' <summary>
    ''' Reads an xrecord into rec as {name, value1, value2, ...}. "_FIRST" and "_NEXT" walk the
    ''' group with mode 10 and write the found suffix back into name; "_CURRENT" goes to mode 0,
    ''' which rejects it, so it returns XREC_NEXIST.
    ''' </summary>
    Public Function GetXRecord(ByRef group As String, ByRef name As String, ByRef rec As Object) As Short

        Dim codes, data As Object
        Dim xrecord As AcadXRecord

        'return values
        'XREC_OK = 0
        'XREC_FAIL = 1
        'XREC_EXIST = 2
        'XREC_NEXIST = 3
        'XREC_NAME = 4

        GetXRecord = XREC_FAIL 'failed

        On Error GoTo L0

        If name = "_FIRST" Or name = "_NEXT" Then
            xrecord = GetXRec(group, name, 10)
        Else
            xrecord = GetXRec(group, name, 0)
        End If

        If xrecord Is Nothing Then
            GetXRecord = XREC_NEXIST 'doesn't exist!
            Exit Function
        Else
            ' The group codes come back in codes but are dropped; only the values reach the
            ' caller.
            xrecord.GetXRecordData(codes, data)
            ' An xrecord with no data gives no array, and the result stays XREC_FAIL.
            If VarType(data) And vbArray Then
                'shift the array 1 element right
                Dim i As Short = UBound(data) + 1
                rec = data
                ' ReDim without Preserve clears rec, which is why the copy reads from data rather
                ' than rec.
                ReDim rec(i)
                While i > 0
                    rec(i) = data(i - 1)
                    i = i - 1
                End While
                ' name here is the trimmed name, or the suffix found by a "_FIRST"/"_NEXT" walk.
                rec(0) = name
                GetXRecord = XREC_OK 'ok
            End If
        End If

L0:
    End Function

    ''' <summary>
    ''' Overwrites an existing xrecord with rec, or renames it when rec(0) differs from name.
    ''' Despite the names, in the rename path newrec holds the original record and oldrec the new
    ''' target, which is created, written, and only then has the original deleted.
    ''' </summary>
    Public Function ModifyXRecord(ByRef group As String, ByRef name As String, ByRef rec As Object) As Short

        Dim oldrec, newrec As AcadXRecord
        Dim newname As String

        'return values
        'XREC_OK = 0
        'XREC_FAIL = 1
        'XREC_EXIST = 2
        'XREC_NEXIST = 3
        'XREC_NAME = 4

        ModifyXRecord = XREC_FAIL 'failed

        On Error GoTo L1

        ' Also trims the caller's name, and that trimmed value is what rec(0) is compared with
        ' below.
        oldrec = GetXRec(group, name, 0)
        If oldrec Is Nothing Then
            ModifyXRecord = XREC_NEXIST
            Exit Function
        End If

        newname = rec(0)
        If newname <> name Then
            newrec = oldrec
            oldrec = GetXRec(group, newname, 0)
            ' The target name is taken, so the function returns without changing either record;
            ' this exit skips the cleanup at L1.
            If Not oldrec Is Nothing Then
                oldrec = Nothing
                ModifyXRecord = XREC_EXIST
                Exit Function
            Else
                oldrec = GetXRec(group, newname, 1)
            End If
        End If

        ' In the same-name path oldrec is the original record and is overwritten in place.
        If SetXRec(oldrec, rec) Then
            ' The original is removed only after the new record holds the data, so a failed write
            ' never loses it.
            If Not newrec Is Nothing And Not oldrec Is Nothing Then
                newrec.Delete()
                newrec = Nothing
            End If
            ModifyXRecord = XREC_OK
        End If

L1:
        ' On a failed rename the freshly created target is deleted, leaving the original record as
        ' it was.
        If ModifyXRecord <> XREC_OK And Not newrec Is Nothing And Not oldrec Is Nothing Then
            oldrec.Delete()
        End If

    End Function

    ''' <summary>
    ''' Returns a new selection set under name, filled either by an on-screen pick (bsel True) or
    ''' from the whole drawing. "", "ALL" and "LAST" all map to one shared set name, so each such
    ''' call deletes the set an earlier such call returned; callers must finish with a result before
    ''' the next call.
    ''' </summary>
    Public Function SelectionSet(ByRef name As String, ByRef filter As Object, ByRef bsel As Boolean) As AcadSelectionSet

        Dim sset As AcadSelectionSet
        Dim mode As AcSelect = AcSelect.acSelectionSetAll
        Dim n As Short
        Dim i As Short
        Dim t() As Short
        Dim d() As Object

        ' "LAST" selects the last created object; every other name selects all objects matching
        ' the filter.
        If name = "LAST" Then mode = AcSelect.acSelectionSetLast
        If name = "" Or name = "ALL" Or name = "LAST" Then name = "CanCADsset"

        If VarType(filter) = vbArray + vbObject Then
            ' filter is a flat list of code/value pairs: {0, "INSERT", 2, "BOM_*"} has UBound 3,
            ' so n = 1, t = {0, 2} and d = {"INSERT", "BOM_*"}.
            n = (UBound(filter) + 1) / 2 - 1
            ReDim t(n)
            ReDim d(n)
            For i = 0 To n
                t(i) = filter(i * 2)
                d(i) = filter(i * 2 + 1)
            Next
        Else : n = -1
        End If

        ' An existing set of the same name is deleted first so that Add gets a free name.
        On Error Resume Next
        sset = ThisDrawing.SelectionSets.Item(name)
        On Error GoTo 0
        If Not sset Is Nothing Then
            sset.Delete()
        End If
        sset = ThisDrawing.SelectionSets.Add(name)

        If n >= 0 Then
            If bsel Then
                sset.SelectOnScreen(t, d)
            Else
                sset.Select(mode, , , t, d)
            End If
        Else
            If bsel Then
                sset.SelectOnScreen()
            Else
                sset.Select(mode)
            End If
        End If

        Return sset

    End Function

    ''' <summary>
    ''' Selects block references by a block-name pattern chosen from typ, then removes those whose
    ''' attributes lack the required tag/value pair. A trailing "sel" on typ switches to on-screen
    ''' picking and, typ being ByRef, is stripped from the caller's string. Returns Nothing when
    ''' nothing remains or typ is unknown.
    ''' </summary>
    Public Function GetEntities(ByRef name As String, ByRef typ As String) As AcadSelectionSet

        Dim ss As AcadSelectionSet
        Dim filter, tag As Object
        Dim atts As Object

        Dim ent, ents() As AcadEntity
        Dim i, j, k As Short

        Dim bconst As Boolean
        Dim found As Boolean

        Dim pattern As String
        Dim onscreen As Boolean = False

        If Right(typ, 3) = "sel" Then
            onscreen = True
            typ = Left(typ, Len(typ) - 3)
        End If

        Select Case typ

            Case "DEV"
                ' The backquote escapes the first asterisk, so the pattern matches block names
                ' that start with a literal "*D". With name "", any RUN attribute value passes,
                ' since an empty expected value matches all.
                filter = New Object() {0, "INSERT", 2, "`*D*"}
                tag = New Object() {"RUN", name}

            Case "LABEL"
                filter = New Object() {0, "INSERT", 2, "RunLabel"}
                ' With no name the LABEL case keeps tag Nothing, so every RunLabel reference
                ' stays.
                If name = "" Then Exit Select
                tag = New Object() {"RUN", name}

            ' BOM never sets tag: the name only narrows the block-name pattern, e.g. name "X"
            ' gives "BOM_X".
            Case "BOM"
                If name = "" Then
                    pattern = "BOM_*"
                Else
                    pattern = "BOM_" & name
                End If
                filter = New Object() {0, "INSERT", 2, pattern}

            Case "DEVLABEL"
                filter = New Object() {0, "INSERT", 2, "`*L*"}
                ' bconst makes the attribute check read the block's constant attributes instead of
                ' the instance attributes.
                bconst = True
                ' An "H:" prefix checks the DEV attribute instead: "H:12" gives tag {"DEV", "12"}.
                If Left(name, 2) = "H:" Then
                    tag = New Object() {"DEV", Mid(name, 3)}
                Else
                    tag = New Object() {"RUN", name}
                End If

            Case "DEVSUPP"
                filter = New Object() {0, "INSERT", 2, "`*S*"}
                bconst = True
                If Left(name, 2) = "H:" Then
                    tag = New Object() {"DEV", Mid(name, 3)}
                Else
                    tag = New Object() {"RUN", name}
                End If

            Case Else
                Return Nothing

        End Select

        ' Uses the shared set name, so the returned set is replaced by the next GetEntities or
        ' SelectionSet("") call.
        ss = SelectionSet("", filter, onscreen)

        If Not tag Is Nothing And Not ss.Count = 0 Then
            ReDim ents(ss.Count - 1)
            k = 0

            For Each ent In ss
                If bconst Then
                    atts = ent.GetConstantAttributes()
                Else
                    atts = ent.GetAttributes()
                End If

                ' Each tag pair is looked up in the attributes; a pair with no matching attribute
                ' leaves i at -1 and marks the entity for removal. An entity with no attributes
                ' has UBound -1, so the inner loop never runs and it is removed too.
                For j = UBound(tag) - 1 To 0 Step -2
                    For i = UBound(atts) To 0 Step -1
                        If atts(i).TagString = tag(j) Then
                            If tag(j + 1) = "" OrElse atts(i).TextString = tag(j + 1) Then Exit For
                        End If
                    Next
                    If i < 0 Then
                        ents(k) = ent
                        k = k + 1
                        Exit For
                    End If
                Next

            Next

            If k > 0 Then

                ' Shrinks ents to the collected entries so RemoveItems receives only real
                ' entities.
                ReDim Preserve ents(k - 1)

                ss.RemoveItems(ents)

            End If

        End If

        ' An empty result is returned as Nothing rather than as an empty set.
        If Not ss Is Nothing Then
            If ss.Count > 0 Then
                found = True
            End If
        End If

        If found Then
            Return ss
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Interactively gets an origin orig and two world points x and y that frame a local axis
    ''' system, all as world coordinates. With ST_AUTO or ST_TAPOFF it first tries to snap to a
    ''' PLUGSNAP, DEVSNAP1 or DEVSNAP2 reference nested in a nearby device block and takes the axes
    ''' from it; otherwise it asks for an X point and, when needed, a third point. CMDECHO, OSMODE,
    ''' UCSICON and BLIPMODE are saved and restored at L8, every UCS pushed here is popped there,
    ''' and Run.KVar is set on every exit.
    ''' </summary>
    Public Function Get3DStart(ByRef orig As Object, ByRef x As Object, ByRef y As Object, ByRef mode As Short) As Boolean

        Dim cmdecho As Object
        Dim osnap As Object
        Dim ucsicon As Object
        Dim blipmode As Object

        Dim xml As Object
        Dim a(2) As Double
        Dim y0 As Object
        Dim ucscount As Short = 0
        Dim autorotate As Boolean = False

        Dim msg As String

        Get3DStart = False

        On Error GoTo L8

        ' System variables are read before they are changed; at L8 each is written back only if it
        ' came back as a Short.
        cmdecho = ThisDrawing.GetVariable("CMDECHO")
        ThisDrawing.SetVariable("CMDECHO", 0)

        osnap = ThisDrawing.GetVariable("OSMODE")
        ucsicon = ThisDrawing.GetVariable("UCSICON")
        blipmode = ThisDrawing.GetVariable("BLIPMODE")
        ThisDrawing.SetVariable("BLIPMODE", 0)

        'SNAP ON DEVICE OR PIPE
        Dim snapon As Boolean = False

        If (mode And ST_FLEX) Then
            msg = Language.GetMsg(10005)
        Else
            msg = Language.GetMsg(10001)
        End If

        ' Without ST_N or ST_FLOOR the origin pick uses object snap bit 4 alone; with either flag
        ' bit 4 is added to the user's own snap settings.
        If (mode And (ST_N Or ST_FLOOR)) = 0 Then
            xml = 4
        Else
            xml = osnap Or 4
        End If

        ThisDrawing.SetVariable("OSMODE", xml)

        orig = GetPoint(Nothing, vbLf & msg & " ")


        ' Only devices whose insertion point Tools.GetDistance places under 5100 from orig are
        ' scanned; inside each block definition, nested references with a snap name are mapped to
        ' world by GetBlockRefCoord and tested against orig with Tools.TooClosed.
        If (mode And (ST_AUTO Or ST_TAPOFF)) Then
            Dim EntSS As AcadSelectionSet = GetEntities("", "DEV") 'Select all devices in drawing
            Dim autoss As AcadEntity
            Dim dev As AcadBlockReference
            Dim dms As AcadBlock
            Dim ae As AcadEntity
            Dim plugsnap As AcadBlockReference
            Dim snapname As String
            Dim azim As Double
            Dim coord As Object

            If Not EntSS Is Nothing Then
                For Each autoss In EntSS
                    dev = autoss
                    If Tools.GetDistance(orig, CType(dev.InsertionPoint, Double())) < 5100 Then
                        dms = ThisDrawing.Blocks.Item(autoss.name)
                        For Each ae In dms
                            If ae.ObjectName = "AcDbBlockReference" Then
                                plugsnap = ae
                                snapname = UCase(ae.name)
                                If snapname = "PLUGSNAP" Or snapname = "DEVSNAP1" Or snapname = "DEVSNAP2" Then
                                    coord = GetBlockRefCoord(dev, plugsnap.InsertionPoint)
                                    If Tools.TooClosed(orig, coord) Then
                                        If snapon Then
                                            snapon = False
                                            Exit For
                                        Else
                                            snapon = True
                                            ' ST_FLEX turns the direction half a turn, so the X
                                            ' axis points the opposite way.
                                            azim = plugsnap.Rotation 'azim = 0 means 2 o'clock azimut (ok if the symbol is pluged in 2 o'clock)
                                            If (mode And ST_FLEX) Then azim += PI

                                            ' Directions of length 1000 are built in the nested
                                            ' reference's OCS, converted to world, then passed
                                            ' through GetBlockRefCoord in vector mode so the
                                            ' device's scale, rotation and normal apply without
                                            ' its position; y is a quarter turn ahead of x.
                                            coord = ThisDrawing.Utility.PolarPoint(PT000, azim, 1000)
                                            x = ThisDrawing.Utility.TranslateCoordinates(coord, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, 0, plugsnap.Normal)
                                            x = GetBlockRefCoord(dev, x, True)

                                            coord = ThisDrawing.Utility.PolarPoint(PT000, azim + PI / 2, 1000)
                                            y = ThisDrawing.Utility.TranslateCoordinates(coord, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, 0, plugsnap.Normal)
                                            y = GetBlockRefCoord(dev, y, True)

                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' The first snap found ends the search over the remaining devices.
                        If snapon Then Exit For
                    End If
                Next
            End If

            If snapon Then
                ' snapname still holds the name of the reference that matched.
                If snapname = "DEVSNAP1" Then autorotate = True 'auto rotate device until 12 o'clock
                'translate x and y points
                x(0) += orig(0)
                x(1) += orig(1)
                x(2) += orig(2)
                y(0) += orig(0)
                y(1) += orig(1)
                y(2) += orig(2)
                ' ST_AUTO returns at once with the snapped frame, while ST_TAPOFF pushes a UCS on
                ' that frame and still asks for the X point.
                If (mode And ST_AUTO) Then
                    Get3DStart = True
                    GoTo L8
                Else
                    ThisDrawing.SetVariable("UCSICON", 0)
                    UCS("PUSH+WCS", orig, x, y)
                    ucscount += 1
                End If
            End If
        End If

        ' Without a snap, TAPOFF or 90 pushes a UCS that keeps the current axes but moves the
        ' origin to orig; with only x and y Nothing, UCS changes the origin alone.
        If Not snapon And (mode And (ST_TAPOFF Or ST_90)) <> 0 Then
            'SNAP ON ANNOTATION
            ThisDrawing.SetVariable("UCSICON", 0)
            UCS("PUSH+WCS", orig, Nothing, Nothing)
            ucscount += 1
            ' With ST_90, the UCS points PT100 and PT001 converted to world become the new X and Y
            ' axis points.
            If (mode And ST_90) Then
                x = ThisDrawing.Utility.TranslateCoordinates(PT100, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                y = ThisDrawing.Utility.TranslateCoordinates(PT001, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                UCS("WCS", Nothing, x, y)
            End If
        End If

        ' xml is reused for unrelated values in turn: the snap mode, this base point in the
        ' current UCS, a flag, then an angle.
        xml = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)

        ThisDrawing.SetVariable("OSMODE", 0)
        msg = Language.GetMsg(10002)
        ' Under ST_FLOOR any error in this prompt loop, such as from a cancelled pick, jumps to
        ' L1.
        If (mode And ST_FLOOR) Then
            Tools.Format1(msg, Language.GetMsg(10006) & " ")
            On Error GoTo L1
        Else
            Tools.Format1(msg, "")
        End If

        x = GetPoint(xml, vbLf & msg & " ")
        ' The prompt repeats while the picked point coincides with orig according to
        ' Tools.TooClosed.
        While Tools.TooClosed(orig, x)
            ThisDrawing.Utility.Prompt(vbLf & Language.GetMsg(10003))
            x = GetPoint(xml, vbLf & msg & " ")
        End While

' L1 replaces x with orig raised 1000 in world Z, and Resume clears the error so the check then
' falls through; without ST_FLOOR errors go to L8 and the function returns False.
L1:     If Err.Number <> 0 Then
            x = orig.Clone()
            x(2) += 1000
            Resume L1
        End If

        'SNAP ON ANNOTATION AND/OR ROTATING SKETCH

        On Error GoTo L8
        y0 = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
        Dim xucs As Object = ThisDrawing.Utility.TranslateCoordinates(x, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)

        ' a is y0 plus the XY part of (x - y0) turned a quarter turn counter-clockwise: y0 =
        ' (0,0,0) and x = (10,0,5) give a = (0,10,0).
        a(0) = y0(0) - (xucs(1) - y0(1))
        a(1) = y0(1) + (xucs(0) - y0(0))
        a(2) = y0(2)

        ' When x lies straight along the UCS Z axis from orig, a collapses onto y0, so a fixed
        ' point one unit along Y is used and xml = False marks the pick as vertical.
        If Tools.TooClosed(a, y0) Then
            a(0) = y0(0)
            a(1) = y0(1) + 1
            a(2) = y0(2)
            xml = False
        Else
            xml = True
        End If

        y = ThisDrawing.Utility.TranslateCoordinates(a, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)

        Dim isfloor As Object

        ' A vertical pick or any of ST_N, ST_FLOOR or ST_Z asks for a third point in a UCS whose X
        ' runs from orig toward x.
        If xml = False Or (mode And (ST_N Or ST_FLOOR Or ST_Z)) <> 0 Then

            If (mode And ST_FLOOR) Then
                isfloor = True
            Else
                isfloor = False
            End If

            ThisDrawing.SetVariable("UCSICON", 0)
            UCS("PUSH+WCS", orig, x, y)
            ucscount += 1

            ' With keyword "" the points PT010 and PT001 are read in the current UCS and become
            ' the new axis points.
            UCS("", Nothing, PT010, PT001)

            'CALCULATE PLUGSNAP ORIENTATION

            xml = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)

            If (mode And ST_Z) Then
                msg = Language.GetMsg(10002)
                Tools.Format1(msg, "")
            ElseIf isfloor Then
                msg = Language.GetMsg(10007)
            Else
                msg = Language.GetMsg(10004)
            End If

            y = GetPoint(xml, vbLf & msg & " ")
            While Tools.TooClosed(orig, y)
                ThisDrawing.Utility.Prompt(vbLf & Language.GetMsg(10003))
                y = GetPoint(xml, vbLf & msg & " ")
            End While

            ' The first two characters of Run.CurrentRun(1) and the floor flag choose the angle,
            ' in radians, for turning about X below; for any other prefix xml still holds the
            ' point from above, so the ROTX call sees no number and returns without rotating.
            Select Case Left$(Run.CurrentRun(1), 2)
                Case "KH"
                    If isfloor Then
                        xml = PI / 2
                    Else
                        xml = 0
                    End If
                Case "KT"
                    If isfloor Then
                        xml = -PI / 2
                    Else
                        xml = 0
                    End If
                Case "KV", "KR"
                    If isfloor Then
                        xml = PI / 2
                    Else
                        xml = PI
                    End If
                Case "KS"
                    If isfloor Then
                        xml = 0
                    Else
                        xml = -PI / 2
                    End If
            End Select

            ' "WCS" makes UCS take x and y as world points.
            UCS("WCS", Nothing, x, y)

            ' The angle is passed as y, which UCS reads as radians; a number passed as x would go
            ' through Tools.Deg2Rad.
            If (mode And ST_Z) = 0 Then UCS("ROTX", Nothing, Nothing, xml) 'PLUGSNAP (NOT TRIM)
            ' y becomes the world position of the UCS point PT010 after the rotation.
            y = ThisDrawing.Utility.TranslateCoordinates(PT010, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
        End If

        Get3DStart = True
' Reached on success, on the ST_AUTO shortcut and on any error, so the pushes counted in ucscount
' are always popped.
L8:
        Do While ucscount > 0
            UCS("POP", Nothing, Nothing, Nothing)
            ucscount -= 1
        Loop

        On Error Resume Next
        ' UCSICON is capped at 3 before it is written back.
        If ucsicon > 3 Then ucsicon = 3

        If VarType(blipmode) = VariantType.Short Then
            ThisDrawing.SetVariable("BLIPMODE", blipmode)
        End If

        If VarType(osnap) = VariantType.Short Then
            ThisDrawing.SetVariable("OSMODE", osnap)
        End If

        ThisDrawing.SetVariable("UCSICON", ucsicon)

        If VarType(cmdecho) = VariantType.Short Then
            ThisDrawing.SetVariable("CMDECHO", cmdecho)
        End If
        On Error GoTo 0

        ' True only when a DEVSNAP1 reference supplied the axes.
        Run.KVar = autorotate

    End Function

    ''' <summary>
    ''' Maps a point from a block definition's coordinates to world for one reference: subtract the
    ''' block origin, scale each axis, rotate about Z by the reference rotation, convert from the
    ''' reference's OCS to world, then add the insertion point. With bVector True both translations
    ''' are skipped, so direction vectors get only scale, rotation and normal. Example with block
    ''' origin (0,0,0), ptin (10,0,0), X scale 2, rotation PI/2, normal along Z and insertion
    ''' (100,0,0): the rotated point is (0,20,0) and the result (100,20,0).
    ''' </summary>
    Public Function GetBlockRefCoord(ByVal blref As AcadBlockReference, ByVal ptin As Double(), Optional ByVal bVector As Boolean = False) As Double()

        Dim db As AcadBlock
        Dim ptout(2) As Double
        Dim ptaux(2) As Double
        Dim ang As Double

        db = ThisDrawing.Blocks.Item(blref.Name)

        ' Clone works on a copy, so the caller's array is left unchanged.
        ptout = ptin.Clone

        If Not bVector Then
            ptout(0) -= db.Origin(0)
            ptout(1) -= db.Origin(1)
            ptout(2) -= db.Origin(2)
        End If

        ang = blref.Rotation

        ptaux(0) = blref.XEffectiveScaleFactor * ptout(0) * Cos(ang) - blref.YEffectiveScaleFactor * ptout(1) * Sin(ang)
        ptaux(1) = blref.XEffectiveScaleFactor * ptout(0) * Sin(ang) + blref.YEffectiveScaleFactor * ptout(1) * Cos(ang)
        ptaux(2) = blref.ZEffectiveScaleFactor * ptout(2)

        ptaux = ThisDrawing.Utility.TranslateCoordinates(ptaux, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, 0, blref.Normal)

        If Not bVector Then
            ptaux(0) += blref.InsertionPoint(0)
            ptaux(1) += blref.InsertionPoint(1)
            ptaux(2) += blref.InsertionPoint(2)
        End If

        Return ptaux

    End Function

    ''' <summary>
    ''' Returns the drawing's active UCS; when reading it raises, it rebuilds the current UCS as a
    ''' named UCS "_Active1" from its origin and axis points converted to world, deleting any
    ''' earlier "_Active1" first.
    ''' </summary>
    Public Function GetUCS() As AcadUCS

        On Error Resume Next

        Dim acUcs As AcadUCS
        Dim orig As Object
        Dim x As Object
        Dim y As Object

        acUcs = ThisDrawing.ActiveUCS

        ' The error check works because Resume Next is still in effect for the ActiveUCS read.
        If Err.Number <> 0 Then

            On Error GoTo 0

            orig = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
            x = ThisDrawing.Utility.TranslateCoordinates(PT100, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
            y = ThisDrawing.Utility.TranslateCoordinates(PT010, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)

            On Error Resume Next
            ThisDrawing.UserCoordinateSystems.Item("_Active1").Delete()
            On Error GoTo 0
            acUcs = ThisDrawing.UserCoordinateSystems.Add(orig, x, y, "_Active1")
        End If

        Return acUcs

    End Function

    ''' <summary>
    ''' Applies a keyword command to the active UCS and keeps a stack of up to 30 saved frames
    ''' (origin, X vector, Y vector) in Static locals. Keywords chain with "+": an optional "POP" or
    ''' "POPUSH" prefix, an optional "PUSH" and "FORGET", then "", "UCS", "WCS", "TRANSX/Y/Z" or
    ''' "ROTX/Y/Z". Returns False on a full stack, a bad argument or a failed write; "RAZ" empties
    ''' the stack and reports whether it already was empty.
    ''' </summary>
    Public Function UCS(ByRef kw As String, Optional ByRef orig As Object = Nothing, Optional ByRef x As Object = Nothing, Optional ByRef y As Object = Nothing) As Boolean

        Static ucsm(29, 2, 2) As Double
        Static ucscount As Short = 0

        Dim cmd As String
        Dim r As Double
        Dim acUcs As AcadUCS
        Dim org, xaxis, yaxis As Object
        Dim usr As AcadUCS
        Dim i As Short

        UCS = False

        If kw = "RAZ" Then
            UCS = ucscount = 0
            ucscount = 0
            Exit Function 'done
        End If

        acUcs = GetUCS() 'get active UCS
        org = acUcs.Origin
        xaxis = acUcs.XVector
        yaxis = acUcs.YVector

        ' u, v and w start as copies of the active frame; a plain "PUSH" stores these.
        Dim u As Object = org.clone
        Dim v As Object = xaxis.clone
        Dim w As Object = yaxis.clone

        cmd = kw

        Select Case Left$(cmd, 3)

            Case "POP"

                If ucscount = 0 Then Exit Function 'nothing todo
                ucscount -= 1
                For i = 0 To 2
                    org(i) = ucsm(ucscount, 0, i)
                    xaxis(i) = ucsm(ucscount, 1, i)
                    yaxis(i) = ucsm(ucscount, 2, i)
                Next
                ' Traced through the code, "POPUSH" makes the popped frame active while pushing
                ' the frame that was active, since u, v and w still hold it.
                If Left$(kw, 6) = "POPUSH" Then 'pop and push UCS (pop, transform or rotate, then push)
                    cmd = Mid$(cmd, 3)
                Else
                    ' A plain "POP" also makes the popped frame the one saved by a following
                    ' "+PUSH"; "POP+ROTX" leaves cmd "ROTX" to apply to the popped frame.
                    u = org 'default parameter org
                    v = xaxis 'default parameter xaxis
                    w = yaxis 'default parameter yaxis
                    cmd = Mid$(cmd, 5)
                End If

        End Select

        If Left$(cmd, 4) = "PUSH" Then

            ' A full stack returns False before anything is stored or applied.
            If ucscount = 30 Then Exit Function 'array overflow
            For i = 0 To 2
                ucsm(ucscount, 0, i) = u(i)
                ucsm(ucscount, 1, i) = v(i)
                ucsm(ucscount, 2, i) = w(i)
            Next
            ucscount += 1
            ' Drops "PUSH+" so "PUSH+WCS" continues as "WCS" and a bare "PUSH" as "".
            cmd = Mid$(cmd, 6)

        End If

        If Left$(cmd, 6) = "FORGET" Then
            If ucscount > 0 Then ucscount -= 1
            cmd = Mid$(cmd, 8) 'if its a push than keep the array but do not push (it already pushed!)
        End If

        ' A bare "PUSH" or "FORGET" with no arguments only changes the stack and leaves the active
        ' UCS as it is.
        If orig Is Nothing And x Is Nothing And y Is Nothing Then
            If kw = "PUSH" Or kw = "FORGET" Then
                UCS = True
                Exit Function
            End If
        End If

        ' Only a Double() origin is used; "WCS" takes it as world, every other command as a point
        ' in the current UCS.
        If VarType(orig) = (vbArray Or vbDouble) Then
            If cmd = "WCS" Then
                org = orig
            Else
                org = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
            End If
        End If

        ' TRANS expects orig as a number, a distance along one current UCS axis: "TRANSZ" with 50
        ' moves origin (0,0,0) to (0,0,50) in UCS, then back to world.
        If Left$(cmd, 5) = "TRANS" Then

            If (VarType(orig) And vbArray) Then Exit Function

            u = ThisDrawing.Utility.TranslateCoordinates(org, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)

            Select Case cmd
                Case "TRANSX"
                    u(0) += orig
                Case "TRANSY"
                    u(1) += orig
                Case "TRANSZ"
                    u(2) += orig
                Case Else
                    Exit Function
            End Select

            org = ThisDrawing.Utility.TranslateCoordinates(u, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)

        End If

        If Left$(cmd, 3) = "ROT" Then

            ' A number in x is passed through Tools.Deg2Rad, a number in y is used as radians, and
            ' with neither the call returns False.
            If ((VarType(x) = VariantType.Short) Or (VarType(x) = vbInteger) Or (VarType(x) = vbDouble)) Then
                r = Tools.Deg2Rad(x)
            ElseIf ((VarType(y) = VariantType.Short) Or (VarType(y) = vbInteger) Or (VarType(y) = vbDouble)) Then
                r = y
            Else
                Exit Function
            End If

            If r <> 0 Then

                ' u is a unit point at angle r; ROTX sets only the Y axis to (0, cos r, sin r), so
                ' X stays fixed and the frame turns about it. The -1 in the conversions treats the
                ' value as a direction, so the origin is not added.
                u = ThisDrawing.Utility.PolarPoint(PT000, r, 1)

                Select Case cmd
                    Case "ROTX"
                        yaxis(0) = 0
                        yaxis(1) = u(0)
                        yaxis(2) = u(1)
                        yaxis = ThisDrawing.Utility.TranslateCoordinates(yaxis, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)
                    Case "ROTY"
                        u = ThisDrawing.Utility.PolarPoint(PT000, r, 1)
                        xaxis(0) = u(0)
                        xaxis(1) = 0
                        xaxis(2) = u(1)
                        xaxis = ThisDrawing.Utility.TranslateCoordinates(xaxis, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)
                    Case "ROTZ"
                        u = ThisDrawing.Utility.PolarPoint(PT000, r, 1)
                        xaxis = ThisDrawing.Utility.TranslateCoordinates(u, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)
                        u = ThisDrawing.Utility.PolarPoint(PT000, r + PI / 2, 1)
                        yaxis = ThisDrawing.Utility.TranslateCoordinates(u, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)
                    Case Else
                        Exit Function
                End Select

            End If

        End If

        ' Axis points given as Double() arrays are taken as world with "WCS" and as UCS points
        ' otherwise; the origin and points go into a temporary named UCS so its XVector and
        ' YVector can be read, and it is then deleted.
        If cmd = "" Or cmd = "UCS" Or cmd = "WCS" Then

            i = 0
            If VarType(x) = (vbArray Or vbDouble) Then
                If cmd = "WCS" Then
                    xaxis = x
                Else
                    xaxis = ThisDrawing.Utility.TranslateCoordinates(x, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                End If
                i = 1
            End If
            If VarType(y) = (vbArray Or vbDouble) Then
                If cmd = "WCS" Then
                    yaxis = y
                Else
                    yaxis = ThisDrawing.Utility.TranslateCoordinates(y, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                End If
                i = 1
            End If
            If i = 1 Then
                On Error Resume Next
                ThisDrawing.UserCoordinateSystems.Item("CanCADucs").Delete()
                usr = ThisDrawing.UserCoordinateSystems.Add(org, xaxis, yaxis, "CanCADucs")
                On Error GoTo 0
                ' A failed Add returns False, but a push made earlier in the same call stays on
                ' the stack.
                If usr Is Nothing Then Exit Function 'failed
                org = usr.Origin
                xaxis = usr.XVector
                yaxis = usr.YVector
                usr.Delete()
            End If

        End If

        On Error GoTo L7
        ' Writes the new frame into the UCS object from GetUCS and makes it active; an error here
        ' leaves the result False.
        acUcs.Origin = org
        acUcs.XVector = xaxis
        acUcs.YVector = yaxis
        ThisDrawing.ActiveUCS = acUcs
        On Error GoTo 0

        UCS = True

L7:
    End Function

    ''' <summary>
    ''' Inserts a block at orig, given in the current UCS, and returns the reference or Nothing on
    ''' error. A name not starting with "BLOCK_" is a drawing file under GaltaZo.CanCADdir &amp;
    ''' "Blocks\", in a subfolder picked by its first two characters, with ".dwg" added when
    ''' missing; "BLOCK_Frame" instead inserts the existing definition "Frame". In model space ang
    ''' goes through Tools.Deg2Rad; in paper space it is used as given or, for "BOMLine", as a row
    ''' count.
    ''' </summary>
    Public Function Insert(ByRef file As String, ByVal orig As Object, Optional ByVal z As Double = 1.0, Optional ByVal ang As Double = 0) As AcadBlockReference

        On Error GoTo L14

        Dim blockref As AcadBlockReference
        Dim blockname As String
        Dim paperspace As Boolean
        Dim planeorig As Object
        Dim planex As Object

        'file name = <msid>.dwg

        If Left(file, 6) <> "BLOCK_" Then
            blockname = GaltaZo.CanCADdir & "Blocks\"
            Select Case Left(file, 2)
                Case "KS", "KV", "KH", "KT", "KR"
                    blockname &= Left(file, 2) & "\"
                Case "A0", "A1", "A2", "A3", "A4"
                    blockname &= "Models\"
                Case Else
                    blockname &= "Common\"
            End Select
            blockname &= file
            If UCase$(Right$(blockname, 4)) <> ".DWG" Then blockname &= ".dwg"
        Else
            blockname = Mid(file, 7)
        End If

        orig = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)

        ' Paper space is used only when it is active and no model-space viewport is being worked
        ' in.
        paperspace = False
        If ThisDrawing.ActiveSpace = AcActiveSpace.acPaperSpace Then
            If ThisDrawing.MSpace = False Then
                paperspace = True
            End If
        End If

        If paperspace Then

            ' Scale factors are divided by 25.4 on inch-based layouts.
            If ThisDrawing.PaperSpace.Layout.PaperUnits = AcPlotPaperUnits.acInches Then
                z = z / 25.4
            End If

            ' For "BOMLine" a nonzero ang becomes the MInsert row count: ang 3 gives three rows,
            ' one column, rows 6 apart, with zero rotation.
            If file <> "BOMLine" Or ang = 0 Then
                blockref = ThisDrawing.PaperSpace.InsertBlock(orig, blockname, z, z, 1, ang)
            Else
                blockref = ThisDrawing.PaperSpace.AddMInsertBlock(orig, blockname, z, z, 1, 0, CInt(ang), 1, 6, 0)
            End If

        Else

            ' Model-space inserts use z for all three scales and rotation 0; the rotation is set
            ' afterwards.
            blockref = ThisDrawing.ModelSpace.InsertBlock(orig, blockname, z, z, z, 0)

            planeorig = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acOCS, AcCoordinateSystem.acUCS, 0, blockref.Normal)
            planex = ThisDrawing.Utility.TranslateCoordinates(PT100, AcCoordinateSystem.acOCS, AcCoordinateSystem.acUCS, 0, blockref.Normal)

            ' The angle of the block's OCS X axis as seen in the current UCS is subtracted, so the
            ' requested angle is measured in the current UCS.
            ang = Tools.Deg2Rad(ang) - ThisDrawing.Utility.AngleFromXAxis(planeorig, planex)

            blockref.Rotation = ang

        End If

' Any error lands here and returns whatever blockref holds: Nothing if the insert failed, the
' reference if a later step failed.
L14:
        Return blockref 'return it to keep access to it

    End Function

    ''' <summary>
    ''' Draws a box from o along the UCS X axis for length l, centred on o in Y (width w) and Z
    ''' (height h), as a 6 by 3 mesh with color c. When p &gt; 0 and Run.CurrentRun(1) starts with
    ''' KT, KH or KR, it inserts a hole block at the far end (p 1 or 5) or on a side (2 or 3),
    ''' turning the UCS as needed; KR holes may be stretched to the box width, and KH_hol4 may be
    ''' repeated side by side.
    ''' </summary>
    Public Sub MakeBox(ByRef o As Object, ByRef l As Object, ByRef w As Object, ByRef h As Object, ByRef c As Short, ByVal p As Short)

        Dim factor As Short
        Dim i, j As Short

        Dim pt As Double() = New Double(53) {}

        Dim x1 As Double, x2 As Double, y As Double, y1 As Double, z As Double, z1 As Double
        Dim xao As Object

        ' A clone of o gives a three-element point to reuse for each UCS-to-world conversion.
        Dim ppt As Object = o.Clone

        x1 = o(0)
        x2 = o(0) + l
        y = o(1) - w / 2
        y1 = o(1) + w / 2
        z = o(2) - h / 2
        z1 = o(2) + h / 2

        xao = New Object() {x2, y, z1, x2, y, z, x2, y, z, x1, y, z1, _
         x1, y, z, x1, y, z, x1, y1, z1, x1, y1, z, _
         x1, y, z, x2, y1, z1, x2, y1, z, x2, y, z, _
         x2, y1, z1, x2, y1, z1, x2, y, z1, x1, y1, z1, _
         x1, y1, z1, x1, y, z1}

        ' Each of the 18 vertex triples is converted from UCS to world before going into pt.
        For i = 0 To 51 Step 3
            ppt(0) = xao(i)
            ppt(1) = xao(i + 1)
            ppt(2) = xao(i + 2)
            ppt = ThisDrawing.Utility.TranslateCoordinates(ppt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
            pt(i) = ppt(0)
            pt(i + 1) = ppt(1)
            pt(i + 2) = ppt(2)
        Next

        ' 6 rows of 3 vertices use all 18 points.
        Dim polyface As AcadPolygonMesh = ThisDrawing.ModelSpace.Add3DMesh(6, 3, pt)
        polyface.Color = c
        polyface.Linetype = "BYLAYER"
        polyface.Lineweight = ACAD_LWEIGHT.acLnWtByLayer

        Dim blockref As AcadBlockReference
        Dim ent As AcadCircle
        Dim aux As Object

        Dim blockname As String = Left$(Run.CurrentRun(1), 2)

        If p > 0 And (blockname = "KT" Or blockname = "KH" Or blockname = "KR") Then

            Dim xsize As Short
            Dim yoffset As Short

            ' For KR the holes get depth 40 and yoffset takes the box width; the other prefixes
            ' use 50 and keep yoffset 0, so they are never stretched.
            If blockname = "KR" Then
                xsize = 40
                yoffset = w
            Else
                xsize = 50
            End If

            ' j, the box height as a Short, picks the hole variant below.
            j = h

            Select Case p
                Case 1, 5

                    ppt(0) = o(0) + l - xsize
                    ppt(1) = o(1)
                    ppt(2) = o(2)

                    ' Low boxes, or p = 5, turn the UCS -90 degrees about X, which sends old (y,
                    ' z) to (-z, y): o = (0,20,5) gives the hole point (l - xsize, -5, 20).
                    ' Setting p = 5 makes the pop at the end run; p is ByVal, so the caller's
                    ' value is untouched.
                    If h < 10 Or p = 5 Then
                        UCS("PUSH+ROTX", Nothing, -90, 0)
                        p = 5
                        ppt(1) = -o(2)
                        ppt(2) = o(1)
                        j = w
                        If yoffset > 0 Then yoffset = h
                    End If

                Case 2

                    ' A quarter turn about Z sends old (x, y) to (y, -x), so the hole sits at
                    ' mid-length on the +Y side, xsize in from the face.
                    UCS("PUSH+ROTZ", Nothing, 90, 0)
                    ppt(0) = o(1) + w / 2 - xsize
                    ppt(1) = -o(0) - l / 2
                    ppt(2) = o(2)

                Case 3

                    ' The opposite turn sends old (x, y) to (-y, x), placing the hole at
                    ' mid-length on the -Y side.
                    UCS("PUSH+ROTZ", Nothing, -90, 0)
                    ppt(0) = -o(1) + w / 2 - xsize
                    ppt(1) = o(0) + l / 2
                    ppt(2) = o(2)

            End Select

            ' Heights under 100 use the two-hole block and others the four-hole block; KR upgrades
            ' to four holes from 80.
            If j < 100 Then
                blockname &= "_hol2"
            Else
                blockname &= "_hol4"
            End If

            If blockname = "KR_hol2" And j >= 80 Then
                blockname = "KR_hol4"
            End If

            ' KR four-hole blocks get a size suffix: j = 200 with yoffset 30 becomes "KR_hol8_50",
            ' j = 120 with yoffset 10 becomes "KR_hol4_60", and j = 150 becomes "KR_hol4_40".
            ' yoffset of 6 or less is cleared, so no stretching happens.
            If blockname = "KR_hol4" Then
                If yoffset > 6 Then
                    If (j = 160 Or j = 200) Then blockname = "KR_hol8"
                    If (j = 100 Or j = 200) Then j = 50
                    If j = 120 Then j = 60
                Else
                    If j = 100 Or j = 200 Then j = 50
                    If j = 240 Then j = 60
                    yoffset = 0
                End If
                If j > 60 Then j = 40
                blockname &= "_" & Format(j, "0")
            End If

            ' ppt is in the current, possibly rotated, UCS; Insert converts it to world.
            blockref = Insert(blockname, ppt, 1, 0)

            If Not blockref Is Nothing Then

                blockref.Color = c

                ' The reference is exploded into separate entities; each circle with thickness is
                ' moved along UCS Y by (yoffset - thickness) / 2 and given thickness yoffset, e.g.
                ' thickness 10 with yoffset 30 moves by 10. The reference and, if no longer used,
                ' its definition are then deleted so only the stretched pieces remain.
                If yoffset > 0 Then
                    aux = blockref.Explode

                    j = UBound(aux)
                    While j >= 0
                        Select Case aux(j).ObjectName
                            Case "AcDbCircle"
                                ent = aux(j)
                                If ent.Thickness > 0 Then
                                    ppt = ThisDrawing.Utility.TranslateCoordinates(ent.Center, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS, 0)
                                    ppt(1) += (yoffset - ent.Thickness) / 2
                                    ppt = ThisDrawing.Utility.TranslateCoordinates(ppt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
                                    ent.Center = ppt
                                    ent.Thickness = yoffset
                                    ent.Color = c
                                End If
                        End Select
                        j -= 1
                    End While

                    ' blockname takes the reference's name here, so the KH_hol4 branch below
                    ' cannot run after stretching.
                    blockname = blockref.Name
                    blockref.Delete()
                    On Error Resume Next
                    ThisDrawing.Blocks.Item(blockname).Delete()
                    On Error GoTo 0

                End If

            End If

            If blockname = "KH_hol4" Then

                ' Integer division: Run.CurrentRun(2) = 3500 gives factor 3.
                factor = Run.CurrentRun(2) \ 1000

                If factor > 1 Then

                    j = 0 'currently not used but kept for future use

                    ' Offsets are along UCS Y; a zero keeps the original in place, and the first
                    ' nonzero moves the original, with later copies made from that moved position.
                    ' Factor 2 ends at -3 and +3, factor 3 at 0, -6 and +6, factor 4 at -9, -3, 3
                    ' and 9.
                    Select Case factor
                        Case 2
                            xao = New Object() {-3, 6}
                        Case 3
                            xao = New Object() {0, -6 - j, 6 + j}
                        Case 4
                            xao = New Object() {-3, 6, -6 - j, 12 + j}
                        Case 5
                            xao = New Object() {0, -6 - j, 6 + j, -12 - j, 12 + j}
                    End Select

                    For i = 0 To factor - 1
                        If xao(i) <> 0 Then

                            If i > 0 Then
                                aux = polyface.Copy
                            Else
                                aux = polyface
                            End If

                            ppt = PT000.Clone
                            ppt(1) = xao(i)
                            ' ppt starts as a copy of PT000 with its Y set to the offset and is
                            ' converted as a direction (-1), so Move from PT000 to it shifts by
                            ' that amount in world.
                            ppt = ThisDrawing.Utility.TranslateCoordinates(ppt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)
                            aux.Move(PT000, ppt)

                            If Not blockref Is Nothing Then

                                If i > 0 Then
                                    aux = blockref.Copy
                                Else
                                    aux = blockref
                                End If

                                aux.Move(PT000, ppt)

                            End If

                        End If
                    Next

                End If

            End If

            ' Undoes the UCS turn pushed by the side cases and by the rotated end case (p = 5).
            If (p > 1) Then
                UCS("POP", Nothing, Nothing, Nothing)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Asks the user to pick one entity; on success sets ent to its COM object and pt to the picked
    ''' point and returns True, while cancel or any error returns False with ent and pt unchanged.
    ''' </summary>
    Public Function GetEntity(ByRef ent As AcadEntity, ByRef pt As Object, ByVal txt As String) As Boolean

        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

        On Error GoTo L0
        Dim res As Autodesk.AutoCAD.EditorInput.PromptEntityResult = ed.GetEntity(txt)

        If res.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then

            ' OldIdPtr links the managed ObjectId to the COM object lookup.
            ent = ThisDrawing.ObjectIdToObject(res.ObjectId.OldIdPtr)

            pt = PT000.Clone
            pt(0) = res.PickedPoint.X
            pt(1) = res.PickedPoint.Y
            pt(2) = res.PickedPoint.Z

            Return True

        End If

L0:     Return False

    End Function

    ''' <summary>
    ''' Asks for a point, drawing a rubber band from base when one is given, and returns it in world
    ''' coordinates, or Nothing on cancel or error.
    ''' </summary>
    Public Function GetPoint(ByRef base As Object, ByVal txt As String) As Object

        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

        Dim pt(2) As Double

        On Error GoTo L0
        Dim opt As New Autodesk.AutoCAD.EditorInput.PromptPointOptions(txt)
        opt.UseBasePoint = (Not base Is Nothing)

        If opt.UseBasePoint Then
            ' base must be a Double() in current UCS coordinates, which is why Get3DStart converts
            ' its base points to UCS first.
            opt.BasePoint = New Autodesk.AutoCAD.Geometry.Point3d(CType(base, Double()))
        End If

        Dim res As Autodesk.AutoCAD.EditorInput.PromptPointResult = ed.GetPoint(opt)

        If res.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            pt = PT000.Clone
            pt(0) = res.Value.X
            pt(1) = res.Value.Y
            pt(2) = res.Value.Z
            ' The editor returns the pick in the current UCS; it is converted so every caller gets
            ' world coordinates.
            pt = ThisDrawing.Utility.TranslateCoordinates(pt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, 0)
            Return pt
        End If

L0:     Return Nothing

    End Function

    ''' <summary>
    ''' Prompts for text and returns it, or Nothing when the prompt is cancelled or raises.
    ''' </summary>
    Public Function GetString(ByVal prompt As String) As String

        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

        On Error GoTo L0
        Dim res As Autodesk.AutoCAD.EditorInput.PromptResult = ed.GetString(prompt)

        If res.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            Return res.StringResult
        End If

L0:     Return Nothing

    End Function

End Module
