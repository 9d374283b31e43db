' Helper routines over the AutoCAD COM and editor APIs: xrecord storage in a named drawing
' dictionary, filtered selection sets, a stack-based UCS manipulator, block insertion, a box-mesh
' builder and prompts that return world points. Xrecords are keyed as group_name. AddXRecord,
' DelXRecord, GetXRecord and ModifyXRecord go through GetXRec to find or create an entry and
' through SetXRec to write it, and element 0 of the caller's record array holds the entry name.
' GetEntities builds a filter for SelectionSet and then drops entities whose attributes do not
' match. Get3DStart, MakeBox and Insert work in the current UCS and rely on UCS, whose 30-entry
' stack lives in static storage, so every PUSH must be matched by a POP or FORGET.
Option Strict Off
Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Module ToolsACAD
   'XRecord Function Return
   Public Const XREC_OK As Short = 0
   ''' <summary>
   ''' Return codes of the xrecord functions; XREC_FAIL is the starting result in each of them, so
   ''' an error or invalid argument that stops one leaves this value.
   ''' </summary>
   Public Const XREC_FAIL As Short = 1
   Public Const XREC_EXIST As Short = 2
   Public Const XREC_NEXIST As Short = 3
   Public Const XREC_NAME As Short = 4

   'GET3DSTART
   Public Const ST_AUTO As Short = 1
   ''' <summary>
   ''' Bit flags for the mode of Get3DStart, combined with Or and tested with And.
   ''' </summary>
   Public Const ST_TAPOFF As Short = 2
   Public Const ST_90 As Short = 4
   Public Const ST_FLEX As Short = 8

   ''' <summary>
   ''' These three make Get3DStart ask for a third point; ST_FLOOR also adds text to the second
   ''' prompt and supplies a default X point when reading it raises an error.
   ''' </summary>
   Public Const ST_N As Short = 16
   Public Const ST_FLOOR As Short = 32
   Public Const ST_Z As Short = 64

   '......................................................................
   '    FUNCTION NAME:  GETXREC()                       
   '......................................................................
   '    FUNCTION LOGIC:
   '        This function search and optionally add a XRecord to a drawing
   '        given group name and XRecord name ... internal USE ONLY!
   '
   '    FUNCTION PARAMETERS:
   '        GROUP   string (" "),group XRecord name
   '        NAME    string (" "),XRec name
   '        MODE    integer,function mode
   '
   '    FUNCTION RETURNS:
   '       AcadXRecord object (AutoCAD V14)
   '
   '......................................................................
   Private Function GetXRec(ByRef group As String, ByRef name As String, ByRef mode As Short) As AcadXRecord
      ' Enumeration cursor kept between calls and shared by every caller: an index into the
      ' dictionary's items that mode 10 uses. _FIRST resets it to 0, and _NEXT moves it one past
      ' the last hit before searching.
      Static iName As Short

      'Initialize function variables.
      Dim xDict As AcadDictionary
      Dim sXName As String
      Dim sName As String
      Dim nLen As Short

      Dim matchname As Boolean

      ' group and name are ByRef, so trimming also changes the caller's strings; an empty group or
      ' name returns Nothing.
      group = Trim(group)
      name = Trim(name)
      If group = "" Or name = "" Then Exit Function
      ' Mode 0 looks up, mode 1 looks up and creates the dictionary and entry when missing, and
      ' mode 10 enumerates. The three keywords are accepted only in mode 10 and other names only
      ' outside it, otherwise Nothing is returned. Example: group G and name N1 give the key G_N1,
      ' while mode 10 matches the prefix G_.
      matchname = (name = "_FIRST") Or (name = "_NEXT") Or (name = "_CURRENT")

      If mode <> 10 Then
         If matchname Then
            Exit Function
         Else
            sXName = group & "_" & name
         End If
      Else
         If Not matchname Then Exit Function
         sXName = group & "_"
      End If

      ' Item raises an error when the dictionary is absent, so errors are ignored and xDict stays
      ' Nothing; only mode 1 then adds it.
      On Error Resume Next
      xDict = ThisDrawing.Dictionaries.Item("GaltaZo")
      On Error GoTo 0
      If xDict Is Nothing Then
         If mode <> 1 Then Exit Function
         xDict = ThisDrawing.Dictionaries.Add("GaltaZo")
      End If

        If mode <> 10 Then
            On Error Resume Next
            ' A missing key raises inside GetObject and leaves the result Nothing, so the error is
            ' ignored here and only mode 1 creates the entry.
            GetXRec = xDict.GetObject(sXName)
            On Error GoTo 0
            If GetXRec Is Nothing Then
                If mode <> 1 Then Exit Function
                GetXRec = xDict.AddXRecord(sXName)
            End If
        Else
            ' _FIRST restarts at item 0 and _NEXT steps past the previous hit. _CURRENT tests only
            ' the item at the cursor and stops there instead of scanning on when that item does
            ' not match.
            If name = "_FIRST" Or iName < 0 Then
                iName = 0
            End If
            If name = "_NEXT" Then iName += 1
            nLen = Len(sXName)
            Do While iName < xDict.Count
                sName = ""
                On Error Resume Next
                ' The name read is guarded, so an item whose name cannot be read counts as a
                ' mismatch.
                sName = xDict.Item(iName).name
                On Error GoTo 0
                If Left(sName, nLen) = sXName Then
                    GetXRec = xDict.Item(iName)
                    ' The part of the key after the group prefix is passed back through name (key
                    ' G_N1 with prefix G_ returns N1), and the cursor stays on the hit.
                    name = Mid(sName, nLen + 1)
                    Exit Do
                End If
                If name = "_CURRENT" Then Exit Do
                iName += 1
            Loop
        End If

    End Function
    '......................................................................
   '    FUNCTION NAME:  SETXREC()                       
   '......................................................................
   '    FUNCTION LOGIC:
   '        This function modify a XRecord in a drawing
   '        given AcadXRecord object and a record array ... internal USE ONLY!
   '
   '    FUNCTION PARAMETERS:
   '        XRECORD AcadXRecord object (AutoCAD V14)
   '        REC     Variant (),record array to be set
   '
   '    FUNCTION RETURNS:
   '       TRUE if function succeeded , FALSE if function failed.
   '
   '......................................................................
    Private Function SetXRec(ByRef xrecord As AcadXRecord, ByRef rec As Object) As Boolean
        Dim vDataType() As Short
        Dim vData() As Object
        Dim max As Short
        Dim i As Short

        ' rec must be an Object array whose element 0 is the entry name. Only elements 1 to UBound
        ' are written, so an array holding just the name writes nothing and returns False.
        SetXRec = False
        If xrecord Is Nothing Then Exit Function
        If VarType(rec) <> (vbObject + vbArray) Then Exit Function

        max = UBound(rec, 1) - 1

        If max >= 0 Then
            ReDim vDataType(max)
            ReDim vData(max)
            For i = 0 To max
                ' Each value gets a group code by its VarType: String 1, Byte 170, Short 60,
                ' Integer 90 and Double 140. Example: {"N1", "A", 3.5} gives codes {1, 140} and
                ' data {"A", 3.5}.
                Select Case VarType(rec(i + 1))
                    Case vbString
                        vDataType(i) = 1
                    Case vbByte
                        vDataType(i) = 170
                    Case VariantType.Short
                        vDataType(i) = 60
                    Case vbInteger
                        vDataType(i) = 90
                    Case vbDouble
                        vDataType(i) = 140
                    Case Else
                        vDataType(i) = 175
                End Select
                ' Any other type is written under code 175 with a fixed byte value in its place,
                ' so its own content is not stored.
                If vDataType(i) <> 175 Then
                    vData(i) = rec(i + 1)
                Else
                    vData(i) = CByte(63)
                End If
            Next
            ' If SetXRecordData raises, control jumps to the end with the result still False.
            On Error GoTo SetXRecError
            xrecord.SetXRecordData(vDataType, vData)
            SetXRec = True
        End If

SetXRecError:

    End Function

    '......................................................................
    '    FUNCTION NAME:  ADDXRECORD()                       
    '......................................................................
    '    FUNCTION LOGIC:
    '        This function add a XRecord in a drawing
    '
    '    FUNCTION PARAMETERS:
    '        GROUP   string (" "),group XRecord name
    '        NAME    string     , entry name
    '        REC     Variant (),record array to be added
    '
    '    FUNCTION RETURNS:
    '       XREC_OK
    '       XREC_FAIL
    '       XREC_EXIST
    '       XREC_NAME
    '      1) the xrecord must have at least 1 element named the same as the NAME
    '         else return XREC_NAME
    '      2) the xrecord must not exist, else return XREC_EXIST
    '      3) the xrecord is added
    '......................................................................
    Public Function AddXRecord(ByRef group As String, ByRef name As String, ByRef rec As Object) As Short
        Dim xrecord As AcadXRecord
        AddXRecord = XREC_FAIL
        On Error GoTo AddXRecError
        ' Reading rec(0) on a non-array raises and lands on the handler with XREC_FAIL. The mode 0
        ' lookup keeps an existing entry from being overwritten, and mode 1 creates the entry only
        ' when it is absent.
        If rec(0) <> name Then
            AddXRecord = XREC_NAME
        Else
            xrecord = GetXRec(group, name, 0)
            If xrecord IsNot Nothing Then
                AddXRecord = XREC_EXIST
            Else
                xrecord = GetXRec(group, name, 1)
                If SetXRec(xrecord, rec) Then AddXRecord = XREC_OK
            End If
        End If
AddXRecError:
    End Function

    '......................................................................
    '    FUNCTION NAME:  DELXRECORD()                       
    '......................................................................
    '    FUNCTION LOGIC:
    '        This function delete a XRecord in a drawing
    '
    '    FUNCTION PARAMETERS:
    '        GROUP   string (" "),group XRecord name
    '        NAME    string     , entry name
    '
    '    FUNCTION RETURNS:
    '       XREC_OK
    '       XREC_FAIL
    '       XREC_NEXIST
    '......................................................................
    Public Function DelXRecord(ByRef group As String, ByRef name As String) As Short
        Dim xrecord As AcadXRecord
        DelXRecord = XREC_FAIL
        On Error GoTo DelXRecError
        ' Only exact names are looked up here; the enumeration keywords make GetXRec return
        ' Nothing and so give XREC_NEXIST.
        xrecord = GetXRec(group, name, 0)
        If xrecord Is Nothing Then
            DelXRecord = XREC_NEXIST
        Else
            xrecord.Delete()
            DelXRecord = XREC_OK
        End If
DelXRecError:
    End Function

    '......................................................................
    '    FUNCTION NAME:  GETXRECORD()                       
    '......................................................................
    '    FUNCTION LOGIC:
    '        This function returns a record array corresponding to a XRecord
    '
    '    FUNCTION PARAMETERS:
    '        GROUP   string (" "),group XRecord name
    '        NAME    string   xrecord entry name or "_FIRST","_NEXT","_CURRENT"
    '                         (pass back the real name)
    '        REC     Variant (),pointer of first element of record (see MODIFYXRECORD)
    '
    '    FUNCTION RETURNS:
    '       XREC_OK
    '       XREC_FAIL
    '       XREC_NEXIST
    '......................................................................
    Public Function GetXRecord(ByRef group As String, ByRef name As String, ByRef rec As Object) As Short
        Dim xrecord As AcadXRecord

        Dim vDataType As Object
        Dim vData As Object

        Dim item As Short

        GetXRecord = XREC_FAIL

        On Error GoTo GetXRecError
        ' Only "_FIRST", "_NEXT" and "_CURRENT" enumerate; any other name is an exact lookup.
        If name = "_FIRST" Or name = "_NEXT" Or name = "_CURRENT" Then
            ' Mode 10 rewrites name with the real entry name it found, and rec(0) reports that
            ' name below.
            xrecord = GetXRec(group, name, 10)
        Else
            xrecord = GetXRec(group, name, 0)
        End If
        If xrecord Is Nothing Then
            GetXRecord = XREC_NEXIST
        Else
            ' GetXRecordData fills codes and values through its Variant arguments. Only an array
            ' of values counts as success, so an entry without data leaves XREC_FAIL.
            xrecord.GetXRecordData(vDataType, vData)
            If (VarType(vData) And vbArray) = vbArray Then
                item = UBound(vData, 1) + 1
                rec = vData
                ' The record is rebuilt one slot longer than the data, with values shifted up by
                ' one, the inverse of SetXRec: data {"A", 3.5} becomes {name, "A", 3.5}.
                rec = New Object(item) {}
                Do While item > 0
                    rec(item) = vData(item - 1)
                    item -= 1
                Loop
                rec(0) = name
                GetXRecord = XREC_OK
            End If
        End If
GetXRecError:

    End Function

    '......................................................................
    '    FUNCTION NAME:  MODIFYXRECORD()                       
    '......................................................................
    '    FUNCTION LOGIC:
    '        This function modify a record array corresponding to a XRecord
    '
    '    FUNCTION PARAMETERS:
    '        GROUP   string (" "),group XRecord name
    '        NAME    string   xrecord entry name
    '        REC     Variant (),pointer of first element of record
    '                           vbShort is integer
    '                           vbInteger is long
    '                           vbByte means the item is a color value
    '                           (REC(0) must be entry name)
    '
    '    FUNCTION RETURNS:
    '       XREC_OK
    '       XREC_FAIL
    '       XREC_NEXIST
    '       XREC_EXIST   if name changed and exist
    '
    '......................................................................
   Public Function ModifyXRecord(ByRef group As String, ByRef name As String, ByRef rec As Object) As Short
      Dim xrecord As AcadXRecord

      Dim xr1 As AcadXRecord
      Dim nname As String


        ModifyXRecord = XREC_FAIL

        On Error GoTo ModifyXRecError

        ' search for the existing record
        xrecord = GetXRec(group, name, 0)
        If xrecord Is Nothing Then
            ModifyXRecord = XREC_NEXIST
        Else
            ' if name changed, search for an existing record of the same name
            nname = rec(0)
            ' When rec(0) names a different entry, the data is written to a new entry under that
            ' name, and the old entry is deleted only after the write succeeds. An existing target
            ' gives XREC_EXIST and leaves both entries as they were.
            If nname <> name Then
                xr1 = xrecord
                xrecord = GetXRec(group, nname, 0)
                If Not xrecord Is Nothing Then
                    ' Clearing xrecord keeps the cleanup below from deleting the entry that
                    ' already existed under the new name.
                    xrecord = Nothing
                    ModifyXRecord = XREC_EXIST
                    GoTo ModifyXRecError
                End If
                xrecord = GetXRec(group, nname, 1)
            End If
            If SetXRec(xrecord, rec) Then
                If xr1 IsNot Nothing And xrecord IsNot Nothing Then
                    'delete the record if name changed
                    xr1.Delete()
                    xr1 = Nothing
                End If
                ModifyXRecord = XREC_OK
            End If
        End If
ModifyXRecError:
        ' Cleanup for a failed rename: xr1 set means a rename was attempted, and a non-Nothing
        ' xrecord is the newly created entry. That entry is removed so the old one remains the
        ' only copy.
        If ModifyXRecord <> XREC_OK And xr1 IsNot Nothing And xrecord IsNot Nothing Then xrecord.Delete()

    End Function

    ''' <summary> Return the selection Set </summary>
    Public Function SelectionSet(ByRef name As String, ByRef filter As Object, ByRef bsel As Boolean) As AcadSelectionSet

        Dim sset As AcadSelectionSet
        Dim color() As Object
        Dim crit() As Short

        Dim index As Short
        Dim offset As Short

        Dim mode As Short

        ' LAST selects the most recently created object; any other name selects the whole drawing
        ' when not picking on screen. The empty name, ALL and LAST all map to one shared set name,
        ' so each such call replaces the previous set.
        mode = AcSelect.acSelectionSetAll
        If name = "LAST" Then mode = AcSelect.acSelectionSetLast

        If name = "" Or name = "ALL" Or name = "LAST" Then
            name = "CanCADsset"
        End If

        ' filter is a flat array of code/value pairs split into the two parallel arrays that
        ' Select expects. Example: {0, "INSERT", 2, "RunLabel"} has UBound 3, so offset is
        ' (3+1)/2-1 = 1, crit is {0, 2} and color is {"INSERT", "RunLabel"}. Anything other than
        ' an Object array means no filter.
        If VarType(filter) = (vbObject + vbArray) Then

            offset = ((UBound(filter, 1) + 1) / 2) - 1
            ReDim crit(offset)
            ReDim color(offset)

            For index = 0 To offset
                crit(index) = filter(index * 2)
                color(index) = filter(index * 2 + 1)
            Next index
        Else
            offset = -1
        End If

        ' A set with the same name is deleted first, because adding a duplicate name fails; the
        ' lookup error raised when no such set exists is ignored.
        On Error Resume Next
        sset = ThisDrawing.SelectionSets.Item(name)
        On Error GoTo 0
        If Not sset Is Nothing Then sset.Delete() ' delete the selection previously made

        sset = ThisDrawing.SelectionSets.Add(name)

        If offset >= 0 Then
            ' bsel lets the user pick, with the filter still applied; otherwise mode chooses
            ' between all objects and the last one.
            If bsel Then
                sset.SelectOnScreen(crit, color)
            Else
                sset.Select(CType(mode, AcSelect), , , crit, color)
            End If
        Else
            If bsel Then
                sset.SelectOnScreen()
            Else
                sset.Select(CType(mode, AcSelect))
            End If
        End If

        Return sset
    End Function

    ''' <summary> Return the selection set </summary>
    Public Function GetEntities(ByRef name As String, ByRef typ As String) As AcadSelectionSet

        ' typ : LABEL BOM DEV DEVLABEL DEVSUPP (suffix sel to select on screen)
        Dim sset As AcadSelectionSet = Nothing
        Dim filter As Object = Nothing
        Dim attr As Object = Nothing
        Dim terminate As Boolean = False
        Dim nobj As AcadEntity
        Dim obj() As AcadEntity = Nothing
        Dim x As Boolean = False
        Dim attrib As Object
        Dim index As Short
        Dim attnum As Short
        Dim item As Short
        Dim pname As Boolean = False
        Dim CurLayer As String

        ' typ is ByRef, so removing the suffix also changes the caller's string; the suffix
        ' switches SelectionSet to on-screen picking.
        If Right(typ, 3) = "sel" Then
            terminate = True
            typ = Left(typ, Len(typ) - 3)
        End If

        ' Each type filters block inserts by entity type (code 0) and block-name pattern (code 2),
        ' and may set attr as tag/value pairs checked afterwards. A name starting with H: checks
        ' the DEV tag against the rest (H:12 gives {"DEV", "12"}); otherwise the RUN tag must
        ' equal name. An unknown typ leaves filter Nothing, and the result is Nothing.
        Select Case typ
            Case "DEV"
                filter = {0, "INSERT", 2, "`*D*"}
                attr = {"RUN", name}
            Case "LABEL"
                filter = {0, "INSERT", 2, "RunLabel"}
                If name = "" Then Exit Select
                attr = {"RUN", name}
            Case "BOM"
                ' BOM builds the block-name pattern from name, an empty name matching every name
                ' starting with BOM_, and sets no attribute check.
                If name = "" Then
                    CurLayer = "BOM_*"
                Else
                    CurLayer = "BOM_" & name
                End If
                filter = {0, "INSERT", 2, CurLayer}
            Case "DEVLABEL"
                filter = {0, "INSERT", 2, "`*L*"}
                ' pname makes the check use the constant attributes of the block definition
                ' instead of the insert's own attributes.
                pname = True
                If Left(name, 2) = "H:" Then
                    attr = {"DEV", Mid(name, 3)}
                Else
                    attr = {"RUN", name}
                End If
            Case "DEVSUPP"
                filter = {0, "INSERT", 2, "`*S*"}
                pname = True
                If Left(name, 2) = "H:" Then
                    attr = {"DEV", Mid(name, 3)}
                Else
                    attr = {"RUN", name}
                End If
        End Select
        If Not (filter Is Nothing) Then
            sset = SelectionSet("", filter, terminate)

            ' Entities that fail any pair are collected in obj and removed only after the loop, so
            ' the set is not changed while it is being enumerated. A pair with an empty value
            ' needs only the tag to be present.
            If Not (attr Is Nothing Or sset.Count = 0) Then
                ReDim obj(sset.Count - 1)
                item = 0
                For Each nobj In sset
                    If pname Then
                        attrib = nobj.GetConstantAttributes
                    Else
                        attrib = nobj.GetAttributes
                    End If
                    ' Pairs are read from the last one back. For each pair, the inner loop leaves
                    ' index on the matching attribute, or at -1 when no attribute has that tag and
                    ' value, and -1 rejects the entity at once.
                    For attnum = UBound(attr, 1) - 1 To 0 Step -2
                        For index = UBound(attrib, 1) To 0 Step -1
                            If attrib(index).TagString = attr(attnum) Then
                                If attr(attnum + 1) = "" OrElse attrib(index).TextString = attr(attnum + 1) Then Exit For
                            End If
                        Next
                        If index < 0 Then
                            obj(item) = nobj
                            item = item + 1
                            Exit For
                        End If
                    Next
                Next
                If item > 0 Then
                    ' obj was sized for the whole set; trimming it to the rejects found keeps
                    ' empty slots out of RemoveItems.
                    ReDim Preserve obj(item - 1)
                    sset.RemoveItems(obj)
                End If
            End If
        End If
        ' An empty set, whether after filtering or from the start, is reported as Nothing.
        If Not sset Is Nothing Then
            If sset.Count > 0 Then
                x = True
            End If
        End If

        If x Then
            Return sset
        Else
            Return Nothing
        End If

    End Function

   ''' <summary>
   ''' Returns True once orig, x and y hold an origin and two axis points in world coordinates, and
   ''' restores the system variables it changed. mode is an Or of ST_ flags: ST_AUTO and ST_TAPOFF
   ''' try to take the axes from a snap block nested in a nearby device insert, with ST_AUTO
   ''' returning at once when one is found; ST_90 rebuilds the axes; ST_N, ST_FLOOR and ST_Z ask for
   ''' a third point. Run.KVar records whether the snap used was DEVSNAP1.
   ''' </summary>
   Public Function Get3DStart(ByRef orig As Object, ByRef x As Object, ByRef y As Object, ByRef mode As Short) As Boolean
        'get the 3D start point and optionally the X vector and/or the Y vector.

        Dim pt(2) As Double
        Dim orth As Object
        Dim osm As Object
        Dim ucsicon As Object
        Dim blipmode As Object
        Dim j As Object
        Dim k As Object
        Dim pk As Boolean
        Dim msg As String

        Dim sset As AcadSelectionSet

        Dim ent As AcadEntity
        Dim entlay As AcadBlockReference
        Dim bloc As AcadBlock
        Dim nent As AcadEntity
        Dim em As AcadBlockReference
        Dim rot As Double
        Dim c As Object


        Dim pow As Short = 0
        Dim devsnap1 As Boolean = False
        Dim Retmode As Boolean = False

        On Error GoTo Get3DError
        ' Each system variable is read before it is changed so the cleanup can restore it;
        ' CMDECHO, OSMODE and BLIPMODE are written back only if they were read as Short.
        orth = ThisDrawing.GetVariable("CMDECHO")
        ThisDrawing.SetVariable("CMDECHO", 0)

        osm = ThisDrawing.GetVariable("OSMODE")
        ucsicon = ThisDrawing.GetVariable("UCSICON")
        blipmode = ThisDrawing.GetVariable("BLIPMODE")
        ThisDrawing.SetVariable("BLIPMODE", 0)

        pk = False

        If mode And ST_FLEX Then
            msg = Language.GetMsg(10005)
        Else
            msg = Language.GetMsg(10001)
        End If

        ' OSMODE is set to 4 alone, or to the user's bits Or 4 when ST_N or ST_FLOOR is set.
        If (mode And (ST_N Or ST_FLOOR)) = 0 Then
            j = 4
        Else
            j = osm Or 4
        End If
        ThisDrawing.SetVariable("OSMODE", j) ' snap point

        orig = GetPoint(Nothing, vbLf & msg & " ")

        ' Device inserts within 5100 units of the origin are searched for nested PLUGSNAP,
        ' DEVSNAP1 or DEVSNAP2 references lying at the picked point. A first snap within TooClosed
        ' sets pk and the axis vectors; a second one clears pk, so two coinciding snaps count as
        ' no snap.
        If mode And (ST_TAPOFF Or ST_AUTO) Then

            sset = GetEntities("", "DEV")

            If sset IsNot Nothing Then
                For Each ent In sset
                    entlay = CType(ent, AcadBlockReference)
                    If GetDistance(orig, CType(entlay.InsertionPoint, Double())) < 5100 Then
                        bloc = ThisDrawing.Blocks.Item(ent.name)
                        For Each nent In bloc
                            If nent.ObjectName = "AcDbBlockReference" Then
                                em = nent
                                msg = UCase(nent.name)
                                If msg = "PLUGSNAP" Or msg = "DEVSNAP1" Or msg = "DEVSNAP2" Then
                                    c = GetBlockRefCoord(entlay, em.InsertionPoint, False)
                                    If TooClosed(orig, c) Then
                                        If pk Then
                                            pk = False
                                            GoTo Get3DSkip
                                        Else
                                            pk = True

                                            rot = em.Rotation
                                            ' For ST_FLEX the axis is turned by pi so it points
                                            ' the opposite way.
                                            If mode And ST_FLEX Then
                                                rot = rot + 3.14159265358979
                                            End If
                                            ' Points 1000 units along the snap's rotation and 90
                                            ' degrees further, in the nested reference's OCS,
                                            ' become world vectors through the outer insert with
                                            ' bVector True. They carry direction only and are
                                            ' shifted by orig below.
                                            c = ThisDrawing.Utility.PolarPoint(PT000, rot, 1000)
                                            x = ThisDrawing.Utility.TranslateCoordinates(c, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, 0, em.Normal)
                                            x = GetBlockRefCoord(entlay, x, True)
                                            c = ThisDrawing.Utility.PolarPoint(PT000, rot + 1.570796326794895, 1000)
                                            y = ThisDrawing.Utility.TranslateCoordinates(c, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, 0, em.Normal)
                                            y = GetBlockRefCoord(entlay, y, True)
                                            GoTo Get3DSkip
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If

