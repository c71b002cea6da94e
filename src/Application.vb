' Builds a drawing model from one exchanger record and carries single edited dimensions back into
' that record. On the way in, each length, pressure, temperature, weight and volume passes through
' CF and is written into a component found by a colon-separated key such as "Shell:Nozzle:0".
' MapData, ChangeDimension and CheckNozzleDesignations each rebuild the same shell/tube nozzle
' numbering by walking the nozzles in array order, so the keys they derive must stay in step. The
' kettle segment lengths are computed during mapping and reused by the inverse location lookup, so
' a write-back depends on the last mapping run. When the host reports the name "Teams", edits are
' also copied into its named scalars and arrays.
Imports ATVDB2Exchanger.TDB2Exchanger
Imports ATVInterfacesVB.ATVService
Imports ATVSTDrawings.SPDataset

''' <summary>
''' Maps one engExchanger into the drawing dataset (MapData) and writes dimensions edited on the
''' drawing back into that exchanger (ChangeDimension). Set Dataset and App before Hex,
''' because assigning the exchanger maps it straight away.
''' </summary>
Friend Class Application

#Region "Constants"

    ''' <summary>
    ''' Used only to turn the kettle cone angle from degrees into radians before Math.Tan; for
    ''' example, 30 degrees becomes about 0.5236.
    ''' </summary>
    Const PI As Double = 3.14159265358979
    Const NUM_TUBEROWS As Short = 400
    Const NUM_TUBESPERROW As Short = 400
    Const NUM_TIERODS As Short = 24
    ''' <summary>
    ''' The baffle loop visits all 100 slots and skips any slot whose distance is not positive,
    ''' instead of stopping at the first gap as the nozzle and support loops do.
    ''' </summary>
    Const NUM_BAFFLES As Short = 100
    ''' <summary>
    ''' Nozzle slots 0 to 14 are read in order, and reading stops at the first nozzle without a
    ''' positive outside diameter.
    ''' </summary>
    Const NUM_NOZZLES As Short = 15
    ''' <summary>
    ''' Coupling slots 0 to 9; slots holding Nothing are skipped, and reading stops at the first
    ''' coupling without a positive outside diameter.
    ''' </summary>
    Const NUM_COUPLINGS As Short = 10
    Const NUM_BELTS As Short = 2
    ''' <summary>
    ''' Two expansion joint slots, which become the components "Shell:Expansion Joint:1" and
    ''' "Shell:Expansion Joint:2".
    ''' </summary>
    Const NUM_EJS As Short = 2
    ''' <summary>
    ''' Support slots 0 to 3; both MapData and ChangeDimension walk this range, and MapData stops at
    ''' the first support whose distance is not positive.
    ''' </summary>
    Const NUM_SUPPORTS As Short = 4
    Const NUM_RIBS As Short = 16

#End Region

#Region "Member Variables"

    ''' <summary>
    ''' Every mapped value lands here through Component(key), so the key strings built in this class
    ''' decide which drawing part receives each value.
    ''' </summary>
    Private m_Dataset As ATVSTDrawings.SPDataset
    ''' <summary>
    ''' Host application: it supplies the unit service used by CF, the Remarks, Heading and Notes
    ''' arrays read during mapping, and the Teams scalars and arrays written by ChangeDimension.
    ''' </summary>
    Private m_App As ATVInterfacesVB.IATVApp
    ''' <summary>
    ''' The exchanger being drawn. ChangeDimension and CheckNozzleDesignations change this object in
    ''' place.
    ''' </summary>
    Private mHex As ATVBEXStructure.engExchanger
    ''' <summary>
    ''' Set by MapData to 2 when units_measure is 1, and to 1 for any other unit system.
    ''' </summary>
    Private mUom As Short
    ''' <summary>
    ''' Declared without a type. MapData sets it to 0.0254 for units_measure 1, the metres in one
    ''' inch, and to 0.001 otherwise, the metres in one millimetre.
    ''' </summary>
    Private mCF
    ''' <summary>
    ''' Axial length of one kettle cone in converted units. It is set only when a kettle shell is
    ''' mapped, and FindKettleLocation and InverseKettleLocation read it later, so it keeps the
    ''' value from the last kettle mapped.
    ''' </summary>
    Dim lenReducer As Single
    ''' <summary>
    ''' Length left for the large kettle cylinder after the ports and cones are taken off the shell
    ''' length. It is shared in the same way as lenReducer.
    ''' </summary>
    Dim lenKettle As Single

#End Region

#Region "Properties"
    Public Property Dataset() As ATVSTDrawings.SPDataset
        Get
            Dataset = m_Dataset
        End Get
        Set(ByVal Value As ATVSTDrawings.SPDataset)
            m_Dataset = Value

        End Set
    End Property

    Public Property App() As ATVInterfacesVB.IATVApp
        Get
            App = m_App
        End Get
        Set(ByVal Value As ATVInterfacesVB.IATVApp)
            m_App = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the exchanger and then re-maps the whole dataset at once. Every
    ''' assignment, even of the same object, therefore rebuilds all components from its current
    ''' values.
    ''' </summary>
    Public Property Hex() As ATVBEXStructure.engExchanger
        Get
            Hex = mHex
        End Get
        Set(ByVal Value As ATVBEXStructure.engExchanger)
            mHex = Value
            MapData()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Clears the three references held by this instance; the objects themselves are not released
    ''' or disposed here.
    ''' </summary>
    Private Sub Class_Terminate()
        m_Dataset = Nothing
        m_App = Nothing
        mHex = Nothing
    End Sub

    ''' <summary>
    ''' Converts x between the exchanger's own unit system and the unit service's DefaultUOM(9). For
    ''' units_measure 1, the imperial unit of the kind vType is used (psi, F, lbf, ft3, in);
    ''' otherwise the metric one is used. Any kind not listed is treated as a length. Without
    ''' Inverse the value goes from the exchanger unit to the default unit, which is how MapData
    ''' fills the dataset. With Inverse it goes back, which is how ChangeDimension stores edits.
    ''' Weight always converts against kgf instead of the default unit.
    ''' </summary>
    Private Function CF(ByVal x As Double, Optional ByRef vType As String = "Length", Optional ByRef Inverse As Boolean = False) As Double

        Dim sUnit As String
        Dim pUOM As ATVInterfacesVB.IATVUOMCls

        ' The unit service is looked up on every call by the kind name. If it returns Nothing, the
        ' function leaves before assigning anything, so the result is 0.
        pUOM = m_App.ATVService.GetUom(vType)

        If pUOM Is Nothing Then Exit Function

        Select Case vType
            Case "Pressure"
                ' Pressure has three exchanger systems: 1 psi, 2 bar, 3 kgf/cm2.
                Select Case mHex.units_measure
                    Case 1
                        sUnit = "psi"
                    Case 2
                        sUnit = "bar"
                    Case 3
                        sUnit = "kgf/cm2"
                End Select
            Case "Temperature"
                If mHex.units_measure = 1 Then
                    sUnit = "F"
                Else
                    sUnit = "C"
                End If
            Case "Weight"
                Select Case mHex.units_measure
                    Case 1
                        sUnit = "lbf"
                    Case 2
                        sUnit = "kgf"
                    Case 3
                        sUnit = "kgf"
                End Select
            Case "Volume"
                If mHex.units_measure = 1 Then
                    sUnit = "ft3"
                Else
                    sUnit = "m3"
                End If
            Case Else
                If mHex.units_measure = 1 Then
                    sUnit = "in"
                Else
                    sUnit = "mm"
                End If
        End Select

        With pUOM
            ' For weight, both directions go through the kgf index, so with units_measure 2 or 3 a
            ' weight comes back unchanged apart from the service's own conversion of kgf to kgf.
            If vType = "Weight" Then
                If Inverse Then
                    CF = .ConvertUnit(x, .GetUOMIndex("kgf"), .GetUOMIndex(sUnit))
                Else
                    CF = .ConvertUnit(x, .GetUOMIndex(sUnit), .GetUOMIndex("kgf"))
                End If
            Else
                If Inverse Then
                    CF = .ConvertUnit(x, .DefaultUOM(9), .GetUOMIndex(sUnit))
                Else
                    CF = .ConvertUnit(x, .GetUOMIndex(sUnit), .DefaultUOM(9))
                End If
            End If
        End With

    End Function

