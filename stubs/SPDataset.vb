' Stand-in for the drawing's dataset ATVSTDrawings.SPDataset: it keeps every component and value
' written to it, so that all the drawing package maps can be read back. A component is made the
' first time its name and type are asked for.
Namespace ATVSTDrawings

    Public Class SPDataset

        Public Enum eWeightsAndVolumes
            epDryWeight
            epWetWeight
            epBundleWeight
            epShellsideVolume
            epTubesideVolume
        End Enum

        Private ReadOnly components As New Dictionary(Of String, SPComponent)
        Private ReadOnly weightsAndVolumes As New Dictionary(Of eWeightsAndVolumes, Double)

        Public ExchangerType As String
        Public NumberOfTubePasses As Integer
        Public FrontHeadAtTop As Boolean
        Public ExchangerUnits As String
        Public TubeDistanceBetweenWelds As Double
        Public ShellDistanceBetweenWelds As Double
        Public FloatingDishToShellClearance As Double

        Public Property ExchangerWeightsAndVolumes(ByVal item As eWeightsAndVolumes) As Double
            Get
                Dim value As Double
                weightsAndVolumes.TryGetValue(item, value)
                Return value
            End Get
            Set(ByVal value As Double)
                weightsAndVolumes(item) = value
            End Set
        End Property

        ''' <summary>
        ''' The component stored under this name and type. Elevation and the last argument only
        ''' place the part on the drawing.
        ''' </summary>
        Public Function Component(ByVal name As String, Optional ByVal type As String = "",
                                  Optional ByVal elevation As Short = 0, Optional ByVal x As String = "") As SPComponent
            Dim key As String = name & vbTab & type
            Dim found As SPComponent = Nothing
            If Not components.TryGetValue(key, found) Then
                found = New SPComponent
                components.Add(key, found)
            End If
            Return found
        End Function

    End Class

    Public Class SPComponent
        Public ComponentName As String
        Public Diameter, LargeDiameter, Thickness, Length, Width, Angle As Double
        Public FlatHead As Boolean
        Public FlatHeadWidth, KnuckleRadius, CrownRadius As Double
        Public DishedHeadType As Short
        Public ExpansionBellows As Boolean
        Public BellowsDiameter, BellowsThickness As Double
        Public Location, Standout As Double
        ''' <summary>Kettle part a support is welded to.</summary>
        Public WeldedTo As Short
        Public ReinforcingPad As Boolean
        Public ExchangerOrientation As String

        Public ReadOnly TubeProperties As New SPTubeProperties
        Public ReadOnly FlangeProperties As New SPFlangeProperties
        Public ReadOnly ExpansionJointProperties As New SPExpansionJointProperties
        Public ReadOnly NozzleProperties As New SPNozzleProperties
        Public ReadOnly NozzlePadProperties As New SPNozzlePadProperties
        Public ReadOnly NozzleDomeProperties As New SPNozzleDomeProperties
        Public ReadOnly BeltProperties As New SPBeltProperties
        Public ReadOnly BaffleProperties As New SPBaffleProperties
        Public ReadOnly SaddleSupportProperties As New SPSaddleSupportProperties
        Public ReadOnly ProcessProperties As New SPProcessProperties
        Public ReadOnly GeneralDataProperties As New SPGeneralDataProperties
    End Class

    Public Class SPTubeProperties
        Public TubeLength, TubeDiameter, TubeWallThickness, TubeInsideDiameter, OuterTubeLimit As Double
        Public NumberOfTubes As Integer
        Public TubeProjectionInlet, TubeProjectionOutlet As Double
        Public InletLength, CentralEntryExitLength, CentralLength As Double
    End Class

    Public Class SPFlangeProperties
        Public FlangeType As Short
        Public FlangeTypeString As String
        Public OutsideDiameter, InsideDiameter, EdgeThickness, HubLength As Double
        Public LargeEndThickness, SmallEndThickness, LargeEndHubDiameter As Double
        Public BoltCircleDiameter, BoltHoleDiameter, GasketFacingDepth As Double
        Public NumberOfBolts As Integer
    End Class

    Public Class SPExpansionJointProperties
        Public JointType, NumberOfConvolutions As Integer
        Public Location, OutsideDiameter, Width, OuterRadius, InnerRadius As Double
        Public Thickness, OuterCylinderThickness As Double
    End Class

    Public Class SPNozzleProperties
        Public Description, NozzleDesignation, NozzleFunction, WeldedTo, WeldsTo As String
        Public Coupling As Boolean
        Public OutsideDiameter, InsideDiameter, Thickness, Standout, AxisAngle As Double
        Public Offset, HorDisp, VerDisp, ReinforcementLength, Location As Double
        Public FlangeDiameter, FlangeEdgeThickness, FlangeHubLength As Double
        Public NumberOfCouplings As Short
    End Class

    Public Class SPNozzlePadProperties
        Public ReinforcingPadDiameter, ReinforcingPadThickness As Double
    End Class

    Public Class SPNozzleDomeProperties
        Public DomeType As Integer
        Public OutsideDiameter, CylinderLength, Thickness, ConeSmallDiameter, ConeAngle, ConeLength As Double
        Public DishRadius, KnuckleRadius, SkirtLength, PadThickness, PadDiameter As Double
    End Class

    Public Class SPBeltProperties
        Public BeltType As Short
        Public OutsideDiameter, Width As Double
    End Class

    Public Class SPBaffleProperties
        ''' <summary>The baffles and support plates in the order they were added.</summary>
        Public ReadOnly Baffles As New List(Of SPBaffle)
        Public MultiSegmentalStartingBaffle As Boolean = True
        Public BaffleOrientation, BaffleType, NumberOfBaffles As Short
        Public BaffleCut, InnerBaffleCut, BaffleThickness, BaffleDiameter, BafflePitch As Double
        Public SupportPlate As Boolean
        Public SupportPlateDistance As Double

        Public Sub Clear()
            Baffles.Clear()
        End Sub

        Public Sub AddBaffle(ByVal cut As Double, ByVal location As Double, ByVal length As Double, ByVal type As Integer,
                             ByVal orientation As Integer, ByVal thickness As Double, ByVal fullOrHalf As Integer)
            Baffles.Add(New SPBaffle With {.Cut = cut, .Location = location, .Length = length, .Type = type,
                                           .Orientation = orientation, .Thickness = thickness, .FullOrHalf = fullOrHalf})
        End Sub
    End Class

    Public Class SPBaffle
        Public Cut, Location, Length, Thickness As Double
        Public Type, Orientation, FullOrHalf As Integer
    End Class

    Public Class SPSaddleSupportProperties
        Public SupportType, NumberOfRibs, NumberOfBolts As Short
        Public Angle, WrapperAngle, ContactAngle As Double
        Public WrapperPlate As Boolean
        Public WrapperWidth, WrapperCornerRadius, WrapperThickness As Double
        Public BaseplateWidth, BaseplateThickness, BaseplateLength As Double
        Public WebThickness, WebLength, WebWidth, RibThickness, RibHeight As Double
        Public BoltType As String
        Public HoleDiameter, HoleLongitudinalLocation, HoleTransverseLocation As Double
    End Class

    Public Class SPProcessProperties
        Public TubeTemperature, TubePressure, TubeTestPressure, TubeCorrosionAllowance As Double
        Public ShellTemperature, ShellPressure, ShellTestPressure, ShellCorrosionAllowance As Double
        Public TubePWHT, TubeFullVacuum, TubeRadiography As String
        Public ShellPWHT, ShellFullVacuum, ShellRadiography As String
        Public DesignCodes, TEMA As String
    End Class

    Public Class SPGeneralDataProperties
        Public ExchType, ClientProgram As String
        Public Specifications1, Specifications2, Specifications3 As String
        Public Customer, PONumber, ProjectReference, ProjectLocation, ItemNumber As String
        Public Notes As String()
    End Class

End Namespace
