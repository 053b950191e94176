Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD_CommonFunction
Imports JalmeLia.Utilities
Imports HyDrawSystem
Imports System.ComponentModel
Imports System.Security.AccessControl
Imports VestLocalization
Partial Public Class AddSymbol
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Crops a copy of the image to its non-white content with a one-pixel margin. Example: for
    ''' content in columns 30 to 40 and rows 10 to 20, the edges are 29, 41, 9 and 21, giving
    ''' Rectangle(29, 9, 12, 12).
    ''' </summary>
    Private Function RemoveWhiteSpaceFromImage(myImage As System.Drawing.Image) As Bitmap
        Dim originalImage As Bitmap = New Bitmap(myImage)

        ' Mode 3 scans from the last row upward and returns one past the lowest non-white row,
        ' which is the exclusive lower edge in image coordinates. Mode 1 returns the upper edge,
        ' so topY - bottomY is the crop height.
        Dim topY As Integer = GetNonWhitePixel(originalImage, 3)
        Dim leftX As Integer = GetNonWhitePixel(originalImage, 2)
        Dim bottomY As Integer = GetNonWhitePixel(originalImage, 1)
        Dim rightX As Integer = GetNonWhitePixel(originalImage, 4)

        Try
            Dim cropRectangle As Rectangle = New Rectangle(leftX,
                                                           bottomY,
                                                           rightX - leftX,
                                                           topY - bottomY)

            ' An all-white image makes every edge 0, which gives a zero-size rectangle. If Clone
            ' throws for that or any other rectangle, the uncropped copy is returned instead.
            Dim croppedImage As Bitmap = originalImage.Clone(cropRectangle,
                                                             originalImage.PixelFormat)

            originalImage.Dispose()
            Return croppedImage
        Catch ex As Exception
            Return originalImage
        End Try

    End Function
    ''' <summary>
    ''' Returns a crop edge for the bitmap. Modes 1 and 2 return the first non-white row or column
    ''' minus one, clamped at 0. Modes 3 and 4 return the last non-white row or column plus one,
    ''' capped at Height or Width. An all-white bitmap or an unknown mode returns 0. GetPixel is
    ''' called once per pixel until a hit, so a mostly white image costs close to Width × Height
    ''' calls.
    ''' </summary>
    Public Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
        Dim lWidth As Integer
        Dim lHeight As Integer
        Dim objColor As System.Drawing.Color

        Select Case iPixelType

            Case 1                       ' Get topmost row with non-white pixel

                For lHeight = 0 To objBmp.Height - 1
                    For lWidth = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(lWidth, lHeight)
                        ' Hex gives "FF" only for 255 and fewer digits for smaller values, so the
                        ' joined string equals "FFFFFF" only when R, G and B are all 255. Any
                        ' other colour counts as content, and alpha is ignored.
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then

                            If lHeight = 0 Then Return lHeight
                            Return (lHeight - 1)

                        End If
                    Next
                Next

            Case 2                       ' Get leftmost column with non-white pixel

                For lWidth = 0 To objBmp.Width - 1
                    For lHeight = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(lWidth, lHeight)
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then

                            If lWidth = 0 Then Return lWidth
                            Return (lWidth - 1)

                        End If
                    Next
                Next

            Case 3                       ' Get bottommost row with non-white pixel

                For lHeight = (objBmp.Height - 1) To 0 Step -1
                    For lWidth = 0 To objBmp.Width - 1
                        objColor = objBmp.GetPixel(lWidth, lHeight)
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then

                            ' A hit on the last row returns Height rather than Height + 1, so the
                            ' exclusive edge stays inside the bitmap.
                            If lHeight = objBmp.Height - 1 Then Return objBmp.Height
                            Return (lHeight + 1)

                        End If
                    Next
                Next

            Case 4                       ' Get rightmost column with non-white pixel

                For lWidth = (objBmp.Width - 1) To 0 Step -1
                    For lHeight = 0 To objBmp.Height - 1
                        objColor = objBmp.GetPixel(lWidth, lHeight)
                        If Hex(objColor.R) & Hex(objColor.G) & Hex(objColor.B) <> "FFFFFF" Then

                            If lWidth = objBmp.Width - 1 Then Return objBmp.Width
                            Return (lWidth + 1)

                        End If
                    Next
                Next
        End Select
        Return 0
    End Function
    ''' <summary>
    ''' Looks in model space for a DBPoint that carries "InsertionPoint" XData and returns its
    ''' position. The first match in enumeration order wins. If none is found, the user prompt and
    ''' its automatic fallbacks are run while the lock and transaction are still open. If an
    ''' exception reaches the outer catch, the transaction is aborted and the result is whatever was
    ''' assigned so far, starting at the origin.
    ''' </summary>
    Private Function GetInsertionPointFromDBPoint(oDoc As Document, ValidSymbolCount As Integer, SelectedEntities() As ObjectId) As Point3d
        Dim XDataList As New ResultBuffer

        '  Obtain a lock on the document  
        GetInsertionPointFromDBPoint = New Point3d


        ' The prompt in GetInsertionPointFromUser runs inside this lock and transaction, so both
        ' stay open until the user answers.
        Dim ThisDocLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite)
        Dim transaction As Transaction = oDoc.Database().TransactionManager.StartTransaction()
        Dim IsDbPointFound As Boolean = False
        Try
            Try

                Dim objEntity As Entity
                ' Open block table as read so we can get the model space id  
                Dim blockTable As BlockTable = transaction.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead)
                ' Open block table record Model space as write  
                Dim blockTableRecord As BlockTableRecord = transaction.GetObject(blockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                Dim entEn As BlockTableRecordEnumerator = blockTableRecord.GetEnumerator
                ' Traverse through the list of objects in the current space  
                While entEn.MoveNext()
                    objEntity = transaction.GetObject(entEn.Current, OpenMode.ForRead)
                    ' Check each entity to see if it's a DB Point  
                    If TypeOf objEntity Is DBPoint Then
                        Dim CurrentPoint As DBPoint = CType(objEntity, DBPoint)
                        XDataList = objEntity.GetXDataForApplication("InsertionPoint")
                        ' Unless an entity's associated DBPoint is found to specify the location of where's it should be inserted, the insertion point will be requested from the user during the rest of operation.  
                        If XDataList IsNot Nothing Then
                            ' The first TypedValue of an application's XData is its registered
                            ' application name, so the point display mode and size are read from
                            ' entries 1 and 2.
                            Dim XDataSymbol As TypedValue() = XDataList.AsArray()


                            ' Missing or non-numeric entries leave Pdmode and Pdsize unchanged.
                            ' Position is still taken from the point.
                            Try
                                oDoc.Database.Pdmode = CInt(XDataSymbol(1).Value)
                                oDoc.Database.Pdsize = CDbl(XDataSymbol(2).Value)
                            Catch ex As Exception
                            End Try
                            GetInsertionPointFromDBPoint = CurrentPoint.Position
                            IsDbPointFound = True
                            Exit While 'once the DBPoint corresponding to the clicked added symbol has been found we can exit the loop.
                        End If
                    End If
                End While

                ' With no marked point the choice falls to the user, and pressing Escape leads to
                ' the automatic base point by library type.
                If Not IsDbPointFound Then
                    GetInsertionPointFromDBPoint = GetInsertionPointFromUser(oDoc, ValidSymbolCount, SelectedEntities)
                End If

                transaction.Commit()

            Catch ex As Exception
                transaction.Abort()
            End Try
        Finally
            transaction.Dispose()
            ' Dispose of the lock object in a controlled manner  
            ' to avoid a crash at document close (this was a bug  
            ' in AutoCAD prior to 2010).  
            ThisDocLock.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Clears the pickfirst selection and asks for a point. A picked point is returned as is. Any
    ''' other status, such as Escape, falls back by LibraryType: COMPONENT uses GetInsertionPoint,
    ''' SUBSYSTEM uses GetSubSystemInsertionPoint, and anything else uses GetPortInsertionPoint,
    ''' each given the selected entities.
    ''' </summary>
    Private Function GetInsertionPointFromUser(oDoc As Document, ValidSymbolCount As Integer, SelectedEntities() As ObjectId) As Point3d
        oDoc.Editor.SetImpliedSelection(New ObjectId() {})
        Dim SelectedPoint As New Point3d
        Dim oEditor As Editor = oDoc.Editor
        Dim ResMan As New ResManager
        Dim PPO As New PromptPointOptions(vbLf & ResMan.GetString("SpecifyInsertionPoint") & " or press escape for automatic base point")
        Dim PPR As PromptPointResult = oEditor.GetPoint(PPO)
        ' Both conditions are evaluated with And, so only OK and Keyword are treated as a picked
        ' point.
        If (PPR.Status <> PromptStatus.OK) And (PPR.Status <> PromptStatus.Keyword) Then
            If LibraryType.ToUpperInvariant.Equals("COMPONENT") Then
                Return GetInsertionPoint(ValidSymbolCount, SelectedEntities)
            ElseIf LibraryType.ToUpperInvariant.Equals("SUBSYSTEM") Then
                Return GetSubSystemInsertionPoint(ValidSymbolCount, SelectedEntities)
            Else
                Return GetPortInsertionPoint(SelectedEntities)
            End If
        Else
            HyDrawCAD_CommonFunction.MiscMethods.acedPostCommandPrompt()
            SelectedPoint = PPR.Value
            PPO.BasePoint = SelectedPoint
            PPO.UseBasePoint = True
            Return SelectedPoint
        End If
    End Function
    ''' <summary>
    ''' Computes a base point for a component. A count of 0 treats the selection as loose geometry
    ''' and uses the centre of the combined extents of everything except attributes and text. A
    ''' count of 1 uses the centre of the first non-port block and the PORT blocks inside its
    ''' definition. A port from the direction dictionaries, if any, then replaces the centre. For
    ''' any other count the centre stays at the origin.
    ''' </summary>
    Private Function GetInsertionPoint(ValidSymbolCount As Integer, SelectedEntities() As ObjectId) As Point3d
        Dim Objidcol As New ObjectIdCollection
        Dim basePoint As New Point3d
        Dim CenterPoint As New Point3d
        Dim objListofXCoordinate As New List(Of Double)
        Dim objListofYCoordinate As New List(Of Double)
        Dim PortDictionary As New Dictionary(Of String, Point3d)
        Dim PortPointDictionary As New Dictionary(Of String, Point3d)
        Dim BlockTopRightPoint As New Point3d
        Dim BlockBottomLeftPoint As New Point3d

        Dim Trans1 As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
        Try

            Dim objIdindex As Integer = 0
            While objIdindex <= SelectedEntities.Length - 1

                Dim ActiveEntity As Entity = Trans1.GetObject(SelectedEntities(objIdindex), OpenMode.ForRead)
                ' Attributes and text are left out of the bounding lists, so labels do not shift
                ' the centre.
                If Not TypeOf ActiveEntity Is AttributeReference And Not TypeOf ActiveEntity Is DBText Then
                    BlockTopRightPoint = ActiveEntity.GeometricExtents.MaxPoint
                    BlockBottomLeftPoint = ActiveEntity.GeometricExtents.MinPoint
                    objListofXCoordinate.Add(BlockTopRightPoint.X)
                    objListofXCoordinate.Add(BlockBottomLeftPoint.X)
                    objListofYCoordinate.Add(BlockTopRightPoint.Y)
                    objListofYCoordinate.Add(BlockBottomLeftPoint.Y)
                End If
                If TypeOf ActiveEntity Is BlockReference Then
                    Dim activeBlRef As BlockReference = ActiveEntity
                    Dim activeBlRefDef As String = activeBlRef.Name
                    ' Top-level PORT blocks are only gathered here. They feed
                    ' CheckPortPositionForExplodedBlock when the count is 0.
                    If activeBlRefDef.ToUpperInvariant = "PORT" Then
                        Objidcol.Add(activeBlRef.ObjectId)
                    Else
                        If ValidSymbolCount = 1 Then
                            ' Best-fit extents are used for the block's centre, while the bounding
                            ' lists above hold the ordinary GeometricExtents.
                            BlockTopRightPoint = activeBlRef.GeometryExtentsBestFit().MaxPoint
                            BlockBottomLeftPoint = activeBlRef.GeometryExtentsBestFit().MinPoint
                            CenterPoint = New Point3d((BlockTopRightPoint.X + BlockBottomLeftPoint.X) / 2, (BlockTopRightPoint.Y + BlockBottomLeftPoint.Y) / 2, 0)
                            Dim blTbRec As BlockTableRecord = Trans1.GetObject(activeBlRef.BlockTableRecord, OpenMode.ForRead)
                            Dim BlTableRecEnum As BlockTableRecordEnumerator = blTbRec.GetEnumerator
                            While BlTableRecEnum.MoveNext()
                                Dim ActiveObjId As DBObject = Trans1.GetObject(BlTableRecEnum.Current, OpenMode.ForRead)
                                If TypeOf ActiveObjId Is BlockReference Then
                                    Dim SubBlock As BlockReference = ActiveObjId
                                    Dim SubBlockName As String = SubBlock.Name
                                    If SubBlockName.ToUpperInvariant = "PORT" Then
                                        Objidcol.Add(ActiveObjId.ObjectId)
                                    End If
                                End If
                            End While
                            CheckPortPositionForBlockReference(activeBlRef, Objidcol, Trans1)


                            ' Only the first non-port block in the selection is examined when the
                            ' count is 1.
                            Exit While
                        End If
                    End If

                End If
                objIdindex += 1
            End While

            'Get base point for explored block & text only
            Dim MaxXCoord As Double
            Dim YCoord As Double
            Dim MinXCoord As Double
            ' Sorting puts the minimum first and the maximum last. If no entity added extents,
            ' indexing the empty list throws, the transaction is aborted and the origin is
            ' returned.
            If ValidSymbolCount = 0 Then
                objListofXCoordinate.Sort()
                objListofYCoordinate.Sort()
                MaxXCoord = objListofXCoordinate(objListofXCoordinate.Count - 1)
                YCoord = objListofYCoordinate(objListofYCoordinate.Count - 1)
                MinXCoord = objListofXCoordinate(0)
                Dim MinYCoord As Double = objListofYCoordinate(0)
                BlockTopRightPoint = New Point3d(MaxXCoord, YCoord, 0)
                BlockBottomLeftPoint = New Point3d(MinXCoord, MinYCoord, 0)
                CenterPoint = New Point3d((BlockTopRightPoint.X + BlockBottomLeftPoint.X) / 2, (BlockTopRightPoint.Y + BlockBottomLeftPoint.Y) / 2, 0)
                basePoint = CenterPoint
                CheckPortPositionForExplodedBlock(Objidcol, Trans1, SelectedEntities)
            End If

            'Then find actual insert point 
            If BottomPortsDictionary.Count > 0 Then ' checking bottom ports first
                basePoint = FindInsertionPointBottomAndTop(BottomPortsDictionary, CenterPoint)
            ElseIf TopPortsDictionary.Count > 0 Then 'checking top ports
                basePoint = FindInsertionPointBottomAndTop(TopPortsDictionary, CenterPoint)
            ElseIf LeftPortsDictionary.Count > 0 Then 'checking left ports
                basePoint = FindInsertionPointLeftAndRight(LeftPortsDictionary, CenterPoint)
            ElseIf RightPortsDictionary.Count > 0 Then 'checking right ports
                basePoint = FindInsertionPointLeftAndRight(RightPortsDictionary, CenterPoint)
            Else
                basePoint = CenterPoint
            End If

            Trans1.Commit()
        Catch ex As System.Exception
            Trans1.Abort()
        Finally
            Trans1.Dispose()
        End Try
        ' The dictionaries are replaced after every run, even a failed one, so ports from this
        ' symbol never carry into the next call.
        BottomPortsDictionary = New Dictionary(Of Point3d, String)
        TopPortsDictionary = New Dictionary(Of Point3d, String)
        LeftPortsDictionary = New Dictionary(Of Point3d, String)
        RightPortsDictionary = New Dictionary(Of Point3d, String)
        Return basePoint
    End Function
    ''' <summary>
    ''' Picks a port on a horizontal edge. The first port tagged "P" in enumeration order wins
    ''' outright. Otherwise ports at or left of the centre X are preferred, taking the nearest;
    ''' ports right of centre are used only if none lie to the left. Example: with centre X 10 and
    ''' ports at X 4, 8 and 15, the one at 8 is returned.
    ''' </summary>
    Private Function FindInsertionPointBottomAndTop(PortDictionary As Dictionary(Of Point3d, String), CenterPoint As Point3d) As Point3d
        ' 1000 is both the starting best distance and the "not found" marker. A port 1000 or more
        ' units from the centre is never chosen, and if every port is that far, the origin is
        ' returned.
        Dim DistanceFromLeftPort As Double = 1000
        Dim DistanceFromRightPort As Double = 1000
        Dim ClosestPortToTheLeft As New Point3d
        Dim ClosestPortToTheRight As New Point3d
        Dim PossibleInsertionPoint As New Point3d
        If PortDictionary.ContainsValue("P") Then

            For Each CurrentDictionaryEntry In PortDictionary
                If CurrentDictionaryEntry.Value.Equals("P") Then
                    ClosestPortToTheRight = CurrentDictionaryEntry.Key
                    PossibleInsertionPoint = ClosestPortToTheRight
                    Return PossibleInsertionPoint
                End If

            Next
        Else
            For Each PortEntry In PortDictionary
                ' A port exactly at the centre X counts as left, with distance 0.
                If PortEntry.Key.X <= CenterPoint.X Then
                    If DistanceFromLeftPort > CenterPoint.X - PortEntry.Key.X Then
                        DistanceFromLeftPort = CenterPoint.X - PortEntry.Key.X
                        ClosestPortToTheLeft = PortEntry.Key
                    End If
                Else
                    If DistanceFromRightPort > PortEntry.Key.X - CenterPoint.X Then
                        DistanceFromRightPort = PortEntry.Key.X - CenterPoint.X
                        ClosestPortToTheRight = PortEntry.Key
                    End If
                End If
            Next
            If Not DistanceFromLeftPort = 1000 Then
                PossibleInsertionPoint = ClosestPortToTheLeft
            ElseIf Not DistanceFromRightPort = 1000 Then
                PossibleInsertionPoint = ClosestPortToTheRight
            Else
            End If
        End If

        Return PossibleInsertionPoint

    End Function
    ''' <summary>
    ''' Same selection as FindInsertionPointBottomAndTop, but along Y for side ports. "Left" here
    ''' means below the centre and is preferred. Example: with centre Y 5 and ports at Y 2 and 7,
    ''' the one at 2 is returned.
    ''' </summary>
    Private Function FindInsertionPointLeftAndRight(PortDictionary As Dictionary(Of Point3d, String), CenterPoint As Point3d) As Point3d
        Dim DistanceFromLeftPort As Double = 1000
        Dim DistanceFromRightPort As Double = 1000
        Dim ClosestPortToTheLeft As New Point3d
        Dim ClosestPortToTheRight As New Point3d
        Dim PossibleInsertionPoint As New Point3d
        If PortDictionary.ContainsValue("P") Then

            For Each CurrentDictionaryEntry In PortDictionary
                If CurrentDictionaryEntry.Value.Equals("P") Then
                    ClosestPortToTheRight = CurrentDictionaryEntry.Key
                    PossibleInsertionPoint = ClosestPortToTheRight
                    Return PossibleInsertionPoint
                End If

            Next
        Else
            For Each PortEntry In PortDictionary
                ' The test is strict, so a port exactly at the centre Y goes to the upper group,
                ' unlike the X case, where it counts as left.
                If PortEntry.Key.Y < CenterPoint.Y Then
                    If DistanceFromLeftPort > CenterPoint.Y - PortEntry.Key.Y Then
                        DistanceFromLeftPort = CenterPoint.Y - PortEntry.Key.Y
                        ClosestPortToTheLeft = PortEntry.Key
                    End If
                Else
                    If DistanceFromRightPort > PortEntry.Key.Y - CenterPoint.Y Then
                        DistanceFromRightPort = PortEntry.Key.Y - CenterPoint.Y
                        ClosestPortToTheRight = PortEntry.Key
                    End If
                End If
            Next
            If Not DistanceFromLeftPort = 1000 Then
                PossibleInsertionPoint = ClosestPortToTheLeft
            ElseIf Not DistanceFromRightPort = 1000 Then
                PossibleInsertionPoint = ClosestPortToTheRight
            Else
            End If
        End If

        Return PossibleInsertionPoint
    End Function
    ''' <summary>
    ''' Writes the lowest X and lowest Y over the extents of the visible entities into
    ''' ConvertToSymbolBasePoint, giving the lower-left corner of the group. Blocks use best-fit
    ''' extents and other entities use GeometricExtents. If the collection is empty or nothing is
    ''' visible, the array keeps its earlier values.
    ''' </summary>
    Private Sub GetBasePoint(objIdCol As ObjectIdCollection)

        Dim oTransaction As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Dim ThisDocLock = oActiveDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite)
        Dim ExtentsMinPoint As Point3d
        Dim firstPoint As Boolean
        Try

            Dim blkTbl As BlockTable
            Dim ActiveEnt As Entity
            ' The first visible entity seeds both coordinates, so the result never depends on the
            ' array's previous contents when at least one entity is visible.
            firstPoint = True
            For Each ObjectId As ObjectId In objIdCol
                ActiveEnt = oTransaction.GetObject(ObjectId, OpenMode.ForRead)
                If ActiveEnt.Visible Then
                    If TypeOf ActiveEnt Is BlockReference Then
                        Dim ActiveBlRef As BlockReference = ActiveEnt
                        ExtentsMinPoint = ActiveBlRef.GeometryExtentsBestFit().MinPoint

                        If firstPoint Then
                            ConvertToSymbolBasePoint(0) = ExtentsMinPoint.X
                            ConvertToSymbolBasePoint(1) = ExtentsMinPoint.Y
                            firstPoint = False
                        Else
                            ' X and Y are minimised separately, so the result can combine X from
                            ' one entity with Y from another. Example: minimum points (2, 9) and
                            ' (5, 1) give (2, 1).
                            If ExtentsMinPoint.X <= ConvertToSymbolBasePoint(0) Then
                                ConvertToSymbolBasePoint(0) = ExtentsMinPoint.X
                            End If
                            If ExtentsMinPoint.Y <= ConvertToSymbolBasePoint(1) Then
                                ConvertToSymbolBasePoint(1) = ExtentsMinPoint.Y
                            End If
                        End If

                    Else
                        ' AttributeReference derives from DBText, so only attribute references are
                        ' left out. Plain text counts, as it does in the inserted symbol's extents.
                        If Not TypeOf ActiveEnt Is DBText Or Not TypeOf ActiveEnt Is AttributeReference Then
                            ExtentsMinPoint = ActiveEnt.GeometricExtents.MinPoint
                            If firstPoint Then
                                ConvertToSymbolBasePoint(0) = ExtentsMinPoint.X
                                ConvertToSymbolBasePoint(1) = ExtentsMinPoint.Y
                                firstPoint = False
                            Else
                                If ExtentsMinPoint.X <= ConvertToSymbolBasePoint(0) Then
                                    ConvertToSymbolBasePoint(0) = ExtentsMinPoint.X
                                End If
                                If ExtentsMinPoint.Y <= ConvertToSymbolBasePoint(1) Then
                                    ConvertToSymbolBasePoint(1) = ExtentsMinPoint.Y
                                End If
                            End If
                        End If
                    End If
                End If
            Next


            oTransaction.Commit()
        Catch ex As System.Exception
            ' On any exception the array may already hold values from the entities read before the
            ' failure.
            oTransaction.Abort()
        Finally
            ThisDocLock.Dispose()
            oTransaction.Dispose()
        End Try


    End Sub

End Class