#Region "Mapping Data"

    ''' <summary>
    ''' Rebuilds every dataset component from mHex in a fixed order: type letters and shell, tubes,
    ''' front channel and its flanges and cover, shell flanges, tubesheets and expansion joints,
    ''' rear channel parts, nozzles, couplings, baffles, supports, process data, weights and general
    ''' data. Later blocks read locals filled by earlier ones, such as the channel and shell
    ''' diameters saved for nozzles and the "V" head letters that decide how channel nozzles weld.
    ''' The blocks therefore cannot be reordered freely.
    ''' </summary>
    Private Sub MapData()

        Dim nCnt As Short, i As Short, j As Short, BaffCnt As Short
        Dim nSCnt As Short, nTCnt As Short, nCCnt As Short, nTCCnt As Short
        Dim nTsCount As Short, nSsCount As Short, nElev2 As Short, iCoverType As Short
        Dim nBafCnt As Short, iBCount As Short, nBCount As Short, bSupp As Boolean
        Dim fLen As Single, feOD As Single, fShellTks As Single
        Dim fFheadOD As Single, fFheadTks As Single, fRheadOD As Single, fRheadTks As Single, fRheadLen As Single
        Dim fShellCoverLen As Single, fLimit As Single, fFrontLoc As Single, fLocation As Single
        Dim fNozOD As Single, fNozTks As Single
        Dim fLongT As Single, fMSFront As Single, fSupDist As Single
        Dim FrontHeadType As String, RearHeadType As String, ShellType As String, sType As String
        Dim sNozIdent As String, sNIdent As String, sPadIdent As String, sVapIdent As String, sDomeIdent As String
        Dim sIdent As String, sTemp1 As String, sTemp2 As String


        '/* First set system of Units to have correct values in mm or in  */
        If mHex.units_measure = 1 Then
            mUom = 2 'Convert to In
            mCF = 0.0254
        Else
            mUom = 1 'Convert to mm
            mCF = 0.001
        End If

        '/* First set exchanger Type, number of passes and orientation */
        With m_Dataset
            ' The three letters are joined at once so the dataset has a type while components are
            ' built. A cone cover or a J shell with two inlet shell nozzles changes one letter
            ' later, and the last step rewrites the type from the codes with a trailing asterisk.
            FrontHeadType = TEMAFrontHeadType(mHex.front_head.mType)
            ShellType = TEMAShellType(mHex.Shell.mType)
            RearHeadType = TEMARearHeadType(mHex.rear_head.mType)
            .ExchangerType = FrontHeadType & ShellType & RearHeadType
            .NumberOfTubePasses = mHex.tube_layout.num_tube_passes
            ' Any location code other than 1 or 2 leaves FrontHeadAtTop as it was in the dataset.
            Select Case mHex.front_head_loc_on_ver_unit
                Case 1 ' /* front head at top */
                    .FrontHeadAtTop = True
                Case 2 ' /* front head at bottom */
                    .FrontHeadAtTop = False
            End Select

            ' A shell type of 6 maps to "K" in TEMAShellType. It is built as ports, cones and a
            ' large cylinder, while every other shell is built as one cylinder.
            Select Case mHex.Shell.mType
                Case 6 ' /* Kettle exchanger */

                    ' Cone length comes from the diametral step and the cone angle. For example,
                    ' with a converted kettle diameter of 1.2, a shell diameter of 0.8 and a 45
                    ' degree angle, tan is 1 and the length is 0.4.
                    lenReducer = ((CF(mHex.Shell.kettle_OD) - CF(mHex.Shell.OD)) / (Math.Tan(mHex.Shell.kettle_angle * PI / 180)))

                    ' /* Weld cylinder to left of flange on shell */
                    With .Component("Shell:Cylinder:Shell Inlet Port")
                        .ComponentName = "Shell:Cylinder:Shell Inlet Port"
                        ' Cylinder Diameter here and in the blocks below takes the inside
                        ' diameter, the outside diameter minus twice the wall. A 600 OD with a 10
                        ' wall gives 580 before conversion.
                        .Diameter = CF(mHex.Shell.OD - 2 * mHex.Shell.Tks)
                        .Thickness = CF(mHex.Shell.Tks)
                        .Length = CF(mHex.Shell.CylinderLength)
                    End With


                    ' /* Weld cone to left of flange on shell */
                    With .Component("Shell:Cone:Shell Inlet")
                        .ComponentName = "Shell:Cone:Shell Inlet"
                        .Angle = mHex.Shell.kettle_angle
                        ' The cone joins the kettle body's inside diameter (LargeDiameter) to the
                        ' shell's inside diameter, and it uses the shell wall as its thickness.
                        .LargeDiameter = CF(mHex.Shell.kettle_OD - 2 * mHex.Shell.kettle_tks)
                        .Diameter = CF(mHex.Shell.OD - 2 * mHex.Shell.Tks)
                        .Thickness = CF(mHex.Shell.Tks)
                        .Length = lenReducer
                    End With

                    ' Rear head codes 1 to 3 (L, M and N in TEMARearHeadType) get a second port
                    ' and cone at the rear. Other rear heads keep only the inlet side, which
                    ' changes how much shell length is left for the kettle body.
                    If mHex.rear_head.mType < 4 Then
                        ' /* Weld cylinder to right of flange on shell */
                        With .Component("Shell:Cylinder:Shell Outlet Port")
                            .ComponentName = "Shell:Cylinder:Shell Outlet Port"
                            .Diameter = CF(mHex.Shell.OD - 2 * mHex.Shell.Tks)
                            .Thickness = CF(mHex.Shell.Tks)
                            .Length = CF(mHex.Shell.CylinderLength)
                        End With


                        ' /* Weld cone to right of flange on shell */
                        With .Component("Shell:Cone:Shell Outlet")
                            .ComponentName = "Shell:Cone:Shell Outlet"
                            .Angle = mHex.Shell.kettle_angle
                            .LargeDiameter = CF(mHex.Shell.kettle_OD - 2 * mHex.Shell.kettle_tks)
                            .Diameter = CF(mHex.Shell.OD - 2 * mHex.Shell.Tks)
                            .Thickness = CF(mHex.Shell.Tks)
                            .Length = lenReducer
                        End With

                        ' Example: a converted shell length of 6, a port length of 0.5 and a cone
                        ' length of 0.4 leave 6 - 2 × 0.9 = 4.2 for the kettle body. With one end
                        ' only, the result is 6 - 0.9 = 5.1.
                        lenKettle = CF(mHex.Shell.length) - 2 * (CF(mHex.Shell.CylinderLength) + lenReducer)
                    Else
                        lenKettle = CF(mHex.Shell.length) - (CF(mHex.Shell.CylinderLength) + lenReducer)
                    End If

                    ' /* Weld kettle cylinder */
                    With .Component("Shell:Cylinder:Shell")

                        .ComponentName = "Shell:Cylinder:Shell"
                        .Diameter = CF(mHex.Shell.kettle_OD - 2 * mHex.Shell.kettle_tks)
                        ' feOD and fShellTks record the body that shell nozzles sit on. For a
                        ' kettle they take the large cylinder's inside diameter and wall, and
                        ' shell nozzle domes later subtract this wall.
                        feOD = .Diameter
                        .Thickness = CF(mHex.Shell.kettle_tks)
                        fShellTks = .Thickness
                        .Length = lenKettle

                    End With
                Case Else
                    ' For a non-kettle shell the main cylinder gets only Shell.CylinderLength, not
                    ' the overall shell length.
                    fLen = CF(mHex.Shell.CylinderLength)
                    ' /* Set up engShell cylinder 1 (material nozzles are attached to) */
                    With .Component("Shell:Cylinder:Shell")
                        .ComponentName = "Shell:Cylinder:Shell"
                        .Diameter = CF(mHex.Shell.OD - 2 * mHex.Shell.Tks)
                        feOD = .Diameter
                        .Thickness = CF(mHex.Shell.Tks)
                        fShellTks = .Thickness
                        .Length = fLen
                    End With
            End Select

            '/* Tubes */
            With .Component("Tube Bundle:Tubes")
                .ComponentName = "Tube Bundle:Tubes"

                With .TubeProperties
                    .TubeLength = CF(mHex.tube_layout.Bundle.TubeLength)
                    .TubeDiameter = CF(mHex.tube_layout.Bundle.TubeOD)
                    .TubeWallThickness = CF(mHex.tube_layout.Bundle.TubeTks)
                    ' The inside diameter is derived from the converted outside diameter minus
                    ' twice the wall, not read from the record.
                    .TubeInsideDiameter = .TubeDiameter - CF(2 * mHex.tube_layout.Bundle.TubeTks)
                    ' The outer tube limit is the shell inside diameter. It uses the shell's OD
                    ' and wall even for a kettle, whose body is larger.
                    .OuterTubeLimit = CF(mHex.Shell.OD - 2 * mHex.Shell.Tks)
                    .NumberOfTubes = mHex.tube_layout.num_tubes
                    .TubeProjectionInlet = CF(mHex.tube_layout.tube_proj_from_FTS)
                    .TubeProjectionOutlet = CF(mHex.tube_layout.tube_proj_from_RTS)
                    ' For a U rear head the tube count is halved. CShort rounds half to even, so
                    ' 200 tubes give 100 and 101 tubes give 50.
                    If RearHeadType = "U" Then
                        .NumberOfTubes = CShort(mHex.tube_layout.num_tubes / 2)
                    End If
                End With
            End With

            ' /* Inlet channel cylinder */
            With .Component("Inlet Channel:Cylinder:Inlet Channel")
                .ComponentName = "Inlet Channel:Cylinder:Inlet Channel"
                .Diameter = CF(mHex.front_head.OD - 2 * mHex.front_head.Tks)
                ' These two values are kept for front channel nozzles, whose domes subtract the
                ' channel wall.
                fFheadOD = .Diameter
                .Thickness = CF(mHex.front_head.Tks)
                fFheadTks = .Thickness
                .Length = CF(mHex.front_head.CylinderLength)
            End With

            '/* Set up front girth flange with bolted cover */
            With .Component("Girth Flange:Flange:Inlet Channel:Bolted Cover")
                .ComponentName = "Girth Flange:Flange:Inlet Channel:Bolted Cover"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.front_head.cover_flange.OD)
                    .InsideDiameter = CF(mHex.front_head.cover_flange.ID)
                    .EdgeThickness = CF(mHex.front_head.cover_flange.Tks)
                    ' TEMAFlangeType returns the dataset code and writes the text into sType by
                    ' reference. It sets the text only for flange types 1 and 2; for other types
                    ' sType keeps whatever it already held in this routine.
                    .FlangeType = TEMAFlangeType(mHex.front_head.cover_flange.mType, sType)
                    .FlangeTypeString = sType
                    ' Hub large-end thickness is half of the hub diameter minus the head's inside
                    ' diameter. For example, hub OD 600, head OD 560 and wall 10 give (600 - 540)
                    ' / 2 = 30 before conversion.
                    .LargeEndThickness = CF((mHex.front_head.cover_flange.hub_OD - mHex.front_head.OD + 2 * mHex.front_head.Tks)) / 2
                    .SmallEndThickness = CF(mHex.front_head.Tks)
                    ' The hub is whatever part of the flange length lies beyond the flange ring. A
                    ' length of 120 with a ring of 50 gives a hub of 70.
                    .HubLength = CF(mHex.front_head.cover_flange.length - mHex.front_head.cover_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.front_head.cover_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.front_head.cover_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.front_head.cover_flange.Bolts.hole_OD)
                    ' With recess type 2 the gasket facing is cut into the flange, so the drawn
                    ' edge shrinks by the recess depth. An edge of 50 with a recess of 3 becomes
                    ' 47.
                    If mHex.front_head.cover_flange.recessType = 2 Then
                        .GasketFacingDepth = CF(mHex.front_head.cover_flange.recessDepth)
                        .EdgeThickness = .EdgeThickness - .GasketFacingDepth
                    End If
                End With
            End With

            '/* Set up the inlet channel tubesheet */
            With .Component("Girth Flange:Flange:Inlet Channel:Inlet Tubesheet")
                .ComponentName = "Girth Flange:Flange:Inlet Channel:Inlet Tubesheet"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.front_head.shell_flange.OD)
                    .InsideDiameter = CF(mHex.front_head.shell_flange.ID)
                    .EdgeThickness = CF(mHex.front_head.shell_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.front_head.shell_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.front_head.shell_flange.hub_OD - mHex.front_head.OD + 2 * mHex.front_head.Tks)) / 2
                    .SmallEndThickness = CF(mHex.front_head.Tks)
                    .HubLength = CF(mHex.front_head.shell_flange.length - mHex.front_head.shell_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.front_head.shell_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.front_head.shell_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.front_head.shell_flange.Bolts.hole_OD)
                    If mHex.front_head.shell_flange.recessType = 2 Then
                        .GasketFacingDepth = CF(mHex.front_head.shell_flange.recessDepth)
                        .EdgeThickness = .EdgeThickness - .GasketFacingDepth
                    End If
                End With
            End With

            Select Case mHex.front_head.Cover.mType
                ' Cover codes 1 and 2 give a flat bolted cover. The front head code 2 ("B") also
                ' gets a flat dished head of the cover's diameter and thickness.
                Case 1, 2
                    With .Component("Girth Flange:Bolted Cover:Inlet Channel:Bolted Cover")
                        .ComponentName = "Girth Flange:Bolted Cover:Inlet Channel:Bolted Cover"
                        .Width = CF(mHex.front_head.Cover.Tks)
                        .Diameter = CF(mHex.front_head.Cover.OD)
                        ' With recess type 4 the cover plate is drawn thinner by the depth of the
                        ' gasket recess.
                        If mHex.front_head.Cover.recessType = 4 Then
                            .Width = .Width - CF(mHex.front_head.Cover.recessGaskIDDepth)
                        End If
                    End With
                    '/* Set up the inlet channel dished head for inlet channel only */
                    Select Case mHex.front_head.mType
                        Case 2
                            With .Component("Inlet Channel:Dished Head:Inlet Channel")
                                .ComponentName = "Inlet Channel:Dished Head:Inlet Channel"
                                .Diameter = CF(mHex.front_head.Cover.OD)
                                .FlatHeadWidth = CF(mHex.front_head.Cover.Tks)
                                .FlatHead = True
                            End With
                    End Select
                ' Code 6 draws a cone cover and changes the front letter to "V". Front channel
                ' nozzles then get the small inlet channel cylinder and weld to a single cone,
                ' until the final step restores the letter from the codes.
                Case 6
                    With .Component("Inlet Channel:Cone:Inlet Channel")
                        .ComponentName = "Inlet Channel:Cone:Inlet Channel"
                        .Angle = mHex.front_head.Cover.cone_angle
                        .Diameter = CF(mHex.front_head.Cover.cone_small_dia - 2 * mHex.front_head.Cover.Tks)
                        .LargeDiameter = CF(mHex.front_head.Cover.OD - 2 * mHex.front_head.Cover.Tks)
                        .Thickness = CF(mHex.front_head.Cover.Tks)
                    End With
                    FrontHeadType = "V"
                    .ExchangerType = FrontHeadType & ShellType & RearHeadType
                ' Dished cover codes pass through TEMADishedHeadType. Code 14 is not listed there,
                ' so it comes back as 0, the same value as code 3.
                Case 3, 4, 5, 11, 12, 14
                    ' /* Set up channel without head cover */
                    With .Component("Inlet Channel:Dished Head:Inlet Channel")
                        .ComponentName = "Inlet Channel:Dished Head:Inlet Channel"
                        .DishedHeadType = TEMADishedHeadType(mHex.front_head.Cover.mType)
                        .Thickness = CF(mHex.front_head.Cover.Tks)
                        .KnuckleRadius = CF(mHex.front_head.Cover.knuckle_radius)
                        .CrownRadius = CF(mHex.front_head.Cover.dish_radius)
                        .Diameter = CF(mHex.front_head.Cover.OD - 2 * mHex.front_head.Cover.Tks)
                        .Length = CF(mHex.front_head.Cover.CylinderLength)
                    End With
            End Select

            '/* Set up shell side flange for inlet channel tubesheet */
            With .Component("Girth Flange:Flange:Shell:Inlet Tubesheet")
                ' The bolt circle, bolt count, hole size and recess test come from the front
                ' head's shell flange, not from the shell's own front flange, so this flange
                ' matches the inlet tubesheet flange in bolting.
                .ComponentName = "Girth Flange:Flange:Shell:Inlet Tubesheet"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.Shell.front_flange.OD)
                    .InsideDiameter = CF(mHex.Shell.front_flange.ID)
                    .EdgeThickness = CF(mHex.Shell.front_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.Shell.front_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.Shell.front_flange.hub_OD - mHex.Shell.OD + 2 * mHex.Shell.Tks)) / 2
                    .SmallEndThickness = CF(mHex.Shell.Tks)
                    .HubLength = CF(mHex.Shell.front_flange.length - mHex.Shell.front_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.front_head.shell_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.front_head.shell_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.front_head.shell_flange.Bolts.hole_OD)
                    If mHex.front_head.shell_flange.recessType = 2 Then
                        .GasketFacingDepth = CF(mHex.front_head.shell_flange.recessDepth)
                        .EdgeThickness = .EdgeThickness - .GasketFacingDepth
                    End If
                End With
            End With

            '/* Set up shell side tubesheet for outlet channel end (rear) */
            With .Component("Girth Flange:Flange:Shell:Outlet Channel")
                ' The outlet channel flange on the shell side is filled wholly from the shell's
                ' rear flange.
                .ComponentName = "Girth Flange:Flange:Shell:Outlet Channel"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.Shell.rear_flange.OD)
                    .InsideDiameter = CF(mHex.Shell.rear_flange.ID)
                    .EdgeThickness = CF(mHex.Shell.rear_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.Shell.rear_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.Shell.rear_flange.hub_OD - mHex.Shell.OD + 2 * mHex.Shell.Tks)) / 2
                    .SmallEndThickness = CF(mHex.Shell.Tks)
                    .HubLength = CF(mHex.Shell.rear_flange.length - mHex.Shell.rear_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.Shell.rear_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.Shell.rear_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.Shell.rear_flange.Bolts.hole_OD)
                    If mHex.Shell.rear_flange.recessType = 2 Then
                        .GasketFacingDepth = CF(mHex.Shell.rear_flange.recessDepth)
                        .EdgeThickness = .EdgeThickness - .GasketFacingDepth
                    End If
                End With
            End With

            '/* Set up shell side flange for outlet channel (rear) */
            With .Component("Girth Flange:Flange:Shell:Shell Cover")
                ' This block receives exactly the same shell rear flange data as the block above;
                ' only the component key differs.
                .ComponentName = "Girth Flange:Flange:Shell:Shell Cover"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.Shell.rear_flange.OD)
                    .InsideDiameter = CF(mHex.Shell.rear_flange.ID)
                    .EdgeThickness = CF(mHex.Shell.rear_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.Shell.rear_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.Shell.rear_flange.hub_OD - mHex.Shell.OD + 2 * mHex.Shell.Tks)) / 2
                    .SmallEndThickness = CF(mHex.Shell.Tks)
                    .HubLength = CF(mHex.Shell.rear_flange.length - mHex.Shell.rear_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.Shell.rear_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.Shell.rear_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.Shell.rear_flange.Bolts.hole_OD)
                    If mHex.Shell.rear_flange.recessType = 2 Then
                        .GasketFacingDepth = CF(mHex.Shell.rear_flange.recessDepth)
                        .EdgeThickness = .EdgeThickness - .GasketFacingDepth
                    End If
                End With
            End With

            ' /* Set up inlet tubesheet */
            With .Component("General:Tubesheet:Inlet")
                ' Only the first entry of the tubesheet OD and thickness arrays is used for the
                ' inlet tubesheet.
                .ComponentName = "General:Tubesheet:Inlet"
                .Diameter = CF(mHex.front_TS.OD(0))
                .Width = CF(mHex.front_TS.Tks(0))
                fLimit = CF(mHex.front_TS.recessInnerDepth(0))

                '/*Expansion Joint Details */
                For i = 0 To NUM_EJS - 1

                    j = i + 1

                    ' Zone 0 and zones 3 to 7 pass this test; zones 1 and 2, any other non-zero
                    ' zone below 3, and zones above 7 are left out.
                    If ((mHex.aEj(i).Zone < 3 Or mHex.aEj(i).Zone > 7) And mHex.aEj(i).Zone <> 0) Then
                        ' Not in shell zones
                    Else
                        ' A joint is drawn only if both its distance and outside diameter are
                        ' positive. Because the bellows fields live on the tubesheet component, a
                        ' second qualifying joint overwrites the first joint's bellows size there.
                        If mHex.aEj(i).Dist > 0 And mHex.aEj(i).OD > 0 Then

                            .ExpansionBellows = True
                            .BellowsDiameter = CF(mHex.aEj(i).OD - 2 * mHex.aEj(i).Tks)
                            .BellowsThickness = CF(mHex.aEj(i).Tks)

                            With m_Dataset.Component("Shell:Expansion Joint:" & CStr(j))
                                .ComponentName = "Shell:Expansion Joint:" & CStr(j)
                                With .ExpansionJointProperties
                                    .JointType = mHex.aEj(i).mType
                                    ' For rear head codes 1 to 3 the joint position is measured
                                    ' from the inlet tubesheet face. For other rear heads, the
                                    ' shell front flange length is also taken off when that flange
                                    ' type is not 1, the same rule used for shell nozzles and
                                    ' supports.
                                    If mHex.rear_head.mType = 1 Or mHex.rear_head.mType = 2 Or mHex.rear_head.mType = 3 Then
                                        .Location = CF(mHex.aEj(i).Dist - mHex.front_TS.Tks(0))
                                    Else
                                        If mHex.Shell.front_flange.mType = 1 Then
                                            .Location = CF(mHex.aEj(i).Dist - mHex.front_TS.Tks(0))
                                        Else
                                            .Location = CF(mHex.aEj(i).Dist - mHex.front_TS.Tks(0) - mHex.Shell.front_flange.length)
                                        End If
                                    End If
                                    .OutsideDiameter = CF(mHex.aEj(i).OD)
                                    .Width = CF(mHex.aEj(i).Width)
                                    .NumberOfConvolutions = CInt(mHex.aEj(i).num_conv)
                                    .OuterRadius = CF(mHex.aEj(i).Radius)
                                    .InnerRadius = CF(mHex.aEj(i).Rb)
                                    .Thickness = CF(mHex.aEj(i).Tks)
                                    .OuterCylinderThickness = CF(mHex.aEj(i).tout)

                                End With
                            End With
                        End If
                    End If

                Next
            End With

            ' /* Outlet channel cylinder */
            With .Component("Outlet Channel:Cylinder:Outlet Channel")
                .ComponentName = "Outlet Channel:Cylinder:Outlet Channel"
                ' The outlet channel's inside diameter, wall and length are kept for rear channel
                ' nozzles.
                .Thickness = CF(mHex.rear_head.Tks)
                .Diameter = CF(mHex.rear_head.OD - 2 * mHex.rear_head.Tks)
                fRheadOD = .Diameter
                fRheadTks = .Thickness
                .Length = CF(mHex.rear_head.CylinderLength)
                fRheadLen = .Length
            End With

            ' /* Shell cover cylinder */
            With .Component("Shell Cover:Cylinder:Shell Cover")
                .ComponentName = "Shell Cover:Cylinder:Shell Cover"
                .Thickness = CF(mHex.shell_cover.Tks)
                .Diameter = CF(mHex.shell_cover.OD - 2 * mHex.shell_cover.Tks)
                .Length = CF(mHex.shell_cover.CylinderLength)
                ' fShellCoverLen keeps the shell cover's own cylinder length before the fallback
                ' below. The rear dished head of a U rear head later tests this value.
                fShellCoverLen = .Length
                ' A cover cylinder shorter than 0.001 counts as absent, and the length of the
                ' cover's cover is drawn instead.
                If .Length < 0.001 Then
                    .Length = CF(mHex.shell_cover.Cover.CylinderLength)
                End If
            End With

            '/* Set up the outlet channel tubesheet */
            With .Component("Girth Flange:Flange:Outlet Channel:Outlet Tubesheet")
                .ComponentName = "Girth Flange:Flange:Outlet Channel:Outlet Tubesheet"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.rear_head.shell_flange.OD)
                    .InsideDiameter = CF(mHex.rear_head.shell_flange.ID)
                    .EdgeThickness = CF(mHex.rear_head.shell_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.rear_head.shell_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.rear_head.shell_flange.hub_OD - mHex.rear_head.OD + 2 * mHex.rear_head.Tks)) / 2
                    .SmallEndThickness = CF(mHex.rear_head.Tks)
                    .HubLength = CF(mHex.rear_head.shell_flange.length - mHex.rear_head.shell_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.rear_head.shell_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.rear_head.shell_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.rear_head.shell_flange.Bolts.hole_OD)
                    If mHex.rear_head.shell_flange.recessType = 2 Then
                        .GasketFacingDepth = CF(mHex.rear_head.shell_flange.recessDepth)
                        .EdgeThickness = .EdgeThickness - .GasketFacingDepth
                    End If
                End With
            End With

            '/* Set up the outlet channel flange on the shell */
            With .Component("Girth Flange:Flange:Outlet Channel:Shell")
                .ComponentName = "Girth Flange:Flange:Outlet Channel:Shell"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.rear_head.shell_flange.OD)
                    .InsideDiameter = CF(mHex.rear_head.shell_flange.ID)
                    .EdgeThickness = CF(mHex.rear_head.shell_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.rear_head.shell_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.rear_head.shell_flange.hub_OD - mHex.rear_head.OD + 2 * mHex.rear_head.Tks)) / 2
                    .SmallEndThickness = CF(mHex.rear_head.Tks)
                    .HubLength = CF(mHex.rear_head.shell_flange.length - mHex.rear_head.shell_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.rear_head.shell_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.rear_head.shell_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.rear_head.shell_flange.Bolts.hole_OD)
                    If mHex.rear_head.shell_flange.recessType = 2 Then
                        .GasketFacingDepth = CF(mHex.rear_head.shell_flange.recessDepth)
                        .EdgeThickness = .EdgeThickness - .GasketFacingDepth
                    End If
                End With
            End With

            '/* Set up the shell cover flange */
            With .Component("Girth Flange:Flange:Shell Cover")
                .ComponentName = "Girth Flange:Flange:Shell Cover"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.shell_cover.shell_flange.OD)
                    .InsideDiameter = CF(mHex.shell_cover.shell_flange.ID)
                    .EdgeThickness = CF(mHex.shell_cover.shell_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.shell_cover.shell_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.shell_cover.shell_flange.hub_OD - mHex.shell_cover.OD + 2 * mHex.shell_cover.Tks)) / 2
                    .SmallEndThickness = CF(mHex.shell_cover.Tks)
                    .HubLength = CF(mHex.shell_cover.shell_flange.length - mHex.shell_cover.shell_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.shell_cover.shell_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.shell_cover.shell_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.shell_cover.shell_flange.Bolts.hole_OD)
                    If mHex.shell_cover.shell_flange.recessType = 2 Then
                        .GasketFacingDepth = CF(mHex.shell_cover.shell_flange.recessDepth)
                        .EdgeThickness = .EdgeThickness - .GasketFacingDepth
                    End If
                End With
            End With

            '/* Set up the floating head flange */
            With .Component("Floating Head:Floating Head Flange")
                ' The floating head flange is drawn from the rear head's shell flange data. Unlike
                ' the girth flanges, it gets no recess adjustment.
                .ComponentName = "Floating Head:Floating Head Flange"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.rear_head.shell_flange.OD)
                    .InsideDiameter = CF(mHex.rear_head.shell_flange.ID)
                    .EdgeThickness = CF(mHex.rear_head.shell_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.rear_head.shell_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.rear_head.shell_flange.hub_OD - mHex.rear_head.OD + 2 * mHex.rear_head.Tks)) / 2
                    .SmallEndThickness = CF(mHex.rear_head.Tks)
                    .HubLength = CF(mHex.rear_head.shell_flange.length - mHex.rear_head.shell_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.rear_head.shell_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.rear_head.shell_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.rear_head.shell_flange.Bolts.hole_OD)
                End With
            End With

            '/* Set up the floating head backing ring */
            With .Component("Floating Head:Floating Head Backing Ring")
                ' The backing ring takes its ring, hub and bolting from the rear head's back
                ' flange, with its hub thickness measured against the rear head's inside diameter.
                .ComponentName = "Floating Head:Floating Head Backing Ring"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.rear_head.back_flange.OD)
                    .InsideDiameter = CF(mHex.rear_head.back_flange.ID)
                    .EdgeThickness = CF(mHex.rear_head.back_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.rear_head.back_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.rear_head.back_flange.hub_OD - mHex.rear_head.OD + 2 * mHex.rear_head.Tks)) / 2
                    .SmallEndThickness = CF(mHex.rear_head.Tks)
                    .HubLength = CF(mHex.rear_head.back_flange.length - mHex.rear_head.back_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.rear_head.back_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.rear_head.back_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.rear_head.back_flange.Bolts.hole_OD)
                End With
            End With

            '/* Set up rear girth flange with bolted cover */
            With .Component("Girth Flange:Flange:Outlet Channel:Bolted Cover")
                .ComponentName = "Girth Flange:Flange:Outlet Channel:Bolted Cover"
                With .FlangeProperties
                    .OutsideDiameter = CF(mHex.rear_head.cover_flange.OD)
                    .InsideDiameter = CF(mHex.rear_head.cover_flange.ID)
                    .EdgeThickness = CF(mHex.rear_head.cover_flange.Tks)
                    .FlangeType = TEMAFlangeType(mHex.rear_head.cover_flange.mType, sType)
                    .FlangeTypeString = sType
                    .LargeEndThickness = CF((mHex.rear_head.cover_flange.hub_OD - mHex.rear_head.OD + 2 * mHex.rear_head.Tks)) / 2
                    .SmallEndThickness = CF(mHex.rear_head.Tks)
                    .HubLength = CF(mHex.rear_head.cover_flange.length - mHex.rear_head.cover_flange.Tks)
                    .BoltCircleDiameter = CF(mHex.rear_head.cover_flange.Bolts.bolt_circle)
                    .NumberOfBolts = mHex.rear_head.cover_flange.Bolts.num_bolt
                    .BoltHoleDiameter = CF(mHex.rear_head.cover_flange.Bolts.hole_OD)
                    If mHex.rear_head.cover_flange.recessType = 2 Then
                        .GasketFacingDepth = CF(mHex.rear_head.cover_flange.recessDepth)
                        .EdgeThickness = .EdgeThickness - .GasketFacingDepth
                    End If
                End With
            End With

            '/* Rear cover type comes from the shell cover when the rear head has none */
            If mHex.rear_head.Cover.mType = 0 Then
                iCoverType = CShort(mHex.shell_cover.mType)
            Else
                iCoverType = CShort(mHex.rear_head.Cover.mType)
            End If

            ' This is the cover code after the fallback above, so a rear head with no cover of its
            ' own is drawn with the shell cover's type.
            Select Case iCoverType
                Case 1, 2
                    With .Component("Girth Flange:Bolted Cover:Outlet Channel:Bolted Cover")
                        .ComponentName = "Girth Flange:Bolted Cover:Outlet Channel:Bolted Cover"
                        .Width = CF(mHex.rear_head.Cover.Tks)
                        .Diameter = CF(mHex.rear_head.Cover.OD)
                        If mHex.rear_head.Cover.recessType = 4 Then
                            .Width = .Width - CF(mHex.rear_head.Cover.recessGaskIDDepth)
                        End If
                    End With
                    Select Case mHex.rear_head.mType
                        ' Rear head codes 4 and 8 ("P" and "W") only mark the dished head as flat,
                        ' without giving it a diameter or width.
                        Case 4, 8
                            With .Component("Outlet Channel:Dished Head:Outlet Channel")
                                .ComponentName = "Outlet Channel:Dished Head:Outlet Channel"
                                .FlatHead = True
                            End With
                        Case 2, 5, 6, 7
                            With .Component("Outlet Channel:Dished Head:Outlet Channel")
                                .ComponentName = "Outlet Channel:Dished Head:Outlet Channel"
                                .Diameter = CF(mHex.rear_head.Cover.OD)
                                .FlatHeadWidth = CF(mHex.rear_head.Cover.Tks)
                                .FlatHead = True
                            End With
                    End Select
                ' Unlike the front cover, code 8 is treated here as a dished cover.
                Case 3, 4, 5, 8, 11, 12, 14
                    ' /* Set up outlet channel dished head */
                    With .Component("Outlet Channel:Dished Head:Outlet Channel")
                        .ComponentName = "Outlet Channel:Dished Head:Outlet Channel"
                        Select Case mHex.rear_head.mType
                            ' For rear heads 5 to 7 ("S", "T" and "U") the dished head geometry
                            ' comes from the shell cover's own cover, because the rear end is
                            ' closed by the shell cover.
                            Case 5, 6, 7
                                .DishedHeadType = TEMADishedHeadType(mHex.shell_cover.Cover.mType)
                                .Thickness = CF(mHex.shell_cover.Cover.Tks)
                                .KnuckleRadius = CF(mHex.shell_cover.Cover.knuckle_radius)
                                .CrownRadius = CF(mHex.shell_cover.Cover.dish_radius)
                                .Diameter = CF(mHex.shell_cover.Cover.OD - 2 * mHex.shell_cover.Cover.Tks)
                                ' For "U" the head length is set only when the shell cover had no
                                ' cylinder of its own (under 0.001); for "S" and "T" it is always
                                ' set.
                                If fShellCoverLen < 0.001 And mHex.rear_head.mType = 7 Then
                                    .Length = CF(mHex.shell_cover.Cover.CylinderLength)
                                ElseIf mHex.rear_head.mType <> 7 Then
                                    .Length = CF(mHex.shell_cover.Cover.CylinderLength)
                                End If
                            Case Else
                                .DishedHeadType = TEMADishedHeadType(mHex.rear_head.Cover.mType)
                                .Thickness = CF(mHex.rear_head.Cover.Tks)
                                .KnuckleRadius = CF(mHex.rear_head.Cover.knuckle_radius)
                                .CrownRadius = CF(mHex.rear_head.Cover.dish_radius)
                                .Diameter = CF(mHex.rear_head.Cover.OD - 2 * mHex.rear_head.Cover.Tks)
                                .Length = CF(mHex.rear_head.Cover.CylinderLength)
                        End Select
                    End With
                ' A cone rear cover changes the rear letter to "V", which makes rear channel
                ' nozzles use the small outlet channel cylinder.
                Case 6
                    With .Component("Outlet Channel:Cone:Outlet Channel")
                        .ComponentName = "Outlet Channel:Cone:Outlet Channel"
                        .Angle = mHex.rear_head.Cover.cone_angle
                        .Diameter = CF(mHex.rear_head.Cover.cone_small_dia - 2 * mHex.rear_head.Cover.Tks)
                        .LargeDiameter = CF(mHex.rear_head.Cover.OD - 2 * mHex.rear_head.Cover.Tks)
                        .Thickness = CF(mHex.rear_head.Cover.Tks)
                    End With
                    RearHeadType = "V"
                    .ExchangerType = FrontHeadType & ShellType & RearHeadType
            End Select

            ' /* Set up outlet tubesheet */
            With .Component("General:Tubesheet:Outlet")
                ' Only the diameter and width of the outlet tubesheet are set, from the first
                ' entry of each rear tubesheet array.
                .Diameter = CF(mHex.rear_TS.OD(0))
                .Width = CF(mHex.rear_TS.Tks(0))
            End With

            '/* Finished with Tubesheets: Set up nozzle details */
            nSCnt = 0
            nTCnt = 0
            ' nTsCount and nSsCount count shell nozzles (nElev2 = 3) by flow direction; only the
            ' inlet count is used afterwards.
            nTsCount = 0
            nSsCount = 0
            nCnt = 0
            ' Shell zones 3 to 7 and channel zones 1, 2, 8 and 9 are numbered separately in array
            ' order. Zones 3, 1, 5 give Shell:Nozzle:0, Tube:Nozzle:0 and Shell:Nozzle:1.
            ' ChangeDimension and CheckNozzleDesignations recount the same way to find these keys.
            Do While nCnt <= NUM_NOZZLES - 1

                '/* If nozzle OD = 0 then exit the loop */
                If mHex.aNozzle(nCnt).OD <= 0 Then Exit Do

                Select Case mHex.aNozzle(nCnt).Zone

                    '/* If nozzle is on Shell then create a Shell Nozzle */
                    Case 3, 4, 5, 6, 7
                        sNozIdent = "Shell:Nozzle:" & CStr(nSCnt)
                        nSCnt = nSCnt + 1

                    '/* If nozzle is located in Front or Rear channel then create a Tube Nozzle */
                    Case 1, 2, 8, 9
                        sNozIdent = "Tube:Nozzle:" & CStr(nTCnt)
                        nTCnt = nTCnt + 1

                End Select

                ' Flange, pad, belt and dome become sub-components keyed under the nozzle's own
                ' key.
                sNIdent = sNozIdent & ":Nozzle Flange"
                sPadIdent = sNozIdent & ":Nozzle Pad"
                sVapIdent = sNozIdent & ":Vapour Belt"
                sDomeIdent = sNozIdent & ":Nozzle Dome"
                ' Both weld texts are reset for each nozzle so a previous nozzle's weld target
                ' does not carry over. Only sTemp1 is filled below; sTemp2 stays empty.
                sTemp1 = ""
                sTemp2 = ""

                Select Case mHex.aNozzle(nCnt).Zone

                    ' Front channel nozzles: nElev2 = 1, and the body is the front channel whose
                    ' inside diameter and wall were saved earlier.
                    Case 1, 2
                        nElev2 = 1
                        fNozOD = fFheadOD
                        fNozTks = fFheadTks
                        ' With a "V" front head, the small inlet channel cylinder is sized from
                        ' the nozzle: diameter = ID, wall = (OD - ID) / 2. Otherwise only a zone 1
                        ' nozzle welds to the dished head, and a zone 2 nozzle keeps an empty weld
                        ' target.
                        If FrontHeadType = "V" Then
                            With m_Dataset.Component("Inlet Channel:Cylinder:Small Inlet Channel")
                                .Diameter = CF(mHex.aNozzle(nCnt).ID)
                                .Thickness = 0.5 * CF(mHex.aNozzle(nCnt).OD - mHex.aNozzle(nCnt).ID)
                            End With
                            sTemp1 = "single cone"
                        Else
                            If mHex.aNozzle(nCnt).Zone = 1 Then
                                sTemp1 = "dished head"
                            End If
                        End If

                    Case 8, 9

                        ' Rear channel nozzles mirror the front ones, with zone 9 welding to the
                        ' dished head.
                        nElev2 = 2
                        fNozOD = fRheadOD
                        fNozTks = fRheadTks
                        If RearHeadType = "V" Then
                            With m_Dataset.Component("Outlet Channel:Cylinder:Small Outlet Channel")
                                .Diameter = CF(mHex.aNozzle(nCnt).ID)
                                .Thickness = 0.5 * CF(mHex.aNozzle(nCnt).OD - mHex.aNozzle(nCnt).ID)
                            End With
                            sTemp1 = "single cone"
                        Else
                            If mHex.aNozzle(nCnt).Zone = 9 Then
                                sTemp1 = "dished head"
                            End If
                        End If

                    Case Else

                        ' Shell nozzles sit on the shell body recorded earlier, which for a kettle
                        ' is the large cylinder.
                        nElev2 = 3
                        fNozOD = feOD
                        fNozTks = fShellTks

                End Select

                ' The component is requested with a type name and nElev2, the same arguments
                ' CheckNozzleDesignations uses to read the designation back.
                With m_Dataset.Component(sNozIdent, "Nozzle", nElev2, "")
                    .ComponentName = sNozIdent
                    With .NozzleProperties
                        .Description = mHex.aNozzle(nCnt).NozzleDesc
                        .NozzleDesignation = mHex.aNozzle(nCnt).NozzleLabel
                        .OutsideDiameter = CF(mHex.aNozzle(nCnt).OD)
                        .Thickness = CF(mHex.aNozzle(nCnt).Tks)
                        ' A missing or zero inside diameter is replaced by the outside diameter
                        ' minus a fixed 0.0254 in dataset units.
                        If mHex.aNozzle(nCnt).ID <= 0 Then
                            .InsideDiameter = .OutsideDiameter - 0.0254
                        Else
                            .InsideDiameter = CF(mHex.aNozzle(nCnt).ID)
                        End If
                        .Standout = CF(mHex.aNozzle(nCnt).projectionFromCenter)
                        .AxisAngle = mHex.aNozzle(nCnt).AxisAngle
                        .Offset = CF(mHex.aNozzle(nCnt).Offset)
                        .HorDisp = CF(mHex.aNozzle(nCnt).HorDisplace)
                        .VerDisp = CF(mHex.aNozzle(nCnt).VerDisplace)
                        .ReinforcementLength = CF(mHex.aNozzle(nCnt).ReinfParLimit)

                        ' This is the front tubesheet thickness less its inner recess. A thickness
                        ' of 50 and a recess of 5 give 45 before conversion. Shell and rear nozzle
                        ' positions are shifted by it.
                        fFrontLoc = CF(mHex.front_TS.Tks(0) - mHex.front_TS.recessInnerDepth(0))

                        Select Case nElev2
                            Case 1
                                ' With front head code 2 the position runs back from the channel
                                ' cylinder's end by the nozzle distance. Other front heads also
                                ' take off the cover flange length less its recess depth.
                                If mHex.front_head.mType = 2 Then
                                    .Location = CF(mHex.front_head.CylinderLength - mHex.aNozzle(nCnt).Dist)
                                Else
                                    .Location = CF(mHex.front_head.CylinderLength -
                                                   (mHex.front_head.cover_flange.length - mHex.front_head.cover_flange.recessDepth) -
                                                   mHex.nozzle(nCnt).Dist)
                                End If

                            Case 2
                                ' Only a kettle (Shell.mType = 6) with rear head type 1, 2 or 3
                                ' takes the kettle formula.
                                If mHex.Shell.mType = 6 And (mHex.rear_head.mType = 1 Or mHex.rear_head.mType = 2 Or mHex.rear_head.mType = 3) Then
                                    ' Starts from the signed distance and removes both ports, both
                                    ' cones, the kettle body and the tubesheet thickness. This
                                    ' leaves the position measured from the rear side of the
                                    ' shell, in converted units.
                                    .Location = CF(GetDistSign(mHex.aNozzle(nCnt).Zone) * mHex.aNozzle(nCnt).Dist) - CF(mHex.Shell.CylinderLength) -
                                        CF(mHex.front_TS.Tks(1)) - lenReducer - lenKettle - lenReducer - CF(mHex.Shell.CylinderLength)
                                Else
                                    ' Front channel zones give a negative sign via GetDistSign;
                                    ' rear zones 8 and 9 are positive. The shell cylinder length
                                    ' and the recessed front tubesheet part are then taken off.
                                    .Location = CF(GetDistSign(mHex.aNozzle(nCnt).Zone) * mHex.aNozzle(nCnt).Dist - mHex.Shell.CylinderLength) - fFrontLoc
                                End If

                                ' Each flange whose type is not 1 adds its length to the run from
                                ' the front tubesheet. That length is removed here so the position
                                ' is measured from the rear channel.
                                If mHex.rear_head.mType <> 1 And mHex.rear_head.mType <> 2 And mHex.rear_head.mType <> 3 Then
                                    If mHex.Shell.front_flange.mType <> 1 Then .Location = .Location - CF(mHex.Shell.front_flange.length)
                                    If mHex.Shell.rear_flange.mType <> 1 Then .Location = .Location - CF(mHex.Shell.rear_flange.length)
                                    If mHex.shell_cover.cover_flange.mType <> 1 Then .Location = .Location - CF(mHex.shell_cover.cover_flange.length)
                                    If mHex.rear_head.mType = 8 Then .Location = .Location - CF(mHex.rear_head.shell_flange.length)
                                Else
                                    If mHex.Shell.front_flange.mType <> 1 Then .Location = .Location - CF(mHex.Shell.front_flange.length)
                                    If mHex.rear_head.shell_flange.mType <> 1 Then .Location = .Location - CF(mHex.rear_head.shell_flange.length)
                                    .Location = .Location - CF(mHex.rear_TS.Tks(1))
                                End If

                            ' Shell nozzles are measured from the inlet tubesheet. For rear codes
                            ' 1 to 3 the full tubesheet thickness is taken off; otherwise the
                            ' recessed part (fFrontLoc) and, when the shell front flange type is
                            ' not 1, its length are taken off.
                            Case 3
                                If mHex.rear_head.mType = 1 Or mHex.rear_head.mType = 2 Or mHex.rear_head.mType = 3 Then
                                    .Location = CF(GetDistSign(mHex.aNozzle(nCnt).Zone) * mHex.aNozzle(nCnt).Dist - mHex.front_TS.Tks(0))
                                Else
                                    If mHex.Shell.front_flange.mType = 1 Then
                                        .Location = CF(GetDistSign(mHex.aNozzle(nCnt).Zone) * mHex.aNozzle(nCnt).Dist) - fFrontLoc
                                    Else
                                        .Location = CF(GetDistSign(mHex.aNozzle(nCnt).Zone) * mHex.aNozzle(nCnt).Dist - mHex.Shell.front_flange.length) - fFrontLoc
                                    End If
                                End If
                        End Select


                        .FlangeDiameter = CF(mHex.aNozzle(nCnt).flange_OD)
                        .FlangeEdgeThickness = CF(mHex.aNozzle(nCnt).flange_tks)
                        .FlangeHubLength = CF(mHex.aNozzle(nCnt).hub_length)
                        ' Flow direction 1 marks an inlet and 2 an outlet; any other value leaves
                        ' NozzleFunction unchanged. Only shell nozzles add to the counts.
                        Select Case mHex.aNozzle(nCnt).flow_direction
                            Case 1
                                .NozzleFunction = "Inlet"
                                If nElev2 = 3 Then nTsCount = nTsCount + 1
                            Case 2
                                .NozzleFunction = "Outlet"
                                If nElev2 = 3 Then nSsCount = nSsCount + 1
                        End Select

                        ' WeldsTo receives the channel weld target chosen above; WeldedTo is
                        ' always empty for nozzles.
                        .WeldedTo = sTemp2
                        .WeldsTo = sTemp1
                        .NumberOfCouplings = CShort(mHex.aNozzle(nCnt).coupling)
                    End With

                    ' The pad flag is set but never cleared here, so a flag set earlier for the
                    ' same key stays on.
                    If mHex.aNozzle(nCnt).pad_diameter > 0 Then .ReinforcingPad = True

                End With


                ' Hub and neck thicknesses are half the diametral differences. A hub OD of 200 and
                ' an ID of 150 give 25 before conversion.
                With m_Dataset.Component(sNIdent, "Nozzle Flange", nElev2, "")
                    .ComponentName = sNIdent
                    With .FlangeProperties
                        .FlangeType = TEMAFlangeType(CInt(mHex.aNozzle(nCnt).mType), sType)
                        .FlangeTypeString = sType
                        .OutsideDiameter = CF(mHex.aNozzle(nCnt).flange_OD)
                        .InsideDiameter = CF(mHex.aNozzle(nCnt).ID)
                        .EdgeThickness = CF(mHex.aNozzle(nCnt).flange_tks)
                        .HubLength = CF(mHex.aNozzle(nCnt).hub_length)
                        .LargeEndHubDiameter = CF(mHex.aNozzle(nCnt).hub_OD)
                        .LargeEndThickness = 0.5 * CF(mHex.aNozzle(nCnt).hub_OD - mHex.aNozzle(nCnt).ID)
                        .SmallEndThickness = 0.5 * CF(mHex.aNozzle(nCnt).OD - mHex.aNozzle(nCnt).ID)

                    End With
                End With

                '/* Set up Reinforcing pad */
                If mHex.aNozzle(nCnt).pad_diameter > 0 Then
                    ' A pad component exists only when a positive pad diameter is given; its key
                    ' is built from the nozzle key.
                    With m_Dataset.Component(sPadIdent, "Nozzle Pad", nElev2, "")
                        With .NozzlePadProperties
                            .ReinforcingPadDiameter = CF(mHex.aNozzle(nCnt).pad_diameter)
                            .ReinforcingPadThickness = CF(mHex.aNozzle(nCnt).pad_tks)
                        End With
                    End With
                End If

                '/* Set up Nozzle Dome */
                If mHex.aNozzle(nCnt).Dome.OD > 0 Then

                    ' The dome's cylinder length is shortened by the wall of the body the nozzle
                    ' sits on: the front channel, rear channel or shell wall saved above.
                    With m_Dataset.Component(sDomeIdent, "Nozzle Dome", nElev2, "")
                        .ComponentName = sDomeIdent
                        With .NozzleDomeProperties

                            .DomeType = CInt(mHex.aNozzle(nCnt).Dome.mType)
                            .OutsideDiameter = CF(mHex.aNozzle(nCnt).Dome.OD)
                            .CylinderLength = CF(mHex.aNozzle(nCnt).Dome.cylinder_length) - fNozTks
                            .Thickness = CF(mHex.aNozzle(nCnt).Dome.Tks)
                            .ConeSmallDiameter = CF(mHex.aNozzle(nCnt).Dome.cone_small_dia)
                            .ConeAngle = mHex.aNozzle(nCnt).Dome.cone_angle
                            .ConeLength = CF(mHex.aNozzle(nCnt).Dome.cone_length)
                            .DishRadius = CF(mHex.aNozzle(nCnt).Dome.dish_radius)
                            .KnuckleRadius = CF(mHex.aNozzle(nCnt).Dome.knuckle_radius)
                            .SkirtLength = CF(mHex.aNozzle(nCnt).Dome.skirt_length)
                            .PadThickness = CF(mHex.aNozzle(nCnt).Dome.pad_tks)
                            .PadDiameter = CF(mHex.aNozzle(nCnt).Dome.pad_diameter)
                        End With
                    End With
                End If

                '/*Vapour Belt Details */
                If Not mHex.aNozzle(nCnt).DistributorBelt Is Nothing Then
                    ' The belt is drawn only when a distributor belt object exists and has a
                    ' positive outside diameter.
                    If mHex.aNozzle(nCnt).DistributorBelt.OD > 0 Then
                        With m_Dataset.Component(sVapIdent, "Vapour Belt", nElev2, "")
                            With .BeltProperties
                                .BeltType = CShort(mHex.aNozzle(nCnt).DistributorBelt.mType)
                                .OutsideDiameter = CF(mHex.aNozzle(nCnt).DistributorBelt.OD)
                                .Width = CF(mHex.aNozzle(nCnt).DistributorBelt.CylinderLength)
                            End With
                        End With
                    End If
                End If
                nCnt += 1
            Loop

            ' A shell of code 5 ("J") with two inlet shell nozzles is shown with the letter "I"
            ' until the final step rewrites the type.
            If nTsCount = 2 And mHex.Shell.mType = 5 Then
                ShellType = "I"
                .ExchangerType = FrontHeadType & ShellType & RearHeadType
            End If

            nTCCnt = 0
            nCCnt = 0
            nCnt = 0

            ' Coupling slots holding Nothing are skipped, but the index still advances. Reading
            ' stops at the first coupling with no positive outside diameter.
            Do While nCnt <= NUM_COUPLINGS - 1

                If Not mHex.aCoupling(nCnt) Is Nothing Then
                    ' /* If Coupling OD = 0 then exit the loop */
                    If mHex.aCoupling(nCnt).OD <= 0 Then Exit Do

                    ' Couplings are numbered the same way as nozzles, with their own counters, so
                    ' Shell:Coupling:0 and Shell:Nozzle:0 can both exist.
                    Select Case mHex.aCoupling(nCnt).Zone

                        '/* If coupling is on Shell then create a Shell Coupling */
                        Case 3, 4, 5, 6, 7
                            sNozIdent = "Shell:Coupling:" & CStr(nCCnt)
                            nCCnt = nCCnt + 1

                        '/* If coupling is located in Front or Rear channel then create a Tube Coupling */
                        Case 1, 2, 8, 9
                            sNozIdent = "Tube:Coupling:" & CStr(nTCCnt)
                            nTCCnt = nTCCnt + 1
                    End Select

                    Select Case mHex.aCoupling(nCnt).Zone
                        Case 1, 2
                            nElev2 = 1
                        Case 8, 9
                            nElev2 = 2
                        Case Else
                            nElev2 = 3
                    End Select

                    With m_Dataset.Component(sNozIdent, "Coupling", nElev2, "")
                        .ComponentName = sNozIdent
                        With .NozzleProperties

                            .Coupling = True
                            .Description = mHex.aCoupling(nCnt).CouplingDesc
                            .NozzleDesignation = mHex.aCoupling(nCnt).CouplingLabel
                            .OutsideDiameter = CF(mHex.aCoupling(nCnt).OD)
                            .InsideDiameter = CF(mHex.aCoupling(nCnt).ID)
                            .AxisAngle = mHex.aCoupling(nCnt).Angle
                            .NozzleFunction = "Coupling"

                            Select Case nElev2
                                Case 1
                                    ' Front channel couplings: for rear code 3, or a front shell
                                    ' flange of type 1, the position is the channel length less
                                    ' the distance. Otherwise the shell flange length is added.
                                    ' ChangeDimension inverts this same rule for front channel
                                    ' nozzles.
                                    If mHex.rear_head.mType = 3 Then
                                        .Location = CF(mHex.front_head.CylinderLength - mHex.aCoupling(nCnt).Dist)
                                    Else
                                        If mHex.front_head.shell_flange.mType = 1 Then
                                            .Location = CF(mHex.front_head.CylinderLength - mHex.aCoupling(nCnt).Dist)
                                        Else
                                            .Location = CF(mHex.front_head.CylinderLength - mHex.aCoupling(nCnt).Dist + mHex.front_head.shell_flange.length)
                                        End If
                                    End If

                                Case 2
                                    ' Rear channel couplings use the same flange deductions as
                                    ' rear nozzles. The fixed-rear branch here subtracts the first
                                    ' rear tubesheet thickness entry, while the nozzle branch uses
                                    ' the second.
                                    .Location = CF(GetDistSign(mHex.aCoupling(nCnt).Zone) * mHex.aCoupling(nCnt).Dist - mHex.front_TS.Tks(0) - mHex.Shell.CylinderLength)
                                    If mHex.rear_head.mType <> 1 And mHex.rear_head.mType <> 2 And mHex.rear_head.mType <> 3 Then
                                        If mHex.Shell.front_flange.mType <> 1 Then .Location = .Location - CF(mHex.Shell.front_flange.length)
                                        If mHex.Shell.rear_flange.mType <> 1 Then .Location = .Location - CF(mHex.Shell.rear_flange.length)
                                        If mHex.shell_cover.cover_flange.mType <> 1 Then .Location = .Location - CF(mHex.shell_cover.cover_flange.length)
                                        If mHex.rear_head.mType = 8 Then .Location = .Location - CF(mHex.rear_head.shell_flange.length)
                                    Else
                                        If mHex.Shell.front_flange.mType <> 1 Then .Location = .Location - CF(mHex.Shell.front_flange.length)
                                        If mHex.rear_head.shell_flange.mType <> 1 Then .Location = .Location - CF(mHex.rear_head.shell_flange.length)
                                        .Location = .Location - CF(mHex.rear_TS.Tks(0))
                                    End If

                                Case 3
                                    If mHex.rear_head.mType = 1 Or mHex.rear_head.mType = 2 Or mHex.rear_head.mType = 3 Then
                                        .Location = CF(GetDistSign(mHex.aCoupling(nCnt).Zone) * mHex.aCoupling(nCnt).Dist - mHex.front_TS.Tks(0))
                                    Else
                                        If mHex.Shell.front_flange.mType = 1 Then
                                            .Location = CF(GetDistSign(mHex.aCoupling(nCnt).Zone) * mHex.aCoupling(nCnt).Dist - mHex.front_TS.Tks(0))
                                        Else
                                            .Location = CF(GetDistSign(mHex.aCoupling(nCnt).Zone) * mHex.aCoupling(nCnt).Dist - mHex.front_TS.Tks(0) - mHex.Shell.front_flange.length)
                                        End If
                                    End If

                                    ' On a kettle, the position is turned into a distance from the
                                    ' start of whichever segment holds it. The weld texts it
                                    ' returns are not stored on the coupling.
                                    If mHex.Shell.mType = 6 Then
                                        fLocation = .Location
                                        FindKettleLocation(fLocation, lenReducer, lenKettle, sTemp1, sTemp2)
                                        .Location = fLocation
                                    End If
                            End Select
                        End With
                    End With
                End If
                nCnt += 1
            Loop


            ' nBafCnt counts drawn baffles, iBCount holds the one-based slot of the first real
            ' baffle, and fLongT holds the long support spacing from a type 41 entry.
            nBafCnt = 0
            iBCount = 0
            fLongT = 0


            '/* Set up the baffles/support plates */
            With .Component("Tube Bundle:Tube Cage")
                .ComponentName = "Tube Bundle:Tube Cage"
                With .BaffleProperties

                    .Clear()  '/* Clear out dropped baffles before redoing list */

                    ' Each slot with a positive distance is added to the cage in slot order.
                    ' Counting then depends on the slot's type.
                    For BaffCnt = 0 To NUM_BAFFLES - 1

                        If mHex.aBaffle(BaffCnt).Dist > 0 Then

                            ' Cut, distance, length, type, orientation, thickness and full/half
                            ' flag are passed per slot. Only distance, length and thickness are
                            ' unit-converted.
                            .AddBaffle((mHex.aBaffle(BaffCnt).cut), CF(mHex.aBaffle(BaffCnt).Dist), CF(mHex.aBaffle(BaffCnt).length), CInt(mHex.aBaffle(BaffCnt).mType), CInt(mHex.aBaffle(BaffCnt).Orient), CF(mHex.aBaffle(BaffCnt).Tks), CInt(mHex.aBaffle(BaffCnt).FullOrHalf))


                            Select Case mHex.aBaffle(BaffCnt).mType
                                ' Types 10, 11, 12, 21, 22, 31 and 32 are counted only when the
                                ' overall baffle type is 1, 2, 3 or 5. iBCount records the first
                                ' of these slots, so the pitch and cut below come from it.
                                Case 10, 11, 12, 21, 22, 31, 32
                                    '/* Set up the real baffles */
                                    '/* Count them by baffle type */
                                    Select Case mHex.baffles.mType
                                        Case 1
                                            nBafCnt = nBafCnt + 1
                                        Case 2
                                            nBafCnt = nBafCnt + 1
                                        Case 3
                                            nBafCnt = nBafCnt + 1
                                        Case 5
                                            nBafCnt = nBafCnt + 1
                                    End Select
                                    If iBCount = 0 Then iBCount = BaffCnt + 1

                                ' A type 41 entry takes twice its spacing from the previous slot.
                                ' On a "G" shell, once fLongT is set, a further type 41 fills
                                ' fMSFront instead. fSupDist is the tube length less the front
                                ' tubesheet, the slot distance and 0.003.
                                Case 41
                                    If mHex.Shell.mType = 3 And BaffCnt > 0 And fLongT > 0 Then
                                        fMSFront = 2 * CF(mHex.aBaffle(BaffCnt).Dist - mHex.aBaffle(BaffCnt - 1).Dist)
                                    ElseIf BaffCnt > 0 Then
                                        fLongT = 2 * CF(mHex.aBaffle(BaffCnt).Dist - mHex.aBaffle(BaffCnt - 1).Dist)
                                        fSupDist = CF(mHex.tube_layout.Bundle.TubeLength - mHex.front_TS.Tks(0) - mHex.aBaffle(BaffCnt).Dist) - 0.003
                                    End If

                                    ' nBCount remembers the count right after a type 41 entry. If
                                    ' no real baffle follows, it still equals nBafCnt after the
                                    ' loop.
                                    nBafCnt = nBafCnt + 1
                                    nBCount = nBafCnt
                            End Select

                            ' /* Check the type of the first baffle */
                            If BaffCnt = 0 Then
                                ' Only slot 0 is tested. A first baffle of type 21 or 31 clears
                                ' MultiSegmentalStartingBaffle; it is never set back to True here.
                                If mHex.aBaffle(BaffCnt).mType = 21 Or mHex.aBaffle(BaffCnt).mType = 31 Then
                                    m_Dataset.Component("Tube Bundle:Tube Cage").BaffleProperties.MultiSegmentalStartingBaffle = False
                                End If
                            End If
                        End If
                    Next
                End With
            End With

            ' Example: three counted baffles followed by a type 41 give nBafCnt 4 and nBCount 4,
            ' so the count becomes 3 and a support plate is drawn. With no baffles at all, both
            ' are 0, and the count drops to -1, which skips the block below.
            If nBCount = nBafCnt Then
                nBafCnt = nBafCnt - 1
                bSupp = True
            Else
                bSupp = False
            End If


            If nBafCnt > 0 Then   ' * Only execute if at least one baffle *

                ' If no real baffle type was met, slot 0 is used as the first baffle for cut,
                ' thickness and pitch.
                If iBCount = 0 Then iBCount = 1

                With .Component("Tube Bundle:Tube Cage")
                    .ComponentName = "Tube Bundle:Tube Cage"
                    With .BaffleProperties

                        ' Orientation codes are shifted down by one for the dataset.
                        .BaffleOrientation = CShort(mHex.baffles.Orient - 1)
                        .BaffleType = CShort(mHex.baffles.mType)
                        .BaffleCut = mHex.aBaffle(iBCount - 1).cut
                        ' The inner cut and the pitch read the slot right after the first real
                        ' baffle. A first baffle at 300 and the next at 700 give a pitch of 400
                        ' before conversion.
                        If nBafCnt > 1 Then .InnerBaffleCut = mHex.aBaffle(iBCount).cut
                        .NumberOfBaffles = nBafCnt
                        .BaffleThickness = CF(mHex.aBaffle(iBCount - 1).Tks)
                        .BaffleDiameter = CF(mHex.baffles.OD)
                        .BafflePitch = CF(mHex.aBaffle(iBCount).Dist - mHex.aBaffle(iBCount - 1).Dist)
                        .SupportPlate = bSupp
                        .SupportPlateDistance = fSupDist
                    End With
                End With

                With .Component("Tube Bundle:Tubes")
                    .ComponentName = "Tube Bundle:Tubes"
                    With .TubeProperties
                        ' The inlet length runs from the tube end to the first baffle: the baffle
                        ' distance plus the front tubesheet thickness, plus 0.003.
                        .InletLength = CF(mHex.aBaffle(iBCount - 1).Dist) + CF(mHex.front_TS.Tks(0)) + 0.003
                        .CentralEntryExitLength = fLongT
                        .CentralLength = fMSFront
                    End With
                End With
            End If

            ' Horizontal is the default. Each mapped support then overwrites it, so the last
            ' support of type 1 or 2 decides the orientation.
            .Component("Data Review").ExchangerOrientation = "Horizontal"

            ' Supports are read in slot order until the first with no positive distance; types
            ' other than 1 and 2 are passed over.
            For nCnt = 0 To NUM_SUPPORTS - 1
                If mHex.aSupport(nCnt).Dist <= 0 Then Exit For

                If mHex.aSupport(nCnt).mType = 1 Or mHex.aSupport(nCnt).mType = 2 Then

                    With .Component("Data Review")
                        If mHex.aSupport(nCnt).mType = 1 Then
                            .ExchangerOrientation = "Horizontal"
                        Else
                            .ExchangerOrientation = "Vertical"
                        End If
                    End With

                    '/* Leg type supports */
                    If mHex.aSupport(nCnt).mType = 2 Then
                        ' Vertical supports are keyed by slot number plus one, which
                        ' ChangeDimension matches as "1" for slot 0 and "2" for slot 1. Saddles
                        ' share two keys by their fixed/sliding flag, so a second sliding saddle
                        ' overwrites the first.
                        sIdent = "Shell:Vertical Support:" & CStr(nCnt + 1)
                    ElseIf mHex.aSupport(nCnt).IDFixSlide = 1 Then
                        sIdent = "Shell:Saddle Support:Shell Fixed"
                    Else
                        sIdent = "Shell:Saddle Support:Shell Sliding"
                    End If
                    With .Component(sIdent)
                        .ComponentName = sIdent
                        ' WeldedTo 0 stands unless the kettle lookup below replaces it with the
                        ' segment code from FindKettleLocation.
                        .WeldedTo = 0

                        ' The position from the inlet tubesheet face follows the shell nozzle
                        ' rule. When the shell front flange type is not 1, the flange length less
                        ' the front head flange recess depth is also removed.
                        If mHex.rear_head.mType = 1 Or mHex.rear_head.mType = 2 Or mHex.rear_head.mType = 3 Then
                            .Location = CF(mHex.aSupport(nCnt).Dist - mHex.front_TS.Tks(0))
                        Else
                            If mHex.Shell.front_flange.mType = 1 Then
                                .Location = CF(mHex.aSupport(nCnt).Dist - mHex.front_TS.Tks(0))
                            Else
                                .Location = CF(mHex.aSupport(nCnt).Dist - mHex.front_TS.Tks(0) - (mHex.Shell.front_flange.length - mHex.front_head.shell_flange.recessDepth))
                            End If
                        End If

                        If mHex.Shell.mType = 6 Then
                            fLocation = .Location
                            .WeldedTo = FindKettleLocation(fLocation, lenReducer, lenKettle, sTemp1, sTemp2)
                            .Location = fLocation
                        End If

                        .Standout = CF(mHex.aSupport(nCnt).Projection)
                        With .SaddleSupportProperties
                            ' Type 1 becomes SupportType 0 and type 2 becomes 1.
                            .SupportType = CShort(mHex.aSupport(nCnt).mType - 1)
                            .Angle = mHex.aSupport(nCnt).Angle
                            ' A wear plate thinner than 0.001 counts as no wrapper plate.
                            If mHex.aSupport(nCnt).wear_tks > 0.001 Then .WrapperPlate = True Else .WrapperPlate = False
                            .WrapperAngle = mHex.aSupport(nCnt).wear_contang
                            .ContactAngle = mHex.aSupport(nCnt).web_contang
                            .WrapperWidth = CF(mHex.aSupport(nCnt).wear_width)
                            .WrapperCornerRadius = CF(mHex.aSupport(nCnt).wear_cornrad)
                            .WrapperThickness = CF(mHex.aSupport(nCnt).wear_tks)
                            .BaseplateWidth = CF(mHex.aSupport(nCnt).base_depth)
                            .BaseplateThickness = CF(mHex.aSupport(nCnt).base_tks)
                            .BaseplateLength = CF(mHex.aSupport(nCnt).base_width)
                            .WebThickness = CF(mHex.aSupport(nCnt).web_tks)
                            .WebLength = CF(mHex.aSupport(nCnt).web_length)
                            .WebWidth = CF(mHex.aSupport(nCnt).web_width)
                            .RibThickness = CF(mHex.aSupport(nCnt).gusset_tks)
                            .RibHeight = CF(mHex.aSupport(nCnt).gusset_height)
                            .NumberOfRibs = CShort(mHex.aSupport(nCnt).num_legs)
                            ' The bolt count is fixed at 2 and the bolt type left empty; the
                            ' record supplies only hole size and positions.
                            .NumberOfBolts = 2
                            .BoltType = ""
                            .HoleDiameter = CF(mHex.aSupport(nCnt).hole_dia)
                            .HoleLongitudinalLocation = CF(mHex.aSupport(nCnt).holeloc_LongAxis)
                            .HoleTransverseLocation = CF(mHex.aSupport(nCnt).holeloc_TranAxis)
                        End With
                    End With
                End If
            Next

            With .Component("Data Review")
                With .ProcessProperties
                    '/* Determine process data */
                    .TubeTemperature = CF(mHex.eng.ProcessDetails.TubeTemperature, "Temperature")
                    .TubePressure = CF(mHex.eng.ProcessDetails.TubePressure, "Pressure")
                    .TubeTestPressure = CF(mHex.eng.ProcessDetails.TubeTestPressure, "Pressure")
                    .TubeCorrosionAllowance = CF(mHex.eng.DesignData.TubeCorrosionAllowance)
                    ' Text design fields are copied with surrounding spaces trimmed.
                    .TubePWHT = Trim(mHex.eng.DesignData.TubePWHT)
                    .TubeFullVacuum = Trim(mHex.eng.DesignData.TubeFullVacuum)
                    .TubeRadiography = Trim(mHex.eng.DesignData.TubeRadiography)
                    .ShellTemperature = CF(mHex.eng.ProcessDetails.ShellTemperature, "Temperature")
                    .ShellPressure = CF(mHex.eng.ProcessDetails.ShellPressure, "Pressure")
                    .ShellTestPressure = CF(mHex.eng.ProcessDetails.ShellTestPressure, "Pressure")
                    .ShellCorrosionAllowance = CF(mHex.eng.DesignData.ShellCorrosionAllowance)
                    .ShellPWHT = Trim(mHex.eng.DesignData.ShellPWHT)
                    .ShellFullVacuum = Trim(mHex.eng.DesignData.ShellFullVacuum)
                    .ShellRadiography = Trim(mHex.eng.DesignData.ShellRadiography)
                    .DesignCodes = Trim(mHex.eng.DesignData.DesignCodes)
                    .TEMA = Trim(mHex.eng.DesignData.TEMA)
                End With


            End With

            '/* Weights and Volumes */
            .ExchangerWeightsAndVolumes(ATVSTDrawings.SPDataset.eWeightsAndVolumes.epDryWeight) = CF(mHex.eng.Weights.DryWeight, "Weight")
            ' Weights convert through kgf and volumes through ft3 or m3, as selected in CF.
            .ExchangerWeightsAndVolumes(ATVSTDrawings.SPDataset.eWeightsAndVolumes.epWetWeight) = CF(mHex.eng.Weights.WetWeight, "Weight")
            .ExchangerWeightsAndVolumes(ATVSTDrawings.SPDataset.eWeightsAndVolumes.epBundleWeight) = CF(mHex.eng.Weights.BundleWeight, "Weight")
            .ExchangerWeightsAndVolumes(ATVSTDrawings.SPDataset.eWeightsAndVolumes.epShellsideVolume) = CF(mHex.eng.Weights.ShellsideVolume, "Volume")
            .ExchangerWeightsAndVolumes(ATVSTDrawings.SPDataset.eWeightsAndVolumes.epTubesideVolume) = CF(mHex.eng.Weights.TubesideVolume, "Volume")


            '/* General Data */
            With .Component("General Data")
                With .GeneralDataProperties
                    ' Remarks entries 1 to 3 are read only when the host has a Remarks array;
                    ' otherwise the specification fields keep their previous values.
                    If Not m_App.Arrays("Remarks") Is Nothing Then
                        .Specifications1 = m_App.Arrays("Remarks").szValues(1)
                        .Specifications2 = m_App.Arrays("Remarks").szValues(2)
                        .Specifications3 = m_App.Arrays("Remarks").szValues(3)
                    End If

                    ' Heading entries 1 to 5 fill customer, order, project reference, location and
                    ' item number in that order.
                    If Not m_App.Arrays("Heading") Is Nothing Then
                        .Customer = m_App.Arrays("Heading").szValues(1)
                        .PONumber = m_App.Arrays("Heading").szValues(2)
                        .ProjectReference = m_App.Arrays("Heading").szValues(3)
                        .ProjectLocation = m_App.Arrays("Heading").szValues(4)
                        .ItemNumber = m_App.Arrays("Heading").szValues(5)
                    End If

                    Dim aNotes As ATVInterfacesVB.IATVArray
                    aNotes = m_App.Arrays("Notes")
                    If Not aNotes Is Nothing Then
                        ' The notes array holds 8 entries (0 to 7). The host array is one-based,
                        ' so with 3 notes, entries 1 to 3 go to slots 0 to 2 and the rest stay
                        ' Nothing.
                        Dim pNotes(7) As String
                        Dim iNote As Integer
                        For iNote = 1 To Math.Min(pNotes.Count, CInt(aNotes.GetSize))
                            pNotes(iNote - 1) = aNotes.szValues(iNote)
                        Next iNote
                        .Notes = pNotes
                    End If

                End With
            End With

            ' The exchanger type is rebuilt from the raw codes, dropping any "V" or "I" set above,
            ' and an asterisk is appended.
            FrontHeadType = TEMAFrontHeadType(mHex.front_head.mType)
            ShellType = TEMAShellType(mHex.Shell.mType)
            RearHeadType = TEMARearHeadType(mHex.rear_head.mType)
            .ExchangerType = FrontHeadType & ShellType & RearHeadType & "*"

        End With

    End Sub 'End of Main Sub Routine

    ''' <summary>
    ''' Turns a distance along a kettle shell into a distance within one segment and returns that
    ''' segment's code: 3 inlet cylinder, 1 inlet cone, 0 kettle body, 2 outlet cone, 4 outlet
    ''' cylinder. Location is rewritten in place, and the two weld texts are returned by reference.
    ''' InverseKettleLocation reverses this using the same segment names.
    ''' </summary>
    Private Function FindKettleLocation(ByRef Location As Single, ByRef lenReducer As Single,
    ByRef lenKettle As Single, ByRef sWeldsTo As String, ByRef sWeldedTo As String) As Short

        ' /* Function to set up the Nozzle(coupling) location */

        sWeldedTo = ""
        sWeldsTo = ""

        ' Each test subtracts the segment just passed. With a port of 0.5, a cone of 0.4 and a
        ' body of 4.2, a location of 1.0 becomes 0.5, then 0.1, and returns 0 with "Shell
        ' Cylinder".
        If Location < CF(mHex.Shell.CylinderLength) Then

            FindKettleLocation = 3
            sWeldedTo = "cylinder"
            sWeldsTo = "Shell Inlet Cylinder"
            Exit Function
        End If

        Location = Location - CF(mHex.Shell.CylinderLength)

        If Location < lenReducer Then

            FindKettleLocation = 1
            sWeldedTo = "cone"
            sWeldsTo = "Shell Inlet Cone"
            Exit Function
        End If

        Location = Location - lenReducer

        If Location < lenKettle Then

            FindKettleLocation = 0
            sWeldedTo = "cylinder"
            sWeldsTo = "Shell Cylinder"
            Exit Function
        End If

        Location = Location - lenKettle

        If Location < lenReducer Then

            FindKettleLocation = 2
            sWeldedTo = "cone"
            sWeldsTo = "Shell Outlet Cone"
            Exit Function
        End If

        ' Anything beyond the outlet cone falls into the outlet cylinder, with no upper bound
        ' checked.
        Location = Location - lenReducer
        FindKettleLocation = 4
        sWeldedTo = "cylinder"
        sWeldsTo = "Shell Outlet Cylinder"

    End Function

    ''' <summary>
    ''' Zones below 3, the front channel zones, give -1; all others give +1. Front channel distances
    ''' are therefore taken as negative when positions are computed or written back.
    ''' </summary>
    Private Function GetDistSign(ByVal zone As Short) As Short


        If zone < 3 Then
            GetDistSign = -1
        Else
            GetDistSign = 1
        End If
    End Function
    ''' <summary>
    ''' Turns an angle measured one way into the other sense, rotated by 90 degrees: 0 gives 90, 90
    ''' gives 0, and 30 gives 60. Mod keeps the sign of its left side, so an input above 450 gives a
    ''' negative result, such as 500 giving -50.
    ''' </summary>
    Private Function GetInvAngle(ByRef EngAngle As Single) As Double

        GetInvAngle = (450 - EngAngle) Mod 360

    End Function

    ''' <summary>
    ''' Maps the record's flange codes 1 to 11 to dataset flange codes. Unlisted codes return 0. The
    ''' text in sType is set only for codes 1 and 2; for other codes the caller's variable keeps its
    ''' earlier text.
    ''' </summary>
    Private Function TEMAFlangeType(ByRef m_FlangeType As Integer, _
                                              ByRef sType As String) As Short

        Select Case m_FlangeType
            Case 1
                TEMAFlangeType = 1
                sType = "ASME fig.2.4 (1) SO"

            Case 2
                TEMAFlangeType = 2
                sType = "ASME fig.2.4 (1) SO"

            Case 3
                TEMAFlangeType = 6
            Case 4
                TEMAFlangeType = 8
            Case 5
                TEMAFlangeType = 9
            Case 6
                TEMAFlangeType = 10
            Case 7
                TEMAFlangeType = 12
            Case 8
                TEMAFlangeType = 13
            Case 9
                TEMAFlangeType = 15
            Case 10
                TEMAFlangeType = 17
            Case 11
                TEMAFlangeType = 19
        End Select

    End Function

    ''' <summary>
    ''' Maps the dished cover codes 3, 4, 5, 11 and 12 to 0 to 4; any other code returns 0.
    ''' </summary>
    Private Function TEMADishedHeadType(ByRef m_HeadType As Integer) As Short

        Select Case m_HeadType
            Case 3
                TEMADishedHeadType = 0
            Case 4
                TEMADishedHeadType = 1
            Case 5
                TEMADishedHeadType = 2
            Case 11
                TEMADishedHeadType = 3
            Case 12
                TEMADishedHeadType = 4
        End Select
    End Function

    ''' <summary>
    ''' Codes 1 to 5 map to A, B, C, N and D; any other code returns Nothing, which joins into
    ''' ExchangerType as an empty letter.
    ''' </summary>
    Private Function TEMAFrontHeadType(ByRef m_FrontHeadType As Integer) As String

        Select Case m_FrontHeadType
            Case 1
                TEMAFrontHeadType = "A"
            Case 2
                TEMAFrontHeadType = "B"
            Case 3
                TEMAFrontHeadType = "C"
            Case 4
                TEMAFrontHeadType = "N"
            Case 5
                TEMAFrontHeadType = "D"
        End Select

    End Function

    ''' <summary>
    ''' Codes 0, 9 and 10 give a single space, so the type string keeps three characters; unlisted
    ''' codes return Nothing.
    ''' </summary>
    Private Function TEMAShellType(ByRef m_ShellType As Integer) As String

        Select Case m_ShellType
            Case 0, 9, 10
                TEMAShellType = " "
            Case 1
                TEMAShellType = "E"
            Case 2
                TEMAShellType = "F"
            Case 3
                TEMAShellType = "G"
            Case 4
                TEMAShellType = "H"
            Case 5
                TEMAShellType = "J"
            Case 6
                TEMAShellType = "K"
            Case 7
                TEMAShellType = "X"
            Case 8
                TEMAShellType = "I"
        End Select
    End Function

    ''' <summary>
    ''' Codes 1 to 8 map to L, M, N, P, S, T, U and W. MapData compares the result with "U" to halve
    ''' the tube count.
    ''' </summary>
    Private Function TEMARearHeadType(ByRef m_RearHeadType As Integer) As String

        Select Case m_RearHeadType
            Case 1
                TEMARearHeadType = "L"
            Case 2
                TEMARearHeadType = "M"
            Case 3
                TEMARearHeadType = "N"
            Case 4
                TEMARearHeadType = "P"
            Case 5
                TEMARearHeadType = "S"
            Case 6
                TEMARearHeadType = "T"
            Case 7
                TEMARearHeadType = "U"
            Case 8
                TEMARearHeadType = "W"
        End Select
    End Function

    ''' <summary>
    ''' Returns False for rear head codes 1 to 3 and True for every other code, including 0 and
    ''' unlisted values.
    ''' </summary>
    Private Function fn_FloatingHead(ByRef m_RearHeadType As Integer) As Boolean

        fn_FloatingHead = True
        Select Case m_RearHeadType

            Case 1
                fn_FloatingHead = False
            Case 2
                fn_FloatingHead = False
            Case 3
                fn_FloatingHead = False

        End Select
    End Function

    ''' <summary>
    ''' Applies one edited dimension, identified by a key such as "Inlet Channel:Cylinder:Inlet
    ''' Channel:Length", to mHex. Value comes in dataset units and is converted back with CF(...,
    ''' True). Every key branch inverts the matching MapData formula, so a change to one formula
    ''' needs the matching change in the other. mApp.CheckData(False) runs at the end whatever the
    ''' key.
    ''' </summary>
    Function ChangeDimension(ByRef mApp As ATVInterfacesVB.IATVApp, ByRef sIdent As String, ByRef Value As Single)

        Dim i As Short, j As Short, k As Short, m_SELoc As Short, NomDist As Single, sTempAssembly As String
        Dim sNozDesig As String, sTemp1 As String, sNozIdent As String, nElev2 As Short
        Dim lCntShell As Short, lCntTube As Short


        ' Support location keys carry a trailing segment number. It is cut off into m_SELoc, so
        ' "Shell:Saddle Support:Shell Fixed:Location:0" becomes the key without ":0" and segment
        ' 0.
        If InStr(sIdent, ":Saddle Support:") <> 0 Or InStr(sIdent, ":Vertical Support:") <> 0 Then
            If InStr(sIdent, ":Location") <> 0 Then
                sTempAssembly = GetSupportLocation(sIdent, m_SELoc)
            Else
                sTempAssembly = sIdent
            End If
        Else
            sTempAssembly = sIdent
        End If

        'Check for Shell/Tube location change
        With mHex
            Select Case sTempAssembly
                ' /* The Inlet Channel Cylinder changes the frontheadcylinder, in case of a bolted cover the cylinder includes the bolted covers flange thickness */
                Case "Inlet Channel:Cylinder:Inlet Channel:Length"
                    ' The assembly length is adjusted by the old-to-new difference before
                    ' CylinderLength is overwritten, since the old value is needed. An assembly of
                    ' 800 with a cylinder of 500 edited to 600 becomes 900.
                    .front_head.assemblylength = .front_head.assemblylength + (CF(Value, "Length", True) - .front_head.CylinderLength)
                    .front_head.CylinderLength = CF(Value, "Length", True)
                    If mApp.Name = "Teams" Then
                        mApp.Scalars("HdFrCylLen").Value("") = .front_head.assemblylength
                    End If

                Case "Shell:Saddle Support:Shell Fixed:Location", "Shell:Saddle Support:Shell Sliding:Location",
                     "Shell:Vertical Support:1:Location", "Shell:Vertical Support:2:Location"
                    ' All support slots are scanned, and every slot matching the key is moved, so
                    ' two sliding saddles would both take the new position.
                    For i = 0 To NUM_SUPPORTS - 1
                        If .support(i).mType = 1 Or .support(i).mType = 2 Then

                            ' A saddle matches by its fixed/sliding flag, and a vertical support
                            ' by its slot (slot 0 for "1", slot 1 for "2"). These are the same
                            ' rules MapData uses to name them.
                            If (.support(i).mType = 1 And sTempAssembly = "Shell:Saddle Support:Shell Fixed:Location" And
                                mHex.support(i).IDFixSlide = 1) Or (.support(i).mType = 1 And
                                sTempAssembly = "Shell:Saddle Support:Shell Sliding:Location" And
                                mHex.support(i).IDFixSlide <> 1) Or (.support(i).mType = 2 And
                                sTempAssembly = "Shell:Vertical Support:1:Location" And i = 0) Or (.support(i).mType = 2 And
                                sTempAssembly = "Shell:Vertical Support:2:Location" And i = 1) Then
                                '/* Location from the FTS face may vary with the location of the TS as user
                                '/* recesses into shell */
                                If .Shell.mType = 6 Then
                                    ' On a kettle, the segment number from the key turns the value
                                    ' back into a distance along the whole shell before the
                                    ' tubesheet and flange amounts are added.
                                    Select Case m_SELoc
                                        Case 0
                                            Value = InverseKettleLocation(Value, "Shell Cylinder")
                                        Case 1
                                            Value = InverseKettleLocation(Value, "Shell Inlet Cone")
                                        Case 2
                                            Value = InverseKettleLocation(Value, "Shell Outlet Cone")
                                        Case 3
                                            Value = InverseKettleLocation(Value, "Shell Inlet Cylinder")
                                        Case 4
                                            Value = InverseKettleLocation(Value, "Shell Outlet Cylinder")
                                    End Select
                                End If
                                ' This reverses the support position rule from MapData: converted
                                ' value plus the inlet tubesheet thickness, plus the shell front
                                ' flange length when that flange type is not 1.
                                If .rear_head.mType = 1 Or .rear_head.mType = 2 Or .rear_head.mType = 3 Then
                                    .support(i).Dist = CF(Value, "Length", True) + .front_TS.Tks(0)
                                Else
                                    If .Shell.front_flange.mType = 1 Then
                                        .support(i).Dist = CF(Value, "Length", True) + .front_TS.Tks(0)
                                    Else
                                        .support(i).Dist = CF(Value, "Length", True) + .front_TS.Tks(0) + .Shell.front_flange.length
                                    End If
                                End If

                                If mApp.Name = "Teams" Then
                                    Dim pDistance As ATVInterfacesVB.IATVScalar
                                    If sTempAssembly = "Shell:Saddle Support:Shell Fixed:Location" Then
                                        ' Fixed saddles and vertical supports both write the A
                                        ' scalar, and sliding saddles write the B scalar. If the
                                        ' scalar is absent, nothing is written.
                                        pDistance = mApp.Scalars("SupADistFaceFrTsh")
                                    ElseIf sTempAssembly = "Shell:Saddle Support:Shell Sliding:Location" Then
                                        pDistance = mApp.Scalars("SupBDistFaceFrTsh")
                                    Else
                                        pDistance = mApp.Scalars("SupADistFaceFrTsh")
                                    End If
                                    If Not pDistance Is Nothing Then
                                        ' The stored distance is converted forward again for the
                                        ' scalar, and the scalar is marked as user-set.
                                        pDistance.ValuePureSI = CF(.support(i).Dist)
                                        pDistance.Source = ATVInterfacesVB.ATVDataSource.sUserSet
                                    End If
                                End If
                            End If
                        End If
                    Next
                ' Standout keys change the projection of every matching support. Only the two
                ' saddle keys are mirrored to the Teams elevation scalars.
                Case "Shell:Saddle Support:Shell Fixed:Standout", "Shell:Saddle Support:Shell Sliding:Standout",
                     "Shell:Vertical Support:1:Standout", "Shell:Vertical Support:2:Standout"
                    For i = 0 To NUM_SUPPORTS - 1
                        If .support(i).mType = 1 Or .support(i).mType = 2 Then
                            If (.support(i).mType = 1 And sTempAssembly = "Shell:Saddle Support:Shell Fixed:Standout" And
                                mHex.support(i).IDFixSlide = 1) Or (.support(i).mType = 1 And
                                sTempAssembly = "Shell:Saddle Support:Shell Sliding:Standout" And
                                mHex.support(i).IDFixSlide <> 1) Or (.support(i).mType = 2 And
                                sTempAssembly = "Shell:Vertical Support:1:Standout" And i = 0) Or (.support(i).mType = 2 And
                                sTempAssembly = "Shell:Vertical Support:2:Standout" And i = 1) Then
                                .support(i).Projection = CF(Value, "Length", True)
                            End If
                        End If
                    Next
                    If mApp.Name = "Teams" Then
                        If sTempAssembly = "Shell:Saddle Support:Shell Fixed:Standout" Then
                            mApp.Scalars("SupAElev").Value("") = CF(Value, "Length", True)
                        ElseIf sTempAssembly = "Shell:Saddle Support:Shell Sliding:Standout" Then
                            mApp.Scalars("SupBElev").Value("") = CF(Value, "Length", True)
                        End If
                    End If

                Case Else  'Nozzle stuff
                    ' The nozzle designation is the last key segment, and sTemp1 receives the
                    ' segment before it, which names the kettle segment for shell locations.
                    sNozDesig = GetNozzleDesignation(sTempAssembly, sTemp1)
                    lCntShell = 0
                    lCntTube = 0
                    For j = 0 To NUM_NOZZLES - 1
                        ' Stopping at the first nozzle without a positive OD and counting by zone
                        ' rebuilds the same Shell:/Tube: numbering as MapData.
                        If .nozzle(j).OD <= 0 Then Exit For
                        Select Case .nozzle(j).Zone

                            ' /* If nozzle is on Shell then it is a Shell Nozzle */
                            Case 3, 4, 5, 6, 7
                                sNozIdent = "Shell:Nozzle:" & CStr(lCntShell)
                                lCntShell = lCntShell + 1
                            ' /* If nozzle is located in Front or Rear channel then it is a Tube Nozzle */
                            Case 1, 2, 8, 9
                                sNozIdent = "Tube:Nozzle:" & CStr(lCntTube)
                                lCntTube = lCntTube + 1
                        End Select

                        Select Case .nozzle(j).Zone
                            Case 1, 2
                                nElev2 = 1
                            Case 8, 9
                                nElev2 = 2
                            Case Else
                                nElev2 = 3
                        End Select

                        ' The match is by label only. The first nozzle with the designation is
                        ' changed, then the loop ends.
                        If .nozzle(j).NozzleLabel = sNozDesig Then

                            If InStr(sTempAssembly, ":Location") <> 0 Then

                                Select Case nElev2

                                    Case 1
                                        If .rear_head.mType = 3 Then
                                            ' Solves the front channel rule, Location =
                                            ' CylinderLength - Dist (plus the shell flange length
                                            ' when its type is not 1 and the rear head is not code
                                            ' 3), for Dist.
                                            .nozzle(j).Dist = .front_head.CylinderLength - CF(Value, "Length", True)
                                        Else
                                            If .front_head.shell_flange.mType = 1 Then
                                                .nozzle(j).Dist = .front_head.CylinderLength - CF(Value, "Length", True)
                                            Else
                                                .nozzle(j).Dist = .front_head.CylinderLength - CF(Value, "Length", True) + .front_head.shell_flange.length
                                            End If
                                        End If
                                    Case 2

                                        ' The signed sum of value, tubesheet thickness and shell
                                        ' cylinder length is reduced by the same flange lengths
                                        ' that MapData subtracts for rear channel parts.
                                        .nozzle(j).Dist = GetDistSign(.nozzle(j).Zone) * (CF(Value, "Length", True) + .front_TS.Tks(1) + .Shell.CylinderLength)
                                        If .rear_head.mType <> 1 And .rear_head.mType <> 2 And .rear_head.mType <> 3 Then
                                            '/* Nozzle location shifts with location of TS into shell for all cases except
                                            '/* when rear is a fixed tubesheet or floating head
                                            If .Shell.front_flange.mType <> 1 Then .nozzle(j).Dist = .nozzle(j).Dist - .Shell.front_flange.length
                                            If .Shell.rear_flange.mType <> 1 Then .nozzle(j).Dist = .nozzle(j).Dist - .Shell.rear_flange.length
                                            If .shell_cover.cover_flange.mType <> 1 Then .nozzle(j).Dist = .nozzle(j).Dist - .shell_cover.cover_flange.length
                                            If .rear_head.mType = 8 Then .nozzle(j).Dist = .nozzle(j).Dist - .rear_head.shell_flange.length

                                        Else
                                            If .Shell.front_flange.mType <> 1 Then .nozzle(j).Dist = .nozzle(j).Dist - .Shell.front_flange.length
                                            If .rear_head.shell_flange.mType <> 1 Then .nozzle(j).Dist = .nozzle(j).Dist - .rear_head.shell_flange.length
                                            .nozzle(j).Dist = .nozzle(j).Dist - .rear_TS.Tks(1)
                                        End If

                                    Case 3
                                        ' On a kettle, the value is first taken back from
                                        ' segment-relative to whole-shell distance, using the
                                        ' segment named in the key.
                                        If .Shell.mType = 6 Then Value = InverseKettleLocation(Value, sTemp1)
                                        If .rear_head.mType = 1 Or .rear_head.mType = 2 Or .rear_head.mType = 3 Then
                                            ' The sign from the zone is applied after adding the
                                            ' tubesheet thickness and, where the shell front
                                            ' flange type is not 1, its length less its recess
                                            ' depth.
                                            .nozzle(j).Dist = GetDistSign(.nozzle(j).Zone) * (CF(Value, "Length", True) + .front_TS.Tks(0))
                                        Else
                                            If .Shell.front_flange.mType = 1 Then
                                                .nozzle(j).Dist = GetDistSign(.nozzle(j).Zone) * (CF(Value, "Length", True) + .front_TS.Tks(0))
                                            Else
                                                .nozzle(j).Dist = GetDistSign(.nozzle(j).Zone) * (CF(Value, "Length", True) +
                                                        .front_TS.Tks(0) + (.Shell.front_flange.length - .Shell.front_flange.recessDepth))
                                            End If
                                        End If
                                End Select

                                If mApp.Name = "Teams" Then
                                    ' Teams lists at most 10 nozzle names. Every entry whose name
                                    ' equals the label gets the new distance in SI.
                                    For k = 1 To 10
                                        If mApp.Arrays("NozNameA-J").szValues(k) = .nozzle(j).NozzleLabel Then
                                            mApp.Arrays("NozDistFrTshA-O").ValuesPureSI(k) = CF(.nozzle(j).Dist)
                                        End If

                                    Next k
                                End If
                                Exit For
                            End If

                            ' Standout edits store the converted projection from the centre. They
                            ' are reached only when the key has no ":Location" part.
                            If InStr(sTempAssembly, ":Standout") <> 0 Then
                                .nozzle(j).projectionFromCenter = CF(Value, "Length", True)
                                If mApp.Name = "Teams" Then
                                    Select Case nElev2
                                        Case 1
                                            NomDist = .front_head.OD
                                        Case 2
                                            NomDist = .rear_head.OD
                                        Case 3
                                            NomDist = .Shell.OD
                                    End Select

                                    For k = 1 To 10
                                        If mApp.Arrays("NozNameA-J").szValues(k) = .nozzle(j).NozzleLabel Then
                                            ' The Teams elevation is the projection less half the
                                            ' nominal body OD, both in dataset units. A value of
                                            ' 0.9 on a shell whose OD converts to 0.6 gives 0.6.
                                            mApp.Arrays("NozelevA-O").ValuesPureSI(k) = Value - 0.5 * CF(NomDist)
                                        End If
                                    Next k
                                End If
                                Exit For
                            End If
                        End If
                    Next j
            End Select
        End With

        ' Runs after every call, even when no branch matched the key.
        mApp.CheckData(False)

    End Function
