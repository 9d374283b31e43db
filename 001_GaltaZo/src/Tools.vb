' Shared helpers for dialogs, settings and the import of a device file into an AutoCAD drawing.
' Settings are read and written through INI-style files with the Windows profile API, or through
' the registry when no file is named. A device code packs a family in bits &H7E00, a subgroup in
' &H1E0 and a variant in &H1F. Parameter arrays keep that code at index 0, followed by triples of
' option code and two values; FindParam, UpdateParam and AddOptionsParam read and extend these
' triples. ImportDevs reads file number 1 through ReadString and ReadNumber and resolves each code
' with FindUdev against the table found in KVar. It then inserts blocks, checks their REF
' attribute with VerifRef, and finally leaves a summary array in KVar.
Option Strict Off
Option Explicit On

Imports System.Text
Module Tools

    ''' <summary>
    ''' ANSI profile read: it copies at most nSize-1 characters of the value into the buffer and
    ''' returns how many were copied. A missing key yields the default, which here is empty, so the
    ''' return value is 0.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Writes key=value into a section of an INI-style file, creating the file, section or key when
    ''' it is missing.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Reads one setting. A non-empty file name means a profile file, whose folder is chosen by
    ''' extension; an empty name means the registry key of application "CNC53". Returns "" when the
    ''' key is absent or empty, because only a positive copied length replaces the initial "".
    ''' </summary>
    Public Function GetParam(ByRef file As String, ByRef section As String, ByRef key As String) As String
        Dim res As New StringBuilder(100)
        Dim lgth As Short
        Dim ext As String
        Dim ssection As String

        ssection = section
        ' Section names with "new" from the fourth character on share the entries of their
        ' three-letter stem: "ABCnew" reads section "ABC". Shorter names never match, because Mid
        ' past the end returns "".
        If Mid(ssection, 4) = "new" Then
            ssection = Left(ssection, 3)
        End If
        GetParam = ""
        If file <> "" Then
            ' The extension test ignores case, so "x.cfg" and "x.CFG" both resolve into CanCADcfg.
            ' Every other name is looked up under CanCADdir, concatenated directly in front of the
            ' file name.
            ext = UCase(Right(file, 3))
            If ext = "CFG" Then
                ext = CanCADcfg
            Else
                ext = CanCADdir
            End If
            ' The 100-character buffer limits the value: longer entries come back truncated to 99
            ' characters.
            lgth = GetPrivateProfileString(ssection, key, "", res, res.Capacity, ext & file)
            If lgth > 0 Then GetParam = res.ToString
        Else
            GetParam = GetSetting("CNC53", ssection, key, "")
        End If
    End Function
    ''' <summary>
    ''' Writes one setting, folding "new" sections the same way GetParam does so both functions
    ''' agree on the section. With a file name, the target is always CanCADcfg &amp; file, whatever
    ''' the extension. With an empty name, the value goes to the registry under "CNC53".
    ''' </summary>
    Public Sub SaveParam(ByRef file As String, ByRef section As String, ByRef key As String, ByRef param As String)
        Dim lgth As Short
        Dim ssection As String

        ssection = section
        If Mid(ssection, 4) = "new" Then
            ssection = Left(ssection, 3)
        End If
        If file <> "" Then
            lgth = WritePrivateProfileString(ssection, key, param, CanCADcfg & file)
        Else
            SaveSetting("CNC53", ssection, key, param)
        End If
    End Sub
    ''' <summary>
    ''' Replaces, in place, every occurrence of token in txt by Txt1. Example: txt "a%1b%1", token
    ''' "%1", Txt1 "X" gives "aXbX".
    ''' </summary>
    Public Sub SubStr(ByRef txt As String, ByRef Txt1 As String, ByRef token As String)
        Dim pos As Short
        pos = InStr(1, txt, token)
        Do While pos > 0
            txt = Left(txt, pos - 1) & Txt1 & Mid(txt, pos + Len(token))
            ' The next search starts just after the inserted text, so a Txt1 that itself contains
            ' the token is not expanded again.
            pos = InStr(pos + Len(Txt1), txt, token)
        Loop
    End Sub
    Public Sub Format1(ByRef txt As String, ByVal param1 As String)
        SubStr(txt, param1, "%" & "1")
    End Sub
    ''' <summary>
    ''' "%1" is replaced before "%2", so a "%2" inside param1 is also replaced by param2 in the
    ''' second pass.
    ''' </summary>
    Public Sub Format2(ByRef txt As String, ByVal param1 As String, ByVal param2 As String)
        SubStr(txt, param1, "%" & "1")
        SubStr(txt, param2, "%" & "2")
    End Sub
    ''' <summary>
    ''' Euclidean distance between the first three coordinates of two points; both arrays need at
    ''' least three elements.
    ''' </summary>
    Public Function GetDistance(ByRef p1 As Double(), ByRef p2 As Double()) As Double
        Dim X, Y, Z As Double

        X = p2(0) - p1(0)
        Y = p2(1) - p1(1)
        Z = p2(2) - p1(2)
        ' The inner square root squared gives back X²+Y², so the result is sqrt(X²+Y²+Z²).
        ' Example: (0,0,0) to (3,4,12) gives sqrt(25)² + 144 = 169, and sqrt(169) = 13.
        GetDistance = Math.Sqrt((Math.Sqrt(X ^ 2 + Y ^ 2)) ^ 2 + Z ^ 2)
    End Function
    ''' <summary>
    ''' With Option Strict Off, the Object arguments are converted to Double arrays at the call;
    ''' points at most EPSILON apart count as the same point.
    ''' </summary>
    Public Function TooClosed(ByRef p1 As Object, ByRef p2 As Object) As Boolean
        TooClosed = (GetDistance(p1, p2) <= EPSILON)
    End Function
    ''' <summary>
    ''' Example: 180 degrees returns PI, and 90 returns PI/2.
    ''' </summary>
    Public Function Deg2Rad(ByVal ang As Double) As Double
        Deg2Rad = ang * PI / 180.0#
    End Function
    ''' <summary>
    ''' Works in two call modes that share static state. Passing an array registers it, with vnew as
    ''' the start index and shift as the scan step, and returns 0. Passing a scalar scans the
    ''' registered array and writes vnew beside each matching entry, returning how many entries
    ''' matched.
    ''' </summary>
    Public Function Modif(ByVal vold As Object, Optional ByVal vnew As Object = -1S, Optional ByVal shift As Short = 0) As Short
        Static savedArr As Array, savedStart As Short, savedStep As Short
        Dim i, Ret As Short
        Dim v As Object
        Dim bTest As Boolean

        ' Registration mode: savedArr refers to the caller's array, so later writes land in that
        ' array.
        If (VarType(vold) And VariantType.Array) <> 0 Then
            savedArr = vold
            savedStart = vnew
            savedStep = shift
        Else
            ' A scalar call made before any registration finds savedArr Nothing and returns 0.
            If Not savedArr Is Nothing Then
                For i = savedStart To UBound(savedArr) Step savedStep
                    v = savedArr(i)
                    If VarType(vold) = VariantType.Short And (VarType(v) = VariantType.Short Or VarType(v) = VariantType.Integer) Then
                        bTest = True
                        ' For a Short code against a Short or Integer table entry, each non-zero field of vold must match: family
                        ' &H7E00, subgroup &H1E0, variant &H1F. A zero field is a wildcard.
                        ' Example: &H1600 matches every code of family &H1600.
                        If (vold And &H7E00S) <> 0 And (vold And &H7E00S) <> (v And &H7E00S) Then
                            bTest = False
                        ElseIf (vold And &H1E0S) <> 0 And (vold And &H1E0S) <> (v And &H1E0S) Then
                            bTest = False
                        ElseIf (vold And &H1FS) <> 0 And (vold And &H1FS) <> (v And &H1FS) Then
                            bTest = False
                        End If
                    ElseIf VarType(vold) = VarType(v) Or _
                            VarType(vold) = VariantType.Long And VarType(v) = VariantType.Short Then
                        bTest = vold = v
                    Else
                        bTest = False
                    End If
                    If bTest Then
                        ' The write goes to i plus the shift of the current call, not the
                        ' registered step. Example: codes at even indexes with values beside them;
                        ' a call with shift 1 replaces the value next to each matching code.
                        savedArr(i + shift) = vnew
                        Ret += 1
                    End If
                Next
            End If
        End If
        Modif = Ret
    End Function
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    ' Ajoute  cb.list(index) une donnee associee (taille max : 100 car)
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function SetItemData(ByVal cb As ComboBox, ByVal index As Integer, ByVal data As String) As Boolean
        Dim item As String

        item = "                                                                                                     "
        If index < 0 Or index >= cb.Items.Count Then
            SetItemData = False
            Exit Function
        End If
        ' Left(...,100) also drops any data appended earlier, so a second call replaces the data
        ' instead of stacking it. Display text over 100 characters is cut.
        item = Left(cb.Items(index) + item, 100)
        cb.Items(index) = item & data
        SetItemData = True
    End Function
    '--------------------------------------------------------------------------------------------------------------------------
    ' idem comboXxx.list[.ListCount-1]
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function SetItemData(ByVal cb As ComboBox, ByVal data As String) As Boolean
        ' Targets the last item; on an empty combo the index is -1, so the call returns False.
        SetItemData = SetItemData(cb, cb.Items.Count - 1, data)
    End Function
    '--------------------------------------------------------------------------------------------------------------------------
    ' Retourne la donne associe  cb.list(index)
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function GetItemData(ByVal cb As ComboBox, ByVal index As Integer) As String
        GetItemData = ""
        If index >= 0 And index < cb.Items.Count Then GetItemData = Mid(cb.Items(index), 101)
    End Function

    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    ' Verification des contenus des edt
    ' Si prelimin =TRUE, se controle avant OK (pas d'alert, seulement affichage des valeurs en rouge)
    ' imin, imax = valeurs min et max permise pour l'edt
    ' round = different de 0 par valeur impose
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function VerifEdt(ByRef edt As TextBox, ByRef imin As Short, ByRef imax As Short, ByRef round As Short) As Boolean
        Dim v, r As Short
        Dim ok As Boolean

        ok = True
        If edt.Visible And edt.Enabled And Not edt.ReadOnly Then
            'Must be included into [imin-imax]
            v = Val(edt.Text)
            ok = v >= imin And v <= imax
            ' A negative round inverts the test, so the value must then lie outside the range.
            If round < 0 Then ok = Not ok
        End If
        ' round is ByRef and is rewritten even when the box was not checked: -1 becomes 0, and -6
        ' becomes 5, which then rounds as below.
        If round < 0 Then round = -round - 1
        If ok Then
            edt.ForeColor = SystemColors.WindowText
            ' Values below imax are rounded up to the next multiple of round and written back.
            ' Example: v = 13, round = 5 gives r = 3, and the text becomes "15".
            If round > 1 And v < imax Then
                r = v Mod round
                If r > 0 Then
                    v = v - r + round
                    edt.Text = Format(v, "0")
                End If
            End If
        Else
            edt.ForeColor = Color.Red
        End If
        VerifEdt = ok
    End Function
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    ' Verification des contenus des edts
    ' Retourne true si ok, false sinonv
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function VerifEdts(ByRef dlg As Control) As Boolean
        Dim ctrl As Control
        Dim edt As TextBox
        Dim gbox As GroupBox
        Dim mes As Short

        VerifEdts = True
        ' Verif des valeurs avant OK
        For Each ctrl In dlg.Controls
            ' A failed cast is swallowed by On Error Resume Next and does not assign the variable.
            On Error Resume Next  'Gestion manuelle de l'erreur
            gbox = ctrl
            On Error GoTo 0
            If Not gbox Is Nothing Then
                ' A failure anywhere inside a nested box stops the outer loop as well.
                If Not VerifEdts(ctrl) Then
                    VerifEdts = False
                    Exit For
                End If
            End If
            'Si dlg NON full Access : ctrl.tag = "NFA" >>> oublié !
            On Error Resume Next  'Gestion manuelle de l'erreur
            edt = ctrl
            On Error GoTo 0
            If Not edt Is Nothing Then
                If edt.Visible And edt.Enabled And edt.ReadOnly = False Then
                    'Must be <> NULL
                    If edt.Text = "" Or edt.ForeColor = System.Drawing.Color.Red Then
                        If edt.Text = "" Then
                            mes = 1050
                        Else
                            mes = 1051
                        End If
                        edt.Focus()
                        edt.SelectionStart = 0
                        edt.SelectionLength = 50
                        MsgBox(GetMsg(mes), MsgBoxStyle.Exclamation, "GaltaZo")
                        VerifEdts = False
                        Exit For
                    End If
                End If
            End If
        Next
        ' verif long<tls (edts disabled et forecolor=red)
        If VerifEdts Then
            ' Controls("Lmax") looks only among the direct children of dlg and yields Nothing when
            ' no such control exists.
            On Error Resume Next  'Gestion manuelle de l'erreur
            ctrl = dlg.Controls("Lmax")
            On Error GoTo 0
            If Not ctrl Is Nothing Then
                If ctrl.ForeColor = System.Drawing.Color.Red Then
                    On Error Resume Next  'Gestion manuelle de l'erreur
                    ' The length box to focus depends on whether "EdtLength4" is shown:
                    ' "EdtLength3" if it is, otherwise "EdtLength1".
                    edt = dlg.Controls("EdtLength4")
                    If edt.Visible Then
                        edt = dlg.Controls("EdtLength3")
                    Else
                        edt = dlg.Controls("EdtLength1")
                    End If
                    On Error GoTo 0
                    If Not edt Is Nothing Then
                        edt.Focus()
                        edt.SelectionStart = 0
                        edt.SelectionLength = 50
                    End If
                    MsgBox(GetMsg(1052), MsgBoxStyle.Exclamation, "GaltaZo")
                    VerifEdts = False
                End If
            End If
        End If
    End Function
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Sub UpdateImg(ByRef Img As PictureBox, ByRef u As Short, ByRef opts As Short)
        Dim bmp, bmpRun, bmpFound As String
        Dim st As Short
        bmpFound = ""
        ' Example: u = &H1623 and opts = 0 probe "11", "1101" and "110103". Each name is tried
        ' first with the run suffix and then without it.
        For st = 1 To 4
            Select Case st
                Case 1
                    bmp = CanCADdir & "Programs\Res\" & Format(u \ 512, "00")
                    ' Code 0 jumps straight to the "00_" plus opts name; setting st to 4 makes
                    ' this the last pass.
                    If u = 0 Then
                        st = 4
                        bmp = bmp & "_" & Format(opts, "0000")
                    End If
                Case 2
                    bmp = bmp & Format((u And &H1E0S) \ 32, "00")
                Case 3
                    bmp = bmp & Format(u And &H1FS, "00")
                    ' With opts 0 there is no "_" level, so the variant name is the last one
                    ' tried.
                    If opts = 0 Then st = 4
                Case 4
                    bmp = bmp & "_" & Format(opts, "0000")
            End Select

            ' The first two characters of the current run make a run-specific image take priority
            ' over the generic one at the same level.
            bmpRun = bmp & Left(Run.CurrentRun(1), 2) & ".bmp"
            If Dir(bmpRun) <> "" Then
                bmpFound = bmpRun
            ElseIf Dir(bmp & ".bmp") <> "" Then
                bmpFound = bmp & ".bmp"
            End If
        Next
        If bmpFound = "" Then
            Img.Visible = False
        Else
            Img.Load(bmpFound)
            Img.Visible = True
        End If
    End Sub
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function FindParam(ByRef p As Short, ByRef params As Object, ByRef v1 As Object, ByRef v2 As Object) As Boolean
        Dim i As Short, found As Boolean
        found = False
        ' Example: {udev, 214, "X", 0, 214, "Y", 0} has UBound 6, so i starts at 4 and "Y" is
        ' returned. An array holding only the code has UBound 0, the loop never runs, and the
        ' result is False.
        For i = UBound(params) - 2 To 1 Step -3
            If params(i) = p Then
                v1 = params(i + 1)
                v2 = params(i + 2)
                found = True
                Exit For
            End If
        Next
        FindParam = found
    End Function
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function AddOptionsParam(ByRef params As Object, ByRef opts As Object) As Object
        Dim i, j, k As Short, vntParams As Object

        vntParams = params
        If (VarType(vntParams) And VariantType.Array) <> 0 And (VarType(opts) And VariantType.Array) <> 0 Then
            i = UBound(vntParams)
            k = i + UBound(opts)
            ' Example: params of UBound 0 plus opts {c, 214, "X", 0} of UBound 3 gives k = 3, and
            ' elements 1 to 3 receive 214, "X" and 0.
            ReDim Preserve vntParams(k)
            For j = i + 1 To k
                vntParams(j) = opts(j - i)
            Next
        End If
        AddOptionsParam = vntParams
    End Function
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Sub UpdateParam(ByRef p As Short, ByRef params As Object, ByRef v1 As Object, ByRef v2 As Object)
        Dim i As Short, found As Boolean
        found = False
        For i = UBound(params) - 2 To 1 Step -3
            If params(i) = p Then
                If Not v1 Is Nothing Then
                    params(i + 1) = v1
                    params(i + 2) = v2
                Else
                    ' Removal keeps the triple in place, so later triples stay aligned: the code
                    ' becomes 1 and both values become 0.
                    params(i) = 1S
                    params(i + 1) = 0
                    params(i + 2) = 0
                End If
                found = True
                Exit For
            End If
        Next
        If Not found And Not v1 Is Nothing Then
            ' vbNullString fills the opts(0) slot that AddOptionsParam drops, so exactly p, v1 and
            ' v2 are appended.
            params = AddOptionsParam(params, {vbNullString, p, v1, v2})
        End If
    End Sub
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function ReadString(ByRef var As String, ByRef ver As Short) As String
        Static CNCver As Short
        Dim str As String, lSstr As Short
        ' CNCver persists between calls. A key whose ver exceeds the version read from "fver" is
        ' not read at all and consumes no line.
        If ver <= CNCver Then
            var = var & ":"
            lSstr = Len(var)
            Do
                ' The search only moves forward. A key not found before the end of the file makes
                ' LineInput fail, and the error goes to the caller's handler.
                str = LineInput(1)
            Loop Until Left(str, lSstr) = var
            ReadString = Mid(str, lSstr + 1)
            ' Only a "fver" read with ver 0 sets CNCver, so it must be the first read of each
            ' file. Example: "fver:3" lets keys of version 3 or less be read.
            If ver = 0 And var = "fver:" Then CNCver = Val(ReadString)
        End If
    End Function
    ''' <summary>
    ''' Val of the keyed text, with two special forms that Val alone would misread.
    ''' </summary>
    Public Function ReadNumber(ByRef var As String, ByRef ver As Short) As Integer
        Dim str As String
        str = ReadString(var, ver)
        ReadNumber = Val(str)
        ' A trailing ".0" negates the result: "5.0" returns -5.
        If Right(str, 2) = ".0" Then ReadNumber = -ReadNumber
        ' Val("4PE") would be 4; these two tokens are mapped to 41 and 42 instead.
        If str = "4PE" Then ReadNumber = 41
        If str = "4PEN" Then ReadNumber = 42
    End Function
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function FindUdev(ByRef udev As Short, ByRef params As Object) As Short
        Dim droits As Short, surf As Short, esurf As Short
        Dim cdev As String = ""
        Dim i, j, k, l, m, n As Short, old As Short
        Dim DEVMAXskchr, DEVbeg As Short
        Dim str As String
        Dim i1, i2 As Object
        Dim ok As Boolean
        ' Only an Object() array counts; with any other params, options are neither read nor
        ' written and calibration is not checked.
        Dim world As Boolean = VarType(params) = (VariantType.Array Or VariantType.Object)

        If world Then
            If FindParam(214S, params, i1, i2) Then
                cdev = i1
            End If
            'Eviter certaines protections (KH01KDBG0089TDB1 par ex)
            If Left(cdev, 3) = "KH0" And Mid(cdev, 6, 2) = "SB" And Len(cdev) = 10 Then cdev = Left(cdev, 9) & "?"
            If FindParam(211S, params, i1, i2) Then esurf = i2
            ' esurf ends at 0 whatever option 211 holds, so every option 211 written below gets 0
            ' as its second value.
            esurf = 0 'Pas d'etalonnages.
        End If

        ' m is the matched row start (-1 if none), l the status to return, and old a fallback row
        ' used for the first family group only.
        m = -1
        l = 0
        old = -1
        ' Each listed family sets the table kind k, the section name, the row width and the first
        ' row index; kinds 4 and 5 start at index 0.
        Select Case udev And &H7E00S
            Case &H200S, &H400S, &H600S, &H800S, &HA00S, &HC00S, &HE00S, &H1000S, &H1200S, &H1400S
                'DC_ALIMs
                k = 1
                str = "_Alims"
                DEVMAXskchr = 12
                DEVbeg = 1
            Case &H1600S, &H1800S, &H1A00S, &H1C00S, &H1E00S, &H2000S, &H2200S
                'STRAIGHTs
                k = 2
                str = "_Straights"
                DEVMAXskchr = 9
                DEVbeg = 1
            Case &H2A00S, &H2C00S, &H2E00S, &H3000S, &H3200S, &H3400S, &H3600S
                'DELIMITs
                k = 3
                str = "_DirChgs"
                DEVMAXskchr = 15
                DEVbeg = 1
            Case &H5200S, &H5400S, &H5600S, &H5800S, &H5A00S, &H5C00S
                'ACCs
                k = 4
                str = "_Accs"
                DEVMAXskchr = 10
                DEVbeg = 0
                'Protections ...
                'TAPOFFs = surfaces
            Case &H3C00S
                'TAPOFFs
                k = 5
                str = "_Tapoffs"
                DEVMAXskchr = 5
                DEVbeg = 0
                ' A trailing "G" is stripped, so the reference matches a table entry either bare
                ' or followed by "(G)".
                If Right(cdev, 1) = "G" Then cdev = Left(cdev, Len(cdev) - 1)
            Case Else
                ' An unlisted family returns status 1 without scanning any table.
                k = 0
                l = 1
        End Select
        If l = 0 Then
            KVar = CurrentRun(2)
            KVar2 = CurrentRun(3) 'Not used any more ...
            Execute(str)
            ' Rows are DEVMAXskchr entries wide; column 0 of a row holds the code, or for tapoffs
            ' a header number or a reference string.
            For i = DEVbeg To UBound(KVar) Step DEVMAXskchr
                'Si les conditions ne lui permettent pas :
                ok = True
                If k = 4 Then 'ACCs/D
                    ' Columns 6 and 7 bound CurrentRun(2), with 0 meaning no bound. A positive
                    ' column 8 requires CurrentRun(3) to equal it, and a negative one excludes
                    ' that value: -3 rejects a run whose third field is 3.
                    If (KVar(i + 6) > 0) And (CurrentRun(2) < KVar(i + 6)) Then ok = False
                    If (KVar(i + 7) > 0) And (CurrentRun(2) > KVar(i + 7)) Then ok = False
                    If (KVar(i + 8) > 0) And (CurrentRun(3) <> KVar(i + 8)) Then ok = False
                    If (KVar(i + 8) < 0) And (CurrentRun(3) = Math.Abs(KVar(i + 8))) Then ok = False
                End If
                If Not ok Then Continue For

                If k = 5 Then 'TAPOFFs
                    ' Tapoff rows that are not strings start a group: the row after the header
                    ' becomes the candidate, and column 4 supplies the option 211 value. String
                    ' rows are references tested against cdev.
                    If VarType(KVar(i)) <> vbString Then
                        surf = i + 1
                        droits = KVar(i + 4)
                    ElseIf (KVar(i) = cdev Or (k = 5 And KVar(i) = cdev & "(G)")) Then
                        ' On a reference match, m points at the row after the group header, not at
                        ' the reference row. Option 210 gets the reference, 209 the next column,
                        ' and 211 the header value when it is non-zero.
                        m = surf
                        Call UpdateParam(210S, params, KVar(i), 0)
                        Call UpdateParam(209S, params, KVar(i + 1), 0)
                        If droits Then Call UpdateParam(211S, params, droits, esurf)
                        Exit For
                    End If
                    ' Tapoff rows never reach the code matching below.
                    Continue For
                End If

                ' An exact code match ends the scan. Only accessories read with an Object array
                ' also copy columns 4 and 5 into options 210 and 209, and a non-zero column 9 into
                ' option 211.
                If KVar(i) = udev Then
                    m = i
                    If k <> 4 Or (Not world) Then Exit For
                    'ACCs
                    Call UpdateParam(210S, params, KVar(i + 4), 0)
                    Call UpdateParam(209S, params, KVar(i + 5), 0)
                    If KVar(i + 9) <> 0 Then
                        Call UpdateParam(211S, params, KVar(i + 9), esurf)
                    End If
                    Exit For
                End If

                ' A code with variant 0 acts as a wildcard over one family and subgroup. Example:
                ' &H1620 matches row &H1623, but a second row such as &H1625 resets m to -1 and
                ' ends the scan.
                If (udev And &H1F) = 0 And udev = (KVar(i) And &HFFE0S) Then
                    If m = -1 Then
                        m = i
                    Else
                        m = -1
                        Exit For
                    End If
                    Continue For 'KFF0xx exists only once
                End If
                ' For the first family group only, the first row of the same family and subgroup
                ' whose variant lies in the same class ({1,2}, {3..6} or {7..10}) is remembered.
                ' Example: variant 4 accepts a row of variant 6.
                If k = 1 And old < 0 And (udev And &HFFE0S) = (KVar(i) And &HFFE0S) Then
                    'Test sur les champs du run courant et la ligne de la db
                    n = udev And &H1FS
                    j = KVar(i) And &H1FS

                    If (n = 2 Or n = 1) And (j = 2 Or j = 1) Then old = i
                    If (n = 5 Or n = 6 Or n = 3 Or n = 4) And (j = 5 Or j = 6 Or j = 3 Or j = 4) Then old = i
                    If (n = 9 Or n = 10 Or n = 7 Or n = 8) And (j = 9 Or j = 10 Or j = 7 Or j = 8) Then old = i
                End If
            Next
            ' The fallback is used only without any other match, and that table entry is
            ' overwritten with udev, so the returned code equals the input.
            If m < 0 And old >= 0 Then
                m = old
                KVar(m) = udev
            End If
            If m < 0 Then
                l = 1
            ElseIf world Then
                ' Option 208 selects which calibration is required; without it, 0 is assumed.
                If FindParam(208S, params, i1, i2) Then
                    n = i1
                Else
                    n = 0
                End If
                ' For "KT" references of family &H2A00, values above 1 are clamped to 1 instead of
                ' giving status 2.
                If Left(cdev, 2) = "KT" And (udev And &H7E00S) = &H2A00S And n > 1 Then n = 1
                If n < -1 Or n > 1 Then
                    l = 2
                ElseIf n = -1 Then
                    l = 3
                Else
                    ' Verif des etalonnages
                    i1 = udev And &H7E00S
                    ' A calibration is present when one of the listed columns of the row is
                    ' non-zero. Only the first group checks columns 7 and 8, and for n = 0 only in
                    ' families &H200, &H400 and &H600; kinds 4 and 5 are never checked.
                    Select Case k
                        Case 1
                            If (i1 = &H200S Or i1 = &H400S Or i1 = &H600S) Then
                                If n = 0 And KVar(m + 1) = 0 And KVar(m + 7) = 0 Then l = 3
                            End If
                            If n = 1 And KVar(m + 2) = 0 And KVar(m + 8) = 0 Then l = 3
                        Case 2
                            If n = 0 And KVar(m + 1) = 0 Then l = 3
                            If n = 1 And KVar(m + 6) = 0 Then l = 3
                        Case 3
                            If n = 0 And KVar(m + 1) = 0 Then l = 3
                            If n = 1 And KVar(m + 2) = 0 Then l = 3
                    End Select
                End If
            End If
        End If
        ' udev and params(0) change only on status 0.
        If m >= 0 And l = 0 Then
            udev = KVar(m)
            If world Then params(0) = udev
        End If
        FindUdev = l
    End Function
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Sub ImportDevs(ByVal file As String)
        Dim idev, cnt, ssdev As Short
        Dim udev, iopt As Short
        Dim nbtpf, nbdev, cdev As Short
        Dim pdev As String
        Dim i, udevStatus, oldnbdev, optSlot As Short
        Dim spos As String
        Dim param1, param2 As Object
        Dim params As Object
        Dim optvals(1) As Object
        Dim ptparams() As Object
        Dim bKS As Boolean
        Dim oldshift, curshift As Short

        Dim deferredParams As Object
        Dim curUCS As Autodesk.AutoCAD.Interop.Common.AcadUCS
        Dim blk As Autodesk.AutoCAD.Interop.Common.AcadBlockReference
        Dim vert(2) As Double

        cnt = 0
        ReDim ptparams(2)
        ' If the file cannot be opened, control goes straight to the summary, whose first slot is
        ' then 0.
        On Error GoTo 2
        FileOpen(1, file, OpenMode.Input)
        idev = 1
        ' From here any error, including LineInput running past the end of the file inside
        ' ReadString, closes the file at 999. This is also how an import that reaches the end of
        ' its file finishes.
        On Error GoTo 999
        Call ReadNumber("fver", 0S)
        bKS = False
        curshift = 0
        oldshift = 20

        ' bbuf keeps four entries per saved UCS slot and starts with room for 20 slots plus one
        ' element.
        Dim bbuf(oldshift * 4) As Object
        nbdev = 0
        cdev = 0
        ssdev = 0
        ' The declared device count is the starting value of summary slot 1; "e" commands add to
        ' it.
        oldnbdev = ReadNumber("nbdev", 1)
        ptparams(0) = 0
        ptparams(1) = oldnbdev
        ptparams(2) = 0

4:          Do
            ' When the file is at its end, no "pos" line is read, and the following "dev" read
            ' then fails into the handler.
            If EOF(1) Then spos = "" Else spos = ReadString("pos", 1)
            Do While spos <> ""
                Select Case Left(spos, 1)
                    Case "e"
                        nbtpf = 0
                        On Error Resume Next 'Propres devs
                        ' A missing nbtpf key leaves 0, which ends the import through 997.
                        ' Otherwise the count is added and a new "pos" line is read, dropping the
                        ' rest of this one.
                        nbtpf = ReadNumber("nbtpf", 1)
                        On Error GoTo 999
                        If nbtpf = 0 Then GoTo 997
                        ptparams(1) = ptparams(1) + nbtpf
                        GoTo 4
                    Case "?"
                        'REF device ...
                        If Not PreInsertDev3D(New Object() {512S}, 1S, &H10S) Then
                            idev = idev + 2
                            GoTo 999
                        End If
                        cnt = cnt + 1
                        nbtpf = 0
                        GoTo 3
                    Case "R", "L", "U", "D", "T"
                        'UCS Profile
                        Call UCSProfile({0, Mid(spos, 1, 5), 0})
                    Case "S"
                        ' Characters 2 to 6 give a numeric profile.
                        Call UCSProfile(Val(Mid(spos, 2, 5)))
                    Case "g"
                        nbtpf = Val(Mid(spos, 3, 3))
3:
                        ' A slot at or past the buffer end grows the buffer to room for that slot
                        ' plus 20 more, keeping the saved entries.
                        If nbtpf >= oldshift Then
                            oldshift = nbtpf + 20
                            ReDim Preserve bbuf(oldshift * 4)
                        End If
                        ' curshift is one past the highest slot saved so far; "s" ignores slots at
                        ' or above it.
                        If nbtpf >= curshift Then
                            curshift = nbtpf + 1
                        End If
                        nbtpf = nbtpf * 4
                        curUCS = GetUCS()
                        ' A slot keeps origin, X vector, Y vector and the bKS flag, in that order.
                        bbuf(nbtpf) = curUCS.Origin
                        bbuf(nbtpf + 1) = curUCS.XVector
                        bbuf(nbtpf + 2) = curUCS.YVector
                        bbuf(nbtpf + 3) = bKS
                    Case "s"
                        nbtpf = Val(Mid(spos, 3, 3))
                        ' Restoring sets the saved axes as the active UCS and brings back the flag
                        ' that was saved with them.
                        If nbtpf >= 0 And nbtpf < curshift Then
                            nbtpf = nbtpf * 4
                            curUCS = GetUCS()
                            curUCS.Origin = bbuf(nbtpf)
                            curUCS.XVector = bbuf(nbtpf + 1)
                            curUCS.YVector = bbuf(nbtpf + 2)
                            ThisDrawing.ActiveUCS = curUCS
                            bKS = bbuf(nbtpf + 3)
                        End If
                    Case "X"
                        'XYZ device ...
                        vert(0) = Val(Mid(spos, 2, 21))
                        vert(1) = Val(Mid(spos, 24, 21))
                        vert(2) = Val(Mid(spos, 46, 21))
                        Call UCS("", vert)
                        ' With the 5 characters dropped below, the first 66 characters are
                        ' consumed, which ends exactly after the third number.
                        spos = Mid(spos, 62)
                    Case "n"
                        bKS = Not bKS
                End Select
                ' Every command takes 5 characters; an unknown letter is skipped the same way.
                spos = Mid(spos, 6)
            Loop
            ' A device of family &H3600 is not inserted when read. Its params wait in deferredParams
            ' and are inserted here, after the following pos line has been applied.
            If VarType(deferredParams) = (VariantType.Array Or VariantType.Object) Then
                'UCS GESTION
                Call UCS("POPUSH")
                blk = InsertDev3D(deferredParams, bKS)
                ' cdev counts only blocks actually inserted; it becomes summary slot 2.
                If Not blk Is Nothing Then cdev = cdev + 1
                ' Verif references ...
                VerifRef(blk, deferredParams, ptparams)
                deferredParams = Nothing
            End If
            ' Every "dev" line counts as a device in nbdev, including "#" lines.
            pdev = ReadString("dev", 1S) 'CNC dev

            nbdev = nbdev + 1
            ' "#" lines insert nothing; only the exact "##ERR##" text is counted for the summary.
            If (Left(pdev, 1) = "#") Then
                If pdev = "##ERR##" Then ssdev = ssdev + 1
                GoTo 1
            End If
            ' Example: "110203" gives 11*512 + 2*32 + 3 = 5699 = &H1643.
            udev = Val(Mid(pdev, 1, 2)) * 512
            udev = udev + Val(Mid(pdev, 3, 2)) * 32
            udev = udev + Val(Mid(pdev, 5, 2))
            ' Run-specific remaps choose another subgroup for these codes before the table lookup.
            If udev = &H1C00S And CurrentRun(1) = "KHF" Then
                udev = &H1C20S
            End If
            If udev = &H2200S And CurrentRun(1) = "KTA" And _
                    CurrentRun(2) = 2500 And CurrentRun(3) >= 6 And CurrentRun(3) <= 8 Then
                udev = &H2260S
            End If
            If udev = &H1A00S And Left(CurrentRun(1), 2) = "KT" Then
                udev = &H1A60S
            End If
            params = New Object() {udev}
            i = 8
            ' Options start at character 8. Each option has a 5-character code followed by up to
            ' two tagged values: "@@" 6 characters, "@$" 256 characters trimmed, "@." 16 and "@:"
            ' 32. A code of 0 ends the list.
            Do
                iopt = Val(Mid(pdev, i, 5))
                If iopt = 0 Then Exit Do
                i = i + 5
                optvals(0) = 0
                optvals(1) = 0
                For optSlot = 0 To 2
                    spos = Mid(pdev, i, 2)
                    ' Example: "00200@@000150" followed by a space gives option 200 with value
                    ' 150. The space is then skipped and the next option starts after it.
                    If Left(spos, 1) = "@" And optSlot < 2 Then
                        i = i + 2
                        Select Case spos
                            Case "@@"
                                optvals(optSlot) = Val(Mid(pdev, i, 6))
                                i = i + 6
                            Case "@$"
                                optvals(optSlot) = Trim(Mid(pdev, i, 256))
                                i = i + 256
                            Case "@."
                                optvals(optSlot) = Val(Mid(pdev, i, 16))
                                i = i + 16
                            Case "@:"
                                optvals(optSlot) = Val(Mid(pdev, i, 32))
                                i = i + 32
                        End Select
                    Else
                        ' The first pair not starting with "@", or a third value slot, skips one
                        ' separator character; setting optSlot to 3 ends the slot loop.
                        i = i + 1
                        optSlot = 3
                    End If
                Next

                'Options device
                params = AddOptionsParam(params, {udev, iopt, optvals(0), optvals(1)})

            Loop

            ' For "KS" runs, families &H1600 and &H1E00 with variant 0 become variant 7, or
            ' variant 4 when option 214 holds "CM" after its first character.
            If (udev = &H1E00S Or udev = &H1600S) And Left(CurrentRun(1), 2) = "KS" Then
                'N'est utilise que pour KSICM (si CncFodderVer <= 3)
                udev = udev + 7
                If FindParam(214S, params, param1, param2) Then
                    spos = param1
                    If spos.IndexOf("CM") > 0 Then
                        udev = udev - 7 + 4
                    End If
                End If
            End If

            ' FindUdev may rewrite udev and params(0) to the table code; a non-zero status lists
            ' the device instead of inserting it.
            udevStatus = FindUdev(udev, params)
            If udevStatus <> 0 Then
                i = UBound(ptparams)
                ReDim Preserve ptparams(i + 3)
                ' Statuses 1 and 2 are listed as "U" and status 3 as "P", followed by the first
                ' six characters of the dev line and the trimmed reference.
                If udevStatus <= 2 Then
                    ptparams(i + 1) = "U"
                Else
                    ptparams(i + 1) = "P"
                End If
                ptparams(i + 2) = Left(pdev, 6)  'udev ref
                If FindParam(214S, params, param1, param2) Then
                    ptparams(i + 3) = Trim(param1)
                Else
                    ptparams(i + 3) = ""
                End If
            Else
                'Ref device
                udev = udev And &H7E00S
                ' Each inserted device works in a pushed UCS that is popped after insertion.
                Call UCS("PUSH")

                ' Only the first dev line of the file is shifted along X by option 200 or turned
                ' 180 degrees, depending on its family.
                If nbdev = 1 Then
                    Select Case udev
                        Case &H600S, &H800S, &H1200S, &H1400S
                            If FindParam(200S, params, param1, param2) Then
                                If udev = &H600S And Left(CurrentRun(1), 2) = "KT" Then
                                    Call UCS("FORGET+TRANSX", param1)
                                    Call UCS("PUSH")
                                Else
                                    Call UCS("TRANSX", param1)
                                End If
                            End If
                        Case &HE00S
                            Call UCS("ROTZ", , 180)
                    End Select
                End If

                ' Family &H3600 is held back and inserted after the next "pos" line is applied;
                ' its pushed UCS is not popped here.
                If (udev <> &H3600S) Then
                    blk = InsertDev3D(params, bKS)
                    If Not blk Is Nothing Then cdev = cdev + 1
                    ' Verif references ...
                    VerifRef(blk, params, ptparams)
                    Call UCS("POP")
                Else
                    'Inhibt
                    deferredParams = params
                End If
            End If
1:
        Loop
997:        idev = idev - 1
999:        FileClose(1)
        ' After closing, cleanup runs once per pre-inserted REF device and then falls through to
        ' the summary.
        GoTo 2
998:        If cnt = 1 Then
            ' Extra REF devices only drop their UCS; the last one left (cnt = 1) gets the closing
            ' PreInsertDev3D call.
            Call PreInsertDev3D(Nothing, 2S, 0S)
        Else
            Call UCS("FORGET")
        End If
        cnt = cnt - 1
2:          If cnt > 0 Then GoTo 998

        ' idev starts at 1, loses 1 at 997 and gains 2 when a REF pre-insertion fails.
        ptparams(0) = idev
        ptparams(2) = cdev
        If (ssdev > 0) Then
            i = UBound(ptparams)
            ReDim Preserve ptparams(i + 2)
            ptparams(i + 1) = "#"
            ptparams(i + 2) = Str(ssdev)
        End If
        ' The summary replaces the table that FindUdev left in KVar.
        KVar = ptparams
    End Sub

    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Function VerifRef(ByRef ent As Autodesk.AutoCAD.Interop.Common.AcadBlockReference, ByRef params As Object, ByRef vRes As Object) As Boolean
        Dim i, lgth As Short
        Dim VALUE, attr, VALUE2 As Object
        Dim refe, newt, paramRef As String
        Dim msg As String, bAjoute As Boolean

        bAjoute = False
        If ent Is Nothing Then
            'Ajouter REF
            lgth = UBound(vRes)
            ReDim Preserve vRes(lgth + 3)
            vRes(lgth + 1) = "?"                     'Prevoir (REF)
            ' The inverse of the decoding in ImportDevs: &H1643 gives "11", "02", "03", so the
            ' text is "110203".
            refe = Format(params(0) \ 512, "00")     '(SUIV)
            refe = refe & Format((params(0) And &H1E0S) \ &H20, "00")
            refe = refe & Format(params(0) And &H1FS, "00")
            vRes(lgth + 2) = refe
            If FindParam(214S, params, VALUE, VALUE2) Then
                vRes(lgth + 3) = Trim(VALUE)         '(PROT)
            Else
                vRes(lgth + 3) = ""                  'Prevoir (ATTR)
            End If
        Else
            ' Without option 214 there is nothing to compare, and the block is accepted.
            If Not FindParam(214S, params, VALUE, VALUE2) Then
                bAjoute = True
            Else
                paramRef = Trim(CStr(VALUE))
                attr = ent.GetAttributes
                For i = 0 To UBound(attr)
                    ' Only the first attribute tagged "REF" is compared; trailing spaces of its
                    ' text are ignored.
                    If attr(i).TagString = "REF" Then
                        refe = RTrim(attr(i).TextString)
                        bAjoute = (refe = paramRef)
                        Exit For
                    End If
                Next
                If Not bAjoute Then
                    ' And binds tighter than Or, so either suffix pair alone (…ABGD4 to …ABGD5 or
                    ' …ABDD4 to …ABDD5) is replaced silently.
                    If Right(refe, 5) = "ABGD4" And Right(paramRef, 5) = "ABGD5" Or
                            Right(refe, 5) = "ABDD4" And Right(paramRef, 5) = "ABDD5" Then
                        attr(i).TextString = paramRef
                    ElseIf paramRef = refe & "SP" Then
                        attr(i).TextString = paramRef
                        newt = "SP"
                    Else
                        msg = GetMsg(2523) & " " & vbLf & refe & vbLf
                        msg = msg & GetMsg(2524) & " " & vbLf & paramRef
                        ' Any other difference asks the user with messages 2523 and 2524. On Yes,
                        ' the comment is set for a new "SP" reference and cleared when the old one
                        ' ended in "SP".
                        If MsgBox(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "GaltaZo") = MsgBoxResult.Yes Then
                            attr(i).TextString = paramRef
                            If Right(paramRef, 2) = "SP" Then
                                newt = "SP"
                            ElseIf Right(refe, 2) = "SP" Then
                                newt = "-"
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' The first "COM" attribute gets message 1725 for "SP", or an empty text for "-".
        If newt <> "" Then
            If newt = "SP" Then
                newt = GetMsg(1725) 'MTX dans le message
            Else
                newt = ""
            End If
            For i = 0 To UBound(attr)
                If attr(i).TagString = "COM" Then
                    attr(i).TextString = newt
                    Exit For
                End If
            Next
        End If
        VerifRef = bAjoute
    End Function
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Sub DisplayJct(ByRef dlg As Object, Optional ByVal bJ As Boolean = True, Optional ByVal bN As Boolean = True)

        Dim btn As Control, t As Single, val_jct As String, prodPrefix As String
        Dim bOK As Boolean

        ' BtnOption may not exist on every dialog; a missing member leaves btn Nothing.
        On Error Resume Next
        btn = dlg.BtnOption 'Eviter refus entree controle 'shares name ..."
        On Error GoTo 0
        prodPrefix = Left(Run.CurrentRun(1), 2)

        ' VISIBLE
        bOK = False
        ' The bJ argument is overwritten with False, so the layout block below never runs and
        ' FrmJct stays hidden.
        bJ = False 'I hate FRM SubJct !
        If prodPrefix = "KR" Then
            bOK = True
            If bJ Then
                ' The layout block grows the dialog by the gap between the OK and Cancel buttons,
                ' minus the OK width, plus the frame height. It then moves the frame to the OK row
                ' and pushes the buttons down by the same amount.
                t = dlg.BtnCancel.Left - dlg.BtnOK.Left
                t = t - dlg.BtnOK.width
                t = t + dlg.FrmJct.height
                dlg.height = dlg.height + t
                dlg.FrmJct.top = dlg.BtnOK.top
                dlg.BtnOK.top = dlg.BtnOK.top + t
                dlg.BtnCancel.top = dlg.BtnCancel.top + t
                If btn Is Nothing Then
                Else
                    btn.Top = btn.Top + t
                End If
            End If
            val_jct = dlg.FrmJct.Text
            If Right(val_jct, 1) = ":" Then dlg.FrmJct.Text = Left(val_jct, Len(val_jct) - 1)
        End If
        dlg.FrmJct.Visible = bOK And bJ
        dlg.CbJct.Enabled = bOK
        ' bOK is reset before the BtnNinv lines, so the button stays hidden and disabled, and
        ' ClickNinv therefore returns at once.
        bOK = False
        dlg.BtnNinv.Visible = False
        dlg.BtnNinv.Visible = bOK And bN And (Run.CurrentRun(3) <> 3S)
        dlg.BtnNinv.Enabled = bOK
    End Sub
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Sub ClickJct(ByRef dlg As Object, Optional ByVal clic As Short = 0)

        Dim s As Short, i, r, k As Short, itm As String

        If Not dlg.CbJct.Enabled Then Exit Sub
        '*********************************  CLIC COMBO JCT  **********************************************
        If clic > 1 Then
            k = clic And &H7E00S
            i = clic And &H1FS

            'Si toutes les jqtions sont possibles
            dlg.TxtJct.Tag = ""
            itm = "0" 'piquage droit ou gauche
            ' For families up to &H1400 other than &HA00, variants 1, 3, 4, 7 and 8 add entry "1".
            ' Other variants keep only "0" and set TxtJct.Tag to "0", which later makes the 217
            ' second value 0.
            If (k <= &H1400S And k <> &HA00S) Then
                'ALIM : + piquage en mm
                If (i = 1S Or i = 3S Or i = 4S Or i = 8S Or i = 7S) Then
                    itm = "1" & itm
                Else
                    dlg.TxtJct.Tag = "0"
                End If
            ElseIf (k < &H2A00S And i = 6S) Or (k >= &H2A00S And (i = 1S Or i = 4S)) Then
                'REFs : gauche ou droite en ... ?
                itm = "23" & itm
            ElseIf clic = &H1D61S Then
                'RPJ
                itm = "3" & itm 'piquage en mm
            Else
                itm = "1" & itm 'piquage en mm
            End If
            ' The combo Tag caches the entry list, so the combo is refilled only when the set of
            ' choices changes.
            If dlg.CbJct.Tag <> itm Then
                'On remplit la combo ...
                dlg.CbJct.Tag = itm
                s = dlg.CbJct.SelectedIndex
                If s >= 0 Then s = GetItemData(dlg.CbJct, s)
                dlg.CbJct.Items.Clear()
                ' The loop reuses k as the item data value, after the family test no longer needs
                ' it.
                For i = 1 To itm.Length
                    Select Case Mid(itm, i, 1)
                        Case "0"
                            r = 702S
                            k = 0S
                        Case "1"
                            r = 1411S
                            k = 20993S 'piquage en mm
                        Case "2"
                            r = 1410S
                            k = 20994S
                        Case "3"
                            r = 1411S
                            k = 23553S 'Gauche ou droite
                        Case Else
                            r = 0S
                    End Select
                    If r > 0 Then
                        dlg.CbJct.Items.Add(GetMsg(r))
                        SetItemData(dlg.CbJct, CStr(k))
                    End If
                Next
                ' Clearing the list leaves no selection, so the first entry is selected.
                If dlg.CbJct.SelectedIndex < 0 Then dlg.CbJct.SelectedIndex = 0
            End If

        ElseIf clic Then
            '***********************************  CLIC 2ND CMB JCT  **********************************************
            If dlg.CbJct.Enabled And (VarType(DlgVar) And VariantType.Array) <> 0 Then
                ' Entries whose data is 0 add nothing; each other pick appends another triple, and
                ' FindParam then returns the latest one.
                s = dlg.CbJct.SelectedIndex
                If s >= 0 Then
                    s = GetItemData(dlg.CbJct, s)
                    If s > 0 Then
                        If dlg.TxtJct.Tag = "0" Then i = 0 Else i = 1
                        ' DlgVar(0) fills the dropped first slot, so only 217, the data value and
                        ' the 0 or 1 flag are appended.
                        DlgVar = AddOptionsParam(DlgVar, {DlgVar(0), 217S, s, i})
                    End If
                End If
            End If
        End If
    End Sub
    '|==========================================================================================================================
    '|==========================================================================================================================
    '--------------------------------------------------------------------------------------------------------------------------
    Public Sub ClickNinv(ByRef dlg As Object, Optional ByVal clic As Short = 0)

        Dim s As Short, prodPrefix As String

        If Not dlg.BtnNinv.Enabled Then Exit Sub

        prodPrefix = Left(Run.CurrentRun(1), 2)
        ' Caption message 720 is for unchecked and 721 for checked; "KT" runs swap the two.
        If clic = 0 Then
            If dlg.BtnNinv.Checked Then s = 1 Else s = 0
            If prodPrefix = "KT" Then
                If s = 1 Then s = 0 Else s = 1
            End If
            s = s + 720
            dlg.BtnNinv.Text = GetMsg(s)
        Else
            ' Only a checked button writes option 218 = 1; unchecking leaves an existing 218 in
            ' DlgVar.
            If dlg.BtnNinv.Checked And (VarType(DlgVar) And VariantType.Array) <> 0 Then _
                Call UpdateParam(218S, DlgVar, 1, 0)
            If dlg.BtnNinv.Checked Then s = 1 Else s = 0
            ' The run property receives 1 or 0 whichever way the button is set.
            Call Run.SetProp(Run.CurrentRun(0), "Ninv", s)
        End If
    End Sub

End Module
