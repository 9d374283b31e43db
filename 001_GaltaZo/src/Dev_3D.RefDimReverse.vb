' Builds and rewrites the parameter sets of 3D parts: it inserts a part's block, picks its
' reference layer, formats its dimension text and mirrors its parameters end for end. Each routine
' reads a coded parameter list through FindParam, using numeric codes such as 200-203 for segment
' lengths and &H80, &H100 and &H200 for offsets. Element 0 of params is a part code split into
' three bit fields: &H7E00 for the family, &H1E0 for the kind and &H1F for the orientation. GetRef
' and GetDim pass their result through the shared KVar and the parameters through KVar2 to a
' script run by Execute, then return whatever the script leaves in KVar.
Imports Autodesk.AutoCAD.Interop.Common

Partial Module Dev_3D


  '########################################################################################################################
  Sub Insert3D()

    Dim vResult As Object
    ' vVar holds the current KVar as the parameter list searched for codes 209 and 211.
    Dim vVar As Object = KVar
    Dim vResult2 As Object
    Dim sBlockName As String
    Dim oBlkRef As AcadBlockReference

    If FindParam(209, vVar, vResult, vResult2) Then
      sBlockName = vResult
      oBlkRef = Insert(sBlockName, PT000, 1, 0)
      ' The new reference is exploded only when the value of code 211 has bit &H400 set, so &H401
      ' explodes it and &H1 does not.
      If (oBlkRef IsNot Nothing) And FindParam(211, vVar, vResult, vResult2) AndAlso (vResult And &H400S) <> 0 Then
        ExplodeStretch(oBlkRef, True, True, "0")
      End If
    End If

  End Sub


  '########################################################################################################################
  Function GetRef(ByRef params As Object) As String

    Dim i, j, n As Short
    Dim sLayer As String = ""
    Dim sType As String
    Dim vResult, vResult2 As Object

    ' A value under code 210 is used directly as the layer and skips the table search.
    If Not FindParam(210, params, vResult, vResult2) Then
      Execute("__Refs")
      ' KVar is read as flat triples: a part code pattern, a limit word and a layer string.
      For i = 0 To UBound(KVar) - 2 Step 3
        n = KVar(i)
        j = params(0)
        If (n And &H1E0) = 0 Then j = j And &HFE1FS
        If (n And &H1F) = 0 Then j = j And &HFFE0S

        ' The low 12 bits of the limit word are an upper bound on CurrentRun(2), and the bits
        ' above them must equal CurrentRun(3). A zero in either part means no check; any failure
        ' forces j to 0 so the entry cannot match.
        Dim limit As Short = KVar(i + 1) And &HFFF
        If (limit > 0) And (CurrentRun(2) > limit) Then j = 0
        limit = KVar(i + 1) \ &H1000
        If (limit > 0) And (CurrentRun(3) <> limit) Then j = 0

        If n = j Then
          sLayer = KVar(i + 2)
          sType = Mid(sLayer, 3, 1)
          ' A layer whose third character is A or C is accepted only if CurrentRun(1) is "KSC" or
          ' has the same third character. Otherwise the search continues, and the first accepted
          ' entry ends the loop. With no match the layer is empty.
          If Not (((sType = "A") Or (sType = "C")) And (CurrentRun(1) <> "KSC") And (Mid(CurrentRun(1), 3, 1) <> sType)) Then Exit For
          sLayer = ""
        End If
      Next
    Else
      sLayer = vResult
    End If
    ' The script may change both values, so params is read back from KVar2 and the result from
    ' KVar.
    KVar = sLayer
    KVar2 = params
    Execute("__FinishRef")
    params = KVar2
    Return KVar

  End Function


  '########################################################################################################################
  Function GetDim(ByRef params As Object, Optional ByRef bLabel As Boolean = False) As String

    Dim i, nC, nD As Short
    Dim d1(3) As Short, d2(3) As Double
    Dim sR As String, sN As String
    Dim sProd As String

    sProd = Left(CurrentRun(1), 2)
    nD = CurrentRun(3)
    ' Values of 40 and above count as 4, which only matters for the checks against 3 and 5 below.
    If nD >= 40 Then nD = 4

    sR = ""
    Dim vResult, vResult2 As Object
    Dim bDist, bHeight As Boolean
    If FindParam(208, params, vResult, vResult2) Or bLabel Then
      ' Reads consecutive codes 200-203 until one is missing. i ends as the count found, which is
      ' 4 if all four are present.
      For i = 0 To 3
        If Not FindParam(200 + i, params, vResult, vResult2) Then Exit For
        d1(i) = vResult
      Next
      ' For family &H600, products other than KR drop the length letters.
      If ((params(0) And &H7E00S) = &H600S) And (sProd <> "KR") Then i = 0

      If i = 1 Then
        sR = "l=" & Format(d1(0), "0")
      End If

      ' With code 212 present the letters run in reverse. For lengths 10, 20 and 30 the result is
      ' "a=30,b=20,c=10" instead of "a=10,b=20,c=30".
      If i > 1 Then
        If FindParam(212, params, vResult, vResult2) Then
          vResult = i
        Else
          vResult = 0
        End If
        For i = i To 1 Step -1
          If vResult <> 0 Then
            vResult2 = vResult - i
          Else
            vResult2 = i - 1
          End If

          sN = Chr(96 + i) & "=" & Format(d1(vResult2), "0")

          If (i > 1) Then sN = "," & sN
          sR = sN & sR
        Next
      End If

      If Not bLabel Then
        bDist = False
        ' A missing code among 204-207 is stored as 10000. Distance text is added only when both
        ' 204 and 205 are found.
        For i = 0 To 3
          If FindParam(204 + i, params, vResult, vResult2) Then
            d2(i) = vResult
            If (i = 1) And (d2(0) <> 10000) Then bDist = True
          Else
            d2(i) = 10000
          End If
        Next

        If bDist Then
          If sR <> "" Then sR += ","

          If sProd = "KT" Then
            ' KT renames a single length to "a=".
            If Left(sR, 2) = "l=" Then sR = "a=" & Mid(sR, 3)

            i = params(0) And &H1E0S
            If (params(0) And &H7E00S) = &H600S Then
              If Not FindParam(215, params, vResult, vResult2) Then
                vResult = 0
              End If
              sR += "t=" & Format(vResult, "0")
              sR += ",e=" & Format(Math.Abs(d2(0)), "0")
              If nD <> 3 Then sR += ",n=" & Format(Math.Abs(d2(3)), "0")
              If FindParam(216, params, vResult, vResult2) Then
                sR += ",f=" & Format(vResult, "0")
              End If
            ElseIf (i = &H40) Or (i = &H120) Or (i = &H140) Or (i = &HE0) Or (i = &H100) Then
              sR += "p=" & Format(d2(0), "0")
              sR += ",q=" & Format(d2(1), "0")
              sR += ",r=" & Format(-d2(2), "0")
              If nD <> 3 Then sR += ",s=" & Format(-d2(3), "0")
            Else
              sR += "j=" & Format(d2(0) - d2(1), "0")
              sR += ",k=" & Format(d2(1) - d2(2), "0")
              If nD <> 3 Then sR += ",m=" & Format(d2(2) - d2(3), "0")
            End If

          ElseIf sProd = "KR" Then

            i = params(0) And &H1E0S
            ' Family &H600 with kind 320 adds "m=1," and with kind 160 adds "m=2,".
            If ((params(0) And &H7E00S) = &H600S) And (i = 160 Or i = 320) Then
              If i = 320 Then sR += "m=1," Else sR += "m=2,"
            End If
            sR += "p=" & Format(Math.Abs(d2(0) - d2(1)), "0")
            sR += ",q=" & Format(Math.Abs(d2(1) - d2(2)), "0")
            If nD <> 3 Then sR += ",r=" & Format(Math.Abs(d2(2) - d2(3)), "0")
            ' The s step is written only when nD is 5, measured from the level under code 219.
            If nD = 5 Then If FindParam(219, params, vResult, vResult2) Then sR += ",s=" & Format(Math.Abs(d2(3) - vResult), "0")
            If FindParam(220, params, vResult, vResult2) Then sR += ",u=" & Format(vResult, "0")
            If FindParam(221, params, vResult, vResult2) Then sR += ",v=" & Format(vResult, "0")

          Else

            sR += "e=" & Format(Math.Abs(d2(1) - d2(0)), "0")

          End If
        End If
      End If
    End If

    If Not bLabel Then
      If FindParam(6, params, vResult, vResult2) Then
        If sR <> "" Then sR += ","
        sR += "W=" & Format(vResult, "")
      End If

      bHeight = (sProd = "KH")
      ' d1 is reused to hold the offset codes, with d1(3) as the working value. bDist now marks
      ' the first offset, which gets the "7=" prefix.
      d1(0) = &H80 : d1(1) = &H100 : d1(2) = &H200 : bDist = True

      For i = 0 To 2
        If FindParam(d1(i), params, vResult, vResult2) Then
          d1(3) = vResult
          sN = ""
          If sR <> "" Then sR += ","
          If bDist Then sR += "7=" : bDist = False

          ' With code 212 present, an offset is measured from the other end, as the matching
          ' length minus the offset. For KH the later lengths are then added.
          If FindParam(212, params, vResult, vResult2) Then
            FindParam(200 + i, params, vResult, vResult2)
            d1(3) = (vResult - d1(3))
            If bHeight Then
              If i < 2 Then
                If FindParam(202, params, vResult, vResult2) Then
                  d1(3) = d1(3) + vResult
                End If
              End If
              If i < 1 Then
                If FindParam(201, params, vResult, vResult2) Then
                  d1(3) = d1(3) + vResult
                End If
              End If
            End If
          ElseIf bHeight Then
            If i > 0 Then
              FindParam(200, params, vResult, vResult2) : d1(3) = d1(3) + vResult
            End If
            If i > 1 Then
              FindParam(201, params, vResult, vResult2) : d1(3) = d1(3) + vResult
            End If
          End If

          ' Parts other than KH get a letter by index once code 201 exists. With code 212 the
          ' letter is mirrored: 2-i when 202 exists, otherwise 1-i.
          If Not bHeight And FindParam(201, params, vResult, vResult2) Then
            nC = i
            If FindParam(212, params, vResult, vResult2) Then
              If FindParam(202, params, vResult, vResult2) Then
                nC = 2 - nC
              Else
                nC = 1 - nC
              End If
            End If
            sN = Chr(97 + nC)
          End If

          sR += sN & Format(d1(3), "0")
        End If
      Next

      If FindParam(32, params, vResult, vResult2) Then i = 1 Else i = 0
      ' N is written instead of M when code 64 is present.
      If FindParam(64, params, vResult, vResult2) Then i = 2
      If i > 0 Then
        If sR <> "" Then sR += ","
        If i = 1 Then sN = "M" Else sN = "N"
        sR += sN & "=" & Format(vResult, "0")
      End If
    End If

    ' This uses the same KVar/KVar2 hand-off as GetRef, but params is not read back afterwards.
    KVar = sR
    KVar2 = params
    Execute("__FinishDim")
    Return KVar

  End Function


  '########################################################################################################################
  Sub ReverseParams(ByRef params As Object)

    Dim i, j, n As Short
    Dim n2, off2, off3, off1 As Short
    Dim vResult, vResult2 As Object

    ' The code is split into three fields, bits 9-14, 5-8 and 0-4, and these are rebuilt in the
    ' same way.
    Dim iFamily As Short = params(0) And &H7E00S
    Dim iKind As Short = params(0) And &H1E0S
    Dim iOrient As Short = params(0) And &H1FS
    ' Element 0 of pairs is its length, and the rest are partner pairs. The loop swaps the kind
    ' with its partner, so for ZED &H60 and &H80 trade places, and a kind without a partner stays
    ' as it is.
    Dim pairs As Object = New Object() {0}
    Select Case iFamily
      Case ELBOW, TEE : pairs = New Object() {2, &H20S, &H40S}
      Case ZED : pairs = New Object() {2, &H60S, &H80S}
      Case EDGEFLAT : pairs = New Object() {8, &HA0S, &H140S, &HC0S, &H180S, &HE0S, &H120S, &H100S, &H160S}
      Case FOURLEGS : pairs = New Object() {8, &HA0S, &H180S, &HC0S, &H140S, &HE0S, &H160S, &H100S, &H120S}
      Case ALIM_ELBOW : pairs = New Object() {4, &H60S, &H80S, &HE0S, &H100S}
    End Select
    i = pairs(0)
    Do While i >= 1
      If iKind = pairs(i) Then
        iKind = pairs(i - 1) : Exit Do
      ElseIf iKind = pairs(i - 1) Then
        iKind = pairs(i) : Exit Do
      End If
      i -= 2
    Loop

    pairs = New Object() {0}
    Select Case iFamily
      Case TEE
        pairs = New Object() {4, &H7S, &H8S, &H9S, &HAS}
      Case 512, 1024, 1536, 2048, 3072, 4096, 4608, 5120
        pairs = New Object() {10, &H8S, &H9S, &H7S, &HAS, &H3S, &H5S, &H4S, &H6S, &H1S, &H2S}
    End Select
    i = pairs(0)
    Do While i >= 1
      If iOrient = pairs(i) Then
        iOrient = pairs(i - 1) : Exit Do
      ElseIf iOrient = pairs(i - 1) Then
        iOrient = pairs(i) : Exit Do
      End If
      i -= 2
    Loop
    ' An orientation without a partner, or a family with no orientation table, becomes 0.
    If i < 1 Then iOrient = 0

    i = iFamily + iKind + iOrient
    ' The mirrored code replaces params(0) only when FindUdev returns 0 for it.
    If FindUdev(i, Nothing) = 0 Then params(0) = i
    j = 0 : i = 0 : n = 0 : n2 = 0
    If FindParam(&H80S, params, vResult, vResult2) Then off1 = vResult Else off1 = 0
    If FindParam(&H100S, params, vResult, vResult2) Then off2 = vResult Else off2 = 0
    If FindParam(&H200S, params, vResult, vResult2) Then off3 = vResult Else off3 = 0
    ' How the lengths are swapped depends on how many of codes 200-203 are present in a row. With
    ' four lengths 1, 2, 3 and 4, FOURLEGS gives 4, 3, 2, 1 and the others give 3, 4, 1, 2.
    If FindParam(200, params, vResult, vResult2) Then
      j = vResult
      If FindParam(201, params, vResult, vResult2) Then
        i = vResult
        If FindParam(202, params, vResult, vResult2) Then
          n = vResult
          If FindParam(203, params, vResult, vResult2) Then
            n2 = vResult

            If iFamily = FOURLEGS Then

              UpdateParam(200, params, n2, 0)
              UpdateParam(203, params, j, 0)
              UpdateParam(201, params, n, 0)
              UpdateParam(202, params, i, 0)
              Return
            End If

            UpdateParam(200, params, n, 0)
            UpdateParam(202, params, j, 0)
            UpdateParam(201, params, n2, 0)
            UpdateParam(203, params, i, 0)
            Return
          End If

          ' With three lengths the first and third swap, and each offset is re-measured from the
          ' opposite end. For example, j=1000 with off1=200 writes 800 under &H200.
          UpdateParam(200, params, n, 0)
          UpdateParam(202, params, j, 0)
          If off1 > 0 Then
            ' The offset moves to the opposite end and is measured from it (j - off1).
            UpdateParam(&H80S, params, Nothing, Nothing)
            UpdateParam(&H200S, params, j - off1, 0)
          End If
          If off2 > 0 Then UpdateParam(&H100S, params, i - off2, 0)
          If off3 > 0 Then
            ' &H200 is passed Nothing only when off1 did not just write to it.
            If off1 <= 0 Then UpdateParam(&H200S, params, Nothing, Nothing)
            UpdateParam(&H80S, params, n - off3, 0)
          End If

          Return

        Else
          ' With two lengths they swap, and the &H80 and &H100 offsets trade places, each
          ' re-measured from the other end.
          UpdateParam(200, params, i, 0)
          UpdateParam(201, params, j, 0)

          If off1 > 0 Then
            UpdateParam(&H80S, params, Nothing, Nothing)
            UpdateParam(&H100S, params, j - off1, 0)
          End If
          If off2 > 0 Then
            If off1 <= 0 Then UpdateParam(&H100S, params, Nothing, Nothing)
            UpdateParam(&H80S, params, i - off2, 0)
          End If

          Return
        End If

      ElseIf off1 > 0 Then

        ' With a single length, the &H80 offset is re-measured from the far end in place.
        UpdateParam(&H80S, params, j - off1, Nothing)

      End If
    End If
  End Sub


End Module
