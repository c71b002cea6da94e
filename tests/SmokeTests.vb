Imports ATVBEXStructure
Imports ATVInterfacesVB
Imports ATVSTDrawings
Imports Xunit

Public Class SmokeTests
    <Fact>
    Public Sub Maps()
        Dim host As New ATVHostApp
        Dim hex As New engExchanger With {.units_measure = 2}
        hex.front_head.mType = 1 : hex.Shell.mType = 1 : hex.rear_head.mType = 5
        hex.Shell.OD = 600 : hex.Shell.Tks = 10
        Dim app As New ATVDrawingPackage.Application With {.Dataset = New SPDataset, .App = host}
        app.Hex_Renamed = hex
        Assert.Equal("AES*", app.Dataset.ExchangerType)
        Assert.Equal(0.58, app.Dataset.Component("Shell:Cylinder:Shell").Diameter, 9)
    End Sub
End Class
