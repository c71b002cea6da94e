Imports ATVBEXStructure
Imports ATVInterfacesVB
Imports ATVSTDrawings

''' <summary>Builds exchangers and joins them to the dataset and the host as DrawingPackage.Refresh does.</summary>
Friend Module Exchangers

    ''' <summary>
    ''' An AES exchanger in SI units (mm): front channel nozzle N1 (zone 1), shell nozzles N2 and
    ''' N4 (zones 4 and 6), rear channel nozzle N3 (zone 9), a shell coupling, four baffles and a
    ''' support plate, a fixed and a sliding saddle.
    ''' </summary>
    Function NewExchanger() As engExchanger
        Dim hex As New engExchanger With {.units_measure = 2}
        With hex.front_head
            .mType = 1 : .OD = 620 : .Tks = 10 : .CylinderLength = 800 : .assemblylength = 1000
            .cover_flange.length = 120 : .cover_flange.recessDepth = 5
        End With
        With hex.Shell
            .mType = 1 : .OD = 600 : .Tks = 10 : .CylinderLength = 3000 : .length = 5000
            .front_flange.length = 100 : .rear_flange.length = 80
        End With
        With hex.rear_head
            .mType = 5 : .OD = 640 : .Tks = 12 : .shell_flange.length = 70
        End With
        hex.shell_cover.cover_flange.length = 60
        hex.front_TS.Tks(0) = 50 : hex.front_TS.Tks(1) = 40 : hex.rear_TS.Tks(1) = 45
        hex.tube_layout.num_tubes = 200
        hex.tube_layout.Bundle.TubeLength = 6000
        Dim zones() As Short = {1, 4, 9, 6}
        Dim dists() As Double = {200, 500, 3600, 4000}
        For i As Integer = 0 To 3
            With hex.aNozzle(i)
                .Zone = zones(i) : .Dist = dists(i) : .Angle = 90 * i : .NozzleLabel = "N" & (i + 1)
                .OD = 219 : .ID = 200 : .flow_direction = 1 + i Mod 2
            End With
        Next
        hex.aCoupling(0) = New engCoupling With {.OD = 33, .ID = 25, .Zone = 5, .Dist = 2000, .CouplingLabel = "C1"}
        hex.baffles.mType = 1 : hex.baffles.Orient = 1
        For i As Integer = 0 To 4
            With hex.aBaffle(i)
                .mType = If(i < 4, 11, 41) : .Dist = 500 * (i + 1) : .cut = 25 : .Tks = 10
            End With
        Next
        With hex.aSupport(0)
            .mType = 1 : .IDFixSlide = 1 : .Dist = 800
        End With
        With hex.aSupport(1)
            .mType = 1 : .IDFixSlide = 2 : .Dist = 3800
        End With
        Return hex
    End Function

    ''' <summary>Hands the exchanger to Application through the host's "BEXStructure" object.</summary>
    Function Map(ByVal hex As engExchanger, Optional ByVal host As ATVHostApp = Nothing) As ATVDrawingPackage.Application
        If host Is Nothing Then host = New ATVHostApp
        host.ObjectData("BEXStructure") = New ATVHostScalar(hex)
        Dim mapper As New ATVDrawingPackage.Application
        mapper.Dataset = New SPDataset
        mapper.App = host
        mapper.Hex = CType(host.Objects("BEXStructure").Value, engExchanger)
        Return mapper
    End Function

    ''' <summary>A "Teams" host whose nozzle slots hold the four nozzles' zones, angles and names.</summary>
    Function TeamsHost(ParamArray names As Object()) As ATVHostApp
        Dim host As New ATVHostApp With {.Name = "Teams"}
        host.ArrayData("NozNameA-J") = New ATVHostArray(names)
        host.ArrayData("NozLocA-O") = New ATVHostArray(1, 4, 9, 6)
        host.ArrayData("NozOriAngA-O") = New ATVHostArray(0, 90, 180, 270)
        host.ArrayData("NozDistFrTshA-O") = New ATVHostArray(0, 0, 0, 0)
        host.ArrayData("NozelevA-O") = New ATVHostArray(0, 0, 0, 0)
        For Each name As String In {"HdFrCylLen", "SupADistFaceFrTsh", "SupBDistFaceFrTsh", "SupAElev", "SupBElev"}
            host.ScalarData(name) = New ATVHostScalar(0)
        Next
        Return host
    End Function

End Module
