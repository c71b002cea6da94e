Imports ATVInterfacesVB
Imports Xunit

''' <summary>
''' Each test maps NewExchanger through Map, so the exchanger is in millimetres while
''' ChangeDimension takes metres. Each expected value below is the edit times 1000, plus any offset.
''' </summary>
Public Class EditingTests

    <Fact>
    Public Sub WritesDimensionsEditedOnTheDrawingBack()
        Dim hex = NewExchanger()
        Dim host = TeamsHost("N1", "N2", "N3", "N4")
        Dim mapper = Map(hex, host)

        ' Growing the channel cylinder from 800 to 850 also moves assemblylength from 1000 to
        ' 1050. The host's HdFrCylLen is expected to take that assembly length, not the
        ' cylinder's.
        mapper.ChangeDimension(host, "Inlet Channel:Cylinder:Inlet Channel:Length", 0.85)
        mapper.ChangeDimension(host, "Shell:Saddle Support:Shell Fixed:Location:0", 0.7)
        mapper.ChangeDimension(host, "Shell:Saddle Support:Shell Fixed:Standout", 0.9)
        ' Shell:Nozzle:0 is N2, the first shell-side nozzle (aNozzle(1)). Its 0.4 lands as 550,
        ' the same 150 offset as the saddle. The host arrays are read from slot 1, so slot 2 is
        ' N2's.
        mapper.ChangeDimension(host, "Shell:Nozzle:0:Location:Shell Cylinder:N2", 0.4)
        mapper.ChangeDimension(host, "Shell:Nozzle:0:Standout:Shell Cylinder:N2", 0.5)

        Assert.Equal(850, hex.front_head.CylinderLength, 3)
        Assert.Equal(1050, hex.front_head.assemblylength, 3)
        Assert.Equal(1050, CDbl(host.Scalars("HdFrCylLen").Value("")), 3)
        ' 700 plus the tubesheet (50) and the shell front flange (100).
        Assert.Equal(850, hex.aSupport(0).Dist, 3)
        Assert.Equal(0.85, host.Scalars("SupADistFaceFrTsh").ValuePureSI, 6)
        Assert.Equal(ATVDataSource.sUserSet, host.Scalars("SupADistFaceFrTsh").Source)
        Assert.Equal(900, hex.aSupport(0).Projection, 3)
        Assert.Equal(900, CDbl(host.Scalars("SupAElev").Value("")), 3)
        Assert.Equal(550, hex.aNozzle(1).Dist, 3)
        Assert.Equal(0.55, host.Arrays("NozDistFrTshA-O").ValuesPureSI(2), 6)
        Assert.Equal(500, hex.aNozzle(1).projectionFromCenter, 3)
        ' The standout less half the shell's OD (600).
        Assert.Equal(0.2, host.Arrays("NozelevA-O").ValuesPureSI(2), 6)
        ' One data check is expected per ChangeDimension call, five in all.
        Assert.Equal(5, host.CheckDataCalls)
    End Sub

    <Fact>
    Public Sub FillsMissingNozzleLabelsFromTheDrawing()
        Dim hex = NewExchanger()
        hex.aNozzle(0).NozzleLabel = ""
        Dim host = TeamsHost("", "N2", "N3", "N4")
        Dim mapper = Map(hex, host)
        ' The drawing names the unlabelled nozzle.
        mapper.Dataset.Component("Tube:Nozzle:0", "Nozzle").NozzleProperties.NozzleDesignation = "N1"

        ' Gives True because a label was copied into both the exchanger and the host. The second
        ' call finds nothing blank and gives False.
        Assert.True(mapper.CheckNozzleDesignations(host))
        Assert.Equal("N1", hex.aNozzle(0).NozzleLabel)
        Assert.Equal("N1", host.Arrays("NozNameA-J").szValues(1))

        Assert.False(mapper.CheckNozzleDesignations(host))
    End Sub

    <Fact>
    Public Sub ANozzleEditWithoutAColonRaises()
        Dim host As New ATVHostApp
        Dim mapper = Map(NewExchanger(), host)

        ' ThrowsAny also passes for any type derived from ArgumentException, so the exact
        ' exception type is left open.
        Assert.ThrowsAny(Of ArgumentException)(Sub() mapper.ChangeDimension(host, "Standout", 1))
    End Sub

End Class
