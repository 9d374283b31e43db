' Backs an AutoCAD import dialog that works in two modes chosen by the shared DlgVar. When DlgVar
' is Nothing, the user picks a .C3D file; its header is read and checked against the product
' tables, then summarised on screen. When DlgVar holds a file name and a result list, the dialog
' shows that result read-only. A successful check leaves runData for BtnImport, which hands it to
' DlgNewRun through DlgVar and reads DlgRet afterwards.
Option Strict Off
Option Explicit On
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Partial Friend Class DlgImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the run description {name, product, rating, poles, option, comment, ""} built from a
    ''' valid file, or Nothing when the last file failed, so BtnImport only ever sees checked data.
    ''' </summary>
    Dim runData As Object

    Private Sub DlgImport_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim res As Object
        Dim cres As String

        ' DlgRet is 3 until a button sets it, so closing the window any other way leaves 3 for the
        ' caller.
        DlgRet = 3

        Translate(Me)

        ' Without DlgVar the form stays in file-select mode and only the prompt is shown.
        If DlgVar Is Nothing Then
            EdtFile.Text = GetMsg(2512)
            Exit Sub
        End If

        EdtFile.Text = DlgVar(0)
        EdtFile.Enabled = True

        Frame2.Text = GetMsg(2530)
        TxtInfo1.Visible = False
        TxtInfo2.Visible = False
        TxtBad.Visible = False
        EdtRes.Visible = True

        ' DlgVar(1) is the result list that FormatRes expects.
        res = DlgVar(1)
        cres = FormatRes(res)
        EdtRes.Text = cres
        EdtRes.Focus()
        EdtRes.SelectionStart = 0

        BtnSelect.Visible = False
        BtnImport.Visible = False
        BtnCancel.Text = GetMsg(200)

    End Sub

    ''' <summary>
    ''' Reads the chosen file's header in a fixed field order and builds CanCADfls as a bit set. Bit
    ''' 1 means reading stopped, 2 means a bad rating, 4 bad poles and 8 a bad option.
    ''' </summary>
    Private Sub BtnSelect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnSelect.Click

        Dim i, rc, pv As Short
        Dim cdrate, cdpole, cdopt As Short
        Dim CanCADfls As Short
        Dim mq As Boolean
        Dim cpolName, cprod, cname, ccomment, cpos, cmsg As String

        ' show the Open File dialog.

        On Error GoTo quitq

        DlgOpenFile.Filter = "*.C3D|*.C3D"

        DlgOpenFile.CheckFileExists = True
        DlgOpenFile.RestoreDirectory = True

        ' set to My Documents.

        DlgOpenFile.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

        If DlgOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        EdtFile.Enabled = True

        EdtFile.Text = DlgOpenFile.FileName

        ' A failure in opening the file jumps to quitq, which skips FileClose and leaves the
        ' previous display unchanged.
        FileOpen(1, EdtFile.Text, OpenMode.Input)

        ' lecture des propriétés de la tranche

        CanCADfls = 1

        ' From here on, a read error jumps to quit with bit 1 still set.
        On Error GoTo quit

        Tools.ReadNumber("fver", 0)
        cname = Tools.ReadString("name", 1)

        cmsg = GetMsg(511)
        cpos = cname

        ccomment = Tools.ReadString("comment", 1)
        cmsg = cmsg & Chr(10) & GetMsg(513)
        cpos = cpos & Chr(10) & ccomment

        cprod = Tools.ReadString("prod", 1)
        cmsg = cmsg & Chr(10) & GetMsg(610)
        cpos = cpos & Chr(10) & GetProdName(cprod, 1)

        ' The product code is renamed here, after the displayed name has already been taken from
        ' the original code.
        If cprod = "KSA" Then cprod = "KSAold"

        cdrate = Tools.ReadNumber("rating", 1)
        cpos = cpos & " -" & Str(cdrate) & " A"
        ' For KT products, 3000 is looked up as 3200 and 1200 as 1250. The text shown keeps the
        ' value as read.
        If Strings.Left(cprod, 2) = "KT" Then
            If cdrate = 3000 Then cdrate = 3200
            If cdrate = 1200 Then cdrate = 1250
        End If

        ' The loop exits early on a match, so pv reaching 21 means none of the 20 slots matched.
        For pv = 1 To 20

            rc = GetProdRating(cprod, pv)
            If rc <> 0 And rc = cdrate And rc <> -1 Then Exit For

        Next

        If pv > 20 Then
            CanCADfls = CanCADfls + 2
        End If


        cdpole = Tools.ReadNumber("pol", 1)
        cpolName = GetPolName(cdpole, cprod)
        If cpolName = "?" Then cpolName = Str(cdpole) & cpolName

        cpos = cpos & " - " & cpolName

        For pv = 1 To 20

            rc = GetProdPol(cprod, cdrate, pv)
            If rc <> 0 And rc = cdpole And rc <> GRAYED Then Exit For

        Next

        If pv > 20 Then
            CanCADfls = CanCADfls + 4
        End If

        cdopt = Tools.ReadNumber("opt", 1)
        ' A negative option value sets mq, and its absolute value is then used for all checks.
        If cdopt < 0 Then
            mq = True
            cdopt = -cdopt
        End If

        cpolName = GetOptName(cdopt)
        If cpolName = "?" Then cpolName = Str(cdopt) & cpolName

        cmsg = cmsg & Chr(10) & GetMsg(650)
        cpos = cpos & Chr(10) & cpolName

        For pv = 1 To 20

            rc = GetProdOpt(cprod, cdrate, cdpole, pv)
            If rc <> 0 And rc = cdopt And rc <> GRAYED Then Exit For

        Next

        If pv > 20 Then
            CanCADfls = CanCADfls + 8
        End If

        i = Tools.ReadNumber("nbdev", 1)
        pv = i
        ' The nbtpf field is optional; if reading it fails, pv keeps the nbdev count alone.
        On Error Resume Next
        pv = i + Tools.ReadNumber("nbtpf", 1)

        On Error GoTo quit

        cmsg = cmsg & Chr(10) & GetMsg(514)
        cpos = cpos & Chr(10) & Format(pv, "0")

        ' This clears bit 1 only when every read succeeded. For example, a bad rating gives 1+2=3,
        ' then 2, so message 2521 is shown; an error after that leaves 3, so message 2520 is
        ' shown.
        CanCADfls = CanCADfls - 1