#End Region

#Region "TEAMS Logic"
    ''' <summary>
    ''' Fills empty nozzle labels from the designations the dataset holds for their nozzle
    ''' components. For Teams, it also copies labels into empty name slots whose location and angle
    ''' match the nozzle. It returns True if any label or name slot was written. It walks the
    ''' nozzles until the first missing entry, not the first with zero OD, and numbers keys as
    ''' MapData does.
    ''' </summary>
    Function CheckNozzleDesignations(ByRef mApp As ATVInterfacesVB.IATVApp) As Boolean

        Dim k As Short
        Dim nSCnt As Short, nTCnt As Short, i As Short, nElev2 As Short, sNozIdent As String

        nSCnt = 0
        nTCnt = 0
        CheckNozzleDesignations = False

        With m_Dataset

            ' Shell and channel counters advance for every nozzle, even for nozzles whose label is
            ' already set, so the keys match the numbering used by MapData.
            For i = 0 To NUM_NOZZLES - 1

                '/* If nozzle does not exist then exit the loop */
                If IsNothing(mHex.nozzle(i)) Then Exit For

                Select Case mHex.nozzle(i).Zone
                    ' /*If nozzle is on Shell then it is a Shell Nozzle */
                    Case 3, 4, 5, 6, 7
                        sNozIdent = "Shell:Nozzle:" & CStr(nSCnt)
                        nSCnt = nSCnt + 1
                    ' /*If nozzle is located in Front or Rear channel then it is a Tube Nozzle */
                    Case 1, 2, 8, 9
                        sNozIdent = "Tube:Nozzle:" & CStr(nTCnt)
                        nTCnt = nTCnt + 1

                End Select

                If mHex.nozzle(i).NozzleLabel = "" Then
                    Select Case mHex.nozzle(i).Zone
                        Case 1, 2
                            nElev2 = 1
                        Case 8, 9
                            nElev2 = 2
                        Case Else
                            nElev2 = 3
                    End Select
                    With .Component(sNozIdent, "Nozzle", nElev2, "")
                        With .NozzleProperties
                            ' The dataset's designation is written back into the exchanger record,
                            ' so a later MapData maps it as the label.
                            mHex.nozzle(i).NozzleLabel = .NozzleDesignation
                            CheckNozzleDesignations = True
                        End With
                    End With

                End If
                If mApp.Name = "Teams" Then

                    ' Each Teams slot up to the exchanger's nozzle count is compared by zone and
                    ' angle. Only slots whose name is still empty receive the label.
                    For k = 1 To CShort(mHex.NumberOfNozzles)
                        If (mApp.Arrays("NozLocA-O").Values(k, "") = mHex.nozzle(i).Zone) And (mApp.Arrays("NozOriAngA-O").Values(k, "") = mHex.nozzle(i).Angle) And
                            (mApp.Arrays("NozNameA-J").szValues(k) = "") Then
                            mApp.Arrays("NozNameA-J").szValues(k) = mHex.nozzle(i).NozzleLabel
                            CheckNozzleDesignations = True
                        End If
                    Next k
                End If

            Next i

        End With

    End Function
    ''' <summary>
    ''' Splits a key at its last two colons: for "P:Q:R" it returns "R" and sets sWeldsTo to "Q".
    ''' Ident must hold at least one colon, since the prefix length is one less than the last
    ''' colon's position.
    ''' </summary>
    Private Function GetNozzleDesignation(ByRef Ident As String, ByRef sWeldsTo As String) As String

        Dim sAssembly As String

        GetNozzleDesignation = Mid(Ident, InStrRev(Ident, ":") + 1)
        sAssembly = Mid(Ident, 1, InStrRev(Ident, ":") - 1)
        sWeldsTo = Mid(sAssembly, InStrRev(sAssembly, ":") + 1)

    End Function

    ''' <summary>
    ''' Reverses FindKettleLocation by adding the lengths of every segment before the named one. A
    ''' value of 0.1 in "Shell Cylinder" with a port of 0.5 and a cone of 0.4 gives 1.0. An unlisted
    ''' name returns 0.
    ''' </summary>
    Private Function InverseKettleLocation(ByRef Location As Single, ByRef sWeldsTo As String) As Single


        Select Case sWeldsTo
            Case "Shell Inlet Cylinder"

                InverseKettleLocation = Location

            Case "Shell Inlet Cone"

                InverseKettleLocation = Location + CF(mHex.Shell.CylinderLength)

            Case "Shell Cylinder"

                InverseKettleLocation = Location + CF(mHex.Shell.CylinderLength) + lenReducer

            Case "Shell Outlet Cone"

                InverseKettleLocation = Location + CF(mHex.Shell.CylinderLength) + lenReducer + lenKettle

            Case "Shell Outlet Cylinder"

                InverseKettleLocation = Location + CF(mHex.Shell.CylinderLength) + lenReducer + lenKettle + lenReducer

        End Select

    End Function

    ''' <summary>
    ''' Reads the number after the last colon into SupportLocation and returns the key without that
    ''' segment. Val turns a non-numeric tail into 0.
    ''' </summary>
    Private Function GetSupportLocation(ByRef Ident As String, ByRef SupportLocation As Short) As String

        SupportLocation = 0
        SupportLocation = CShort(Val(Mid(Ident, InStrRev(Ident, ":") + 1)))
        GetSupportLocation = Mid(Ident, 1, InStrRev(Ident, ":") - 1)

    End Function

#End Region


End Class
