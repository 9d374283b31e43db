' Stand-in for AutoCAD's managed API (ApplicationServices, EditorInput, Geometry, DatabaseServices,
' Colors, Runtime), not AutoCAD: the application with its documents, and the prompts, which read their
' answers from one shared input.
Imports System.IO
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.EditorInput

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AcadHost")> ' the host prints entities with Describe

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Private Shared mApp As Global.Autodesk.AutoCAD.Interop.AcadApplication
        Private Shared mDocs As DocumentCollection

        ' Stand-in only: every prompt reads its answer line here (default the console) and echoes the
        ' prompt (and a redirected answer) to the console.
        Public Shared Property Input As TextReader = Console.In

        Public Shared ReadOnly Property AcadApplication As Object
            Get
                If mApp Is Nothing Then mApp = New Global.Autodesk.AutoCAD.Interop.AcadApplication()
                Return mApp
            End Get
        End Property
        ' Holds one new drawing at start, as AutoCAD does.
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                If mDocs Is Nothing Then
                    mDocs = New DocumentCollection()
                    mDocs.Add("")
                End If
                Return mDocs
            End Get
        End Property
        ' AutoCAD's main window owns its modal dialogs; Mono's ShowDialog makes the active dialog the owner
        ' instead, so the host disposes the dialogs shown once their command ends (Shown).
        Public Shared Function ShowModalDialog(ByVal formToShow As Form) As DialogResult
            Shown.Add(formToShow)
            Return formToShow.ShowDialog()
        End Function
        ' Stand-in only: the dialogs shown since the running command began, in order.
        Friend Shared ReadOnly Shown As New List(Of Form)

        ' The answer line to a prompt; Nothing at the end of the input.
        Friend Shared Function Ask(ByVal prompt As String) As String
            Console.Out.Write(prompt)
            Dim s As String = Input.ReadLine()
            If Input IsNot Console.In OrElse Console.IsInputRedirected Then Console.Out.WriteLine(If(s, "*EOF*"))
            Return s
        End Function
    End Class

    Public Class Document
        Private ReadOnly mAcad As AcadDocument
        Private ReadOnly mEditor As Editor
        Friend Sub New(ByVal name As String)
            mAcad = New AcadDocument(Me, name)
            mEditor = New Editor(mAcad)
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return mAcad.Name
            End Get
        End Property
        Public ReadOnly Property AcadDocument As Object
            Get
                Return mAcad
            End Get
        End Property
        Public ReadOnly Property Editor As Editor
            Get
                Return mEditor
            End Get
        End Property
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs
        Public ReadOnly Property Document As Document
        Friend Sub New(ByVal d As Document)
            Document = d
        End Sub
    End Class

    Public Class DocumentCollection
        Implements IEnumerable
        Private ReadOnly docs As New List(Of Document)
        Private mActive As Document
        Private made As Integer
        Public Event DocumentActivated As DocumentCollectionEventHandler
        Friend Sub New()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return docs.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return docs.ToArray().GetEnumerator()
        End Function
        ' Setting it activates that drawing and raises DocumentActivated.
        Public Property MdiActiveDocument As Document
            Get
                Return mActive
            End Get
            Set(ByVal value As Document)
                If value Is mActive Then Return
                If Not docs.Contains(value) Then Throw New ArgumentException("Not an open document")
                mActive = value
                RaiseEvent DocumentActivated(Me, New DocumentCollectionEventArgs(value))
            End Set
        End Property
        ' A new empty drawing ("Drawing<n>.dwg"; no template is read), made the active one.
        Public Function Add(ByVal templateFileName As String) As Document
            made += 1
            Dim d As New Document("Drawing" & made & ".dwg")
            docs.Add(d)
            MdiActiveDocument = d
            Return d
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Private ReadOnly mX, mY, mZ As Double
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            mX = x : mY = y : mZ = z
        End Sub
        Public Sub New(ByVal xyz As Double())
            Me.New(xyz(0), xyz(1), xyz(2))
        End Sub
        Public ReadOnly Property X As Double
            Get
                Return mX
            End Get
        End Property
        Public ReadOnly Property Y As Double
            Get
                Return mY
            End Get
        End Property
        Public ReadOnly Property Z As Double
            Get
                Return mZ
            End Get
        End Property
        Public Function ToArray() As Double()
            Return New Double() {mX, mY, mZ}
        End Function
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    ' Identifies an object by its handle's value.
    Public Structure ObjectId
        Private ReadOnly id As Long
        Friend Sub New(ByVal handle As String)
            id = Convert.ToInt64(handle, 16)
        End Sub
        Public ReadOnly Property OldIdPtr As IntPtr
            Get
                Return New IntPtr(id)
            End Get
        End Property
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.Colors
    Public Class Color
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(ByVal globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Enum PromptStatus
        None = 5000 : OK = 5100 : Keyword = -5005 : Cancel = -5002 : [Error] = -5001
    End Enum

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String
        Friend Sub New(ByVal s As PromptStatus, ByVal r As String)
            Status = s : StringResult = r
        End Sub
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public ReadOnly Property ObjectId As Global.Autodesk.AutoCAD.DatabaseServices.ObjectId
        Public ReadOnly Property PickedPoint As Global.Autodesk.AutoCAD.Geometry.Point3d
        Friend Sub New(ByVal s As PromptStatus, ByVal id As Global.Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal p As Global.Autodesk.AutoCAD.Geometry.Point3d)
            MyBase.New(s, Nothing)
            ObjectId = id : PickedPoint = p
        End Sub
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public ReadOnly Property Value As Global.Autodesk.AutoCAD.Geometry.Point3d
        Friend Sub New(ByVal s As PromptStatus, ByVal p As Global.Autodesk.AutoCAD.Geometry.Point3d)
            MyBase.New(s, Nothing)
            Value = p
        End Sub
    End Class

    Public Class PromptPointOptions
        Public Property Message As String
        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Global.Autodesk.AutoCAD.Geometry.Point3d
        Public Sub New(ByVal message As String)
            Me.Message = message
        End Sub
    End Class

    ' Prompts answered from Application.Input: an empty line, "cancel" or the end of input cancels.
    Public Class Editor
        Private ReadOnly Doc As AcadDocument
        Friend Sub New(ByVal d As AcadDocument)
            Doc = d
        End Sub
        Private Shared Function Cancelled(ByVal s As String) As Boolean
            Return s Is Nothing OrElse s.Trim() = "" OrElse s.Trim().ToLowerInvariant() = "cancel"
        End Function
        ' A point "x,y[,z]" in the UCS ("@dx,dy[,dz]" from the base point); the result is in the UCS.
        Public Function GetPoint(ByVal options As PromptPointOptions) As PromptPointResult
            Dim s As String = Global.Autodesk.AutoCAD.ApplicationServices.Application.Ask(options.Message)
            If Cancelled(s) Then Return New PromptPointResult(PromptStatus.Cancel, Nothing)
            Dim p As Double() = AcadDocument.ParsePoint(s, If(options.UseBasePoint, options.BasePoint.ToArray(), Nothing))
            If p Is Nothing Then Return New PromptPointResult(PromptStatus.Error, Nothing)
            Return New PromptPointResult(PromptStatus.OK, New Global.Autodesk.AutoCAD.Geometry.Point3d(p))
        End Function
        ' A handle, or a point (UCS) on an entity of the current space; PickedPoint is in the UCS.
        Public Function GetEntity(ByVal message As String) As PromptEntityResult
            Dim s As String = Global.Autodesk.AutoCAD.ApplicationServices.Application.Ask(message)
            If Cancelled(s) Then Return New PromptEntityResult(PromptStatus.Cancel, Nothing, Nothing)
            Dim pt As Double() = Nothing
            Dim e As Global.Autodesk.AutoCAD.Interop.Common.AcadEntity = Doc.Pick(s, pt)
            If e Is Nothing Then Return New PromptEntityResult(PromptStatus.Error, Nothing, Nothing)
            Return New PromptEntityResult(PromptStatus.OK, New Global.Autodesk.AutoCAD.DatabaseServices.ObjectId(e.Handle), New Global.Autodesk.AutoCAD.Geometry.Point3d(pt))
        End Function
        ' Any line is the answer ("" too); "cancel" or the end of input cancels.
        Public Function GetString(ByVal message As String) As PromptResult
            Dim s As String = Global.Autodesk.AutoCAD.ApplicationServices.Application.Ask(message)
            If s Is Nothing OrElse s.Trim().ToLowerInvariant() = "cancel" Then Return New PromptResult(PromptStatus.Cancel, Nothing)
            Return New PromptResult(PromptStatus.OK, s)
        End Function
    End Class
End Namespace
