Imports VESTCavityStructure985
Imports Xunit

Public Class CavityStructureTests
    ''' <summary>A cavity's data survives its string form, the one stored in the feature attribute.</summary>
    <Fact>
    Public Sub StringFormRoundTrip()
        Dim oStruct As New CCavityStructure With {.CavityID = "C1", .CavityType = "CV", .ComponentID = "V1"}
        oStruct.Circle0Dia = "0.75"
        oStruct.Circle12Depth = "1.5"
        oStruct.Port2NetName = "P"
        oStruct.ORing3Width = "0.1"
        oStruct.SetAddedOperation(2, New CCavityStructure.AddedOperation With {.StepIndex = 4, .Dia = "0.2"})
        Dim oRead As CCavityStructure = CCavityStructure.ReadFromString(oStruct.GetString())
        Assert.Equal("V1", oRead.ComponentID)
        Assert.Equal("0.75", oRead.GetCircleDia(0))
        Assert.Equal("1.5", oRead.Circle12Depth)
        Assert.Equal("P", oRead.GetPortNetName(2))
        Assert.Equal("0.1", oRead.ORing3Width)
        Assert.Equal(4, oRead.GetAddedOperation(2).StepIndex)
        Assert.Equal(-1, oRead.GetAddedOperation(1).StepIndex)
        Assert.Equal(1, oRead.NumberOfSteps)
    End Sub

    <Fact>
    Public Sub TextThatIsNoStructureReadsAsNothing()
        Assert.Null(CCavityStructure.ReadFromString("not a cavity"))
    End Sub
End Class
