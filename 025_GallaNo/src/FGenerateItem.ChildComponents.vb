Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports VB = Microsoft.VisualBasic
Imports System.EventArgs
Imports System.Object
Imports System.Math
Imports System.Drawing.SystemIcons
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.GraphicsSystem
Imports HyDrawSystem
Imports ZalviNex_ObjectsManager
Imports HyDrawCAD2024_Utility
Imports ObvaRia
Imports ZalviNex_CommonFunction
Imports TalvaBex
Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form

#Region "Private Variable and structure"

#End Region
#Region "Child-subsystem construction"
    Private Sub AddChildComponent(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal oSubSystem As BlockReference)

        ' Any exception ends the walk early and is discarded. Records appended before it remain in
        ' both arrays, and the counters keep their advanced values.
        Try
            ' Opens the definition record behind the reference, so the loop sees entities in
            ' block-local coordinates rather than where the subsystem is placed.
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(oSubSystem.BlockTableRecord, OpenMode.ForRead)
            Dim oBlkTblEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            Dim bEnvelope As Boolean = False
            Do While oBlkTblEnum.MoveNext
                Dim oEnt As Entity = acTrans.GetObject(oBlkTblEnum.Current, OpenMode.ForRead)
                ' Entities that fail IsValidSymbol get no record and no accessory read.
                If (oSymbolProperty.IsValidSymbol(oEnt) = True) Then
                    If (oSymbolProperty.IsEnvelope(oEnt)) Then
                        bEnvelope = True
                        'Envelope
                        Dim plEnvelope As Polyline
                        ' This is an implicit cast, so an envelope entity that is not a Polyline
                        ' raises a cast error and stops the whole walk.
                        plEnvelope = oEnt
                        totalSymbol = totalSymbol + 1
                        ReDim Preserve ArrComponents(totalSymbol)
                        ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(plEnvelope, "ModelCode")
                        If (ArrComponents(totalSymbol).ModelCode Is Nothing) Then ArrComponents(totalSymbol).ModelCode = String.Empty
                        Dim MaxPoint As Point3d = plEnvelope.GeometricExtents.MaxPoint
                        Dim MinPoint As Point3d = plEnvelope.GeometricExtents.MinPoint
                        ' Takes the centre of the extents at Z 0 and maps it into the space the
                        ' subsystem is inserted in. For example, min (10,20) and max (30,60) give
                        ' local (20,40,0).
                        Dim pModelPos As Point3d = New Point3d(MinPoint.X + (MaxPoint.X - MinPoint.X) / 2, MinPoint.Y + (MaxPoint.Y - MinPoint.Y) / 2, 0).TransformBy(oSubSystem.BlockTransform)
                        ArrComponents(totalSymbol).SymbolObjID = plEnvelope.ObjectId
                        ArrComponents(totalSymbol).PinX = pModelPos.X
                        ArrComponents(totalSymbol).PinY = pModelPos.Y
                        ArrComponents(totalSymbol).ComponentType = oSymbolProperty.GetComponentType(oEnt)
                        ArrComponents(totalSymbol).ComponentTypeGroup = "Envelope"
                        ArrComponents(totalSymbol).IsEnvelope = True
                        ArrComponents(totalSymbol).IsSubSystem = True
                        'Accessories
                        Dim oListAccessory As New Accessories
                        ' Each accessory record carries the envelope's ObjectId and centre, so
                        ' accessories link back to their owner through SymbolObjID and are told
                        ' apart by AccessoryID.
                        oListAccessory = oSymbolProperty.ReadAccessory(plEnvelope)
                        If (oListAccessory.Count > 0) Then
                            For i As Int32 = 0 To oListAccessory.Count - 1
                                CompAccryCount = CompAccryCount + 1
                                ReDim Preserve ArrComponentAccessories(CompAccryCount)
                                ArrComponentAccessories(CompAccryCount).ModelCode = oListAccessory.Item(i).ModelData.Item("ModelCode").Value
                                ArrComponentAccessories(CompAccryCount).SymbolObjID = plEnvelope.ObjectId
                                ArrComponentAccessories(CompAccryCount).PinX = pModelPos.X
                                ArrComponentAccessories(CompAccryCount).PinY = pModelPos.Y
                                ArrComponentAccessories(CompAccryCount).AccessoryID = oListAccessory(i).NameID
                                ArrComponentAccessories(CompAccryCount).ComponentType = oListAccessory(i).ComponentType
                                ArrComponentAccessories(CompAccryCount).ComponentTypeGroup = "Envelope"
                                ArrComponentAccessories(CompAccryCount).IsEnvelope = True
                                ArrComponentAccessories(CompAccryCount).IsSubSystem = True
                            Next
                        End If
                        oListAccessory = Nothing
                    Else
                        'Component Item
                        Dim acBlkRef As BlockReference = oEnt
                        Dim ComponentType As String = oSymbolProperty.GetComponentType(acBlkRef)
                        bEnvelope = False
                        ' The comparison ignores case and surrounding spaces, so "none" and " None
                        ' " are both excluded from component records.
                        If (ComponentType.ToUpperInvariant.Trim <> "NONE") Then
                            ' Port symbols and connectors get no component record even when they
                            ' have a type.
                            If ((oSymbolProperty.IsPortSymbol(oEnt) = False) And (oSymbolProperty.IsHyDrawConnector(oEnt) = False)) Then
                                totalSymbol = totalSymbol + 1
                                ReDim Preserve ArrComponents(totalSymbol)
                                ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(acBlkRef, "ModelCode")
                                If (ArrComponents(totalSymbol).ModelCode Is Nothing) Then ArrComponents(totalSymbol).ModelCode = String.Empty
                                ArrComponents(totalSymbol).SymbolObjID = acBlkRef.ObjectId
                                ' Maps the local insertion point into the space the subsystem is
                                ' inserted in. For example, a subsystem at (100,50) with no
                                ' rotation or scale moves local (5,5) to (105,55).
                                ArrComponents(totalSymbol).PinX = acBlkRef.Position.TransformBy(oSubSystem.BlockTransform).X
                                ArrComponents(totalSymbol).PinY = acBlkRef.Position.TransformBy(oSubSystem.BlockTransform).Y
                                ArrComponents(totalSymbol).ComponentType = ComponentType
                                ArrComponents(totalSymbol).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(acBlkRef)
                                ArrComponents(totalSymbol).IsEnvelope = False
                                ArrComponents(totalSymbol).IsSubSystem = True
                            End If
                        End If
                        ' bEnvelope was set False just above, so accessories are read for every
                        ' non-envelope valid symbol, including the ports, connectors and NONE-type
                        ' symbols skipped above.
                        If (bEnvelope = False) Then
                            Dim oListAccessory As New Accessories
                            oListAccessory = oSymbolProperty.ReadAccessory(acBlkRef)
                            If (oListAccessory.Count > 0) Then
                                For i As Int32 = 0 To oListAccessory.Count - 1
                                    CompAccryCount = CompAccryCount + 1
                                    ReDim Preserve ArrComponentAccessories(CompAccryCount)
                                    ArrComponentAccessories(CompAccryCount).ModelCode = oListAccessory.Item(i).ModelData.Item("ModelCode").Value
                                    ArrComponentAccessories(CompAccryCount).SymbolObjID = acBlkRef.ObjectId
                                    ' These positions take the BlockTransform-mapped insertion
                                    ' point, the same one used for the component record.
                                    ArrComponentAccessories(CompAccryCount).PinX = acBlkRef.Position.TransformBy(oSubSystem.BlockTransform).X
                                    ArrComponentAccessories(CompAccryCount).PinY = acBlkRef.Position.TransformBy(oSubSystem.BlockTransform).Y
                                    ArrComponentAccessories(CompAccryCount).AccessoryID = oListAccessory.Item(i).NameID
                                    ArrComponentAccessories(CompAccryCount).ComponentType = oListAccessory.Item(i).ComponentType
                                    ' Accessories inherit the type group of the block they hang
                                    ' on, not a group of their own.
                                    ArrComponentAccessories(CompAccryCount).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(acBlkRef)
                                    ArrComponentAccessories(CompAccryCount).IsEnvelope = False
                                    ArrComponentAccessories(CompAccryCount).IsSubSystem = True
                                Next
                            End If
                            oListAccessory = Nothing
                        End If
                    End If
                End If
            Loop
        Catch ex As Exception

        End Try

    End Sub
#End Region

End Class
