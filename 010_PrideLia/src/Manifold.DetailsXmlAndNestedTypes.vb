' Holds Manifold's nested 2-D geometry helpers, its XML read and write routines for material,
' quote and project details, and the public structures those routines fill. Line, Rectangle and
' Circle are built from Point objects. Line keeps its endpoints ordered by X, and its slope,
' intercept and verticality test feed the distance and intersection methods. Rectangle turns two
' corners into four Line sides. Each Get...XMLNode method builds a detached element from a
' Manifold property, using the element and attribute names its matching Read method looks up, so a
' written node reads back into the same fields; readers store "" for a missing attribute and leave
' state untouched when the expected element is absent.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class Manifold


#Region "Private class"

    ''' <summary>
    ''' A segment between two Point references, ordered so that P1 has the smaller or equal X.
    ''' Slope, YIntercept and IsSlopeInfinity describe the infinite line through the two points, and
    ''' the other members test points and lines against that line.
    ''' </summary>
    Private Class Line
        ''' <summary>
        ''' Point is a class, so the Line holds the caller's objects rather than copies; moving one
        ''' of those Points afterwards moves this line as well.
        ''' </summary>
        Private mvarP1 As Manifold.Point
        Private mvarP2 As Manifold.Point

        ''' <summary>
        ''' Orders the endpoints by X, so P2.X - P1.X is not negative right after construction;
        ''' equal X keeps the given order. Example: New Line((5,1),(2,7)) stores P1=(2,7) and
        ''' P2=(5,1).
        ''' </summary>
        Public Sub New(ByVal P1 As Manifold.Point, ByVal P2 As Manifold.Point)
            If P1.X <= P2.X Then
                mvarP1 = P1
                mvarP2 = P2

            Else
                mvarP1 = P2
                mvarP2 = P1
            End If
        End Sub
        ''' <summary>
        ''' The P1 and P2 setters do not re-sort, so assigning a P1 whose X is larger than P2's
        ''' leaves the endpoints out of the X order the constructor set up.
        ''' </summary>
        Public Property P1() As Manifold.Point
            Get
                P1 = mvarP1
            End Get
            Set(ByVal Value As Manifold.Point)
                mvarP1 = Value
            End Set
        End Property
        Public Property P2() As Manifold.Point
            Get
                P2 = mvarP2
            End Get
            Set(ByVal Value As Manifold.Point)
                mvarP2 = Value
            End Set
        End Property
        ''' <summary>
        ''' Rise over run from P1 to P2. For a vertical line the Double division does not throw: it
        ''' yields positive or negative Infinity, or NaN when both differences are zero. Example:
        ''' (0,0)-(2,2) gives 1.
        ''' </summary>
        Public ReadOnly Property Slope() As Double
            Get
                Return (P2.Y - P1.Y) / (P2.X - P1.X)
            End Get
        End Property
        ''' <summary>
        ''' Solves y = m*x + c for c using P2. Example: (0,2)-(2,0) has slope -1, so c = 0 - (-1)(2)
        ''' = 2. A vertical line has no intercept, so P2.Y is returned instead;
        ''' LineIntersectionPoint's vertical branches take X from that line's P1 and never read this
        ''' value for it.
        ''' </summary>
        Public ReadOnly Property YIntercept() As Double
            Get
                If Me.IsSlopeInfinity Then
                    Return P2.Y
                Else
                    Return P2.Y - Me.Slope * P2.X
                End If
            End Get
        End Property
        ''' <summary>
        ''' Treats the line as vertical when the run P2.X - P1.X is at most 0.000001, so
        ''' near-vertical segments take the vertical paths instead of producing a huge slope. The
        ''' comparison is signed, so a negative run, possible only after a setter changes the order,
        ''' also counts as vertical.
        ''' </summary>
        Public ReadOnly Property IsSlopeInfinity() As Boolean
            Get
                If ((P2.X - P1.X) <= 0.000001) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        ''' <summary>
        ''' Perpendicular distance from P to the infinite line through P1 and P2, not to the
        ''' segment: the cross product of P2-P1 with P1-P gives twice the triangle's area, which is
        ''' divided by the segment length. Example: line (0,0)-(4,0) and P=(1,3) give numerator
        ''' (4)(0-3) - (0-1)(0) = -12 and denominator 4, so the distance is 3. If P1 and P2
        ''' coincide, both parts are 0 and the result is NaN.
        ''' </summary>
        Public Function DistanceFromPoint(ByVal P As Manifold.Point) As Double
            'Using equation
            '|(p2x−p1x)(p1y−py)−(p1x−px)(p2y−p1y)|/sqrt(((p2x−p1x)^2+(p2y−p1y)^2)

            Dim Numerator As Double
            Dim Denominator As Double
            Dim Distance As Double

            Numerator = (P2.X - P1.X) * (P1.Y - P.Y) - (P1.X - P.X) * (P2.Y - P1.Y)
            Denominator = System.Math.Sqrt((P2.X - P1.X) * (P2.X - P1.X) + (P2.Y - P1.Y) * (P2.Y - P1.Y))
            ' Abs makes the result the same on either side of the line; only the numerator's sign
            ' says which side P is on.
            Distance = System.Math.Abs(Numerator / Denominator)
            Return Distance

        End Function
        ''' <summary>
        ''' Only a bounding-box test: P passes if its X and its Y each fall between the endpoints'
        ''' values, with 0.0001 of slack at each edge. Whether P lies on the line itself is not
        ''' checked, so against (0,0)-(2,2) the point (2,0) also returns True; DistanceFromPoint
        ''' measures the distance from the line separately.
        ''' </summary>
        Public Function IsPointOnLine(ByVal P As Manifold.Point) As Boolean
            ' Min and max are sorted here rather than taken from the constructor's X order, since
            ' the setters can change that order, and Y was never sorted at all.
            Dim xMin As Double
            Dim xMax As Double
            Dim yMin As Double
            Dim yMax As Double


            '// first check for x range
            If P1.X > P2.X Then
                xMax = P1.X
                xMin = P2.X
            Else
                xMin = P1.X
                xMax = P2.X
            End If

            '// then check for y
            If P1.Y > P2.Y Then
                yMax = P1.Y
                yMin = P2.Y
            Else
                yMin = P1.Y
                yMax = P2.Y
            End If

            '// NOTE: it is possible to build a combined box but we're sure to be
            '// correct here.
            If (xMin < P.X Or System.Math.Abs(xMin - P.X) < 0.0001) And (P.X <= xMax Or System.Math.Abs(xMax - P.X) < 0.0001) Then
                ' Reached only when X is in range. Each bound accepts either the plain inequality
                ' or a gap under 0.0001, so a value just outside the box by rounding still passes.
                ' Example: yMin = 1 and P.Y = 0.99995 passes because |1 - 0.99995| < 0.0001.
                If (yMin < P.Y Or System.Math.Abs(yMin - P.Y) < 0.0001) And (P.Y <= yMax Or System.Math.Abs(yMax - P.Y) < 0.0001) Then
                    Return True
                Else
                    Return False
                End If
            End If

            ' Reached when X is out of range; the Y test is then skipped.
            Return False
        End Function
        ''' <summary>
        ''' Intersection of the two infinite lines from their slope-intercept forms, so the point
        ''' can lie outside both segments; IsPointOnLine can test it against each box. Slopes and
        ''' intercepts are read before a case is chosen, and for a vertical line the Double division
        ''' gives Infinity or NaN rather than throwing.
        ''' </summary>
        Public Function LineIntersectionPoint(ByVal Line As Manifold.Line) As Manifold.Point
            Dim m1 As Double
            Dim m2 As Double
            Dim c1 As Double
            Dim c2 As Double
            ' Starts at (0,0) and is then overwritten by exactly one branch, because the three
            ' conditions cover every combination of the two vertical flags.
            Dim intPt As New Manifold.Point(0, 0)
            m1 = Me.Slope
            m2 = Line.Slope
            c1 = Me.YIntercept
            c2 = Line.YIntercept


            If Not (Me.IsSlopeInfinity Or Line.IsSlopeInfinity) Then
                ' Setting m1*x + c1 = m2*x + c2 gives x = (c2 - c1)/(m1 - m2). Example: y = x (m1
                ' 1, c1 0) and y = -x + 2 (m2 -1, c2 2) give x = 2/2 = 1 and y = 1. Equal slopes
                ' make the divisor zero, the case CanLineIntersectWith reports as False.
                intPt.X = (c2 - c1) / (m1 - m2)
                intPt.Y = m1 * intPt.X + c1
            ElseIf Me.IsSlopeInfinity Then
                intPt.X = P1.X
                intPt.Y = (m2 * intPt.X) + c2
            ElseIf Line.IsSlopeInfinity Then
                intPt.X = Line.P1.X
                intPt.Y = m1 * intPt.X + c1
            End If

            Return intPt
        End Function
        ''' <summary>
        ''' Returns False for the two cases where LineIntersectionPoint has no single answer: both
        ''' lines vertical, or slopes exactly equal. When only one line is vertical, its slope is
        ''' Infinity or NaN, and subtracting a finite slope from that is never zero, so the method
        ''' returns True.
        ''' </summary>
        Public Function CanLineIntersectWith(ByVal Line As Manifold.Line) As Boolean
            If (Me.IsSlopeInfinity And Line.IsSlopeInfinity) Then Return False
            ' The comparison is exact on Doubles, so slopes of 1 and 1.0000001 count as able to
            ' intersect.
            If (Me.Slope - Line.Slope) = 0 Then Return False

            Return True
        End Function
    End Class

    ''' <summary>
    ''' An axis-aligned rectangle built from two opposite corners, with the other two corners
    ''' derived so that its four sides can be built as Lines.
    ''' </summary>
    Private Class Rectangle
        Private mvarBottomLeft As Manifold.Point
        Private mvarTopRight As Manifold.Point
        Private mvarTopLeft As Manifold.Point
        Private mvarBottomRight As Manifold.Point

        ''' <summary>
        ''' Corners are ordered by X only and Y is taken as given. Example: (0,5) and (4,1) give
        ''' mvarBottomLeft (0,5) and mvarTopRight (4,1), and the derived corners become (0,1) and
        ''' (4,5).
        ''' </summary>
        Public Sub New(ByVal P1 As Manifold.Point, ByVal P2 As Manifold.Point)
            If P1.X <= P2.X Then
                mvarBottomLeft = P1
                mvarTopRight = P2
            Else
                mvarBottomLeft = P2
                mvarTopRight = P1
            End If
            ' The two derived corners are new Point objects computed once here. The MinPoint and
            ' MaxPoint setters replace only the stored bottom-left or top-right reference and do
            ' not recompute these.
            mvarTopLeft = New Manifold.Point(mvarBottomLeft.X, mvarTopRight.Y)
            mvarBottomRight = New Manifold.Point(mvarTopRight.X, mvarBottomLeft.Y)
        End Sub
        Public Property MinPoint() As Manifold.Point
            Get
                MinPoint = mvarBottomLeft
            End Get
            Set(ByVal Value As Manifold.Point)
                mvarBottomLeft = Value
            End Set
        End Property
        Public Property MaxPoint() As Manifold.Point
            Get
                MaxPoint = mvarTopRight
            End Get
            Set(ByVal Value As Manifold.Point)
                mvarTopRight = Value
            End Set
        End Property
        ''' <summary>
        ''' Builds the four sides by walking the corners from bottom-left through bottom-right,
        ''' top-right and top-left. Each Line constructor re-sorts its endpoints by X, so Side3
        ''' stores TopLeft as its P1. Side2 and Side4 have equal X at both ends and report
        ''' IsSlopeInfinity.
        ''' </summary>
        Public Function IntersectsCircle(ByVal mCircle As Manifold.Circle) As Boolean
            Dim Side1 As Manifold.Line
            Dim Side2 As Manifold.Line
            Dim Side3 As Manifold.Line
            Dim Side4 As Manifold.Line

            Side1 = New Manifold.Line(Me.mvarBottomLeft, Me.mvarBottomRight)
            Side2 = New Manifold.Line(Me.mvarBottomRight, Me.mvarTopRight)
            Side3 = New Manifold.Line(Me.mvarTopRight, Me.mvarTopLeft)
            Side4 = New Manifold.Line(Me.mvarTopLeft, Me.mvarBottomLeft)


        End Function
    End Class

    ''' <summary>
    ''' Stores a center reference and a radius exactly as given; the radius is not checked for sign.
    ''' </summary>
    Private Class Circle
        Private mvarCenterPoint As Manifold.Point
        Private mvarRadius As Double

        Public Sub New(ByVal CenterPoint As Manifold.Point, ByVal Radius As Double)
            mvarCenterPoint = CenterPoint
            mvarRadius = Radius
        End Sub
        Public Property CenterPoint() As Manifold.Point
            Get
                CenterPoint = mvarCenterPoint
            End Get
            Set(ByVal Value As Manifold.Point)
                mvarCenterPoint = Value
            End Set
        End Property

        Public Property Radius() As Double
            Get
                Radius = mvarRadius
            End Get
            Set(ByVal Value As Double)
                mvarRadius = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A mutable 2-D point. Because it is a class, every Line or Rectangle holding the same
    ''' instance sees later changes to its X or Y.
    ''' </summary>
    Private Class Point
        Private mvarY As Double = 0
        Private mvarX As Double = 0


        ''' <summary>
        ''' Arguments come in the order x, then y, and both default to 0, so New Point() is the
        ''' origin, the same as the field initializers.
        ''' </summary>
        Public Sub New(Optional ByVal x As Double = 0, Optional ByVal y As Double = 0)
            mvarY = y
            mvarX = x
        End Sub

        Public Property Y() As Double
            Get
                Y = mvarY
            End Get
            Set(ByVal Value As Double)
                mvarY = Value
            End Set
        End Property
        Public Property X() As Double
            Get
                X = mvarX
            End Get
            Set(ByVal Value As Double)
                mvarX = Value
            End Set
        End Property
        ''' <summary>
        ''' Euclidean distance by Pythagoras. Example: (0,0) to (3,4) gives sqrt(9 + 16) = 5. The
        ''' result is symmetric, so a.DistanceToPoint(b) equals b.DistanceToPoint(a).
        ''' </summary>
        Public Function DistanceToPoint(ByVal P As Manifold.Point) As Double
            Return System.Math.Abs(System.Math.Sqrt((X - P.X) * (X - P.X) + (Y - P.Y) * (Y - P.Y)))
        End Function
    End Class
