REM *********************************************************************************************************************************
REM  File Name   : CCOMMAND
REM  Description : THIS CLASS CONTAINS ALL CUSTOMZED FUNCTIONS AND PRIVATE FUNCTIONS 
REM *********************************************************************************************************************************


Imports System.Data

Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Publishing
Imports Autodesk.AutoCAD.PlottingServices
Imports System.Math
Imports Autodesk.AutoCAD.Windows.Data
Imports Autodesk.AutoCAD.Internal
Imports ObvaRia
Imports ObvaRia.CInsertSymbol
Imports HyDrawCAD_CommonFunction.MiscMethods
Imports HyDrawCAD_CommonFunction.CCreateTable
Imports System.Runtime.CompilerServices
Imports System.Collections.Generic
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand
#Region "GLOBAL DECLARATIONS"

#End Region

#Region "Private Functions"
    'GET POINT WITH TOLERANCE
    Private Function GetUpdatedTolerance(ByVal Opt As Point3d,
                                             ByVal OldPortAlignment As String, _
                                             ByVal RotationAngle As Double, _
                                             ByVal oDist As Double) As Point3d
        ' Left at its default (the origin) when OldPortAlignment is not TOP, BOTTOM, LEFT or
        ' RIGHT, so an unknown side returns (0,0,0) rather than Opt.
        Dim updatedPoint As Point3d
        ' Only exactly 90 takes the turned branch; every other angle, including -90, 180 and 270,
        ' uses the unturned shifts below. Example: Opt (10,5), oDist 2, TOP gives (8,5) at 90 but
        ' (12,5) at 0.
        If RotationAngle = 90 Then
            ' At 90 degrees each side moves along the other axis from the unturned case:
            ' TOP/BOTTOM shift X, LEFT/RIGHT shift Y, each with the sign reversed.
            If OldPortAlignment.ToUpperInvariant = "TOP" Then
                updatedPoint = New Point3d(Opt.X - oDist, Opt.Y, Opt.Z)
            ElseIf OldPortAlignment.ToUpperInvariant = "BOTTOM" Then
                updatedPoint = New Point3d(Opt.X + oDist, Opt.Y, Opt.Z)
            ElseIf OldPortAlignment.ToUpperInvariant = "LEFT" Then
                updatedPoint = New Point3d(Opt.X, Opt.Y - oDist, Opt.Z)
            ElseIf OldPortAlignment.ToUpperInvariant = "RIGHT" Then
                updatedPoint = New Point3d(Opt.X, Opt.Y + oDist, Opt.Z)
            Else

            End If
        Else
            ' Unturned case: TOP moves +X, BOTTOM -X, LEFT +Y, RIGHT -Y by oDist.
            If OldPortAlignment.ToUpperInvariant = "TOP" Then
                updatedPoint = New Point3d(Opt.X + oDist, Opt.Y, Opt.Z)
            ElseIf OldPortAlignment.ToUpperInvariant = "BOTTOM" Then
                updatedPoint = New Point3d(Opt.X - oDist, Opt.Y, Opt.Z)
            ElseIf OldPortAlignment.ToUpperInvariant = "LEFT" Then
                updatedPoint = New Point3d(Opt.X, Opt.Y + oDist, Opt.Z)
            ElseIf OldPortAlignment.ToUpperInvariant = "RIGHT" Then
                updatedPoint = New Point3d(Opt.X, Opt.Y - oDist, Opt.Z)
            Else

            End If
        End If


        Return updatedPoint
    End Function

    'GET PORT POSITION 
    Private Function GetPortPosition(ByVal trans As Transaction,
                                        ByVal blkref As BlockReference,
                                        ByVal Orfblkref As BlockReference, ByRef Alignment As String) As Point3d
        ' Reference point that the nearest port is measured against and that decides the side
        ' reported in Alignment.
        Dim pt As Point3d = Orfblkref.Position
        ' Ports are searched in the definition of blkref, not Orfblkref; their local positions are
        ' taken to world space through blkref.BlockTransform.
        Dim acBlkTblRec As BlockTableRecord = DirectCast(trans.GetObject(blkref.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)

        'Step through the Block table record
        Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()

        Dim TmpPt As Point3d
        ' Zero means no port seen yet, so the first PORT block always seeds TmpPt and TmpDist. If
        ' no PORT block exists, TmpPt stays at the origin and the side below is judged against
        ' (0,0,0).
        Dim TmpDist As Double = 0.0
        While acBlkTblRecEnum.MoveNext()
            Dim acEnt As DBObject = trans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
            If TypeOf acEnt Is BlockReference Then
                Dim acBlkRef As BlockReference = DirectCast(acEnt, BlockReference)
                Dim DynamicBlockName As String = ""
                ' For a dynamic block the reference's own name can be an anonymous copy, so the
                ' name of the dynamic base definition is used to recognise PORT blocks.
                If acBlkRef.IsDynamicBlock Then
                    Dim acBlkTblRecDyn As BlockTableRecord = DirectCast(trans.GetObject(acBlkRef.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    DynamicBlockName = acBlkTblRecDyn.Name

                Else
                    DynamicBlockName = acBlkRef.Name
                End If

                If DynamicBlockName.ToUpperInvariant = SymbolPortBlockName Then
                    Dim BlkTmpPt = acBlkRef.Position.TransformBy(blkref.BlockTransform)
                    ' Keeps the port closest to Orfblkref's position. Example: ports 3 and 5 units
                    ' away leave TmpPt at the 3-unit port whichever is visited first.
                    If TmpDist = 0 Then TmpDist = BlkTmpPt.DistanceTo(Orfblkref.Position) : TmpPt = BlkTmpPt
                    If BlkTmpPt.DistanceTo(Orfblkref.Position) < TmpDist Then
                        TmpPt = BlkTmpPt
                        TmpDist = BlkTmpPt.DistanceTo(Orfblkref.Position)
                    End If
                End If
            End If
        End While

        ' A port within 0.1 of the reference in X counts as vertically lined up. The side named is
        ' where the reference lies relative to the port: reference at (0,10), port at (0.05,4)
        ' gives TOP. A port left of the reference gives RIGHT.
        If Abs(pt.X - TmpPt.X) < 0.1 Then
            If TmpPt.Y < pt.Y Then
                Alignment = "TOP"
                Return TmpPt
            Else
                Alignment = "BOTTOM"
                Return TmpPt
            End If
        Else
            If TmpPt.X < pt.X Then
                Alignment = "RIGHT"
                Return TmpPt
            Else
                Alignment = "LEFT"
                Return TmpPt
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns one port point of blkref in world coordinates. Port symbols are resolved from their
    ''' PORT_TYPE ports and a rotation code; other symbols return the port whose name resolves to
    ''' "1". The origin is returned when nothing qualifies.
    ''' </summary>
    Private Function GetOnlyPortPosition(ByVal trans As Transaction,
                                        ByVal blkref As BlockReference) As Point3d
        Dim Pt1 As Point3d, Pt2 As Point3d


        ' Fixed before the scan because it selects which attribute (PORT_TYPE or PORT_NAME) is
        ' read from every port block.
        Dim isSymbolPort As Boolean = oSymbolProperty.IsPortSymbol(blkref)

        Dim BlkAttRefRecColl As AttributeReference
        Dim acBlkTblRec As BlockTableRecord = DirectCast(trans.GetObject(blkref.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
        Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
        Dim TmpPt As Point3d = Point3d.Origin
        ' Keyed by the port block's ObjectId, so each port holding a PORT_TYPE attribute is
        ' recorded once.
        Dim portPtsDictionary As New Dictionary(Of ObjectId, Point3d)
        While acBlkTblRecEnum.MoveNext()
            Dim acEnt As DBObject = trans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
            If TypeOf acEnt Is BlockReference Then
                Dim acBlkRef As BlockReference = DirectCast(acEnt, BlockReference)

                Dim DynamicBlockName As String = ""
                If acBlkRef.IsDynamicBlock Then
                    Dim acBlkTblRecDyn As BlockTableRecord = DirectCast(trans.GetObject(acBlkRef.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    DynamicBlockName = acBlkTblRecDyn.Name
                Else
                    DynamicBlockName = acBlkRef.Name
                End If

                If DynamicBlockName.ToUpperInvariant = SymbolPortBlockName Then

                    Dim attColl As AttributeCollection = acBlkRef.AttributeCollection

                    For j As Integer = 0 To attColl.Count - 1
                        BlkAttRefRecColl = DirectCast(trans.GetObject(attColl(j), OpenMode.ForRead), AttributeReference)
                        If isSymbolPort Then

                            If BlkAttRefRecColl.Tag.ToUpperInvariant = "PORT_TYPE" Then
                                ' A port whose type is INT becomes the provisional result. It is
                                ' overwritten below when the rotation code is 0, 1, 2 or 4.
                                If BlkAttRefRecColl.TextString.ToUpperInvariant = "INT" Then
                                    TmpPt = acBlkRef.Position.TransformBy(blkref.BlockTransform)
                                End If
                                ' Every port carrying a PORT_TYPE attribute is recorded, whatever
                                ' its value, so both end ports can be compared by position
                                ' afterwards.
                                portPtsDictionary.Add(acBlkRef.ObjectId, acBlkRef.Position.TransformBy(blkref.BlockTransform))
                            End If
                        Else
                            If BlkAttRefRecColl.Tag.ToUpperInvariant = SymbolPortNameTag Then
                                Dim PortName As String = String.Empty
                                Dim BlkName As String = String.Empty
                                ' GetPortNameOfShape fills PortName from the attribute; only the
                                ' port named "1" is wanted.
                                GetPortNameOfShape(trans, BlkAttRefRecColl, BlkName, PortName)
                                If PortName = "1" Then
                                    TmpPt = acBlkRef.Position.TransformBy(blkref.BlockTransform)
                                    ' Jumps past both loops to label 98 as soon as port "1" is
                                    ' found, so later ports cannot replace it.
                                    GoTo 98
                                End If
                            End If
                        End If


                    Next
                End If

            End If
        End While
98:
        If isSymbolPort Then

            ' Pt1 and Pt2 are filled only for one or two recorded ports. With one port Pt2 stays
            ' at the origin and is compared as a point; with none or more than two, both stay at
            ' the origin.
            If portPtsDictionary.Count = 1 Then
                Pt1 = portPtsDictionary.Values.ElementAtOrDefault(0)
            ElseIf portPtsDictionary.Count = 2 Then
                Pt1 = portPtsDictionary.Values.ElementAtOrDefault(0)
                Pt2 = portPtsDictionary.Values.ElementAtOrDefault(1)

            End If
            ' A rotation code stored on the reference under the EnvelopeData application takes
            ' priority over working one out from the port positions.
            Dim RefARe = blkref.GetXDataForApplication("EnvelopeData")

            Dim RefRotationAngle As Integer = 0
            If RefARe IsNot Nothing Then
                Dim refrbIter As ResultBufferEnumerator = RefARe.GetEnumerator()
                While refrbIter.MoveNext()
                    Dim tv As TypedValue = refrbIter.Current
                    ' The first real-number XData item (group code 1040) is the code; CInt rounds
                    ' it to the nearest integer.
                    If tv.TypeCode = 1040 Then
                        RefRotationAngle = CInt(tv.Value)
                        Exit While
                    End If
                End While
            Else
                ' Without stored data the code comes from the ports themselves. Ports lined up in
                ' X give 0 if Pt1 is lower, else 1. Otherwise the code is 4 if Pt1 is further
                ' left, else 2.
                If Abs(Pt1.X - Pt2.X) < 0.1 Then
                    If Pt1.Y < Pt2.Y Then
                        RefRotationAngle = 0
                    Else
                        RefRotationAngle = 1
                    End If
                Else
                    If Pt1.X < Pt2.X Then
                        RefRotationAngle = 4


                    Else


                        RefRotationAngle = 2
                    End If
                End If

            End If
            ' Code 0 picks the lower port, 1 the higher, 2 the one with larger X, 4 the one with
            ' smaller X. Any other code, such as 3 or an angle stored in degrees, keeps the INT
            ' port or the origin.
            If RefRotationAngle = 0 Then
                If Pt1.Y > Pt2.Y Then
                    TmpPt = Pt2
                Else
                    TmpPt = Pt1
                End If
            ElseIf RefRotationAngle = 1 Then
                If Pt1.Y > Pt2.Y Then
                    TmpPt = Pt1
                Else
                    TmpPt = Pt2
                End If
            ElseIf RefRotationAngle = 2 Then
                If Pt1.X > Pt2.X Then
                    TmpPt = Pt1
                Else
                    TmpPt = Pt2
                End If
            ElseIf RefRotationAngle = 4 Then
                If Pt1.X > Pt2.X Then
                    TmpPt = Pt2
                Else
                    TmpPt = Pt1
                End If
            End If

        End If

        Return TmpPt

    End Function
    Private Function GetConnectedLineWithAllignment(ByVal acTrans As Transaction, ByVal OrificDlock As BlockReference,
                                   ByVal blkRef As BlockReference, ByRef Alignment As String) As Point3d

        Dim PortPoint As Point3d

        Return PortPoint
    End Function
    ''' <summary>
    ''' Finds the attribute whose tag matches TagName, ignoring case, and returns its ObjectId and a
    ''' balloon centre through the ByRef arguments. Both are left unchanged when no tag matches.
    ''' </summary>
    Private Sub GetDesignNoteGeometryData(ByRef AttriButeObjId As ObjectId, ByRef ballooncenter As Point3d, ByVal TagName As String, ByVal blkRef As BlockReference, ByVal acTrans As Transaction)
        Dim blnAttrFound As Boolean = False
        Dim OldBodyWidth As Double
        Dim OldBlnRadius As Double
        'access attributes                  
        Dim AttColl As AttributeCollection
        AttColl = blkRef.AttributeCollection

        For Each ObjID As ObjectId In AttColl
            Dim AttRef As AttributeReference
            AttRef = DirectCast(acTrans.GetObject(ObjID, OpenMode.ForRead), AttributeReference)
            If AttRef.Tag.ToUpperInvariant = TagName.ToUpperInvariant Then
                ' The clone is measured but never added to the database, so changing its text does
                ' not alter the drawing.
                Dim AttClone As AttributeReference = DirectCast(AttRef.Clone(), AttributeReference)
                Dim TextLength As Integer = (AttRef).TextString.Trim.Length
                Dim NewString As String = String.Empty
                ' Replaces the text with the same number of 6 characters as the trimmed original,
                ' so the measured box depends on the text's length rather than the glyphs it uses.
                ' Example: " A1 " trims to length 2 and is measured as "66".
                For i As Integer = 1 To TextLength
                    NewString = NewString + "6"
                Next
                AttClone.TextString = NewString
                ' Realigns the clone's text so that GeometricExtents reflects the new string at
                ' the attribute's alignment.
                AttClone.AdjustAlignment(blkRef.Database)
                Dim extend As Extents3d = AttClone.GeometricExtents
                OldBodyWidth = extend.MaxPoint.X - extend.MinPoint.X
                OldBlnRadius = extend.MaxPoint.Y - extend.MinPoint.Y
                AttClone.Dispose()
                ' Balloon centre is the middle of the measured box. Example: extents (2,1)-(8,3)
                ' give width 6, height 2 and centre (5,2,0). Z is forced to 0.
                ballooncenter = New Point3d(extend.MinPoint.X + OldBodyWidth / 2.0, extend.MinPoint.Y + OldBlnRadius / 2.0, 0.0)
                If OldBodyWidth < (OldBlnRadius * 1.666) Then OldBodyWidth = OldBlnRadius * 1.666
                AttriButeObjId = AttRef.ObjectId
                Exit For
            End If
        Next


    End Sub
#End Region

#Region "PUBLIC FUNCTIONS" 'WHICH CAN BE CALLED AT OTHER MODULES
    ''' <summary>
    ''' Shared, so it needs no class state. It searches only the direct contents of blkEntity's
    ''' definition for the first nested block whose name contains HyDrawDesignNotes and which
    ''' carries XData for that application. It returns True with DesignNoteRef set, or False if none
    ''' is found.
    ''' </summary>
    Public Shared Function GetDesignNote(ByVal acTrans As Transaction, ByVal blkEntity As Entity, ByRef DesignNoteRef As Entity) As Boolean
        Dim Flag As Boolean = False
        Try

            ' A non-block entity makes this cast throw. The empty Catch then leaves Flag False and
            ' DesignNoteRef unchanged.
            Dim pBlockRef As BlockReference = DirectCast(blkEntity, BlockReference)
            Dim acBlkTblRec As BlockTableRecord = DirectCast(acTrans.GetObject(pBlockRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            While acBlkTblRecEnum.MoveNext()
                ' Every entity of the definition is opened for write, not just the one returned,
                ' so this needs a transaction that allows writing.
                Dim acEnt As Entity = DirectCast(acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForWrite, False, True), Entity)

                If TypeOf acEnt Is BlockReference Then
                    Dim acBlkRef As BlockReference = DirectCast(acEnt, BlockReference)


                    If acBlkRef.Name.Contains("HyDrawDesignNotes") Then
                        Dim rb As ResultBuffer = acBlkRef.GetXDataForApplication("HyDrawDesignNotes")

                        ' A name match alone is not enough; the XData registration confirms the
                        ' block is a design note.
                        If rb IsNot Nothing Then

                            DesignNoteRef = acBlkRef
                            Flag = True
                            Exit While

                        End If

                    End If

                End If
            End While
        Catch ex As System.Exception

        Finally

        End Try

        Return Flag
    End Function


#Region "Mirror Functions"

    ''' <summary>
    ''' Mirrors the port-name attributes and plain text inside blkRef's definition about their own
    ''' centres. ParentblkRef is not used in the shown code.
    ''' </summary>
    Public Sub MirrorSubSystemChildEntity(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal IsFlipHorizontal As Boolean, ByVal ParentblkRef As BlockReference, ByVal RotationAngle As Double)

        Dim acCurSpaceBlkTblRec As BlockTableRecord

        acCurSpaceBlkTblRec = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForWrite)
        ' When the definition has references, a copy is made through Wblock and Insert and blkRef
        ' is pointed at it. Later edits then change only this reference, and the GUID name keeps
        ' the copy's name unique.
        If acCurSpaceBlkTblRec.GetBlockReferenceIds(True, False).Count > 0 Then
            Dim db As Database = acDoc.Database.Wblock(
                  acCurSpaceBlkTblRec.ObjectId
                )

            Dim btrId As ObjectId =
                acDoc.Database.Insert(String.Empty, db, True)

            ' Repointing must happen before the copy is edited, otherwise the loop below would
            ' change the definition shared with other references.
            blkRef.BlockTableRecord = btrId
            acCurSpaceBlkTblRec = acTrans.GetObject(btrId, OpenMode.ForWrite)
            acCurSpaceBlkTblRec.Name = Guid.NewGuid().ToString()

            ' The Wblock database is only a carrier for the copy and is disposed once Insert has
            ' brought the definition into the drawing.
            db.Dispose()

        End If

        If Not acCurSpaceBlkTblRec.IsWriteEnabled Then acCurSpaceBlkTblRec.UpgradeOpen()
        ' Step through the Block table record
        Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acCurSpaceBlkTblRec.GetEnumerator()

        Dim acEnt As Entity
        Dim acBlkRef As BlockReference
        Dim attColl As AttributeCollection
        ' Only nested block references (for their PORT_NAME attributes) and DBText entities are
        ' changed; other entities in the definition are left as they are.
        While acBlkTblRecEnum.MoveNext()
            acEnt = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
            If TypeOf acEnt Is BlockReference Then
                acBlkRef = DirectCast(acEnt, BlockReference)
                'For getting attributes :
                attColl = acBlkRef.AttributeCollection
                For Each objID As ObjectId In attColl
                    Dim attRef As AttributeReference = CType(acTrans.GetObject(objID, OpenMode.ForRead), AttributeReference)

                    If attRef.Tag = SymbolPortNameTag Then
                        ' Get Width of Extents of Block Attribute Text
                        Dim extend As Extents3d = AttributeBounds(attRef)
                        ' Perform Mirror of Attribute Position
                        attRef.UpgradeOpen()


                        Dim MaxPt As Point3d = extend.MaxPoint
                        Dim MinPt As Point3d = extend.MinPoint
                        ' Centre of the attribute's bounds; the mirror line passes through it, so
                        ' the text reverses in place instead of moving.
                        Dim InsertPoint As Point3d = New Point3d(MinPt.X + ((MaxPt.X - MinPt.X) / 2.0),
                                                                 MinPt.Y + ((MaxPt.Y - MinPt.Y) / 2.0), 0)
                        Dim acMirMatAtr As Matrix3d
                        ' At 0 or 180 degrees a horizontal flip mirrors about the vertical line
                        ' through the centre. At plus or minus 90 or 270 the symbol is turned, so
                        ' the horizontal line is used instead. A vertical flip swaps these two
                        ' cases; angles other than multiples of 90 use the unturned rule.
                        If IsFlipHorizontal Then
                            If RotationAngle = -90 Or RotationAngle = -270 Or RotationAngle = 90 Or RotationAngle = 270 Then
                                Dim tempStartPt As New Point3d(MinPt.X, InsertPoint.Y, 0)
                                Dim tempEndPt As New Point3d(MaxPt.X, InsertPoint.Y, 0)
                                acMirMatAtr = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(tempStartPt, tempendPt))

                            Else
                                Dim tempStartPt As New Point3d(InsertPoint.X, MaxPt.Y, 0)
                                Dim tempendPt As New Point3d(InsertPoint.X, MinPt.Y, 0)

                                acMirMatAtr = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(tempStartPt, tempendPt))
                            End If
                        Else
                            If RotationAngle = -90 Or RotationAngle = -270 Or RotationAngle = 90 Or RotationAngle = 270 Then

                                Dim tempStartPt As New Point3d(InsertPoint.X, MaxPt.Y, 0)
                                Dim tempendPt As New Point3d(InsertPoint.X, MinPt.Y, 0)

                                acMirMatAtr = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(tempStartPt, tempendPt))
                            Else
                                Dim tempStartPt As New Point3d(MinPt.X, InsertPoint.Y, 0)
                                Dim tempendPt As New Point3d(MaxPt.X, InsertPoint.Y, 0)
                                acMirMatAtr = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(tempStartPt, tempendPt))
                            End If
                        End If

                        attRef.TransformBy(acMirMatAtr)
                    End If


                Next
            ElseIf TypeOf acEnt Is DBText Then
                acEnt.UpgradeOpen()
                Dim resX As Matrix3d
                Dim attRef As DBText = DirectCast(acEnt, DBText)
                ' Empty text is skipped, and a failure reading extents or transforming is
                ' swallowed, leaving that text unmirrored while the loop goes on.
                If attRef.TextString <> String.Empty Then
                    Try
                        Dim MaxPt As Point3d = attRef.GeometricExtents.MaxPoint
                        Dim MinPt As Point3d = attRef.GeometricExtents.MinPoint
                        Dim InsertPoint As Point3d = New Point3d(MinPt.X + ((MaxPt.X - MinPt.X) / 2.0),
                                                                 MinPt.Y + ((MaxPt.Y - MinPt.Y) / 2.0), 0)
                        If IsFlipHorizontal Then
                            If RotationAngle = -90 Or RotationAngle = -270 Or RotationAngle = 90 Or RotationAngle = 270 Then
                                Dim tempStartPt As New Point3d(MinPt.X, InsertPoint.Y, 0)
                                Dim tempEndPt As New Point3d(MaxPt.X, InsertPoint.Y, 0)
                                resX = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(tempStartPt, tempendPt))

                            Else


                                Dim tempStartPt As New Point3d(InsertPoint.X, MaxPt.Y, 0)
                                Dim tempendPt As New Point3d(InsertPoint.X, MinPt.Y, 0)
                                resX = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(tempStartPt, tempendPt))
                            End If
                        Else


                            If RotationAngle = -90 Or RotationAngle = -270 Or RotationAngle = 90 Or RotationAngle = 270 Then

                                Dim tempStartPt As New Point3d(InsertPoint.X, MaxPt.Y, 0)
                                Dim tempendPt As New Point3d(InsertPoint.X, MinPt.Y, 0)

                                resX = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(tempStartPt, tempendPt))
                            Else
                                Dim tempStartPt As New Point3d(MinPt.X, InsertPoint.Y, 0)
                                Dim tempendPt As New Point3d(MaxPt.X, InsertPoint.Y, 0)
                                resX = Autodesk.AutoCAD.Geometry.Matrix3d.Mirroring(New Line3d(tempStartPt, tempendPt))
                            End If
                        End If

                        attRef.TransformBy(resX)
                    Catch ex As System.Exception

                    End Try

                End If

            End If

        End While

    End Sub
    ''' <summary>
    ''' Mirrors every block reference in SymbolsObjID within one transaction under a document lock.
    ''' Ids that are not block references are ignored.
    ''' </summary>
    Public Sub MirrorSymbols(ByVal SymbolsObjID As ObjectIdCollection, ByVal FlipHorizontal As Boolean)

        Dim acCurDoc As Document = acDoc
        Dim acCurDb As Database = acCurDoc.Database

        Dim acTrans As Transaction
        acTrans = acCurDb.TransactionManager.StartTransaction()
        ' The lock lets the database be changed even when this runs outside a command context.
        Dim DocLock As DocumentLock = acCurDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim ItemsToBeMirror As New ObjectIdCollection
            For Each ObjID As ObjectId In SymbolsObjID
                Dim Ent As Entity = acTrans.GetObject(ObjID, OpenMode.ForRead)
                If TypeOf Ent Is BlockReference Then

                    ' A stacked symbol mirrors its whole stack, passing True so MirrorPartFunction
                    ' treats each member as part of a stack.
                    If IsStacked(Ent.ObjectId) Then
                        Dim StackEleColl As New ObjectIdCollection
                        Dim RowIndex As Integer
                        ' Stack members already mirrored are recorded, so a second selected member
                        ' of the same stack does not mirror the stack a second time and undo the
                        ' first.
                        If Not ItemsToBeMirror.Contains(ObjID) Then
                            If IsStackedSymbols(ObjID, StackEleColl, RowIndex) Then
                                For Each objectStackID As ObjectId In StackEleColl
                                    Ent = acTrans.GetObject(objectStackID, OpenMode.ForRead)
                                    Call MirrorPartFunction(acTrans, Ent, FlipHorizontal, True)

                                    ItemsToBeMirror.Add(objectStackID)
                                Next
                            End If

                        End If


                    Else
                        ' Unstacked symbols are mirrored alone and are not recorded, so a
                        ' duplicate id in the selection is mirrored twice.
                        Call MirrorPartFunction(acTrans, Ent, FlipHorizontal, False)
                    End If
                End If

            Next

            ' All symbols are committed together; any exception aborts the transaction, so either
            ' every mirror is kept or none is.
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            ' The lock is released before the transaction is disposed, after the transaction has
            ' been committed or aborted.
            DocLock.Dispose()
            acTrans.Dispose()
        End Try

    End Sub




#End Region


#End Region

End Class
End Namespace
