Imports ATVBEXStructure
Imports ATVInterfacesVB
Imports ATVSTDrawings
Imports Xunit

''' <summary>
''' Each test builds an exchanger, maps it through Map and reads back the SPDataset in metres. OD
''' 600 less two 10 walls gives the 0.58 shell bore. Shell-side locations lose the 50 tubesheet and
''' the 100 shell front flange, so N4 at 4000 becomes 3.85 and the saddles at 800 and 3800 become
''' 0.65 and 3.65.
''' </summary>
Public Class MappingTests

    <Fact>
    Public Sub MapsASettingPlan()
        Dim hex = NewExchanger()
        hex.eng.ProcessDetails.TubePressure = 10
        hex.eng.Weights.DryWeight = 5000
        Dim host As New ATVHostApp
        host.ArrayData("Heading") = New ATVHostArray("ACME", "PO-7", "Ref", "Site", "E-101")
        host.ArrayData("Remarks") = New ATVHostArray("Spec 1", "Spec 2", "Spec 3")
        host.ArrayData("Notes") = New ATVHostArray("a", "b", "c")

        Dim ds = Map(hex, host).Dataset

        Assert.Equal("AES*", ds.ExchangerType)
        Assert.Equal(0.58, ds.Component("Shell:Cylinder:Shell").Diameter, 6)
        Assert.Equal(200, ds.Component("Tube Bundle:Tubes").TubeProperties.NumberOfTubes)
        With ds.Component("Tube:Nozzle:0", "Nozzle").NozzleProperties
            Assert.Equal("N1", .NozzleDesignation)
            Assert.Equal(0.485, .Location, 6)
        End With
        ' Tube-side nozzles (zones 1 and 9) and shell-side ones (zones 4 and 6) are numbered
        ' separately, each in aNozzle order, so N3 is Tube:Nozzle:1.
        Assert.Equal("N3", ds.Component("Tube:Nozzle:1", "Nozzle").NozzleProperties.NozzleDesignation)
        With ds.Component("Shell:Nozzle:1", "Nozzle").NozzleProperties
            Assert.Equal("N4", .NozzleDesignation)
            Assert.Equal(3.85, .Location, 6)
        End With
        Assert.Equal("C1", ds.Component("Shell:Coupling:0", "Coupling").NozzleProperties.NozzleDesignation)
        With ds.Component("Tube Bundle:Tube Cage").BaffleProperties
            ' Only the four type 11 baffles are counted, and the pitch is their 500 spacing. The
            ' type 41 entry at 2500 shows only as SupportPlate.
            Assert.Equal(4, .NumberOfBaffles)
            Assert.Equal(0.5, .BafflePitch, 6)
            Assert.True(.SupportPlate)
        End With
        Assert.Equal(0.65, ds.Component("Shell:Saddle Support:Shell Fixed").Location, 6)
        Assert.Equal(3.65, ds.Component("Shell:Saddle Support:Shell Sliding").Location, 6)
        ' The exchanger uses units system 2, where a pressure of 10 is expected as 1,000,000 Pa,
        ' as for 10 bar. The 5000 weight passes unchanged.
        Assert.Equal(1000000.0, ds.Component("Data Review").ProcessProperties.TubePressure, 3)
        Assert.Equal(5000, ds.ExchangerWeightsAndVolumes(SPDataset.eWeightsAndVolumes.epDryWeight), 6)
        With ds.Component("General Data").GeneralDataProperties
            ' The first Heading entry becomes the customer and the Remarks fill the numbered
            ' specifications. Notes are padded with Nothing to eight entries.
            Assert.Equal("ACME", .Customer)
            Assert.Equal("Spec 3", .Specifications3)
            Assert.Equal(New String() {"a", "b", "c", Nothing, Nothing, Nothing, Nothing, Nothing}, .Notes)
        End With
    End Sub

    ' The same inputs in each unit system: a 600 bore, 10 pressure, 100 degrees, 1000 weight, 2 volume.
    <Theory>
    <InlineData(1, 15.24, 68947.57293168, 310.92777777778, 453.59237, 0.056633693184)>
    <InlineData(2, 0.6, 1000000.0, 373.15, 1000, 2)>
    <InlineData(3, 0.6, 980665.0, 373.15, 1000, 2)>
    Public Sub ConvertsEachUnitSystemToTheDrawingsUnits(units As Integer, diameter As Double, pressure As Double,
                                                        temperature As Double, weight As Double, volume As Double)
        ' Diameter is the bore: 610 less two 5 walls, so 600. System 1 rows read the inputs as
        ' inches, psi, °F, pounds and cubic feet. System 3 differs from 2 only in pressure, 10
        ' kgf/cm² being 980665 Pa.
        Dim hex = NewExchanger()
        hex.units_measure = units
        hex.Shell.OD = 610 : hex.Shell.Tks = 5
        hex.eng.ProcessDetails.ShellPressure = 10
        hex.eng.ProcessDetails.ShellTemperature = 100
        hex.eng.Weights.WetWeight = 1000
        hex.eng.Weights.TubesideVolume = 2

        Dim ds = Map(hex).Dataset

        Assert.Equal(diameter, ds.Component("Shell:Cylinder:Shell").Diameter, 6)
        Assert.Equal(pressure, ds.Component("Data Review").ProcessProperties.ShellPressure, 3)
        Assert.Equal(temperature, ds.Component("Data Review").ProcessProperties.ShellTemperature, 6)
        Assert.Equal(weight, ds.ExchangerWeightsAndVolumes(SPDataset.eWeightsAndVolumes.epWetWeight), 6)
        Assert.Equal(volume, ds.ExchangerWeightsAndVolumes(SPDataset.eWeightsAndVolumes.epTubesideVolume), 6)
    End Sub

    <Fact>
    Public Sub AMissingUnitFamilyGivesZero()
        Dim hex = NewExchanger()
        hex.eng.Weights.DryWeight = 5000
        Dim host As New ATVHostApp
        ' With no Weight unit family, the weight converts to 0. Lengths, whose family remains,
        ' still convert as usual.
        host.ATVService.Units.Remove("Weight")

        Dim ds = Map(hex, host).Dataset

        Assert.Equal(0, ds.ExchangerWeightsAndVolumes(SPDataset.eWeightsAndVolumes.epDryWeight))
        Assert.Equal(0.58, ds.Component("Shell:Cylinder:Shell").Diameter, 6)
    End Sub

    ' Kettle OD 1000 at 45 degrees on a 600 shell: each cone is 400 long, each port cylinder 300.
    <Theory>
    <InlineData(1, 3.6, 0.4)>
    <InlineData(5, 4.3, 0)>
    Public Sub BuildsTheKettleFromBothEndsOrTheInletOnly(rearType As Integer, barrel As Double, outletCone As Double)
        ' From the 5000 shell length, taking the inlet port (300) and cone (400) leaves 4.3 when
        ' only the inlet end is built, as with rear type 5. Taking the same again at the outlet
        ' leaves 3.6. The barrel diameter is kettle_OD less two 12 walls, 0.976.
        Dim hex = KettleExchanger()
        hex.rear_head.mType = rearType

        Dim ds = Map(hex).Dataset

        Assert.Equal(0.3, ds.Component("Shell:Cylinder:Shell Inlet Port").Length, 6)
        Assert.Equal(0.4, ds.Component("Shell:Cone:Shell Inlet").Length, 6)
        Assert.Equal(outletCone, ds.Component("Shell:Cone:Shell Outlet").Length, 6)
        With ds.Component("Shell:Cylinder:Shell")
            Assert.Equal(barrel, .Length, 6)
            Assert.Equal(0.976, .Diameter, 6)
            Assert.Equal(0.012, .Thickness, 6)
        End With
    End Sub

    <Fact>
    Public Sub PlacesAKettleSupportInItsPartAndEditsItBack()
        Dim hex = KettleExchanger()
        hex.aSupport(0).Dist = 450
        Dim host As New ATVHostApp
        Dim mapper = Map(hex, host)

        ' 450 - 50 from the tubesheet is 400: 100 into the inlet cone (part 1).
        With mapper.Dataset.Component("Shell:Saddle Support:Shell Fixed")
            Assert.Equal(1, .WeldedTo)
            Assert.Equal(0.1, .Location, 6)
        End With

        ' The trailing 1 puts the new 0.2 within part 1, the cone. Adding back the 300 port and
        ' the 50 tubesheet gives 200 + 300 + 50 = 550.
        mapper.ChangeDimension(host, "Shell:Saddle Support:Shell Fixed:Location:1", 0.2)

        Assert.Equal(550, hex.aSupport(0).Dist, 3)
    End Sub

    Private Shared Function KettleExchanger() As engExchanger
        Dim hex = NewExchanger()
        hex.rear_head.mType = 1
        With hex.Shell
            .mType = 6 : .CylinderLength = 300 : .kettle_OD = 1000 : .kettle_tks = 12 : .kettle_angle = 45
        End With
        Return hex
    End Function

    <Fact>
    Public Sub HalvesTheTubeCountOfAUTubeBundle()
        Dim hex = NewExchanger()
        hex.rear_head.mType = 7

        Assert.Equal(100, Map(hex).Dataset.Component("Tube Bundle:Tubes").TubeProperties.NumberOfTubes)
    End Sub

    <Fact>
    Public Sub RebuildsTheTypeCodeAfterTheConeCoverAndShellInletSteps()
        Dim hex = NewExchanger()
        ' NewExchanger alternates flow_direction between 1 and 2, so setting nozzles 1 and 3 to 1
        ' gives all four the same value.
        hex.front_head.Cover.mType = 6
        hex.front_head.Cover.Tks = 10
        hex.Shell.mType = 5
        hex.aNozzle(1).flow_direction = 1
        hex.aNozzle(3).flow_direction = 1

        Dim ds = Map(hex).Dataset

        ' The cone cover's small channel cylinder takes the front channel nozzle's bore and wall.
        With ds.Component("Inlet Channel:Cylinder:Small Inlet Channel")
            ' 0.2 is the nozzle's 200 ID, and 0.0095 is half of its 219 OD less that ID.
            Assert.Equal(0.2, .Diameter, 6)
            Assert.Equal(0.0095, .Thickness, 6)
        End With
        Assert.Equal("single cone", ds.Component("Tube:Nozzle:0", "Nozzle").NozzleProperties.WeldsTo)
        ' Compared with the AES* of the unchanged exchanger, only the middle letter differs.
        Assert.Equal("AJS*", ds.ExchangerType)
    End Sub

    <Fact>
    Public Sub MapsFlangeRecessHubAndBoltHoles()
        Dim hex = NewExchanger()
        With hex.front_head.cover_flange
            .Tks = 50 : .recessType = 2 : .recessDepth = 5 : .hub_OD = 700
        End With
        hex.shell_cover.shell_flange.Bolts.hole_OD = 26
        hex.aNozzle(0).hub_OD = 240

        Dim ds = Map(hex).Dataset

        With ds.Component("Girth Flange:Flange:Inlet Channel:Bolted Cover").FlangeProperties
            ' GasketFacingDepth is the 5 recess, and EdgeThickness is the 50 flange less that
            ' recess.
            Assert.Equal(0.005, .GasketFacingDepth, 6)
            Assert.Equal(0.045, .EdgeThickness, 6)
            ' (700 - 620 + 2 x 10) / 2
            Assert.Equal(0.05, .LargeEndThickness, 6)
        End With
        Assert.Equal(0.026, ds.Component("Girth Flange:Flange:Shell Cover").FlangeProperties.BoltHoleDiameter, 6)
        ' Half of the hub's 240 less the bore's 200.
        Assert.Equal(0.02, ds.Component("Tube:Nozzle:0:Nozzle Flange", "Nozzle Flange").FlangeProperties.LargeEndThickness, 6)
    End Sub

    <Fact>
    Public Sub DrawsOnlyExpansionJointsInShellZonesWithTheirOwnBellows()
        Dim hex = NewExchanger()
        With hex.aEj(0)
            .Zone = 1 : .Dist = 100 : .OD = 500 : .Tks = 3
        End With
        With hex.aEj(1)
            .Zone = 4 : .Dist = 1200 : .OD = 640 : .Tks = 4
        End With

        ' The zone-1 joint gives no shell part, so Shell:Expansion Joint:1 stays empty. The zone-4
        ' joint is keyed 2, its aEj position counted from 1, and the tubesheet bellows take its
        ' figures: 640 less two 4 walls is 0.632, thickness 0.004.
        Dim ds = Map(hex).Dataset

        With ds.Component("General:Tubesheet:Inlet")
            Assert.True(.ExpansionBellows)
            Assert.Equal(0.632, .BellowsDiameter, 6)
            Assert.Equal(0.004, .BellowsThickness, 6)
        End With
        Assert.Null(ds.Component("Shell:Expansion Joint:1").ComponentName)
        ' 1200 less the tubesheet (50) and the shell front flange (100).
        Assert.Equal(1.05, ds.Component("Shell:Expansion Joint:2").ExpansionJointProperties.Location, 6)
    End Sub

    <Fact>
    Public Sub MapsNozzlePartsUpToTheFirstEmptyNozzle()
        Dim hex = NewExchanger()
        With hex.aNozzle(0)
            ' With ID 0, the test expects an inside diameter of 0.1426 rather than 0.
            .OD = 168 : .ID = 0 : .pad_diameter = 300 : .pad_tks = 10
            .Dome.OD = 400 : .Dome.cylinder_length = 200
            .DistributorBelt = New engBelt With {.OD = 800, .CylinderLength = 300}
        End With
        ' An OD of 0 marks nozzle 1 as empty. N4, which would otherwise become Shell:Nozzle:0, is
        ' absent too, so mapping stops at that nozzle.
        hex.aNozzle(1).OD = 0

        Dim ds = Map(hex).Dataset

        With ds.Component("Tube:Nozzle:0", "Nozzle")
            Assert.True(.ReinforcingPad)
            Assert.Equal(0.1426, .NozzleProperties.InsideDiameter, 6)
        End With
        Assert.Equal(0.3, ds.Component("Tube:Nozzle:0:Nozzle Pad", "Nozzle Pad").NozzlePadProperties.ReinforcingPadDiameter, 6)
        ' The dome cylinder is shortened by the front channel wall (10).
        Assert.Equal(0.19, ds.Component("Tube:Nozzle:0:Nozzle Dome", "Nozzle Dome").NozzleDomeProperties.CylinderLength, 6)
        ' The belt's width is its 300 cylinder length.
        Assert.Equal(0.3, ds.Component("Tube:Nozzle:0:Vapour Belt", "Vapour Belt").BeltProperties.Width, 6)
        Assert.Null(ds.Component("Shell:Nozzle:0", "Nozzle").ComponentName)
    End Sub

    ''' <summary>
    ''' The two zone-8 rows differ only in rear head type, 2 or 5, and give locations 25 apart
    ''' (0.335 and 0.31) for the same 3600.
    ''' </summary>
    <Theory>
    <InlineData(2, 5, 2, 200, 0.6)>
    <InlineData(1, 2, 8, 3600, 0.335)>
    <InlineData(1, 5, 8, 3600, 0.31)>
    <InlineData(1, 1, 4, 500, 0.45)>
    Public Sub LocatesANozzleByItsZoneAndTheRearHead(frontType As Integer, rearType As Integer, zone As Short, dist As Double, location As Double)
        Dim hex = NewExchanger()
        hex.front_head.mType = frontType
        hex.rear_head.mType = rearType
        hex.aNozzle(0).Zone = zone
        hex.aNozzle(0).Dist = dist
        ' Emptying nozzle 1 stops the mapping after nozzle 0, so on whichever side its zone picks,
        ' nozzle 0 is the :0 nozzle.
        hex.aNozzle(1).OD = 0

        Dim part = If(zone >= 3 AndAlso zone <= 7, "Shell:Nozzle:0", "Tube:Nozzle:0")
        Assert.Equal(location, Map(hex).Dataset.Component(part, "Nozzle").NozzleProperties.Location, 6)
    End Sub

    <Fact>
    Public Sub CountsBafflesFromTheFirstRealOneAndDropsTheLastSupportPlate()
        Dim hex = NewExchanger()
        hex.baffles.Orient = 2
        ' Each tuple is (mType, Dist, cut). The type 0 entry ends the list, giving four Baffles,
        ' and dropping the last support plate at 1500 leaves three counted.
        Dim baffles = {(41, 100.0, 0.0), (11, 600.0, 25.0), (11, 1100.0, 30.0), (41, 1500.0, 0.0), (0, 0.0, 0.0)}
        For i As Integer = 0 To baffles.Length - 1
            hex.aBaffle(i).mType = baffles(i).Item1
            hex.aBaffle(i).Dist = baffles(i).Item2
            hex.aBaffle(i).cut = baffles(i).Item3
        Next

        Dim ds = Map(hex).Dataset

        With ds.Component("Tube Bundle:Tube Cage").BaffleProperties
            Assert.Equal(4, .Baffles.Count)
            Assert.Equal(3, .NumberOfBaffles)
            ' Orient 2 is expected as orientation 1. The cut comes from the first type 11 baffle
            ' (25) and the inner cut from the next (30), and the pitch is their 500 spacing.
            Assert.Equal(1, .BaffleOrientation)
            Assert.Equal(25, .BaffleCut)
            Assert.Equal(30, .InnerBaffleCut)
            Assert.Equal(0.5, .BafflePitch, 6)
            Assert.True(.SupportPlate)
            ' 6000 less the tubesheet (50) and the plate's 1500, less 3.
            Assert.Equal(4.447, .SupportPlateDistance, 6)
        End With
        With ds.Component("Tube Bundle:Tubes").TubeProperties
            Assert.Equal(0.653, .InletLength, 6)
            Assert.Equal(0.8, .CentralEntryExitLength, 6)
        End With
    End Sub

    <Fact>
    Public Sub DrawsSaddlesAndLegsOnlyAndTheLastSetsTheOrientation()
        Dim hex = NewExchanger()
        ' Support 1 becomes type 3, so the sliding saddle disappears. Support 2 (type 2, at 1500)
        ' appears as Vertical Support 3, its one-based position, at 1500 less the 150 shell
        ' offset. As the last support, it sets the orientation to Vertical.
        With hex.aSupport(1)
            .mType = 3 : .IDFixSlide = 0
        End With
        With hex.aSupport(2)
            .mType = 2 : .Dist = 1500
        End With

        Dim ds = Map(hex).Dataset

        Assert.Equal("Vertical", ds.Component("Data Review").ExchangerOrientation)
        Assert.Null(ds.Component("Shell:Saddle Support:Shell Sliding").ComponentName)
        With ds.Component("Shell:Vertical Support:3")
            Assert.Equal(1.35, .Location, 6)
            Assert.Equal(1, .SaddleSupportProperties.SupportType)
        End With
    End Sub

End Class
