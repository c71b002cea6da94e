' Does the host program's part: a stand-in host holding one small exchanger, and a DrawingPackage
' for the TEAMS setting plan shown in a window. WPF runs only on Windows.
Imports ATVBEXStructure
Imports ATVInterfacesVB

Module Program

    <STAThread>
    Sub Main()
        ' An AES exchanger in SI units (mm).
        Dim hex As New engExchanger With {.units_measure = 2}
        With hex.front_head
            .mType = 1 : .OD = 620 : .Tks = 10 : .CylinderLength = 800
        End With
        With hex.Shell
            .mType = 1 : .OD = 600 : .Tks = 10 : .CylinderLength = 4000 : .length = 4000
        End With
        With hex.rear_head
            .mType = 5 : .OD = 640 : .Tks = 12 : .CylinderLength = 500
        End With
        hex.front_TS.Tks(0) = 50 : hex.front_TS.OD(0) = 700
        hex.rear_TS.Tks(0) = 50 : hex.rear_TS.OD(0) = 640
        With hex.tube_layout
            .num_tubes = 200 : .num_tube_passes = 2
            .Bundle.TubeLength = 4100 : .Bundle.TubeOD = 19.05 : .Bundle.TubeTks = 2.11
        End With

        Dim host As New ATVHostApp
        host.ObjectData("BEXStructure") = New ATVHostScalar(hex)
        host.ScalarData("ShlType") = New ATVHostScalar(1)

        Dim drawing As New ATVDrawingPackage.DrawingPackage("TEAMS_Setting Plan")
        drawing.SetApp(host)
        Call New System.Windows.Application().Run(New System.Windows.Window With {.Title = "Setting plan", .Content = drawing})
    End Sub

End Module
