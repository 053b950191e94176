Imports VelviNex
Imports Xunit

Public Class CavityTests

    ''' <summary>
    ''' Ports count up to the highest one holding data (a net name or a depth), whatever lies below;
    ''' PORT cavities always have one. Steps count every circle with a diameter above zero.
    ''' </summary>
    <Fact>
    Public Sub CountsPortsAndStepsFromTheirSlots()
        Dim oCavity As New Cavity With {.CavityType = "CARTRIDGE"}
        Assert.Equal(0, CInt(oCavity.NumberOfPorts))
        oCavity.SetPortNetName(2, "P")
        oCavity.SetPortDepth(5, "1.2")
        Assert.Equal("P", oCavity.GetPortNetName(2))
        Assert.Equal(5, CInt(oCavity.NumberOfPorts))
        oCavity.SetPortDepth(5, "0")
        oCavity.SetPortNetName(5, "   ")
        Assert.Equal(2, CInt(oCavity.NumberOfPorts))
        oCavity.CavityType = "port"
        Assert.Equal(1, CInt(oCavity.NumberOfPorts))

        oCavity.SetCircleDia(0, "1.0")
        oCavity.SetCircleDia(1, "0")
        oCavity.SetCircleDia(3, "0.5")
        Assert.Equal("0.5", oCavity.GetCircleDia(3))
        Assert.Equal(2, CInt(oCavity.NumberOfSteps))
    End Sub

    ''' <summary>Only a CV cavity has ports off the bottom: those with a diameter.</summary>
    <Fact>
    Public Sub OnlyCheckValvePortsWithADiameterAreOffTheBottom()
        Dim oCavity As New Cavity With {.CavityType = "CV"}
        oCavity.SetPortDia(1, "")
        oCavity.SetPortDia(2, "0.25")
        Assert.True(oCavity.GetIsBottomPort(1))
        Assert.False(oCavity.GetIsBottomPort(2))
        oCavity.CavityType = "CARTRIDGE"
        Assert.True(oCavity.GetIsBottomPort(2))
    End Sub
End Class
