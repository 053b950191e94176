Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawSystem.Units.PageUnits

Imports HyDrawSystem
Imports ObvaRia
Imports HyDrawCAD_ObjectsManager

Partial Public Class SchematicCheck
    Inherits Form

    ''' <summary>
    ''' A symbol's axis-aligned bounding box in drawing coordinates, with its handle and the fields
    ''' used to tell symbols apart.
    ''' </summary>
    Private Structure AlignmentBoxData
        Dim XMax As Double
        Dim YMax As Double
        Dim XMin As Double
        Dim YMin As Double
        Dim ShapeHandle As String
        Dim ComponentType As String
        Dim ComponentGroup As String
        Dim ItemID As String

    End Structure

    Enum ErrorType
        NetListError = 1
        ''' <summary>
        ''' Later members take the next values in order, so ItemIDMissingError is 3 and
        ''' MultipleConnectionInOnePortError is 11.
        ''' </summary>
        ComponentDataMissingError = 2
        ItemIDMissingError
        DuplicateItemIDError
        ItemNotIncludedInPartListError
        OverlappingConnectionsError
        PortTypeError
        ConnectionTypeError
        HangingConnectionsError
        SelfCrossingConnectionsError
        MultipleConnectionInOnePortError
    End Enum


    ''' <summary>
    ''' Each extent argument is indexed with 0 for X and 1 for Y. Two boxes count as stacked when
    ''' their spans on one axis match within 20% of the larger size on that axis, and an edge of one
    ''' lies within Tolerance of the opposite edge of the other.
    ''' </summary>
    Private Function ISStackedSymbol(max1Ext As Object, min1Ext As Object, max2Ext As Object, min2Ext As Object, _
    Tolerance As Double) As Boolean
        Dim xdim1 As Double
        Dim ydim1 As Double

        ' get x and y dimension and take the larger of the two as reference 
        ' to determine whether or not to symbols interset. This elminate a
        ' false indication of two symbols crossing each other
        xdim1 = (max1Ext(0) - min1Ext(0)) * 0.2
        ' Example: widths 10 and 5 give xdim1 = 2, so both X minimums and both X maximums must
        ' each differ by less than 2.
        If xdim1 < (max2Ext(0) - min2Ext(0)) * 0.2 Then
            xdim1 = (max2Ext(0) - min2Ext(0)) * 0.2
        End If


        ydim1 = (max1Ext(1) - min1Ext(1)) * 0.2
        If ydim1 < (max2Ext(1) - min2Ext(1)) * 0.2 Then
            ydim1 = (max2Ext(1) - min2Ext(1)) * 0.2
        End If


        If ((Math.Abs(min1Ext(0) - min2Ext(0)) < xdim1) And _
             (Math.Abs(max1Ext(0) - max2Ext(0)) < xdim1)) Then
            ' if the x dim of each are equal then compare the y dim
            ' One should be lower than the other
            If (Math.Abs(min1Ext(1) - max2Ext(1)) < Tolerance) Then Return True 'one is stacked on top of other
            If (Math.Abs(max1Ext(1) - min2Ext(1)) < Tolerance) Then Return True  'one is stacked on top of other
        ElseIf ((Math.Abs(max1Ext(1) - max2Ext(1)) < ydim1) And _
                 (Math.Abs(min1Ext(1) - min2Ext(1)) < ydim1)) Then
            If (Math.Abs(max1Ext(0) - min2Ext(0)) < Tolerance) Then Return True 'one is stacked on top of other
            If (Math.Abs(min1Ext(0) - max2Ext(0)) < Tolerance) Then Return True  'one is stacked on top of other
        End If
        Return False
    End Function


    Private Sub AddAligmentBoxData(ByVal oEntity As BlockReference)
        Dim oExt As Extents3d


        Dim ItmAlignBxData As SchematicCheck.AlignmentBoxData
        Dim XDist, YDist, ItemRot As Double


        ItemRot = oEntity.Rotation
        If ItemRot <> 0 Then ItemRot = Math.PI / ItemRot
        ' The box is aligned to the drawing axes, so a rotated symbol gets the box around its
        ' rotated shape.
        oExt = oEntity.GeometryExtentsBestFit
        XDist = oExt.MaxPoint.X - oExt.MinPoint.X
        YDist = oExt.MaxPoint.Y - oExt.MinPoint.Y

        ItmAlignBxData = New SchematicCheck.AlignmentBoxData

        ItmAlignBxData.XMax = oExt.MaxPoint.X
        ItmAlignBxData.XMin = oExt.MinPoint.X
        ItmAlignBxData.YMax = oExt.MaxPoint.Y
        ItmAlignBxData.YMin = oExt.MinPoint.Y
        ' The handle text identifies the symbol for later checks.
        ItmAlignBxData.ShapeHandle = oEntity.ObjectId.Handle.ToString
        ItmAlignBxData.ItemID = oSymbolproperty.GetItemID(oEntity.ObjectId)
        ItmAlignBxData.ComponentType = oSymbolproperty.GetComponentType(oEntity)

        ItmAlignBxData.ComponentGroup = oSymbolproperty.GetComponentTypeGroup(oEntity)
        ' new component not updated with component group   
        ' since it was implemented sometime after code was first created
        If ItmAlignBxData.ComponentGroup = String.Empty Then
            ItmAlignBxData.ComponentGroup = ItmAlignBxData.ComponentType
        End If

        ' The Collection stores a boxed copy of the structure, so resetting the local afterwards
        ' leaves the stored entry unchanged.
        SymbolBoundingBoxColl.Add(ItmAlignBxData)
        ItmAlignBxData = Nothing
    End Sub

    Private Function IsRefEditMode() As Boolean
        Dim RefEditState As ObjectId

        ' This returns ObjectId.Null when no long transaction, such as an in-place reference edit,
        ' is active for the document.
        RefEditState = Application.LongTransactionManager.CurrentLongTransactionFor(oDoc)
        If RefEditState <> ObjectId.Null Then Return True

        Return False
    End Function

End Class
