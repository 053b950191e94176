' Writes a comma-separated CAM chart for the manifold block. The chart has three header lines
' (name and timestamp, cavity count, block dimensions), followed by one row per cavity in
' CavityCollection order. CreateCAMChart classifies each cavity by its port application code. It
' then has GetPointWRTFace map the cavity centre into the 2D frame of its face, using the caller's
' position and orientation for that face, and formats diameters, depths and a chamfer flag at a
' precision chosen from the length unit. Both methods read the shared block width, height and
' length. TraverseTree separately flattens an XML tree into a NetTreeNode array by depth-first
' recursion.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Net.CadApplication
Imports Net.NetConversions
Imports Net.Xml
Imports Net.StringUtil
Imports Net.FileUtil
Imports Net.Math
Imports System.Math
Imports System.IO

Partial Public Class Manifold

	''' <summary>
	''' Each face (top A, front B, bottom C, left D, right E, back F) gets a position and
	''' orientation pair that is handed unchanged to GetPointWRTFace. The result is True only when
	''' no error number remains set after the file is closed.
	''' </summary>
	Function CreateCAMChart(ByRef fileName As String, ByRef orientationTop As Short, ByRef positionTop As Short, ByRef orientationFront As Short, _
							ByRef positionFront As Short, ByRef orientationBottom As Short, ByRef positionBottom As Short, ByRef orientationLeft As Short, _
							ByRef positionLeft As Short, ByRef orientationRight As Short, ByRef positionRight As Short, ByRef orientationBack As Short, _
							ByRef positionBack As Short) As Boolean
		' Under Resume Next a failing line is skipped and the next one runs, so a bad cavity can
		' still produce a partly filled row; success is decided only by checking Err at the end.
		On Error Resume Next
		Dim returnValue As Boolean = False
		Dim fw As StreamWriter = New StreamWriter(fileName)
		' Number of decimals used for every rounding below: 3 for inch, 2 for mm. Any other unit
		' leaves it at 0, so values round to whole numbers, e.g. 12.7 becomes 13.
		Dim unitConvFactor As Short
		If UCase(mvarLengthUnit) = "INCH" Then
			unitConvFactor = 3
		ElseIf UCase(mvarLengthUnit) = "MM" Then
			unitConvFactor = 2
		End If
		Dim delimitor As String = ","

		fw.WriteLine(mvarManifoldName & delimitor & CStr(Now))
		fw.WriteLine(CStr(CavityCollection.Count) & delimitor & "6")
		' Block dimensions are formatted with InvariantCulture, while the cavity values below go
		' through CStr.
		fw.WriteLine(Math.Round(CDbl(mvarBlockWidth), unitConvFactor).ToString(System.Globalization.CultureInfo.InvariantCulture) & delimitor & Math.Round(CDbl(mvarBlockHeight), unitConvFactor).ToString(System.Globalization.CultureInfo.InvariantCulture) & delimitor & Math.Round(CDbl(mvarBlockLength), unitConvFactor).ToString(System.Globalization.CultureInfo.InvariantCulture))

		Dim cavityObj As Cavity
		Dim cnt As Short = 1
		For Each cavityObj In CavityCollection

			Dim cavityType As String
			' Example: a BH cavity with pitch "1/2-13" and class "2B" gets type "1/2-13-2B"; a BH
			' cavity without a pitch, or any other code, gets "Drill".
			If UCase(cavityObj.PortApplicationName) = "CV" Or UCase(cavityObj.PortApplicationName) = "PORT" Then
				cavityType = cavityObj.CavityName
			ElseIf UCase(cavityObj.PortApplicationName) = "BH" And cavityObj.ThreadPitch1 <> "" Then
				cavityType = cavityObj.ThreadPitch1 & "-" & cavityObj.ThreadClass1
			Else
				cavityType = "Drill"
			End If

			' Only face letters A to F assign coordinates; each selects the matching
			' position/orientation pair from the arguments.
			Dim locX, locY As Double
			Select Case cavityObj.FaceLocation
				Case "A"
					GetPointWRTFace(cavityObj.CavityCenterBlockCord, locX, locY, cavityObj.FaceLocation, positionTop, orientationTop)
				Case "B"
					GetPointWRTFace(cavityObj.CavityCenterBlockCord, locX, locY, cavityObj.FaceLocation, positionFront, orientationFront)
				Case "C"
					GetPointWRTFace(cavityObj.CavityCenterBlockCord, locX, locY, cavityObj.FaceLocation, positionBottom, orientationBottom)
				Case "D"
					GetPointWRTFace(cavityObj.CavityCenterBlockCord, locX, locY, cavityObj.FaceLocation, positionLeft, orientationLeft)
				Case "E"
					GetPointWRTFace(cavityObj.CavityCenterBlockCord, locX, locY, cavityObj.FaceLocation, positionRight, orientationRight)
				Case "F"
					GetPointWRTFace(cavityObj.CavityCenterBlockCord, locX, locY, cavityObj.FaceLocation, positionBack, orientationBack)
			End Select
			Dim xoff As String
			' A zero coordinate is written as an empty field; otherwise, e.g. 12.34567 in inch
			' units becomes 12.346.
			If locX = 0 Then xoff = "" Else xoff = CStr(Math.Round(locX, unitConvFactor))
			Dim yoff As String
			If locY = 0 Then yoff = "" Else yoff = CStr(Math.Round(locY, unitConvFactor))

			Dim cornDia As String = ""
			Dim cornDepth As String = ""
			' And binds tighter than Or, so CV and PORT cavities always take this branch. BH takes
			' it only when it has a pitch and both Circle0Dia and Circle12Dia evaluate non-zero.
			If UCase(cavityObj.PortApplicationName) = "CV" Or UCase(cavityObj.PortApplicationName) = "PORT" Or UCase(cavityObj.PortApplicationName) = "BH" And cavityObj.ThreadPitch1 <> "" And EvaluateToDouble(cavityObj.Circle0Dia) <> 0 And EvaluateToDouble(cavityObj.Circle12Dia) <> 0 Then
				cornDia = cavityObj.Circle0Dia
				cornDepth = cavityObj.Circle0Depth
				If EvaluateToDouble(cornDia) = 0 Then cornDia = "" Else cornDia = CStr(Math.Round(EvaluateToDouble(cornDia), unitConvFactor))
				' A zero depth blanks the diameter too, so the two fields are either both filled
				' or both empty.
				If EvaluateToDouble(cornDepth) = 0 Then cornDia = "" : cornDepth = "" Else cornDepth = CStr(Math.Round(EvaluateToDouble(cornDepth), unitConvFactor))
			End If
			Dim bottomDia As String
			Dim bottomDepth As String
			' CV, PORT and BH use circle 12 for the bottom hole. DH and LP use circle 12 when it
			' is filled and otherwise fall back to circle 0.
			If UCase(cavityObj.PortApplicationName) = "CV" Or UCase(cavityObj.PortApplicationName) = "PORT" Or UCase(cavityObj.PortApplicationName) = "BH" Then
				bottomDia = cavityObj.Circle12Dia
				bottomDepth = cavityObj.Circle12Depth
			ElseIf UCase(cavityObj.PortApplicationName) = "DH" Or UCase(cavityObj.PortApplicationName) = "LP" Then
				If cavityObj.Circle12Dia <> "" Then
					bottomDia = cavityObj.Circle12Dia
					bottomDepth = cavityObj.Circle12Depth
				Else
					bottomDia = cavityObj.Circle0Dia
					bottomDepth = cavityObj.Circle0Depth
				End If
			End If
			If EvaluateToDouble(bottomDia) = 0 Then bottomDia = "" Else bottomDia = CStr(Math.Round(EvaluateToDouble(bottomDia), unitConvFactor))
			If EvaluateToDouble(bottomDepth) = 0 Then bottomDepth = "" Else bottomDepth = CStr(Math.Round(EvaluateToDouble(bottomDepth), unitConvFactor))

			' An angle of 89 or more counts as flat and gives "Yes". For other codes, a non-empty
			' Circle12Angle decides alone. For example, "60" gives "No" even if Circle0Angle is
			' 90. Only an empty Circle12Angle falls through to Circle0Angle.
			Dim keepChamfer As String
			If UCase(cavityObj.PortApplicationName) = "CV" Or UCase(cavityObj.PortApplicationName) = "PORT" Then
				If EvaluateToDouble(cavityObj.Circle12Angle) >= 89 Then
					keepChamfer = "Yes"
				ElseIf EvaluateToDouble(cavityObj.Circle12Angle) < 89 Then
					keepChamfer = "No"
				Else
					keepChamfer = "No"
				End If
			Else
				If EvaluateToDouble(cavityObj.Circle12Angle) >= 89 Then
					keepChamfer = "Yes"
				ElseIf cavityObj.Circle12Angle <> "" Then
					keepChamfer = "No"
				ElseIf EvaluateToDouble(cavityObj.Circle0Angle) >= 89 Then
					keepChamfer = "Yes"
				ElseIf EvaluateToDouble(cavityObj.Circle0Angle) < 89 Then
					keepChamfer = "No"
				Else
					keepChamfer = "No"
				End If
			End If

			Dim threadDepth As String = ""
			' Threaded cavities report the circle 0 depth as thread depth; unthreaded ones and
			' zero depths give an empty field.
			If cavityObj.ThreadPitch1 <> "" Then threadDepth = cavityObj.Circle0Depth
			If EvaluateToDouble(threadDepth) = 0 Then threadDepth = "" Else threadDepth = CStr(Math.Round(EvaluateToDouble(threadDepth), unitConvFactor))

			' Row fields: 1-based counter, machining ID, face letter, type, x, y, counterbore
			' diameter and depth, bottom diameter and depth, chamfer flag, thread depth.
			fw.WriteLine(cnt & delimitor & cavityObj.CavityIDMachining & delimitor & cavityObj.FaceLocation & delimitor & cavityType & delimitor & xoff & delimitor & yoff & _
				delimitor & cornDia & delimitor & cornDepth & delimitor & bottomDia & delimitor & bottomDepth & delimitor & keepChamfer & delimitor & threadDepth)
			cnt += 1
		Next
		fw.Close()

		' On failure the message is appended on a new line to any earlier StrErrorMessage text,
		' Err is cleared, and False is returned.
		If Err.Number <> 0 Then
			If StrErrorMessage <> "" Then
				StrErrorMessage &= vbCrLf & "Error occurred while creating CAM chart"
			Else
				StrErrorMessage = "Error occurred while creating CAM chart"
			End If
			Err.Clear()
		Else
			returnValue = True
		End If
		Return returnValue
	End Function
	''' <summary>
	''' Projects a cavity centre onto the 2D frame of its face. Position 0 to 3 picks which block
	''' corner is the origin by flipping axes against block length, width or height. Any non-zero
	''' orientation swaps x and y. A face or position outside the listed cases leaves xOut and yOut
	''' as the caller passed them.
	''' </summary>
	Private Sub GetPointWRTFace(ByRef centerIn As Cavity.CenterPoint, ByRef xOut As Double, ByRef yOut As Double, ByRef face As String, _
								ByRef position As Short, ByRef orientation As Short)
		'Purpose: This Function return 2D points in the same plane as the input 3D point.
		Select Case face
			' Faces A and C use X and Z. C repeats A's formulas with positions paired 0↔1 and 2↔3,
			' e.g. C position 0 equals A position 1.
			Case "A"
				Select Case position
					Case 0
						' Example: X=10, Z=-5 gives (10, 5) with orientation 0 and (5, 10)
						' otherwise.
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
							' Example: with block width 40 and Z=-5, y is 35.
							yOut = CDbl(mvarBlockWidth) + centerIn.Z
						Else
							xOut = CDbl(mvarBlockWidth) + centerIn.Z
							yOut = centerIn.X
						End If
					Case 2
						If orientation = 0 Then
							' With block length 100 and X=10, x is 90: measured from the opposite
							' end.
							xOut = CDbl(mvarBlockLength) - centerIn.X
							yOut = CDbl(mvarBlockWidth) + centerIn.Z
						Else
							xOut = CDbl(mvarBlockWidth) + centerIn.Z
							yOut = CDbl(mvarBlockLength) - centerIn.X
						End If
					Case 3
						If orientation = 0 Then
							xOut = CDbl(mvarBlockLength) - centerIn.X
							yOut = -centerIn.Z
						Else
							xOut = -centerIn.Z
							yOut = CDbl(mvarBlockLength) - centerIn.X
						End If
				End Select
			' Faces B and F use X and Y, with block height as the offset. F repeats B's formulas
			' with positions paired 0↔3 and 1↔2.
			Case "B"
				Select Case position
					Case 0
						If orientation = 0 Then
							xOut = centerIn.X
							yOut = centerIn.Y + CDbl(mvarBlockHeight)
						Else
							xOut = centerIn.Y + CDbl(mvarBlockHeight)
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
							xOut = CDbl(mvarBlockLength) - centerIn.X
							yOut = -centerIn.Y
						Else
							xOut = -centerIn.Y
							yOut = CDbl(mvarBlockLength) - centerIn.X
						End If
					Case 3
						If orientation = 0 Then
							xOut = CDbl(mvarBlockLength) - centerIn.X
							yOut = centerIn.Y + CDbl(mvarBlockHeight)
						Else
							xOut = centerIn.Y + CDbl(mvarBlockHeight)
							yOut = CDbl(mvarBlockLength) - centerIn.X
						End If
				End Select
			Case "C"
				Select Case position
					Case 0
						If orientation = 0 Then
							xOut = centerIn.X
							yOut = CDbl(mvarBlockWidth) + centerIn.Z
						Else
							xOut = CDbl(mvarBlockWidth) + centerIn.Z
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
							xOut = CDbl(mvarBlockLength) - centerIn.X
							yOut = -centerIn.Z
						Else
							xOut = -centerIn.Z
							yOut = CDbl(mvarBlockLength) - centerIn.X
						End If
					Case 3
						If orientation = 0 Then
							xOut = CDbl(mvarBlockLength) - centerIn.X
							yOut = CDbl(mvarBlockWidth) + centerIn.Z
						Else
							xOut = CDbl(mvarBlockWidth) + centerIn.Z
							yOut = CDbl(mvarBlockLength) - centerIn.X
						End If
				End Select
			' Faces D and E use Z and Y. E repeats D's formulas with positions paired 0↔3 and 1↔2.
			Case "D"
				Select Case position
					Case 0
						If orientation = 0 Then
							xOut = centerIn.Z + CDbl(mvarBlockWidth)
							yOut = centerIn.Y + CDbl(mvarBlockHeight)
						Else
							xOut = centerIn.Y + CDbl(mvarBlockHeight)
							yOut = centerIn.Z + CDbl(mvarBlockWidth)
						End If
					Case 1
						If orientation = 0 Then
							xOut = centerIn.Z + CDbl(mvarBlockWidth)
							yOut = -centerIn.Y
						Else
							xOut = -centerIn.Y
							yOut = centerIn.Z + CDbl(mvarBlockWidth)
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
							yOut = centerIn.Y + CDbl(mvarBlockHeight)
						Else
							xOut = centerIn.Y + CDbl(mvarBlockHeight)
							yOut = -centerIn.Z
						End If
				End Select
			Case "E"
				Select Case position
					Case 0
						If orientation = 0 Then
							xOut = -centerIn.Z
							yOut = centerIn.Y + CDbl(mvarBlockHeight)
						Else
							xOut = centerIn.Y + CDbl(mvarBlockHeight)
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
							xOut = centerIn.Z + CDbl(mvarBlockWidth)
							yOut = -centerIn.Y
						Else
							xOut = -centerIn.Y
							yOut = centerIn.Z + CDbl(mvarBlockWidth)
						End If
					Case 3
						If orientation = 0 Then
							xOut = centerIn.Z + CDbl(mvarBlockWidth)
							yOut = centerIn.Y + CDbl(mvarBlockHeight)
						Else
							xOut = centerIn.Y + CDbl(mvarBlockHeight)
							yOut = centerIn.Z + CDbl(mvarBlockWidth)
						End If
				End Select
			Case "F"
				Select Case position
					Case 0
						If orientation = 0 Then
							xOut = CDbl(mvarBlockLength) - centerIn.X
							yOut = centerIn.Y + CDbl(mvarBlockHeight)
						Else
							xOut = centerIn.Y + CDbl(mvarBlockHeight)
							yOut = CDbl(mvarBlockLength) - centerIn.X
						End If
					Case 1
						If orientation = 0 Then
							xOut = CDbl(mvarBlockLength) - centerIn.X
							yOut = -centerIn.Y
						Else
							xOut = -centerIn.Y
							yOut = CDbl(mvarBlockLength) - centerIn.X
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
							yOut = centerIn.Y + CDbl(mvarBlockHeight)
						Else
							xOut = centerIn.Y + CDbl(mvarBlockHeight)
							yOut = centerIn.X
						End If
				End Select
		End Select
	End Sub
   ''' <summary>
   ''' Appends every descendant of node to trNode in preorder, copying the Key, Parent_Key and Text
   ''' attributes. trNode must already exist, and trIndex must equal its upper bound on entry so
   ''' that each new slot and trIndex stay in step.
   ''' </summary>
   Private Function TraverseTree(ByRef node As XmlNode, ByRef trNode() As NetTreeNode, ByRef trIndex As Short)
      ' An exception, e.g. a child without attributes or without one of the three attributes,
      ' stops only the current level. The grown slot for that child stays partly filled, and the
      ' caller's loop continues with the next sibling.
      Try
         Dim childNodes As XmlNodeList = node.ChildNodes
         Dim tmpNode As XmlNode
         Dim tnCount As Short
         For tnCount = 0 To childNodes.Count - 1
            ' The array grows by exactly one slot per child, so after the call trIndex again
            ' equals the upper bound.
            Dim currIndex As Short = UBound(trNode) + 1
            ReDim Preserve trNode(currIndex)
            trIndex += 1
            trNode(trIndex).KeyValue = childNodes.Item(tnCount).Attributes.GetNamedItem("Key").InnerText
            trNode(trIndex).ParentKey = childNodes.Item(tnCount).Attributes.GetNamedItem("Parent_Key").InnerText
            trNode(trIndex).Text = childNodes.Item(tnCount).Attributes.GetNamedItem("Text").InnerText
            tmpNode = childNodes.Item(tnCount)
            If tmpNode.HasChildNodes Then
               ' trIndex is passed ByRef, so the children are numbered directly after their parent
               ' and the loop resumes after the whole subtree.
               TraverseTree(tmpNode, trNode, trIndex)
            End If
         Next
         childNodes = Nothing
         tmpNode = Nothing
      Catch ex As Exception

      End Try
   End Function
End Class
