' Copies one cavity's dimensions and attributes into a DataRow, one column per value, so the row
' can sit with other cavity rows in a table. Repeated groups are addressed by building column
' names from a counter: 13 circles, 10 O-rings, 6 ports and 7 machining steps. The row's table
' must therefore define every numbered column, or the DataRow indexer throws. Most values go
' through CheckNsetValueExistOrNot with a True or False flag that varies by column. Only the name,
' type and sun flag, plus the PlugPort and IsDimensionedFromThisCav overrides, are assigned
' directly.
Imports VelviNex.CavTypes
Imports VelviNex.StepCircleStructure
Imports VelviNex.CircleStructure
Imports System.Data
Imports System.Data.OleDb
Imports SOLSANIA.tolerancereader
Imports System.IO
Imports System.Drawing.Printing
Imports VelviNex.PortTypes
Imports VelviNex

Partial Public Class CavityLibrary : Inherits IOException

    ''' <summary>
    ''' Fills the caller's row in place; the ByRef reference is never reassigned, only written
    ''' through its column indexer. FootprintTable comes from the caller rather than from the
    ''' cavity.
    ''' </summary>
    Private Sub PopulateCavityTable(ByRef oRow As DataRow, _
                                   ByVal oCavity As Cavity, _
                                       ByVal FootprintTable As String)

        ' These two columns and IsSunCavity are assigned directly without going through the
        ' helper.
        oRow("CavityName") = oCavity.CavityName
        oRow("CavityType") = oCavity.CavityType

        Dim ictr As Integer
        ' Circles are numbered 0 through 12, so ictr = 3 reads GetCircleAngle(3),
        ' GetCircleDepth(3) and GetCircleDia(3) into Circle3Angle, Circle3Depth and Circle3Dia.
        For ictr = 0 To 12
            CheckNsetValueExistOrNot(oRow("Circle" & ictr & "Angle"), oCavity.GetCircleAngle(ictr), True)
            CheckNsetValueExistOrNot(oRow("Circle" & ictr & "Depth"), oCavity.GetCircleDepth(ictr), True)
            CheckNsetValueExistOrNot(oRow("Circle" & ictr & "Dia"), oCavity.GetCircleDia(ictr), True)
        Next ictr

        ' O-ring data has ten fixed slots per measure. Diameters and widths pass False as the
        ' helper's third argument, while depths pass True.
        CheckNsetValueExistOrNot(oRow("ORing1CavityDia"), oCavity.ORing1CavityDia, False)
        CheckNsetValueExistOrNot(oRow("ORing2CavityDia"), oCavity.ORing2CavityDia, False)
        CheckNsetValueExistOrNot(oRow("ORing3CavityDia"), oCavity.ORing3CavityDia, False)
        CheckNsetValueExistOrNot(oRow("ORing4CavityDia"), oCavity.ORing4CavityDia, False)
        CheckNsetValueExistOrNot(oRow("ORing5CavityDia"), oCavity.ORing5CavityDia, False)
        CheckNsetValueExistOrNot(oRow("ORing6CavityDia"), oCavity.ORing6CavityDia, False)
        CheckNsetValueExistOrNot(oRow("ORing7CavityDia"), oCavity.ORing7CavityDia, False)
        CheckNsetValueExistOrNot(oRow("ORing8CavityDia"), oCavity.ORing8CavityDia, False)
        CheckNsetValueExistOrNot(oRow("ORing9CavityDia"), oCavity.ORing9CavityDia, False)
        CheckNsetValueExistOrNot(oRow("ORing10CavityDia"), oCavity.ORing10CavityDia, False)

        CheckNsetValueExistOrNot(oRow("ORing1Depth"), oCavity.ORing1Depth, True)
        CheckNsetValueExistOrNot(oRow("ORing2Depth"), oCavity.ORing2Depth, True)
        CheckNsetValueExistOrNot(oRow("ORing3Depth"), oCavity.ORing3Depth, True)
        CheckNsetValueExistOrNot(oRow("ORing4Depth"), oCavity.ORing4Depth, True)
        CheckNsetValueExistOrNot(oRow("ORing5Depth"), oCavity.ORing5Depth, True)
        CheckNsetValueExistOrNot(oRow("ORing6Depth"), oCavity.ORing6Depth, True)
        CheckNsetValueExistOrNot(oRow("ORing7Depth"), oCavity.ORing7Depth, True)
        CheckNsetValueExistOrNot(oRow("ORing8Depth"), oCavity.ORing8Depth, True)
        CheckNsetValueExistOrNot(oRow("ORing9Depth"), oCavity.ORing9Depth, True)
        CheckNsetValueExistOrNot(oRow("ORing10Depth"), oCavity.ORing10Depth, True)

        CheckNsetValueExistOrNot(oRow("ORing1Width"), oCavity.ORing1Width, False)
        CheckNsetValueExistOrNot(oRow("ORing2Width"), oCavity.ORing2Width, False)
        CheckNsetValueExistOrNot(oRow("ORing3Width"), oCavity.ORing3Width, False)
        CheckNsetValueExistOrNot(oRow("ORing4Width"), oCavity.ORing4Width, False)
        CheckNsetValueExistOrNot(oRow("ORing5Width"), oCavity.ORing5Width, False)
        CheckNsetValueExistOrNot(oRow("ORing6Width"), oCavity.ORing6Width, False)
        CheckNsetValueExistOrNot(oRow("ORing7Width"), oCavity.ORing7Width, False)
        CheckNsetValueExistOrNot(oRow("ORing8Width"), oCavity.ORing8Width, False)
        CheckNsetValueExistOrNot(oRow("ORing9Width"), oCavity.ORing9Width, False)
        CheckNsetValueExistOrNot(oRow("ORing10Width"), oCavity.ORing10Width, False)

        oRow("IsSunCavity") = oCavity.IsSunCavity
        ' The LSMinDepth column takes the MinLSDepth property, so column and property names differ
        ' in word order.
        CheckNsetValueExistOrNot(oRow("LSMinDepth"), oCavity.MinLSDepth, True)
        CheckNsetValueExistOrNot(oRow("Step0Dia"), oCavity.Step0Dia, False)
        CheckNsetValueExistOrNot(oRow("Step0Depth"), oCavity.Step0Depth, True)
        CheckNsetValueExistOrNot(oRow("Step0Angle"), oCavity.Step0Angle, True)
        CheckNsetValueExistOrNot(oRow("LSCircleNumber"), oCavity.LSCircleNumber, True)
        ' Thread column names are shifted by one against the properties: the unsuffixed Thread
        ' columns take the ...1 properties, and the ...1 columns take the ...2 properties. Of the
        ' thread values, only ThreadCircle1 passes True.
        CheckNsetValueExistOrNot(oRow("ThreadSize"), oCavity.ThreadSize1, False)
        CheckNsetValueExistOrNot(oRow("ThreadPitch"), oCavity.ThreadPitch1, False)
        CheckNsetValueExistOrNot(oRow("ThreadCircle"), oCavity.ThreadCircle1, False)
        CheckNsetValueExistOrNot(oRow("ThreadClass"), oCavity.ThreadClass1, False)
        CheckNsetValueExistOrNot(oRow("ThreadSize1"), oCavity.ThreadSize2, False)
        CheckNsetValueExistOrNot(oRow("ThreadPitch1"), oCavity.ThreadPitch2, False)
        CheckNsetValueExistOrNot(oRow("ThreadCircle1"), oCavity.ThreadCircle2, True)
        CheckNsetValueExistOrNot(oRow("ThreadClass1"), oCavity.ThreadClass2, False)

        CheckNsetValueExistOrNot(oRow("NumberofPorts"), oCavity.NumberOfPorts, True)
        Dim ictr2 As Integer
        ' Ports count from 1 to 6, unlike the 0-based circles, so ictr2 = 2 fills
        ' Port2ConnectingCavity, Port2Depth and Port2Diameter.
        For ictr2 = 1 To 6
            CheckNsetValueExistOrNot(oRow("Port" & ictr2 & "ConnectingCavity"), oCavity.GetPortConnectingCavity(ictr2), False)
            CheckNsetValueExistOrNot(oRow("Port" & ictr2 & "Depth"), oCavity.GetPortDepth(ictr2), True)
            CheckNsetValueExistOrNot(oRow("Port" & ictr2 & "Diameter"), oCavity.GetPortDia(ictr2), False)
        Next ictr2

        CheckNsetValueExistOrNot(oRow("PlugHeadHeight"), oCavity.PlugHeadHeight, True)
        CheckNsetValueExistOrNot(oRow("InsertionDepth"), oCavity.InsertionDepth, True)
        CheckNsetValueExistOrNot(oRow("MaxPressure"), oCavity.MaxPressure, False)

        ' ictr is reused here for machining steps 1 through 7, filling MachineDepth1 to
        ' MachineTool7.
        For ictr = 1 To 7
            CheckNsetValueExistOrNot(oRow("MachineDepth" & ictr), oCavity.GetMachineDepth(ictr), False)
            CheckNsetValueExistOrNot(oRow("MachineDia" & ictr), oCavity.GetMachineDia(ictr), False)
            CheckNsetValueExistOrNot(oRow("MachineOperation" & ictr), oCavity.GetMachineOperation(ictr), False)
            CheckNsetValueExistOrNot(oRow("MachineTool" & ictr), oCavity.GetMachineTool(ictr), False)
        Next ictr

        CheckNsetValueExistOrNot(oRow("FootPrintOEMName"), oCavity.FootPrintOEMName, False)
        CheckNsetValueExistOrNot(oRow("IsFootPrint"), oCavity.IsFootPrint, False)

        ' A direct assignment follows this helper call, so the PlugPort column ends as "1" when
        ' IsConstructionPort is True and "0" otherwise.
        CheckNsetValueExistOrNot(oRow("PlugPort"), oCavity.PlugPort, False)

        If oCavity.IsConstructionPort = True Then
            oRow("PlugPort") = CStr(1)
        Else
            oRow("PlugPort") = CStr(0)
        End If

        CheckNsetValueExistOrNot(oRow("PortApplicationName"), oCavity.PortApplicationName, False)
        CheckNsetValueExistOrNot(oRow("MaxCircle12Dia"), oCavity.MaxCircle12Dia, False)

        ' The column is first given the text "True" or "False". The helper call after this block
        ' then receives the raw Boolean for the same column.
        If oCavity.IsDimensionedFromThisCav = True Then
            oRow("IsDimensionedFromThisCav") = "True"
        Else
            oRow("IsDimensionedFromThisCav") = "False"
        End If

        CheckNsetValueExistOrNot(oRow("IsDimensionedFromThisCav"), oCavity.IsDimensionedFromThisCav, False)
        CheckNsetValueExistOrNot(oRow("Comments"), oCavity.Comments, False)

        ' This is written last; its value is the FootprintTable argument stored as given.
        CheckNsetValueExistOrNot(oRow("FootprintDataTable"), FootprintTable, False)

    End Sub
End Class
