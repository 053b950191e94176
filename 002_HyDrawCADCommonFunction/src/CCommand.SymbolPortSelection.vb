Option Explicit On

Imports System
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Math

Imports Autodesk.AutoCAD.Geometry.Plane
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk.AutoCAD.LayerManager
Imports Autodesk.AutoCAD.Windows.ToolPalette
Imports Autodesk.AutoCAD.Colors
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Linq
Imports HyDrawSystem
Imports System.Data
Imports VestLocalization
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

#Region " Constants "

#End Region

#Region " Member Variables "

#End Region

#Region " Private Methods "


    ''' <summary>
    ''' Mirrors each chosen attribute's text centre across BasePoint along one axis, moving the
    ''' attribute by the same amount. Only attributes whose tag maps to True in InsideDict are
    ''' moved, and ITEM# is never moved. Every non-erased attribute tag must be a key of InsideDict,
    ''' because the Dictionary indexer throws on a missing key. The caller's transaction must stay
    ''' open, since the attributes are opened for write in it.
    ''' </summary>
    Private Function RelocateSolenoidIDS(ByVal acTrans As Transaction,
                                        ByVal BasePoint As Point3d,
                                        ByVal FlipHorizontal As Boolean,
                                        ByVal oAttCol As AttributeCollection, ByVal InsideDict As Dictionary(Of String, Boolean)) As Point3d

        Dim ObjID As ObjectId
        For Each ObjID In oAttCol
            If Not ObjID.IsErased Then
                Dim oAttRef As AttributeReference
                oAttRef = CType(acTrans.GetObject(ObjID, OpenMode.ForWrite), AttributeReference)


                ' The ITEM# test upper-cases the tag first, so it ignores case. VB's And evaluates
                ' both sides, so the dictionary lookup runs even for ITEM#.
                If InsideDict(oAttRef.Tag) And Not oAttRef.Tag.ToUpperInvariant = "ITEM#" Then

                    Dim MovedPts As Point3d
                    ' Multiline attributes are refreshed and realigned first, so the bounds
                    ' measured next match their current content.
                    If oAttRef.IsMTextAttribute Then
                        oAttRef.UpdateMTextAttribute()
                        oAttRef.AdjustAlignment(acDoc.Database)
                    End If

                    Dim InnerBox As Extents3d = MiscMethods.AttributeBounds(oAttRef)

                    Dim MaxEditPoint As Point3d = InnerBox.MaxPoint
                    Dim MinEditPoint As Point3d = InnerBox.MinPoint
                    ' The centre is the midpoint of the bounding box, with Z set to 0, so every
                    ' displacement below lies in the XY plane.
                    Dim TextCenter As Point3d = New Point3d(MinEditPoint.X + ((MaxEditPoint.X - MinEditPoint.X) / 2.0), MinEditPoint.Y + ((MaxEditPoint.Y - MinEditPoint.Y) / 2.0), 0)

                    Dim TranMatx As Matrix3d


                    ' Mirrors across the vertical line X = BasePoint.X. For example, with
                    ' BasePoint.X = 10 and TextCenter.X = 4, DistX = 6, so the centre moves to X =
                    ' 16 and the displacement is +12 in X.
                    If FlipHorizontal Then 'Vertical

                        If (TextCenter.X < BasePoint.X) Then

                            ' The gap is the plain distance between the two X values, whatever
                            ' their signs.
                            Dim DistX As Double = Abs(BasePoint.X - TextCenter.X)
                            MovedPts = New Point3d(BasePoint.X + (DistX), TextCenter.Y, 0)
                            TranMatx = Matrix3d.Displacement(TextCenter.GetVectorTo(MovedPts))


                        Else

                            Dim DistX As Double = Abs(TextCenter.X - BasePoint.X)
                            MovedPts = New Point3d(BasePoint.X - (DistX), TextCenter.Y, 0)
                            TranMatx = Matrix3d.Displacement(TextCenter.GetVectorTo(MovedPts))

                        End If


                    Else 'Horizontal

                        ' Mirrors across the horizontal line Y = BasePoint.Y. For example, with
                        ' BasePoint.Y = 5 and TextCenter.Y = 8, DistY = 3, so the centre moves to
                        ' Y = 2.
                        If (TextCenter.Y > BasePoint.Y) Then

                            Dim DistY As Double = Abs(BasePoint.Y - TextCenter.Y)

                            MovedPts = New Point3d(TextCenter.X, BasePoint.Y - DistY, 0)

                            TranMatx = Matrix3d.Displacement(TextCenter.GetVectorTo(MovedPts))

                        Else

                            Dim DistY As Double = Abs(BasePoint.Y - TextCenter.Y)
                            MovedPts = New Point3d(TextCenter.X, BasePoint.Y + DistY, 0)

                            TranMatx = Matrix3d.Displacement(TextCenter.GetVectorTo(MovedPts))

                        End If


                    End If

                    ' Only a displacement is applied, so the attribute keeps its size, rotation
                    ' and alignment and is translated as a whole.
                    oAttRef.TransformBy(TranMatx)

                End If

            End If
        Next

    End Function
    ''' <summary>
    ''' Shifts LocationPoint by the vector from the centre of ExtentsAfter to the centre of
    ''' ExtentsBefore, so the item's visual centre returns to where it was before the reset. For
    ''' example, a before-centre of (10,10) and an after-centre of (12,9) give the vector (-2,1),
    ''' which moves a location of (5,5,3) to (3,6,3). Both centres have Z = 0, so the location's Z
    ''' never changes.
    ''' </summary>
    Private Shared Function GetLocationAfterReset(ByVal LocationPoint As Point3d,
                                         ByVal ExtentsBefore As Extents3d,
                                         ByVal ExtentsAfter As Extents3d) As Point3d

        Dim MaxEditPoint As Point3d = ExtentsBefore.MaxPoint
        Dim MinEditPoint As Point3d = ExtentsBefore.MinPoint
        Dim TextCenter As Point3d = New Point3d(MinEditPoint.X + ((MaxEditPoint.X - MinEditPoint.X) / 2.0), MinEditPoint.Y + ((MaxEditPoint.Y - MinEditPoint.Y) / 2.0), 0)


        MaxEditPoint = ExtentsAfter.MaxPoint
        MinEditPoint = ExtentsAfter.MinPoint
        Dim TextCenterAfter As Point3d = New Point3d(MinEditPoint.X + ((MaxEditPoint.X - MinEditPoint.X) / 2.0), MinEditPoint.Y + ((MaxEditPoint.Y - MinEditPoint.Y) / 2.0), 0)

        Dim Point As Point3d = LocationPoint.TransformBy(Matrix3d.Displacement(TextCenterAfter.GetVectorTo(TextCenter)))

        Return Point

    End Function
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Draws one balloon per id through the shared SymbolProperty. The second argument is True
    ''' whenever the BalloonType setting is non-zero. The settings are read even when idArray is
    ''' empty.
    ''' </summary>
    Public Sub InsertBalloons(ByVal idArray() As ObjectId)
        If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
        For Each oId As ObjectId In idArray
            oSymbolProperty.DrawBalloon(oId, ObjsettingsUtility.BalloonType <> 0)
        Next
    End Sub
    ''' <summary>
    ''' Delegates entirely to SymbolProperty, so the result means whatever its IsEnvelope returns.
    ''' </summary>
    Public Function IsEnvelope(oEntity As Entity) As Boolean
        Return oSymbolProperty.IsEnvelope(oEntity)
    End Function
    ''' <summary>
    ''' Opens the symbol's block definition and scans its entities for the first nested PORT block
    ''' that has a PORT_NAME attribute, then reports whether that attribute is visible. The
    ''' attributes read belong to the nested reference stored in the definition, not to the placed
    ''' symbol.
    ''' </summary>
    Public Function IsPortNameVisible(ByVal SymbolObjID As ObjectId) As Boolean
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            ' Set to True before any lookup, so the result stays True when no PORT block or tag is
            ' found. It also stays True when any step throws, for example when SymbolObjID is not
            ' a block reference and the cast fails.
            IsPortNameVisible = True
            Try
                Dim SymbolObject As Object = acTrans.GetObject(SymbolObjID, OpenMode.ForRead)
                Dim oBlockRef As BlockReference = CType(SymbolObject, BlockReference)
                Dim oBlTableRecord As BlockTableRecord = CType(acTrans.GetObject(oBlockRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                Dim SymbolName As String = ""
                Dim PortNameFound As Boolean = False
                For Each ObjID As ObjectId In oBlTableRecord

                    Dim oEnt As DBObject = acTrans.GetObject(ObjID, OpenMode.ForRead)
                    If TypeOf oEnt Is BlockReference Then

                        Dim oBlkRef As BlockReference = CType(oEnt, BlockReference)

                        ' A dynamic block reference can point to an anonymous block, so the name
                        ' is taken from its dynamic block definition to match PORT reliably.
                        If oBlkRef.IsDynamicBlock Then
                            Dim dynjig As Object = acTrans.GetObject(oBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                            Dim oBR As BlockTableRecord = CType(dynjig, BlockTableRecord)
                            SymbolName = oBR.Name
                        Else
                            SymbolName = oBlkRef.Name
                        End If
                        If SymbolName.ToUpperInvariant = SymbolPortBlockName Then
                            Dim ColPortAttRefData As New Collection
                            Dim AttributeCol As AttributeCollection = oBlkRef.AttributeCollection
                            For Each ID As ObjectId In AttributeCol
                                Dim AttRef As AttributeReference = CType(acTrans.GetObject(ID, OpenMode.ForRead), AttributeReference)
                                If AttRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                                    ' Visible means the attribute's Invisible flag is False.
                                    IsPortNameVisible = AttRef.Invisible = False
                                    PortNameFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' Stops only once a PORT_NAME tag has been read. A PORT block without that tag
                    ' lets the scan go on to later entities.
                    If PortNameFound Then Exit For
                Next

                acTrans.Commit()
            Catch acEx As System.Exception

                ' Any failure rolls back the read-only transaction and leaves the default result
                ' of True.
                acTrans.Abort()

            End Try
        End Using
    End Function
    ''' <summary>
    ''' Reads the number that starts at character 11, dropping a trailing "Balloon" (7 characters)
    ''' when present. For example, 11 prefix characters followed by "12Balloon" give a length of 20
    ''' and Substring(11, 2), which is "12" and becomes 12. CInt throws when the remaining text is
    ''' not numeric, and Substring throws when the id is shorter than 11 characters.
    ''' </summary>
    Public Function GetAccessIndex(ByVal AccessoryID As String) As Integer
        If AccessoryID.EndsWith("Balloon") Then
            Return CInt(AccessoryID.Substring(11, AccessoryID.Length - 7 - 11))
        Else
            Return CInt(AccessoryID.Substring(11, AccessoryID.Length - 11))
        End If


    End Function
    ''' <summary>
    ''' Extracts one 8-bit channel from a packed 24-bit colour, where Num 1 is the lowest byte.
    ''' Because ^ binds tighter than \ and And binds loosest, the expression is (RGBVal \
    ''' 256^(Num-1)) And 255. For example, 1193046 (hex 123456) with Num 2 gives 1193046 \ 256 =
    ''' 4660, and 4660 And 255 is 52 (hex 34).
    ''' </summary>
    Private Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Int16) As Integer

        'Value should be 0 to 16,777,215 inclusive
        'Largest value of one of the 3 colors is 255
        If Num > 0 And Num < 4 And RGBVal > -1 And RGBVal < 16777216 Then
            Return RGBVal \ 256 ^ (Num - 1) And 255
        Else
            'Error-value not in range
            If Num < 1 Or Num > 3 Then Throw New ArgumentOutOfRangeException("Num")
            Return GetRGB(((RGBVal Mod 16777216) + 16777216) Mod 16777216, Num)
        End If

    End Function
    ''' <summary>
    ''' Computes the perpendicular distance from a point to the infinite line through two points, as
    ''' the absolute 2D cross product divided by the segment length. For example, point (0,1) with
    ''' the line (0,0)-(2,0) gives m1 = -2, m2 = 0 and a denominator of 2, so the result is 1. A
    ''' zero-length line makes both numerator and denominator 0, so the result is NaN.
    ''' </summary>
    Public Shared Function DistanceFromPointToLine(ByVal PX As Double, ByVal PY As Double,
                                                ByVal LSPX As Double, ByVal LSPY As Double,
                                                ByVal LEPX As Double, ByVal LEPY As Double) As Double

        Dim m1 As Double = (LEPX - LSPX) * (LSPY - PY)
        Dim m2 As Double = (LSPX - PX) * (LEPY - LSPY)
        Dim Numerator As Double = (m1 - m2)
        Dim Denominator As Double = Sqrt((LEPX - LSPX) * (LEPX - LSPX) + (LEPY - LSPY) * (LEPY - LSPY))
        Return Abs(Numerator / Denominator)

    End Function
    ''' <summary>
    ''' The editor's current UCS matrix maps UCS coordinates to world coordinates, so applying it
    ''' directly converts the point. It always uses the active document, not one passed in.
    ''' </summary>
    Public Shared Function TransformPointUCStoWCS(ByVal UCSPnt As Point3d) As Point3d
        Dim oEditor As Editor = acApp.DocumentManager.MdiActiveDocument.Editor
        Dim MatrixWtoU As Matrix3d

        MatrixWtoU = oEditor.CurrentUserCoordinateSystem
        Return UCSPnt.TransformBy(MatrixWtoU)
    End Function
    ''' <summary>
    ''' The inverse of the current UCS matrix maps world coordinates back into the active document's
    ''' UCS.
    ''' </summary>
    Public Shared Function TransformPointWCStoUCS(ByVal WCSPnt As Point3d) As Point3d
        Dim oEditor As Editor = acApp.DocumentManager.MdiActiveDocument.Editor
        Dim MatrixUtoW As Matrix3d
        MatrixUtoW = oEditor.CurrentUserCoordinateSystem.Inverse()
        Return WCSPnt.TransformBy(MatrixUtoW)
    End Function
    ''' <summary>
    ''' Rounds a width down to the nearest standard line weight at or below it, with 2.11 and above
    ''' giving LineWeight211. For example, 0.27 is not below 0.25 but is below 0.3, so it returns
    ''' LineWeight025. The first branch matches 0.0 and any value below 0.05, negatives included,
    ''' returning LineWeight000. Only NaN fails every
    ''' test and reaches the final Else.
    ''' </summary>
    Public Shared Function SelectLineWeight(ByVal Value As Double) As LineWeight
        If Value.Equals(0.0) Or Value < 0.05 Then
            Return LineWeight.LineWeight000
        ElseIf Value.Equals(0.05) Or Value < 0.09 Then
            Return LineWeight.LineWeight005
        ElseIf Value.Equals(0.09) Or Value < 0.13 Then
            Return LineWeight.LineWeight009
        ElseIf Value.Equals(0.13) Or Value < 0.15 Then
            Return LineWeight.LineWeight013
        ElseIf Value.Equals(0.15) Or Value < 0.18 Then
            Return LineWeight.LineWeight015
        ElseIf Value.Equals(0.18) Or Value < 0.2 Then
            Return LineWeight.LineWeight018
        ElseIf Value.Equals(0.2) Or Value < 0.25 Then
            Return LineWeight.LineWeight020
        ElseIf Value.Equals(0.25) Or Value < 0.3 Then
            Return LineWeight.LineWeight025
        ElseIf Value.Equals(0.3) Or Value < 0.35 Then
            Return LineWeight.LineWeight030
        ElseIf Value.Equals(0.35) Or Value < 0.4 Then
            Return LineWeight.LineWeight035
        ElseIf Value.Equals(0.4) Or Value < 0.5 Then
            Return LineWeight.LineWeight040
        ElseIf Value.Equals(0.5) Or Value < 0.53 Then
            Return LineWeight.LineWeight050
        ElseIf Value.Equals(0.53) Or Value < 0.6 Then
            Return LineWeight.LineWeight053
        ElseIf Value.Equals(0.6) Or Value < 0.7 Then
            Return LineWeight.LineWeight060
        ElseIf Value.Equals(0.7) Or Value < 0.8 Then
            Return LineWeight.LineWeight070
        ElseIf Value.Equals(0.8) Or Value < 0.9 Then
            Return LineWeight.LineWeight080
        ElseIf Value.Equals(0.9) Or Value < 1.0 Then
            Return LineWeight.LineWeight090
        ElseIf Value.Equals(1.0) Or Value < 1.06 Then
            Return LineWeight.LineWeight100
        ElseIf Value.Equals(1.06) Or Value < 1.2 Then
            Return LineWeight.LineWeight106
        ElseIf Value.Equals(1.2) Or Value < 1.4 Then
            Return LineWeight.LineWeight120
        ElseIf Value.Equals(1.4) Or Value < 1.58 Then
            Return LineWeight.LineWeight140
        ElseIf Value.Equals(1.58) Or Value < 2.0 Then
            Return LineWeight.LineWeight158
        ElseIf Value.Equals(2.0) Or Value < 2.11 Then
            Return LineWeight.LineWeight200
        ElseIf Value.Equals(2.11) Or Value > 2.11 Then
            Return LineWeight.LineWeight211
        Else
            Return LineWeight.LineWeight000
        End If

    End Function
#Region " User Interface "

    ''' <summary>
    ''' Repeatedly asks the user to pick a nested entity until a port is identified or the prompt is
    ''' not answered with OK. It returns True with SymbolId and PortBlockObjID filled, or False on
    ''' cancel. The picked container chain decides which block is the symbol and whether it sits
    ''' inside a subsystem.
    ''' </summary>
    Public Shared Function SelectSymbolPort(ByVal acDoc As Document,
                                    ByRef SymbolId As ObjectId,
                                    ByRef PortBlockObjID As ObjectId,
                                    ByVal Prompt As String,
                                    Optional ByVal AnyOfExternalPort As Boolean = True,
                                    Optional ByVal oSymbolProperty As ObvaRia.SymbolProperty = Nothing,
                                    Optional ByRef SubSystemId As ObjectId = Nothing,
                                    Optional ByRef IsSubSystem As Boolean = False) As Boolean
        MiscMethods.acedPostCommandPrompt()

        Dim oPneo As PromptNestedEntityOptions = New PromptNestedEntityOptions(Prompt)

        Dim Cancel As Boolean = False
        Dim oPneRes As PromptNestedEntityResult
        Dim IsValidSelected = False
        While Not IsValidSelected And Not Cancel
            ' An empty response is refused, so the prompt cannot end with a None status.
            oPneo.AllowNone = False
            oPneRes = acDoc.Editor.GetNestedEntity(oPneo)
            With oPneRes
                'Check if User pressed Escape
                If .Status <> PromptStatus.OK Then

                    ' Any status other than OK, Escape included, ends the loop; setting
                    ' IsValidSelected as well only serves to leave the loop.
                    Cancel = True
                    IsValidSelected = True

                Else
                    Dim Res = New ResManager
                    ' Start a transaction
                    Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                    Try

                        ' GetContainers lists the containing block references from innermost to
                        ' outermost. It is empty when a top-level entity is picked directly, which
                        ' is reported as an invalid selection.
                        Dim ContainerIDs As ObjectId() = oPneRes.GetContainers()
                        If ContainerIDs.Count > 0 Then
                            SymbolId = ContainerIDs(ContainerIDs.Length - 1)
                            ' The parameter is ByVal, so a SymbolProperty created here is used
                            ' only by this call and the caller's argument stays Nothing.
                            If oSymbolProperty Is Nothing Then
                                oSymbolProperty = New ObvaRia.SymbolProperty(acDoc)

                            End If
                            Dim SymbolValid As Boolean = oSymbolProperty.IsValidSubSystem(SymbolId)

                            ' When the outermost container is a subsystem with a block inside it,
                            ' the symbol is the next container in and the subsystem is the
                            ' outermost one.
                            If SymbolValid And ContainerIDs.Count >= 2 Then
                                IsSubSystem = True
                                SymbolId = ContainerIDs(ContainerIDs.Length - 2)
                                SubSystemId = ContainerIDs(ContainerIDs.Length - 1)
                            End If


                            ' Picking something directly inside a subsystem, with no symbol level
                            ' and no SubSystemId supplied, re-prompts without a message. Continue
                            ' While still runs the Finally block, so the transaction is disposed
                            ' without a commit.
                            If SymbolValid And SubSystemId.IsNull Then
                                acDoc.Editor.WriteMessage(vbCrLf)
                                Continue While
                            End If

                            ' A picked attribute reference leads to the block that owns it; any
                            ' other entity leads to the innermost container.
                            Dim acObject As DBObject = acTrans.GetObject(oPneRes.ObjectId, OpenMode.ForRead)
                            Dim oBlkRef As BlockReference = Nothing

                            If TypeOf (acObject) Is AttributeReference Then

                                oBlkRef = CType(acTrans.GetObject(acObject.OwnerId, OpenMode.ForRead), BlockReference)
                            Else
                                oBlkRef = CType(acTrans.GetObject(ContainerIDs(0), OpenMode.ForRead), BlockReference)
                            End If
                            Dim SymbolName As String = ""

                            Dim acObjectSymbol As DBObject = acTrans.GetObject(SymbolId, OpenMode.ForRead)

                            If oBlkRef IsNot Nothing Then
                                If oBlkRef.IsDynamicBlock Then
                                    Dim dynjig As Object = acTrans.GetObject(oBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                                    Dim oBR As BlockTableRecord = CType(dynjig, BlockTableRecord)
                                    SymbolName = oBR.Name
                                Else
                                    SymbolName = oBlkRef.Name
                                End If
                                ' A pick inside the PORT block itself is accepted at once and that
                                ' block becomes the port.
                                If SymbolName.ToUpperInvariant = SymbolPortBlockName Then
                                    IsValidSelected = True
                                    PortBlockObjID = oBlkRef.ObjectId
                                Else
                                    ' A pick elsewhere in a port symbol is accepted only when
                                    ' AnyOfExternalPort is True. In that case the first PORT block
                                    ' in the symbol's definition is returned. When
                                    ' AnyOfExternalPort is False the loop repeats without a
                                    ' message.
                                    If AnyOfExternalPort = True Then
                                        If oSymbolProperty.IsPortSymbol(oBlkRef) Then
                                            ' If the definition holds no PORT block, GetPortObjId
                                            ' returns ObjectId.Null and the pick is still
                                            ' accepted.
                                            PortBlockObjID = GetPortObjId(acTrans, oBlkRef)
                                            IsValidSelected = True

                                        Else
                                            acDoc.Editor.WriteMessage(Res.GetString("InvalidSelection"))
                                        End If
                                    End If

                                End If
                            Else
                                acDoc.Editor.WriteMessage(Res.GetString("InvalidSelection"))
                            End If

                        Else
                            acDoc.Editor.WriteMessage(Res.GetString("InvalidSelection"))
                        End If

                        acTrans.Commit()

                    Catch acEx As System.Exception
                        acTrans.Abort()
                    Finally
                        ' Runs on every path, including Continue While and exceptions, so each
                        ' attempt's transaction is always released.
                        acTrans.Dispose()
                        Res = Nothing
                    End Try

                End If

            End With
            ' Ends each attempt's prompt output with a new line before the next pick.
            acDoc.Editor.WriteMessage(vbCrLf)
        End While
        MiscMethods.acedPostCommandPrompt()
        Return Not Cancel

    End Function
    ''' <summary>
    ''' Returns the first PORT block reference found in the definition of blkRef, matched by dynamic
    ''' definition name where needed. When none exists the function's return value is never
    ''' assigned, so it returns ObjectId.Null.
    ''' </summary>
    Private Shared Function GetPortObjId(ByVal acTrans As Transaction, ByVal blkRef As BlockReference) As ObjectId

        Dim oBlTableRecord As BlockTableRecord = CType(acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)


        For Each ObjID As ObjectId In oBlTableRecord

            Dim oEnt As DBObject = acTrans.GetObject(ObjID, OpenMode.ForRead)

            Dim SymbolName As String = ""
            If TypeOf oEnt Is BlockReference Then

                Dim oBlkRef As BlockReference = CType(oEnt, BlockReference)

                If oBlkRef.IsDynamicBlock Then
                    Dim dynjig As Object = acTrans.GetObject(oBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                    Dim oBR As BlockTableRecord = CType(dynjig, BlockTableRecord)
                    SymbolName = oBR.Name
                Else
                    SymbolName = oBlkRef.Name
                End If
                If SymbolName.ToUpperInvariant = SymbolPortBlockName Then
                    GetPortObjId = oBlkRef.ObjectId
                    Exit For
                End If
            End If
        Next

    End Function
    ''' <summary>
    ''' Like the overload above, but it also requires the PORT block's handle to match PortHandle.
    ''' Handle.Value.ToString gives the handle's decimal form, so PortHandle must be written in
    ''' decimal, not hexadecimal. It returns ObjectId.Null when nothing matches.
    ''' </summary>
    Private Shared Function GetPortObjId(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByVal PortHandle As String) As ObjectId


        Dim oBlTableRecord As BlockTableRecord = CType(acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)


        For Each ObjID As ObjectId In oBlTableRecord
            Dim oEnt As DBObject = acTrans.GetObject(ObjID, OpenMode.ForRead)

            Dim SymbolName As String = ""
            If TypeOf oEnt Is BlockReference Then

                Dim oBlkRef As BlockReference = CType(oEnt, BlockReference)

                If oBlkRef.IsDynamicBlock Then
                    Dim dynjig As Object = acTrans.GetObject(oBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                    Dim oBR As BlockTableRecord = CType(dynjig, BlockTableRecord)
                    SymbolName = oBR.Name
                Else
                    SymbolName = oBlkRef.Name
                End If
                If SymbolName.ToUpperInvariant = SymbolPortBlockName Then
                    If oBlkRef.Handle.Value.ToString = PortHandle Then
                        GetPortObjId = oBlkRef.ObjectId
                        Exit For
                    End If

                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Collects every block reference in the drawing that carries VESTHyDraw extended data and is
    ''' recognised as a port symbol. It returns an empty collection when nothing matches or the
    ''' selection fails.
    ''' </summary>
    Public Shared Function SelectAllPorts(ByVal acDoc As Document) As ObjectIdCollection

        Dim result As New ObjectIdCollection
        Dim objIds() As ObjectId
        ' The upper bound of 1 gives two filter entries, and SelectAll must match both of them.
        Dim filTypes(1) As TypedValue
        filTypes.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
        filTypes.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 1)

        Dim selFilter As SelectionFilter = New SelectionFilter(filTypes)


        Dim selRes As PromptSelectionResult = acDoc.Editor.SelectAll(selFilter)
        Dim sSet As SelectionSet = selRes.Value
        If selRes.Status = PromptStatus.OK Then

            Dim acSymObj As New ObvaRia.SymbolProperty(acDoc)
            sSet = selRes.Value
            If sSet IsNot Nothing Then
                objIds = sSet.GetObjectIds()

                If objIds.Count > 0 Then

                    Using acTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                        Try
                            For Each ObjID As ObjectId In objIds
                                Dim objectimpl As DBObject = acTrans.GetObject(ObjID, OpenMode.ForRead)
                                If TypeOf objectimpl Is BlockReference Then

                                    Dim oBlkRef As BlockReference = CType(objectimpl, BlockReference)

                                    ' IsPortSymbol makes the final decision; the selection filter
                                    ' only narrows the candidates.
                                    If acSymObj.IsPortSymbol(oBlkRef) Then
                                        result.Add(objectimpl.ObjectId)

                                    End If
                                End If
                                ' Each object is disposed right after it is tested, so only its id
                                ' is kept.
                                objectimpl.Dispose()
                            Next
                            acTrans.Commit()
                        Catch acEx As System.Exception
                            ' The result collection lives outside the transaction, so ids added
                            ' before an exception are still returned.
                            acTrans.Abort()
                        End Try
                    End Using

                End If
            End If
            acSymObj = Nothing
        End If

        Return result
    End Function
    ''' <summary>
    ''' Asks the user for any objects and returns their ids unfiltered. It returns Nothing on cancel
    ''' and an empty collection for other non-OK statuses.
    ''' </summary>
    Public Shared Function SelectSymbolsForeFAST(ByVal acDoc As Document) As ObjectIdCollection
        Dim result As New ObjectIdCollection
        Dim Res = New ResManager
        Dim pso As PromptSelectionOptions = New PromptSelectionOptions()
        pso.MessageForAdding = Res.GetString("SelectSymbolsAndConnections")
        Dim Rview As PromptSelectionResult = acDoc.Editor.GetSelection(pso)
        If Rview.Status = PromptStatus.OK Then
            Dim Sset As SelectionSet = Rview.Value
            Dim ObjIDs() As ObjectId = Sset.GetObjectIds()
            Dim oid As ObjectId
            For Each oid In ObjIDs
                result.Add(oid)
            Next
            ' Reports an invalid selection when an OK selection yields no ids.
            If result.Count = 0 Then acDoc.Editor.WriteMessage(Res.GetString("InvalidSelection") & vbCrLf)
        ElseIf Rview.Status = PromptStatus.Cancel Then
            Return Nothing

        End If

        Res = Nothing
        Return result

    End Function
    ''' <summary>
    ''' Delegates to Connections.GetConnectedConnections. The keys are the ids of connections
    ''' attached to the symbol, and the values are whatever strings that method pairs with them.
    ''' </summary>
    Public Shared Function GetConnectedLines(ByVal acDocument As Document, ByVal SymbolObjID As ObjectId) As Dictionary(Of ObjectId, String)
        Dim Connections As New HyDrawCAD_Connections.Connections(acDocument)
        Dim LineIds As New Dictionary(Of ObjectId, String)
        LineIds = Connections.GetConnectedConnections(SymbolObjID)
        Connections = Nothing
        Return LineIds
    End Function

#End Region

#End Region

End Class
End Namespace
