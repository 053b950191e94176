' Assigns a drill-hole connection diameter to every cavity port of the manifold, and also holds
' helpers for cross pilot connections, text-to-number parsing, point-to-line distance and placing
' stamping text. The hole-size path begins at AssignConnectionHoleSize, which runs the passes in a
' fixed order. Pilot and drain ports get the small default size first. Valve ports are then
' clamped to their net's external port size. After that, known sizes are spread alternately across
' cavities and across nets until every port on a net has a size. Last, ports without a net are
' filled, and undersized valve ports are raised toward sizes found on external ports. Every pass
' reads and writes the same per-port connection sizes, stored as strings and read back through
' EvaluateToDouble, so each pass only fills what the earlier ones left at zero, except where a
' pass overwrites on purpose.
Option Strict Off
Option Explicit On


Imports System.Math
Imports Microsoft.VisualBasic.FileIO
Imports VB = Microsoft.VisualBasic

Partial Public Class Manifold
	
	''' <summary>
	''' Entry point; the order matters because later passes only fill ports whose size is still
	''' zero, so whatever the first passes write is treated as fixed.
	''' </summary>
	Public Sub AssignConnectionHoleSize()
		
		Dim Loopcounter As Integer
		Dim ConnectionHoleSizeAssigned As Boolean
		
		' Pilot and drain ports go first; the net and cavity passes skip them, so they would
		' otherwise stay unset.
		ApplySmallConnection()                      'Connect Small holes
		
		' reduce external port diameter by assigning valve port diameter
		AssignExtPortConDiaToValvePorts()
		
		' Spreads each cavity's largest known size to its unset ports before any net-wide pass
		' runs.
		ApplyCavityConnectionSize()                 'Apply connection size
		
		' Each pass can unlock new sizes for the other: a net pass fills a cavity port, which lets
		' the cavity pass fill its siblings on other nets, and so on.
		Loopcounter = 0
		Do While ConnectionHoleSizeAssigned = False
			
			ApplyNetConnectionSize()
			' This result is overwritten two lines below, so only the check after the cavity pass
			' decides whether the loop ends.
			ConnectionHoleSizeAssigned = AssignConnectionHoleSizeCompleted()
			ApplyCavityConnectionSize()
			ConnectionHoleSizeAssigned = AssignConnectionHoleSizeCompleted()
			Loopcounter = Loopcounter + 1
			' Hard stop after 100 rounds, in case some netted port can never receive a size (for
			' example when both its port diameter and MaxCircle12Dia evaluate to 0).
			If Loopcounter = 100 Then
				ConnectionHoleSizeAssigned = True
			End If
			
		Loop 
		' Runs after the loop because AssignConnectionHoleSizeCompleted ignores ports with a blank
		' net name.
		ApplyNoNetConnectionHoleSize()              ' assign connection size to ports without a net
		' reduce external port diameter by assigning valve port diameter
		UpdateCVPortsWithNetConnectionSize()
	End Sub
	
	''' <summary>
	''' For each net that has an external port size, clamps the size of every valve ("CV") port on
	''' that net to that value. This overwrites whatever those ports already had. Single-port "DH"
	''' footprint cavities are clamped the same way, but only while their size is still unset.
	''' </summary>
	Private Sub AssignExtPortConDiaToValvePorts()
		Dim nItem As Integer
		Dim Cav As Cavity
		Dim strNetName As String
		Dim dExtPortConSize As Double
		Dim nItem_Port As Integer
		Dim nItem_CP As Integer
		Dim dPortConHoleSize As Double
		Dim dPortDia As Double
		Dim dCVConnectionSize As Double
		
		For nItem = 1 To NumberOfNets
			'' get external port net name
			strNetName = GetNet(CShort(nItem)).NetName
			'' get external port con diameter
			dExtPortConSize = GetNetExtPortConSizeForNet(strNetName)
			
			' A result of 0 means the net has no external port with a size, so its valve ports are
			' left for the later passes.
			If dExtPortConSize > 0 Then
				' update connection diameter of all cavity  ports of same net as external port net name
				' if cav diameter > ext port connection diameter
				For nItem_CP = 1 To NumberOfCavities
					Cav = GetCavity(CShort(nItem_CP))
					If  Cav.CavityType = "CV" Then
						'' update port connection sizse for all CV cavities
						For nItem_Port = 1 To Cav.NumberOfPorts
							If Cav.GetPortNetName(CShort(nItem_Port)) = strNetName Then
								If Not Cav.GetIsPilotPort(CShort(nItem_Port)) And Not Cav.GetIsDrainPort(CShort(nItem_Port)) Then
									
									' A port diameter of 0 falls back to the cavity's
									' MaxCircle12Dia; the same fallback is used throughout this
									' file.
									dPortDia = EvaluateToDouble(Cav.GetPortDia(CShort(nItem_Port)))
									If dPortDia = 0 Then
										dPortDia = EvaluateToDouble(Cav.MaxCircle12Dia)
									End If
									' The smaller of the two values wins. For example, an external
									' size of 10 with a port diameter of 8 gives 8, while an
									' external size of 6 gives 6. UseMaxPortDiameter always takes
									' the port diameter.
									If Cav.UseMaxPortDiameter = False Then
										' check connection diam > cv slot width or diameter
										If dExtPortConSize < dPortDia Then
											Cav.SetPortConnHoleSize(CShort(nItem_Port), CStr(dExtPortConSize))
										Else
											Cav.SetPortConnHoleSize(CShort(nItem_Port), CStr(dPortDia))
										End If
									Else
										Cav.SetPortConnHoleSize(CShort(nItem_Port), CStr(dPortDia))
									End If
								End If
							End If
						Next
					ElseIf Cav.IsFootPrint AndAlso (Cav.CavityType = "DH" And Cav.GetPortNetName(1) = strNetName) Then
								dPortConHoleSize = Cav.GetPortConnHoleSize(1)
								' Below 0.001 counts as unset here, so sizes written earlier are
								' kept.
								If dPortConHoleSize < 0.001 And Not Cav.GetIsPilotPort(1) And Not Cav.GetIsDrainPort(1) Then
									dPortDia = EvaluateToDouble(Cav.MaxCircle12Dia)
									If Cav.UseMaxPortDiameter = False Then
										' check connection diam > cv slot width or diameter
										If dExtPortConSize < dPortDia Then
											Cav.SetPortConnHoleSize(1, CStr(dExtPortConSize))
										Else
											Cav.SetPortConnHoleSize(1, CStr(dPortDia))
										End If
									Else
										Cav.SetPortConnHoleSize(1, CStr(dPortDia))
									End If
								End If
					End If
					Cav = Nothing
				Next
				
			End If
			
		Next
	End Sub
	
	''' <summary>
	''' Returns the largest port-1 connection size among external ports on the net, passed through
	''' GetNearestDrillDiameter. External ports are "PORT" cavities and footprint cavities with
	''' exactly one active cavity in their footprint. Pilot and drain ports are ignored. If none
	''' qualify, the value 0 is passed on.
	''' </summary>
	Private Function GetNetExtPortConSizeForNet(ByRef strNetName As String) As Double
		Dim nPortItem As Short
		Dim Cav As Cavity
		Dim dMaxConDiameter As Double
		Dim bExtPort As Boolean
		
		dMaxConDiameter = 0
		For nPortItem = 1 To NumberOfCavities
			Cav = GetCavity(nPortItem)
			If Cav.GetPortNetName(1) = strNetName Then
				bExtPort = False
				If Cav.CavityType.ToUpper = "PORT" Then
					bExtPort = True
				ElseIf Cav.IsFootPrint AndAlso NumberOfActiveCavitiesInFootprint(Cav.FootPrintID) = 1 Then
					bExtPort = True
				End If
				If bExtPort Then
					If Cav.GetIsDrainPort(1) = False And Cav.GetIsPilotPort(1) = False Then
						If EvaluateToDouble(Cav.GetPortConnHoleSize(1)) > dMaxConDiameter Then
							dMaxConDiameter = EvaluateToDouble(Cav.GetPortConnHoleSize(1))
						End If
					End If
				End If
			End If
			Cav = Nothing
		Next
		GetNetExtPortConSizeForNet = GetNearestDrillDiameter(dMaxConDiameter)
	End Function
	
	''' <summary>
	''' Final pass that raises valve port sizes still below 67% of their port diameter. The new size
	''' is taken from the external port sizes, or from the net size, and is never allowed to go more
	''' than 10% past the port diameter.
	''' </summary>
	Private Sub UpdateCVPortsWithNetConnectionSize()
		Dim nNoOfExtPorts As Integer
		Dim nIndex As Short
		Dim nPortIndex As Short
		Dim nItem As Short
		Dim dNetHoleSize As Double
		Dim dPortDia As Double
		Dim dClpExtPort As Double
		Dim dMinLimittoClip As Double
		Dim colNets As New Collection
		Dim colConnectionSize As New Collection
		Dim colNetCountForEachNet As New Collection
		Dim colExternalPort As New Collection
		Dim nKeynumber As Integer
		Dim nKeyvalue As Integer
		Dim nNetCount As Integer
		Dim Cav As Cavity
		Dim colForcedCavity As Boolean
		Dim strNetName As String
		
		' get colnet of CV ports with same net and con hole dia < 0.67 of port dia
		For nIndex = 1 To NumberOfCavities
			Cav = GetCavity(nIndex)
			If Cav.CavityType = "CV" Then
				dPortDia = GetMaxCavityConnectionDiameter(Cav)
				' check cav port con size
				For nPortIndex = 1 To Cav.NumberOfPorts
					If Not Cav.GetIsDrainPort(nPortIndex) And Not Cav.GetIsPilotPort(nPortIndex) Then
						dPortDia = EvaluateToDouble(Cav.GetPortDia(nPortIndex))
						If dPortDia = 0 Then
							dPortDia = EvaluateToDouble(Cav.MaxCircle12Dia)
						End If
						dClpExtPort = EvaluateToDouble(Cav.GetPortConnHoleSize(nPortIndex))
						
						' For example, with a port diameter of 10 the limit is 6.7, so a size of 5
						' marks both the cavity and the port's net for the second phase.
						If dClpExtPort < dPortDia * 0.67 Then
							If Not colNets.Contains(Cav.CavityID) Then
								colNets.Add(Cav, CStr(Cav.CavityID))
							End If
							If Not colConnectionSize.Contains("Key" & Cav.GetPortNetName(nPortIndex)) Then
								colConnectionSize.Add(Cav.GetPortNetName(nPortIndex), "Key" & Cav.GetPortNetName(nPortIndex))
							End If
						End If
						
						' Counts the non-pilot, non-drain CV ports on each net. Collection items
						' cannot be replaced in place, so the count is removed and added again.
						If Not colNetCountForEachNet.Contains("Key" & Cav.GetPortNetName(nPortIndex)) Then
							colNetCountForEachNet.Add(1, "Key" & Cav.GetPortNetName(nPortIndex))
						Else
							nKeyvalue = colNetCountForEachNet.Item("Key" & Cav.GetPortNetName(nPortIndex))
							colNetCountForEachNet.Remove("Key" & Cav.GetPortNetName(nPortIndex))
							colNetCountForEachNet.Add(nKeyvalue + 1, "Key" & Cav.GetPortNetName(nPortIndex))
						End If
						
					End If
				Next
			ElseIf Cav.CavityType.ToUpper = "PORT" Then
				colExternalPort.Add(Cav)
			ElseIf Cav.IsFootPrint And Cav.CavityType.ToUpper = "DH" And NumberOfActiveCavitiesInFootprint(Cav.FootPrintID) = 1 Then
				colExternalPort.Add(Cav)
			End If
			Cav = Nothing
		Next
		
		colForcedCavity = False
		
		nNoOfExtPorts = colNets.Count
		If nNoOfExtPorts > 0 Then
			For nItem = 1 To colConnectionSize.Count
				
				strNetName = colConnectionSize.Item(nItem)
				nKeynumber = colNetCountForEachNet.Item("Key" & strNetName)
				' Only nets shared by more than one CV port are adjusted.
				If nKeynumber > 1 Then
					dNetHoleSize = GetNetHoleSize(strNetName)
					If dNetHoleSize > 0 Then
						For nIndex = 1 To nNoOfExtPorts
							Cav = colNets.Item(nIndex)
							'check cavity port diameter
							For nPortIndex = 1 To Cav.NumberOfPorts
								If Cav.GetPortNetName(nPortIndex) = strNetName Then
									If Not Cav.GetIsDrainPort(nPortIndex) And Not Cav.GetIsPilotPort(nPortIndex) Then
										dPortDia = EvaluateToDouble(Cav.GetPortDia(nPortIndex))
										If dPortDia = 0 Then
											dPortDia = EvaluateToDouble(Cav.MaxCircle12Dia)
										End If
										' check if cav port connection hole size is less than cav port dia
										dClpExtPort = EvaluateToDouble(Cav.GetPortConnHoleSize(nPortIndex))
										dMinLimittoClip = dPortDia * 0.67
										If dClpExtPort < dMinLimittoClip Then
											Dim dConDia As Double
											' This is the smallest external port size that is more
											' than 10% above the current size; if there is none,
											' it is the current size itself.
											dConDia = GetNextConDiameterFromPorts(colExternalPort, dClpExtPort)
											' The port already matches the net size. It moves up
											' to the next external size, or is capped at the port
											' diameter when that size is at most 10% too big. For
											' example, with a port diameter of 10 and a current
											' size of 5: an external size of 8 is set as 8, 10.5
											' becomes 10, and 12 leaves the port unchanged.
											If System.Math.Abs(dClpExtPort - dNetHoleSize) <= 0.001 Then
												'if cav port connection diameter = net diameter then
												'verify with port diameter
												' get next connection size below net hole size has been done
												' if this > cav port diameter then ignore series
												If dConDia > dPortDia Then
													If dConDia <= dPortDia * 1.1 Then
														Cav.SetPortConnHoleSize(nPortIndex, CStr(dPortDia))
													End If
												Else
													If dConDia > dClpExtPort Then
														Cav.SetPortConnHoleSize(nPortIndex, CStr(dConDia))
													End If
												End If
											ElseIf dConDia >= dMinLimittoClip Then
												'if cav port connection hole size < net hole size
												'if > port dia then ignore series
												If dConDia > dPortDia Then
													If dConDia <= dPortDia * 1.1 Then
														Cav.SetPortConnHoleSize(nPortIndex, CStr(dPortDia))
													End If
												Else
													Cav.SetPortConnHoleSize(nPortIndex, CStr(dConDia))
												End If
											ElseIf Abs(dNetHoleSize - dConDia) < 0.001 Then
												Cav.SetPortConnHoleSize(nPortIndex, CStr(dConDia))
											ElseIf dNetHoleSize > dPortDia Then
												If dNetHoleSize <= dPortDia * 1.1 Then
													Cav.SetPortConnHoleSize(nPortIndex, CStr(dPortDia))
												End If
											Else
												Cav.SetPortConnHoleSize(nPortIndex, CStr(dNetHoleSize))
											End If
											
										End If
									End If
								End If
							Next
						Next
					End If
				End If
			Next
		End If
	End Sub
	
	'this function returns  the nearest con hole size < given hole size for
	'all external ports in a collection
	Private Function GetNextConDiameterFromPorts(ByVal ExternalPorts As Collection, ByVal MinSize As Double) As Double
		Dim nItem As Integer
		Dim Cav As Cavity
		
		GetNextConDiameterFromPorts = 0
		For nItem = 1 To ExternalPorts.Count
			Cav = ExternalPorts.Item(nItem)
			If Cav.GetPortConnHoleSize(1) > MinSize * 1.1 Then
				If GetNextConDiameterFromPorts < 0.001 Then
					GetNextConDiameterFromPorts = Cav.GetPortConnHoleSize(1)
				ElseIf Cav.GetPortConnHoleSize(1) < GetNextConDiameterFromPorts Then
					GetNextConDiameterFromPorts = Cav.GetPortConnHoleSize(1)
				End If
			End If
		Next
		' With no candidate found, the result is MinSize, which callers read as "no larger size
		' available".
		If GetNextConDiameterFromPorts < 0.001 Then
			GetNextConDiameterFromPorts = MinSize
		End If
	End Function
	
	''' <summary>
	''' Largest connection size over all ports, including pilot and drain ports; stored strings are
	''' converted implicitly under Option Strict Off.
	''' </summary>
	Private Function GetMaxCavityConnectionDiameter(ByVal oCavity As Cavity) As Double
		Dim nItem As Integer
		
		GetMaxCavityConnectionDiameter = 0
		For nItem = 1 To oCavity.NumberOfPorts
			If GetMaxCavityConnectionDiameter < oCavity.GetPortConnHoleSize(CShort(nItem)) Then
				GetMaxCavityConnectionDiameter = oCavity.GetPortConnHoleSize(CShort(nItem))
			End If
		Next
	End Function
	
	''' <summary>
	''' Gives every pilot and drain port the small connection size in Property1, but never more than
	''' the port diameter.
	''' </summary>
	Private Sub ApplySmallConnection()
		Dim nItem As Short
		Dim nPortItem As Short
		Dim dMinPortDia As Double
		Dim Cav As Cavity
		
		' An unset or tiny Property1 defaults to 0.125 in inch units and to 3 in any other unit. A
		' negative value also takes the default, so Property1 is positive from here on.
		If EvaluateToDouble(Property1) < 0.001 Then
			If LengthUnit.ToUpper = "INCH" Then
				Property1 = 0.125
			Else
				Property1 = 3
			End If
		End If
		For nItem = 1 To NumberOfCavities
			Cav = GetCavity(nItem)
			For nPortItem = 1 To Cav.NumberOfPorts
				If Cav.GetIsDrainPort(nPortItem) Or Cav.GetIsPilotPort(nPortItem) Then
					dMinPortDia = EvaluateToDouble(Cav.GetPortDia(nPortItem))
					If dMinPortDia = 0 Then
						dMinPortDia = EvaluateToDouble(Cav.MaxCircle12Dia)
					End If
					' When Property1 fits inside the port, it overwrites any existing size. For
					' example, in inch units a port diameter of 0.25 gets 0.125. When it does not
					' fit, the port diameter is used, and only if the port is unset; a 0.1 port
					' gets 0.1.
					If EvaluateToDouble(Property1) < dMinPortDia Then
						If EvaluateToDouble(Property1) > 0 Then
							Cav.SetPortConnHoleSize(nPortItem, Property1)
						Else
							If EvaluateToDouble(Cav.GetPortConnHoleSize(nPortItem)) = 0 Then
								Cav.SetPortConnHoleSize(nPortItem, CStr(dMinPortDia))
							End If
						End If
					Else
						If EvaluateToDouble(Cav.GetPortConnHoleSize(nPortItem)) = 0 Then
							Cav.SetPortConnHoleSize(nPortItem, CStr(dMinPortDia))
						End If
					End If
				End If
			Next
			Cav = Nothing
		Next
	End Sub
	
	''' <summary>
	''' Fills unset ports whose net name is blank, including pilot and drain ports, with their port
	''' diameter.
	''' </summary>
	Private Sub ApplyNoNetConnectionHoleSize()
		Dim nItem As Short
		Dim nPortitem As Short
		Dim dMinPortDia As Double
		Dim Cav As Cavity
		
		For nItem = 1 To NumberOfCavities
			Cav = GetCavity(nItem)
			For nPortitem = 1 To Cav.NumberOfPorts
				If Trim(Cav.GetPortNetName(nPortitem)) = "" Then
					dMinPortDia = EvaluateToDouble(Cav.GetPortDia(nPortitem))
					If dMinPortDia = 0 Then
						dMinPortDia = EvaluateToDouble(Cav.MaxCircle12Dia)
					End If
					If EvaluateToDouble(Cav.GetPortConnHoleSize(nPortitem)) = 0 Then
						Cav.SetPortConnHoleSize(nPortitem, CStr(dMinPortDia))
					End If
				End If
			Next
			Cav = Nothing
		Next
	End Sub
	
	''' <summary>
	''' For each net that already has a size somewhere, fills every unset non-pilot, non-drain port
	''' on that net. It uses the net size when that is smaller than the port diameter, and otherwise
	''' the port diameter.
	''' </summary>
	Private Sub ApplyNetConnectionSize()
		Dim nItem As Short
		Dim nPortitem As Short
		Dim nNetItem As Short
		Dim dNetHoleSize As Double
		Dim Cav As Cavity
		Dim strNetName As String
		Dim dMinPortDia As Double
		
		For nNetItem = 1 To NumberOfNets
			strNetName = GetNet(CShort(nNetItem)).NetName
			' Computed once per net before filling, so sizes written in this loop do not affect
			' other ports of the same net until the next round.
			dNetHoleSize = GetNetHoleSize(strNetName)
			If dNetHoleSize > 0 Then
				For nItem = 1 To NumberOfCavities
					Cav = GetCavity(nItem)
					For nPortitem = 1 To Cav.NumberOfPorts
						If Cav.GetPortNetName(nPortitem) = strNetName Then
							If EvaluateToDouble(Cav.GetPortConnHoleSize(nPortitem)) = 0 Then
								If Cav.GetIsDrainPort(nPortitem) = False And Cav.GetIsPilotPort(nPortitem) = False Then
									dMinPortDia = EvaluateToDouble(Cav.GetPortDia(nPortitem))
									If dMinPortDia = 0 Then
										dMinPortDia = EvaluateToDouble(Cav.MaxCircle12Dia)
									End If
									' UseMaxPortDiameter forces the port diameter even when the
									' net size is smaller.
									If dNetHoleSize < dMinPortDia And Cav.UseMaxPortDiameter = False Then
										Cav.SetPortConnHoleSize(nPortitem, CStr(dNetHoleSize))
									Else
										Cav.SetPortConnHoleSize(nPortitem, CStr(dMinPortDia))
									End If
								End If
							End If
						End If
					Next
					Cav = Nothing
				Next
			End If
		Next
	End Sub
	
	''' <summary>
	''' Largest positive size over non-pilot, non-drain ports on the net, across all cavities,
	''' passed through GetNearestDrillDiameter. The running maximum starts at the default value 0.
	''' </summary>
	Private Function GetNetHoleSize(ByRef strNetName As String) As Double
		Dim nItem As Short
		Dim dNetHoleSize As Double
		Dim nPortItem As Short
		Dim Cav As Cavity
		
		For nItem = 1 To NumberOfCavities
			Cav = GetCavity(nItem)
			For nPortItem = 1 To Cav.NumberOfPorts
				If Cav.GetPortNetName(nPortItem) = strNetName Then
					If Cav.GetIsDrainPort(nPortItem) = False And Cav.GetIsPilotPort(nPortItem) = False Then
						If EvaluateToDouble(Cav.GetPortConnHoleSize(nPortItem)) > 0 Then
							If EvaluateToDouble(Cav.GetPortConnHoleSize(nPortItem)) > dNetHoleSize Then
								dNetHoleSize = EvaluateToDouble(Cav.GetPortConnHoleSize(nPortItem))
							End If
						End If
					End If
				End If
			Next
			Cav = Nothing
		Next
		GetNetHoleSize = GetNearestDrillDiameter(dNetHoleSize)
	End Function
	
	''' <summary>
	''' Within each cavity, copies its largest known size to its unset non-pilot, non-drain ports,
	''' capped by each port's diameter as in ApplyNetConnectionSize.
	''' </summary>
	Private Sub ApplyCavityConnectionSize()
		Dim nItem As Short
		Dim nPortitem As Short
		Dim dMinPortDia As Double
		Dim dCavHoleSize As Double
		Dim Cav As Cavity
		
		For nItem = 1 To NumberOfCavities
			Cav = GetCavity(nItem)
			dCavHoleSize = GetCavityHoleSize(Cav)
			If dCavHoleSize > 0 Then
				For nPortitem = 1 To Cav.NumberOfPorts
					If EvaluateToDouble(Cav.GetPortConnHoleSize(nPortitem)) = 0 Then
						If Cav.GetIsDrainPort(nPortitem) = False And Cav.GetIsPilotPort(nPortitem) = False Then
							dMinPortDia = EvaluateToDouble(Cav.GetPortDia(nPortitem))
							If dMinPortDia = 0 Then
								dMinPortDia = EvaluateToDouble(Cav.MaxCircle12Dia)
							End If
							If dCavHoleSize < dMinPortDia And Cav.UseMaxPortDiameter = False Then
								Cav.SetPortConnHoleSize(nPortitem, CStr(dCavHoleSize))
							Else
								Cav.SetPortConnHoleSize(nPortitem, CStr(dMinPortDia))
							End If
						End If
					End If
				Next
			End If
			Cav = Nothing
		Next
	End Sub
	
	''' <summary>
	''' Same maximum as GetNetHoleSize but limited to one cavity, and returned without drill
	''' rounding.
	''' </summary>
	Private Function GetCavityHoleSize(ByRef oCav As Cavity) As Double
		Dim nPortitem As Short
		Dim dHoleSize As Double
		
		dHoleSize = 0
		For nPortitem = 1 To oCav.NumberOfPorts
			If Not oCav.GetIsDrainPort(nPortitem) And Not oCav.GetIsPilotPort(nPortitem) Then
				If EvaluateToDouble(oCav.GetPortConnHoleSize(nPortitem)) > 0 Then
					If EvaluateToDouble(oCav.GetPortConnHoleSize(nPortitem)) > dHoleSize Then
						dHoleSize = EvaluateToDouble(oCav.GetPortConnHoleSize(nPortitem))
					End If
				End If
			End If
		Next
		GetCavityHoleSize = dHoleSize
	End Function
	
	''' <summary>
	''' True only when no port with a non-blank net name still has a size of 0; pilot and drain
	''' ports are included, unlike in the filling passes.
	''' </summary>
	Private Function AssignConnectionHoleSizeCompleted() As Boolean
		Dim nItem As Short
		Dim nPortitem As Short
		Dim Cav As Cavity
		
		AssignConnectionHoleSizeCompleted = True
		For nItem = 1 To NumberOfCavities
			Cav = GetCavity(nItem)
			For nPortitem = 1 To Cav.NumberOfPorts
				If EvaluateToDouble(Cav.GetPortConnHoleSize(nPortitem)) = 0 And Trim(Cav.GetPortNetName(nPortitem)) <> "" Then
					AssignConnectionHoleSizeCompleted = False
					Exit Function
				End If
			Next
			Cav = Nothing
		Next
	End Function
	
	''' <summary>
	''' Ignores Nothing and creates the collection on first use.
	''' </summary>
	Public Sub AddCrossPilotConnection(ByVal objCrossPilotConn As CrossPilotConnection)
		If Not objCrossPilotConn Is Nothing Then
			If collCrossPilotConnections Is Nothing Then collCrossPilotConnections = New Collection
			collCrossPilotConnections.Add(objCrossPilotConn)
		End If
	End Sub
	
	''' <summary>
	''' The index is 1-based. An out-of-range index appends "Invalid Index" to StrErrorMessage, on a
	''' new line when a message already exists. If the collection was never created, reading Count
	''' raises an exception, which the empty Catch absorbs with no message.
	''' </summary>
	Public Sub RemoveCrossPilotConnection(ByVal index As Integer)
		Dim e As Exception
		
		Try
			If index <= 0 Or index > collCrossPilotConnections.Count Then
				If StrErrorMessage <> "" Then
					StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & index
				Else
					StrErrorMessage = "Invalid Index " & index
				End If
				Exit Sub
			End If
			
			collCrossPilotConnections.Remove(index)
		Catch e
		End Try
	End Sub
	
	''' <summary>
	''' Does nothing when no connection has been added yet.
	''' </summary>
	Public Sub RemoveAllCrossPilotConnections()
		If Not collCrossPilotConnections Is Nothing Then
			collCrossPilotConnections.Clear()
		End If
	End Sub
	
	Public Function GetNumberofCrossPilotConnections() As Integer
		If collCrossPilotConnections Is Nothing Then
			GetNumberofCrossPilotConnections = 0
		Else
			GetNumberofCrossPilotConnections = collCrossPilotConnections.Count
		End If
	End Function
	
	''' <summary>
	''' Uses the same index check and message as RemoveCrossPilotConnection, and returns Nothing for
	''' an invalid index.
	''' </summary>
	Public Function GetCrossPilotConnection(ByVal index As Integer) As CrossPilotConnection
		Dim e As Exception
		
		Try
			If index <= 0 Or index > collCrossPilotConnections.Count Then
				If StrErrorMessage <> "" Then
					StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid Index " & index
				Else
					StrErrorMessage = "Invalid Index " & index
				End If
				GetCrossPilotConnection = Nothing
				Exit Function
			End If
			
			GetCrossPilotConnection = collCrossPilotConnections.Item(index)
		Catch e
		End Try
	End Function
	
	''' <summary>
	''' Parses a diameter string into a number. It accepts a plain number, a fraction such as "3/8"
	''' (0.375), or a whole number with a hyphen and a fraction, such as "1-1/2" computed as
	''' (1*2+1)/2 = 1.5. Empty or unmatched text gives 0.
	''' </summary>
	Public Function EvaluateToDouble(ByVal CDia As String) As Double
		Dim StrNo As String
		Dim strNumerator As String
		Dim strDenominator As String
		Dim strStart As String
		
		StrNo = Trim(CDia)
		
		If StrNo = "" Then
			EvaluateToDouble = 0
			Exit Function
		ElseIf IsNumeric(StrNo) Then
			EvaluateToDouble = StrNo
			Exit Function
		Else
			Dim TempArr() As String = Split(StrNo, "-")
			' Exactly one hyphen means the mixed-number form. Text like "-1/2" splits into an
			' empty part and "1/2", neither numeric, so it gives 0.
			If UBound(TempArr) = 1 Then
				If (IsNumeric(TempArr(0)) = False) And (IsNumeric(TempArr(1)) = False) Then
					EvaluateToDouble = 0
					Exit Function
				ElseIf (IsNumeric(TempArr(0)) = True) And (IsNumeric(TempArr(1)) = False) Then
					strStart = Trim(TempArr(0))
					TempArr = Split(TempArr(1), "/")
					If UBound(TempArr) = 1 Then
						If (IsNumeric(TempArr(0)) = True) And (IsNumeric(TempArr(1)) = True) Then
							strNumerator = Trim(TempArr(0))
							strDenominator = Trim(TempArr(1))
							EvaluateToDouble = ((CDbl(strStart) * CDbl(strDenominator)) + CDbl(strNumerator)) / CDbl(strDenominator)
						Else
							EvaluateToDouble = 0
						End If
					Else
						EvaluateToDouble = 0
					End If
					
				ElseIf (IsNumeric(TempArr(0)) = False) And (IsNumeric(TempArr(1)) = True) Then
					EvaluateToDouble = 0
				ElseIf (IsNumeric(TempArr(0)) = True) And (IsNumeric(TempArr(1)) = True) Then
					EvaluateToDouble = 0
				End If
			Else
				' No single hyphen, so only a plain fraction is tried. A zero denominator is not
				' checked, so "1/0" divides by zero in Double arithmetic.
				TempArr = Split(StrNo, "/")
				If UBound(TempArr) = 1 Then
					If (IsNumeric(TempArr(0)) = True) And (IsNumeric(TempArr(1)) = True) Then
						strNumerator = Trim(TempArr(0))
						strDenominator = Trim(TempArr(1))
						EvaluateToDouble = CDbl(strNumerator) / CDbl(strDenominator)
					Else
						EvaluateToDouble = 0
						Exit Function
					End If
				Else
					EvaluateToDouble = 0
					Exit Function
				End If
			End If
		End If
	End Function
	
	''' <summary>
	''' Returns the Double unchanged, boxed as Object; no string formatting happens here.
	''' </summary>
	Public Function EvaluateToString(ByVal value As Double) As Object
		EvaluateToString = value
	End Function
	
	Public Property AutoRelocateStampings() As Boolean
		Get
			AutoRelocateStampings = mvarAutoRelocateStampings
		End Get
		Set(ByVal Value As Boolean)
			mvarAutoRelocateStampings = Value
		End Set
	End Property
	
	''' <summary>
	''' Perpendicular distance from point P to the infinite line through S and E: the absolute cross
	''' product divided by the length of S to E. For example, P(0,1) with S(0,0) and E(2,0) gives a
	''' = -2, b = 2, result 1. If S equals E, then b is 0 and the result is not a finite number.
	''' </summary>
	Public Function DistanceFromPointToLine(ByVal Px As Double, ByVal Py As Double, ByVal Sx As Double, ByVal Sy As Double, ByVal Ex As Double, ByVal Ey As Double) As Double
		Dim a As Double
		Dim b As Double
		Dim c As Double
		
		a = (Ex - Sx) * (Sy - Py) - (Sx - Px) * (Ey - Sy)
		b = Sqrt((Ex - Sx) * (Ex - Sx) + (Ey - Sy) * (Ey - Sy))
		c = Abs(a / b)
		
		DistanceFromPointToLine = c
	End Function
	
	''' <summary>
	''' For each emboss text attached to a cavity that can be found, sets the text origin to the Dx,
	''' Dy and Dz values held after FindStampingTextLocation. The offsets are reset to 0 first so
	''' values from the previous text do not carry over. Texts with no matching cavity keep their
	''' origin.
	''' </summary>
	Public Sub PlaceStampingTextWRTCavity()
		Dim oText As EmbossText
		Dim j As Integer
		Dim TextHeight As Double
		Dim TextLen As Double
		Dim Cav As Cavity
		Dim Dx As Double
		Dim Dy As Double
		Dim Dz As Double
		
		For j = 1 To NoOfEmbossTexts
			oText = GetEmbossText(CShort(j))
			TextHeight = CDbl(oText.TextHeight)
			TextLen = CDbl(oText.TextHeight) * oText.Text.Length
			Cav = GetCavityByCavityID(oText.AttachedCavityID)
			If Cav Is Nothing = False Then
				Dx = 0
				Dy = 0
				Dz = 0
				FindStampingTextLocation(Dx, Dy, Dz, Cav, oText, j)
				GetEmbossText(CShort(j)).OriginX = CStr(Dx)
				GetEmbossText(CShort(j)).OriginY = CStr(Dy)
				GetEmbossText(CShort(j)).OriginZ = CStr(Dz)
			End If
		Next
	End Sub
End Class