#End Region

#Region "XML Import Export"

    ''' <summary>
    ''' Builds the element tree Material_Properties, Finish, Color from the Material_Properties
    ''' property, with one attribute per string field. CreateElement only makes a node owned by
    ''' xmlDoc, so the caller must append the returned element into the document. The attribute
    ''' names match those ReadMaterialPropertiesFromXMLNode looks up.
    ''' </summary>
    Private Function GetMaterialPropertiesXMLNode(ByRef xmlDoc As System.Xml.XmlDocument) As System.Xml.XmlElement
        Dim nodMaterialProperties As System.Xml.XmlElement
        Dim nodFinish As System.Xml.XmlElement
        Dim nodColor As System.Xml.XmlElement

        nodMaterialProperties = xmlDoc.CreateElement("Material_Properties")
        nodMaterialProperties.SetAttribute("Category", Material_Properties.Category)
        nodMaterialProperties.SetAttribute("Name", Material_Properties.Name)
        nodMaterialProperties.SetAttribute("Type", Material_Properties.Type)
        nodMaterialProperties.SetAttribute("Code", Material_Properties.Code)
        nodMaterialProperties.SetAttribute("Description", Material_Properties.Description)
        nodFinish = xmlDoc.CreateElement("Finish")
        nodFinish.SetAttribute("Name", Material_Properties.Finish.Name)
        nodFinish.SetAttribute("Code", Material_Properties.Finish.Code)
        nodFinish.SetAttribute("Description", Material_Properties.Finish.Description)
        nodColor = xmlDoc.CreateElement("Color")
        nodColor.SetAttribute("Name", Material_Properties.Finish.Color.Name)
        nodColor.SetAttribute("Code", Material_Properties.Finish.Color.Code)
        nodColor.SetAttribute("Description", Material_Properties.Finish.Color.Description)
        ' Color goes into Finish before Finish goes into Material_Properties, giving the nesting
        ' the reader walks down: Material_Properties, then Finish, then Color.
        nodFinish.AppendChild(nodColor)
        nodMaterialProperties.AppendChild(nodFinish)
        Return nodMaterialProperties
    End Function

    ''' <summary>
    ''' Looks for a Material_Properties child of oNode, fills a local MaterialProperties, and
    ''' assigns it to Material_Properties in one step at the end. The local is needed because nested
    ''' fields of a structure returned by a property cannot be assigned in place. If the element is
    ''' absent, the property keeps its previous value.
    ''' </summary>
    Private Sub ReadMaterialPropertiesFromXMLNode(ByRef oNode As System.Xml.XmlNode)
        Dim nodMaterialProperties As System.Xml.XmlNode
        Dim nodFinish As System.Xml.XmlNode
        Dim nodColor As System.Xml.XmlNode
        ' A fresh structure local, so its strings start as Nothing; the fields of a missing Finish
        ' or Color element stay Nothing rather than "".
        Dim mProp As MaterialProperties
        ' Only the first XPath lookup runs under Resume Next. If it raises, nodMaterialProperties
        ' stays Nothing and the method changes nothing. Err.Clear resets the error object, and On
        ' Error GoTo 0 restores normal exception handling for the rest.
        On Error Resume Next
        nodMaterialProperties = oNode.SelectSingleNode("Material_Properties")

        If Err.Number <> 0 Then
            Err.Clear()
        End If
        On Error GoTo 0
        If Not nodMaterialProperties Is Nothing Then
            ' Every attribute follows one pattern: copy its InnerText when present, otherwise
            ' store "". An element with no attributes therefore yields empty strings, not Nothing.
            If Not nodMaterialProperties.Attributes.GetNamedItem("Category") Is Nothing Then
                mProp.Category = nodMaterialProperties.Attributes.GetNamedItem("Category").InnerText
            Else
                mProp.Category = ""
            End If
            If Not nodMaterialProperties.Attributes.GetNamedItem("Name") Is Nothing Then
                mProp.Name = nodMaterialProperties.Attributes.GetNamedItem("Name").InnerText
            Else
                mProp.Name = ""
            End If
            If Not nodMaterialProperties.Attributes.GetNamedItem("Type") Is Nothing Then
                mProp.Type = nodMaterialProperties.Attributes.GetNamedItem("Type").InnerText
            Else
                mProp.Type = ""
            End If
            If Not nodMaterialProperties.Attributes.GetNamedItem("Code") Is Nothing Then
                mProp.Code = nodMaterialProperties.Attributes.GetNamedItem("Code").InnerText
            Else
                mProp.Code = ""
            End If
            If Not nodMaterialProperties.Attributes.GetNamedItem("Description") Is Nothing Then
                mProp.Description = nodMaterialProperties.Attributes.GetNamedItem("Description").InnerText
            Else
                mProp.Description = ""
            End If
            ' This lookup and the Color lookup run after On Error GoTo 0, so an exception raised
            ' by either one reaches the caller.
            nodFinish = nodMaterialProperties.SelectSingleNode("Finish")

            If Err.Number <> 0 Then
                Err.Clear()
            End If
            On Error GoTo 0

            If Not nodFinish Is Nothing Then

                If Not nodFinish.Attributes.GetNamedItem("Name") Is Nothing Then
                    mProp.Finish.Name = nodFinish.Attributes.GetNamedItem("Name").InnerText
                Else
                    mProp.Finish.Name = ""
                End If
                If Not nodFinish.Attributes.GetNamedItem("Code") Is Nothing Then

                    mProp.Finish.Code = nodFinish.Attributes.GetNamedItem("Code").InnerText
                Else
                    mProp.Finish.Code = ""
                End If
                If Not nodFinish.Attributes.GetNamedItem("Description") Is Nothing Then
                    mProp.Finish.Description = nodFinish.Attributes.GetNamedItem("Description").InnerText
                Else
                    mProp.Finish.Description = ""
                End If
                nodColor = nodFinish.SelectSingleNode("Color")

                If Err.Number <> 0 Then
                    Err.Clear()
                End If
                On Error GoTo 0
                If Not nodColor Is Nothing Then
                    If Not nodColor.Attributes.GetNamedItem("Name") Is Nothing Then
                        ' Color fields are written two structure levels deep; this compiles
                        ' because mProp is a local variable, not a property.
                        mProp.Finish.Color.Name = nodColor.Attributes.GetNamedItem("Name").InnerText
                    Else
                        mProp.Finish.Color.Name = ""
                    End If
                    If Not nodColor.Attributes.GetNamedItem("Code") Is Nothing Then
                        mProp.Finish.Color.Code = nodColor.Attributes.GetNamedItem("Code").InnerText
                    Else
                        mProp.Finish.Color.Code = ""
                    End If
                    If Not nodColor.Attributes.GetNamedItem("Description") Is Nothing Then
                        mProp.Finish.Color.Description = nodColor.Attributes.GetNamedItem("Description").InnerText
                    Else
                        mProp.Finish.Color.Description = ""
                    End If
                End If
            End If
            ' Replaces the whole Material_Properties value, Finish and Color included, but only
            ' when the Material_Properties element was found.
            Material_Properties = mProp
        End If
    End Sub
    ''' <summary>
    ''' Builds a detached ManifoldQuoteInfo element with four attributes from the QuoteInfo
    ''' property, using the names ReadManifoldQuoteInfo reads back. Any failure is rethrown as a new
    ''' Exception holding the method name and the original message; the original is not attached as
    ''' InnerException.
    ''' </summary>
    Private Function GetManifoldQuoteInfoXMLNode(ByRef xmlDoc As System.Xml.XmlDocument) As System.Xml.XmlElement
        Dim nodQuoteInfo As System.Xml.XmlElement
        Try
            Dim mnodManifoldQuoteInfo As System.Xml.XmlElement
            mnodManifoldQuoteInfo = xmlDoc.CreateElement("ManifoldQuoteInfo")
            mnodManifoldQuoteInfo.SetAttribute("MachineName", QuoteInfo.MachineName)
            mnodManifoldQuoteInfo.SetAttribute("CustomerName", QuoteInfo.CustomerName)
            mnodManifoldQuoteInfo.SetAttribute("CompanyName", QuoteInfo.CompanyName)
            mnodManifoldQuoteInfo.SetAttribute("EMail", QuoteInfo.EMail)
            nodQuoteInfo = mnodManifoldQuoteInfo
        Catch ex As Exception
            Throw New Exception("Manifold::GetManifoldQuoteInfoXMLNode() Exception : " & ex.Message)
        End Try
        Return nodQuoteInfo
    End Function


    ''' <summary>
    ''' Reads the ManifoldQuoteInfo child of root and writes each attribute into the matching
    ''' mvarQuoteInfo field, with "" for a missing attribute. When the element is absent,
    ''' mvarQuoteInfo keeps whatever it held; when present, all four fields are overwritten.
    ''' </summary>
    Private Sub ReadManifoldQuoteInfo(ByRef root As System.Xml.XmlElement)
        Try
            Dim nodQuoteInfo As System.Xml.XmlNode

            nodQuoteInfo = root.SelectSingleNode("ManifoldQuoteInfo")

            If Not nodQuoteInfo Is Nothing Then

                If Not nodQuoteInfo.Attributes.GetNamedItem("MachineName") Is Nothing Then
                    mvarQuoteInfo.MachineName = nodQuoteInfo.Attributes.GetNamedItem("MachineName").InnerText
                Else
                    mvarQuoteInfo.MachineName = ""
                End If
                If Not nodQuoteInfo.Attributes.GetNamedItem("CustomerName") Is Nothing Then

                    mvarQuoteInfo.CustomerName = nodQuoteInfo.Attributes.GetNamedItem("CustomerName").InnerText
                Else
                    mvarQuoteInfo.CustomerName = ""
                End If
                If Not nodQuoteInfo.Attributes.GetNamedItem("CompanyName") Is Nothing Then
                    mvarQuoteInfo.CompanyName = nodQuoteInfo.Attributes.GetNamedItem("CompanyName").InnerText
                Else
                    mvarQuoteInfo.CompanyName = ""
                End If
                If Not nodQuoteInfo.Attributes.GetNamedItem("EMail") Is Nothing Then
                    mvarQuoteInfo.EMail = nodQuoteInfo.Attributes.GetNamedItem("EMail").InnerText
                Else
                    mvarQuoteInfo.EMail = ""
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Manifold::ReadManifoldQuoteInfo() Exception : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new StackValve and adds one component for each Component_Properties child of
    ''' stNode, in document order, each parsed by GetValvePropertyFromXMLElement. With no such
    ''' children an empty StackValve is returned. Errors are rethrown with this method's name
    ''' prefixed.
    ''' </summary>
    Private Function GetStackValveFromXMLElement(ByVal stNode As System.Xml.XmlNode) As StackValve
        Dim stValve As StackValve
        Dim compNodes As System.Xml.XmlNodeList
        Dim stCompoent As Cavity.ValveProperty
        Try
            stValve = New StackValve()
            compNodes = stNode.SelectNodes("Component_Properties")
            Dim i As Integer
            ' When Count is 0 the range is 0 To -1, so the body never runs.
            For i = 0 To compNodes.Count - 1
                Dim tempNode As Xml.XmlNode
                tempNode = compNodes.Item(i)
                stCompoent = Me.GetValvePropertyFromXMLElement(tempNode, False, Nothing)
                stValve.AddComponentProperty(stCompoent)
            Next i
            GetStackValveFromXMLElement = stValve
        Catch ex As Exception
            Throw New Exception("Manifold::GetStackValveFromXMLElement() Exception : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes all 25 ProjectDetails fields as attributes of a detached ProjectDetails element.
    ''' Every value is already a String, pressures, flows and temperatures included, so nothing is
    ''' formatted here. The names match those ReadProjectDetails looks up, so a written element
    ''' reads back into the same fields.
    ''' </summary>
    Private Function GetProjectDetailsXMLNode(ByRef xmlDoc As System.Xml.XmlDocument) As System.Xml.XmlElement

        Dim nodProjectDetails As System.Xml.XmlElement
        Try
            nodProjectDetails = xmlDoc.CreateElement("ProjectDetails")
            nodProjectDetails.SetAttribute("ProjectCode", ProjectDetail.ProjectCode)
            nodProjectDetails.SetAttribute("CustomerName", ProjectDetail.CustomerName)
            nodProjectDetails.SetAttribute("CustomerNumber", ProjectDetail.CustomerNumber)
            nodProjectDetails.SetAttribute("CustomerPartNumber", ProjectDetail.CustomerPartNumber)
            nodProjectDetails.SetAttribute("ReplacementPartNumber", ProjectDetail.ReplacementPartNumber)
            nodProjectDetails.SetAttribute("MaximumPressure", ProjectDetail.MaximumPressure)
            nodProjectDetails.SetAttribute("OperatingPressure", ProjectDetail.OperatingPressure)
            nodProjectDetails.SetAttribute("PressureUnit", ProjectDetail.PressureUnit)
            nodProjectDetails.SetAttribute("MinimumFlow", ProjectDetail.MinimumFlow)
            nodProjectDetails.SetAttribute("MaximumFlow", ProjectDetail.MaximumFlow)
            nodProjectDetails.SetAttribute("FlowUnit", ProjectDetail.FlowUnit)
            nodProjectDetails.SetAttribute("SealType", ProjectDetail.SealType)
            nodProjectDetails.SetAttribute("ApplicationType", ProjectDetail.ApplicationType)
            nodProjectDetails.SetAttribute("OperatingTemperature", ProjectDetail.OperatingTemperature)
            nodProjectDetails.SetAttribute("AmbientTemperature", ProjectDetail.AmbientTemperature)
            nodProjectDetails.SetAttribute("HasDesignConstrained", ProjectDetail.HasDesignConstrained)
            nodProjectDetails.SetAttribute("ApplicationNote", ProjectDetail.ApplicationNote)
            nodProjectDetails.SetAttribute("MountingHoleType", ProjectDetail.MountingHoleType)
            nodProjectDetails.SetAttribute("MountingStyle", ProjectDetail.MountingStyle)
            nodProjectDetails.SetAttribute("MountingHoleSize", ProjectDetail.MountingHoleSize)
            nodProjectDetails.SetAttribute("MountingHoleQty", ProjectDetail.MountingHoleQty)
            nodProjectDetails.SetAttribute("PipelineNumber", ProjectDetail.PipelineNumber)
            nodProjectDetails.SetAttribute("SAPNumber", ProjectDetail.SAPNumber)
            nodProjectDetails.SetAttribute("CoilVoltage", ProjectDetail.CoilVoltage)
            nodProjectDetails.SetAttribute("CoilTermination", ProjectDetail.CoilTermination)

            GetProjectDetailsXMLNode = nodProjectDetails

        Catch ex As Exception
            Throw New Exception("Manifold::GetProjectDetailsXMLNode() Exception : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors GetProjectDetailsXMLNode: each of the 25 attributes is copied into the matching
    ''' mvarProjectDetail field when present, and "" is stored otherwise. A missing ProjectDetails
    ''' element leaves mvarProjectDetail unchanged; a present one overwrites every field.
    ''' </summary>
    Private Sub ReadProjectDetails(ByRef root As System.Xml.XmlElement)
        Try
            Dim nodProjectDetails As System.Xml.XmlNode

            nodProjectDetails = root.SelectSingleNode("ProjectDetails")

            If Not nodProjectDetails Is Nothing Then
                ' InnerText is taken as a raw string with no numeric or unit validation, so a
                ' value such as MaximumPressure comes back exactly as it was written.
                If Not nodProjectDetails.Attributes.GetNamedItem("ProjectCode") Is Nothing Then
                    mvarProjectDetail.ProjectCode = nodProjectDetails.Attributes.GetNamedItem("ProjectCode").InnerText
                Else
                    mvarProjectDetail.ProjectCode = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("CustomerName") Is Nothing Then

                    mvarProjectDetail.CustomerName = nodProjectDetails.Attributes.GetNamedItem("CustomerName").InnerText
                Else
                    mvarProjectDetail.CustomerName = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("CustomerNumber") Is Nothing Then
                    mvarProjectDetail.CustomerNumber = nodProjectDetails.Attributes.GetNamedItem("CustomerNumber").InnerText
                Else
                    mvarProjectDetail.CustomerNumber = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("CustomerPartNumber") Is Nothing Then
                    mvarProjectDetail.CustomerPartNumber = nodProjectDetails.Attributes.GetNamedItem("CustomerPartNumber").InnerText
                Else
                    mvarProjectDetail.CustomerPartNumber = ""
                End If

                'ReplacementPartNumber

                If Not nodProjectDetails.Attributes.GetNamedItem("ReplacementPartNumber") Is Nothing Then
                    mvarProjectDetail.ReplacementPartNumber = nodProjectDetails.Attributes.GetNamedItem("ReplacementPartNumber").InnerText
                Else
                    mvarProjectDetail.ReplacementPartNumber = ""
                End If

                If Not nodProjectDetails.Attributes.GetNamedItem("MaximumPressure") Is Nothing Then
                    mvarProjectDetail.MaximumPressure = nodProjectDetails.Attributes.GetNamedItem("MaximumPressure").InnerText
                Else
                    mvarProjectDetail.MaximumPressure = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("OperatingPressure") Is Nothing Then
                    mvarProjectDetail.OperatingPressure = nodProjectDetails.Attributes.GetNamedItem("OperatingPressure").InnerText
                Else
                    mvarProjectDetail.OperatingPressure = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("PressureUnit") Is Nothing Then
                    mvarProjectDetail.PressureUnit = nodProjectDetails.Attributes.GetNamedItem("PressureUnit").InnerText
                Else
                    mvarProjectDetail.PressureUnit = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("MinimumFlow") Is Nothing Then
                    mvarProjectDetail.MinimumFlow = nodProjectDetails.Attributes.GetNamedItem("MinimumFlow").InnerText
                Else
                    mvarProjectDetail.MinimumFlow = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("MaximumFlow") Is Nothing Then
                    mvarProjectDetail.MaximumFlow = nodProjectDetails.Attributes.GetNamedItem("MaximumFlow").InnerText
                Else
                    mvarProjectDetail.MaximumFlow = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("FlowUnit") Is Nothing Then
                    mvarProjectDetail.FlowUnit = nodProjectDetails.Attributes.GetNamedItem("FlowUnit").InnerText
                Else
                    mvarProjectDetail.FlowUnit = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("SealType") Is Nothing Then
                    mvarProjectDetail.SealType = nodProjectDetails.Attributes.GetNamedItem("SealType").InnerText
                Else
                    mvarProjectDetail.SealType = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("ApplicationType") Is Nothing Then
                    mvarProjectDetail.ApplicationType = nodProjectDetails.Attributes.GetNamedItem("ApplicationType").InnerText
                Else
                    mvarProjectDetail.ApplicationType = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("OperatingTemperature") Is Nothing Then
                    mvarProjectDetail.OperatingTemperature = nodProjectDetails.Attributes.GetNamedItem("OperatingTemperature").InnerText
                Else
                    mvarProjectDetail.OperatingTemperature = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("AmbientTemperature") Is Nothing Then
                    mvarProjectDetail.AmbientTemperature = nodProjectDetails.Attributes.GetNamedItem("AmbientTemperature").InnerText
                Else
                    mvarProjectDetail.AmbientTemperature = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("HasDesignConstrained") Is Nothing Then
                    mvarProjectDetail.HasDesignConstrained = nodProjectDetails.Attributes.GetNamedItem("HasDesignConstrained").InnerText
                Else
                    mvarProjectDetail.HasDesignConstrained = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("ApplicationNote") Is Nothing Then
                    mvarProjectDetail.ApplicationNote = nodProjectDetails.Attributes.GetNamedItem("ApplicationNote").InnerText
                Else
                    mvarProjectDetail.ApplicationNote = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("MountingHoleType") Is Nothing Then
                    mvarProjectDetail.MountingHoleType = nodProjectDetails.Attributes.GetNamedItem("MountingHoleType").InnerText
                Else
                    mvarProjectDetail.MountingHoleType = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("MountingStyle") Is Nothing Then
                    mvarProjectDetail.MountingStyle = nodProjectDetails.Attributes.GetNamedItem("MountingStyle").InnerText
                Else
                    mvarProjectDetail.MountingStyle = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("MountingHoleSize") Is Nothing Then
                    mvarProjectDetail.MountingHoleSize = nodProjectDetails.Attributes.GetNamedItem("MountingHoleSize").InnerText
                Else
                    mvarProjectDetail.MountingHoleSize = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("MountingHoleQty") Is Nothing Then
                    mvarProjectDetail.MountingHoleQty = nodProjectDetails.Attributes.GetNamedItem("MountingHoleQty").InnerText
                Else
                    mvarProjectDetail.MountingHoleQty = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("PipelineNumber") Is Nothing Then
                    mvarProjectDetail.PipelineNumber = nodProjectDetails.Attributes.GetNamedItem("PipelineNumber").InnerText
                Else
                    mvarProjectDetail.PipelineNumber = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("SAPNumber") Is Nothing Then
                    mvarProjectDetail.SAPNumber = nodProjectDetails.Attributes.GetNamedItem("SAPNumber").InnerText
                Else
                    mvarProjectDetail.SAPNumber = ""
                End If
                If Not nodProjectDetails.Attributes.GetNamedItem("CoilVoltage") Is Nothing Then
                    mvarProjectDetail.CoilVoltage = nodProjectDetails.Attributes.GetNamedItem("CoilVoltage").InnerText
                Else
                    mvarProjectDetail.CoilVoltage = ""
                End If
                'CoilTermination
                If Not nodProjectDetails.Attributes.GetNamedItem("CoilTermination") Is Nothing Then
                    mvarProjectDetail.CoilTermination = nodProjectDetails.Attributes.GetNamedItem("CoilTermination").InnerText
                Else
                    mvarProjectDetail.CoilTermination = ""
                End If

            End If
        Catch ex As Exception
            ' The same wrapping as the other routines: the new Exception keeps only the message
            ' text of the original.
            Throw New Exception("Manifold::ReadProjectDetails() Exception : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Structures"

#Region "Project Specification"
    ''' <summary>
    ''' Every field is a String, including pressures, flows, temperatures and quantities, so the XML
    ''' routines copy values without conversion. Units are kept in their own fields, such as
    ''' PressureUnit and FlowUnit.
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
    ''' <summary>
    ''' The four fields written and read by the ManifoldQuoteInfo XML routines.
    ''' </summary>
    Public Structure ManifoldQuoteInfo
        Dim MachineName As String
        Dim CustomerName As String
        Dim CompanyName As String
        Dim EMail As String
    End Structure
#End Region

    ''' <summary>
    ''' Drill data held as text, diameter and length included.
    ''' </summary>
    Public Structure DrillInfo
        Dim Diameter As String
        Dim Length As String
        Dim ToolCode As String
        Dim ToolName As String
        Dim ShankDiameter As String
    End Structure

    ''' <summary>
    ''' Color, ManifoldPropertiesFinish and MaterialProperties nest the same way as the Color,
    ''' Finish and Material_Properties XML elements. Because they are structures, copying a
    ''' MaterialProperties also copies its Finish and Color.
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

    ''' <summary>
    ''' A plain 3-D triple, used below both for positions and for direction and normal vectors.
    ''' </summary>
    Public Structure Point3d
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
    End Structure

    ''' <summary>
    ''' Describes a chamfer on a named face: the face's bounding box, two distance and direction
    ''' pairs, an angle, a vmChamferType, and the face normal.
    ''' </summary>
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
    ''' Feature is typed Object, so any value fits. Under Option Strict Off, member access on it is
    ''' late-bound and checked only at run time; FeatureType is stored alongside it.
    ''' </summary>
    Public Structure MDToolsCutoutFeature
        Dim FeatureType As vmCutoutType
        Dim Feature As Object
    End Structure

    ''' <summary>
    ''' A rectangular cutout on a named face, given as a bounding box, a corner radius, and an
    ''' extrusion along ExtDirection to ExtrusionDepth.
    ''' </summary>
    Public Structure RectangularCutOut
        Dim FaceName As String
        Dim BoundingBoxMinPoint As Point3d
        Dim BoundingBoxMaxPoint As Point3d
        Dim CornerRadius As Double
        Dim ExtDirection As Point3d
        Dim ExtrusionDepth As Double
    End Structure


    Public Structure MaterialXSection
        Dim Side1 As String
        Dim Side2 As String
    End Structure

    ''' <summary>
    ''' NoOfHoles is a Short, so counts above 32767 do not fit in it.
    ''' </summary>
    Public Structure MountingHole
        Dim CCavity As Cavity
        Dim IsThrough As Boolean
        Dim NoOfHoles As Short
        Dim MinDist As Double
        Dim Unit As String
    End Structure
#End Region

#Region "Private Member Variables"

#End Region

End Class