quit:

        FileClose(1)

        TxtInfo1.Text = cmsg
        TxtInfo2.Text = cpos

        If CanCADfls Then
            If (CanCADfls And 1) = 1 Then
                cpolName = GetMsg(2520)
            Else
                cpolName = GetMsg(2521)
            End If

            runData = Nothing

        Else

            runData = New Object() {cname, cprod, cdrate, cdpole, cdopt, ccomment, ""}

            cpolName = ""

            If mq Then

                If (cprod = "KTA" Or cprod = "KTC") Then

                    ' les save-as ne doivent pas sauver le KT_ED_STEP dans la tranche !!!

                    SetProp(cname, "KT_ED_STEP", "0")

                End If

                If (cprod = "KSAnew" Or cprod = "KSC") Then

                    SetProp(cname, "KS_STEP", "0")

                End If


            End If

        End If

        TxtBad.Text = cpolName
        ' Import is allowed only when no bit is set.
        BtnImport.Enabled = (CanCADfls = 0)

quitq:
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' When DlgRet comes back as 1, the run is applied and DlgVar is replaced by the file path for
    ''' the caller. Otherwise DlgVar is cleared and the dialog stays open.
    ''' </summary>
    Private Sub BtnImport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnImport.Click

        DlgVar = runData
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New DlgNewRun())

        If DlgRet = 1 Then

            Call SetRun(DlgVar)
            DlgVar = EdtFile.Text
            Me.Close()

        Else

            DlgVar = Nothing

        End If


    End Sub

    Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click

        Dim cname As String
        Dim C3DSset As AcadSelectionSet
        Dim ent As AcadEntity

        If Not DlgVar Is Nothing Then

            ' Only in result mode, and only when status bit 2 is set, is the user offered removal
            ' of the current run's DEV entities and its Run record.
            If (DlgVar(1)(0) And 2) = 2 Then

                cname = CurrentRun(0)
                If MsgBox(GetMsg(511) & " " & cname & Chr(10) & Chr(10) & GetMsg(550), MsgBoxStyle.DefaultButton1 Or MsgBoxStyle.YesNo, "GaltaZo") = MsgBoxResult.Yes Then

                    C3DSset = GetEntities(cname, "DEV")
                    If Not C3DSset Is Nothing Then

                        For Each ent In C3DSset

                            ent.Delete()

                        Next

                        ThisDrawing.Regen(AcRegenType.acAllViewports) 'view all
                    End If

                    ' The current run is cleared only when DelXRecord returns 0.
                    If DelXRecord("Run", cname) = 0 Then
                        SetRun("")
                    End If

                End If

            End If

        End If

        ' DlgRet 2 is set on every cancel path, including plain closing in select mode.
        DlgRet = 2
        Me.Close()

    End Sub

    Private Function FormatRes(ByRef res As Object) As String

        ' res = List<int>{status, q, t, poidsNet, poidsBrut, coffrage, (nomFichier), (p, v, u)...} : Chargement Ok
        ' (false, t, (p, v, #, u)...) : Lecture impossible
        ' (true) : Chargement annulé

        Dim cres, cl As String
        Dim i As Short

        ' Status 0, bit 2 set, and any other value each choose a different headline message.
        If res(0) = 0 Then

            cres = GetMsg(2531)

        ElseIf (res(0) And 2) = 2 Then

            cres = GetMsg(2532)

        Else

            cres = GetMsg(2533)

        End If

        cres = cres & vbCrLf
        cres = cres & GetMsg(511) & " " & CurrentRun(0) & vbCrLf

        cres = cres & GetMsg(2535) & Str(res(2)) & " /" & Str(res(1)) & vbCrLf

        ' Changing i inside the loop skips over each entry's payload. For example, with
        ' {0,10,8,"U",x,"n"}, "U" adds message 2536 with "(n)", i goes to 5, and the loop ends at
        ' 6.
        For i = 3 To UBound(res)

            Select Case res(i)

                Case "U"

                    cl = GetMsg(2536) & " (" + res(i + 2) + ")"
                    i = i + 2

                Case "P", "?"

                    cl = GetMsg(2537) & " (" + res(i + 2) + ")"
                    i = i + 2

                Case "#"

                    cl = GetMsg(2538) + res(i + 1)
                    i = i + 2

                Case Else

                    cl = ""
                    i = i + 1

            End Select

            If cl <> "" Then cres = cres & vbCrLf & cl

        Next

        ' After the loop, i is above 3 only if res has items past index 2, so the trailing line
        ' break is added only then.
        If i > 3 Then

            cres = cres & vbCrLf

        End If

        FormatRes = cres

    End Function

End Class
