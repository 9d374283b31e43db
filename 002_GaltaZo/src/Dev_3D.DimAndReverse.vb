' Builds a comma-separated dimension string from a part's parameter list, and mirrors that list in
' place. GetDim looks up values by numeric code through FindParam and chooses the letter-keyed
' layout from the first two characters of Run.CurrentRun(1) and from bit fields of params(0). It
' then passes the string and params to the "__FinishDim" step through KVar and KVar2, and returns
' KVar as that step leaves it. ReverseParams swaps the direction bit fields in params(0), then
' swaps or re-bases the positional values through UpdateParam.
Imports acapp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports acadApp = Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Partial Module Dev_3D
    Private f As AcadLayer
    Private j As Boolean
    Private m As Object

    '----------------------------------------------------------------
    'Metric program string
    '----------------------------------------------------------------
    Function GetDim(ByRef params As Object, ByRef bLabel As Boolean) As String
        Dim i As Short
        ' This local j hides the module-level j for the whole function, so every use of j below is
        ' this Short.
        Dim j As Short
        Dim k As Short
        Dim temp(3) As Short
        Dim temp2(3) As Double
        Dim cadString As String
        Dim tempLine As String
        Dim metric As String
        Dim dimVar As Object
        Dim empty As Boolean
        Dim slasher As Boolean
        Dim modeAdd As Boolean
        Dim vLabel As Object
        ' The prefix chosen here selects the KT, KR, KH or generic layout below. i is capped to 4
        ' from 40 upward, and its value 3 drops the fourth value of each layout.
        metric = Left(Run.CurrentRun(1), 2)
        i = Run.CurrentRun(3)
        If i >= 40 Then
            i = 4
        End If
        cadString = ""
        'count line matches
        If FindParam(208, params, dimVar, vLabel) Or bLabel Then
            ' Collects codes 200 to 203 until the first one is missing, so j ends as the count
            ' found (0 to 4). For example, with 200 and 201 present and 202 missing, the loop
            ' exits with j = 2.
            For j = 0 To 3
                If Not FindParam((200 + j), params, dimVar, vLabel) Then
                    Exit For
                Else
                    temp(j) = dimVar
                End If
            Next j
            ' In mode &H600 (the bits params(0) And &H7E00), every prefix except KR drops the
            ' lengths, so neither "l=" nor lettered values are written.
            If (params(0) And &H7E00S) = &H600S And metric <> "KR" Then
                j = 0
            End If
            If j = 1 Then
                ' A single length is written unlettered, e.g. temp(0) = 250 gives "l=250".
                cadString = "l=" & Format(temp(0), "0")
            End If
            If j > 1 Then
                ' dimVar and vLabel are reused here as scratch. With code 212 present, dimVar
                ' holds the count, and the lettering runs in reverse order.
                If FindParam(212, params, dimVar, vLabel) Then
                    dimVar = j
                Else
                    dimVar = 0
                End If
                ' Builds from the last letter backwards by prepending. Example with three values
                ' and no 212: "a=temp(0),b=temp(1),c=temp(2)". With 212 present, vLabel = 3 - j,
                ' which gives "a=temp(2),b=temp(1),c=temp(0)".
                For j = j To 1 Step -1
                    If dimVar <> 0 Then
                        vLabel = dimVar - j
                    Else
                        vLabel = j - 1
                    End If
                    tempLine = Chr(96 + j) & "=" & Format(temp(vLabel), "0")
                    If j > 1 Then
                        tempLine = "," & tempLine
                    End If
                    cadString = tempLine & cadString
                Next j
            End If
            If Not bLabel Then
                ' Codes 204 to 207 fill temp2, and missing ones become 10000. The position part is
                ' written only when 205 is found and temp2(0) is not 10000.
                slasher = False
                For j = 0 To 3
                    If FindParam((204 + j), params, dimVar, vLabel) Then
                        temp2(j) = dimVar
                        If j = 1 And (temp2(0) <> 10000) Then
                            slasher = True
                        End If
                    Else
                        temp2(j) = 10000
                    End If
                Next j 'for j = 0 to 3
                'continue command string for line
                If slasher Then
                    If cadString <> "" Then
                        cadString = cadString & ","
                    End If
                    If metric = "KT" Then
                        ' first handle fillet, slot end and edge style change
                        If Left(cadString, 2) = "l=" Then
                            cadString = "a=" & Mid(cadString, 3)
                        End If
                        ' j now holds the horizontal direction bits (params(0) And &H1E0), which
                        ' pick the KT layout.
                        j = params(0) And &H1E0S
                        'for fillets
                        If (params(0) And &H7E00S) = &H600S Then
                            ' When 215 is missing, "t=0" is written, while 216 is written only
                            ' when present.
                            If Not FindParam(215, params, dimVar, vLabel) Then
                                dimVar = 0
                            End If
                            cadString = cadString & "t=" & Format(dimVar, "0")
                            cadString = cadString & ",e=" & Format(Math.Abs(temp2(0)), "0")
                            If i <> 3 Then
                                cadString = cadString & ",n=" & Format(Math.Abs(temp2(3)), "0")
                            End If
                            If FindParam(216, params, dimVar, vLabel) Then
                                cadString = cadString & ",f=" & Format(dimVar, "0")
                            End If
                            ' for Slots
                        ElseIf j = 64 Or j = 288 Or j = 320 Or j = 224 Or j = 256 Then
                            ' These slot directions write the raw positions, with r and s negated.
                            cadString = cadString & "p=" & Format(temp2(0), "0")
                            cadString = cadString & ",q=" & Format(temp2(1), "0")
                            cadString = cadString & ",r=" & Format(-temp2(2), "0")
                            If i <> 3 Then
                                cadString = cadString & ",s=" & Format(-temp2(3), "0")
                            End If
                        Else
                            ' Otherwise the gaps between successive positions are written. For
                            ' example, 500, 300 and 100 with i = 3 give "j=200,k=200".
                            cadString = cadString & "j=" & Format(temp2(0) - temp2(1), "0")
                            cadString = cadString & ",k=" & Format(temp2(1) - temp2(2), "0")
                            If i <> 3 Then
                                cadString = cadString & ",m=" & Format(temp2(2) - temp2(3), "0")
                            End If
                        End If
                    ElseIf metric = "KR" Then
                        ' New Slot Gadget
                        j = params(0) And &H1E0S
                        ' The "m=" prefix is added only in mode &H600 with direction &HA0 (m=2) or
                        ' &H140 (m=1).
                        If ((params(0) And &H7E00S) = &H600S And (j = &HA0 Or j = &H140)) Then
                            ' Type of gadget
                            If j = &H140 Then
                                ' Curved Slot
                                cadString = cadString & "m=1,"
                            Else
                                cadString = cadString & "m=2,"
                            End If
                        End If
                        ' KR always writes absolute gaps, so the order of positions does not
                        ' change the sign.
                        cadString = cadString & "p=" & Format(Math.Abs(temp2(0) - temp2(1)), "0")
                        cadString = cadString & ",q=" & Format(Math.Abs(temp2(1) - temp2(2)), "0")
                        If i <> 3 Then
                            cadString = cadString & ",r=" & Format(Math.Abs(temp2(2) - temp2(3)), "0")
                        End If
                        ' "s=" appears only when i is 5 and code 219 is present, measured from the
                        ' fourth position.
                        If i = 5 Then
                            If FindParam(219, params, dimVar, vLabel) Then
                                ' slot length
                                cadString = cadString & ",s=" & Format(Math.Abs(temp2(3) - dimVar), "0")
                            End If
                        End If
                        If FindParam(220, params, dimVar, vLabel) Then
                            ' bulge width
                            cadString = cadString & ",u=" & Format(dimVar, "0")
                        End If
                        If FindParam(221, params, dimVar, vLabel) Then
                            ' bulge length
                            cadString = cadString & ",v=" & Format(dimVar, "0")
                        End If
                    Else ' generic dim
                        ' Any other prefix writes only the absolute distance between the first two
                        ' positions.
                        cadString = cadString & "e=" & Format(Math.Abs(temp2(1) - temp2(0)), "0")
                    End If
                End If 'slasher=true
            End If 'not bLabel
        End If
        If Not bLabel Then
            ' This part, and everything below it, is skipped for labels (bLabel True), which then
            ' get only the lengths part.
            If FindParam(6, params, dimVar, vLabel) Then
                If cadString <> "" Then
                    cadString = cadString & ","
                End If
                cadString = cadString & "W=" & Format(dimVar, "")
            End If
            ' counter sink and spot facing values
            slasher = metric = "KH"

            ' temp(0..2) is reused to hold the codes 128, 256 and 512 looked up in the loop. Only
            ' the first value found gets the "7=" prefix, so the result reads like "7=a10,b40".
            temp(0) = 128
            temp(1) = 256
            temp(2) = 512
            empty = True
            For j = 0 To 2
                If FindParam(temp(j), params, dimVar, vLabel) Then
                    temp(3) = dimVar
                    tempLine = ""
                    If cadString <> "" Then
                        cadString = cadString & ","
                    End If
                    If empty Then
                        cadString = cadString & "7="
                        empty = False
                    End If
                    ' With 212 present, each value is turned into its distance from the matching
                    ' length 200+j. KH then adds the later lengths on top.
                    If FindParam(212, params, dimVar, vLabel) Then
                        FindParam((200 + j), params, dimVar, vLabel)
                        temp(3) = dimVar - temp(3)
                        If slasher Then
                            If j < 2 Then
                                If FindParam(202, params, dimVar, vLabel) Then
                                    temp(3) = temp(3) + dimVar
                                End If
                            End If
                            If j < 1 Then
                                If FindParam(201, params, dimVar, vLabel) Then
                                    temp(3) = temp(3) + dimVar
                                End If
                            End If
                        End If
                    Else
                        ' Without 212, KH accumulates the earlier lengths instead. For example,
                        ' code 512 = 30 with 200 = 100 and 201 = 50 gives 180.
                        If slasher Then
                            If j > 0 Then
                                FindParam(200, params, dimVar, vLabel)
                                temp(3) = temp(3) + dimVar
                            End If
                            If j > 1 Then
                                FindParam(201, params, dimVar, vLabel)
                                temp(3) = temp(3) + dimVar
                            End If
                        End If
                    End If
                    ' Other prefixes put a letter before the value when 201 exists. The letter
                    ' follows j, mirrored when 212 is present: 2 - k if 202 exists, else 1 - k.
                    ' For example, code 256 without 212 gives "b".
                    modeAdd = Not slasher
                    If modeAdd And FindParam(201, params, dimVar, vLabel) Then
                        k = j
                        If FindParam(212, params, dimVar, vLabel) Then
                            If FindParam(202, params, dimVar, vLabel) Then
                                k = 2 - k
                            Else
                                k = 1 - k
                            End If
                        End If
                        tempLine = Chr(97 + k)
                    End If
                    cadString = cadString & tempLine & Format(temp(3), "0")
                End If
            Next j

            ' radius values
            If FindParam(32, params, dimVar, vLabel) Then
                j = 1
            Else
                j = 0
            End If
            ' When both 32 and 64 are found, only "N=" is written, using the value of 64.
            If FindParam(64, params, dimVar, vLabel) Then
                j = 2
            End If
            If j > 0 Then
                If cadString <> "" Then
                    cadString = cadString & ","
                End If
                If j = 1 Then
                    tempLine = "M"
                Else
                    tempLine = "N"
                End If
                cadString = cadString & tempLine & "=" & Format(dimVar, "0")
            End If
        End If
        ' The result is read back from KVar after Execute, so any change "__FinishDim" makes to
        ' KVar is what the caller receives.
        KVar = cadString
        KVar2 = params
        Execute("__FinishDim")
        GetDim = KVar
    End Function

    Sub ReverseParams(ByRef params As Object)
        'Sub_Reverses coordinates or positions so text is read left to right
        Dim j As Short
        Dim mode_Renamed As Short
        Dim hDirection As Short          'holds direction
        Dim vDirection As Short          'holds direction
        Dim hBlankHolder As Short
        Dim hDim1 As Short
        Dim hDim2 As Short
        Dim hDim3 As Short
        Dim vDim1 As Short
        Dim vDim2 As Short
        Dim vDim3 As Short
        Dim dvar As Object
        Dim vLabel As Object
        Dim buffer As Object
        ' params(0) packs three fields: mode in bits &H7E00, horizontal direction in &H1E0, and
        ' vertical direction in &H1F.
        mode_Renamed = params(0) And &H7E00S
        hDirection = params(0) And &H1E0S
        vDirection = params(0) And &H1FS
        'reverse h direction
        buffer = New Object() {0}
        ' Each table starts with its length, followed by pairs at indexes (1,2), (3,4) and so on.
        ' A matching value is replaced by its partner. An unlisted mode gives length 0, and the
        ' loop then does nothing.
        Select Case mode_Renamed
            Case &H2A00S, &H2C00S
                buffer = New Object() {2, &H20S, &H40S}
            Case &H2E00S
                buffer = New Object() {2, &H60S, &H80S}
            Case &H3000S
                buffer = New Object() {8, &HA0S, &H140S, &HC0S, &H180S, &HE0S, &H120S, &H100S, &H160S}
            Case &H3200S
                buffer = New Object() {8, &HA0S, &H180S, &HC0S, &H140S, &HE0S, &H160S, &H100S, &H120S}
            Case &H400S
                buffer = New Object() {4, &H60S, &H80S, &HE0S, &H100S}
        End Select
        ' The scan runs from the last pair down. For example, in mode &H2A00 a direction of &H20
        ' matches buffer(1) and becomes &H40. An unmatched horizontal value is kept.
        j = buffer(0)
        While j >= 1
            If hDirection = buffer(j) Then
                hDirection = buffer(j - 1)
                Exit While
            ElseIf hDirection = buffer(j - 1) Then
                hDirection = buffer(j)
                Exit While
            End If
            j -= 2S
        End While
        'reverse v direction
        buffer = New Object() {0}
        Select Case mode_Renamed
            Case &H2C00S
                buffer = New Object() {4, 7S, 8S, 9S, 10S}
            Case &H200S, &H400S, &H600S, &H800S, &HC00S, &H1000S, &H1200S, &H1400S
                buffer = New Object() {10, 8S, 9S, 7S, 10S, 3S, 5S, 4S, 6S, 1S, 2S}
        End Select
        ' For example, in mode &H200 a vertical value of 3 is first matched at j = 6 (buffer(5))
        ' and becomes 5.
        j = buffer(0)
        While j >= 1
            If vDirection = buffer(j) Then
                vDirection = buffer(j - 1)
                Exit While
            ElseIf vDirection = buffer(j - 1) Then
                vDirection = buffer(j)
                Exit While
            End If
            j -= 2S
        End While
        ' j drops below 1 only when no pair matched, and in that case the vertical field is
        ' cleared, including for modes without a table.
        If j < 1 Then
            vDirection = 0S
        End If
        'find the direction, assign val
        j = mode_Renamed + hDirection + vDirection
        'assign direction to data
        If FindUdev(j, Nothing) = 0S Then
            ' The new code is written only when FindUdev returns 0 for it. The coordinate swaps
            ' below still run either way.
            params(0) = j
        End If

        'reverse coordinates
        hBlankHolder = 0S
        hDim2 = 0S
        hDim3 = 0S
        vDim1 = 0S
        ' Codes 128, 256 and 512 default to 0, and only values above 0 are re-based below.
        If FindParam(128, params, dvar, vLabel) Then
            vDim2 = dvar
        Else
            vDim2 = 0S
        End If
        If FindParam(256, params, dvar, vLabel) Then
            hDim1 = dvar
        Else
            hDim1 = 0S
        End If
        If FindParam(512, params, dvar, vLabel) Then
            vDim3 = dvar
        Else
            vDim3 = 0S
        End If
        ' Code 200 must be present for anything to move. The chain then goes deeper for each of
        ' 201, 202 and 203 found.
        If FindParam(200, params, dvar, vLabel) Then
            hBlankHolder = dvar
            If FindParam(201, params, dvar, vLabel) Then
                hDim2 = dvar
                If FindParam(202, params, dvar, vLabel) Then
                    hDim3 = dvar
                    If FindParam(203, params, dvar, vLabel) Then
                        vDim1 = dvar
                        ' With all four present, mode &H3200 swaps 200 with 203 and 201 with 202.
                        ' Other modes swap 200 with 202 and 201 with 203.
                        If mode_Renamed = &H3200S Then
                            UpdateParam(200, params, vDim1, 0)
                            UpdateParam(203, params, hBlankHolder, 0)
                            UpdateParam(201, params, hDim3, 0)
                            UpdateParam(202, params, hDim2, 0)
                        Else
                            UpdateParam(200, params, hDim3, 0)
                            UpdateParam(202, params, hBlankHolder, 0)
                            UpdateParam(201, params, vDim1, 0)
                            UpdateParam(203, params, hDim2, 0)
                        End If
                    Else
                        ' With three present, 200 and 202 swap, and the 128 offset moves to 512,
                        ' measured from the old 200. For example, 200 = 500 and 128 = 120 give 512
                        ' = 380.
                        UpdateParam(200, params, hDim3, 0)
                        UpdateParam(202, params, hBlankHolder, 0)
                        If vDim2 > 0S Then
                            UpdateParam(128, params, Nothing, Nothing)
                            UpdateParam(512, params, hBlankHolder - vDim2, 0)
                        End If
                        If hDim1 > 0S Then
                            UpdateParam(256, params, hDim2 - hDim1, 0)
                        End If
                        If vDim3 > 0S Then
                            ' The guard stops the 512 entry that was just written from the 128
                            ' value from being passed Nothing again.
                            If vDim2 <= 0S Then UpdateParam(512, params, Nothing, Nothing)
                            UpdateParam(128, params, hDim3 - vDim3, 0)
                        End If
                    End If
                Else
                    ' With two present, 200 and 201 swap. 128 moves to 256 as the old 200 minus
                    ' it, and 256 moves to 128 as the old 201 minus it.
                    UpdateParam(200, params, hDim2, 0)
                    UpdateParam(201, params, hBlankHolder, 0)
                    If vDim2 > 0S Then
                        UpdateParam(128, params, Nothing, Nothing)
                        UpdateParam(256, params, hBlankHolder - vDim2, 0)
                    End If
                    If hDim1 > 0S Then
                        ' Here too, the guard keeps the 256 value written just above.
                        If vDim2 <= 0S Then UpdateParam(256, params, Nothing, Nothing)
                        UpdateParam(128, params, hDim2 - hDim1, 0)
                    End If
                End If
            ElseIf vDim2 > 0S Then
                ' With only 200 present, 128 is re-based in place, e.g. 500 and 120 give 380.
                UpdateParam(128, params, hBlankHolder - vDim2, Nothing)
            End If
        End If
    End Sub
End Module
