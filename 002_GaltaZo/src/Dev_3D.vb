' Holds parameter IDs and the bit layout of device codes, and runs the session around one
' placement. PreInsertDev3D in mode 1 switches to model space, lights the matching snap layer,
' asks for a start point (for flex a second one), makes the run layer current, hides the UCS icon
' and pushes the picked UCS. InsertDev then calls InsertDev3D, and PreInsertDev3D in mode 2 pops
' the UCS and restores the icon and layer. The module fields carry what mode 1 saved over to mode
' 2, so the calls must come in that order.
Partial Module Dev_3D

#Region "Parameters"
    ''' <summary>
    ''' Flag bits tested against parameter values. Some names share a bit (NPLG/EXST &amp;H400,
    ''' SLG1/ST90 &amp;H800, REPT/SLG2 &amp;H2000), so a test for one also matches the other;
    ''' InsertDev tests REPT on parameter 211.
    ''' </summary>
    Public Const ANGF As Short = &H2&
    Public Const ANGS As Short = &H4&
    Public Const ANGL As Short = &H6&
    Public Const RFSS As Short = &H8&
    Public Const RFLL As Short = &H10&
    Public Const SSLL As Short = &H18&
    Public Const RDRF As Short = &H20&
    Public Const RDOP As Short = &H40&
    Public Const REDU As Short = &H60&
    Public Const FBL1 As Short = &H80&
    Public Const FBL2 As Short = &H100&
    Public Const FBL3 As Short = &H200&
    Public Const FIRE As Short = &H380&
    Public Const NPLG As Short = &H400&
    Public Const EXST As Short = &H400&
    Public Const SLG1 As Short = &H800&
    Public Const ST90 As Short = &H800&
    Public Const RND5 As Short = &H1000&
    Public Const REPT As Short = &H2000&
    Public Const SLG2 As Short = &H2000&
    Public Const MLNK As Short = &H4000&
    ''' <summary>
    ''' Parameter IDs for FindParam, 200 (&amp;HC8) to 222 (&amp;HDE). In this code 200 is a length,
    ''' 201 keeps it from being halved, 211 carries flags, 213 is an array count, 217 a linked
    ''' sub-device and 218 inversion.
    ''' </summary>
    Public Const LEG1 As Short = &HC8&
    Public Const LEG2 As Short = &HC9&
    Public Const LEG3 As Short = &HCA&
    Public Const LEG4 As Short = &HCB&
    Public Const ENL1 As Short = &HCC&
    Public Const ENL2 As Short = &HCD&
    Public Const ENL3 As Short = &HCE&
    Public Const ENNL As Short = &HCF&
    Public Const SPEC As Short = &HD0& 'Spec=sYMB
    Public Const sDWG As Short = &HD1&
    Public Const sREF As Short = &HD2&
    Public Const INSR As Short = &HD3&
    Public Const LINV As Short = &HD4&
    Public Const NBDV As Short = &HD5&
    Public Const xREF As Short = &HD6&
    Public Const N123 As Short = &HD7&
    Public Const LEGX As Short = &HD8&
    Public Const JCTS As Short = &HD9&
    Public Const NINV As Short = &HDA&
    Public Const ENPE As Short = &HDB&
    Public Const BARU As Short = &HDC&
    Public Const BARV As Short = &HDD&
    Public Const BART As Short = &HDE&
#End Region
#Region "MASK & TYPE OF EQUIPMENT"
    ''' <summary>
    ''' params(0) packs three fields: MASKU (bits 9-14) is the family, MASKP (bits 5-8) a subtype
    ''' and MASKT (bits 0-4) a type number. E.g. &amp;H41A3 gives &amp;H4000, &amp;H1A0 and 3.
    ''' </summary>
    Public Const MASKU As Short = &H7E00&
    Public Const MASKP As Short = &H1E0&
    Public Const MASKT As Short = &H1F&

#Region "Unit=Family"
    ''' <summary>
    ''' Family values step by &amp;H200, one unit in bits 9-14. InsertDev3D sends
    ''' &amp;H200-&amp;H1400, except KVKS_FLEX, to __Alim3D; STATION and BOX_ELBOW share &amp;H1400.
    ''' </summary>
    Public Const ALIM As Short = &H200&
    Public Const ALIM_ELBOW As Short = &H400&
    Public Const BOX As Short = &H600&
    Public Const BOX_CBL As Short = &H800&
    Public Const BOX_CTRL As Short = &HA00&
    Public Const KVKS_FLEX As Short = &HC00&
    Public Const ENDCOVER As Short = &HE00&
    Public Const RACC As Short = &H1000&
    Public Const BOX_MEASURE As Short = &H1200&
    Public Const STATION As Short = &H1400&
    Public Const BOX_ELBOW As Short = &H1400&
#End Region
#Region "Plug Connector"
    ''' <summary>
    ''' MASKP values are reused by several families in &amp;H20 steps, so a value means something
    ''' only together with the family bits.
    ''' </summary>
    Public Const TYPAA As Short = &H20&
    Public Const TYPAB As Short = &H40&
    Public Const TYPAC As Short = &H60&
    Public Const TYPAD As Short = &H80&
    Public Const TYPAK As Short = &HA0&
    Public Const TYPAL As Short = &HC0&
    Public Const TYPAS As Short = &HE0&
#End Region
#Region "Ceil-Floor Unit"
    Public Const EDGE As Short = &H20&
    Public Const FLAT As Short = &H40&
    Public Const EDGE_LFT As Short = &H60&
    Public Const EDGE_RGT As Short = &H80&
    Public Const EDGE_UP As Short = &HA0&
    Public Const EDGE_DWN As Short = &HC0&
    Public Const FLAT_LFT As Short = &HE0&
    Public Const FLAT_RGT As Short = &H100&
    Public Const FLAT_UP As Short = &H120&
    Public Const FLAT_DWN As Short = &H140&
    Public Const TYPSMALL As Short = &H160&
    Public Const TYPSTD As Short = &H180&
    Public Const TYPINT As Short = &H1A0&
    Public Const TYPABCB As Short = &H1C0&
    Public Const TYPEGX As Short = &H1E0&
#End Region
#Region "BoxFuse"
    Public Const TYPE1 As Short = &H60&
    Public Const TYPE2 As Short = &H80&
    Public Const TYPE3 As Short = &HA0&
    Public Const TYPE4 As Short = &HC0&
    Public Const TYPE5 As Short = &HE0&
    Public Const TYPE6 As Short = &H100&
    Public Const TYPE7 As Short = &H120&
    Public Const TYPE8 As Short = &H140&
    Public Const TYPE9 As Short = &H160&
#End Region
#Region "OUIP.."
    ''' <summary>
    ''' Values in the MASKT field, 1 to 10.
    ''' </summary>
    Public Const BGN As Short = &H1&
    Public Const CLS As Short = &H2&
    Public Const BGN_TOP As Short = &H3&
    Public Const BGN_BTM As Short = &H4&
    Public Const CLS_TOP As Short = &H5&
    Public Const CLS_BTM As Short = &H6&
    Public Const BGN_LFT As Short = &H7&
    Public Const BGN_RGT As Short = &H8&
    Public Const CLS_LFT As Short = &H9&
    Public Const CLS_RGT As Short = &HA&
#End Region
#Region "ADB"
    ''' <summary>
    ''' Families that InsertDev3D sends to __Straight3D as horizontal parts (path 1).
    ''' </summary>
    Public Const TRANSPORT As Short = &H1600&
    Public Const DISTRIB As Short = &H1800&
    Public Const FLOORDISTRIB As Short = &H1A00&
    Public Const ADDITIONAL As Short = &H1C00&
    Public Const FIREBARRIER As Short = &H1E00&
    Public Const FLOORTRANSPORT As Short = &H2000&
    Public Const DISTRIB2 As Short = &H2200&
#End Region
#Region "Elbow/Zed"
    Public Const PLUGIN As Short = &H20&
    Public Const BOLTON As Short = &H40&
    Public Const PLUGSTD As Short = &H60&
    Public Const PLUG4PM As Short = &H80&
    Public Const PLUG4P4 As Short = &HA0&
    Public Const PLUG1 As Short = &HC0&
#End Region
    Public Const AD_DB As Short = &H20&
    Public Const AD_AJ As Short = &H40&
    Public Const AD_TN As Short = &H60&
    Public Const AD_TP As Short = &H80&
    Public Const AD_SL As Short = &HA0&
    Public Const AD_PL As Short = &HC0&
    Public Const AD_RL As Short = &HE0&
    Public Const AD_GK As Short = &H100&
    Public Const AD_TO As Short = &H120&
    Public Const AD__ As Short = &H140&
    Public Const AD_RU As Short = &H160&
    Public Const AD_HC As Short = &H180&

    Public Const FLOOR_ELT As Short = &H20&
    Public Const FLOOR_PCL As Short = &H40&
    Public Const FLOOR_PTR As Short = &H60&
    Public Const FLOOR_FIN As Short = &H80&

    Public Const TYPEA As Short = &H1&
    Public Const TYPEB As Short = &H2&
    Public Const TYPED As Short = &H3&
    Public Const TYPCM As Short = &H4&
    Public Const TYPEL As Short = &H5&
    Public Const TYPFT As Short = &H6&
    Public Const TYPET As Short = &H7&
    Public Const TYPEV As Short = &H8&
    Public Const TYPVD As Short = &H9&
    Public Const TYPDB As Short = &HA&
    Public Const TYPEAED As Short = &HB&
    Public Const TYPEAES As Short = &HC&
    Public Const TYPVA As Short = &HD&
    Public Const TYPVF As Short = &HE&
    Public Const TYPVE As Short = &HF&
    Public Const TYPVG As Short = &H10&
    Public Const TYPVK As Short = &H11&
    Public Const TYPVH As Short = &H12&
    Public Const TYPEH As Short = &H13&
#Region "3D_TYPE"
    ''' <summary>
    ''' ELBOW to FOURLEGS and CROSS go to __Elbow3D, with TEE and CROSS on path 2; FLEX goes to
    ''' __Flex3D with path 10.
    ''' </summary>
    Public Const ELBOW As Short = &H2A00&
    Public Const TEE As Short = &H2C00&
    Public Const ZED As Short = &H2E00&
    Public Const EDGEFLAT As Short = &H3000&
    Public Const FOURLEGS As Short = &H3200&
    Public Const CROSS As Short = &H3400&
    Public Const FLEX As Short = &H3600&
#End Region

    'Dev90 & Dev45
    Public Const LFT As Short = &H20
    Public Const RGT As Short = &H40
    Public Const UP As Short = &H60
    Public Const DWN As Short = &H80
    Public Const LFT_UP As Short = &HA0
    Public Const LFT_DWN As Short = &HC0
    Public Const RGT_UP As Short = &HE0
    Public Const RGT_DWN As Short = &H100
    Public Const UP_LFT As Short = &H120
    Public Const UP_RGT As Short = &H140
    Public Const DWN_LFT As Short = &H160
    Public Const DWN_RGT As Short = &H180
#Region "Catalog Part"
    ''' <summary>
    ''' Type numbers for the MASKT field; several share a value (TYPLB/TYPFC, TYPLE/TYPTD,
    ''' TYPLF/TYPFP).
    ''' </summary>
    Public Const TYPLB As Short = &H1
    Public Const TYPFC As Short = &H1
    Public Const TYPLC As Short = &H2
    Public Const TYPLE As Short = &H3
    Public Const TYPTD As Short = &H3
    Public Const TYPLF As Short = &H4
    Public Const TYPFP As Short = &H4
    Public Const TYPLP1 As Short = &H5
    Public Const TYPLP2 As Short = &H6
    Public Const TYPTB As Short = &H7
    Public Const TYPTC As Short = &H8
    Public Const TYPTE As Short = &H9
    Public Const TYPTF As Short = &HA
    Public Const TYPTP1 As Short = &HB
    Public Const TYPTP2 As Short = &HC
    Public Const TYPMB As Short = &HD
    Public Const TYPMC As Short = &HE
    Public Const TYPME As Short = &HF
    Public Const TYPMF As Short = &H10
    Public Const TYPZP As Short = &H11
    Public Const TYPZC1 As Short = &H12
    Public Const TYPZC2 As Short = &H13
    Public Const TYPDXC As Short = &H14
    Public Const TYPFLEX As Short = &H15
    Public Const TYPDLC As Short = &H16
    Public Const TYPDLE As Short = &H17
    Public Const TYPDLF As Short = &H18
    Public Const TYPDTC As Short = &H19
    Public Const TYPDZCH As Short = &H1A
    Public Const TYPDZCG As Short = &H1B
    Public Const TYPDZE As Short = &H1C
#End Region 'Catalog part
    'Norinsa
    Public Const TYPNB As Short = &H1
    Public Const TYPNC As Short = &H2
    Public Const TYPNE As Short = &H3
    Public Const TYPNF As Short = &H4
    Public Const TYPNH As Short = &H5
    Public Const TYPNG As Short = &H6
    Public Const TYPNK As Short = &H7
    Public Const TYPNL As Short = &H8
    'Norinsa CP
    Public Const TYPCP1 As Short = &H9
    Public Const TYPCP2 As Short = &HA
    Public Const TYPCP3 As Short = &HB
    Public Const TYPCP4 As Short = &HC
    'Norinsa 4P Modular
    Public Const TYPDMBL As Short = &HD
    Public Const TYPDMCL As Short = &HE
    Public Const TYPDMCK As Short = &HF
    Public Const TYPDMBK As Short = &H10

    Public Const TYPZL1 As Short = &H11
    Public Const TYPZL2 As Short = &H12
    Public Const TYPZL3 As Short = &H13
    Public Const TYPZL4 As Short = &H14

#Region "TAPOFF"
    ''' <summary>
    ''' Tap-off families. Every one but TAPOFF itself selects __TapOff3D, so a bare TAPOFF code
    ''' draws nothing; PreInsertDev3D snaps them on PLUGSNAP unless the subtype is FUS_INLINE.
    ''' </summary>
    Public Const TAPOFF As Short = &H3C00&
    Public Const FORFUSE As Short = &H3E00&
    Public Const FORMODULAR As Short = &H4000&
    Public Const FORMGNS As Short = &H4200&
    Public Const FORFUSE_SWITCH As Short = &H4400&
    Public Const SINGLE_FEED As Short = &H4600&
    Public Const MULTI_FEED As Short = &H4800&
    Public Const WITHPLUG As Short = &H4A00&
    Public Const MEASURE As Short = &H4C00&
    Public Const SPECIALTP As Short = &H4E00&
    Public Const SURGEARREST As Short = &H5000&

    Public Const TAP_APC As Short = &H7800&
    Public Const TAP_EMPTY As Short = &H7A00&

#End Region 'TAPOFF
#Region "FuseBloc"
    Public Const FUSNF As Short = &H60&
    Public Const FUSDIN As Short = &H80&
    Public Const FUSBS As Short = &HA0&
    Public Const RISK1 As Short = &H100&
    Public Const RISK2 As Short = &H120&
    Public Const FUSNF_SWITCH As Short = &H140&
    Public Const FUSDIN_SWITCH As Short = &H160&
    Public Const FUSBS_SWITCH As Short = &H180&
    ''' <summary>
    ''' FUS_INLINE in the MASKP field keeps a tap-off on DEVSNAP and makes InsertDev3D treat it as
    ''' horizontal.
    ''' </summary>
    Public Const FUS_INLINE As Short = &H1A0&
    Public Const FUS_ISFT As Short = &H1C0&

#End Region 'FuseBloc
    Public Const KHTP1 As Short = &H20&
    Public Const KHTP2 As Short = &H40&
    Public Const KHTP3 As Short = &H60&
    Public Const KHTP4 As Short = &H80&
    Public Const KHTP5 As Short = &HA0&
    Public Const KHTP6 As Short = &HC0&
    Public Const KHTP7 As Short = &HE0&
#Region "Splicer Connector"
    Public Const SPTP1 As Short = &HC0
    Public Const SPTP2 As Short = &HE0
#End Region
    Public Const NSX As Short = &H60
    Public Const NSXm As Short = &H80
    Public Const NSXh As Short = &HA0
    Public Const NSXv As Short = &HC0

    Public Const BESTIP As Short = &H8
    ''' <summary>
    ''' Accessory and user families, drawn by __Insert3D with path 0, so they get neither inversion
    ''' nor a sub-device.
    ''' </summary>
    Public Const ACC1 As Short = &H5200&
    Public Const ACC2 As Short = &H5400&
    Public Const ACC3 As Short = &H5600&
    Public Const ACC4 As Short = &H5800&
    Public Const ACC5 As Short = &H5A00&
    Public Const ACCUSER As Short = &H5C00&
    Public Const USER1 As Short = &H6600&
    Public Const USER2 As Short = &H6800&
    Public Const USER3 As Short = &H6A00&
    Public Const USER4 As Short = &H6C00&
    Public Const USER5 As Short = &H6E00&

#Region "NaNSXComp"

    Public Const PROP1 As Short = &H20&
    Public Const PROP2 As Short = &H40&
    Public Const PROP3 As Short = &H60&
    Public Const PROP4 As Short = &H80&
    Public Const PROP5 As Short = &HA0&

    Public Const LIST1 As Short = &H1&
    Public Const LIST2 As Short = &H2&
    Public Const LIST3 As Short = &H3&
    Public Const LIST4 As Short = &H4&
    Public Const LIST5 As Short = &H5&
    Public Const LIST6 As Short = &H6&
    Public Const LIST7 As Short = &H7&
    Public Const LIST8 As Short = &H8&
    Public Const LIST9 As Short = &H9&

#End Region 'NaNSXComp
#End Region 'MASK & TYPE OF EQUIPMENT

    ''' <summary>
    ''' Layer that was current before the run layer was set: mode 1 saves it, and mode 2 restores
    ''' and clears it. Nothing means there is no session to close.
    ''' </summary>
    Dim actLayer As Autodesk.AutoCAD.Interop.Common.AcadLayer
    ''' <summary>
    ''' On/off state of DEVSNAP and PLUGSNAP before mode 1 switched them; FAIL reapplies it on every
    ''' exit.
    ''' </summary>
    Dim plgLayer, devLayer As Boolean
    ''' <summary>
    ''' UCSICON value saved by mode 1; mode 2 restores only while it still holds a Short.
    ''' </summary>
    Dim valUCSIcon As Object


    ''' <summary>
    ''' Places a device once, or again and again while parameter 211 has the REPT bit. Each pass
    ''' runs setup, InsertDev3D and restore, and a failed setup ends the loop. params is ByRef
    ''' throughout, so changes InsertDev3D makes carry into the next pass.
    ''' </summary>
    Public Sub InsertDev(ByRef params As Object) ' Variant
        Dim value, param As Object ' Variant
        Dim isfound As Boolean
        Dim kvar As Boolean = False
        If FindParam(211, params, value, param) Then
            If (value And REPT) <> 0 Then kvar = True
        End If

        Do
            If PreInsertDev3D(params, 1, 0) Then
                isfound = False
                ' isfound is False, so inversion can come only from parameter 218.
                Dev_3D.InsertDev3D(params, isfound)

                Dim newval As Object = Nothing
                ' Mode 2 ignores params; Nothing only fills the ByRef argument.
                PreInsertDev3D(newval, 2, 0)
            Else
                kvar = False
            End If
        Loop While kvar

    End Sub

    ''' <summary>
    ''' Mode 2 closes a session and any other mode opens one; the result is True on success. Every
    ''' path ends through FAIL.
    ''' </summary>
    Function PreInsertDev3D(ByRef params As Object, ByRef mode As Short, ByRef opt As Short) As Boolean
        Dim key, acsOrigin, acsBase, acsXaxis, flexOrigin, flexBase, flexXaxis As Object
        Dim kvar As Boolean = False

        If mode = 2 Then
            ' If mode 1 never finished there is nothing to restore: the result is False and no UCS
            ' is popped.
            If VarType(valUCSIcon) <> VariantType.Short Or actLayer Is Nothing Then
                PreInsertDev3D = False
            Else
                ToolsACAD.UCS("POP", Nothing, Nothing, Nothing)
                ' The restored UCSICON is capped at 3.
                If valUCSIcon > 3 Then valUCSIcon = 3
                ThisDrawing.SetVariable("UCSICON", valUCSIcon)
                valUCSIcon = Nothing
                ThisDrawing.ActiveLayer = actLayer
                actLayer = Nothing
                PreInsertDev3D = True
            End If
        Else

            Dim Isok As Boolean = False
            ' From paper space it first tries to activate a viewport's model space; if that fails,
            ' or when not in paper space, the document switches to model space.
            If ThisDrawing.ActiveSpace = Autodesk.AutoCAD.Interop.Common.AcActiveSpace.acPaperSpace Then
                On Error Resume Next
                ThisDrawing.MSpace = True
                If Err.Number = 0 Then Isok = True
                On Error GoTo 0
            End If
            If Not Isok Then
                ThisDrawing.ActiveSpace = Autodesk.AutoCAD.Interop.Common.AcActiveSpace.acModelSpace

            End If
            Dim id, typ, i As Short
            Dim layName As String
            Dim V As Object
            Dim dist As Double
            ' Mode 1 picks the snap layer and the Get3DStart mode number id from the device code.
            If mode = 1 Then 'Dev2d
                id = 0

                layName = "DEVSNAP"
                typ = params(0) And MASKU
                Select Case typ
                    Case ALIM, ALIM_ELBOW, BOX_ELBOW

                        i = params(0) And MASKT
                        ' Types 1, 3 and 4 of these families clear layName, so neither snap layer
                        ' is chosen.
                        If i = 1 Or i = 3 Or i = 4 Then layName = ""

                    Case FORFUSE, FORMODULAR, FORMGNS, FORFUSE_SWITCH, SINGLE_FEED, MULTI_FEED, WITHPLUG, MEASURE, SPECIALTP, SURGEARREST, TAP_APC, TAP_EMPTY
                        ' Tap-offs other than FUS_INLINE snap on PLUGSNAP and add 2 to id.
                        If (params(0) And MASKP) <> FUS_INLINE Then
                            layName = "PLUGSNAP"
                            id = id + 2
                        End If

                End Select

                ' Both snap layers' states are read (False if missing) and both are switched off,
                ' then only the chosen layer is switched on; errors from missing layers are
                ' ignored.
                On Error Resume Next
                devLayer = False
                devLayer = ThisDrawing.Layers.Item("DEVSNAP").LayerOn
                plgLayer = False
                plgLayer = ThisDrawing.Layers.Item("PLUGSNAP").LayerOn
                ThisDrawing.Layers.Item("DEVSNAP").LayerOn = False
                ThisDrawing.Layers.Item("PLUGSNAP").LayerOn = False
                actLayer = ThisDrawing.Layers.Item(layName)
                If actLayer IsNot Nothing Then actLayer.LayerOn = True
                On Error GoTo 0
                ' The &H800 flag adds 4, and if id then has neither low bit set, 64 more: a plain
                ' part goes from 0 to 68, a tap-off from 2 to 6.
                If FindParam(211, params, key, V) Then ' 3DSYMB = 2048
                    If (key And &H800S) <> 0 Then
                        id = id + 4
                        If (id And 3) = 0 Then id = id + 64
                    End If
                End If

                ' With no start point, the snap layer is switched off and actLayer cleared so mode
                ' 2 will refuse; FAIL then returns False.
                If Not ToolsACAD.Get3DStart(acsOrigin, acsBase, acsXaxis, id + opt) Then
                    On Error Resume Next
                    If actLayer IsNot Nothing Then actLayer.LayerOn = False
                    On Error GoTo 0
                    actLayer = Nothing
                    GoTo FAIL
                End If
                ' This Run.KVar value is what FAIL writes back, so the flex picks below cannot
                ' change it.
                kvar = Run.KVar

                ' Flex parts need a second start point within the parameter-200 distance of the
                ' first, and a farther pick is asked again; e.g. with 1000, a pick 1200 away
                ' repeats.
                If ((typ = FLEX) Or (typ = KVKS_FLEX)) And FindParam(200, params, key, V) Then
                    Do
                        If Not ToolsACAD.Get3DStart(flexOrigin, flexBase, flexXaxis, 8 + opt) Then
                            On Error Resume Next
                            If actLayer IsNot Nothing Then actLayer.LayerOn = False
                            On Error GoTo 0
                            actLayer = Nothing
                            GoTo FAIL
                        End If
                        dist = GetDistance(acsOrigin, flexOrigin)
                    Loop While dist > key
                End If
            End If

            ' The previously current layer is kept, then the run layer CurrentRun(6) is created if
            ' needed, thawed, turned on and made current.
            actLayer = ThisDrawing.ActiveLayer

            On Error Resume Next
            ThisDrawing.Layers.Add(Run.CurrentRun(6))
            ThisDrawing.Layers.Item(Run.CurrentRun(6)).Freeze = False
            ThisDrawing.Layers.Item(Run.CurrentRun(6)).LayerOn = True

            On Error GoTo 0
            ThisDrawing.ActiveLayer = ThisDrawing.Layers.Item(Run.CurrentRun(6))

            ' The UCS icon is hidden during placement; mode 2 restores it.
            valUCSIcon = ThisDrawing.GetVariable("UCSICON")
            ThisDrawing.SetVariable("UCSICON", 0)


            ' The flex UCS is pushed first and the start UCS on top, so InsertDev3D begins at the
            ' first pick.
            If mode = 1 Then
                If flexOrigin IsNot Nothing Then ToolsACAD.UCS("PUSH+WCS", flexOrigin, flexBase, flexXaxis)
                ToolsACAD.UCS("PUSH+WCS", acsOrigin, acsBase, acsXaxis)
            Else
                ToolsACAD.UCS("PUSH", Nothing, Nothing, Nothing)
            End If

            PreInsertDev3D = True
        End If

FAIL:

        On Error Resume Next
        ThisDrawing.Layers.Item("DEVSNAP").LayerOn = devLayer
        ThisDrawing.Layers.Item("PLUGSNAP").LayerOn = plgLayer
        On Error GoTo 0
        Run.KVar = kvar
    End Function


End Module