Get3DSkip:

            If pk Then
                If msg = "DEVSNAP1" Then devsnap1 = True
                ' The vectors become absolute points: orig (10, 20, 0) and an x vector of (1000,
                ' 0, 0) give x = (1010, 20, 0).
                x(0) = x(0) + orig(0)
                x(1) = x(1) + orig(1)
                x(2) = x(2) + orig(2)
                y(0) = y(0) + orig(0)
                y(1) = y(1) + orig(1)
                y(2) = y(2) + orig(2)
                ' ST_AUTO needs no more input, so Retmode is set and control goes straight to
                ' cleanup; no UCS has been pushed yet at that point.
                If mode And ST_AUTO Then
                    Retmode = True
                    GoTo Get3DSucceed2
                End If
                ' Otherwise the snap axes define a pushed UCS for the next prompts; pow counts
                ' pushes so the cleanup pops exactly that many.
                ThisDrawing.SetVariable("UCSICON", 0)
                UCS("PUSH+WCS", orig, x, y)
                pow = pow + 1
            End If
        End If

        ' Without a snap, ST_TAPOFF or ST_90 pushes a UCS moved to the origin. ST_90 then rebuilds
        ' the axes from the world positions of PT100 and PT001 taken in that UCS, used as the new
        ' X and Y axis points.
        If Not pk And (mode And (ST_TAPOFF Or ST_90)) <> 0 Then
            ThisDrawing.SetVariable("UCSICON", 0)
            UCS("PUSH+WCS", orig)  ' to define the X and Y vectors
            pow = pow + 1
            If mode And ST_90 Then
                x = ThisDrawing.Utility.TranslateCoordinates(PT100, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
                y = ThisDrawing.Utility.TranslateCoordinates(PT001, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
                UCS("WCS", , x, y)
            End If
        End If

        ' c is the origin in the current UCS, which is the form of base point GetPoint expects for
        ' its rubber band.
        c = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS)
        ThisDrawing.SetVariable("OSMODE", 0)

        msg = Language.GetMsg(10002)


        ' With ST_FLOOR, an error while reading the X point goes to Get3DNoPoint, which puts x
        ' 1000 units above orig in world Z.
        If mode And ST_FLOOR Then
            Format1(msg, Language.GetMsg(10006) & " ")
            On Error GoTo Get3DNoPoint
        Else
            Format1(msg, "")
        End If


        x = GetPoint(c, vbLf & msg & " ")

        ' Points within TooClosed of the origin give no direction, so they are refused and asked
        ' for again.
        While TooClosed(orig, x)
            ThisDrawing.Utility.Prompt(vbLf & Language.GetMsg(10003))
            x = GetPoint(c, vbLf & msg & " ")
        End While
Get3DNoPoint:
        If Err.Number <> 0 Then
            x = orig.Clone()
            x(2) = x(2) + 1000
            ' Resume clears the error and re-enters the label, where Err.Number is now 0, so the
            ' default is applied once.
            Resume Get3DNoPoint
        End If
        On Error GoTo Get3DError
        j = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS)

        k = ThisDrawing.Utility.TranslateCoordinates(x, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS)

        ' pt is x turned 90 degrees about j in the UCS XY plane: the offset (dx, dy) becomes (-dy,
        ' dx). Example: j (0, 0, 0) and k (10, 0, 5) give pt (0, 10, 0).
        pt(0) = j(0) - (k(1) - j(1))
        pt(1) = j(1) + (k(0) - j(0))
        pt(2) = j(2)
        ' When x lies straight above or below orig along UCS Z, dx and dy are 0 and pt equals j.
        ' pt is then put one unit along UCS Y, and c = False forces the third prompt.
        If TooClosed(pt, j) Then
            pt(0) = j(0)
            pt(1) = j(1) + 1
            pt(2) = j(2)
            c = False
        Else
            c = True
        End If

        y = ThisDrawing.Utility.TranslateCoordinates(pt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)

        ' The third point is asked for when the Y axis is undetermined or ST_N, ST_FLOOR or ST_Z
        ' is set; from here on pk means ST_FLOOR.
        If c = False Or (mode And (ST_N Or ST_FLOOR Or ST_Z)) <> 0 Then
            pk = (mode And ST_FLOOR) <> 0
            ThisDrawing.SetVariable("UCSICON", 0)
            UCS("PUSH+WCS", orig, x, y) ' to define the Y vector

            pow = pow + 1
            UCS("", , PT010, PT001)


            c = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS)
            If mode And ST_Z Then
                msg = Language.GetMsg(10002)
                Format1(msg, "")
            ElseIf pk Then
                msg = Language.GetMsg(10007)
            Else
                msg = Language.GetMsg(10004)
            End If
            y = GetPoint(c, vbLf & msg & " ")
            While TooClosed(orig, y)
                ThisDrawing.Utility.Prompt(vbLf & Language.GetMsg(10003))
                y = GetPoint(c, vbLf & msg & " ")
            End While

            ' A rotation about the new X axis, in radians, is chosen by the first two characters
            ' of Run.CurrentRun(1) and by ST_FLOOR; for example KS without ST_FLOOR gives -pi/2.
            Select Case Left(Run.CurrentRun(1), 2)
                Case "KH"
                    If pk Then c = (1.570796326794895) Else c = (0)
                Case "KT"
                    If pk Then c = (-1.570796326794895) Else c = (0)
                Case "KV", "KR"
                    If pk Then c = (1.570796326794895) Else c = (3.14159265358979)
                Case "KS"
                    If pk Then c = 0 Else c = (-1.570796326794895)
            End Select

            ' The axes are rebuilt from x and y in world coordinates and then turned about X by c
            ' unless ST_Z is set; c goes in the y argument, which UCS reads as radians. y is then
            ' read back as the world position of PT010 in that UCS.
            UCS("WCS", , x, y)
            If (mode And ST_Z) = 0 Then
                UCS("ROTX", , , c)
            End If
            y = ThisDrawing.Utility.TranslateCoordinates(PT010, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)

        End If
        Retmode = True
