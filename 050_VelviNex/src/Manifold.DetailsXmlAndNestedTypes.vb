' Handles XML reading and writing for the manifold's material, quote and project details and for
' stacked valve component data, and adds private 2D geometry helpers and plain data structures.
' Writers such as GetMaterialPropertiesXMLNode build detached elements from the current
' Material_Properties, QuoteInfo or ProjectDetail values. The matching readers look for the same
' element and attribute names under a given node, store missing attributes as empty strings, and
' leave state unchanged when the element is absent. The string converters parse or produce
' standalone XML text with a throwaway XmlDocument, disable external resolution on load and fall
' back to empty results on error. Point, Line, Rectangle and Circle work in doubles, and Line
' keeps its endpoints ordered by X so that slope, intercept and intersection code can treat P2 as
' the right-hand end.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System
Imports System.Xml
Partial Public Class Manifold

    ''' <summary>
    ''' Line is a segment between two Points. Slope, YIntercept, DistanceFromPoint and
    ''' LineIntersectionPoint treat it as an infinite line, while IsPointOnLine treats it as a
    ''' bounded segment.
    ''' </summary>
    Private Class Line
		''' <summary>
		''' Point is a class, so these fields share the caller's Point objects, and changing X or Y
		''' on a Point passed in later moves this line too.
		''' </summary>
		Private mvarP1 As Point
		Private mvarP2 As Point
		
		''' <summary>
		''' Orders the endpoints so that P1 has the smaller or equal X; e.g. New Line((5,1),(2,3))
		''' stores P1=(2,3) and P2=(5,1). IsSlopeInfinity depends on this ordering to get a
		''' non-negative X difference.
		''' </summary>
		Public Sub New(ByVal P1 As Point, ByVal P2 As Point)
			If P1.X <= P2.X Then
				mvarP1 = P1
				mvarP2 = P2
			Else
				mvarP1 = P2
				mvarP2 = P1
			End If
		End Sub
		 
		''' <summary>
		''' The setters store the value without reordering, so assigning through P1 or P2 can leave
		''' P1 to the right of P2.
		''' </summary>
		Public Property P1() As Point
			Get
				P1 = mvarP1
			End Get
			Set(ByVal NewValue As Point)
				mvarP1 = NewValue
			End Set
		End Property
		
		Public Property P2() As Point
			Get
				P2 = mvarP2
			End Get
			Set(ByVal NewValue As Point)
				mvarP2 = NewValue
			End Set
		End Property
		
		''' <summary>
		''' Rise over run with P1 as the left end; e.g. (1,3) to (3,7) gives 4/2 = 2. Double
		''' division does not throw, so a vertical line yields infinity or NaN here, and
		''' IsSlopeInfinity is checked before the slope is trusted.
		''' </summary>
		Public ReadOnly Property Slope() As Double
			Get
				Slope = (P2.Y - P1.Y) / (P2.X - P1.X)
			End Get
		End Property
		
		''' <summary>
		''' For (1,3)-(3,7) this gives 7 - 2*3 = 1, so y = 2x + 1. A vertical line has no
		''' y-intercept, and P2.Y is returned only so the property always yields a number. When
		''' exactly one line is vertical, LineIntersectionPoint reads the intercept from the other
		''' line.
		''' </summary>
		Public ReadOnly Property YIntercept() As Double
			Get
				If Me.IsSlopeInfinity Then
					YIntercept = P2.Y
				Else
					YIntercept = P2.Y - Me.Slope * P2.X
				End If
			End Get
		End Property
		
		Public ReadOnly Property IsSlopeInfinity() As Boolean
			Get
				' Any X run up to 1e-6 counts as vertical, so near-vertical segments go through
				' the vertical branches. A negative run, which can only arise after using the
				' setters, also counts as vertical.
				If P2.X - P1.X <= 0.000001 Then
					IsSlopeInfinity = True
				Else
					IsSlopeInfinity = False
				End If
			End Get
		End Property
		
		''' <summary>
		''' Perpendicular distance from P to the infinite line through P1 and P2, found by dividing
		''' the cross product of the direction vector and P1-P by the segment length. E.g. for line
		''' (0,0)-(4,0) and P=(1,3): numerator 4*(0-3) - (0-1)*0 = -12, denominator 4, result 3.
		''' When P1 and P2 coincide both parts are 0 and the result is NaN.
		''' </summary>
		Public Function DistanceFromPoint(ByVal P As Point) As Double
			Dim distanceNumerator As Double
			Dim distanceDenominator As Double
			
			distanceNumerator = (P2.X - P1.X) * (P1.Y - P.Y) - (P1.X - P.X) * (P2.Y - P1.Y)
			distanceDenominator = Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
			DistanceFromPoint = Abs(distanceNumerator / distanceDenominator)
		End Function
		
		''' <summary>
		''' Tests only that P falls inside the axis-aligned box spanned by the endpoints, widened by
		''' 0.0001 on each side. It does not test collinearity, so for segment (0,0)-(2,2) the point
		''' (2,0) returns True.
		''' </summary>
		Public Function IsPointOnLine(ByVal P As Point) As Boolean
			Dim minX As Double
			Dim maxX As Double
			Dim minY As Double
			Dim maxY As Double
			
			' The X bounds are computed here rather than taken straight from P1 and P2, so the
			' test holds even after the setters break the constructor's ordering.
			If P1.X > P2.X Then
				maxX = P1.X : minX = P2.X
			Else
				minX = P1.X : maxX = P2.X
			End If
			If P1.Y > P2.Y Then
				maxY = P1.Y : minY = P2.Y
			Else
				minY = P1.Y : maxY = P2.Y
			End If
			
			' The lower bound is strict but a point within 0.0001 of it still passes, and the
			' upper bound is inclusive with the same tolerance. VB's And/Or evaluate every operand
			' here, which does no harm because none of them has side effects.
			If (minX < P.X Or Abs(minX - P.X) < 0.0001) And (P.X <= maxX Or Abs(maxX - P.X) < 0.0001) Then
				If (minY < P.Y Or Abs(minY - P.Y) < 0.0001) And (P.Y <= maxY Or Abs(maxY - P.Y) < 0.0001) Then
					IsPointOnLine = True
				Else
					IsPointOnLine = False
				End If
			Else
				IsPointOnLine = False
			End If
		End Function
		
		''' <summary>
		''' Finds where the two infinite lines cross, not the segments, so the result may lie
		''' outside both. Precondition: CanLineIntersectWith returns True, because parallel or
		''' both-vertical lines give infinite or NaN coordinates rather than an exception.
		''' </summary>
		Public Function LineIntersectionPoint(ByVal Line As Line) As Point
			Dim Slope1 As Double
			Dim Slope2 As Double
			Dim Intercept1 As Double
			Dim Intercept2 As Double
			Dim newPoint As Point
			
			' Slopes and intercepts are read for both lines up front even when one is vertical,
			' and the branches below use only the values that are meaningful for each case.
			Slope1 = Me.Slope
			Slope2 = Line.Slope
			Intercept1 = Me.YIntercept
			Intercept2 = Line.YIntercept
			' A fresh Point is returned, so the caller never shares it with either line.
			newPoint = New Point(0, 0)
			
			' Solves m1*x + b1 = m2*x + b2; e.g. y = 2x + 1 and y = -x + 4 give x = (4-1)/(2-(-1))
			' = 1 and y = 3.
			If Not Me.IsSlopeInfinity And Not Line.IsSlopeInfinity Then
				newPoint.X = (Intercept2 - Intercept1) / (Slope1 - Slope2)
				newPoint.Y = Slope1 * newPoint.X + Intercept1
			Else
				' With exactly one vertical line, that line fixes X and the other line's equation
				' supplies Y; e.g. vertical x = 2 against y = 2x + 1 gives (2, 5).
				If Me.IsSlopeInfinity Then
					newPoint.X = P1.X
					newPoint.Y = Slope2 * newPoint.X + Intercept2
				ElseIf Line.IsSlopeInfinity Then 
					newPoint.X = Line.P1.X
					newPoint.Y = Slope1 * newPoint.X + Intercept1
				End If
			End If
			
			LineIntersectionPoint = newPoint
		End Function
		
		''' <summary>
		''' Returns False for two vertical lines or exactly equal slopes, and True otherwise. With
		''' one vertical line the slope difference is infinite or NaN, which is not 0, so a vertical
		''' line against any non-vertical one reports True. The comparison is exact, so slopes that
		''' differ only by rounding count as intersecting.
		''' </summary>
		Public Function CanLineIntersectWith(ByVal Line As Line) As Boolean
			If Me.IsSlopeInfinity And Line.IsSlopeInfinity Then
				CanLineIntersectWith = False
			Else
				If (Me.Slope - Line.Slope) = 0 Then
					CanLineIntersectWith = False
				Else
					CanLineIntersectWith = True
				End If
			End If
		End Function
    End Class
	
    ''' <summary>
    ''' Rectangle derives all four corners from two opposite points given to the constructor.
    ''' </summary>
    Private Class Rectangle
		''' <summary>
		''' Only these two corners are exposed, through MinPoint and MaxPoint. The other two are
		''' computed once, in the constructor.
		''' </summary>
		Private mvarBottomLeft As Point
		Private mvarTopRight As Point
		
		Private mvarTopLeft As Point
		Private mvarBottomRight As Point
		
		''' <summary>
		''' Orders the two points by X only and takes Y as given; e.g. New Rectangle((4,1),(0,5))
		''' stores BottomLeft=(0,5), TopRight=(4,1), TopLeft=(0,1) and BottomRight=(4,5).
		''' </summary>
		Public Sub New(ByVal P1 As Point, ByVal P2 As Point)
			If P1.X <= P2.X Then
				mvarBottomLeft = P1
				mvarTopRight = P2
			Else
				mvarBottomLeft = P2
				mvarTopRight = P1
			End If
			
			mvarTopLeft = New Point(mvarBottomLeft.X, mvarTopRight.Y)
			mvarBottomRight = New Point(mvarTopRight.X, mvarBottomLeft.Y)
		End Sub
		
		''' <summary>
		''' Setting MinPoint or MaxPoint does not recompute mvarTopLeft or mvarBottomRight, which
		''' keep the values derived at construction.
		''' </summary>
		Public Property MinPoint() As Point
			Get
				MinPoint = mvarBottomLeft
			End Get
			Set(ByVal NewValue As Point)
				mvarBottomLeft = NewValue
			End Set
		End Property
		
		Public Property MaxPoint() As Point
			Get
				MaxPoint = mvarTopRight
			End Get
			Set(ByVal NewValue As Point)
				mvarTopRight = NewValue
			End Set
		End Property
		
		Public Function IntersectsCircle(ByVal mCircle As Circle) As Boolean
			Dim bottomline As Line
			Dim rightline As Line
			Dim topline As Line
			Dim leftline As Line
			
			' The edges run around the rectangle from corner to corner. Each Line reorders its
			' ends by X, so topline, for example, stores TopLeft as P1.
			bottomline = New Line(mvarBottomLeft, mvarBottomRight)
			rightline = New Line(mvarBottomRight, mvarTopRight)
			topline = New Line(mvarTopRight, mvarTopLeft)
			leftline = New Line(mvarTopLeft, mvarBottomLeft)
		End Function
    End Class

    ''' <summary>
    ''' Circle holds a centre and a radius without validation, so a zero or negative radius is
    ''' stored as given.
    ''' </summary>
    Private Class Circle
		Private mvarCenterPoint As Point
		Private mvarRadius As Double
		
		Public Sub New(ByVal CenterPoint As Point, ByVal Radius As Double)
			mvarCenterPoint = CenterPoint
			mvarRadius = Radius
		End Sub
		
		Public Property CenterPoint() As Point
			Get
				CenterPoint = mvarCenterPoint
			End Get
			Set(ByVal NewValue As Point)
				mvarCenterPoint = NewValue
			End Set
		End Property
		
		Public Property Radius() As Double
			Get
				Radius = mvarRadius
			End Get
			Set(ByVal NewValue As Double)
				mvarRadius = NewValue
			End Set
		End Property
    End Class

    ''' <summary>
    ''' Point is a mutable reference type, so one instance can be shared by several Lines and
    ''' Rectangles. X and Y default to 0.
    ''' </summary>
    Private Class Point
		Private mvarY As Double = 0
		Private mvarX As Double = 0
		
		Public Sub New(Optional ByVal x As Double = 0, Optional ByVal y As Double = 0)
			mvarY = y
			mvarX = x
		End Sub
		
		Public Property Y() As Double
			Get
				Y = mvarY
			End Get
			Set(ByVal NewValue As Double)
				mvarY = NewValue
			End Set
		End Property
		
		Public Property X() As Double
			Get
				X = mvarX
			End Get
			Set(ByVal NewValue As Double)
				mvarX = NewValue
			End Set
		End Property
		
		''' <summary>
		''' Euclidean distance; e.g. (0,0) to (3,4) gives Sqrt(9 + 16) = 5.
		''' </summary>
		Public Function DistanceToPoint(ByVal P As Point) As Double
			DistanceToPoint = Abs(Sqrt(((X - P.X) ^ 2) + ((Y - P.Y) ^ 2)))
		End Function
    End Class

    ''' <summary>
    ''' Point3d is a value type, so assigning it copies X, Y and Z, unlike the Point class above.
    ''' </summary>
    Public Structure Point3d
		Dim X As Double
		Dim Y As Double
		Dim Z As Double
    End Structure
	
    ''' <summary>
    ''' Describes a rectangular cut-out on a named face by its 3D bounding box, corner radius,
    ''' extrusion direction and depth.
    ''' </summary>
    Public Structure RectangularCutOut
		Dim FaceName As String
		Dim BoundingBoxMinPoint As Point3d
		Dim BoundingBoxMaxPoint As Point3d
		Dim CornerRadius As Double
		Dim ExtDirection As Point3d
		Dim ExtrusionDepth As Double
    End Structure
	
    ''' <summary>
    ''' Reads the Material_Properties child of oNode and replaces Material_Properties as a whole
    ''' only when that child exists. If the element is absent, the current value is left untouched.
    ''' </summary>
    Private Sub ReadMaterialPropertiesFromXMLNode(ByRef oNode As System.Xml.XmlNode)
		' The resume-next window covers only the SelectSingleNode call. Any error there is
		' cleared, tNode stays Nothing and the read is skipped.
		On Error Resume Next
        Dim tNode As System.Xml.XmlNode
        Dim MatProperties As MaterialProperties

		tNode = oNode.SelectSingleNode("Material_Properties")
		
		If Err.Number <> 0 Then
			Err.Clear()
		End If
		' Restores normal exception handling, so failures in the attribute reads below propagate
		' to the caller.
		On Error GoTo 0
		
		If Not tNode Is Nothing Then
            ' MatProperties is a local structure, so its nested Finish and Color members can be
            ' assigned field by field before the single assignment to Material_Properties.
            MatProperties = New MaterialProperties
			' Each missing attribute is stored as an empty string, so a present element always
			' yields non-Nothing top-level fields.
			If Not tNode.Attributes.GetNamedItem("Category") Is Nothing Then
				MatProperties.Category = tNode.Attributes.GetNamedItem("Category").InnerText
			Else
				MatProperties.Category = ""
			End If 
			If Not tNode.Attributes.GetNamedItem("Name") Is Nothing Then
				MatProperties.Name = tNode.Attributes.GetNamedItem("Name").InnerText
			Else
				MatProperties.Name = ""
			End If
			If Not tNode.Attributes.GetNamedItem("Type") Is Nothing Then
				MatProperties.Type = tNode.Attributes.GetNamedItem("Type").InnerText
			Else
				MatProperties.Type = ""
			End If
			If Not tNode.Attributes.GetNamedItem("Code") Is Nothing Then
				MatProperties.Code = tNode.Attributes.GetNamedItem("Code").InnerText
			Else
				MatProperties.Code = ""
			End If
			If Not tNode.Attributes.GetNamedItem("Description") Is Nothing Then
				MatProperties.Description = tNode.Attributes.GetNamedItem("Description").InnerText
			Else
				MatProperties.Description = ""
			End If			
			Dim tFinishNode As System.Xml.XmlNode
			' When Finish or Color is absent, their fields stay at the structure default
			' (Nothing), not the empty string used for missing attributes.
			tFinishNode = tNode.SelectSingleNode("Finish")
			
			If Err.Number <> 0 Then
				Err.Clear()
			End If
			On Error GoTo 0
			
			If Not tFinishNode Is Nothing Then
				If Not tFinishNode.Attributes.GetNamedItem("Name") Is Nothing Then
					MatProperties.Finish.Name = tFinishNode.Attributes.GetNamedItem("Name").InnerText
				Else
					MatProperties.Finish.Name = ""
				End If
				
				If Not tFinishNode.Attributes.GetNamedItem("Code") Is Nothing Then
					MatProperties.Finish.Code = tFinishNode.Attributes.GetNamedItem("Code").InnerText
				Else
					MatProperties.Finish.Code = ""
				End If
				
				If Not tFinishNode.Attributes.GetNamedItem("Description") Is Nothing Then
					MatProperties.Finish.Description = tFinishNode.Attributes.GetNamedItem("Description").InnerText
				Else
					MatProperties.Finish.Description = ""
				End If
				
				Dim tColorNode As System.Xml.XmlNode
				
				tColorNode = tFinishNode.SelectSingleNode("Color")
				
				If Err.Number <> 0 Then
					Err.Clear()
				End If
				On Error GoTo 0
				
				If Not tColorNode Is Nothing Then
					
					If Not tColorNode.Attributes.GetNamedItem("Name") Is Nothing Then
						MatProperties.Finish.Color.Name = tColorNode.Attributes.GetNamedItem("Name").InnerText
					Else
						MatProperties.Finish.Color.Name = ""
					End If
					
					If Not tColorNode.Attributes.GetNamedItem("Code") Is Nothing Then
						MatProperties.Finish.Color.Code = tColorNode.Attributes.GetNamedItem("Code").InnerText
					Else
						MatProperties.Finish.Color.Code = ""
					End If
					
					If Not tColorNode.Attributes.GetNamedItem("Description") Is Nothing Then
						MatProperties.Finish.Color.Description = tColorNode.Attributes.GetNamedItem("Description").InnerText
					Else
						MatProperties.Finish.Color.Description = ""
					End If
				Else
				End If
            End If
            ' The whole structure is stored in one assignment. An exception before this line
            ' therefore keeps the old Material_Properties value instead of a half-updated one.
            Material_Properties = MatProperties
		End If
    End Sub
	
    ''' <summary>
    ''' Writes Material_Properties as nested Material_Properties, Finish and Color elements with the
    ''' same names ReadMaterialPropertiesFromXMLNode reads, so the two round-trip. The element is
    ''' created by xmlDoc but not attached, so the caller must append it.
    ''' </summary>
    Private Function GetMaterialPropertiesXMLNode(ByRef xmlDoc As System.Xml.XmlDocument) As System.Xml.XmlElement

        Dim FinishNode As System.Xml.XmlElement
        Dim ColorNode As System.Xml.XmlElement
        Dim mpNode As System.Xml.XmlElement

        mpNode = xmlDoc.CreateElement("Material_Properties")

        mpNode.SetAttribute("Category", Material_Properties.Category)
        mpNode.SetAttribute("Name", Material_Properties.Name)
        mpNode.SetAttribute("Type", Material_Properties.Type)
        mpNode.SetAttribute("Code", Material_Properties.Code)
        mpNode.SetAttribute("Description", Material_Properties.Description)

        FinishNode = xmlDoc.CreateElement("Finish")

        FinishNode.SetAttribute("Name", Material_Properties.Finish.Name)
        FinishNode.SetAttribute("Code", Material_Properties.Finish.Code)
        FinishNode.SetAttribute("Description", Material_Properties.Finish.Description)
        ColorNode = xmlDoc.CreateElement("Color")
        ColorNode.SetAttribute("Name", Material_Properties.Finish.Color.Name)
        ColorNode.SetAttribute("Code", Material_Properties.Finish.Color.Code)
        ColorNode.SetAttribute("Description", Material_Properties.Finish.Color.Description)

        FinishNode.AppendChild(ColorNode)
        mpNode.AppendChild(FinishNode)
        Return mpNode
    End Function
	
    ''' <summary>
    ''' Clears the collection and the counter together so that the count matches the now-empty
    ''' collection. Any exception is reported as False instead of being thrown.
    ''' </summary>
    Public Function RemoveAllORings() As Boolean
		Try
			OringCollection.Clear()
			mvarNumberOfOring = 0

			RemoveAllORings = True
		Catch ex As Exception
			RemoveAllORings = False
		End Try
	End Function
	
    ''' <summary>
    ''' Builds a detached ManifoldQuoteInfo element with four attributes that ReadManifoldQuoteInfo
    ''' reads back. Any failure is rethrown as a new Exception that carries only the method name and
    ''' the original message.
    ''' </summary>
    Private Function GetManifoldQuoteInfoXMLNode(ByRef xmlDoc As System.Xml.XmlDocument) As System.Xml.XmlElement
        Dim retNode As System.Xml.XmlElement
        Try

            retNode = xmlDoc.CreateElement("ManifoldQuoteInfo")
            retNode.SetAttribute("MachineName", QuoteInfo.MachineName)
            retNode.SetAttribute("CustomerName", QuoteInfo.CustomerName)
            retNode.SetAttribute("CompanyName", QuoteInfo.CompanyName)
            retNode.SetAttribute("EMail", QuoteInfo.EMail)
            Return retNode
        Catch ex As Exception
            Throw New Exception("Manifold::GetManifoldQuoteInfoXMLNode() Exception : " & ex.Message)
        End Try
    End Function
	
    ''' <summary>
    ''' A missing ManifoldQuoteInfo element leaves mvarQuoteInfo unchanged, and each missing
    ''' attribute becomes an empty string.
    ''' </summary>
    Private Sub ReadManifoldQuoteInfo(ByRef root As System.Xml.XmlElement)
        Try
            Dim node As System.Xml.XmlNode

            node = root.SelectSingleNode("ManifoldQuoteInfo")
            If Not node Is Nothing Then
                If Not node.Attributes.GetNamedItem("MachineName") Is Nothing Then
                    ' Assigns through the field because a structure returned by a property is a
                    ' copy, and VB does not allow its members to be assigned in place.
                    mvarQuoteInfo.MachineName = node.Attributes.GetNamedItem("MachineName").InnerText
                Else
                    mvarQuoteInfo.MachineName = ""
                End If

                If Not node.Attributes.GetNamedItem("CustomerName") Is Nothing Then
                    mvarQuoteInfo.CustomerName = node.Attributes.GetNamedItem("CustomerName").InnerText
                Else
                    mvarQuoteInfo.CustomerName = ""
                End If

                If Not node.Attributes.GetNamedItem("CompanyName") Is Nothing Then
                    mvarQuoteInfo.CompanyName = node.Attributes.GetNamedItem("CompanyName").InnerText
                Else
                    mvarQuoteInfo.CompanyName = ""
                End If

                If Not node.Attributes.GetNamedItem("EMail") Is Nothing Then
                    mvarQuoteInfo.EMail = node.Attributes.GetNamedItem("EMail").InnerText
                Else
                    mvarQuoteInfo.EMail = ""
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Manifold::ReadManifoldQuoteInfo() Exception : " & ex.Message)
        End Try
    End Sub
	
    ''' <summary>
    ''' Builds a StackValve from the Component_Properties children of stNode in document order. Each
    ''' child is parsed by GetValvePropertyFromXMLElement with the same False and Nothing arguments
    ''' the single-component reader uses. If there are no matching children, the result is an empty
    ''' StackValve.
    ''' </summary>
    Private Function GetStackValveFromXMLElement(ByVal stNode As System.Xml.XmlNode) As StackValve
        Try

            Dim retStackValveProperty As StackValve
            Dim nodeList As System.Xml.XmlNodeList
            Dim nodeIndex As Integer
            Dim node As System.Xml.XmlNode

            retStackValveProperty = New StackValve
            nodeList = stNode.SelectNodes("Component_Properties")

            For nodeIndex = 0 To nodeList.Count - 1
                node = nodeList.Item(nodeIndex)

                Dim CompProp As Cavity.ValveProperty
                CompProp = GetValvePropertyFromXMLElement(node, False, Nothing)
                retStackValveProperty.AddComponentProperty(CompProp)
            Next
            Return retStackValveProperty
        Catch ex As Exception
            Throw New Exception("Manifold::GetStackValveFromXMLElement() Exception : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Serializes one ValveProperty to XML text under a Component_Properties element. Any exception
    ''' yields String.Empty instead of propagating, and the XmlDocument serves only as the node
    ''' factory.
    ''' </summary>
    Public Function GetComponentPropertiesStringFromXML(ByVal CompProperties As Cavity.ValveProperty) As String
        Dim retXMLString As String
        Dim xmlDoc As New System.Xml.XmlDocument
        Try
            retXMLString = GetXMLElementFromValveProperty(CompProperties, "Component_Properties", xmlDoc, False).OuterXml
        Catch
            retXMLString = String.Empty
        Finally
            xmlDoc = Nothing
        End Try
        Return retXMLString
    End Function

    ''' <summary>
    ''' Produces a StackValve root with one Component_Properties child per component in index order,
    ''' which GetStackValveObjectFromString reads back. A Nothing or empty StackValve gives just the
    ''' empty root element, and any exception gives String.Empty.
    ''' </summary>
    Public Function GetStackValveStringFromXML(ByVal StackValveProp As StackValve) As String
        Dim retXMLString As String

        Dim xmlDoc As New System.Xml.XmlDocument
        Dim retNode As System.Xml.XmlElement
        Try
            retNode = xmlDoc.CreateElement("StackValve")
            If Not StackValveProp Is Nothing Then
                If StackValveProp.Count >= 0 Then
                    Dim index As Integer
                    For index = 0 To StackValveProp.Count - 1
                        retNode.AppendChild(GetXMLElementFromValveProperty(StackValveProp.GetComponentProperty(index), "Component_Properties", xmlDoc, False))
                    Next
                End If
            End If
            retXMLString = retNode.OuterXml
        Catch
            retXMLString = String.Empty
        Finally
            xmlDoc = Nothing
            retNode = Nothing
        End Try

        Return retXMLString
    End Function

    ''' <summary>
    ''' Parses text produced by GetComponentPropertiesStringFromXML. Malformed or empty input does
    ''' not throw; a new default ValveProperty is returned instead.
    ''' </summary>
    Public Function GetComponentPropertiesObjectFromString(ByVal ComponentDataXML As String) As Cavity.ValveProperty
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim docElement As System.Xml.XmlElement

        Dim retValueProp As Cavity.ValveProperty

        Try
            ' Clearing XmlResolver stops LoadXml from fetching external DTDs or entities
            ' referenced by the input.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(ComponentDataXML)
            docElement = xmlDoc.DocumentElement
            retValueProp = New Cavity.ValveProperty
            If Not docElement Is Nothing Then
                retValueProp = GetValvePropertyFromXMLElement(docElement, False, Nothing)
            End If
            Return retValueProp
        Catch
            retValueProp = New Cavity.ValveProperty
            Return retValueProp
        Finally
            xmlDoc = Nothing
            docElement = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reverses GetStackValveStringFromXML by reading the Component_Properties children of whatever
    ''' the root element is. Parse failures return a new empty StackValve instead of throwing.
    ''' </summary>
    Public Function GetStackValveObjectFromString(ByVal StackValveDataXML As String) As StackValve
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim docElement As System.Xml.XmlElement

        Dim retStackValve As StackValve

        Try
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(StackValveDataXML)
            docElement = xmlDoc.DocumentElement
            retStackValve = New StackValve

            If Not docElement Is Nothing Then
                retStackValve = GetStackValveFromXMLElement(docElement)
            End If
            Return retStackValve
        Catch
            retStackValve = New StackValve
            Return retStackValve
        Finally
            xmlDoc = Nothing
            docElement = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes each ProjectDetails field, 25 in all, as an attribute of the same name, matching the
    ''' names ReadProjectDetails looks up. Values go out as the stored strings with no conversion.
    ''' </summary>
    Private Function GetProjectDetailsXMLNode(ByRef xmlDoc As System.Xml.XmlDocument) As System.Xml.XmlElement
        Dim retNode As System.Xml.XmlElement
        Try

            retNode = xmlDoc.CreateElement("ProjectDetails")
            retNode.SetAttribute("ProjectCode", ProjectDetail.ProjectCode)
            retNode.SetAttribute("CustomerName", ProjectDetail.CustomerName)
            retNode.SetAttribute("CustomerNumber", ProjectDetail.CustomerNumber)
            retNode.SetAttribute("CustomerPartNumber", ProjectDetail.CustomerPartNumber)
            retNode.SetAttribute("ReplacementPartNumber", ProjectDetail.ReplacementPartNumber)
            retNode.SetAttribute("MaximumPressure", ProjectDetail.MaximumPressure)
            retNode.SetAttribute("OperatingPressure", ProjectDetail.OperatingPressure)
            retNode.SetAttribute("PressureUnit", ProjectDetail.PressureUnit)
            retNode.SetAttribute("MinimumFlow", ProjectDetail.MinimumFlow)
            retNode.SetAttribute("MaximumFlow", ProjectDetail.MaximumFlow)
            retNode.SetAttribute("FlowUnit", ProjectDetail.FlowUnit)
            retNode.SetAttribute("SealType", ProjectDetail.SealType)
            retNode.SetAttribute("ApplicationType", ProjectDetail.ApplicationType)
            retNode.SetAttribute("OperatingTemperature", ProjectDetail.OperatingTemperature)
            retNode.SetAttribute("AmbientTemperature", ProjectDetail.AmbientTemperature)
            retNode.SetAttribute("HasDesignConstrained", ProjectDetail.HasDesignConstrained)
            retNode.SetAttribute("ApplicationNote", ProjectDetail.ApplicationNote)
            retNode.SetAttribute("MountingHoleType", ProjectDetail.MountingHoleType)
            retNode.SetAttribute("MountingStyle", ProjectDetail.MountingStyle)
            retNode.SetAttribute("MountingHoleSize", ProjectDetail.MountingHoleSize)
            retNode.SetAttribute("MountingHoleQty", ProjectDetail.MountingHoleQty)
            retNode.SetAttribute("PipelineNumber", ProjectDetail.PipelineNumber)
            retNode.SetAttribute("SAPNumber", ProjectDetail.SAPNumber)
            retNode.SetAttribute("CoilVoltage", ProjectDetail.CoilVoltage)
            retNode.SetAttribute("CoilTermination", ProjectDetail.CoilTermination)

            Return retNode
        Catch ex As Exception
            Throw New Exception("Manifold::GetProjectDetailsXMLNode() Exception : " & ex.Message)
        End Try
    End Function
	
    ''' <summary>
    ''' A missing ProjectDetails element leaves mvarProjectDetail as it was. Otherwise all 25 fields
    ''' are overwritten, with an empty string for each missing attribute, so values from an earlier
    ''' load do not survive.
    ''' </summary>
    Private Sub ReadProjectDetails(ByRef root As System.Xml.XmlElement)
        Try
            Dim node As System.Xml.XmlNode

            node = root.SelectSingleNode("ProjectDetails")
            If Not node Is Nothing Then
                If Not node.Attributes.GetNamedItem("ProjectCode") Is Nothing Then
                    mvarProjectDetail.ProjectCode = node.Attributes.GetNamedItem("ProjectCode").InnerText
                Else
                    mvarProjectDetail.ProjectCode = ""
                End If

                If Not node.Attributes.GetNamedItem("CustomerName") Is Nothing Then
                    mvarProjectDetail.CustomerName = node.Attributes.GetNamedItem("CustomerName").InnerText
                Else
                    mvarProjectDetail.CustomerName = ""
                End If

                If Not node.Attributes.GetNamedItem("CustomerNumber") Is Nothing Then
                    mvarProjectDetail.CustomerNumber = node.Attributes.GetNamedItem("CustomerNumber").InnerText
                Else
                    mvarProjectDetail.CustomerNumber = ""
                End If

                If Not node.Attributes.GetNamedItem("CustomerPartNumber") Is Nothing Then
                    mvarProjectDetail.CustomerPartNumber = node.Attributes.GetNamedItem("CustomerPartNumber").InnerText
                Else
                    mvarProjectDetail.CustomerPartNumber = ""
                End If

                If Not node.Attributes.GetNamedItem("ReplacementPartNumber") Is Nothing Then
                    mvarProjectDetail.ReplacementPartNumber = node.Attributes.GetNamedItem("ReplacementPartNumber").InnerText
                Else
                    mvarProjectDetail.ReplacementPartNumber = ""
                End If

                If Not node.Attributes.GetNamedItem("MaximumPressure") Is Nothing Then
                    mvarProjectDetail.MaximumPressure = node.Attributes.GetNamedItem("MaximumPressure").InnerText
                Else
                    mvarProjectDetail.MaximumPressure = ""
                End If

                If Not node.Attributes.GetNamedItem("OperatingPressure") Is Nothing Then
                    mvarProjectDetail.OperatingPressure = node.Attributes.GetNamedItem("OperatingPressure").InnerText
                Else
                    mvarProjectDetail.OperatingPressure = ""
                End If

                If Not node.Attributes.GetNamedItem("PressureUnit") Is Nothing Then
                    mvarProjectDetail.PressureUnit = node.Attributes.GetNamedItem("PressureUnit").InnerText
                Else
                    mvarProjectDetail.PressureUnit = ""
                End If

                If Not node.Attributes.GetNamedItem("MinimumFlow") Is Nothing Then
                    mvarProjectDetail.MinimumFlow = node.Attributes.GetNamedItem("MinimumFlow").InnerText
                Else
                    mvarProjectDetail.MinimumFlow = ""
                End If

                If Not node.Attributes.GetNamedItem("MaximumFlow") Is Nothing Then
                    mvarProjectDetail.MaximumFlow = node.Attributes.GetNamedItem("MaximumFlow").InnerText
                Else
                    mvarProjectDetail.MaximumFlow = ""
                End If

                If Not node.Attributes.GetNamedItem("FlowUnit") Is Nothing Then
                    mvarProjectDetail.FlowUnit = node.Attributes.GetNamedItem("FlowUnit").InnerText
                Else
                    mvarProjectDetail.FlowUnit = ""
                End If

                If Not node.Attributes.GetNamedItem("SealType") Is Nothing Then
                    mvarProjectDetail.SealType = node.Attributes.GetNamedItem("SealType").InnerText
                Else
                    mvarProjectDetail.SealType = ""
                End If

                If Not node.Attributes.GetNamedItem("ApplicationType") Is Nothing Then
                    mvarProjectDetail.ApplicationType = node.Attributes.GetNamedItem("ApplicationType").InnerText
                Else
                    mvarProjectDetail.ApplicationType = ""
                End If

                If Not node.Attributes.GetNamedItem("OperatingTemperature") Is Nothing Then
                    mvarProjectDetail.OperatingTemperature = node.Attributes.GetNamedItem("OperatingTemperature").InnerText
                Else
                    mvarProjectDetail.OperatingTemperature = ""
                End If

                If Not node.Attributes.GetNamedItem("AmbientTemperature") Is Nothing Then
                    mvarProjectDetail.AmbientTemperature = node.Attributes.GetNamedItem("AmbientTemperature").InnerText
                Else
                    mvarProjectDetail.AmbientTemperature = ""
                End If

                If Not node.Attributes.GetNamedItem("HasDesignConstrained") Is Nothing Then
                    mvarProjectDetail.HasDesignConstrained = node.Attributes.GetNamedItem("HasDesignConstrained").InnerText
                Else
                    mvarProjectDetail.HasDesignConstrained = ""
                End If

                If Not node.Attributes.GetNamedItem("ApplicationNote") Is Nothing Then
                    mvarProjectDetail.ApplicationNote = node.Attributes.GetNamedItem("ApplicationNote").InnerText
                Else
                    mvarProjectDetail.ApplicationNote = ""
                End If

                If Not node.Attributes.GetNamedItem("MountingHoleType") Is Nothing Then
                    mvarProjectDetail.MountingHoleType = node.Attributes.GetNamedItem("MountingHoleType").InnerText
                Else
                    mvarProjectDetail.MountingHoleType = ""
                End If

                If Not node.Attributes.GetNamedItem("MountingStyle") Is Nothing Then
                    mvarProjectDetail.MountingStyle = node.Attributes.GetNamedItem("MountingStyle").InnerText
                Else
                    mvarProjectDetail.MountingStyle = ""
                End If

                If Not node.Attributes.GetNamedItem("MountingHoleSize") Is Nothing Then
                    mvarProjectDetail.MountingHoleSize = node.Attributes.GetNamedItem("MountingHoleSize").InnerText
                Else
                    mvarProjectDetail.MountingHoleSize = ""
                End If

                If Not node.Attributes.GetNamedItem("MountingHoleQty") Is Nothing Then
                    mvarProjectDetail.MountingHoleQty = node.Attributes.GetNamedItem("MountingHoleQty").InnerText
                Else
                    mvarProjectDetail.MountingHoleQty = ""
                End If

                If Not node.Attributes.GetNamedItem("PipelineNumber") Is Nothing Then
                    mvarProjectDetail.PipelineNumber = node.Attributes.GetNamedItem("PipelineNumber").InnerText
                Else
                    mvarProjectDetail.PipelineNumber = ""
                End If

                If Not node.Attributes.GetNamedItem("SAPNumber") Is Nothing Then
                    mvarProjectDetail.SAPNumber = node.Attributes.GetNamedItem("SAPNumber").InnerText
                Else
                    mvarProjectDetail.SAPNumber = ""
                End If

                If Not node.Attributes.GetNamedItem("CoilVoltage") Is Nothing Then
                    mvarProjectDetail.CoilVoltage = node.Attributes.GetNamedItem("CoilVoltage").InnerText
                Else
                    mvarProjectDetail.CoilVoltage = ""
                End If

                If Not node.Attributes.GetNamedItem("CoilTermination") Is Nothing Then
                    mvarProjectDetail.CoilTermination = node.Attributes.GetNamedItem("CoilTermination").InnerText
                Else
                    mvarProjectDetail.CoilTermination = ""
                End If

            End If
        Catch ex As Exception
            Throw New Exception("Manifold::ReadProjectDetails() Exception : " & ex.Message)
        End Try

    End Sub
	
    ''' <summary>
    ''' Parses a full manifold document with external resolution disabled and passes its root
    ''' element to ReadManifoldProperties. Unlike the string readers above it has no Try, so
    ''' malformed XML raises an exception to the caller.
    ''' </summary>
    Public Function PopulateManifoldProperties(ByVal ManifoldXML As String)
        Dim xmlDoc As New System.Xml.XmlDocument

        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(ManifoldXML)
        ReadManifoldProperties(xmlDoc.DocumentElement)

    End Function
	
	''' <summary>
	''' Color, ManifoldPropertiesFinish and MaterialProperties nest the same way as the Color,
	''' Finish and Material_Properties XML elements.
	''' </summary>
	Public Structure Color
		Dim Name As String
		Dim Code As String
		Dim Description As String
	End Structure
	
	Public Structure ManifoldPropertiesFinish
		Dim Name As String
		Dim Code As String
		Dim Description As String
		Dim Color As Color
	End Structure
	
	Public Structure MaterialProperties
		Dim Name As String
		Dim Code As String
		Dim Type As String
        Dim Category As String
		Dim Description As String
		Dim Finish As ManifoldPropertiesFinish
	End Structure
	
	Public Structure MaterialXSection
		Dim Side1 As String
		Dim Side2 As String
	End Structure
	
	Public Structure MountingHole
		Dim CCavity As Cavity
		Dim IsThrough As Boolean
		Dim NoOfHoles As Short
		Dim MinDist As Double
		Dim Unit As String
	End Structure
	
	Public Structure DrillInfo
		Dim Diameter As String
		Dim Length As String
		Dim ToolCode As String
		Dim ToolName As String
		Dim ShankDiameter As String
	End Structure
	
	Public Structure Chamfer
		Dim FaceName As String
		Dim BoundingBoxMinPoint As Point3d
		Dim BoundingBoxMaxPoint As Point3d
		Dim Distance1 As Double
		Dim DirectionVector1 As Point3d
		Dim Distance2 As Double
		Dim DirectionVector2 As Point3d
		Dim Angle As Double
		Dim ChamferType As vmChamferType
		Dim NormalVector As Point3d
	End Structure
	
	''' <summary>
	''' All fields are strings, including pressures, flows and quantities, and they pass to and from
	''' XML attributes verbatim with no numeric parsing.
	''' </summary>
	Public Structure ProjectDetails
		Dim ProjectCode As String
		Dim CustomerName As String
		Dim CustomerNumber As String
		Dim CustomerPartNumber As String
		Dim ReplacementPartNumber As String
		Dim MaximumPressure As String
		Dim OperatingPressure As String
		Dim PressureUnit As String
		Dim MinimumFlow As String
		Dim MaximumFlow As String
		Dim FlowUnit As String
		Dim SealType As String
		Dim ApplicationType As String
		Dim OperatingTemperature As String
		Dim AmbientTemperature As String
		Dim HasDesignConstrained As String
		Dim ApplicationNote As String
		Dim MountingHoleType As String
		Dim MountingStyle As String
		Dim MountingHoleSize As String
		Dim MountingHoleQty As String
		Dim PipelineNumber As String
        Dim SAPNumber As String
        Dim CoilVoltage As String
        Dim CoilTermination As String
	End Structure
	
	Public Structure ManifoldQuoteInfo
		Dim MachineName As String
		Dim CustomerName As String
		Dim CompanyName As String
		Dim EMail As String
	End Structure
	
	''' <summary>
	''' Feature is typed Object, so a caller must cast it before use, and FeatureType is stored
	''' beside it.
	''' </summary>
	Public Structure MDToolsCutoutFeature
		Dim FeatureType As vmCutoutType
		Dim Feature As Object
	End Structure
	
End Class
