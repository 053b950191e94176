Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Windows.Forms.Form
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime

Imports VelviNex


Partial Public Class ManifoldInterface
    ''' <summary>
    ''' Reads the "OrificeDisk" XData of oBlkRef. The first string item (XData code 1000) is turned
    ''' into a handle, and that block's component data is copied into a new Accessory added to
    ''' oAccessories. Only one accessory is added per call, because the loop returns on the first
    ''' string item. It returns that symbol's ItemID. It returns an empty string when there is no
    ''' XData, no string item, or any exception.
    ''' </summary>
    Private Function ReadOrificeDisc(ByVal acTrans As Transaction, ByVal oBlkRef As BlockReference, ByRef oAccessories As HyDrawSystem.Accessories) As String

        Try

            Dim oResBuf As ResultBuffer, objITem As TypedValue
            Dim ItemID As ObjectId, nBlockNumber As Integer
            Dim oBlk As BlockReference
            Dim strItemID As String


            oResBuf = oBlkRef.GetXDataForApplication("OrificeDisk")

            If oResBuf IsNot Nothing Then
                Dim oEnumerator As ResultBufferEnumerator = oResBuf.GetEnumerator()
                Do While oEnumerator.MoveNext()
                    objITem = oEnumerator.Current
                    ' Items with other type codes are skipped, so only string items are read as
                    ' handles.
                    If objITem.TypeCode = 1000 Then
                        strItemID = objITem.Value.ToString
                    Else
                        Continue Do
                    End If

                    ' The stored string is converted with CLng to build the Handle.
                    ' createIfNotFound is False, so only an existing object ID is looked up.
                    ItemID = acDoc.Database.GetObjectId(False, New Handle(CLng(strItemID)), nBlockNumber)
                    oBlk = CType(acTrans.GetObject(ItemID, OpenMode.ForRead), BlockReference)

                    Dim SymbIDComp As New HyDrawSystem.Component
                    HyDrawInsertSymb.ReadData(oBlk, SymbIDComp)
                    Dim OrificeDiskAccess As New HyDrawSystem.Accessory
                    OrificeDiskAccess.ModelData = SymbIDComp.ModelData
                    OrificeDiskAccess.ComponentType = SymbIDComp.ComponentType
                    OrificeDiskAccess.Application = SymbIDComp.Application
                    OrificeDiskAccess.LinkedData = SymbIDComp.LinkedData
                    oAccessories.Add(OrificeDiskAccess, False)
                    Return SymbIDComp.Symbol.ItemID.Value


                Loop
            End If
        Catch ex As System.Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' For each symbol in ManifoldLists, it collects the symbol's linked geometry files and those
    ''' of any stacked partners into oCADFiles, and partner cavity properties into a StackValve. It
    ''' then stores both on the cavity matching the symbol's component ID. Everything runs in one
    ''' transaction, which is committed at the end. A symbol that fails is reported and skipped.
    ''' </summary>
    Private Sub ReadStackData()

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim i As Integer
        Dim oBlkRef As BlockReference
        Dim oComp As HyDrawSystem.Component
        Dim oCADFiles As Collection
        Try
            ' Clearing here, not per symbol, makes the claim on partner blocks last across the
            ' whole run.
            CheckedSymbol.Clear()
            For i = 0 To ManifoldLists.Count - 1
                Try
                    oComp = New HyDrawSystem.Component
                    oBlkRef = CType(acTrans.GetObject(ManifoldLists(i), OpenMode.ForRead), BlockReference)
                    HyDrawInsertSymb.ReadData(oBlkRef, oComp)

                    Dim oDwgDocument As PrideLia.Cavity.Documents
                    oCADFiles = New Collection

                    ' Both the Nothing check and the Count check are needed before iterating. A symbol
                    ' without geometries leaves oCADFiles empty, not Nothing.
                    If oComp.LinkedData.LinkedGeometries IsNot Nothing Then
                        If oComp.LinkedData.LinkedGeometries.Count > 0 Then
                            For Each oDocument In oComp.LinkedData.LinkedGeometries
                                oDwgDocument = New Cavity.Documents
                                oDwgDocument.FileName = oDocument.FileName
                                oDwgDocument.FolderPath = oDocument.FolderPath
                                oDwgDocument.Description = oDocument.Description
                                oCADFiles.Add(oDwgDocument)
                            Next
                        End If
                    End If
                    Dim oStackValve As New StackValve

                    ' A symbol already taken as a partner of an earlier symbol skips the partner
                    ' search. Its cavity still gets its own files and an empty StackValve.
                    If CheckedSymbol.Contains(oBlkRef.ObjectId.ToString) = False Then
                        CheckedSymbol.Add(oBlkRef, oBlkRef.ObjectId.ToString)
                        CheckStackSymbols(acTrans, oBlkRef.ObjectId, oCADFiles, oStackValve)
                    End If

                    Dim ComponentID As String
                    ComponentID = HyDrawInsertSymb.GetItemID(oBlkRef.ObjectId)

                    Dim oCavity As Cavity
                    oCavity = ObjManifold.GetCavityByComponentID(ComponentID)
                    Dim CompPrpty As New Cavity.ValveProperty
                    If oCavity Is Nothing = False Then
                        ' A footprint cavity whose CavityID differs from its FootPrintID is
                        ' redirected, so the data is stored on the cavity named by FootPrintID.
                        If oCavity.IsFootPrint = True And oCavity.CavityID <> oCavity.FootPrintID Then
                            oCavity = ObjManifold.GetCavityByCavityID(oCavity.FootPrintID)
                            CompPrpty = oCavity.ComponentProperties
                            CompPrpty.LinkedCADFiles = oCADFiles
                            oCavity.StackValves = oStackValve
                            ' Written back through a fresh lookup of the same cavity. StackValves is
                            ' set on the looked-up object directly.
                            ObjManifold.GetCavityByCavityID(oCavity.FootPrintID).ComponentProperties = CompPrpty
                        Else
                            CompPrpty = oCavity.ComponentProperties
                            CompPrpty.LinkedCADFiles = oCADFiles
                            oCavity.StackValves = oStackValve
                            ObjManifold.GetCavityByComponentID(ComponentID).ComponentProperties = CompPrpty
                        End If
                    End If
                Catch ex As System.Exception
                    acDoc.Editor.WriteMessage(vbLf & "{0}", ex.Message)
                End Try
            Next
            ' Nothing is written to the drawing database. Commit only ends the read-only
            ' transaction. If no cavity matches, the symbol is skipped without error.
            acTrans.Commit()

        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Finds the partners of ParentObjectID. Any StackData XData is used first, and only when it is
    ''' absent are the UnconnectedsymolId blocks tested by extents. Each partner not yet in
    ''' CheckedSymbol is marked and its cavity properties are added to oStackValves. Its linked
    ''' geometries are appended to oCADFiles. No return type is declared, so the Boolean comes back
    ''' as Object.
    ''' </summary>
    Private Function CheckStackSymbols(ByVal acTrans As Transaction, ByVal ParentObjectID As ObjectId, ByRef oCADFiles As Collection, ByRef oStackValves As PrideLia.StackValve)

        'check Symbol for its stacked condition
        Dim i As Integer, oBlkRef As BlockReference
        Dim oCmp As New HyDrawSystem.Component
        Dim oDwgDocument As PrideLia.Cavity.Documents

        Dim StackedSymbolList As New ObjectIdCollection
        If IsStackedSymbols(ParentObjectID, StackedSymbolList) Then

            For i = 0 To StackedSymbolList.Count - 1
                oBlkRef = CType(acTrans.GetObject(StackedSymbolList(i), OpenMode.ForRead), BlockReference)

                ' oCmp is reassigned from ReadComp here. In the geometric branch one Component
                ' instance is refilled by ReadData for each candidate.
                oCmp = ReadComp(acTrans, oBlkRef)
                If CheckedSymbol.Contains(oBlkRef.ObjectId.ToString) = False Then
                    CheckedSymbol.Add(oBlkRef, oBlkRef.ObjectId.ToString)
                    Dim oCavitySub As Cavity = ReadCavityData(oCmp)
                    If oCavitySub Is Nothing = False Then
                        oStackValves.AddComponentProperty(oCavitySub.ComponentProperties)
                    End If


                    If oCmp.LinkedData.LinkedGeometries Is Nothing = False Then
                        If oCmp.LinkedData.LinkedGeometries.Count > 0 Then
                            For Each oDocument In oCmp.LinkedData.LinkedGeometries
                                oDwgDocument = New Cavity.Documents
                                oDwgDocument.FileName = oDocument.FileName
                                oDwgDocument.FolderPath = oDocument.FolderPath
                                oDwgDocument.Description = oDocument.Description
                                oCADFiles.Add(oDwgDocument)
                            Next
                        End If
                    End If

                End If
            Next
            ' The XData branch returns True even when every listed partner was already checked.
            Return True
        Else

            Dim ParBlkRef As BlockReference
            ParBlkRef = CType(acTrans.GetObject(ParentObjectID, OpenMode.ForRead), BlockReference)


            Dim ext As Extents3d
            Dim max1Ext(1) As Double, min1Ext(1) As Double
            ' Best-fit extents give the parent's box in X and Y. Index 0 is X and index 1 is Y, as
            ' ISStackedSymbol expects.
            ext = ParBlkRef.GeometryExtentsBestFit()
            max1Ext(0) = ext.MaxPoint.X
            max1Ext(1) = ext.MaxPoint.Y
            min1Ext(0) = ext.MinPoint.X : min1Ext(1) = ext.MinPoint.Y
            Dim DocIndex As Integer = 0
            ' Candidates already in CheckedSymbol still have their extents tested, but they add
            ' nothing and do not count.
            For i = 0 To UnconnectedsymolId.Count - 1


                oBlkRef = CType(acTrans.GetObject(UnconnectedsymolId(i), OpenMode.ForRead), BlockReference)
                Dim max2Ext(1) As Double, min2Ext(1) As Double
                ext = oBlkRef.GeometryExtentsBestFit()
                max2Ext(0) = ext.MaxPoint.X
                max2Ext(1) = ext.MaxPoint.Y
                min2Ext(0) = ext.MinPoint.X : min2Ext(1) = ext.MinPoint.Y
                Dim isStacked As Boolean = ISStackedSymbol(max1Ext, min1Ext, max2Ext, min2Ext)
                If isStacked = True Then

                    HyDrawInsertSymb.ReadData(oBlkRef, oCmp)
                    If CheckedSymbol.Contains(oBlkRef.ObjectId.ToString) = False Then
                        CheckedSymbol.Add(oBlkRef, oBlkRef.ObjectId.ToString)
                        Dim oCavitySub As Cavity = ReadCavityData(oCmp)
                        If oCavitySub Is Nothing = False Then
                            oStackValves.AddComponentProperty(oCavitySub.ComponentProperties)
                        End If

                        If oCmp.LinkedData.LinkedGeometries Is Nothing = False Then
                            If oCmp.LinkedData.LinkedGeometries.Count > 0 Then

                                For Each oDocument In oCmp.LinkedData.LinkedGeometries
                                    oDwgDocument = New Cavity.Documents
                                    oDwgDocument.FileName = oDocument.FileName
                                    oDwgDocument.FolderPath = oDocument.FolderPath
                                    oDwgDocument.Description = oDocument.Description
                                    oCADFiles.Add(oDwgDocument)
                                Next
                            End If
                        End If
                        ' DocIndex counts partners newly claimed in this call, so the result is
                        ' False when all touching blocks were already taken.
                        DocIndex += 1
                    End If
                End If

            Next
            If DocIndex > 0 Then
                Return True
            Else
                Return False
            End If
        End If

    End Function
    ''' <summary>
    ''' Opens its own transaction on the active document and reads the StackData XData of SymbolID,
    ''' filling SymbolIDCol with the object IDs of its string items. It returns True whenever that
    ''' XData exists, even with no string items. It returns False for non-block entities, missing
    ''' XData or any exception.
    ''' </summary>
    Public Shared Function IsStackedSymbols(ByVal SymbolID As ObjectId, ByRef SymbolIDCol As ObjectIdCollection) As Boolean
        Dim StackedSymbols As Boolean = False
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Try
            ' The caller's collection is emptied first, so on failure it holds nothing from an
            ' earlier call.
            SymbolIDCol.Clear()
            Dim StackentiT As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
            If TypeOf (StackentiT) Is BlockReference Then
                Dim StackBlkRef As BlockReference = StackentiT
                Dim XData As ResultBuffer = StackBlkRef.GetXDataForApplication(StackXData)
                Dim counter As Integer = 0
                If XData Is Nothing = False Then
                    Dim oEnum As ResultBufferEnumerator = XData.GetEnumerator()
                    Do While (oEnum.MoveNext())
                        Dim oItem As TypedValue = oEnum.Current
                        ' The type code is compared as text. 1000 is the XData string code.
                        If oItem.TypeCode.ToString.Equals("1000") Then
                            Dim SymbObjID As ObjectId = acDoc.Database.GetObjectId(False, New Handle(CLng(oItem.Value)), 0)
                            SymbolIDCol.Add(SymbObjID)
                        End If
                    Loop
                    StackedSymbols = True
                End If


            End If

            acTrans.Commit()


        Catch
            acTrans.Abort()
            Return False
        Finally
            acTrans.Dispose()
        End Try
        Return StackedSymbols
    End Function

    ''' <summary>
    ''' Recursive geometric search without XData. Each unchecked candidate that touches the box
    ''' given by min1Ext/max1Ext is claimed, its linked geometries are appended, and the search
    ''' restarts from the candidate's own box. A chain of touching blocks is collected this way.
    ''' CheckedSymbol stops the recursion, because a claimed block is never tested again.
    ''' </summary>
    Private Sub CheckStackSymbol(ByVal acTrans As Transaction, ByRef oCADFiles As Collection, ByVal min1Ext() As Double, max1Ext() As Double)


        Dim i As Integer, oBlkRef As BlockReference
        Dim ext As Extents3d
        Dim oComp As New HyDrawSystem.Component
        Dim oDwgDocument As PrideLia.Cavity.Documents

        ' The arrays are shared across iterations and passed into the recursive call, which
        ' reassigns their elements while the outer loop runs.
        Dim max2Ext(1) As Double, min2Ext(1) As Double
        For i = 0 To UnconnectedsymolId.Count - 1

            oBlkRef = CType(acTrans.GetObject(UnconnectedsymolId(i), OpenMode.ForRead), BlockReference)

            HyDrawInsertSymb.ReadData(oBlkRef, oComp)
            If CheckedSymbol.Contains(oBlkRef.ObjectId.ToString) = False Then
                ext = oBlkRef.GeometryExtentsBestFit()
                max2Ext(0) = ext.MaxPoint.X
                max2Ext(1) = ext.MaxPoint.Y
                min2Ext(0) = ext.MinPoint.X : min2Ext(1) = ext.MinPoint.Y
                Dim isStacked As Boolean = ISStackedSymbol(max1Ext, min1Ext, max2Ext, min2Ext)
                If isStacked = True Then

                    CheckedSymbol.Add(oBlkRef, oBlkRef.ObjectId.ToString)
                    HyDrawInsertSymb.ReadData(oBlkRef, oComp)

                    If oComp.LinkedData.LinkedGeometries Is Nothing = False Then
                        If oComp.LinkedData.LinkedGeometries.Count > 0 Then
                            For Each oDocument In oComp.LinkedData.LinkedGeometries
                                oDwgDocument = New Cavity.Documents
                                oDwgDocument.FileName = oDocument.FileName
                                oDwgDocument.FolderPath = oDocument.FolderPath
                                oDwgDocument.Description = oDocument.Description
                                oCADFiles.Add(oDwgDocument)
                            Next
                        End If
                    End If
                    ' The new box is the touching candidate's box, so the chain grows from the
                    ' block just found.
                    CheckStackSymbol(acTrans, oCADFiles, min2Ext, max2Ext)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Two boxes are stacked when they line up on one axis and touch on the other. The alignment
    ''' slack is 20% of the larger box size on that axis, and the touching tolerance is 0.1 in inch
    ''' drawings and 2.54 otherwise. For example, with inches, box 1 at x 0..10, y 0..5 and box 2 at
    ''' x 0.5..10.5, y 5.05..9 give differx 2. Both x edges differ by 0.5, and max1 y 5 against min2
    ''' y 5.05 differs by 0.05 &lt; 0.1, so the result is True.
    ''' </summary>
    Private Function ISStackedSymbol(ByVal max1Ext, ByVal min1Ext, ByVal max2Ext, ByVal min2Ext) As Boolean
        Dim differx As Double = (max1Ext(0) - min1Ext(0)) * 0.2
        If differx < (max2Ext(0) - min2Ext(0)) * 0.2 Then
            differx = (max2Ext(0) - min2Ext(0)) * 0.2
        End If
        Dim differy As Double = (max1Ext(1) - min1Ext(1)) * 0.2
        If differy < (max2Ext(1) - min2Ext(1)) * 0.2 Then
            differy = (max2Ext(1) - min2Ext(1)) * 0.2
        End If
        Dim error1 As Double
        If drgSettig.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inch Then
            error1 = 0.1
        Else
            error1 = 2.54
        End If

        ' This is ElseIf, so boxes aligned in X are never tested for side-by-side touching, even
        ' if they also align in Y.
        If Math.Abs(min1Ext(0) - min2Ext(0)) < differx And Math.Abs(max1Ext(0) - max2Ext(0)) < differx Then
            If Math.Abs(min1Ext(1) - max2Ext(1)) < error1 Then Return True
            If Math.Abs(max1Ext(1) - min2Ext(1)) < error1 Then Return True
        ElseIf Math.Abs(max1Ext(1) - max2Ext(1)) < differy And Math.Abs(min1Ext(1) - min2Ext(1)) < differy Then
            If Math.Abs(max1Ext(0) - min2Ext(0)) < error1 Then Return True
            If Math.Abs(min1Ext(0) - max2Ext(0)) < error1 Then Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Copies LinkedDocuments into oCollDoces and LinkedGeometries into oCADFiles as new
    ''' Cavity.Documents with the same file name, folder and description. A Nothing list is skipped,
    ''' and an empty one adds nothing.
    ''' </summary>
    Private Sub ReadLinkedData(ByVal oLinkedData As HyDrawSystem.LinkedData, ByRef oCollDoces As Collection, ByRef oCADFiles As Collection)
        Dim oDocument As HyDrawSystem.LinkedDocument
        Dim oDwgDocument As PrideLia.Cavity.Documents

        If oLinkedData.LinkedDocuments Is Nothing = False Then
            For Each oDocument In oLinkedData.LinkedDocuments
                oDwgDocument = New Cavity.Documents
                oDwgDocument.FileName = oDocument.FileName
                oDwgDocument.FolderPath = oDocument.FolderPath
                oDwgDocument.Description = oDocument.Description
                oCollDoces.Add(oDwgDocument)
            Next

        End If

        If oLinkedData.LinkedGeometries Is Nothing = False Then
            For Each oDocument In oLinkedData.LinkedGeometries
                oDwgDocument = New Cavity.Documents
                oDwgDocument.FileName = oDocument.FileName
                oDwgDocument.FolderPath = oDocument.FolderPath
                oDwgDocument.Description = oDocument.Description
                oCADFiles.Add(oDwgDocument)
            Next
        End If


    End Sub

 End Class