Get3DSucceed2:
Get3DError:
        ' Reached on success, on the ST_AUTO shortcut and on any error. Every pushed UCS is popped
        ' before the variables are restored, so the caller's UCS is back in place.
        While pow > 0
            UCS("POP")
            pow = pow - 1
        End While

        On Error Resume Next

        ' UCSICON is clamped to 3 before it is written back.
        If ucsicon > 3 Then ucsicon = 3
        If VarType(blipmode) = VariantType.Short Then ThisDrawing.SetVariable("BLIPMODE", blipmode)
        If VarType(osm) = VariantType.Short Then ThisDrawing.SetVariable("OSMODE", osm) ' snap point
        ThisDrawing.SetVariable("UCSICON", ucsicon)
        If VarType(orth) = VariantType.Short Then ThisDrawing.SetVariable("CMDECHO", orth)

        On Error GoTo 0

        Run.KVar = devsnap1
        Return Retmode
    End Function

   ''' <summary>
   ''' Maps a point from block-definition coordinates to world: subtract the block origin, scale
   ''' each axis, rotate by the insert's rotation, convert from the insert's OCS and add the
   ''' insertion point. With bVector the origin and insertion point are skipped, so only direction
   ''' and scale apply. Example: origin (0,0,0), point (10,0,0), X scale 2, rotation pi/2, normal
   ''' along Z and insertion (100,50,0) give (100,70,0).
   ''' </summary>
   Public Function GetBlockRefCoord(ByVal blref As AcadBlockReference, ByVal ptin As Double(), Optional ByVal bVector As Boolean = False) As Double()
      'transform a point (or a vector) of the block definition to world coordinates

      Dim pt(2) As Double
      Dim sng As Double
      Dim N(2) As Double
      Dim m As AcadBlock

      m = ThisDrawing.Blocks.Item(blref.Name)
      ' Clone keeps the subtraction below from changing the caller's array.
      pt = CType(ptin.Clone, Double())
      If Not bVector Then
         pt(0) = pt(0) - m.Origin(0)
         pt(1) = pt(1) - m.Origin(1)
         pt(2) = pt(2) - m.Origin(2)
      End If
      sng = blref.Rotation
      N(0) = blref.XEffectiveScaleFactor * pt(0) * Math.Cos(sng) - blref.YEffectiveScaleFactor * pt(1) * Math.Sin(sng)
      N(1) = blref.XEffectiveScaleFactor * pt(0) * Math.Sin(sng) + blref.YEffectiveScaleFactor * pt(1) * Math.Cos(sng)
      N(2) = blref.ZEffectiveScaleFactor * pt(2)
      N = CType(ThisDrawing.Utility.TranslateCoordinates(N, AcCoordinateSystem.acOCS, AcCoordinateSystem.acWorld, 0, blref.Normal), Double())
      If Not bVector Then
         N(0) = N(0) + blref.InsertionPoint(0)
         N(1) = N(1) + blref.InsertionPoint(1)
         N(2) = N(2) + blref.InsertionPoint(2)
      End If
      GetBlockRefCoord = N

   End Function

   ''' <summary>
   ''' Returns the active UCS object. When reading ActiveUCS raises, the current axes are recovered
   ''' by coordinate translation and saved as a UCS named _Active1, replacing any earlier one of
   ''' that name, so callers get an object whose vectors they can set.
   ''' </summary>
   Public Function GetUCS() As AcadUCS
      Dim u As AcadUCS
      Dim a, b, c As Object

      On Error Resume Next
      u = ThisDrawing.ActiveUCS
      If Err.Number <> 0 Then
         On Error GoTo 0
         b = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
         a = ThisDrawing.Utility.TranslateCoordinates(PT100, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
         c = ThisDrawing.Utility.TranslateCoordinates(PT010, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
         On Error Resume Next
         ThisDrawing.UserCoordinateSystems.Item("_Active1").Delete()
         On Error GoTo 0
         u = ThisDrawing.UserCoordinateSystems.Add(b, a, c, "_Active1")
      End If

      Return u

   End Function

   ''' <summary>
   ''' Applies a keyword to the current UCS and returns True on success. Keywords chain with +: POP
   ''' or POPUSH first, then PUSH, then FORGET, then TRANSX/Y/Z, ROTX/Y/Z, or an axis-setting UCS,
   ''' WCS or empty remainder. orig, x and y are points in the current UCS, or in world when the
   ''' remaining keyword is WCS.
   ''' </summary>
   Public Function UCS(ByRef kw As String, Optional ByRef orig As Object = Nothing, Optional ByRef x As Object = Nothing, Optional ByRef y As Object = Nothing) As Boolean


      ' kw = UCS, WCS, ROTX, ROTY, ROTZ, TRANSX, TRANSY, TRANSZ, PUSH+ORIG, PUSH+UCS, POP, FORGET
      Static buffer(29, 2, 2) As Double
      ' buffer holds up to 30 saved UCSs, each as rows for origin, X vector and Y vector; bufcount
      ' is the stack depth, kept between calls and shared by all callers.
      Static bufcount As Short


      Dim u As AcadUCS
      Dim o As AcadUCS
      Dim ok As Boolean = False

      Dim a As Object
      Dim b As Object
      Dim c As Object

      Dim zang As Double
      Dim vecty As Object

      Dim na As Object
      Dim nb As Object
      Dim nc As Object
      Dim index As Short
      Dim type As String

      ok = False
      ' RAZ empties the stack and reports whether it was already empty.
      If kw = "RAZ" Then
         ok = (bufcount = 0)
         bufcount = 0
      Else

         u = GetUCS()
         na = u.Origin
         nb = u.XVector
         nc = u.YVector

         ' a, b and c keep the UCS in force before this call, so PUSH can save it even after POP
         ' or later steps have changed na, nb and nc.
         a = na.clone ' orsave
         b = nb.clone ' xsave
         c = nc.clone ' ysave

         type = kw


         '@1>>>> POP
         If Left(type, 3) = "POP" Then
            If bufcount = 0 Then
               UCS = ok
               Exit Function

            End If

            bufcount = bufcount - 1

            For index = 0 To 2
               na(index) = buffer(bufcount, 0, index)
               nb(index) = buffer(bufcount, 1, index)
               nc(index) = buffer(bufcount, 2, index)
            Next index
            ' POPUSH swaps: the popped UCS becomes the target while a, b and c still hold the
            ' current one, which the PUSH step then saves, so the top two states trade places.
            ' Plain POP also copies the popped values into a, b and c and strips the POP+ prefix,
            ' so POP+WCS leaves WCS.
            If Left(kw, 6) = "POPUSH" Then
               type = Mid(type, 3)
            Else
               a = na
               b = nb
               c = nc
               type = Mid(type, 5)
            End If


         End If
         '@1>>>>> End POP
         '@1>>>>>> PUSH
         If Left(type, 4) = "PUSH" Then
            ' A full stack fails without changing the UCS. Mid(type, 6) strips PUSH+, so PUSH+WCS
            ' leaves WCS.
            If bufcount = 30 Then
               UCS = ok
               Exit Function

            End If
            For index = 0 To 2
               buffer(bufcount, 0, index) = a(index)
               buffer(bufcount, 1, index) = b(index)
               buffer(bufcount, 2, index) = c(index)
            Next index
            bufcount = bufcount + 1
            type = Mid(type, 6)
         End If
         ' FORGET drops the top entry without applying it.
         If Left(type, 6) = "FORGET" Then
            If bufcount > 0 Then
               bufcount = bufcount - 1
            End If
            type = Mid(type, 8)
         End If
         'PUSH + orig
         If orig Is Nothing And x Is Nothing And y Is Nothing Then
            ' A bare PUSH or FORGET with no arguments only touches the stack and returns True.
            If kw = "PUSH" Or kw = "FORGET" Then
               ok = True
               UCS = ok
               Exit Function
            End If
         End If
         ' Only a Double array sets the origin; under WCS it is taken as world, otherwise it is
         ' converted from the current UCS.
         If VarType(orig) = (vbDouble + vbArray) Then
            If type = "WCS" Then
               na = orig
            Else
               na = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
            End If
         End If
         '@1>>>> end PUSH + orig
         '@1>>>>> UCS with TRANSXX 
         If Left(type, 5) = "TRANS" Then
            ' TRANS takes a scalar distance in orig and moves the origin that far along the
            ' current UCS axis; TRANSX with 100 moves it 100 units along UCS X.
            If (VarType(orig) And vbArray) <> 0 Then
               UCS = ok
               Exit Function

            End If
            vecty = ThisDrawing.Utility.TranslateCoordinates(na, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS)
            Select Case type
               Case "TRANSX"
                  vecty(0) = vecty(0) + orig
               Case "TRANSY"
                  vecty(1) = vecty(1) + orig
               Case "TRANSZ"
                  vecty(2) = vecty(2) + orig
               Case Else
                  UCS = ok
                  Exit Function
            End Select
            na = ThisDrawing.Utility.TranslateCoordinates(vecty, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
         End If

         '@1>>>> UCS with ROTxx 
         If Left(type, 3) = "ROT" Then
            ' A number in x is an angle in degrees and a number in y an angle in radians, with x
            ' checked first; an angle of 0 leaves the axes as they are.
            If VarType(x) = VariantType.Short Or VarType(x) = VariantType.Integer Or VarType(x) = VariantType.Double Then
               zang = Deg2Rad(x)
            ElseIf VarType(y) = VariantType.Short Or VarType(y) = VariantType.Integer Or VarType(y) = VariantType.Double Then
               zang = y
            Else
               UCS = ok
               Exit Function
            End If
            If zang <> 0 Then

               ' The -1 flag makes TranslateCoordinates treat the value as a displacement, so the
               ' rotated vectors are converted without the origin. ROTX turns the Y vector in the
               ' UCS YZ plane, ROTY the X vector in the XZ plane, and ROTZ both vectors in the XY
               ' plane.
               vecty = ThisDrawing.Utility.PolarPoint(PT000, zang, 1)

               Select Case type
                  Case "ROTX"
                     nc(0) = 0
                     nc(1) = vecty(0)
                     nc(2) = vecty(1)
                     nc = ThisDrawing.Utility.TranslateCoordinates(nc, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)
                  Case "ROTY"
                     vecty = ThisDrawing.Utility.PolarPoint(PT000, zang, 1)
                     nb(0) = vecty(0)
                     nb(1) = 0
                     nb(2) = vecty(1)
                     nb = ThisDrawing.Utility.TranslateCoordinates(nb, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)

                  Case "ROTZ"
                     vecty = ThisDrawing.Utility.PolarPoint(PT000, zang, 1)
                     nb = ThisDrawing.Utility.TranslateCoordinates(vecty, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)
                     vecty = ThisDrawing.Utility.PolarPoint(PT000, zang + (1.570796326794895), 1)

                     nc = ThisDrawing.Utility.TranslateCoordinates(vecty, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)
                  Case Else
                     UCS = ok
                     Exit Function
               End Select
            End If

         End If
         '@1>>> Add the UCS
         If type = "" Or type = "UCS" Or type = "WCS" Then
            index = 0

            ' x and y here are points on the new X and Y axes, not vectors; index records that at
            ' least one was given.
            If VarType(x) = (vbDouble + vbArray) Then
               If type = "WCS" Then
                  nb = x
               Else
                  nb = ThisDrawing.Utility.TranslateCoordinates(x, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
               End If
               index = 1
            End If


            If VarType(y) = (vbDouble + vbArray) Then
               If type = "WCS" Then
                  nc = y
               Else
                  nc = ThisDrawing.Utility.TranslateCoordinates(y, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
               End If
               index = 1
            End If
            If index = 1 Then
               ' A temporary UCS built from the origin and axis points lets the library derive the
               ' X and Y vectors, which are read back before it is deleted; a failed Add returns
               ' False with no change.
               On Error Resume Next
               ThisDrawing.UserCoordinateSystems.Item("CanCADucs").Delete()
               o = ThisDrawing.UserCoordinateSystems.Add(na, nb, nc, "CanCADucs")

               On Error GoTo 0
               If o Is Nothing Then
                  UCS = ok
                  Exit Function
               Else
                  na = o.Origin
                  nb = o.XVector
                  nc = o.YVector
                  o.Delete()

               End If
            End If
         End If

         ' The vectors are written to the UCS object, and it is set active again so the change
         ' takes effect; any error skips to returning False.
         On Error GoTo UCS_abort
         u.Origin = na
         u.XVector = nb
         u.YVector = nc

         ThisDrawing.ActiveUCS = u
         On Error GoTo 0
         ok = True

      End If
UCS_abort:

      Return ok
   End Function

   ''' <summary>
   ''' Inserts a block file at orig, given in the current UCS, and returns the reference, or Nothing
   ''' on error. A name with the prefix BLOCK_ uses the rest as the path. Otherwise the folder under
   ''' CanCADdir &amp; "Blocks\" comes from the first two characters, and .dwg is added when absent:
   ''' KH_hol4 becomes Blocks\KH\KH_hol4.dwg.
   ''' </summary>
   Public Function Insert(ByRef file As String, ByVal orig As Object, ByVal z As Double, ByVal ang As Double) As AcadBlockReference
      Dim path As String
      Dim g As Boolean
      Dim p0 As Object
      Dim p1 As Object
      On Error GoTo InsertError
      If Left(file, 6) <> "BLOCK_" Then
         path = CanCADdir & "Blocks\"
         Select Case Left(file, 2)
            Case "KS", "KV", "KH", "KT", "KR"
               path = path & Left(file, 2) & "\"
            Case "A0", "A1", "A2", "A3", "A4"
               path = path & "Models\"
            Case Else
               path = path & "Common\"
         End Select
         path = path & file
         If UCase(Right(path, 4)) <> ".DWG" Then path = path & ".dwg"
      Else
         path = Mid(file, 7)
      End If

      orig = ThisDrawing.Utility.TranslateCoordinates(orig, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)

      g = False

      ' Paper space counts only when no floating model-space viewport is active.
      If ThisDrawing.ActiveSpace = AcActiveSpace.acPaperSpace AndAlso Not ThisDrawing.MSpace Then
         g = True
      End If


      If g Then
         ' In paper space z is the scale, divided by 25.4 when PaperUnits is 0, and ang goes
         ' straight to InsertBlock as radians.
         If ThisDrawing.PaperSpace.Layout.PaperUnits = 0 Then z = z / 25.4
         If (file <> "BOMLine") Or ang = 0 Then
            Insert = ThisDrawing.PaperSpace.InsertBlock(orig, path, z, z, 1, ang)
         Else
            ' BOMLine with a nonzero ang becomes an array insert: ang is passed as the row count,
            ' with one column, rows 6 units apart and rotation 0.
            Insert = ThisDrawing.PaperSpace.AddMInsertBlock(orig, path, z, z, 1, 0, ang, 1, 6, 0)
         End If
      Else
         Insert = ThisDrawing.ModelSpace.InsertBlock(orig, path, z, z, z, 0)
         p0 = ThisDrawing.Utility.TranslateCoordinates(PT000, AcCoordinateSystem.acOCS, AcCoordinateSystem.acUCS, 0, Insert.Normal)
         p1 = ThisDrawing.Utility.TranslateCoordinates(PT100, AcCoordinateSystem.acOCS, AcCoordinateSystem.acUCS, 0, Insert.Normal)

         ' In model space ang is in degrees. The direction of the block's OCS X axis, measured in
         ' the UCS, is subtracted so the block appears at ang within the UCS. Example: an OCS X
         ' axis at 30 degrees and ang 90 give a Rotation of 60 degrees, in radians.
         ang = (Deg2Rad(ang) - ThisDrawing.Utility.AngleFromXAxis(p0, p1))
         Insert.Rotation = ang
      End If
InsertError:


   End Function

   ''' <summary>
   ''' Draws a box as a 6 by 3 polygon mesh in model space from o in the current UCS: length l along
   ''' +X from o, width w and height h centred on o in Y and Z, and colour c. For runs starting with
   ''' KT, KH or KR and p &gt; 0, it also inserts a hole-pattern block on a face chosen by p. For
   ''' KH_hol4 it repeats the box and block side by side.
   ''' </summary>
   Public Sub MakeBox(ByRef o As Object, ByRef l As Object, ByRef w As Object, ByRef h As Object, ByRef c As Short, ByVal p As Short)
      Dim index As Short
      Dim PT As Object
      Dim v As Short
      Dim hole As Short = 0
      Dim nhole As Short
      Dim ncopy As Short
      Dim ptall(53) As Double
      Dim xmin, xmax, ymin, ymax, zmin, zmax As Double
      Dim pth As Object

      Dim en2 As Object

      PT = o.Clone

      xmin = o(0)
      xmax = o(0) + l
      ymin = o(1) - w / 2
      ymax = o(1) + w / 2
      zmin = o(2) - h / 2
      zmax = o(2) + h / 2

      ' Eighteen corner points, three values each, in mesh vertex order; each is converted to
      ' world and stored in ptall.
      pth = New Object() {xmax, ymin, zmax, xmax, ymin, zmin, xmax, ymin, zmin, xmin, ymin, zmax, xmin, ymin, zmin, xmin, ymin, zmin, xmin, ymax, zmax, xmin, ymax, zmin, xmin, ymin, zmin, xmax, ymax, zmax, xmax, ymax, zmin, xmax, ymin, zmin, xmax, ymax, zmax, xmax, ymax, zmax, xmax, ymin, zmax, xmin, ymax, zmax, xmin, ymax, zmax, xmin, ymin, zmax}

      For index = 0 To 51 Step 3
         PT(0) = pth(index)
         PT(1) = pth(index + 1)
         PT(2) = pth(index + 2)
         PT = ThisDrawing.Utility.TranslateCoordinates(PT, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
         ptall(index) = PT(0)
         ptall(index + 1) = PT(1)
         ptall(index + 2) = PT(2)
      Next index

      Dim p3dMesh As AcadPolygonMesh = ThisDrawing.ModelSpace.Add3DMesh(6, 3, ptall)

      p3dMesh.color = c
      p3dMesh.Linetype = "BYLAYER"
      p3dMesh.Lineweight = Common.ACAD_LWEIGHT.acLnWtByLayer

      Dim entref As AcadBlockReference
      Dim cir As AcadCircle

      Dim en As Object

      Dim nom As String

      nom = Left(Run.CurrentRun(1), 2)
      ' v is the set-back of the hole block from the face edge. Only KR sets hole, from w, and
      ' hole later stretches the hole circles.
      If p > 0 And (nom = "KT" Or nom = "KH" Or nom = "KR") Then
         If nom = "KR" Then
            v = 40
            hole = w
         Else
            v = 50
         End If

         index = CType(h, Short)

         Select Case p
            ' p 1 places the block near the far X end. A thin box (h < 10) or p 5 turns the UCS
            ' -90 degrees about X, swaps the coordinates and sizes by w instead, and p becomes 5
            ' so the UCS is popped at the end. p 2 and 3 turn the UCS 90 and -90 degrees about Z
            ' and map the box position into the turned axes.
            Case 1, 5
               PT(0) = o(0) + l - v
               PT(1) = o(1)
               PT(2) = o(2)
               If h < 10 Or p = 5 Then
                  UCS("PUSH+ROTX", , -90, 0)
                  p = 5
                  PT(1) = -o(2)
                  PT(2) = o(1)
                  index = CType(w, Short)
                  If hole > 0 Then hole = CType(h, Short)
               End If
            Case 2
               UCS("PUSH+ROTZ", , 90, 0)

               PT(0) = o(1) + w / 2 - v
               PT(1) = -o(0) - l / 2
               PT(2) = o(2)
            Case 3
               UCS("PUSH+ROTZ", , -90, 0)


               PT(0) = -o(1) + w / 2 - v
               PT(1) = o(0) + l / 2
               PT(2) = o(2)
         End Select

         ' The size index picks the block: below 100 a two-hole block, otherwise a four-hole one,
         ' and only KR gets a numeric suffix. Example: KR with h 100 and w 20 gives index 100 and
         ' KR_hol4; hole 20 > 6 keeps hole, and 100 maps to 50, giving KR_hol4_50. KT with h 120
         ' gives KT_hol4.
         If index < 100 Then
            nom = nom & "_hol2"
         Else
            nom = nom & "_hol4"
         End If


         If nom = "KR_hol2" And index >= 80 Then nom = "KR_hol4"
         If nom = "KR_hol4" Then
            If hole > 6 Then
               If index = 160 Or index = 200 Then nom = "KR_hol8"
               If index = 100 Or index = 200 Then
                  index = 50
               End If
               If index = 120 Then
                  index = 60
               End If

            Else
               If index = 100 Or index = 200 Then
                  index = 50
               End If
               If index = 240 Then
                  index = 60
               End If
               ' Without a stretch (hole 6 or less), hole is cleared so the block stays as
               ' inserted.
               hole = 0

            End If

            ' Remaining sizes above 60 fall back to 40.
            If index > 60 Then index = 40

            nom = nom & "_" & Format(index, "0")
         End If
         entref = Insert(nom, PT, 1, 0)
         If Not (entref Is Nothing) Then
            entref.color = CType(c, Common.ACAD_COLOR)
            ' To fit the hole depth, the block is exploded, and each circle with thickness moves
            ' along UCS Y by half the extra depth and takes hole as its thickness: thickness 10
            ' and hole 20 shift it by 5. The reference and then its block definition are deleted,
            ' with errors ignored if the definition is still in use.
            If hole > 0 Then
               en = entref.Explode
               index = UBound(en, 1)
               Do While index >= 0
                  Select Case en(index).ObjectName
                     Case "AcDbCircle"
                        cir = en(index)
                        If cir.Thickness > 0 Then
                           PT = ThisDrawing.Utility.TranslateCoordinates(cir.Center, AcCoordinateSystem.acWorld, AcCoordinateSystem.acUCS)
                           PT(1) += ((hole - cir.Thickness) / 2)
                           PT = ThisDrawing.Utility.TranslateCoordinates(PT, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld)
                           cir.Center = PT
                           cir.Thickness = hole
                           cir.color = CType(c, Common.ACAD_COLOR)
                        End If
                  End Select
                  index -= 1
               Loop
               nom = entref.Name
               entref.Delete()
               On Error Resume Next
               ThisDrawing.Blocks.Item(nom).Delete()
               On Error GoTo 0
            End If
         End If
         If nom = "KH_hol4" Then
            ' Integer division of CurrentRun(2) by 1000 gives the number of copies; 2 to 5 copies
            ' are laid out 6 units apart along UCS Y.
            ncopy = Run.CurrentRun(2) \ 1000
            If ncopy > 1 Then
               nhole = 0
               Select Case ncopy
                  Case 2
                     pth = New Object() {-3, 6}
                  Case 3
                     pth = New Object() {0, -6 - nhole, 6 + nhole}
                  Case 4
                     pth = New Object() {-3, 6, -6 - nhole, 12 + nhole}
                  Case 5
                     pth = New Object() {0, -6 - nhole, 6 + nhole, -12 - nhole, 12 + nhole}
               End Select
               ' The first offset moves the original, and later objects are copied from it after
               ' that move, so their offsets are relative to its new place. Example for 4: the
               ' original moves -3 and copies go +6, -6 and +12 from there, ending at -9, -3, 3
               ' and 9. A zero offset leaves that slot where it is.
               For nhole = 0 To ncopy - 1
                  If pth(nhole) <> 0 Then
                     If nhole > 0 Then
                        en2 = p3dMesh.Copy
                     Else
                        en2 = p3dMesh
                     End If
                     PT = PT000.Clone
                     PT(1) = pth(nhole)
                     PT = ThisDrawing.Utility.TranslateCoordinates(PT, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld, -1)

                     ' The -1 flag converts the offset as a displacement, so Move from PT000 to PT
                     ' shifts by the UCS Y offset in world terms.
                     en2.Move(PT000, PT)
                     If entref IsNot Nothing Then
                        If nhole > 0 Then
                           en2 = entref.Copy
                        Else
                           en2 = entref
                        End If
                        en2.Move(PT000, PT)
                     End If
                  End If
               Next
            End If

         End If

         ' Cases 2, 3 and 5 pushed a UCS; p 1 did not.
         If p > 1 Then
            UCS("POP")
         End If
      End If
   End Sub

   ''' <summary>
   ''' Asks the user to pick an entity through the .NET editor. On success it returns True, with the
   ''' COM object in ent and the picked point in pt, converting the ObjectId through its old integer
   ''' id. On cancel or error it returns False and leaves ent and pt unchanged.
   ''' </summary>
   Public Function GetEntity(ByRef ent As AcadEntity, ByRef pt As Object, ByVal txt As String) As Boolean
      Dim pr As PromptEntityResult
      Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
      On Error GoTo GetEntityError
      pr = ed.GetEntity(txt)
      If pr.Status = PromptStatus.OK Then
         ent = ThisDrawing.ObjectIdToObject(pr.ObjectId.OldIdPtr.ToInt64())
         pt = PT000.Clone()
         pt(0) = pr.PickedPoint.X
         pt(1) = pr.PickedPoint.Y
         pt(2) = pr.PickedPoint.Z
         GetEntity = True
      End If
GetEntityError:
   End Function

   ''' <summary>
   ''' The editor returns the point in the current UCS, so it is converted to world; base is taken
   ''' in the UCS and must be a Double array. A cancelled or failed prompt returns Nothing, which
   ''' callers must check.
   ''' </summary>
   Public Function GetPoint(ByRef base As Object, ByVal txt As String) As Object
      'gets a point and returns it in world coordinates

      Dim pro As PromptPointOptions
      Dim pr As PromptPointResult
      Dim pt(2) As Double

      Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
      On Error GoTo GetPointError
      pro = New PromptPointOptions(txt)
      pro.UseBasePoint = (Not (base Is Nothing))
      If pro.UseBasePoint Then pro.BasePoint = New Point3d(CType(base, Double()))

      pr = ed.GetPoint(pro)
      If pr.Status = PromptStatus.OK Then
         pt = CType(PT000.Clone, Double())
         pt(0) = pr.Value.X
         pt(1) = pr.Value.Y
         pt(2) = pr.Value.Z
         pt = CType(ThisDrawing.Utility.TranslateCoordinates(pt, AcCoordinateSystem.acUCS, AcCoordinateSystem.acWorld), Double())
         Return pt
      End If
GetPointError:
      Return Nothing
   End Function

   ''' <summary>
   ''' Returns the typed text, or Nothing on cancel or error.
   ''' </summary>
   Public Function GetString(ByVal prompt As String) As String
      Dim pr As PromptResult

      Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
      On Error GoTo GetStringError

      pr = ed.GetString(prompt)
      If pr.Status = PromptStatus.OK Then
         Return pr.StringResult
      End If
GetStringError:
      Return Nothing
   End Function

End Module
