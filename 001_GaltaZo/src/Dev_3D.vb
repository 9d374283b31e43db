Imports System.Math
Imports Autodesk.AutoCAD.Interop.Common

Partial Module Dev_3D

'********instructions 1 fructions
    'charges
    'instruction 1
        Public Const ANGF As Short = 2
        Public Const ANGS As Short = 4
        Public Const ANGL As Short = 6
        Public Const RFSS As Short = 8 'no param for charge
        Public Const RFLL As Short = 16 'no param for charge

        ''' <summary>
        ''' SSLL is RFSS + RFLL (8 + 16), so testing against it catches either charge bit.
        ''' </summary>
        Public Const SSLL As Short = 24  ' combinaisons de charges enl/deriv
            Public Const RDRF As Short = 32
            Public Const RDOP As Short = 64 'fin 1/2/3
            ''' <summary>
            ''' REDU is RDRF + RDOP (32 + 64).
            ''' </summary>
            Public Const REDU As Short = 96 'ent/sort
            Public Const FBL1 As Short = 128
            Public Const FBL2 As Short = 256
            Public Const FBL3 As Short = 512
            ''' <summary>
            ''' FIRE is FBL1 + FBL2 + FBL3 (128 + 256 + 512), so a value And FIRE is nonzero when
            ''' any of the three is set.
            ''' </summary>
            Public Const FIRE As Short = 896
            ''' <summary>
            ''' NPLG and EXST share 1024, as do SLG1/ST90 and REPT/SLG2 below, so testing one flag
            ''' always tests its twin too.
            ''' </summary>
            Public Const NPLG As Short = 1024 'no free pin ; option plus
            Public Const EXST As Short = 1024 'no free pin ; option plus
            Public Const SLG1 As Short = 2048
            Public Const ST90 As Short = 2048
        Public Const RND5 As Short = 4096 'round corners 5 .25
        Public Const REPT As Short = 8192 'repeat
        Public Const SLG2 As Short = 8192
        Public Const MLNK As Short = 16384 'predeciup, montage lien continuo

        ''' <summary>
        ''' Codes 200 to 222 name entries looked up with FindParam; INSR and LEG1 are used in this
        ''' module.
        ''' </summary>
        Public Const LEG1 As Short = 200
        Public Const LEG2 As Short = 201
        Public Const LEG3 As Short = 202
        Public Const LEG4 As Short = 203
        Public Const ENL1 As Short = 204
        Public Const ENL2 As Short = 205
        Public Const ENL3 As Short = 206
        Public Const ENNL As Short = 207
        Public Const SPEC As Short = 208

        Public Const sDWG As Short = 209
        Public Const sREF As Short = 210
        Public Const INSR As Short = 211

        Public Const LINV As Short = 212
        Public Const NBDV As Short = 213
        Public Const xREF As Short = 214

        Public Const N123 As Short = 215    ' combinaison 1 et 2/3
        Public Const LEGX As Short = 216

        Public Const JCTS As Short = 217    ' n° devis/joints distrib
        Public Const NINV As Short = 218

        Public Const ENPE As Short = 219    'enveloppe pendant
        Public Const BARU As Short = 220    'barrette sortie
        Public Const BARV As Short = 221    'barrette arrivee
        Public Const BART As Short = 222    'barrette trans

    '1ere info ver1

        Public Const MASKU As Short = 32256   ' generale, mask option
        ''' <summary>
        ''' The three masks split params(0) into disjoint fields: MASKU is bits 9 to 14 (512 + ... +
        ''' 16384 = 32256), MASKP bits 5 to 8 (32 + 64 + 128 + 256 = 480), MASKT bits 0 to 4 (31).
        ''' </summary>
        Public Const MASKP As Short = 480   ' partielle
        Public Const MASKT As Short = 31    ' type inverses transport

        ''' <summary>
        ''' Group codes are multiples of 512 and sit in the MASKU field; e.g. FORFUSE + FUSNF + 1 =
        ''' 15969, and the three masks give back 15872, 96 and 1.
        ''' </summary>
        Public Const ALIM As Short = 512  ' ok alimentation option
        Public Const ALIM_ELBOW As Short = 1024  ' ok alimentation option
        Public Const BOX As Short = 1536  ' ok boite option
        Public Const BOX_CBL As Short = 2048  ' ok boite option
        Public Const BOX_CTRL As Short = 2560  ' ok boite option
        Public Const KVKS_FLEX As Short = 3072  ' ok boite option
        Public Const ENDCOVER As Short = 3584  ' ok boite option
        Public Const RACC As Short = 4096  ' accessoire ratoure
        Public Const BOX_MEASURE As Short = 4608  ' ok boite option
        ''' <summary>
        ''' STATION and BOX_ELBOW share 5120, so the BOX_ELBOW case in PreInsertDev3D also matches
        ''' STATION.
        ''' </summary>
        Public Const STATION As Short = 5120     ' ON BOX OPTION
        Public Const BOX_ELBOW As Short = 5120     ' ON BOX OPTION

        ''' <summary>
        ''' Multiples of 32 below 512 sit in the MASKP field; the same values recur in several
        ''' lists, so their meaning depends on the group.
        ''' </summary>
        Public Const TYPAA As Short = 32
        Public Const TYPAB As Short = 64
        Public Const TYPAC As Short = 96
        Public Const TYPAD As Short = 128
        Public Const TYPAK As Short = 160
        Public Const TYPAL As Short = 192
        Public Const TYPAS As Short = 224

        ' std
        Public Const EDGE As Short = 32
        Public Const FLAT As Short = 64
        ' tee
        Public Const EDGE_LFT As Short = 96
        Public Const EDGE_RGT As Short = 128
        Public Const EDGE_UP As Short = 160
        Public Const EDGE_DWN As Short = 192
        'zed
        Public Const FLAT_LFT As Short = 224
        Public Const FLAT_RGT As Short = 256
        Public Const FLAT_UP As Short = 288
        Public Const FLAT_DWN As Short = 320
        ' special autre
        Public Const TYPSMALL As Short = 352  ' si applique aux sorties
        Public Const TYPSTD As Short = 384  ' si applique aux sorties
        Public Const TYPINT As Short = 416  ' si applique aux sorties
        Public Const TYPABCB As Short = 448  ' si applique aux sorties
        Public Const TYPEGX As Short = 480  ' si applique aux sorties

        Public Const TYPE1 As Short = 96  ' transformateur : ajouter option instalation
        Public Const TYPE2 As Short = 128  '         ON
        Public Const TYPE3 As Short = 160  '         ON
        Public Const TYPE4 As Short = 192  '         ON
        Public Const TYPE5 As Short = 224  '         ON
        Public Const TYPE6 As Short = 256  '         ON
        Public Const TYPE7 As Short = 288  '         ON
        Public Const TYPE8 As Short = 320  '         ON
        Public Const TYPE9 As Short = 352  '         ON
    ' troisieme info type
        ' ON
        Public Const BGN As Short = 1  '         ON
        Public Const CLS As Short = 2
        Public Const BGN_TOP As Short = 3
        Public Const BGN_BTM As Short = 4
        Public Const CLS_TOP As Short = 5
        Public Const CLS_BTM As Short = 6
        Public Const BGN_LFT As Short = 7
        Public Const BGN_RGT As Short = 8
        Public Const CLS_LFT As Short = 9
        Public Const CLS_RGT As Short = 10


        Public Const TRANSPORT As Short = 5632  ' pour tableau deviseur
        Public Const DISTRIB As Short = 6144
        Public Const FLOORDISTRIB As Short = 6656
        Public Const ADDITIONAL As Short = 7168
        Public Const FIREBARRIER As Short = 7680

        Public Const FLOORTRANSPORT As Short = 8192
        Public Const DISTRIB2 As Short = 8704
        '
        Public Const PLUGIN As Short = 32
        Public Const BOLTON As Short = 64
        Public Const PLUGSTD As Short = 96
        Public Const PLUG4PM As Short = 128
        Public Const PLUG4P4 As Short = 160
        Public Const PLUG1 As Short = 192

        Public Const AD_DB As Short = 32
        Public Const AD_AJ As Short = 64   ' style
        Public Const AD_TN As Short = 96   ' treillis noir
        Public Const AD_TP As Short = 128   ' treillis peint
        Public Const AD_SL As Short = 160   ' treillis semelle
        Public Const AD_PL As Short = 192   ' pictogrammes
        Public Const AD_RL As Short = 224   ' rouleaux
        Public Const AD_GK As Short = 256
        Public Const AD_TO As Short = 288   ' treillis ouvert
        Public Const AD__ As Short = 320   ' reserve
        Public Const AD_RU As Short = 352   ' rectangle urano
        Public Const AD_HC As Short = 384   ' hublot cristal




        '   floor distrib
        Public Const FLOOR_ELT As Short = 32
        Public Const FLOOR_PCL As Short = 64
        Public Const FLOOR_PTR As Short = 96
        Public Const FLOOR_FIN As Short = 128
        ' transport box
        Public Const TYPEA As Short = 1
        Public Const TYPEB As Short = 2
        Public Const TYPED As Short = 3
        Public Const TYPCM As Short = 4
        Public Const TYPEL As Short = 5
        Public Const TYPFT As Short = 6
        Public Const TYPET As Short = 7
        Public Const TYPEV As Short = 8
        Public Const TYPVD As Short = 9
        Public Const TYPDB As Short = 10
        Public Const TYPEAED As Short = 11
        Public Const TYPEAES As Short = 12
        Public Const TYPVA As Short = 13
        Public Const TYPVF As Short = 14
        Public Const TYPVE As Short = 15
        Public Const TYPVG As Short = 16
        Public Const TYPVK As Short = 17
        Public Const TYPVH As Short = 18
        Public Const TYPEH As Short = 19

        'addition box
        Public Const ELBOW As Short = 10752
        Public Const TEE As Short = 11264
        Public Const ZED As Short = 11776
        Public Const EDGEFLAT As Short = 12288
        Public Const FOURLEGS As Short = 12800
        Public Const CROSS As Short = 13312
        Public Const FLEX As Short = 13824

        '
        Public Const LFT As Short = 32
        Public Const RGT As Short = 64
        Public Const UP As Short = 96
        Public Const DWN As Short = 128
        Public Const LFT_UP As Short = 160
        Public Const LFT_DWN As Short = 192
        Public Const RGT_UP As Short = 224
        Public Const RGT_DWN As Short = 256
        Public Const UP_LFT As Short = 288
        Public Const UP_RGT As Short = 320
        Public Const DWN_LFT As Short = 352
        Public Const DWN_RGT As Short = 384

            'fire barrier

            Public Const TYPLB As Short = 1
            Public Const TYPFC As Short = 1    ' flexigaine zoom
            Public Const TYPLC As Short = 2
            Public Const TYPLE As Short = 3
            Public Const TYPTD As Short = 3     ' standard standard
            Public Const TYPLF As Short = 4
            Public Const TYPFP As Short = 4     ' flexi plocamousse
            Public Const TYPLP1 As Short = 5
            Public Const TYPLP2 As Short = 6
            Public Const TYPTB As Short = 7
            Public Const TYPTC As Short = 8
            Public Const TYPTE As Short = 9
            Public Const TYPTF As Short = 10
            Public Const TYPTP1 As Short = 11
            Public Const TYPTP2 As Short = 12
            Public Const TYPMB As Short = 13
            Public Const TYPMC As Short = 14
            Public Const TYPME As Short = 15
            Public Const TYPMF As Short = 16
            Public Const TYPZP As Short = 17
            Public Const TYPZC1 As Short = 18
            Public Const TYPZC2 As Short = 19
            Public Const TYPDXC As Short = 20
            Public Const TYPFLEX As Short = 21
            Public Const TYPDLC As Short = 22
            Public Const TYPDLE As Short = 23
            Public Const TYPDLF As Short = 24
            Public Const TYPDTC As Short = 25
            Public Const TYPDZCH As Short = 26
            Public Const TYPDZCG As Short = 27
            Public Const TYPDZE As Short = 28

        Public Const TYPNB As Short = 1    ' first numerus
        Public Const TYPNC As Short = 2     ' first numerus
            Public Const TYPNE As Short = 3     ' first numerus
            Public Const TYPNF As Short = 4     ' first numerus
            Public Const TYPNH As Short = 5     ' first numerus
            Public Const TYPNG As Short = 6     ' first numerus
            Public Const TYPNK As Short = 7     ' first numerus
            Public Const TYPNL As Short = 8     ' first numerus
            Public Const TYPCP1 As Short = 9     ' first numerus
            Public Const TYPCP2 As Short = 10     ' first numerus
            Public Const TYPCP3 As Short = 11     ' first numerus
            Public Const TYPCP4 As Short = 12     ' first numerus
            Public Const TYPDMBL As Short = 13     ' first numerus
            Public Const TYPDMCL As Short = 14     ' first numerus
            Public Const TYPDMCK As Short = 15     ' first numerus
            Public Const TYPDMBK As Short = 16     ' first numerus
            Public Const TYPZL1 As Short = 17     ' first numerus
            Public Const TYPZL2 As Short = 18     ' first numerus
            Public Const TYPZL3 As Short = 19     ' first numerus
            Public Const TYPZL4 As Short = 20     ' first numerus
            '1ere bar
            Public Const TAPOFF As Short = 15360   ' bar
            Public Const FORFUSE As Short = 15872
            Public Const FORMODULAR As Short = 16384
            Public Const FORMGNS As Short = 16896
            Public Const FORFUSE_SWITCH As Short = 17408
            Public Const SINGLE_FEED As Short = 17920
            Public Const MULTI_FEED As Short = 18432
            Public Const WITHPLUG As Short = 18944
            Public Const MEASURE As Short = 19456
            Public Const SPECIALTP As Short = 19968
            Public Const SURGEARREST As Short = 20480

            Public Const TAP_APC As Short = 30720
            Public Const TAP_EMPTY As Short = 31232


        'fuse
        Public Const FUSNF As Short = 96
        Public Const FUSDIN As Short = 128
        Public Const FUSBS As Short = 160
        Public Const RISK1 As Short = 256
        Public Const RISK2 As Short = 288
        Public Const FUSNF_SWITCH As Short = 320
        Public Const FUSDIN_SWITCH As Short = 352
        Public Const FUSBS_SWITCH As Short = 384
        ''' <summary>
        ''' A tap-off group whose MASKP field equals FUS_INLINE does not get the PLUGSNAP layer in
        ''' PreInsertDev3D.
        ''' </summary>
        Public Const FUS_INLINE As Short = 416  ' on appuie loin
        Public Const FUS_ISFT As Short = 448  ' hexagonax power

        'holder
        Public Const KHTP1 As Short = 32
        Public Const KHTP2 As Short = 64
        Public Const KHTP3 As Short = 96
        Public Const KHTP4 As Short = 128
        Public Const KHTP5 As Short = 160
        Public Const KHTP6 As Short = 192
        Public Const KHTP7 As Short = 224
        Public Const SPTP1 As Short = 192
        Public Const SPTP2 As Short = 224

        'neosonic
        Public Const NSX As Short = 96
        Public Const NSXm As Short = 128
        Public Const NSXh As Short = 160
        Public Const NSXv As Short = 192

        'bestip
        Public Const BESTIP As Short = 8

        'acce
        Public Const ACC1 As Short = 20992
        Public Const ACC2 As Short = 21504
        Public Const ACC3 As Short = 22016
        Public Const ACC4 As Short = 22528
        Public Const ACC5 As Short = 23040
        Public Const ACCUSER As Short = 23552

        'user
        Public Const USER1 As Short = 26112
        Public Const USER2 As Short = 26624
        Public Const USER3 As Short = 27136
        Public Const USER4 As Short = 27648
        Public Const USER5 As Short = 28160

        'props
        Public Const PROP1 As Short = 32  'porte fusible
        Public Const PROP2 As Short = 64  'holder
        Public Const PROP3 As Short = 96  'barrette
        Public Const PROP4 As Short = 128   'plug
        Public Const PROP5 As Short = 160   'break

        Public Const LIST1 As Short = 1
        Public Const LIST2 As Short = 2
        Public Const LIST3 As Short = 3
        Public Const LIST4 As Short = 4
        Public Const LIST5 As Short = 5
        Public Const LIST6 As Short = 6
        Public Const LIST7 As Short = 7
        Public Const LIST8 As Short = 8
        Public Const LIST9 As Short = 9

''' <summary>
''' Inserts one device, or keeps inserting while the INSR entry carries the REPT bit, until the
''' point input is cancelled.
''' </summary>
Public Sub InsertDev(ByRef params)
   'cette boucle permet d'inserer plu s d'un dev
Dim pf As Object
Dim dvlst As Object
Dim test As Boolean

' Jc and Hc have the values of INSR and REPT.
Const Jc As Short = INSR
Const Hc As Short = REPT
Dim KVar As Boolean
test = False
If FindParam(Jc, params, pf, dvlst) Then
    If (pf And Hc) <> 0 Then
        test = True
    End If
End If
' Without the REPT bit the loop runs once; with it, only a False from PreInsertDev3D ends it.
Do
    If PreInsertDev3D(params, 1, 0) Then
        ' KVar is reset before every insert so one device's value does not carry into the next.
        KVar = False
        InsertDev3D(params, KVar)
        ' Mode 2 pops the coordinate system and restores the layer saved by the mode 1 call, so it
        ' must follow each successful setup.
        PreInsertDev3D(Nothing, 2, 0)
    Else
        test = False
    End If

Loop While test


End Sub

''' <summary>
''' Mode 1 lights a snap layer, asks for reference points and pushes a matching UCS; modes other
''' than 1 and 2 push the current UCS unchanged; mode 2 undoes the setup. Returns True only when
''' setup or undo completed.
''' </summary>
Function PreInsertDev3D(ByRef params As Object, ByRef mode As Short, ByRef opt As Short) As Boolean
    ' These statics carry state from a setup call to the following mode 2 call.
    Static devlayer As AcadLayer  'ok ver 0700
    Static uciflag     'ok ver 0700
    Static devsnap As Boolean  'ok ver 0700
    Static plugsnap As Boolean  'ok ver 0700       'ATTENTION la glob unique est KVar
    Dim pf, dvlst As Object
    Dim pt1, pt2, pt3, pt4, tmp4, tmp5 As Object
    Dim msp As Boolean
    Dim savedKVar As Boolean = False
    Dim layer As String
    Dim startmode, devgroup, devtype As Short
    'caution we are in rot pt ref mode(jan04)
    If mode = 2 Then 'renvoie sur le layer de base
        ' uciflag is Short only after a setup call stored UCSICON, and it is cleared after each
        ' undo, so a second mode 2 in a row returns False without popping.
        If (VarType(uciflag) <> VariantType.Short) Or (devlayer Is Nothing) Then
            PreInsertDev3D = False
        Else
            ToolsACAD.UCS("POP", vbNullString, vbNullString, vbNullString)
            'ATTENTION cumul des push obligatoires
            If uciflag > 3 Then uciflag = 3
            GaltaZo.ThisDrawing.SetVariable("UCSICON", uciflag)
            uciflag = Nothing ' ver 0700
            GaltaZo.ThisDrawing.ActiveLayer = devlayer
            devlayer = Nothing
            PreInsertDev3D = True
        End If
        ' The exit also puts DEVSNAP and PLUGSNAP back to the states saved by the last setup call.
        GoTo bye
    End If
    msp = False
    If GaltaZo.ThisDrawing.ActiveSpace = AcActiveSpace.acPaperSpace Then
        ' If switching into a viewport's model space fails, the whole drawing is moved to model
        ' space instead.
        On Error Resume Next
        'verifie le blocage de la distrib dans le papier
        GaltaZo.ThisDrawing.MSpace = True
        If Err.Number = 0 Then
            msp = True
        End If
        On Error GoTo 0
    End If
    If Not msp Then
        GaltaZo.ThisDrawing.ActiveSpace = AcActiveSpace.acModelSpace
    End If

    'deviens inutile en pap
    If mode = 1 Then  '0=all 1=single 2=rot 3=resed 4=scaled
        startmode = 0
        layer = "DEVSNAP"
        ' The group field picks which snap layer is lit during point input.
        devgroup = CType(params(0) And MASKU, Short)
        'prevoir les couches auto generer en fct du groupe -a pfts
        Select Case devgroup
            Case ALIM, ALIM_ELBOW, BOX_ELBOW
                devtype = CType(params(0) And MASKT, Short)
                ' These types get no snap layer name.
                If devtype = 1 Or devtype = 3 Or devtype = 4 Then
                    layer = ""
                End If
            Case FORFUSE, FORMODULAR, FORMGNS, FORFUSE_SWITCH, SINGLE_FEED, MULTI_FEED, WITHPLUG, MEASURE, SPECIALTP, SURGEARREST,
            TAP_APC, TAP_EMPTY
                If (params(0) And MASKP) <> FUS_INLINE Then
                    layer = "PLUGSNAP"
                    ' Bit 2 of the flags handed to Get3DStart marks a plug-snap device.
                    startmode = startmode + ST_TAPOFF
                End If
        End Select

        'deplace vers l'insert la def du layer du device
        On Error Resume Next
        ' Each state is preset to False so a missing layer is restored as off; Resume Next covers
        ' layers that do not exist.
        devsnap = False
        devsnap = GaltaZo.ThisDrawing.Layers.Item("DEVSNAP").LayerOn
        plugsnap = False
        plugsnap = GaltaZo.ThisDrawing.Layers.Item("PLUGSNAP").LayerOn
        ' Both snap layers go off first so that only the chosen one is lit.
        GaltaZo.ThisDrawing.Layers.Item("DEVSNAP").LayerOn = False
        GaltaZo.ThisDrawing.Layers.Item("PLUGSNAP").LayerOn = False
        devlayer = GaltaZo.ThisDrawing.Layers.Item(layer)
        If Not (devlayer Is Nothing) Then
            devlayer.LayerOn = True
        End If
        On Error GoTo 0

        'met le substrat
        If FindParam(INSR, params, pf, dvlst) Then
            ' Example: a plug-snap device gives 2 + 4 = 6; any other gives 4, then 4 + 64 = 68
            ' because neither low bit is set.
            If (pf And SLG1) <> 0 Then 'ok ver 0700 attention subtle : gestion du symetrique
                startmode = startmode + ST_90
                If (startmode And 3) = 0 Then
                    startmode = startmode + ST_Z
                End If
            End If
        End If

        'rotation du pt de ref
        'NB les devices arrives a ce state ont droit a la primary option: symetrique,+150

        'on appelle la boite de saisie 3 d du point
        If Not ToolsACAD.Get3DStart(pt1, pt2, pt3, startmode + opt) Then  'ok jan04
            'on remet le layer de base
            On Error Resume Next
            ' Cancelling returns False without pushing a UCS, so the caller skips the insert and
            ' the mode 2 call.
            If Not (devlayer Is Nothing) Then
                devlayer.LayerOn = False
            End If
            On Error GoTo 0 'ok ver 0700
            devlayer = Nothing
            GoTo bye
        End If


        ' KVar is written back from this value at the exit; exits before this line set KVar to
        ' False.
        savedKVar = KVar

        ' Comparisons bind tighter than Or, so this tests the group against both flex codes.
        Dim isFlex As Boolean = devgroup = FLEX Or devgroup = KVKS_FLEX
        ' With a LEG1 entry, the second point must lie within pf of pt1; the prompt repeats until
        ' it does, and a cancel aborts the whole setup.
        If isFlex And FindParam(LEG1, params, pf, dvlst) Then
            Do
                'get plug pt
                If Not ToolsACAD.Get3DStart(pt4, tmp4, tmp5, ST_FLEX + opt) Then  'ok jan04
                    'on remet le layer de base
                    On Error Resume Next
                    If Not (devlayer Is Nothing) Then
                        devlayer.LayerOn = False
                    End If
                    On Error GoTo 0 'ok ver 0700
                    devlayer = Nothing
                    GoTo bye
                End If
            Loop While Tools.GetDistance(pt1, pt4) > pf
        End If
    End If 'devices tracabl

    ' From here devlayer holds the layer active before the switch, which mode 2 restores; the snap
    ' layer reference is dropped.
    devlayer = GaltaZo.ThisDrawing.ActiveLayer 'ok ver 0700

    On Error Resume Next
    ' Errors in creating, thawing or lighting the run layer are ignored; setting it active below
    ' is outside Resume Next and raises if the layer cannot be found.
    GaltaZo.ThisDrawing.Layers.Add(CurrentRun(6))
    GaltaZo.ThisDrawing.Layers.Item(CurrentRun(6)).Freeze = False
    GaltaZo.ThisDrawing.Layers.Item(CurrentRun(6)).LayerOn = True
    On Error GoTo 0
    GaltaZo.ThisDrawing.ActiveLayer = GaltaZo.ThisDrawing.Layers.Item(CurrentRun(6))
    ' The old UCSICON value is kept for mode 2 while the icon is hidden.
    uciflag = GaltaZo.ThisDrawing.GetVariable("UCSICON")
    GaltaZo.ThisDrawing.SetVariable("UCSICON", 0)
    If mode = 1 Then ' normal mode
        ' pt4 is set only by the flex prompt; its UCS is pushed first so the one from pt1 ends up
        ' current.
        If Not pt4 Is Nothing Then
            ToolsACAD.UCS("PUSH+WCS", pt4, tmp4, tmp5)
        End If
        ToolsACAD.UCS("PUSH+WCS", pt1, pt2, pt3)
        'le user dispose du plan de travail tel que donnes par get3dstart
    Else
        ' One plain push keeps the single POP of mode 2 matched.
        ToolsACAD.UCS("PUSH", vbNullString, vbNullString, vbNullString)
    End If
    ' le user a un impact sur ses donnees ...
    PreInsertDev3D = True

bye:
    On Error Resume Next
    GaltaZo.ThisDrawing.Layers.Item("DEVSNAP").LayerOn = devsnap
    GaltaZo.ThisDrawing.Layers.Item("PLUGSNAP").LayerOn = plugsnap
    On Error GoTo 0
    KVar = savedKVar 'ver 0700

End Function


End Module
