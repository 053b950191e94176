Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_Connections
Imports TalvaBex
Imports ObvaRia
Imports HyDrawCAD_ObjectsManager
Imports CalvaTec
Imports HyDrawControls
Imports HyDrawSystem
Imports System.Drawing
Imports VestLocalization
Namespace Global.HyDrawCAD_PropertyManager
Partial Public Class PropertyManager
    Inherits UserControl





#Region "Add/Remove/Replace Port"

    ''' <summary>
    ''' Extents of the port being replaced. The new symbol is centred on its midpoint, so it must
    ''' hold the old port's extents before RelacePort runs.
    ''' </summary>
    Private Shared oldPosition As Extents3d
    ''' <summary>
    ''' Replaces the selected port inside one transaction: it inserts the new symbol, centres and
    ''' rotates it like the old one, copies properties and text, erases the old port, then rebuilds
    ''' connections, balloons, the parts list and the connection count. Any exception aborts every
    ''' step together.
    ''' </summary>
    Private Sub RelacePort(SelectedComp As Object, NewExternalPortSymbolName As String, oHyDwUtility As CUtility, ByRef NewPortID As ObjectId)
        Dim BlkHandle As String = SelectedComp.Symbol.ShapeID
        Dim ID As Long
        ' The shape ID is parsed as a decimal number with CLng, so it must hold the handle's
        ' decimal value. The parts list update below writes handles in the same decimal form.
        Dim OldPortObjectID As ObjectId = oDocument.Database.GetObjectId(False, New Handle(CLng(BlkHandle)), ID)
        ' With an empty name nothing is replaced, and NewPortID falls back to the old port's ID
        ' below.
        If NewExternalPortSymbolName <> String.Empty Then

            Using acTrans As Transaction = oTransactionManager.StartTransaction()
                Try

                    Dim OldBlkRef As BlockReference = acTrans.GetObject(OldPortObjectID, OpenMode.ForWrite)
                    Dim Itemid As String = String.Empty
                    Dim ErrString As String = String.Empty
                    Dim accDisplayPropLocationDict As New Dictionary(Of String, Point3d)
                    ' Read before anything changes: this gets the item ID and fills a map from
                    ' attribute tag to point, which UpdateDisplayTextLocation later applies to the
                    ' new symbol.
                    Itemid = GetReplaceSymbolInfo(OldBlkRef, accDisplayPropLocationDict)

                    'Insert new Port


                    Dim ExternalPortDB As New Database(False, True)
                    ' Opens the symbol drawing for reading only, with code-page conversion allowed
                    ' and an empty password.
                    ExternalPortDB.ReadDwgFile(NewExternalPortSymbolName, FileShare.Read, True, "")
                    Dim NewBRTid1 As ObjectId = oDocument.Database.Insert(String.Empty, ExternalPortDB, True)
                    ' Disposed as soon as Insert has copied its contents into the current
                    ' database.
                    ExternalPortDB.Dispose()

                    Dim SymInsert As New CInsertSymbol
                    ' Midpoint of the old extents, e.g. min (10,20,0) and max (14,26,0) give
                    ' (12,23,0). The same point is kept in InsertPoint for the recentring step
                    ' below.
                    SymInsert.InsertPointX = (oldPosition.MinPoint.X + oldPosition.MaxPoint.X) / 2
                    SymInsert.InsertPointY = (oldPosition.MinPoint.Y + oldPosition.MaxPoint.Y) / 2
                    SymInsert.InsertPointZ = (oldPosition.MinPoint.Z + oldPosition.MaxPoint.Z) / 2
                    Dim InsertPoint As New Point3d((oldPosition.MinPoint.X + oldPosition.MaxPoint.X) / 2, (oldPosition.MinPoint.Y + oldPosition.MaxPoint.Y) / 2, (oldPosition.MinPoint.Z + oldPosition.MaxPoint.Z) / 2)
                    SymInsert.DataLibrary = "Generic"
                    SymInsert.SymbolType = "Hydraulics"
                    SymInsert.ComponentType = "Port"
                    SymInsert.DrawingName = oHyDwUtility.GetFileName(NewExternalPortSymbolName)
                    SymInsert.DrawingFolderPath = oHyDwUtility.GetFolderPath(NewExternalPortSymbolName)
                    SymInsert.ItemID = Itemid
                    ' Places the symbol at the given point without prompting the user.
                    SymInsert.AskInsertionPoint = False
                    Dim NewBlkRef As ObjectId
                    ' On failure only the message is shown. NewBlkRef stays null, so the next
                    ' GetObject throws and the Catch aborts the transaction, which leaves the old
                    ' port unchanged.
                    If Not SymInsert.InsertSymbol(NewBlkRef, ErrString, True) Then
                        MsgBox(ErrString)
                    End If
                    Dim ReplaceNewBlck As BlockReference = acTrans.GetObject(NewBlkRef, OpenMode.ForRead)
                    'Update Properties
                    Dim MaxExt As Point3d = ReplaceNewBlck.GeometryExtentsBestFit.MaxPoint
                    Dim MinExt As Point3d = ReplaceNewBlck.GeometryExtentsBestFit.MinPoint
                    ' Despite its name, this is the centre of the newly inserted block's best-fit
                    ' extents. Moving that centre onto InsertPoint centres the new geometry where
                    ' the old geometry was, whatever the block's base point.
                    Dim OldCenter As New Point3d((MaxExt.X + MinExt.X) / 2, (MaxExt.Y + MinExt.Y) / 2, (MaxExt.Z + MinExt.Z) / 2)
                    Dim DisplcementMatrix As Matrix3d = Matrix3d.Displacement(OldCenter.GetVectorTo(InsertPoint))
                    ' The block was opened ForRead, so it must be upgraded before TransformBy can
                    ' change it.
                    ReplaceNewBlck.UpgradeOpen()
                    ReplaceNewBlck.TransformBy(DisplcementMatrix)
                    ReplaceNewBlck.DowngradeOpen()

                    ' Must run before OldBlkRef is erased, because it reads from the old block.
                    CopyPropToNewSymbol(acTrans, OldBlkRef, ReplaceNewBlck)


                    'Get the Envelope Data from the symbol which is replaced 
                    Dim AttachAlignment As Integer = 0
                    ' Envelope xdata: element 2 holds the attach alignment. The whole buffer is
                    ' copied unchanged onto the new block.
                    Dim oldSymbolXdatabuffer As ResultBuffer = OldBlkRef.GetXDataForApplication("EnvelopeData")
                    If oldSymbolXdatabuffer IsNot Nothing Then
                        Dim oldSymbolXdatabufferdata() As TypedValue = oldSymbolXdatabuffer.AsArray
                        'Apply the same xdata to the new symbol
                        AttachAlignment = oldSymbolXdatabufferdata(2).Value
                        ReplaceNewBlck.XData = oldSymbolXdatabuffer

                        'rotaion
                        Dim AttachSymbolRotation As Double = 0
                        ' RightTop maps to 90, DownRight to 180 and LeftDown to -90. Any other
                        ' value keeps 0, so RotateSymbol is still called but turns nothing.
                        If AttachAlignment = HyDrawCAD_CommonFunction.CcmnEnum.HDAttachAlignment.RightTop Then
                            AttachSymbolRotation = 90
                        ElseIf AttachAlignment = HyDrawCAD_CommonFunction.CcmnEnum.HDAttachAlignment.DownRight Then
                            AttachSymbolRotation = 180
                        ElseIf AttachAlignment = HyDrawCAD_CommonFunction.CcmnEnum.HDAttachAlignment.LeftDown Then
                            AttachSymbolRotation = -90 '270
                        End If
                        HyDrawCAD_CommonFunction.CCommand.RotateSymbol(acTrans, ReplaceNewBlck, AttachSymbolRotation)
                        ' Runs after the rotation because it places attributes against the rotated
                        ' symbol's extents.
                        setAttibuteAlignment(acTrans, ReplaceNewBlck, AttachAlignment)
                    End If


                    OldBlkRef.Erase()
                    ' Called before connections are rebuilt, with the new block's ID and the
                    ' shared property objects.
                    Call HyDrawObjectsManager.UpdateActiveHyDrawSystem(ReplaceNewBlck.ObjectId, oSymbolProperty, oConnectionProperty)

                    ' Set here so the ID is returned to the caller once the steps below succeed.
                    NewPortID = NewBlkRef

                    If polyLineList.Count > 0 Then
                        ConnectionReCreation(acTrans, ReplaceNewBlck)
                    End If

                    ' Restores the recorded attribute positions first, then copies text values and
                    ' styles from the old attributes.
                    UpdateDisplayTextLocation(acTrans, ReplaceNewBlck, accDisplayPropLocationDict)
                    UpdateAttributeTextOptions(acTrans, OldBlkRef, ReplaceNewBlck)

                    'Accessories 18-06-2015
                    Dim OldSymAccess As Accessories = oSymbolProperty.ReadAccessory(ReplaceNewBlck)
                    Dim ExsBalloonDistance As Double = PublicModule.objsettingsutilty.DisplayTextSize
                    If OldSymAccess.Count > 0 Then
                        For Each oHdAcc As Accessory In OldSymAccess
                            oSymbolProperty.DrawAccssryBalloon(ReplaceNewBlck.ObjectId, oHdAcc.NameID, True)
                        Next
                    End If
                    oSymbolProperty.ReDrawSymbolsBalloons(acTrans, ReplaceNewBlck, PublicModule.objsettingsutilty.BalloonType, False)
                    'update drawing list objects
                    Call HyDrawObjectsManager.UpdatePartListTableForReplace(OldPortObjectID.Handle.Value.ToString, NewPortID.Handle.Value.ToString, "VESTHyDrawPortsList")

                    'Update connection count on drawing settings table
                    ConnectionsManager.UpdateSymbolInfo(ReplaceNewBlck, Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
                    acTrans.Commit()
                Catch ex As Exception
                    ' Any failure rolls back the insert, the erase and every update together, and
                    ' no message is shown; the caller gets the old port's ID back below.
                    acTrans.Abort()
                    NewPortID = ObjectId.Null
                End Try
            End Using
        End If

        ' Gives the caller a usable ID when no replacement ran or none was made.
        If NewPortID.IsNull Then
            NewPortID = OldPortObjectID
        End If
        ' A second transaction only flags each listed polyline's graphics as modified, so it is
        ' redrawn. The geometry is not changed.
        If ConnectionToRecreateAfterPlugPort.Count > 0 Then
            Using acTrans As Transaction = oTransactionManager.StartTransaction()
                Try
                    For Each PolyID As ObjectId In ConnectionToRecreateAfterPlugPort
                        Dim acPoly As Polyline = acTrans.GetObject(PolyID, OpenMode.ForRead)
                        acPoly.RecordGraphicsModified(True)
                        acPoly.Dispose()
                    Next
                    ' Cleared only after every polyline has been flagged, so after a failure the
                    ' same IDs are flagged again on the next call.
                    ConnectionToRecreateAfterPlugPort = New List(Of ObjectId)
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Matches attributes by tag, case-sensitive. Each attribute of NewSymbol with a tag also on
    ''' OldSymbol takes the old one's text, height, rotation, style, justification, layer and
    ''' display properties. Although named the other way round, oldAttribute belongs to NewSymbol
    ''' and oNewAttrib to OldSymbol.
    ''' </summary>
    Public Sub UpdateAttributeTextOptions(acTrans As Transaction, ByRef OldSymbol As BlockReference, ByRef NewSymbol As BlockReference)
        Try
            ' ToDictionary throws if OldSymbol has two attributes with the same tag. The empty
            ' Catch then ends the method and nothing is copied. OldSymbol is erased by then, so
            ' its attributes are opened erased.
            Dim OldAttrs As Dictionary(Of String, AttributeReference) = OldSymbol.AttributeCollection.Cast(Of ObjectId).ToDictionary(Of String, AttributeReference)(Function(id) CType(acTrans.GetObject(id, OpenMode.ForRead, True), AttributeReference).Tag, Function(id) CType(acTrans.GetObject(id, OpenMode.ForRead, True), AttributeReference))
            For Each oldAttributeId As ObjectId In NewSymbol.AttributeCollection
                Dim oldAttribute As AttributeReference = acTrans.GetObject(oldAttributeId, OpenMode.ForWrite)
                If OldAttrs.ContainsKey(oldAttribute.Tag) Then
                    Dim oNewAttrib As AttributeReference = OldAttrs(oldAttribute.Tag)
                    'transfer to new attri
                    With oldAttribute
                        .TextString = oNewAttrib.TextString
                        .Height = oNewAttrib.Height
                        .Rotation = oNewAttrib.Rotation
                        .WidthFactor = oNewAttrib.WidthFactor
                        .Oblique = oNewAttrib.Oblique
                        .IsMirroredInX = oNewAttrib.IsMirroredInX
                        .IsMirroredInY = oNewAttrib.IsMirroredInY
                        .TextStyleId = oNewAttrib.TextStyleId
                        .Justify = oNewAttrib.Justify
                        .Layer = oNewAttrib.Layer
                        .Linetype = oNewAttrib.Linetype
                        .Color = oNewAttrib.Color
                        .LineWeight = oNewAttrib.LineWeight
                        .PlotStyleName = oNewAttrib.PlotStyleName
                    End With
                    oldAttribute.DowngradeOpen()
                End If
            Next
            ' Marks the block's graphics as modified so the attribute changes are redrawn.
            NewSymbol.RecordGraphicsModified(True)
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Moves each attribute of NewSymbol whose tag is in the dictionary to its recorded point.
    ''' Attributes with other tags keep the point they were inserted with, and any exception
    ''' silently stops the loop.
    ''' </summary>
    Public Sub UpdateDisplayTextLocation(acTrans As Transaction, ByRef NewSymbol As BlockReference, ReplacedSymbolDisplayPropLocationDict As Dictionary(Of String, Point3d))

        Try
            Dim acattrColl As AttributeCollection = NewSymbol.AttributeCollection


            For Each objID As ObjectId In acattrColl
                Dim AcadAttr As AttributeReference = acTrans.GetObject(objID, OpenMode.ForWrite)

                If ReplacedSymbolDisplayPropLocationDict.ContainsKey(AcadAttr.Tag.ToString) Then

                    ' Tags starting with "AccessoryID", or equal to "ITEM#" in any case, take the
                    ' point as their alignment point; every other tag takes it as its insertion
                    ' position. The dictionary lookup itself is case-sensitive.
                    If AcadAttr.Tag.StartsWith("AccessoryID") OrElse AcadAttr.Tag.ToUpperInvariant.Equals("ITEM#") Then
                        AcadAttr.AlignmentPoint = ReplacedSymbolDisplayPropLocationDict.Item(AcadAttr.Tag.ToString)
                    Else
                        AcadAttr.Position = ReplacedSymbolDisplayPropLocationDict.Item(AcadAttr.Tag.ToString)
                    End If
                End If
                AcadAttr.DowngradeOpen()
                AcadAttr.Dispose()
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Places each visible attribute just outside the symbol's best-fit extents, on the side given
    ''' by the alignment. For DownRight and RightTop, AccessoryNameOffset grows with each attribute,
    ''' so the attributes stack away from the symbol. Other alignment values move nothing.
    ''' </summary>
    Private Shared Sub setAttibuteAlignment(acTrans As Transaction, PortSymbol As BlockReference, ByVal Alignment As Integer)
        Dim MaxExt As Point3d = PortSymbol.GeometryExtentsBestFit.MaxPoint
        Dim MinExt As Point3d = PortSymbol.GeometryExtentsBestFit.MinPoint
        Dim Pt1, Pt2 As Point3d
        Dim attlst As New Collection
        Dim attColl As AttributeCollection = PortSymbol.AttributeCollection
        Dim AccessoryNameOffset As Double = 0
        Dim AccessoryPartNumberOffset As Double = 0
        For Each objID As ObjectId In attColl
            Dim AcadAttr As AttributeReference = acTrans.GetObject(objID, OpenMode.ForWrite)
            Try
                If AcadAttr.Invisible = False Then
                    Dim AttrExt As Extents3d
                    If AcadAttr.TextString.Trim <> String.Empty Then
                        AttrExt = AcadAttr.GeometricExtents
                    Else
                        AttrExt = New Extents3d(AcadAttr.Position, New Autodesk.AutoCAD.Geometry.Point3d(AcadAttr.Position.X + (AcadAttr.Height * 6), AcadAttr.Position.Y + (AcadAttr.Height), 0))
                    End If

                    ' The gap between symbol and text is half the text height.
                    Dim placementOffset As Double = AcadAttr.Height / 2

                    If Alignment = HyDrawCAD_CommonFunction.CcmnEnum.HDAttachAlignment.DownRight Then

                        Pt1 = AttrExt.MinPoint
                        ' Lifts the attribute's lower-left corner above the symbol's top. With
                        ' height 2 and MaxExt.Y 10, the first attribute goes to y 11 and the
                        ' offset becomes 3, so the next goes to y 14.
                        Pt2 = New Point3d(Pt1.X, MaxExt.Y + placementOffset + AccessoryNameOffset, 0)
                        Try
                            'FixSplOption   'This will not affect the the rotated PO's
                            AcadAttr.AlignmentPoint = AcadAttr.AlignmentPoint.TransformBy(Matrix3d.Displacement(Pt1.GetVectorTo(Pt2)))
                        Catch
                            ' Used if setting the alignment point throws; the same displacement
                            ' then moves Position instead.
                            AcadAttr.Position = AcadAttr.Position.TransformBy(Matrix3d.Displacement(Pt1.GetVectorTo(Pt2)))
                        End Try

                        AccessoryNameOffset += AcadAttr.Height + placementOffset
                    ElseIf Alignment = HyDrawCAD_CommonFunction.CcmnEnum.HDAttachAlignment.RightTop Then
                        Pt1 = AttrExt.MaxPoint
                        ' Puts the attribute's upper-right corner below the symbol's bottom edge.
                        ' Each further attribute goes lower by its height plus half its height.
                        Pt2 = New Point3d(Pt1.X, MinExt.Y - placementOffset - AccessoryNameOffset, 0)
                        Try
                            'FixSplOption   'This will not affect the the rotated PO's
                            AcadAttr.AlignmentPoint = AcadAttr.AlignmentPoint.TransformBy(Matrix3d.Displacement(Pt1.GetVectorTo(Pt2)))
                        Catch
                            AcadAttr.Position = AcadAttr.Position.TransformBy(Matrix3d.Displacement(Pt1.GetVectorTo(Pt2)))
                        End Try

                        AccessoryNameOffset += AcadAttr.Height + placementOffset
                    ElseIf Alignment = HyDrawCAD_CommonFunction.CcmnEnum.HDAttachAlignment.LeftDown Then
                        Dim extraoffset As Double = 0
                        ' Blank text has its right edge pushed two heights further right, so the
                        ' move places it two heights further left of the symbol.
                        If AcadAttr.TextString.Trim = String.Empty Then extraoffset = AcadAttr.Height * 2
                        Pt1 = New Point3d(AttrExt.MaxPoint.X + extraoffset, AttrExt.MaxPoint.Y, 0)
                        ' The right edge lands half a height left of the symbol, and the y value
                        ' is unchanged. Nothing is stacked for this alignment.
                        Pt2 = New Point3d(MinExt.X - placementOffset, Pt1.Y, 0)
                        Try
                            'FixSplOption   'This will not affect the the rotated PO's
                            AcadAttr.AlignmentPoint = AcadAttr.AlignmentPoint.TransformBy(Matrix3d.Displacement(Pt1.GetVectorTo(Pt2)))
                        Catch
                            AcadAttr.Position = AcadAttr.Position.TransformBy(Matrix3d.Displacement(Pt1.GetVectorTo(Pt2)))
                        End Try
                    ElseIf Alignment = HyDrawCAD_CommonFunction.CcmnEnum.HDAttachAlignment.UpLeft Then
                        Pt1 = AttrExt.MinPoint
                        Pt2 = New Point3d(MaxExt.X + placementOffset, Pt1.Y, 0)
                        ' Moves the left edge to half a height right of the symbol. Only Position
                        ' is moved here, with no alignment point attempt.
                        AcadAttr.Position = AcadAttr.Position.TransformBy(Matrix3d.Displacement(Pt1.GetVectorTo(Pt2)))
                    End If
                End If
            Catch
            End Try
            ' Runs after the inner Catch too, so every attribute opened for write is downgraded.
            AcadAttr.DowngradeOpen()
        Next
    End Sub

#End Region

End Class
End Namespace
