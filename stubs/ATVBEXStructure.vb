' Stand-in for the host's exchanger structure ATVBEXStructure.engExchanger: a plain data model
' with the fields that the drawing package reads and writes. Its records are made with it.
Namespace ATVBEXStructure

    Public Class engExchanger
        ''' <summary>1 US, 2 SI, 3 metric.</summary>
        Public units_measure As Integer
        Public front_head_loc_on_ver_unit As Integer
        Public front_head As New engHead
        Public Shell As New engShell
        Public rear_head As New engHead
        Public shell_cover As New engHead
        Public front_TS As New engTubesheet
        Public rear_TS As New engTubesheet
        Public tube_layout As New engTubeLayout
        Public baffles As New engBaffles
        Public eng As New engDesign
        Public aNozzle(14) As engNozzle
        ''' <summary>Empty slots are Nothing.</summary>
        Public aCoupling(9) As engCoupling
        Public aBaffle(99) As engBaffle
        Public aSupport(3) As engSupport
        Public aEj(1) As engExpansionJoint

        Public Sub New()
            Fill(aNozzle)
            Fill(aBaffle)
            Fill(aSupport)
            Fill(aEj)
        End Sub

        Private Shared Sub Fill(Of T As New)(ByVal records As T())
            For i As Integer = 0 To records.Length - 1
                records(i) = New T
            Next
        End Sub

        ''' <summary>The nozzles in use: aNozzle up to the first one with no OD.</summary>
        Public ReadOnly Property NumberOfNozzles As Integer
            Get
                Dim count As Integer = 0
                Do While count < aNozzle.Length AndAlso aNozzle(count).OD > 0
                    count += 1
                Loop
                Return count
            End Get
        End Property

        ''' <summary>The same record as aNozzle(i), or Nothing past the nozzles in use.</summary>
        Public ReadOnly Property nozzle(ByVal i As Integer) As engNozzle
            Get
                If i < NumberOfNozzles Then Return aNozzle(i)
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property support(ByVal i As Integer) As engSupport
            Get
                Return aSupport(i)
            End Get
        End Property
    End Class

    ''' <summary>A front head, rear head or shell cover.</summary>
    Public Class engHead
        Public mType As Integer
        Public OD, Tks, CylinderLength, assemblylength As Double
        Public Cover As New engCover
        Public cover_flange As New engFlange
        Public shell_flange As New engFlange
        Public back_flange As New engFlange
    End Class

    Public Class engCover
        Public mType, recessType As Integer
        Public OD, Tks, CylinderLength, recessGaskIDDepth As Double
        Public cone_angle, cone_small_dia, dish_radius, knuckle_radius As Double
    End Class

    Public Class engFlange
        Public mType, recessType As Integer
        Public OD, ID, Tks, hub_OD, length, recessDepth As Double
        Public Bolts As New engBolts
    End Class

    Public Class engBolts
        Public num_bolt As Integer
        Public bolt_circle, hole_OD As Double
    End Class

    Public Class engShell
        Public mType As Integer
        Public OD, Tks, CylinderLength, length As Double
        Public kettle_OD, kettle_tks, kettle_angle As Double
        Public front_flange As New engFlange
        Public rear_flange As New engFlange
    End Class

    Public Class engTubesheet
        Public Tks(1) As Double
        Public OD(0) As Double
        Public recessInnerDepth(0) As Double
    End Class

    Public Class engTubeLayout
        Public num_tube_passes, num_tubes As Integer
        Public tube_proj_from_FTS, tube_proj_from_RTS As Double
        Public Bundle As New engBundle
    End Class

    Public Class engBundle
        Public TubeLength, TubeOD, TubeTks As Double
    End Class

    Public Class engExpansionJoint
        Public mType As Integer
        Public Zone As Short
        Public Dist, OD, Tks, Width, Radius, Rb, tout, num_conv As Double
    End Class

    Public Class engNozzle
        Public NozzleDesc, NozzleLabel As String
        Public Zone As Short
        Public mType, flow_direction, coupling As Integer
        Public OD, ID, Tks, Dist, Angle, AxisAngle, Offset, HorDisplace, VerDisplace As Double
        Public projectionFromCenter, ReinfParLimit As Double
        Public flange_OD, flange_tks, hub_OD, hub_length, pad_diameter, pad_tks As Double
        Public Dome As New engDome
        ''' <summary>Nothing where the nozzle has no vapour belt.</summary>
        Public DistributorBelt As engBelt
    End Class

    Public Class engDome
        Public mType As Integer
        Public OD, Tks, cylinder_length, cone_small_dia, cone_angle, cone_length As Double
        Public dish_radius, knuckle_radius, skirt_length, pad_tks, pad_diameter As Double
    End Class

    Public Class engBelt
        Public mType As Integer
        Public OD, CylinderLength As Double
    End Class

    Public Class engCoupling
        Public CouplingDesc, CouplingLabel As String
        Public Zone As Short
        Public OD, ID, Dist, Angle As Double
    End Class

    Public Class engBaffles
        Public mType, Orient As Integer
        Public OD As Double
    End Class

    Public Class engBaffle
        Public mType, Orient, FullOrHalf As Integer
        Public Dist, cut, length, Tks As Double
    End Class

    Public Class engSupport
        Public mType, IDFixSlide, num_legs As Integer
        Public Dist, Projection, Angle As Double
        Public wear_tks, wear_contang, wear_width, wear_cornrad, web_contang, web_tks, web_length, web_width As Double
        Public base_depth, base_tks, base_width, gusset_tks, gusset_height As Double
        Public hole_dia, holeloc_LongAxis, holeloc_TranAxis As Double
    End Class

    Public Class engDesign
        Public ProcessDetails As New engProcessDetails
        Public DesignData As New engDesignData
        Public Weights As New engWeights
    End Class

    Public Class engProcessDetails
        Public TubeTemperature, TubePressure, TubeTestPressure As Double
        Public ShellTemperature, ShellPressure, ShellTestPressure As Double
    End Class

    Public Class engDesignData
        Public TubeCorrosionAllowance, ShellCorrosionAllowance As Double
        Public TubePWHT, TubeFullVacuum, TubeRadiography As String
        Public ShellPWHT, ShellFullVacuum, ShellRadiography As String
        Public DesignCodes, TEMA As String
    End Class

    Public Class engWeights
        Public DryWeight, WetWeight, BundleWeight, ShellsideVolume, TubesideVolume As Double
    End Class

End Namespace
