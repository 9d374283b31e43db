' Sets up the add-in inside AutoCAD. Init works out the install folder and the configuration
' folder, then reloads the GALTAZO menu group from a .cuix or .mnu file. It also adds the program
' folders to TRUSTEDPATHS and places the menu in the menu bar. Its first call captures the AutoCAD
' application object and hooks document activation. The AutoCAD, ThisDrawing and CanCADmg
' properties all read the shared app field, so they work only after Init has run once, and
' CanCADdir and CanCADcfg return the folders Init stored.
Imports Autodesk.AutoCAD.Interop

Module GaltaZo
    'GaltaZo.NET
    'Assemblage Visual Basic

    Public Const CNC_VER = "CNC53"
    ''' <summary>
    ''' Tolerance for comparing Doubles; the trailing comment records the value another program
    ''' uses.
    ''' </summary>
    Public Const EPSILON As Double = 0.0000001 'mastercam = 0.0000015875012700102
    Public Const PI As Double = 3.14159265358979

    ''' <summary>
    ''' Origin point: an array of three Doubles, all zero by default.
    ''' </summary>
    Public PT000(2) As Double
    ''' <summary>
    ''' Unit vectors along X, Y and Z, in the same three-element form as PT000.
    ''' </summary>
    Public PT100() As Double = {1, 0, 0}
    Public PT010() As Double = {0, 1, 0}
    Public PT001() As Double = {0, 0, 1}
    Public DlgRet As Short
    Public DlgVar

    ''' <summary>
    ''' Stays True until Init loads the menu group, then turns False, which makes the language step
    ''' of Init run on every later call.
    ''' </summary>
    Public bInit As Boolean = True       'First Init

    'variables macros
    Public app As AcadApplication
    Dim dirCNC As String
    Dim dirCFG As String

    Public Sub Init(ByVal dirLSP As String)
        Dim i As Short
        Dim dirMnu As String
        Dim dirUser As String
        Dim dirMenu As String
        Dim sPaths As String
        ' Static, so capturing the application and hooking the event happen only on the first
        ' call.
        Static bFirst As Boolean = True

        If bFirst Then
            app = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            'Repertoire de l'executable
            dirMnu = LCase(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))
            ' When run from a :\projets\galtazo.net tree, both folders point inside that tree
            ' instead of the install folder and AppData.
            If dirMnu.EndsWith(System.IO.Path.DirectorySeparatorChar & "programs") And Not dirMnu.EndsWith(":\projets\galtazo.net\programs") Then
                ' Strips the 8 characters of "programs" and keeps the trailing separator, so
                ' "c:\cnc53\programs" gives "c:\cnc53\".
                dirCNC = Left(dirMnu, Len(dirMnu) - 8)
                dirCFG = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\CNC53\"
            Else
                ' Left(dirMnu, 2) keeps only the drive, so "d:\projets\galtazo.net\programs" gives
                ' "d:\projets\galtazo.net\".
                dirCNC = Left(dirMnu, 2) & "\projets\galtazo.net\"
                dirCFG = dirCNC & "CNC\"
            End If
            ' The handler makes the same Run.SetRun call that ends Init whenever another drawing
            ' becomes active.
            AddHandler Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.DocumentActivated, AddressOf OnDocumentActivate
        End If

        'Initialisation
        If Not dirLSP Is Nothing Then
            'Repertoire du menu
            dirMnu = LCase(Mid(dirLSP, 7)) & "\"

            ' The menu folder is accepted only when it holds GaltaZo.lsp. dirCFG and dirMenu then
            ' move to the user folder only if it has Programs\CNC.cuix; otherwise the folders from
            ' the first call stay.
            If dirLSP <> "" And Dir(dirMnu & "GaltaZo.lsp") <> "" Then
                If Not dirMnu.EndsWith(":\projets\galtazo.net\") Then
                    dirUser = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & Left(dirLSP, 5) & "\"
                Else
                    dirUser = dirMnu & "CNC\"
                End If
                If Dir(dirUser & "Programs\CNC.cuix") <> "" Then
                    dirCFG = dirUser
                    dirMenu = dirMnu
                End If
            End If

            'Dechargement du menu existant
            Dim mg As AcadMenuGroup = CanCADmg
            ' Unloading any loaded group first means the block below always runs and reloads the
            ' menu from disk.
            If mg IsNot Nothing Then
                mg.Unload()
                mg = Nothing
            End If
            If mg Is Nothing Then
                'Construction du nom du menu
                dirMnu = dirCFG & "Programs\CNC"

                'Dechargement du menu precedent
                'Dechargement du menu du CNC45 a 47
                On Error Resume Next
                ' Errors are ignored here, so unloading a group that is not loaded does nothing.
                If dirLSP <> "" Then
                    AutoCAD.MenuGroups.Item("CNC45").Unload()
                    AutoCAD.MenuGroups.Item("CNC46").Unload()
                    AutoCAD.MenuGroups.Item("CNC47").Unload()
                    AutoCAD.MenuGroups.Item("CNC").Unload()
                End If
                Kill(dirMnu & ".mnr")
                ' Resetting to 0 first means that if reading ACADVER fails, i stays 0 and the .mnu
                ' branch is taken.
                i = 0
                i = Val(Left(ThisDrawing.GetVariable("ACADVER"), 2))
                ' With ACADVER below 18, or with no .cuix file, the other menu files are deleted
                ' and the group is loaded from the .mnu file.
                If i < 18 Or Dir(dirMnu & ".cuix") = "" Then
                    Kill(dirMnu & ".mns")
                    Kill(dirMnu & ".mnc")
                    Kill(dirMnu & ".cui")
                    AutoCAD.MenuGroups.Load(dirMnu & ".mnu")
                Else
                    AutoCAD.MenuGroups.Load(dirMnu & ".cuix")
                End If
                On Error GoTo 0

                mg = CanCADmg
                If mg IsNot Nothing Then 'On vient de le charger
                    ' Marks the menu as loaded for the language step below.
                    bInit = False
                    'Autoriser les dossiers du menu
                    On Error Resume Next
                    sPaths = ThisDrawing.GetVariable("TRUSTEDPATHS")
                    On Error GoTo 0
                    If Not sPaths Is Nothing Then
                        ' The first pass adds the menu folder, or dirCNC when no menu folder was
                        ' accepted. The second pass adds the AppData user folder and is skipped
                        ' when there is none.
                        For i = 1 To 2
                            If i = 1 Then 'Dossier menu
                                If dirMenu Is Nothing Then
                                    dirMnu = dirCNC
                                Else
                                    dirMnu = dirMenu
                                End If
                            Else 'Dossier AppData
                                If dirUser Is Nothing Then Exit For
                                dirMnu = dirUser
                            End If
                            dirMnu = dirMnu & "programs"
                            Dim pos As Short = InStr(sPaths, dirMnu)
                            ' A match counts only when ";" sits on both sides of it. At position
                            ' 1 only the trailing side is checked, and at the very end only the
                            ' leading side. For example, "c:\a;c:\cnc\programs;d:" matches, but
                            ' "c:\cnc\programs2" does not.
                            If pos > 1 Then
                                If Mid(sPaths, pos - 1, 1) <> ";" Then pos = 0
                            End If
                            ' The trailing side is checked only when text follows the match, so a
                            ' match that ends the string passes.
                            If pos > 0 And pos <= Len(sPaths) - Len(dirMnu) Then
                                If Mid(sPaths, pos + Len(dirMnu), 1) <> ";" Then pos = 0
                            End If
                            If pos = 0 Then
                                ' Adds a ";" separator unless the list is empty or already ends
                                ' with one, e.g. "c:\a" becomes "c:\a;c:\cnc\programs".
                                If sPaths <> "" And Right(sPaths, 1) <> ";" Then dirMnu = ";" & dirMnu
                                sPaths = sPaths & dirMnu
                                ThisDrawing.SetVariable("TRUSTEDPATHS", sPaths)
                            End If
                        Next
                    End If
                End If
            End If

            If Not mg Is Nothing Then
                'Charger le menu dans la barre de menus
                Dim pop As AcadPopupMenu
                Dim bFound As Boolean
                ' Scans the menu bar for the tag so repeated Init calls do not insert a second
                ' copy.
                For Each pop In AutoCAD.MenuBar
                    If pop.TagString = "ID_CNC" Then
                        bFound = True
                        Exit For
                    End If
                Next
                If Not bFound Then
                    ' Inserts the group's first menu just before the last menu bar entry.
                    mg.Menus.Item(0).InsertInMenuBar(AutoCAD.MenuBar.Count - 1)
                End If
            End If
        End If

        'Chargement des langues
        If bFirst Or Not bInit Then
            Language.LoadLanguage(0)
            If Not dirMenu Is Nothing Then
                ' Shows message 1 when the accepted menu folder differs from the install folder.
                If dirMenu <> dirCNC Then
                    MsgBox(Language.GetMsg(1), MsgBoxStyle.Exclamation, "GaltaZo")
                End If
            End If
        End If
        ' Cleared only after the language step, so the first call always loads the languages even
        ' if no menu was loaded.
        bFirst = False

        'Mise en surbrillance de la selection
        Run.SetRun("_CURRENT")

        ToolsACAD.UCS("RAZ", Nothing, Nothing, Nothing)
    End Sub

    Private Sub OnDocumentActivate(ByVal senderObj As Object, ByVal docColDocActEvtArgs As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        ' Errors are swallowed so an activation event never raises out of the handler.
        On Error Resume Next
        Run.SetRun("_CURRENT")
        On Error GoTo 0
    End Sub

    Public ReadOnly Property AutoCAD() As AcadApplication
        Get
            Return app
        End Get
    End Property

    Public ReadOnly Property ThisDrawing() As AcadDocument
        Get
            Return AutoCAD.ActiveDocument
        End Get
    End Property

    ''' <summary>
    ''' Item raises when no GALTAZO group is loaded; the error is ignored and mg stays Nothing,
    ''' which callers test for.
    ''' </summary>
    Public ReadOnly Property CanCADmg() As AcadMenuGroup
        Get
            On Error Resume Next
            Dim mg As AcadMenuGroup = AutoCAD.MenuGroups.Item("GALTAZO")
            On Error GoTo 0
            Return mg
        End Get
    End Property

    ''' <summary>
    ''' Both folders are Nothing until the first Init call sets them.
    ''' </summary>
    Public ReadOnly Property CanCADdir() As String
        Get
            Return dirCNC
        End Get
    End Property

    Public ReadOnly Property CanCADcfg() As String
        Get
            Return dirCFG
        End Get
    End Property
End Module
