' Shows a property dialog filled from the shared DlgVar array and writes edits back to the
' attributes of the object in DlgVar(0). On load it reads the current block name, the reference,
' dimension, comment and position texts, and the block's "Run" xrecord. OK copies the REF, DIM and
' COM fields into attributes with those tags. DlgRet gives the caller the outcome: 3 if the form
' closes any other way, 1 after OK and 2 after Cancel.
Imports System
Imports System.Windows.Forms

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.AutoCAD.ApplicationServices

Friend Class DlgProp
	Inherits System.Windows.Forms.Form
	Private Sub DlgProp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim Nom As String
		Dim ModNom As String

		DlgRet = 3

		Translate(Me)

		'****** BLOC COURANT ******

		Nom = DlgVar(5) 'Bloc Courant
		TxtRun.Text = TxtRun.Text & " :"
		EdtRun.Text = Nom 'Bloc Courant

		'****** REFERENCE ******
		TxtRef.Text = TxtRef.Text & " :"
		EdtRef.Text = RTrim(DlgVar(1))

		'****** DIMENSION ******
		TxtDim.Text = TxtDim.Text & " :"
		EdtDim.Text = RTrim(DlgVar(2))

		'****** COMMENTAIRE ******
		TxtCom.Text = TxtCom.Text & " :"
		EdtCom.Text = RTrim(DlgVar(3))

		'****** POSITION ******
		TxtPos.Text = TxtPos.Text & " :"
		EdtPos.Text = RTrim(DlgVar(4))

		If EdtRef.Text = "" Then
			ModNom = EdtCom.Text
			' A blank reference with a comment such as "MSG12" locks the fields and shows
			' GetMsg(12) in place of the code.
			If Microsoft.VisualBasic.Left(ModNom, 3) = "MSG" Then
				EdtRef.ReadOnly = True
				EdtRef.BackColor = Me.BackColor
				EdtDim.ReadOnly = True
				EdtDim.BackColor = Me.BackColor
				EdtCom.ReadOnly = True
				EdtCom.BackColor = Me.BackColor
				EdtCom.Text = GetMsg(CShort(Val(Mid(ModNom, 4))))
				EdtPos.Text = ""
			End If
		End If

		EdtName.Text = Nom 'Bloc Courant

		Dim RunRec As System.Object
		' The product, rating, polarity and option fields stay empty unless the xrecord lookup
		' returns 0.
		If GetXRecord("Run", Nom, RunRec) = 0 Then
			EdtProd.Text = GetProdName(RunRec(1), 2)

			EdtRating.Text = Str(RunRec(2)) & " A"

			EdtPol.Text = GetPolName(RunRec(3), RunRec(1))
			EdtOpt.Text = GetOptName(RunRec(4))
		End If

		EdtRef.Focus()

	End Sub

	Private Sub EdtRef_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EdtRef.TextChanged
		' OK stays disabled while the reference is blank or only spaces.
		BtnOK.Enabled = (Trim(EdtRef.Text) <> "")
	End Sub
	Private Sub BtnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnOK.Click
		Dim I As Short
		Dim AL As System.Object
		Dim NewV As String = ""
		Dim BOk As Boolean
		AL = DlgVar(0).GetAttributes
		For I = 0 To UBound(AL)
			BOk = True
			Select Case AL(I).TagString
				Case "REF" : NewV = EdtRef.Text
				Case "DIM" : NewV = EdtDim.Text
				Case "COM" : NewV = EdtCom.Text
				Case Else : BOk = False
			End Select
			NewV = RTrim(NewV)
			' Only changed values are written, and a cleared field is stored as a single space.
			If BOk = True And NewV <> AL(I).TextString Then
				If NewV = "" Then NewV = " "
				AL(I).TextString = NewV
			End If
		Next I
		DlgRet = 1
		Me.Close()
	End Sub
	Private Sub BtnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BtnCancel.Click
		DlgRet = 2
		Me.Close()
	End Sub
End Class
