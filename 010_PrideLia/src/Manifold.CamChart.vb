' Writes a comma-separated CAM chart text file for the manifold block, converts cavity centres
' into per-face chart coordinates, and flattens an XML tree into an array of tree nodes.
' CreateCAMChart writes three header lines and then one line per cavity in CavityCollection. For
' each cavity it calls GetPointWRTFace with the position and orientation pair that belongs to that
' cavity's face. Both methods read the shared block dimensions mvarBlockWidth, mvarBlockHeight and
' mvarBlockLength. CreateCAMChart reports failure by appending to StrErrorMessage instead of
' throwing. TraverseTree recurses depth first, growing the caller's array and advancing the
' caller's index as it goes.
Option Strict Off
Option Explicit On
Imports System.IO
Partial Public Class Manifold

    

    ''' <summary>
    ''' Returns True only when the whole chart was written without a runtime error. The twelve
    ''' position and orientation arguments are only read, here and in GetPointWRTFace, even though
    ''' they are passed ByRef.
    ''' </summary>
    Public Function CreateCAMChart(ByRef fileName As String, ByRef orientationTop As Short, ByRef positionTop As Short, ByRef orientationFront As Short, ByRef positionFront As Short, ByRef orientationBottom As Short, ByRef positionBottom As Short, ByRef orientationLeft As Short, ByRef positionLeft As Short, ByRef orientationRight As Short, ByRef positionRight As Short, ByRef orientationBack As Short, ByRef positionBack As Short) As Boolean
        ' Any runtime error, including failure to open the file, is stepped over so the remaining
        ' statements still run. The single check of Err.Number after the loop turns such an error
        ' into a False result and a message.
        On Error Resume Next
        Dim cavity As Cavity
        CreateCAMChart = False
        Dim camXOut As Double, camYOut As Double, camSlotNumber As Short
        Dim camXText As String, camYText As String

        Dim oriented90 As String, camCircleDiameter12 As String, camCircleDepth12 As String
        Dim camCircleDiameter0 As String, camCircleDepth0 As String
        Dim camCavityName As String
        Dim camCavityDepth As String
        ' INCH gives 3 decimals and MM gives 2. Any other unit leaves decimalPlaces at 0, so every
        ' value rounds to a whole number, e.g. 12.46 becomes 12.
        Dim decimalPlaces As Short

        ' This StreamWriter constructor overwrites any existing file with the same name rather
        ' than appending to it.
        Dim fileTextOutput As New StreamWriter(fileName)

        If UCase(mvarLengthUnit) = "INCH" Then
            decimalPlaces = 3
        ElseIf UCase(mvarLengthUnit) = "MM" Then
            decimalPlaces = 2
        End If
        ' decimal3 holds the comma that is written between the fields of every line.
        Dim decimal3 As String = ","
        ' Now is turned into text by concatenation, so the date format follows the current
        ' culture.
        fileTextOutput.WriteLine(mvarManifoldName + decimal3 + Now) ' write first line in file which has manifold name and date created
        ' The count covers every cavity in the collection, matching the one row per cavity that
        ' the loop below writes.
        fileTextOutput.WriteLine(CStr(CavityCollection.Count) + decimal3 + "6") ' write second line in file which has total number of slots and number of legs
        ' The header dimensions use the invariant culture, so they always carry a period as
        ' decimal point. The per-cavity values below go through CStr and follow the current
        ' culture.
        fileTextOutput.WriteLine(Math.Round(CDbl(mvarBlockWidth), decimalPlaces).ToString(System.Globalization.CultureInfo.InvariantCulture) + decimal3 + Math.Round(CDbl(mvarBlockHeight), decimalPlaces).ToString(System.Globalization.CultureInfo.InvariantCulture) + decimal3 + Math.Round(CDbl(mvarBlockLength), decimalPlaces).ToString(System.Globalization.CultureInfo.InvariantCulture)) ' write the width, height and length of the block

        camSlotNumber = 1 ' counter variable for cam chart
        ' Rows are numbered from 1 in the order the collection yields its cavities.
        For Each cavity In CavityCollection
            ' Application names are compared case-insensitively through UCase. CV and PORT use the
            ' cavity name. BH with a thread pitch joins pitch and class with a hyphen, e.g. pitch
            ' M10x1 and class 6H give M10x1-6H. Every other cavity, including BH without a pitch,
            ' is written as Drill.
            If UCase(cavity.PortApplicationName) = "CV" Or UCase(cavity.PortApplicationName) = "PORT" Then
                camCavityName = cavity.CavityName
            ElseIf UCase(cavity.PortApplicationName) = "BH" And cavity.ThreadPitch1 <> "" Then
                camCavityName = cavity.ThreadPitch1 + "-" + cavity.ThreadClass1
            Else
                camCavityName = "Drill"
            End If
            ' Each face letter selects its own argument pair, e.g. face D uses positionLeft and
            ' orientationLeft.
            Select Case cavity.FaceLocation
                Case "A" ' find out x,y position of cavity centers in cam chart
                    GetPointWRTFace(cavity.CavityCenterBlockCord, camXOut, camYOut, cavity.FaceLocation, positionTop, orientationTop)
                Case "B"
                    GetPointWRTFace(cavity.CavityCenterBlockCord, camXOut, camYOut, cavity.FaceLocation, positionFront, orientationFront)
                Case "C"
                    GetPointWRTFace(cavity.CavityCenterBlockCord, camXOut, camYOut, cavity.FaceLocation, positionBottom, orientationBottom)
                Case "D"
                    GetPointWRTFace(cavity.CavityCenterBlockCord, camXOut, camYOut, cavity.FaceLocation, positionLeft, orientationLeft)
                Case "E"
                    GetPointWRTFace(cavity.CavityCenterBlockCord, camXOut, camYOut, cavity.FaceLocation, positionRight, orientationRight)
                Case "F"
                    GetPointWRTFace(cavity.CavityCenterBlockCord, camXOut, camYOut, cavity.FaceLocation, positionBack, orientationBack)
            End Select

            ' A coordinate of exactly 0 is written as an empty field, not as 0. The same
            ' blank-for-zero rule is applied to each diameter and depth below.
            If camXOut = 0 Then
                camXText = ""
            Else
                camXText = CStr(Math.Round(camXOut, decimalPlaces))
            End If
            If camYOut = 0 Then
                camYText = ""
            Else
                camYText = CStr(Math.Round(camYOut, decimalPlaces))
            End If

            ' And binds tighter than Or, so CV and PORT cavities always enter this block, while BH
            ' enters only with a thread pitch and nonzero Circle0Dia and Circle12Dia. When the
            ' block is skipped, the circle 0 fields stay empty because they are reset per cavity.
            camCircleDiameter0 = ""
            camCircleDepth0 = ""
            If UCase(cavity.PortApplicationName) = "CV" Or UCase(cavity.PortApplicationName) = "PORT" Or _
                UCase(cavity.PortApplicationName) = "BH" And _
                cavity.ThreadPitch1 <> "" And _
                EvaluateToDouble(cavity.Circle0Dia) <> 0 And _
                EvaluateToDouble(cavity.Circle12Dia) <> 0 Then
                camCircleDiameter0 = cavity.Circle0Dia
                camCircleDepth0 = cavity.Circle0Depth
                ' Inside the block the circle 0 diameter and depth are rounded. When the depth
                ' evaluates to 0, both fields are blanked, so a circle 0 diameter is never written
                ' without its depth.
                If EvaluateToDouble(camCircleDiameter0) = 0 Then
                    camCircleDiameter0 = ""
                Else
                    camCircleDiameter0 = CStr(Math.Round(EvaluateToDouble(camCircleDiameter0), decimalPlaces))
                End If
                If EvaluateToDouble(camCircleDepth0) = 0 Then
                    camCircleDiameter0 = ""
                    camCircleDepth0 = ""
                Else
                    camCircleDepth0 = CStr(Math.Round(EvaluateToDouble(camCircleDepth0), decimalPlaces))
                End If
            End If

            ' CV, PORT and BH always take the circle 12 values. DH and LP fall back to circle 0
            ' when Circle12Dia is empty, e.g. an LP cavity with no circle 12 diameter writes its
            ' circle 0 diameter and depth in the circle 12 fields.
            If UCase(cavity.PortApplicationName) = "CV" Or UCase(cavity.PortApplicationName) = "PORT" Or UCase(cavity.PortApplicationName) = "BH" Then
                camCircleDiameter12 = cavity.Circle12Dia
                camCircleDepth12 = cavity.Circle12Depth
            ElseIf UCase(cavity.PortApplicationName) = "DH" Or UCase(cavity.PortApplicationName) = "LP" Then
                If cavity.Circle12Dia <> "" Then
                    camCircleDiameter12 = cavity.Circle12Dia
                    camCircleDepth12 = cavity.Circle12Depth
                Else
                    camCircleDiameter12 = cavity.Circle0Dia
                    camCircleDepth12 = cavity.Circle0Depth
                End If
            End If

            ' Rounding happens after the selection, so fallback values get the same precision as
            ' circle 12 values.
            If EvaluateToDouble(camCircleDiameter12) = 0 Then
                camCircleDiameter12 = ""
            Else
                camCircleDiameter12 = CStr(Math.Round(EvaluateToDouble(camCircleDiameter12), decimalPlaces))
            End If

            If EvaluateToDouble(camCircleDepth12) = 0 Then
                camCircleDepth12 = ""
            Else
                camCircleDepth12 = CStr(Math.Round(EvaluateToDouble(camCircleDepth12), decimalPlaces))
            End If

            ' An angle of 89 or more counts as oriented at 90 degrees. CV and PORT look only at
            ' Circle12Angle, and anything below 89 gives No.
            If UCase(cavity.PortApplicationName) = "CV" Or UCase(cavity.PortApplicationName) = "PORT" Then
                If EvaluateToDouble(cavity.Circle12Angle) >= 89 Then
                    oriented90 = "Yes"
                ElseIf EvaluateToDouble(cavity.Circle12Angle) < 89 Then
                    oriented90 = "No"
                Else
                    oriented90 = "No"
                End If
            Else
                ' Other applications let a non-empty Circle12Angle decide. For example,
                ' Circle12Angle 45 gives No even when Circle0Angle is 90. Only an empty
                ' Circle12Angle that does not pass the first test lets Circle0Angle decide.
                If EvaluateToDouble(cavity.Circle12Angle) >= 89 Then
                    oriented90 = "Yes"
                ElseIf cavity.Circle12Angle <> "" Then
                    oriented90 = "No"
                ElseIf EvaluateToDouble(cavity.Circle0Angle) >= 89 Then
                    oriented90 = "Yes"
                ElseIf EvaluateToDouble(cavity.Circle0Angle) < 89 Then
                    oriented90 = "No"
                Else
                    oriented90 = "No"
                End If
            End If
            ' Without a thread pitch, camCavityDepth is left empty.
            If cavity.ThreadPitch1 <> "" Then 'this is because when the circle diameter12 is filled and tap is not there camCavityDepth is defaulted to some value which is not desired
                camCavityDepth = cavity.Circle0Depth
            Else
                camCavityDepth = ""
            End If
            ' The cavity depth follows the same rule as the other values: blank when zero,
            ' otherwise rounded to decimalPlaces.
            If EvaluateToDouble(camCavityDepth) = 0 Then
                camCavityDepth = ""
            Else
                camCavityDepth = CStr(Math.Round(EvaluateToDouble(camCavityDepth), decimalPlaces))
            End If
            ' Each row has twelve fields in this order: slot number, machining ID, face, cavity
            ' name, X, Y, circle 0 diameter and depth, circle 12 diameter and depth, the Yes or No
            ' 90 degree flag, and the cavity depth.
            fileTextOutput.WriteLine(CStr(camSlotNumber) + decimal3 + cavity.CavityIDMachining + decimal3 + cavity.FaceLocation + decimal3 + _
                camCavityName + decimal3 + _
                camXText + decimal3 + camYText + decimal3 + _
                camCircleDiameter0 + decimal3 + camCircleDepth0 + decimal3 + _
                camCircleDiameter12 + decimal3 + camCircleDepth12 + decimal3 + _
                CStr(oriented90) + decimal3 + CStr(camCavityDepth))
            camSlotNumber = camSlotNumber + 1 ' increment the counter variable
        Next
        ' Close flushes the buffered rows. Because of Resume Next, it still runs after an earlier
        ' error.
        fileTextOutput.Close()

        ' On error the message is appended on a new line to any existing StrErrorMessage text, and
        ' the function returns with its initial False. Err.Clear resets the error state before
        ' leaving.
        If Err.Number Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Error occurred while creating CAM chart"
            Else
                StrErrorMessage = "Error occurred while creating CAM chart"
            End If
            Err.Clear()
            Exit Function
        Else
            CreateCAMChart = True
            Return CreateCAMChart
        End If
    End Function
    ''' <summary>
    ''' Projects a cavity centre given in block coordinates onto the 2D chart of its face and writes
    ''' the result through xOut and yOut. Each face drops one axis: A and C use X and Z, B and F use
    ''' X and Y, and D and E use Z and Y. Position 0 to 3 chooses which axis is mirrored against
    ''' mvarBlockLength, negated, or shifted by mvarBlockWidth or mvarBlockHeight. Any nonzero
    ''' orientation swaps the two outputs. A face other than A to F, or a position outside 0 to 3,
    ''' leaves xOut and yOut untouched.
    ''' </summary>
    Private Sub GetPointWRTFace(ByRef centerIn As Cavity.CenterPoint, ByRef xOut As Double, ByRef yOut As Double, ByRef face As String, ByRef position As Short, ByRef orientation As Short)

        If face = "A" Then
            ' Worked example: length 100, width 40, centre X 30 and Z -10 at position 2 with
            ' orientation 0 give x = 100 - 30 = 70 and y = 40 - 10 = 30. With orientation 1 the
            ' pair becomes 30, 70.
            Select Case position
                Case 0
                    If orientation = 0 Then
                        xOut = centerIn.X
                        yOut = -centerIn.Z
                    Else
                        xOut = -centerIn.Z
                        yOut = centerIn.X
                    End If
                Case 1
                    If orientation = 0 Then
                        xOut = centerIn.X
                        yOut = mvarBlockWidth + centerIn.Z
                    Else
                        xOut = mvarBlockWidth + centerIn.Z
                        yOut = centerIn.X
                    End If
                Case 2
                    If orientation = 0 Then
                        xOut = mvarBlockLength - centerIn.X
                        yOut = mvarBlockWidth + centerIn.Z
                    Else
                        xOut = mvarBlockWidth + centerIn.Z
                        yOut = mvarBlockLength - centerIn.X
                    End If
                Case 3
                    If orientation = 0 Then
                        xOut = mvarBlockLength - centerIn.X
                        yOut = -centerIn.Z
                    Else
                        xOut = -centerIn.Z
                        yOut = mvarBlockLength - centerIn.X
                    End If

            End Select

        ElseIf face = "B" Then
            ' Face B shifts Y by the block height or negates it, e.g. height 50 and Y -20 give y =
            ' 30 at position 0 and y = 20 at position 1.
            Select Case position
                Case 0
                    If orientation = 0 Then
                        xOut = centerIn.X
                        yOut = (centerIn.Y + mvarBlockHeight)
                    Else
                        xOut = (centerIn.Y + mvarBlockHeight)
                        yOut = centerIn.X
                    End If
                Case 1
                    If orientation = 0 Then
                        xOut = centerIn.X
                        yOut = -centerIn.Y
                    Else
                        xOut = -centerIn.Y
                        yOut = centerIn.X
                    End If
                Case 2
                    If orientation = 0 Then
                        xOut = mvarBlockLength - centerIn.X
                        yOut = -centerIn.Y
                    Else
                        xOut = -centerIn.Y
                        yOut = mvarBlockLength - centerIn.X
                    End If
                Case 3
                    If orientation = 0 Then
                        xOut = mvarBlockLength - centerIn.X
                        yOut = centerIn.Y + mvarBlockHeight
                    Else
                        xOut = centerIn.Y + mvarBlockHeight
                        yOut = mvarBlockLength - centerIn.X
                    End If
            End Select

        ElseIf face = "C" Then

            ' Face C repeats face A's four formulas with the positions paired off: C position 0
            ' equals A position 1, 1 equals 0, 2 equals 3, and 3 equals 2.
            Select Case position
                Case 0
                    If orientation = 0 Then
                        xOut = centerIn.X
                        yOut = mvarBlockWidth + centerIn.Z
                    Else
                        xOut = mvarBlockWidth + centerIn.Z
                        yOut = centerIn.X
                    End If
                Case 1
                    If orientation = 0 Then
                        xOut = centerIn.X
                        yOut = -centerIn.Z
                    Else
                        xOut = -centerIn.Z
                        yOut = centerIn.X
                    End If
                Case 2
                    If orientation = 0 Then
                        xOut = mvarBlockLength - centerIn.X
                        yOut = -centerIn.Z
                    Else
                        xOut = -centerIn.Z
                        yOut = mvarBlockLength - centerIn.X
                    End If
                Case 3
                    If orientation = 0 Then
                        xOut = mvarBlockLength - centerIn.X
                        yOut = mvarBlockWidth + centerIn.Z
                    Else
                        xOut = mvarBlockWidth + centerIn.Z
                        yOut = mvarBlockLength - centerIn.X
                    End If
            End Select

        ElseIf face = "D" Then
            ' Face D uses Z and Y. For example, width 40, height 50, Z -15 and Y -5 at position 0
            ' and orientation 0 give x = 25 and y = 45.
            Select Case position
                Case 0
                    If orientation = 0 Then
                        xOut = centerIn.Z + mvarBlockWidth
                        yOut = (centerIn.Y + mvarBlockHeight)
                    Else
                        xOut = centerIn.Y + mvarBlockHeight
                        yOut = centerIn.Z + mvarBlockWidth
                    End If
                Case 1
                    If orientation = 0 Then
                        xOut = centerIn.Z + mvarBlockWidth
                        yOut = -centerIn.Y
                    Else
                        xOut = -centerIn.Y
                        yOut = centerIn.Z + mvarBlockWidth
                    End If
                Case 2
                    If orientation = 0 Then
                        xOut = -centerIn.Z
                        yOut = -centerIn.Y
                    Else
                        xOut = -centerIn.Y
                        yOut = -centerIn.Z
                    End If
                Case 3
                    If orientation = 0 Then
                        xOut = -centerIn.Z
                        yOut = centerIn.Y + mvarBlockHeight
                    Else
                        xOut = centerIn.Y + mvarBlockHeight
                        yOut = -centerIn.Z
                    End If

            End Select

        ElseIf face = "E" Then
            ' Face E's position p gives the same result as face D's position 3 minus p, e.g. E
            ' position 0 matches D position 3.
            Select Case position
                Case 0
                    If orientation = 0 Then
                        xOut = -centerIn.Z
                        yOut = (centerIn.Y + mvarBlockHeight)
                    Else
                        xOut = (centerIn.Y) + mvarBlockHeight
                        yOut = -centerIn.Z
                    End If
                Case 1
                    If orientation = 0 Then
                        xOut = -centerIn.Z
                        yOut = -centerIn.Y
                    Else
                        xOut = -centerIn.Y
                        yOut = -centerIn.Z
                    End If
                Case 2
                    If orientation = 0 Then
                        xOut = centerIn.Z + mvarBlockWidth
                        yOut = -centerIn.Y
                    Else
                        xOut = -centerIn.Y
                        yOut = (centerIn.Z + mvarBlockWidth)
                    End If
                Case 3
                    If orientation = 0 Then
                        xOut = (centerIn.Z + mvarBlockWidth)
                        yOut = centerIn.Y + mvarBlockHeight
                    Else
                        xOut = centerIn.Y + mvarBlockHeight
                        yOut = centerIn.Z + mvarBlockWidth
                    End If

            End Select

        ElseIf face = "F" Then
            ' Face F's position p gives the same result as face B's position 3 minus p, e.g. F
            ' position 0 matches B position 3.
            Select Case position
                Case 0
                    If orientation = 0 Then
                        xOut = mvarBlockLength - centerIn.X
                        yOut = centerIn.Y + mvarBlockHeight
                    Else
                        xOut = centerIn.Y + mvarBlockHeight
                        yOut = mvarBlockLength - centerIn.X
                    End If

                Case 1
                    If orientation = 0 Then
                        xOut = mvarBlockLength - centerIn.X
                        yOut = -centerIn.Y
                    Else
                        xOut = -centerIn.Y
                        yOut = mvarBlockLength - centerIn.X
                    End If
                Case 2
                    If orientation = 0 Then
                        xOut = centerIn.X
                        yOut = -centerIn.Y
                    Else
                        xOut = -centerIn.Y
                        yOut = centerIn.X
                    End If
                Case 3
                    If orientation = 0 Then
                        xOut = centerIn.X
                        yOut = centerIn.Y + mvarBlockHeight
                    Else
                        xOut = centerIn.Y + mvarBlockHeight
                        yOut = centerIn.X
                    End If

            End Select
        End If
    End Sub
    ''' <summary>
    ''' Walks node's children depth first and appends one entry per child, filled from its Key,
    ''' Parent_Key and Text attributes, so a parent always comes before its descendants in trNode.
    ''' Each child grows the array by one slot and advances trIndex. The new entry therefore lands
    ''' in the last slot only when trIndex enters equal to UBound(trNode), e.g. an array sized 0 to
    ''' 0 with trIndex 0 grows to 0 to 1 and fills slot 1.
    ''' </summary>
    Private Function TraverseTree(ByRef node As Xml.XmlNode, ByRef trNode() As Net.NetTreeNode, ByRef trIndex As Short)
        ' An exception, such as a child missing one of the three attributes, ends only the loop of
        ' the call where it occurs. The slot already added keeps whatever it held, and the calling
        ' level carries on with its next sibling.
        Try
            Dim nodeList As Xml.XmlNodeList
            nodeList = node.ChildNodes
            Dim j As Short
            Dim currentNode As Xml.XmlNode
            Dim currentSize As Short
            For j = 0 To nodeList.Count - 1
                currentSize = UBound(trNode)
                ReDim Preserve trNode(currentSize + 1)
                trIndex = trIndex + 1
                trNode(trIndex).KeyValue = nodeList.Item(j).Attributes.GetNamedItem("Key").InnerText
                trNode(trIndex).ParentKey = nodeList.Item(j).Attributes.GetNamedItem("Parent_Key").InnerText
                trNode(trIndex).Text = nodeList.Item(j).Attributes.GetNamedItem("Text").InnerText
                currentNode = nodeList.Item(j)
                If currentNode.HasChildNodes Then
                    TraverseTree(currentNode, trNode, trIndex)
                End If
            Next
            nodeList = Nothing
            currentNode = Nothing
        Catch ex As Exception
        End Try
    End Function


End Class
