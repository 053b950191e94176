Imports PrideLia
Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Partial Public Class CavityLibrary
    Inherits IOException


    ''' <summary>
    ''' Copies each stored field of oCavity into the matching column of oRow. Almost every write
    ''' goes through CheckNsetValueExistOrNot, so blank values become DBNull. Each oRow("name")
    ''' argument is a DataRow default property passed ByRef, and VB writes the helper's assigned
    ''' value back into that column after the call returns. FootprintTable is stored unchanged in
    ''' FootprintDataTable, and IsCallFromMLM only decides whether EnvelopeType is written.
    ''' </summary>
    Private Sub PopulateCavityTableV2(ByRef oRow As DataRow, ByVal oCavity As Cavity, ByVal FootprintTable As String, Optional ByVal IsCallFromMLM As Boolean = False)
        ' CavityName and CavityType are assigned directly and skip the blank-to-null conversion,
        ' so an empty string stays an empty string.
        oRow("CavityName") = oCavity.CavityName
        oRow("CavityType") = oCavity.CavityType

       
        ' There are thirteen circles, indexed 0 through 12, and each column name is built from the
        ' index. For example, i = 3 fills Circle3Angle, Circle3Depth and Circle3Dia from
        ' GetCircleAngle(3), GetCircleDepth(3) and GetCircleDia(3). The row's schema must have all
        ' 39 of these columns, or the column lookup throws.
        For i = 0 To 12
            CheckNsetValueExistOrNot(oRow("Circle" & i & "Angle"), oCavity.GetCircleAngle(i), True)
            CheckNsetValueExistOrNot(oRow("Circle" & i & "Depth"), oCavity.GetCircleDepth(i), True)
            CheckNsetValueExistOrNot(oRow("Circle" & i & "Dia"), oCavity.GetCircleDia(i), True)
        Next

        ' O-ring columns 1 to 10 map one-to-one onto the properties with the same numbers, unlike
        ' the thread columns further down.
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

        ' IsSunCavity is written directly rather than through the helper.
        oRow("IsSunCavity") = oCavity.IsSunCavity
        CheckNsetValueExistOrNot(oRow("LSMinDepth"), oCavity.MinLSDepth, True)
        CheckNsetValueExistOrNot(oRow("Step0Dia"), oCavity.Step0Dia, False)
        CheckNsetValueExistOrNot(oRow("Step0Depth"), oCavity.Step0Depth, True)
        CheckNsetValueExistOrNot(oRow("Step0Angle"), oCavity.Step0Angle, True)
        CheckNsetValueExistOrNot(oRow("LSCircleNumber"), oCavity.LSCircleNumber, True)

        ' The thread columns are numbered one lower than the object's properties. Thread 1 goes to
        ' the unsuffixed ThreadSize, ThreadPitch, ThreadCircle and ThreadClass columns, and thread
        ' 2 goes to the columns ending in 1.
        CheckNsetValueExistOrNot(oRow("ThreadSize"), oCavity.ThreadSize1, False)
        CheckNsetValueExistOrNot(oRow("ThreadPitch"), oCavity.ThreadPitch1, False)
        CheckNsetValueExistOrNot(oRow("ThreadCircle"), oCavity.ThreadCircle1, False)
        CheckNsetValueExistOrNot(oRow("ThreadClass"), oCavity.ThreadClass1, False)
        CheckNsetValueExistOrNot(oRow("ThreadSize1"), oCavity.ThreadSize2, False)
        CheckNsetValueExistOrNot(oRow("ThreadPitch1"), oCavity.ThreadPitch2, False)
        CheckNsetValueExistOrNot(oRow("ThreadCircle1"), oCavity.ThreadCircle2, True)
        CheckNsetValueExistOrNot(oRow("ThreadClass1"), oCavity.ThreadClass2, False)
        ''""Template needs to be changed ... beofre it was counting from 0 in table for Portnumber but the Pridelia start port numbering from 1 to 6"''
        CheckNsetValueExistOrNot(oRow("NumberofPorts"), oCavity.NumberOfPorts, True)
        ' The port columns run from Port1 to Port6; for example, i = 2 reads GetPortDia(2) into
        ' Port2Diameter. All six ports are written whatever NumberofPorts holds, and any port
        ' whose getter returns Nothing, DBNull or blank text is stored as DBNull.
        For i = 1 To 6

            CheckNsetValueExistOrNot(oRow("Port" & i & "ConnectingCavity"), oCavity.GetPortConnectingCavity(i), False)
            CheckNsetValueExistOrNot(oRow("Port" & i & "Depth"), oCavity.GetPortDepth(i), True)
            CheckNsetValueExistOrNot(oRow("Port" & i & "Diameter"), oCavity.GetPortDia(i), False)

        Next
        CheckNsetValueExistOrNot(oRow("PlugHeadHeight"), oCavity.PlugHeadHeight, True)
        CheckNsetValueExistOrNot(oRow("InsertionDepth"), oCavity.InsertionDepth, True)
        CheckNsetValueExistOrNot(oRow("MaxPressure"), oCavity.MaxPressure, False)
        ' Seven machining steps fill the columns MachineDepth1 to MachineDepth7 and their Dia,
        ' Operation and Tool counterparts, using the same index.
        For i = 1 To 7

            CheckNsetValueExistOrNot(oRow("MachineDepth" & i), oCavity.GetMachineDepth(i), False)
            CheckNsetValueExistOrNot(oRow("MachineDia" & i), oCavity.GetMachineDia(i), False)
            CheckNsetValueExistOrNot(oRow("MachineOperation" & i), oCavity.GetMachineOperation(i), False)
            CheckNsetValueExistOrNot(oRow("MachineTool" & i), oCavity.GetMachineTool(i), False)

        Next
        CheckNsetValueExistOrNot(oRow("FootPrintOEMName"), oCavity.FootPrintOEMName, False)
        CheckNsetValueExistOrNot(oRow("IsFootPrint"), oCavity.IsFootPrint, False)

        '**************Adding Is Plug port field *****************************
        CheckNsetValueExistOrNot(oRow("PlugPort"), oCavity.PlugPort, False)
        ' This replaces the PlugPort value written just above. The column ends up holding the
        ' string "1" when IsConstructionPort is set and "0" otherwise.
        If oCavity.IsConstructionPort Then
            oRow("PlugPort") = CStr(1)
        Else
            oRow("PlugPort") = CStr(0)
        End If

        '*********************Adding PortApplicationName*********************
        CheckNsetValueExistOrNot(oRow("PortApplicationName"), oCavity.PortApplicationName, False)
        CheckNsetValueExistOrNot(oRow("MaxCircle12Dia"), oCavity.MaxCircle12Dia, False)
        '*********************Adding flag for whether or not cavity is dimensioned from this cavity*********************
        If oCavity.IsDimensionedFromThisCav Then
            ' This follows the same two-step pattern: the helper call below writes the column
            ' again, so the value left in it is the one the helper stores from the property
            ' itself.
            oRow("IsDimensionedFromThisCav") = "True"
        Else
            oRow("IsDimensionedFromThisCav") = "False"
        End If
        CheckNsetValueExistOrNot(oRow("IsDimensionedFromThisCav"), oCavity.IsDimensionedFromThisCav, False)
        CheckNsetValueExistOrNot(oRow("Comments"), oCavity.Comments, False)
        CheckNsetValueExistOrNot(oRow("FootprintDataTable"), FootprintTable, False)
        ' When IsCallFromMLM is False, the EnvelopeType column is not touched and keeps whatever
        ' value the row already held.
        If IsCallFromMLM = True Then
            CheckNsetValueExistOrNot(oRow("EnvelopeType"), oCavity.Free9, False)
        End If


    End Sub

    ''' <summary>
    ''' Decides what a column receives. Nothing, DBNull and any value whose ToString is empty or
    ''' only whitespace all become DBNull, and anything else is stored unchanged rather than
    ''' trimmed. So " 12.5 " is stored with its spaces while "   " becomes DBNull, and a numeric 0
    ''' has the ToString "0" and is kept as zero.
    ''' </summary>
    Private Sub CheckNsetValueExistOrNot(ByRef RowObject As Object, ByVal Str As Object, Optional ByVal DoEvaluateStringInDouble As Boolean = False)
        Dim typeofVariable As Type = RowObject.GetType()


        ' Nothing is checked first because calling ToString on Nothing in the blank test below
        ' would throw.
        If Str Is Nothing Then
            RowObject = DBNull.Value
        Else


            If Not IsDBNull(Str) Then
                If Str.ToString.Trim = "" Then
                    RowObject = DBNull.Value
                Else
                    RowObject = Str
                End If

            Else
                RowObject = DBNull.Value
            End If
        End If
    End Sub

End Class
