Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput

Imports HyDrawCAD_CommonFunction.CCommand
Imports HyDrawCAD2024_Utility
Imports ObvaRia
''' <summary>
''' AutoStack keeps its working state in Shared fields: the selection, the sorted symbol list, the
''' stack side and the stacking axis. That state survives between calls, so each entry point refills
''' SymbolsInfo and resets the axis before it stacks. The flow is always the same. Collect the
''' symbols and sort them, decide the axis and side, then let StackSelectedSymbols move the symbols
''' pair by pair and write the stack record, all in one transaction.
''' </summary>
Public Class AutoStack
    Private Structure AlignmentBoxData
        Dim XMax As Double
        Dim YMax As Double
        Dim XMin As Double
        Dim YMin As Double
        Dim SymbolObjectID As ObjectId
    End Structure

    ''' <summary>
    ''' One accepted symbol: its id and its insertion point. PinX and PinY are the sort keys in
    ''' SortShapeOnXOrY, so the stacking order follows insertion points, not bounding-box edges.
    ''' </summary>
    Private Structure ShapeInfo
        Dim SymbolObjectID As ObjectId
        Dim PinX As Double
        Dim PinY As Double
    End Structure

    ''' <summary>
    ''' InsertStackXData writes CInt(StackSide) into the stack XData, so these numbers 1 to 4 are
    ''' what gets stored in drawings.
    ''' </summary>
    Enum EnumStackSide
        kTop = 1
        kBottom
        kRight
        kLeft
    End Enum

    'Private Declarations
    Private Shared SymbolsInfo() As ShapeInfo
    Private Const SelectedColor As Integer = 6936057
    ''' <summary>
    ''' Block names are upper-cased before they are compared with this constant, so it must stay in
    ''' upper case to match anything.
    ''' </summary>
    Private Const SymbolPortBlockName = "PORT"
    ''' <summary>
    ''' Attribute tags are upper-cased before they are compared with this tag, so it must stay in
    ''' upper case as well.
    ''' </summary>
    Private Const SymbolPortNameTag = "PORT_NAME"
    Shared oResManager As VestLocalization.ResManager
    Shared msgCaption As String
    Shared acdoc As Document
    ''' <summary>
    ''' Holds every id from the selection, including ports and symbols that the filters skip. All of
    ''' them are written into the stack XData, while only the filtered ones in SymbolsInfo are
    ''' moved.
    ''' </summary>
    Shared SelectedSymbolIds As ObjectIdCollection

    ' Public Declarations
    Public Shared StackXData As String = "StackData"
    ''' <summary>
    ''' Decides the sort axis in SortShapeOnXOrY, the port-line test in GetPortPosition and the
    ''' branch taken in StackTwoSymbols. The layout analysis sets it and the user's choice then
    ''' overwrites it, so it must be set before each of those is used.
    ''' </summary>
    Shared StackHorizontally As Boolean = False
    ''' <summary>
    ''' Starts as kTop and keeps its value across runs. A keyword result that matches no option
    ''' therefore leaves the side from the previous stack.
    ''' </summary>
    Shared StackSide As EnumStackSide = EnumStackSide.kTop

    ''' <summary>
    ''' Runs in a fixed order: license check, selection, layout analysis with a prompt, then
    ''' stacking. Leaving at any step before StackSelectedSymbols leaves the drawing untouched.
    ''' </summary>
    <CommandMethod("HyDrawCreateStack")>
    Public Sub StackSymbols()
        Dim oLicense As New HyDrawCAD2024_LicenseCheck.CLicenseCheck
        Dim ErrMrg As String = String.Empty
        ' The license object is dropped on both paths. Only a failed check stops the command.
        If Not oLicense.CheckLicenseOnCommandRun(ErrMrg) Then
            oLicense = Nothing
            Exit Sub
        Else
            oLicense = Nothing
        End If

        acdoc = Application.DocumentManager.MdiActiveDocument
        If acdoc Is Nothing Then Exit Sub
        oResManager = New VestLocalization.ResManager
        msgCaption = oResManager.GetString("CreateStack")
        SelectedSymbolIds = New ObjectIdCollection
        ' The prompt text comes from the resource manager. A Nothing or empty result ends the
        ' command below, before any transaction is started.
        SelectedSymbolIds = SelectSymbolsPortConnectionLinesWithActiveSelection(acdoc, True, True, False, False, False, oResManager.GetString("SelectSymbolsToStack"))

        If SelectedSymbolIds Is Nothing Then Exit Sub
        If SelectedSymbolIds.Count = 0 Then Exit Sub
        ' SetStackOptions returns False when the user cancels or the drawing cannot be read. In
        ' that case nothing is moved.
        If SetStackOptions() Then
            StackSelectedSymbols()
        End If
    End Sub

    ''' <summary>
    ''' Filters the selection into SymbolsInfo and sorts it. It then compares only the first and
    ''' last symbols' boxes to decide whether all four directions or just one axis are offered. The
    ''' transaction is closed before the prompt in getStackOptions runs, so the prompt never holds
    ''' the database open.
    ''' </summary>
    Private Function SetStackOptions() As Boolean
        Dim AllowStack As Boolean = True
        Dim oSymProp As New SymbolProperty(acdoc)
        Dim acTrans As Transaction = acdoc.Database.TransactionManager.StartTransaction
        Try
            Dim SymbolCount As Integer = 0
            SymbolsInfo = Nothing
            For Each id As ObjectId In SelectedSymbolIds
                Dim oshape As BlockReference = acTrans.GetObject(id, OpenMode.ForRead)
                ' Only valid symbols that are not port symbols are kept for moving.
                If oSymProp.IsValidSymbol(oshape) And Not oSymProp.IsPortSymbol(oshape) Then
                    ' Grows the shared array by one slot for each accepted symbol and keeps the
                    ' earlier entries.
                    ReDim Preserve SymbolsInfo(SymbolCount)
                    SymbolsInfo(SymbolCount).PinX = oshape.Position.X
                    SymbolsInfo(SymbolCount).PinY = oshape.Position.Y
                    SymbolsInfo(SymbolCount).SymbolObjectID = id
                    SymbolCount = SymbolCount + 1
                End If
            Next
            StackHorizontally = False
            ' The first sort is always on Y. Index 0 is then the lowest insertion point and the
            ' last index the highest.
            SortShapeOnXOrY() 'We are assuming the symbols are aligned in Y direction. So Sort the symbols in Y direction

            Dim Xmax1, Xmax2 As Double
            Dim Ymax1, Ymax2 As Double
            Dim Xmin1, Xmin2 As Double
            Dim Ymin1, Ymin2 As Double

            ' Only the two extreme symbols are compared, so the symbols in between have no say in
            ' which options are offered.
            GetAligmentBoxData(acTrans, SymbolsInfo(0).SymbolObjectID, Xmax1, Xmin1, Ymax1, Ymin1)
            GetAligmentBoxData(acTrans, SymbolsInfo(SymbolsInfo.Length - 1).SymbolObjectID, Xmax2, Xmin2, Ymax2, Ymin2)

            ' Tests whether the lowest symbol's top is at or below the highest symbol's bottom. A
            ' gap within tolerance also counts: for Ymax1 = 10.14 and Ymin2 = 10, the difference
            ' 0.14 rounds to 0.1 and passes, while 0.16 rounds to 0.2 and fails.
            If (Ymax1 <= Ymin2) Or (Math.Round(Math.Abs(Ymax1 - Ymin2), 1) <= 0.1) Then
                ' The extremes are separated in Y and also overlap in X, so they form a column.
                ' Only Up and Down are offered. Without the X overlap the pair is diagonal, all
                ' four options stay, and the axis stays vertical.
                If (Xmin2 <= Xmax1) Or (Math.Abs(Xmin2 - Xmax1) < 0.1) Then
                    StackHorizontally = False
                    AllowStack = False
                End If
            Else
                ' Here the extremes overlap in Y, so the symbols are treated as a row. They are
                ' re-sorted on X and the same test is repeated with the axes swapped.
                StackHorizontally = True
                SortShapeOnXOrY() 'We are assuming the symbols are aligned in X direction. So Sort the symbols in X direction
                GetAligmentBoxData(acTrans, SymbolsInfo(0).SymbolObjectID, Xmax1, Xmin1, Ymax1, Ymin1)
                GetAligmentBoxData(acTrans, SymbolsInfo(SymbolsInfo.Length - 1).SymbolObjectID, Xmax2, Xmin2, Ymax2, Ymin2)
                ' The row is separated in X and overlaps in Y, so only Left and Right are offered.
                ' In this branch the near-touch tests use a plain absolute difference under 0.1,
                ' without rounding.
                If (Xmax1 <= Xmin2) Or (Math.Abs(Xmin2 - Xmax1) < 0.1) Then
                    If (Ymin2 <= Ymax1) Or (Math.Abs(Ymax1 - Ymin2) < 0.1) Then
                        AllowStack = False
                        StackHorizontally = True
                    End If
                End If
            End If

            acTrans.Commit()
        Catch ex As System.Exception
            ' Any read failure lands here, including SymbolsInfo still being Nothing when no
            ' symbol qualified. The user sees a message and nothing is stacked.
            acTrans.Abort()
            MsgBox(oResManager.GetString("ErrorOccurredReadingDrawing"), MsgBoxStyle.OkOnly, msgCaption)
            Return False
        Finally
            acTrans.Dispose()
        End Try
        ' AllowStack is passed on as ShowAllOptions. False limits the prompt to the axis chosen
        ' above.
        Return getStackOptions(AllowStack)
    End Function

    ''' <summary>
    ''' Restacks a known set of symbols on a side that is already known, without any prompt. It
    ''' reuses the same layout analysis as the command.
    ''' </summary>
    Public Shared Sub StackSymAfterErase(ByVal SymbolIds As ObjectIdCollection, ByVal StackDirection As EnumStackSide)
        SelectedSymbolIds = New ObjectIdCollection
        ' Stores the caller's collection itself. Later reads, including the XData written by
        ' InsertStackXData, go through that same collection.
        SelectedSymbolIds = SymbolIds
        StackSide = StackDirection
        ' The axis is first derived from the side. SetStackOptionsForRestack then sets
        ' StackHorizontally from the layout test, so it is derived from the side again before
        ' stacking.
        If StackSide = EnumStackSide.kTop Or StackSide = EnumStackSide.kBottom Then
            StackHorizontally = False
        ElseIf StackSide = EnumStackSide.kLeft Or StackSide = EnumStackSide.kRight Then
            StackHorizontally = True
        End If
        'Restack
        If SelectedSymbolIds Is Nothing Then Exit Sub
        If SelectedSymbolIds.Count = 0 Then Exit Sub
        If SetStackOptionsForRestack() Then
            StackHorizontally = (StackSide = EnumStackSide.kLeft Or StackSide = EnumStackSide.kRight)
            SortShapeOnXOrY()
            StackSelectedSymbols()
        End If
    End Sub

    ''' <summary>
    ''' Repeats the layout analysis of SetStackOptions without prompting. It fetches acdoc and the
    ''' resource manager itself, because this path can run without StackSymbols having run first.
    ''' StackSide stays as the caller set it, while StackHorizontally and the sort order come from
    ''' the geometry. It returns True unless reading fails.
    ''' </summary>
    Private Shared Function SetStackOptionsForRestack() As Boolean
        Dim AllowStack As Boolean = True
        acdoc = Application.DocumentManager.MdiActiveDocument
        ' The resource manager is created on first use. Its only use here is the error message in
        ' the Catch block.
        If oResManager Is Nothing Then oResManager = New VestLocalization.ResManager
        Dim oSymProp As New SymbolProperty(acdoc)
        Dim acTrans As Transaction = acdoc.Database.TransactionManager.StartTransaction
        Try
            Dim SymbolCount As Integer = 0
            SymbolsInfo = Nothing
            For Each id As ObjectId In SelectedSymbolIds
                Dim oshape As BlockReference = acTrans.GetObject(id, OpenMode.ForRead)
                If oSymProp.IsValidSymbol(oshape) And Not oSymProp.IsPortSymbol(oshape) Then
                    ReDim Preserve SymbolsInfo(SymbolCount)
                    SymbolsInfo(SymbolCount).PinX = oshape.Position.X
                    SymbolsInfo(SymbolCount).PinY = oshape.Position.Y
                    SymbolsInfo(SymbolCount).SymbolObjectID = id
                    SymbolCount = SymbolCount + 1
                End If
            Next
            StackHorizontally = False
            SortShapeOnXOrY() 'We are assuming the symbols are aligned in Y direction. So Sort the symbols in Y direction

            Dim Xmax1, Xmax2 As Double
            Dim Ymax1, Ymax2 As Double
            Dim Xmin1, Xmin2 As Double
            Dim Ymin1, Ymin2 As Double

            GetAligmentBoxData(acTrans, SymbolsInfo(0).SymbolObjectID, Xmax1, Xmin1, Ymax1, Ymin1)
            GetAligmentBoxData(acTrans, SymbolsInfo(SymbolsInfo.Length - 1).SymbolObjectID, Xmax2, Xmin2, Ymax2, Ymin2)

            If (Ymax1 <= Ymin2) Or (Math.Round(Math.Abs(Ymax1 - Ymin2), 1) <= 0.1) Then
                If (Xmin2 <= Xmax1) Or (Math.Abs(Xmin2 - Xmax1) < 0.1) Then
                    StackHorizontally = False
                    AllowStack = False
                End If
            Else
                StackHorizontally = True
                SortShapeOnXOrY() 'We are assuming the symbols are aligned in X direction. So Sort the symbols in X direction
                GetAligmentBoxData(acTrans, SymbolsInfo(0).SymbolObjectID, Xmax1, Xmin1, Ymax1, Ymin1)
                GetAligmentBoxData(acTrans, SymbolsInfo(SymbolsInfo.Length - 1).SymbolObjectID, Xmax2, Xmin2, Ymax2, Ymin2)
                If (Xmax1 <= Xmin2) Or (Math.Abs(Xmin2 - Xmax1) < 0.1) Then
                    If (Ymin2 <= Ymax1) Or (Math.Abs(Ymax1 - Ymin2) < 0.1) Then
                        AllowStack = False
                        StackHorizontally = True
                    End If
                End If
            End If

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
            MsgBox(oResManager.GetString("ErrorOccurredReadingDrawing"), MsgBoxStyle.OkOnly, msgCaption)
            Return False
        Finally
            acTrans.Dispose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Moves the symbols one adjacent pair at a time, then records the stack. The document is
    ''' locked for writing for the whole run, and both the lock and the transaction are released in
    ''' Finally.
    ''' </summary>
    Private Shared Sub StackSelectedSymbols()
        Dim acTrans As Transaction = acdoc.Database.TransactionManager.StartTransaction
        Dim dlock1 As DocumentLock = acdoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim oSymProp As New SymbolProperty(acdoc)
            ' Left relies on SymbolsInfo sorted by ascending X. The leftmost symbol stays put and
            ' each next symbol is pulled left against its neighbour, which has already moved. With
            ' symbols A, B, C: B moves against A, then C moves against the new position of B.
            If StackSide = EnumStackSide.kLeft Then 'Stack Left
                Dim Symbol1, Symbol2 As Object
                Dim AlignWithSymbol As Object = SymbolsInfo(0)
                For i = 1 To SymbolsInfo.Length - 1
                    Symbol2 = SymbolsInfo(i).SymbolObjectID
                    Symbol1 = SymbolsInfo(i - 1).SymbolObjectID
                    StackTwoSymbols(Symbol1, Symbol2, acTrans, oSymProp)
                Next
            ElseIf StackSide = EnumStackSide.kRight Then 'Stack Right
                Dim Symbol1, Symbol2 As Object
                Dim AlignWithSymbol As Object = SymbolsInfo(SymbolsInfo.Length - 1)
                For i = SymbolsInfo.Length - 1 To 1 Step -1
                    Symbol1 = SymbolsInfo(i).SymbolObjectID
                    Symbol2 = SymbolsInfo(i - 1).SymbolObjectID
                    StackTwoSymbols(Symbol1, Symbol2, acTrans, oSymProp)
                Next
            ElseIf StackSide = EnumStackSide.kTop Then 'Stack Top
                Dim Symbol1, Symbol2 As Object
                Dim AlignWithSymbol As Object = SymbolsInfo(SymbolsInfo.Length - 1)
                For i = SymbolsInfo.Length - 1 To 1 Step -1
                    Symbol1 = SymbolsInfo(i).SymbolObjectID
                    Symbol2 = SymbolsInfo(i - 1).SymbolObjectID
                    StackTwoSymbols(Symbol1, Symbol2, acTrans, oSymProp)
                Next
            ElseIf StackSide = EnumStackSide.kBottom Then 'Stack Bottom
                Dim Symbol1, Symbol2 As Object
                Dim AlignWithSymbol As Object = SymbolsInfo(0)
                For i = 1 To SymbolsInfo.Length - 1
                    Symbol2 = SymbolsInfo(i).SymbolObjectID
                    Symbol1 = SymbolsInfo(i - 1).SymbolObjectID
                    StackTwoSymbols(Symbol1, Symbol2, acTrans, oSymProp)
                Next

            End If
            ' Written in the same transaction as the moves, so the moves and the stack record
            ' commit or roll back together.
            InsertStackXData(acTrans)
            acTrans.Commit()
        Catch ex As System.Exception
            ' Any failure rolls back every move and the XData, and the user is shown the error.
            acTrans.Abort()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgCaption)
        Finally
            dlock1.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sort the symbol positions in ascending order
    ''' </summary>
    Private Shared Sub SortShapeOnXOrY()
        ' An exchange sort. It compares every pair and swaps when the later entry has the smaller
        ' pin coordinate, giving ascending order. The axis is read from StackHorizontally at call
        ' time, so callers set it first. A Nothing array is left alone.
        Dim temp(1) As ShapeInfo
        If SymbolsInfo Is Nothing Then
            Exit Sub
        End If
        For i = 0 To SymbolsInfo.Length - 1
            For j = i + 1 To SymbolsInfo.Length - 1
                If StackHorizontally Then
                    'Sort On Xmin
                    If SymbolsInfo(i).PinX > SymbolsInfo(j).PinX Then
                        temp(1) = SymbolsInfo(i)
                        SymbolsInfo(i) = SymbolsInfo(j)
                        SymbolsInfo(j) = temp(1)
                    End If
                Else
                    'Sort On Ymax
                    If SymbolsInfo(i).PinY > SymbolsInfo(j).PinY Then
                        temp(1) = SymbolsInfo(i)
                        SymbolsInfo(i) = SymbolsInfo(j)
                        SymbolsInfo(j) = temp(1)
                    End If
                End If

            Next
        Next
    End Sub

    ''' <summary>
    ''' Stack the two selected symbols
    ''' </summary>
    ''' <param name="AlignWithSymbolID"></param>
    ''' <param name="SymbolToMoveID"></param>
    ''' <param name="acTrans"></param>
    ''' <remarks></remarks>
    Private Shared Sub StackTwoSymbols(ByVal AlignWithSymbolID As ObjectId, ByVal SymbolToMoveID As ObjectId, ByVal acTrans As Transaction, ByVal symProp As ObvaRia.SymbolProperty)
        ' Null ids are skipped, and the symbol named second is the one that moves. It moves so
        ' that its reference point on the stacking axis lands on the anchor's, and it is aligned
        ' on the other axis by the same reference points.
        If SymbolToMoveID.IsNull = False And AlignWithSymbolID.IsNull = False Then
            Dim blkref1 As BlockReference = acTrans.GetObject(AlignWithSymbolID, OpenMode.ForRead)
            Dim blkref2 As BlockReference = acTrans.GetObject(SymbolToMoveID, OpenMode.ForRead)
            ' GetBoundingBox leaves out ports, attribute definitions and text, so the edges that
            ' are compared below belong to the drawn geometry only.
            Dim BoundingBox As Extents3d = GetBoundingBox(acTrans, blkref1)
            Dim BoundingBox2 As Extents3d = GetBoundingBox(acTrans, blkref2)
            Dim PortPosition1, PortPosition2 As Point3d
            ' True means a P port or X port lies on the side that faces the stacking axis.
            ' PortPosition is filled even when the result is False.
            Dim IsPortOnHorizontal1 As Boolean = GetPortPosition(acTrans, blkref1, PortPosition1)
            Dim IsPortOnHorizontal2 As Boolean = GetPortPosition(acTrans, blkref2, PortPosition2)
            Dim SlsymProp As New ObvaRia.SymbolProperty(acdoc)
            Dim sComponentGroup1 As String = SlsymProp.GetComponentTypeGroup(blkref1)
            Dim sComponentGroup2 As String = SlsymProp.GetComponentTypeGroup(blkref2)
            Dim bSlipCover As Boolean = False
            Dim sUnit As Settings = CUtility.ReadData(acdoc)
            ' Otol is 4.5, or 4.5 / 25.4 (about 0.177) in inch drawings. Only the slip-in
            ' routines use it, and they divide it by 15 for their edge tests.
            Dim Otol As Double = 4.5
            If sUnit.DrawingUnit = Settings.EnumUnitType.kImperial Then Otol = 4.5 / 25.4
            ' If either symbol lacks a facing port, both reference points are replaced. A pair is
            ' therefore never aligned by one port and one centre point.
            If IsPortOnHorizontal1 = False Or IsPortOnHorizontal2 = False Then 'Get port if single ported component
                PortPosition2 = GetCenterPoint(blkref2, BoundingBox2, sComponentGroup2, sComponentGroup1, Otol, acTrans)
                PortPosition1 = GetCenterPoint(blkref1, BoundingBox, sComponentGroup1, sComponentGroup2, Otol, acTrans)
                ' Set only for a cover paired with an insert. The quarter-width snapping below is
                ' then skipped and the two slip-in points are made to coincide exactly.
                If (IsSlipInCoverSymbol(sComponentGroup1) And IsSlipInInsertSymbol(sComponentGroup2)) Or (IsSlipInCoverSymbol(sComponentGroup2) And IsSlipInInsertSymbol(sComponentGroup1)) Then
                    bSlipCover = True
                End If
            End If
            Dim matTranslation As Matrix3d, ptDestination As Point3d, ptOrigin As Point3d
            Dim DestinationX, DestinationY, OriginX, OriginY As Double
            If StackHorizontally Then
                ' A horizontal stack lines up the reference points' Y values, so the two symbols
                ' end at the same height. Only X decides where they touch.
                DestinationY = PortPosition1.Y
                OriginY = PortPosition2.Y
                If StackSide = EnumStackSide.kLeft Then
                    If bSlipCover Then
                        DestinationX = PortPosition1.X
                        OriginX = PortPosition2.X
                    Else
                        ' A quarter of the anchor's width decides whether its port counts as
                        ' sitting on its right edge. For a box X 0..40 with the port at 38: |40 −
                        ' 38| = 2 < 10, so the destination is 38, otherwise it would be 40. The
                        ' mover's left edge is tested the same way.
                        Dim Length As Double = (BoundingBox.MaxPoint.X - BoundingBox.MinPoint.X) / 4
                        If Math.Abs(BoundingBox.MaxPoint.X - PortPosition1.X) < Length Then
                            DestinationX = PortPosition1.X
                        Else
                            DestinationX = BoundingBox.MaxPoint.X
                        End If
                        Length = (BoundingBox2.MaxPoint.X - BoundingBox2.MinPoint.X) / 4
                        If Math.Abs(BoundingBox2.MinPoint.X - PortPosition2.X) < Length Then
                            OriginX = PortPosition2.X
                        Else
                            OriginX = BoundingBox2.MinPoint.X
                        End If
                    End If
                ElseIf StackSide = EnumStackSide.kRight Then
                    If bSlipCover Then
                        DestinationX = PortPosition1.X
                        OriginX = PortPosition2.X
                    Else
                        ' Mirrors the Left case. The anchor's left edge meets the mover's right
                        ' edge, or their ports where a port lies within a quarter width of that
                        ' edge.
                        Dim Length As Double = (BoundingBox.MaxPoint.X - BoundingBox.MinPoint.X) / 4
                        If Math.Abs(BoundingBox.MinPoint.X - PortPosition1.X) < Length Then
                            DestinationX = PortPosition1.X
                        Else
                            DestinationX = BoundingBox.MinPoint.X
                        End If
                        Length = (BoundingBox2.MaxPoint.X - BoundingBox2.MinPoint.X) / 4
                        If Math.Abs(BoundingBox2.MaxPoint.X - PortPosition2.X) < Length Then
                            OriginX = PortPosition2.X
                        Else
                            OriginX = BoundingBox2.MaxPoint.X
                        End If
                    End If
                End If
            Else
                ' A vertical stack lines up the reference points' X values. Only Y decides where
                ' the symbols touch.
                DestinationX = PortPosition1.X
                OriginX = PortPosition2.X
                If StackSide = EnumStackSide.kBottom Then
                    If bSlipCover Then
                        DestinationY = PortPosition1.Y
                        OriginY = PortPosition2.Y
                    Else
                        ' Bottom: the anchor's top (or a port within a quarter height of it) meets
                        ' the mover's bottom. For an anchor Y 0..20 with the port at 19: |20 − 19|
                        ' = 1 < 5, so the destination is 19.
                        Dim Length As Double = (BoundingBox.MaxPoint.Y - BoundingBox.MinPoint.Y) / 4
                        If Math.Abs(BoundingBox.MaxPoint.Y - PortPosition1.Y) < Length Then
                            DestinationY = PortPosition1.Y
                        Else
                            DestinationY = BoundingBox.MaxPoint.Y
                        End If
                        Length = (BoundingBox2.MaxPoint.Y - BoundingBox2.MinPoint.Y) / 4
                        If Math.Abs(BoundingBox2.MinPoint.Y - PortPosition2.Y) < Length Then
                            OriginY = PortPosition2.Y
                        Else
                            OriginY = BoundingBox2.MinPoint.Y
                        End If
                    End If

                ElseIf StackSide = EnumStackSide.kTop Then
                    If bSlipCover Then
                        DestinationY = PortPosition1.Y
                        OriginY = PortPosition2.Y
                    Else
                        ' Top: the anchor's bottom (or a port near it) meets the mover's top. This
                        ' is the mirror of the Bottom rule.
                        Dim Length As Double = (BoundingBox.MaxPoint.Y - BoundingBox.MinPoint.Y) / 4
                        If Math.Abs(BoundingBox.MinPoint.Y - PortPosition1.Y) < Length Then
                            DestinationY = PortPosition1.Y
                        Else
                            DestinationY = BoundingBox.MinPoint.Y
                        End If
                        Length = (BoundingBox2.MaxPoint.Y - BoundingBox2.MinPoint.Y) / 4
                        If Math.Abs(BoundingBox2.MaxPoint.Y - PortPosition2.Y) < Length Then
                            OriginY = PortPosition2.Y
                        Else
                            OriginY = BoundingBox2.MaxPoint.Y
                        End If
                    End If
                End If
            End If

            ' Both points are built with Z = 0, so the displacement only moves the symbol within
            ' the XY plane.
            ptDestination = New Point3d(DestinationX, DestinationY, 0)
            ptOrigin = New Point3d(OriginX, OriginY, 0)
            ' The vector runs from the mover's point to the anchor's point. For an origin X of
            ' 100.5 and a destination X of 38, the symbol shifts by −62.5.
            matTranslation = Matrix3d.Displacement(ptOrigin.GetVectorTo(ptDestination))
            ' The mover was opened for read. It is upgraded just for the move and downgraded again
            ' afterwards.
            blkref2.UpgradeOpen()
            blkref2.TransformBy(matTranslation)
            ' Balloons and terminators are given the same displacement matrix (the terminators by
            ' the symbol's handle), so they move by exactly the same amount as the symbol.
            symProp.RelocateBalloons(blkref2, matTranslation, acTrans, False)
            HyDrawCAD_CommonFunction.CCommand.RelocateSymbolTerminators(acdoc, acTrans, blkref2.Handle, matTranslation)

            blkref2.DowngradeOpen()
            sUnit = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Get the orientation of the port, Top, Bottom, Left, Right
    ''' </summary>
    Private Function Orientation(ByVal oTrans As Transaction, ByVal br As BlockReference) As String
        ' Finds the first PORT block that has a PORT_NAME attribute and draws a rectangle around
        ' its extents. It then looks for a definition line that crosses that rectangle once and
        ' maps the crossing point to a side name. Returns Nothing when no port is found, a line
        ' crosses twice, or the crossing is off both centre lines.
        Dim oBTR As BlockTableRecord = oTrans.GetObject(br.BlockTableRecord, OpenMode.ForRead)
        Dim oDBObject As DBObject = Nothing
        Dim newbr As BlockReference = Nothing
        Dim oBtrenum As BlockTableRecordEnumerator = oBTR.GetEnumerator()
        Dim pl As Polyline = New Polyline()
        Dim midpt As Point3d
        Dim orient As String
        ' GoTo leaves both loops at once, with the enumerator positioned just after the port that
        ' matched.
        While oBtrenum.MoveNext()
            oDBObject = oTrans.GetObject(oBtrenum.Current, OpenMode.ForRead)
            If TypeOf (oDBObject) Is BlockReference Then
                newbr = oDBObject
                If newbr.Name.ToUpperInvariant = SymbolPortBlockName Then
                    ' These extents are in block-definition space, the same space as the
                    ' definition lines. The intersection therefore needs no transform; only its
                    ' result is transformed later.
                    Dim minpt As Point3d = newbr.GeometryExtentsBestFit.MinPoint
                    Dim maxpt As Point3d = newbr.GeometryExtentsBestFit.MaxPoint
                    midpt = New Point3d((minpt.X + maxpt.X) / 2, (minpt.Y + maxpt.Y) / 2, 0)
                    Dim oPosition As Point3d = newbr.Position.TransformBy(br.BlockTransform)
                    Dim AttRefCol As AttributeCollection = newbr.AttributeCollection
                    For Each oId As ObjectId In AttRefCol
                        Dim oAttRef As AttributeReference = oTrans.GetObject(oId, OpenMode.ForRead)
                        If oAttRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                            pl = CreatePolyline(minpt, maxpt, midpt)
                            GoTo GetOrientation
                        End If
                    Next
                End If
            End If
        End While
GetOrientation:
        ' Continues the same enumerator, so only entities that come after the port are tested. If
        ' the first loop found no port, the enumerator is already exhausted and orient stays
        ' Nothing.
        While oBtrenum.MoveNext()
            oDBObject = oTrans.GetObject(oBtrenum.Current, OpenMode.ForRead)
            If TypeOf (oDBObject) Is Line Then
                Dim oline As Line = oDBObject
                Dim oPoints As New Point3dCollection
                oline.IntersectWith(pl, Intersect.OnBothOperands, oPoints, Nothing, Nothing)
                ' Two or more crossings means the line passes right through the port box, which
                ' gives no single side.
                If oPoints.Count > 1 Then Return Nothing
                If oPoints.Count = 1 Then
                    Dim IntersectionPoint As Point3d = oPoints(0)
                    orient = GetPortAlignment(IntersectionPoint.TransformBy(br.BlockTransform), midpt.TransformBy(br.BlockTransform))
                    Exit While
                End If
            End If
        End While
        Return orient
    End Function

    ''' <summary>
    ''' Create Polyline
    ''' </summary>
    Private Function CreatePolyline(ByVal minpt As Point3d, ByVal maxpt As Point3d, ByVal midpt As Point3d)
        ' Builds a closed rectangle from two opposite corners, going counter-clockwise from minpt.
        ' The polyline is never added to the database and is only used for IntersectWith.
        Dim oPoint1 As New Point3d(maxpt.X, minpt.Y, 0)
        Dim oPoint2 As New Point3d(minpt.X, maxpt.Y, 0)
        Dim pl As New Polyline
        pl.SetDatabaseDefaults()
        pl.AddVertexAt(0, New Point2d(minpt.X, minpt.Y), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(oPoint1.X, oPoint1.Y), 0, 0, 0)
        pl.AddVertexAt(2, New Point2d(maxpt.X, maxpt.Y), 0, 0, 0)
        pl.AddVertexAt(3, New Point2d(oPoint2.X, oPoint2.Y), 0, 0, 0)
        pl.Closed = True
        Return pl
    End Function

    ''' <summary>
    ''' Get the Port Alignment of the given line with respect to the specified center point
    ''' </summary>
    Private Function GetPortAlignment(ByVal IntersectionPoint As Point3d, ByVal CenterPoint As Point3d) As String
        Dim Alignment As String
        ' Coordinates are rounded to 4 decimals before they are compared. For centre (5,5) and
        ' crossing (5,6), X matches and the crossing is higher, so the result is "BOTTOM". A
        ' crossing at (4,5) gives "RIGHT".
        If Math.Round(IntersectionPoint.X, 4) = Math.Round(CenterPoint.X, 4) Then
            If IntersectionPoint.Y > CenterPoint.Y Then
                Alignment = "BOTTOM"
            Else
                Alignment = "TOP"
            End If
        ElseIf Math.Round(IntersectionPoint.Y, 4) = Math.Round(CenterPoint.Y, 4) Then
            If IntersectionPoint.X > CenterPoint.X Then
                Alignment = "LEFT"
            Else
                Alignment = "RIGHT"
            End If
        Else
            'Should not be reaching here.
            Return Nothing
        End If
        Return Alignment
    End Function

    ''' <summary>
    ''' Checks if the symbol is old symbol
    ''' </summary>
    ''' <param name="blkRef"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function IsOldSymbol(ByVal acTrans As Transaction, ByVal blkRef As BlockReference) As Boolean
        ' True as soon as any Line or Polyline in the definition is on the layer named here. The
        ' comparison is exact and case-sensitive.
        Dim btr As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim bTRenum As BlockTableRecordEnumerator = btr.GetEnumerator
        While bTRenum.MoveNext
            Dim dbObj As DBObject = acTrans.GetObject(bTRenum.Current, OpenMode.ForRead)
            If TypeOf dbObj Is Line Then
                Dim oLine As Line = dbObj
                Dim sLayer As String = oLine.Layer
                If sLayer = "ISO_LIN_ASS" Then
                    Return True
                End If
            ElseIf TypeOf dbObj Is Polyline Then
                Dim oPoly As Polyline = dbObj
                Dim sLayer As String = oPoly.Layer
                If sLayer = "ISO_LIN_ASS" Then
                    Return True
                End If
            End If
        End While
        Return False
    End Function

    ''' <summary>
    ''' Gets the port Position of the input symbol
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <param name="blkRef"></param>
    ''' <param name="Position"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetPortPosition(ByVal acTrans As Transaction, ByVal blkRef As BlockReference, ByRef Position As Point3d) As Boolean
        ' Scans the definition's PORT blocks and reads each PORT_NAME value. Positions are
        ' transformed to world coordinates, then checked against the side that faces the current
        ' stacking axis.
        Dim btr As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim bTRenum As BlockTableRecordEnumerator = btr.GetEnumerator
        Dim bFoundPortOnOtherLine As Boolean = False
        While bTRenum.MoveNext
            Dim dbObj As DBObject = acTrans.GetObject(bTRenum.Current, OpenMode.ForRead)
            If TypeOf dbObj Is BlockReference Then
                Dim oPortBksym As BlockReference = dbObj
                If oPortBksym.Name.ToUpperInvariant = SymbolPortBlockName Then
                    Dim AttColl As AttributeCollection = oPortBksym.AttributeCollection
                    For Each attrefId As ObjectId In AttColl
                        Dim oAttRef As AttributeReference = acTrans.GetObject(attrefId, OpenMode.ForRead)
                        If oAttRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                            ' A P port on the facing line returns at once. A P port off that line
                            ' does not stop the scan.
                            If oAttRef.TextString.ToUpperInvariant = "P" Then
                                Position = oPortBksym.Position.TransformBy(blkRef.BlockTransform)
                                If StackHorizontally Then
                                    If IsPortOnVerticalLine(Position, blkRef) Then
                                        Return True
                                    End If
                                Else
                                    If IsPortOnHorizontalLine(Position, blkRef) Then
                                        Return True
                                    End If
                                End If

                            ElseIf oAttRef.TextString.ToUpperInvariant = "X" Then
                                ' An X port only raises the flag and the scan goes on. A later P
                                ' port can still return True, and Position ends at the last P or X
                                ' port examined.
                                Position = oPortBksym.Position.TransformBy(blkRef.BlockTransform)
                                If StackHorizontally Then
                                    If IsPortOnVerticalLine(Position, blkRef) Then
                                        bFoundPortOnOtherLine = True
                                    End If
                                Else
                                    If IsPortOnHorizontalLine(Position, blkRef) Then
                                        bFoundPortOnOtherLine = True
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End While
        ' False when no P or X port lies on the facing line. Position is left unchanged if no such
        ' port was found at all.
        Return bFoundPortOnOtherLine
    End Function

    ''' <summary>
    ''' A cover paired with an insert, or an insert paired with a cover, uses its own slip-in
    ''' routine. Every other pair uses the centre of the box that was passed in: for (0,0)-(20,10)
    ''' that is (10,5).
    ''' </summary>
    Private Shared Function GetCenterPoint(ByVal osymbol As BlockReference, ByVal SymbolBoundingBox As Extents3d, ByVal ComponentType As String, ByVal OtherSymbolComponentType As String, ByVal oTol As Double, ByVal acTrans As Transaction) As Point3d
        'The ports can be available on any side and any point on that side. So we will try to place all the elements at far ends and align as per the ports if any. 
        'Else place the elements at either far end if the bounding points of symbols are matching with other symbols or at calculcated mid ponts if symbols are not aligned with other symbols.

        If IsSlipInCoverSymbol(ComponentType) And IsSlipInInsertSymbol(OtherSymbolComponentType) Then
            Return GetCenterPointForSlipInCover(osymbol, oTol, acTrans)
        ElseIf IsSlipInInsertSymbol(ComponentType) And IsSlipInCoverSymbol(OtherSymbolComponentType) Then
            Return GetCenterPointForSlipInInsert(osymbol, oTol, acTrans)
        Else
            Dim MaxPoint As Point3d = SymbolBoundingBox.MaxPoint
            Dim MinPoint As Point3d = SymbolBoundingBox.MinPoint
            Return New Point3d(MinPoint.X + (MaxPoint.X - MinPoint.X) / 2, MinPoint.Y + (MaxPoint.Y - MinPoint.Y) / 2, 0)

        End If
    End Function

    ''' <summary>
    ''' Works out which edge holds the insert's port, then picks a point on that edge. It prefers a
    ''' vertical or horizontal flow line, then the insertion point, then the midpoint between X and
    ''' Y port blocks, and finally the edge midpoint.
    ''' </summary>
    Private Shared Function GetCenterPointForSlipInInsert(ByVal blkref As BlockReference, ByVal otol As Double, ByVal acTrans As Transaction) As Point3d
        Dim btr As BlockTableRecord = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim btrEnum As BlockTableRecordEnumerator = btr.GetEnumerator
        Dim LineCol As New Collection
        Dim PortBksymCol As New Collection
        Dim SymbolMaxPoint As Point3d = blkref.GeometryExtentsBestFit.MaxPoint
        Dim SymbolMinPoint As Point3d = blkref.GeometryExtentsBestFit.MinPoint
        Dim Stp As New Point3d
        Dim Etp As New Point3d
        ' Cpoint moves to the middle of one edge: tm 0 gives the top edge, 180 the bottom, 270 the
        ' right and 90 the left. For a box (0,0)-(20,10) with tm 0, Cpoint is (10,10).
        Dim tm As Double = GetSlipInInsertRotation(blkref, acTrans, otol)
        Dim Cpoint As Point3d = New Point3d(SymbolMinPoint.X + (SymbolMaxPoint.X - SymbolMinPoint.X) / 2, SymbolMinPoint.Y + (SymbolMaxPoint.Y - SymbolMinPoint.Y) / 2, 0)
        If tm = 0 Then
            Cpoint = New Point3d(Cpoint.X, SymbolMaxPoint.Y, 0)
        ElseIf tm = 180 Then
            Cpoint = New Point3d(Cpoint.X, SymbolMinPoint.Y, 0)
        ElseIf tm = 270 Then
            Cpoint = New Point3d(SymbolMaxPoint.X, Cpoint.Y, 0)
        ElseIf tm = 90 Then
            Cpoint = New Point3d(SymbolMinPoint.X, Cpoint.Y, 0)
        End If
        Dim dpr1, dpr2 As Intptr
        While btrEnum.MoveNext
            Dim DbObj As Entity = acTrans.GetObject(btrEnum.Current, OpenMode.ForRead)
            ' Keeps flow lines on this exact layer only when, in world coordinates, they are
            ' vertical for tm 0 or 180, or horizontal otherwise, within 0.01.
            If TypeOf (DbObj) Is Line Then 'Flow Direction line
                Dim oline As Line = DbObj
                If oline.Layer.Equals("ISO_LIN_FLU") Then
                    Stp = oline.StartPoint
                    Stp = Stp.TransformBy(blkref.BlockTransform)
                    Etp = oline.EndPoint
                    Etp = Etp.TransformBy(blkref.BlockTransform)
                    If tm = 0 Or tm = 180 Then 'Entirely Vertical lines
                        If Math.Abs(Stp.X - Etp.X) < 0.01 Then
                            LineCol.Add(oline)
                        End If
                    Else
                        If Math.Abs(Stp.Y - Etp.Y) < 0.01 Then
                            LineCol.Add(oline)
                        End If
                    End If
                End If
            ElseIf TypeOf DbObj Is BlockReference Then
                Dim obr As BlockReference = DbObj
                If obr.Name.ToUpperInvariant.Equals(SymbolPortBlockName) Then
                    PortBksymCol.Add(obr)
                End If
            End If
        End While
        Dim oPoint As New Point3dCollection
        Dim PortPosition As Point3d
        ' The return depends only on the port count. The first kept flow line, paired with any
        ' port, gives the result: its start point projected onto the tm edge.
        For Each Oline As Line In LineCol 'FlowLine
            For Each oBlock As BlockReference In PortBksymCol
                Oline.IntersectWith(oBlock, Intersect.OnBothOperands, oPoint, dpr1, dpr2)
                If PortBksymCol.Count > 0 Then
                    If tm = 0 Then
                        Stp = Oline.StartPoint
                        Stp = Stp.TransformBy(blkref.BlockTransform)
                        PortPosition = New Point3d(Stp.X, SymbolMaxPoint.Y, 0)
                    ElseIf tm = 180 Then
                        Stp = Oline.StartPoint
                        Stp = Stp.TransformBy(blkref.BlockTransform)
                        PortPosition = New Point3d(Stp.X, SymbolMinPoint.Y, 0)
                    ElseIf tm = 270 Then
                        Stp = Oline.StartPoint
                        Stp = Stp.TransformBy(blkref.BlockTransform)
                        PortPosition = New Point3d(SymbolMaxPoint.X, Stp.Y, 0)
                    ElseIf tm = 90 Then
                        Stp = Oline.StartPoint
                        Stp = Stp.TransformBy(blkref.BlockTransform)
                        PortPosition = New Point3d(SymbolMinPoint.X, Stp.Y, 0)
                    End If
                    Return PortPosition
                End If
            Next
        Next

        'If symbol with flowline and no port
        If LineCol.Count <= 0 Then
            Dim PortPointByFlowLine As Point3d = New Point3d()
            Dim Position As Point3d = blkref.Position
            If Position.X > SymbolMinPoint.X And Position.X < SymbolMaxPoint.X And Position.Y > SymbolMinPoint.Y And Position.Y < SymbolMaxPoint.Y Then
                For Each oBlock As BlockReference In PortBksymCol
                    If PortBksymCol.Count > 0 Then
                        If tm = 0 Then
                            PortPointByFlowLine = New Point3d(Position.X, SymbolMaxPoint.Y, 0)
                            Exit For
                        ElseIf tm = 180 Then
                            PortPointByFlowLine = New Point3d(Position.X, SymbolMinPoint.Y, 0)
                            Exit For
                        ElseIf tm = 270 Then
                            PortPointByFlowLine = New Point3d(SymbolMaxPoint.X, Position.Y, 0)
                            Exit For
                        ElseIf tm = 90 Then
                            PortPointByFlowLine = New Point3d(SymbolMinPoint.X, Position.Y, 0)
                            Exit For
                        End If
                    End If
                Next
            End If

            ' A default Point3d serves as the "not found" marker, so a projected point exactly at
            ' the origin is treated as missing.
            If PortPointByFlowLine = New Point3d() Then
                'Any port text attribute
                Dim PortTextXBksym As Point3d = New Point3d()
                Dim PortTextYBksym As Point3d = New Point3d()
                Dim AttributeRef As AttributeReference
                Dim bTRenum1 As BlockTableRecordEnumerator = btr.GetEnumerator
                While bTRenum1.MoveNext
                    Dim dbObj As DBObject = acTrans.GetObject(bTRenum1.Current, OpenMode.ForRead)
                    If TypeOf dbObj Is BlockReference Then
                        Dim oBlock As BlockReference = dbObj
                        Dim sTemp As String = ""
                        ' Dynamic block references are matched by their dynamic definition's name,
                        ' because their own block record can be an anonymous copy with a different
                        ' name.
                        If oBlock.IsDynamicBlock Then
                            Dim DynamicBlkTRec As BlockTableRecord = acTrans.GetObject(oBlock.DynamicBlockTableRecord, OpenMode.ForRead)
                            sTemp = DynamicBlkTRec.Name
                        Else
                            sTemp = oBlock.Name
                        End If
                        If sTemp.ToUpperInvariant = SymbolPortBlockName Then
                            Dim AttrCol1 As AttributeCollection = oBlock.AttributeCollection
                            For i = 0 To AttrCol1.Count - 1
                                AttributeRef = acTrans.GetObject(AttrCol1(i), OpenMode.ForRead)
                                If AttributeRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                                    Dim sPortName As String = String.Empty
                                    Dim sOtherName As String = String.Empty
                                    ' GetPortNameOfShape falls back to the attribute text. Plain
                                    ' "X" or "Y" text therefore matches too, compared here in
                                    ' lower case.
                                    GetPortNameOfShape(acTrans, AttributeRef, sPortName, sOtherName)
                                    If sOtherName.ToLower = "x" Then
                                        PortTextXBksym = oBlock.Position
                                        PortTextXBksym = PortTextXBksym.TransformBy(blkref.BlockTransform)
                                    ElseIf sOtherName.ToLower = "y" Then
                                        PortTextYBksym = oBlock.Position
                                        PortTextYBksym = PortTextYBksym.TransformBy(blkref.BlockTransform)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End While
                ' Both markers found gives their midpoint. Ports at (0,4) and (10,4) give (5,4).
                ' If either is missing, the edge midpoint Cpoint is returned.
                If PortTextXBksym <> New Point3d() And PortTextYBksym <> New Point3d() Then
                    Return New Point3d(((PortTextXBksym.X + PortTextYBksym.X) / 2), (PortTextXBksym.Y + PortTextYBksym.Y) / 2, 0)
                Else
                    Return Cpoint
                End If
            Else
                Return PortPointByFlowLine
            End If
        End If
        Return Cpoint
    End Function

    ''' <summary>
    ''' Returns 0, 90, 180 or 270 from the edge nearest the first port not named "B". The tolerance
    ''' is otol / 15: for otol 4.5 that is 0.3, so a port 0.2 above the bottom gives 0.
    ''' </summary>
    Private Shared Function GetSlipInInsertRotation(ByVal blkref As BlockReference, ByVal acTrans As Transaction, ByVal otol As Double) As Double
        Dim btr As BlockTableRecord = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim btrEnum As BlockTableRecordEnumerator = btr.GetEnumerator
        Dim PortPosition As New Point3d()
        Dim SymbolMaxPoint As Point3d = blkref.GeometryExtentsBestFit.MaxPoint
        Dim SymbolMinPoint As Point3d = blkref.GeometryExtentsBestFit.MinPoint
        While btrEnum.MoveNext
            Dim DbObj As Entity = acTrans.GetObject(btrEnum.Current, OpenMode.ForRead)
            If TypeOf (DbObj) Is BlockReference Then 'Port Symbol and hence Port Position
                Dim obr As BlockReference = DbObj
                If obr.Name.ToUpperInvariant.Equals(SymbolPortBlockName) Then
                    Dim AttrCol As AttributeCollection = obr.AttributeCollection
                    For i = 0 To AttrCol.Count - 1
                        Dim AttributeRef As AttributeReference = acTrans.GetObject(AttrCol(i), OpenMode.ForRead)
                        If AttributeRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                            Dim sPortName As String = String.Empty
                            Dim sOtherName As String = String.Empty
                            GetPortNameOfShape(acTrans, AttributeRef, sPortName, sOtherName)
                            ' The first port whose resolved name is not exactly "B" decides, and
                            ' GoTo ends the search. If no port qualifies, PortPosition stays at
                            ' the origin.
                            If Not sPortName.Equals("B") Then 'Get the Port text position other than base port
                                PortPosition = obr.Position
                                PortPosition = PortPosition.TransformBy(blkref.BlockTransform)
                                GoTo PortNamedonce
                            End If
                        End If
                    Next
                End If
            End If
        End While
PortNamedonce:
        ' Checked in the order bottom, top, left, right, so a port near a corner takes the first
        ' match. A port near no edge falls back to 0.
        If Math.Abs(PortPosition.Y - SymbolMinPoint.Y) < otol / 15 Then
            Return 0
        ElseIf Math.Abs(PortPosition.Y - SymbolMaxPoint.Y) < otol / 15 Then
            Return 180
        ElseIf Math.Abs(PortPosition.X - SymbolMinPoint.X) < otol / 15 Then
            Return 270
        ElseIf Math.Abs(PortPosition.X - SymbolMaxPoint.X) < otol / 15 Then
            Return 90
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Fills the caller's AllLineCol with every Line in the definition, on any layer. The edge
    ''' decision uses the last PORT block enumerated, with the same bottom/top/left/right mapping
    ''' and tolerance as the insert. No port at all gives 0.
    ''' </summary>
    Private Shared Function GetSlipInCoverRotation(ByVal blkref As BlockReference, ByVal acTrans As Transaction, ByVal otol As Double, ByRef AllLineCol As Collection) As Double
        Dim btr As BlockTableRecord = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim btrEnum As BlockTableRecordEnumerator = btr.GetEnumerator
        Dim PortBlock As BlockReference
        Dim SymbolMaxPoint As Point3d = blkref.GeometryExtentsBestFit.MaxPoint
        Dim SymbolMinPoint As Point3d = blkref.GeometryExtentsBestFit.MinPoint
        While btrEnum.MoveNext
            Dim DbObj As Entity = acTrans.GetObject(btrEnum.Current, OpenMode.ForRead)
            If TypeOf (DbObj) Is Line Then 'Flow Direction line
                AllLineCol.Add(DbObj)
            ElseIf TypeOf DbObj Is BlockReference Then 'Port Symbol and hence Port Position
                Dim obr As BlockReference = DbObj
                If obr.Name.ToUpperInvariant.Equals(SymbolPortBlockName) Then
                    PortBlock = obr
                End If
            End If
        End While
        If Not PortBlock Is Nothing Then
            Dim PortPosition As Point3d = PortBlock.Position
            PortPosition = PortPosition.TransformBy(blkref.BlockTransform)
            If Math.Abs(PortPosition.Y - SymbolMinPoint.Y) < otol / 15 Then
                Return 0
            ElseIf Math.Abs(PortPosition.Y - SymbolMaxPoint.Y) < otol / 15 Then
                Return 180
            ElseIf Math.Abs(PortPosition.X - SymbolMinPoint.X) < otol / 15 Then
                Return 270
            ElseIf Math.Abs(PortPosition.X - SymbolMaxPoint.X) < otol / 15 Then
                Return 90
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Tests whether the line, moved to world space, passes through a small square around any
    ''' corner of the extents. The square's half-size is 5, or 5 / 25.4 in inch drawings.
    ''' </summary>
    Private Shared Function IsLinecrossedWithBlock(ByVal oline As Line, ByVal blkref As BlockReference, ByVal MaxPoint As Point3d, ByVal MinPoint As Point3d) As Boolean
        Dim sUnit As Settings = CUtility.ReadData(acdoc)
        Dim otol As Double = 5.0
        If sUnit.DrawingUnit = Settings.EnumUnitType.kImperial Then otol = 5 / 25.4
        Dim newP1 As New Point3d(MinPoint.X, MaxPoint.Y, 0)
        Dim newP2 As New Point3d(MaxPoint.X, MinPoint.Y, 0)
        ' Copies the line, so the TransformBy below changes only the copy and never the
        ' block-definition entity.
        Using olinenew As New Line(oline.StartPoint, oline.EndPoint)
            olinenew.TransformBy(blkref.BlockTransform)
            If getcrossingwindow(olinenew, MinPoint, otol) = True Then
                Return True
            ElseIf getcrossingwindow(olinenew, MaxPoint, otol) = True Then
                Return True
            ElseIf getcrossingwindow(olinenew, newP1, otol) = True Then
                Return True

            ElseIf getcrossingwindow(olinenew, newP2, otol) = True Then
                Return True

            Else
                Return False
            End If
        End Using
    End Function

    ''' <summary>
    ''' Five vertices with the last equal to the first form a closed square, even though Closed is
    ''' never set. For corner (0,0) and otol 5 the square spans −5..5. A line wholly inside it
    ''' yields no crossing points and returns False.
    ''' </summary>
    Private Shared Function getcrossingwindow(ByVal oline As Line, ByVal extentPoint As Point3d, ByVal otol As Double) As Boolean

        Dim oPoly1 As New Polyline()

        oPoly1.AddVertexAt(0, New Point2d(extentPoint.X - otol, extentPoint.Y - otol), 0.0, 0.0, 0.0)
        oPoly1.AddVertexAt(1, New Point2d(extentPoint.X + otol, extentPoint.Y - otol), 0.0, 0.0, 0.0)
        oPoly1.AddVertexAt(2, New Point2d(extentPoint.X + otol, extentPoint.Y + otol), 0.0, 0.0, 0.0)
        oPoly1.AddVertexAt(3, New Point2d(extentPoint.X - otol, extentPoint.Y + otol), 0.0, 0.0, 0.0)
        oPoly1.AddVertexAt(4, New Point2d(extentPoint.X - otol, extentPoint.Y - otol), 0.0, 0.0, 0.0)

        Dim dpr1 As IntPtr = 0
        Dim dpr2 As IntPtr = 0

        Dim oPoints As New Point3dCollection

        oline.IntersectWith(oPoly1, Intersect.OnBothOperands, oPoints, dpr1, dpr2)
        oPoly1.Dispose()

        If oPoints.Count > 0 Then
            Return True

        End If

        Return False
    End Function

    ''' <summary>
    ''' Finds the cover's port edge and the two cover lines that run along it. Their gap centre
    ''' becomes the point, snapped to a nearby perpendicular line. Without exactly two such lines it
    ''' falls back to the centred insertion point, then the X/Y port midpoint, then the edge
    ''' midpoint.
    ''' </summary>
    Private Shared Function GetCenterPointForSlipInCover(ByVal blkref As BlockReference, ByVal otol As Double, ByVal acTrans As Transaction) As Point3d
        Dim btr As BlockTableRecord = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim btrEnum As BlockTableRecordEnumerator = btr.GetEnumerator
        Dim LineCol As New Collection
        Dim AllLineCol As New Collection
        Dim SymbolMaxPoint As Point3d = blkref.GeometryExtentsBestFit.MaxPoint
        Dim SymbolMinPoint As Point3d = blkref.GeometryExtentsBestFit.MinPoint
        Dim Cpoint As Point3d = New Point3d(SymbolMinPoint.X + (SymbolMaxPoint.X - SymbolMinPoint.X) / 2, SymbolMinPoint.Y + (SymbolMaxPoint.Y - SymbolMinPoint.Y) / 2, 0)
        Dim tm As Double = GetSlipInCoverRotation(blkref, acTrans, otol, AllLineCol)
        ' The edge mapping is the opposite of the insert's: tm 0 gives the bottom edge, 180 the
        ' top, 270 the left and 90 the right.
        If tm = 0 Then
            Cpoint = New Point3d(Cpoint.X, SymbolMinPoint.Y, 0)
        ElseIf tm = 180 Then
            Cpoint = New Point3d(Cpoint.X, SymbolMaxPoint.Y, 0)
        ElseIf tm = 270 Then
            Cpoint = New Point3d(SymbolMinPoint.X, Cpoint.Y, 0)
        ElseIf tm = 90 Then
            Cpoint = New Point3d(SymbolMaxPoint.X, Cpoint.Y, 0)
        End If
        ' Walks the 1-based collection backwards, so Remove(Index) only shifts items that have
        ' already been visited.
        For Index = AllLineCol.Count To 1 Step -1 'FlowLine
            Dim oline As Line = AllLineCol(Index)
            oline.UpgradeOpen()
            Dim Stp As New Point3d
            Dim Etp As New Point3d
            Stp = oline.StartPoint
            Stp = Stp.TransformBy(blkref.BlockTransform)
            Etp = oline.EndPoint
            Etp = Etp.TransformBy(blkref.BlockTransform)
            ' A line becomes a cover line when it is on this layer, parallel to the port edge
            ' within 0.01, has an endpoint within otol of that edge, and crosses a corner window.
            ' It moves from AllLineCol to LineCol.
            If oline.Layer.Equals("ISO_LIN_UNI") Then
                If tm = 0 And Math.Abs(Stp.Y - Etp.Y) < 0.01 Then

                    'If lines are crosing block
                    If (Math.Abs(Stp.Y - SymbolMinPoint.Y) < otol Or Math.Abs(Etp.Y - SymbolMinPoint.Y) < otol) Then
                        If IsLinecrossedWithBlock(oline, blkref, SymbolMaxPoint, SymbolMinPoint) = True Then
                            LineCol.Add(oline)
                            AllLineCol.Remove(Index)
                        End If
                    End If
                ElseIf tm = 180 And Math.Abs(Stp.Y - Etp.Y) < 0.01 Then
                    If (Math.Abs(Stp.Y - SymbolMaxPoint.Y) < otol Or Math.Abs(Etp.Y - SymbolMaxPoint.Y) < otol) Then
                        If IsLinecrossedWithBlock(oline, blkref, SymbolMaxPoint, SymbolMinPoint) = True Then
                            LineCol.Add(oline)
                            AllLineCol.Remove(Index)
                        End If
                    End If
                ElseIf tm = 270 And Math.Abs(Stp.X - Etp.X) < 0.01 Then
                    If (Math.Abs(Stp.X - SymbolMinPoint.X) < otol Or Math.Abs(Etp.X - SymbolMinPoint.X) < otol) Then
                        If IsLinecrossedWithBlock(oline, blkref, SymbolMaxPoint, SymbolMinPoint) = True Then
                            LineCol.Add(oline)
                            AllLineCol.Remove(Index)
                        End If

                    End If
                ElseIf tm = 90 And Math.Abs(Stp.X - Etp.X) < 0.01 Then
                    If (Math.Abs(Stp.X - SymbolMaxPoint.X) < otol Or Math.Abs(Etp.X - SymbolMaxPoint.X) < otol) Then
                        If IsLinecrossedWithBlock(oline, blkref, SymbolMaxPoint, SymbolMinPoint) = True Then
                            LineCol.Add(oline)
                            AllLineCol.Remove(Index)
                        End If

                    End If
                End If
            ElseIf oline.Layer.Equals("ISO_LIN_FLU") Then 'Flow Direction line
                If tm = 0 Or tm = 180 Then
                    If Math.Abs(Stp.Y - Etp.Y) < 0.01 Then
                        AllLineCol.Remove(Index)
                    End If
                Else
                    If Math.Abs(Stp.X - Etp.X) < 0.01 Then
                        AllLineCol.Remove(Index)
                    End If
                End If
            End If
            ' Each line is returned to read state at the end of its iteration, and nothing on it
            ' is changed.
            oline.DowngradeOpen()
        Next
        ' Exactly two cover lines are needed to define a gap. Any other count falls through to the
        ' insertion-point and port-text checks.
        If LineCol.Count = 2 Then
            Cpoint = GetMidPointOfCover(LineCol, AllLineCol, blkref, tm, otol)
        Else 'No cover for slip in cover, if exists get the slip in insert cover mid point
            'Check wether to stack on mid point instead of far end
            'This is when mid points of these two symbols are aligned
            Dim PortPointByFlowLine As Point3d = New Point3d()
            Dim Position As Point3d = blkref.Position
            If Position.X > SymbolMinPoint.X And Position.X < SymbolMaxPoint.X And Position.Y > SymbolMinPoint.Y And Position.Y < SymbolMaxPoint.Y Then
                ' The insertion point counts only inside the central tenth of the width. For X
                ' 0..100, Length is 45, so X must lie in 45..55.
                Dim Length As Double = (SymbolMaxPoint.X - SymbolMinPoint.X) * 0.45
                If Position.X >= (SymbolMinPoint.X + Length) And Position.X <= (SymbolMaxPoint.X - Length) Then
                    PortPointByFlowLine = Position
                End If
            End If
            If PortPointByFlowLine = New Point3d() Then
                'Any port text attribute
                Dim PortTextXBksym As Point3d = New Point3d()
                Dim PortTextYBksym As Point3d = New Point3d()
                Dim AttributeRef As AttributeReference
                Dim bTRenum1 As BlockTableRecordEnumerator = btr.GetEnumerator
                While bTRenum1.MoveNext
                    Dim dbObj As DBObject = acTrans.GetObject(bTRenum1.Current, OpenMode.ForRead)
                    If TypeOf dbObj Is BlockReference Then
                        Dim oBlock As BlockReference = dbObj
                        Dim sTemp As String = ""
                        If oBlock.IsDynamicBlock Then
                            Dim DynamicBlkTRec As BlockTableRecord = acTrans.GetObject(oBlock.DynamicBlockTableRecord, OpenMode.ForRead)
                            sTemp = DynamicBlkTRec.Name
                        Else
                            sTemp = oBlock.Name
                        End If
                        If sTemp.ToUpperInvariant = SymbolPortBlockName Then
                            Dim AttrCol2 As AttributeCollection = oBlock.AttributeCollection
                            For i = 0 To AttrCol2.Count - 1
                                AttributeRef = acTrans.GetObject(AttrCol2(i), OpenMode.ForRead)
                                If AttributeRef.Tag.ToUpperInvariant = SymbolPortNameTag Then
                                    Dim sPortName As String = String.Empty
                                    Dim sOtherName As String = String.Empty
                                    GetPortNameOfShape(acTrans, AttributeRef, sPortName, sOtherName)
                                    If sOtherName.ToLower = "x" Then
                                        PortTextXBksym = oBlock.Position
                                        PortTextXBksym = PortTextXBksym.TransformBy(blkref.BlockTransform)
                                    ElseIf sOtherName.ToLower = "y" Then
                                        PortTextYBksym = oBlock.Position
                                        PortTextYBksym = PortTextYBksym.TransformBy(blkref.BlockTransform)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End While
                If PortTextXBksym <> New Point3d() And PortTextYBksym <> New Point3d() Then
                    Return New Point3d(((PortTextXBksym.X + PortTextYBksym.X) / 2), (PortTextXBksym.Y + PortTextYBksym.Y) / 2, 0)
                Else
                    Return Cpoint
                End If
            Else
                Return PortPointByFlowLine
            End If

        End If
        ' Reached only from the two-cover-line branch, returning the gap centre.
        Return Cpoint
    End Function

    ''' <summary>
    ''' Treats the two lines as collinear segments and takes the centre of the gap between their
    ''' facing ends. It then snaps that centre along the other axis to the nearest perpendicular
    ''' line that starts on it, if one lies within 2 × otol.
    ''' </summary>
    Private Shared Function GetMidPointOfCover(ByVal oCol As Collection, ByVal OtherLineCol As Collection, ByVal blkref As BlockReference, ByVal Rotation As Double, ByVal otol As Double) As Point3d
        Dim Oline As Line = oCol(1)
        Dim Oline1 As Line = oCol(2)
        Dim Spt As Point3d = Oline.StartPoint.TransformBy(blkref.BlockTransform)
        Dim Spt1 As Point3d = Oline1.StartPoint.TransformBy(blkref.BlockTransform)
        Dim Ept As Point3d = Oline.EndPoint.TransformBy(blkref.BlockTransform)
        Dim Ept1 As Point3d = Oline1.EndPoint.TransformBy(blkref.BlockTransform)
        Dim minpt As New Point3d
        Dim maxpt As New Point3d
        Dim MdPoint As New Point3d
        Dim Value As Double
        If Rotation = 0 Or Rotation = 180 Then
            If Spt1.X > Ept1.X Then
                If Ept1.X > Ept.X And Ept1.X > Spt.X Then
                    If Spt.X > Ept.X Then
                        maxpt = Spt
                    Else
                        maxpt = Ept
                    End If
                    minpt = Ept1
                Else
                    If Spt.X > Ept.X Then
                        minpt = Ept
                    Else
                        minpt = Spt
                    End If
                    maxpt = Spt1
                End If
            Else
                If Spt1.X > Ept.X And Spt1.X > Spt.X Then
                    If Spt.X > Ept.X Then
                        maxpt = Spt
                    Else
                        maxpt = Ept
                    End If
                    minpt = Spt1
                Else
                    If Spt.X > Ept.X Then
                        minpt = Ept
                    Else
                        minpt = Spt
                    End If
                    maxpt = Ept1
                End If
            End If
            MdPoint = New Point3d(maxpt.X + (minpt.X - maxpt.X) / 2, maxpt.Y + (minpt.Y - maxpt.Y) / 2, 0)
            ' Value holds the best snap distance found so far. Starting at 1000 lets any candidate
            ' within 2 × otol replace it, and the nearest one wins.
            Value = 1000
            For Each line As Line In OtherLineCol
                Spt = line.StartPoint.TransformBy(blkref.BlockTransform)
                Ept = line.EndPoint.TransformBy(blkref.BlockTransform)

                ' Only lines whose start point lies within 0.01 of the gap's centre line are
                ' considered.
                If Math.Abs(Spt.X - MdPoint.X) < 0.01 Then
                    ' Rotation 0 snaps to a line's lower end near maxpt.Y. Rotation 180 snaps to
                    ' the upper end near minpt.Y.
                    If Rotation = 0 Then
                        If Spt.Y > Ept.Y Then
                            'For Top Line
                            If Math.Abs(Ept.Y - maxpt.Y) < 2 * otol Then
                                If Value > Math.Abs(Ept.Y - maxpt.Y) Then
                                    Value = Math.Abs(Ept.Y - maxpt.Y)
                                    MdPoint = New Point3d(MdPoint.X, Ept.Y, 0)
                                End If
                            End If
                        Else
                            'For Top Line
                            If Math.Abs(Spt.Y - maxpt.Y) < 2 * otol Then
                                If Value > Math.Abs(Spt.Y - maxpt.Y) Then
                                    Value = Math.Abs(Spt.Y - maxpt.Y)
                                    MdPoint = New Point3d(MdPoint.X, Spt.Y, 0)
                                End If
                            End If
                        End If
                    Else
                        If Spt.Y > Ept.Y Then
                            'For Bottom Line
                            If Math.Abs(Spt.Y - minpt.Y) < 2 * otol Then
                                If Value > Math.Abs(Spt.Y - minpt.Y) Then
                                    Value = Math.Abs(Spt.Y - minpt.Y)
                                    MdPoint = New Point3d(MdPoint.X, Spt.Y, 0)
                                End If
                            End If
                        Else
                            'For Bottom Line
                            If Math.Abs(Ept.Y - minpt.Y) < 2 * otol Then
                                If Value > Math.Abs(Ept.Y - minpt.Y) Then
                                    Value = Math.Abs(Ept.Y - minpt.Y)
                                    MdPoint = New Point3d(MdPoint.X, Ept.Y, 0)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        ElseIf Rotation = 90 Or Rotation = 270 Then
            ' The same gap-and-snap rule with the axes swapped, for cover lines that run
            ' vertically.
            If Spt1.Y > Ept1.Y Then
                If Ept1.Y > Ept.Y And Ept1.Y > Spt.Y Then
                    If Spt.Y > Ept.Y Then
                        maxpt = Spt
                    Else
                        maxpt = Ept
                    End If
                    minpt = Ept1
                Else
                    If Spt.Y > Ept.Y Then
                        minpt = Ept
                    Else
                        minpt = Spt
                    End If
                    maxpt = Spt1
                End If
            Else
                If Spt1.Y > Ept.Y And Spt1.Y > Spt.Y Then
                    If Spt.Y > Ept.Y Then
                        maxpt = Spt
                    Else
                        maxpt = Ept
                    End If
                    minpt = Spt1
                Else
                    If Spt.Y > Ept.Y Then
                        minpt = Ept
                    Else
                        minpt = Spt
                    End If
                    maxpt = Ept1
                End If
            End If
            MdPoint = New Point3d(maxpt.X + (minpt.X - maxpt.X) / 2, maxpt.Y + (minpt.Y - maxpt.Y) / 2, 0)
            Value = 1000
            For Each line As Line In OtherLineCol
                Spt = line.StartPoint.TransformBy(blkref.BlockTransform)
                Ept = line.EndPoint.TransformBy(blkref.BlockTransform)

                If Math.Abs(Spt.Y - MdPoint.Y) < 0.01 Then
                    ' Rotation 270 snaps to a line's left end near maxpt.X. Rotation 90 snaps to
                    ' the right end near minpt.X.
                    If Rotation = 270 Then
                        If Spt.X > Ept.X Then
                            'For Right Line
                            If Math.Abs(Ept.X - maxpt.X) < 2 * otol Then
                                If Value > Math.Abs(Ept.X - maxpt.X) Then
                                    Value = Math.Abs(Ept.X - maxpt.X)
                                    MdPoint = New Point3d(Ept.X, MdPoint.Y, 0)
                                End If
                            End If
                        Else
                            'For Right Line
                            If Math.Abs(Spt.X - maxpt.X) < 2 * otol Then
                                If Value > Math.Abs(Spt.X - maxpt.X) Then
                                    Value = Math.Abs(Spt.X - maxpt.X)
                                    MdPoint = New Point3d(Spt.X, MdPoint.Y, 0)
                                End If
                            End If
                        End If
                    Else
                        If Spt.X > Ept.X Then
                            'For Left Line
                            If Math.Abs(Spt.X - minpt.X) < 2 * otol Then
                                If Value > Math.Abs(Spt.X - minpt.X) Then
                                    Value = Math.Abs(Spt.X - minpt.X)
                                    MdPoint = New Point3d(Spt.X, MdPoint.Y, 0)
                                End If
                            End If
                        Else
                            'For Left Line
                            If Math.Abs(Ept.X - minpt.X) < 2 * otol Then
                                If Value > Math.Abs(Ept.X - minpt.X) Then
                                    Value = Math.Abs(Ept.X - minpt.X)
                                    MdPoint = New Point3d(Ept.X, MdPoint.Y, 0)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If

        Return MdPoint 'Returning cover center by top and bottom line
    End Function

    ''' <summary>
    ''' Reads the port name and the other name from the attribute's "DualPortName" XData, and falls
    ''' back to the attribute text. Read errors are swallowed, so callers always get the text
    ''' fallback.
    ''' </summary>
    Private Shared Function GetPortNameOfShape(ByVal oTrans As Transaction, ByVal oattref As AttributeReference, ByRef oPortName As String, ByRef othername As String) As Double
        Dim oValue As Double
        Dim soname, sPortname As String
        Try
            oattref.UpgradeOpen()
            Dim restbuff As ResultBuffer = oattref.GetXDataForApplication("DualPortName")
            If Not restbuff Is Nothing Then
                ' Entries 1 to 3 follow the application-name entry at index 0.
                sPortname = restbuff.ElementAtOrDefault(1).value
                soname = restbuff.ElementAtOrDefault(2).value
                oValue = restbuff.ElementAtOrDefault(3).value
                If oValue = 2 Then
                    oPortName = sPortname & "(" & othername & ")"
                ElseIf oValue = 0 Then
                    oPortName = sPortname.ToUpperInvariant
                ElseIf oValue = 1 Then
                    oPortName = othername.ToUpperInvariant
                End If
            End If
        Catch ex As System.Exception

        End Try
        ' The names callers see come from XData entries 1 and 2 when those exist, and otherwise
        ' from the attribute text. With no XData, both names equal the text.
        oPortName = sPortname
        othername = soname
        If oPortName = Nothing Then
            oPortName = oattref.TextString
        End If
        If othername = Nothing Then
            othername = oattref.TextString
        End If
        ' Returns the mode value, which is 0 when the XData is absent or unreadable.
        Return oValue 'For fault handling
    End Function

    Private Shared Function IsSlipInInsertSymbol(ByVal ComponentTypeGroup As String) As Boolean
        ' The Contains test is case-sensitive. Any group containing "Insert" qualifies, so
        ' "insert" in lower case does not.
        If ComponentTypeGroup = "SlipinCartridgeInsert" Or ComponentTypeGroup.Contains("Insert") Then Return True
        Return False
    End Function

    Private Shared Function IsSlipInCoverSymbol(ByVal ComponentTypeGroup As String) As Boolean
        ' Any group containing "Cover", with the same case sensitivity, counts as a cover.
        If ComponentTypeGroup = "SlipinCartridgeCover" Or ComponentTypeGroup.Contains("Cover") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Checks whether the point is on the vertical line of the symbol
    ''' </summary>
    ''' <param name="PortPosition"></param>
    ''' <param name="Symbol"></param>
    ''' <returns>True if port position is on left or right line, False if port point is at top or bottom line</returns>
    ''' <remarks></remarks>
    Private Shared Function IsPortOnVerticalLine(ByVal PortPosition As Point3d, ByVal Symbol As BlockReference) As Boolean
        ' Measures the port's distance to the lines through the left and right sides of the
        ' extents. Because the lines are unbounded, a port beyond a side's ends is judged only by
        ' its perpendicular offset.
        Dim extends As Extents3d = Symbol.GeometryExtentsBestFit
        Dim X2 As Double = extends.MaxPoint.X
        Dim Y2 As Double = extends.MaxPoint.Y
        Dim X1 As Double = extends.MinPoint.X
        Dim Y1 As Double = extends.MinPoint.Y
        Dim Distance1 As Double 'Distance from port point to left vertical line
        Dim Distance2 As Double 'Distance from port point to right vertical line
        Distance1 = DistanceFromPointToLine(PortPosition.X, PortPosition.Y, X1, Y1, X1, Y2)
        Distance2 = DistanceFromPointToLine(PortPosition.X, PortPosition.Y, X2, Y1, X2, Y2)

        Dim oUnit As Settings = CUtility.ReadData(acdoc)
        Dim oTol As Double
        ' The tolerance is 2.54 for millimetre drawings and 0.1 for inch drawings. Any other unit
        ' leaves it at 0, so only an exact hit counts.
        If oUnit.DrawingUnit = Settings.EnumUnitType.kMetric Then 'Millimeters
            oTol = 2.54
        ElseIf oUnit.DrawingUnit = Settings.EnumUnitType.kImperial Then  'Inches
            oTol = 0.1
        End If
        oUnit = Nothing
        ' Extents with zero height make the distance 0/0, which is NaN. The comparison is then
        ' False.
        If oTol >= Distance1 Then Return True
        If oTol >= Distance2 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Checks whether the port point is on the horizontal line of the symbol.
    ''' </summary>
    ''' <param name="PortPosition"></param>
    ''' <param name="Symbol"></param>
    ''' <returns>True if port position is on top or bottom line, False if port point is at left or right line.</returns>
    ''' <remarks></remarks>
    Private Shared Function IsPortOnHorizontalLine(ByVal PortPosition As Point3d, ByVal Symbol As BlockReference) As Boolean
        Dim extends As Extents3d = Symbol.GeometryExtentsBestFit
        Dim X2 As Double = extends.MaxPoint.X
        Dim Y2 As Double = extends.MaxPoint.Y
        Dim X1 As Double = extends.MinPoint.X
        Dim Y1 As Double = extends.MinPoint.Y
        Dim Distance1 As Double 'Distance from port point to bottom line
        Dim Distance2 As Double 'Distance from port point to top line
        ' Same test against the lines through the bottom and top sides. For a box Y 0..10 and a
        ' port at Y 0.05 in millimetres, Distance1 is 0.05 ≤ 0.1, so the result is True.
        Distance1 = DistanceFromPointToLine(PortPosition.X, PortPosition.Y, X1, Y1, X2, Y1)
        Distance2 = DistanceFromPointToLine(PortPosition.X, PortPosition.Y, X1, Y2, X2, Y2)
        Dim oUnit As Settings = CUtility.ReadData(acdoc)
        Dim oTol As Double
        If oUnit.DrawingUnit = Settings.EnumUnitType.kMetric Then 'Millimeters
            oTol = 2.54
        ElseIf oUnit.DrawingUnit = Settings.EnumUnitType.kImperial Then  'Inches
            oTol = 0.1
        End If
        oUnit = Nothing
        If oTol >= Distance1 Then Return True
        If oTol >= Distance2 Then Return True
        Return False
    End Function


    ''' <summary>
    ''' Gets the X max, X min, Y max, Y min of the symbol
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <param name="SymbolID"></param>
    ''' <param name="Xmax"></param>
    ''' <param name="Xmin"></param>
    ''' <param name="Ymax"></param>
    ''' <param name="Ymin"></param>
    ''' <remarks></remarks>
    Private Shared Sub GetAligmentBoxData(ByVal acTrans As Transaction, ByVal SymbolID As ObjectId, ByRef Xmax As Double, ByRef Xmin As Double, ByRef Ymax As Double, ByRef Ymin As Double)
        ' Unpacks the GetBoundingBox result, which leaves out ports and text, into four numbers
        ' for the layout test.
        Dim oshape As BlockReference = acTrans.GetObject(SymbolID, OpenMode.ForRead)
        Dim AlignmentBox As Extents3d = GetBoundingBox(acTrans, oshape)
        Xmax = AlignmentBox.MaxPoint.X
        Ymax = AlignmentBox.MaxPoint.Y
        Xmin = AlignmentBox.MinPoint.X
        Ymin = AlignmentBox.MinPoint.Y
    End Sub

    ''' <summary>
    ''' Gets the Distance from the line to the point
    ''' </summary>
    ''' <param name="PX"></param>
    ''' <param name="PY"></param>
    ''' <param name="LSPX"></param>
    ''' <param name="LSPY"></param>
    ''' <param name="LEPX"></param>
    ''' <param name="LEPY"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function DistanceFromPointToLine(ByVal PX As Double, ByVal PY As Double, ByVal LSPX As Double, ByVal LSPY As Double, ByVal LEPX As Double, ByVal LEPY As Double) As Double
        ' A is the cross product and B the segment length, so |A / B| is the perpendicular
        ' distance. For the line (0,0)-(0,10) and point (3,5): A = 30, B = 10, giving 3.
        Dim A As Double = (LEPX - LSPX) * (LSPY - PY) - (LSPX - PX) * (LEPY - LSPY)
        Dim B As Double = Math.Sqrt((LEPX - LSPX) * (LEPX - LSPX) + (LEPY - LSPY) * (LEPY - LSPY))
        Return Math.Abs(A / B)
    End Function

    ''' <summary>
    ''' Get Stacking Options
    ''' </summary>
    ''' <param name="ShowAllOptions"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getStackOptions(ByVal ShowAllOptions As Boolean) As Boolean
        ' The settings decide between a keyword prompt on the command line and a dialog. Both set
        ' StackSide and StackHorizontally together.
        Dim oUnit As Settings = CUtility.ReadData(acdoc)
        If oUnit.UseCommandLine Then
            'Command Line Selection
            Dim Options As New PromptKeywordOptions(oResManager.GetString("StackDirection"))
            If ShowAllOptions Then
                Options.Keywords.Add(oResManager.GetString("PromptUp"))
                Options.Keywords.Add(oResManager.GetString("PromptDown"))
                Options.Keywords.Add(oResManager.GetString("PromptRight"))
                Options.Keywords.Add(oResManager.GetString("PromptLeft"))
                ' With all options shown the default is Up. With one axis only, the default is Up
                ' or Right.
                Options.Keywords.Default = oResManager.GetString("PromptUp") ' "Up"
            Else
                If Not StackHorizontally Then
                    Options.Keywords.Add(oResManager.GetString("PromptUp"))
                    Options.Keywords.Add(oResManager.GetString("PromptDown"))
                    Options.Keywords.Default = oResManager.GetString("PromptUp")
                Else
                    Options.Keywords.Add(oResManager.GetString("PromptRight"))
                    Options.Keywords.Add(oResManager.GetString("PromptLeft"))
                    Options.Keywords.Default = oResManager.GetString("PromptRight")
                End If
            End If
            Dim oResult As PromptResult = acdoc.Editor.GetKeywords(Options)
            If oResult.Status = PromptStatus.OK Then
                ' Answers are matched against the same localized strings that were offered. An OK
                ' result that matches none still returns True and keeps the previous StackSide.
                If oResult.StringResult = oResManager.GetString("PromptUp") Then   'Up
                    StackSide = EnumStackSide.kTop
                    StackHorizontally = False
                ElseIf oResult.StringResult = oResManager.GetString("PromptDown") Then  'Down
                    StackSide = EnumStackSide.kBottom
                    StackHorizontally = False
                ElseIf oResult.StringResult = oResManager.GetString("PromptLeft") Then   'Left
                    StackSide = EnumStackSide.kLeft
                    StackHorizontally = True
                ElseIf oResult.StringResult = oResManager.GetString("PromptRight") Then  'Right
                    StackSide = EnumStackSide.kRight
                    StackHorizontally = True
                End If
                SortShapeOnXOrY()
                Return True
            Else
                Return False
            End If
        Else
            'Dialog based selection
            Return GetStackOptionsByDialog(ShowAllOptions)
        End If
    End Function

    Private Function GetStackOptionsByDialog(ByVal ShowAllOptions As Boolean) As Boolean
        ' The dialog receives ShowAllOptions and the current axis.
        FStack.SetResourceManager(oResManager)
        Dim Dlg As New FStack(ShowAllOptions, StackHorizontally)
        If Application.ShowModalDialog(Dlg) = Windows.Forms.DialogResult.OK Then
            If Dlg.optLeft.Checked Then
                StackSide = EnumStackSide.kLeft
                StackHorizontally = True
            ElseIf Dlg.optRight.Checked Then
                StackSide = EnumStackSide.kRight
                StackHorizontally = True
            ElseIf Dlg.optUp.Checked Then
                StackSide = EnumStackSide.kTop
                StackHorizontally = False
            ElseIf Dlg.optDown.Checked Then
                StackSide = EnumStackSide.kBottom
                StackHorizontally = False
            End If
            ' Re-sorts on the axis the chosen side implies, because the analysis may have left
            ' SymbolsInfo sorted on the other axis.
            SortShapeOnXOrY()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gets the bounding box of the symbol
    ''' </summary>
    ''' <param name="acTrans"></param>
    ''' <param name="Blkref"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetBoundingBox(ByVal acTrans As Transaction, ByVal Blkref As BlockReference) As Extents3d
        ' Builds an axis-aligned box in world coordinates from the definition's entities. Port
        ' blocks, attribute definitions and single-line text are left out, so the box covers only
        ' the symbol's drawn geometry.
        Dim BlkGeExt As Extents3d = Blkref.GeometryExtentsBestFit
        Dim CenterX As Double = BlkGeExt.MinPoint.X + (BlkGeExt.MaxPoint.X - BlkGeExt.MinPoint.X) / 2
        Dim CenterY As Double = BlkGeExt.MinPoint.Y + (BlkGeExt.MaxPoint.Y - BlkGeExt.MinPoint.Y) / 2
        ' Both corners start at the centre of the best-fit extents, are reset to the first
        ' qualifying entity's extents and then grow outward, with CenterX and CenterY serving as
        ' the max accumulators. A definition with nothing qualifying yields a zero-size box at
        ' that centre.
        Dim Xmin As Double = CenterX
        Dim Ymin As Double = CenterY
        Dim bFirstExt As Boolean = True
        Dim btr As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        Dim bTRenum As BlockTableRecordEnumerator = btr.GetEnumerator
        While bTRenum.MoveNext
            Dim bValidSym As Boolean = True
            Dim dbObj As Entity = acTrans.GetObject(bTRenum.Current, OpenMode.ForRead)
            If TypeOf dbObj Is BlockReference Then
                Dim oNozzle As BlockReference = dbObj
                If oNozzle.Name.ToUpperInvariant = SymbolPortBlockName Then
                    bValidSym = False
                End If
            ElseIf TypeOf dbObj Is AttributeDefinition Then
                bValidSym = False
            ElseIf TypeOf dbObj Is DBText Then
                bValidSym = False
            End If
            If bValidSym = True Then

                Dim dbObjEx As Extents3d = dbObj.GeometricExtents
                ' Each entity's extents are moved into world space by the block transform before
                ' they are compared. For best-fit (0,0)-(20,10) and one entity at (2,1)-(18,9),
                ' the result is (2,1)-(18,9).
                dbObjEx.TransformBy(Blkref.BlockTransform)
                If bFirstExt Then
                    Xmin = dbObjEx.MinPoint.X
                    Ymin = dbObjEx.MinPoint.Y
                    CenterX = dbObjEx.MaxPoint.X
                    CenterY = dbObjEx.MaxPoint.Y
                    bFirstExt = False
                End If
                If dbObjEx.MinPoint.X <= Xmin Then
                    Xmin = dbObjEx.MinPoint.X
                End If
                If dbObjEx.MinPoint.Y <= Ymin Then
                    Ymin = dbObjEx.MinPoint.Y
                End If
                If dbObjEx.MaxPoint.X >= CenterX Then
                    CenterX = dbObjEx.MaxPoint.X
                End If
                If dbObjEx.MaxPoint.Y >= CenterY Then
                    CenterY = dbObjEx.MaxPoint.Y
                End If
            End If
        End While
        Return New Extents3d(New Point3d(Xmin, Ymin, 0), New Point3d(CenterX, CenterY, 0))
    End Function
    ''' <summary>
    ''' Registers the StackData application if it is missing. It writes one shared record to every
    ''' selected symbol: the side, a flag and the handles of the whole selection. Any older stack
    ''' that a symbol belonged to loses that symbol's handle first.
    ''' </summary>
    Private Shared Sub InsertStackXData(ByVal acTrans As Transaction)
        '******************************************************************
        'Create XDATA, ser flag as Start
        '******************************************************************
        Dim rgt As RegAppTable = acTrans.GetObject(acdoc.Database.RegAppTableId, OpenMode.ForRead)
        ' XData can only name a registered application, so the RegApp record is created once per
        ' drawing inside this transaction.
        If Not rgt.Has(StackXData) Then
            rgt = acTrans.GetObject(acdoc.Database.RegAppTableId, OpenMode.ForWrite)
            Dim rgtr As New RegAppTableRecord
            rgtr.Name = StackXData
            rgt.Add(rgtr)
            acTrans.AddNewlyCreatedDBObject(rgtr, True)
        End If
        Dim recbuffsp As New ResultBuffer
        recbuffsp.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, StackXData))
        ' The side goes in as its enum number, 1 to 4.
        recbuffsp.Add(New TypedValue(DxfCode.ExtendedDataInteger16, CInt(StackSide)))    'To indicate the stack side, Top, Bottom, Left, Right
        recbuffsp.Add(New TypedValue(DxfCode.ExtendedDataReal, True))

        'Add all the symbols which are selected collectively, while stacking. This is to avoid restack if there are no changes in the stacking. This happens when multiple symbols are selected and try to restack
        For Each ID As ObjectId In SelectedSymbolIds
            ' Every selected handle is recorded, including ports and skipped symbols, so the
            ' record lists the whole selection.
            recbuffsp.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, ID.Handle.Value))
        Next
        For Each id As ObjectId In SelectedSymbolIds
            Dim osymbol As Entity = acTrans.GetObject(id, OpenMode.ForRead)
            osymbol.UpgradeOpen()
            Dim oStackIDCol As New ObjectIdCollection
            Dim iPosition As Integer
            ' If the symbol already belongs to a stack, oStackIDCol receives that stack's members.
            If IsStackedSymbols(id, oStackIDCol, iPosition) = True Then
                Dim resbuff As New ResultBuffer
                Dim oldbuff As ResultBuffer = osymbol.GetXDataForApplication("StackData")
                ' Copies the old record without the entry equal to this symbol's handle, which
                ' removes it from its former stack's list.
                For Each tval As TypedValue In oldbuff
                    If Not tval.Value.ToString.Equals(id.Handle.Value.ToString) Then
                        resbuff.Add(New TypedValue(tval.TypeCode, tval.Value))
                    End If
                Next
                For Each ostackid As ObjectId In oStackIDCol
                    Dim osymbol_i As Entity = acTrans.GetObject(ostackid, OpenMode.ForRead)
                    osymbol_i.UpgradeOpen()
                    ' Assigning a buffer that holds only the application name clears that
                    ' application's XData. The old stack members then receive the trimmed record.
                    osymbol_i.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "StackData"))
                    osymbol_i.XData = resbuff
                Next
                osymbol.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "StackData"))
            End If
            ' Written last, so the new record replaces whatever the steps above left on this
            ' symbol, even when the old stack's list included it.
            osymbol.XData = recbuffsp
        Next

    End Sub

    ''' <summary>
    ''' Unstack the symbol
    ''' </summary>
    ''' <remarks></remarks>
    <CommandMethod("UnStack")>
    Public Sub UnStack()
        ' Clears the StackData XData from every member of the stack that holds the picked symbol
        ' and resets each member's stack position. Any failure rolls the whole change back.
        Dim SelSymId As ObjectId
        Dim acdoc As Document = Application.DocumentManager.MdiActiveDocument
        If oResManager Is Nothing Then oResManager = New VestLocalization.ResManager
        Dim SymbolId As ObjectId = acdoc.Editor.GetEntity(oResManager.GetString("SelectSymbol")).ObjectId
        Dim acTrans As Transaction = acdoc.TransactionManager.StartTransaction
        Try
            Dim oStackIDCol As New ObjectIdCollection
            Dim iPosition As Integer
            If IsStackedSymbols(SymbolId, oStackIDCol, iPosition) = True Then
                If oStackIDCol.Count > 0 Then
                    For Each SelSymId In oStackIDCol
                        Dim blkref As BlockReference = acTrans.GetObject(SelSymId, OpenMode.ForWrite)
                        ' A buffer with only the application name removes the StackData XData from
                        ' this member.
                        blkref.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, StackXData))
                        RemoveRotateCountFromStack(blkref)
                    Next
                End If
            End If
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgCaption)
        Finally
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the "FlipAndRotate" XData so that it keeps the three flags and stores 0 as the
    ''' stack position. Symbols without that XData are left alone.
    ''' </summary>
    Sub RemoveRotateCountFromStack(ByVal blkRef As BlockReference)
        Dim reBuff As ResultBuffer = blkRef.GetXDataForApplication("FlipAndRotate")
        Dim SampleHorizontally As Boolean
        Dim SampleFlipHorizontally As Boolean
        Dim SampleFlipVertically As Boolean
        If Not reBuff Is Nothing Then
            Dim iCount As Integer = 0
            Dim stackPosition As Integer = 0
            ' The first three real values are read in order as the rotation and flip flags. An
            ' Integer16 value is the stack position, and the last one found wins.
            For Each typeValue As TypedValue In reBuff
                If typeValue.TypeCode = DxfCode.ExtendedDataReal Then
                    If iCount = 0 Then
                        SampleHorizontally = typeValue.Value
                    ElseIf iCount = 1 Then
                        SampleFlipHorizontally = typeValue.Value
                    ElseIf iCount = 2 Then
                        SampleFlipVertically = typeValue.Value
                    End If
                    iCount = iCount + 1
                End If
                If typeValue.TypeCode = DxfCode.ExtendedDataInteger16 Then
                    stackPosition = typeValue.Value
                End If
            Next
            reBuff = New ResultBuffer
            reBuff.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "FlipAndRotate"))
            reBuff.Add(New TypedValue(DxfCode.ExtendedDataReal, SampleHorizontally)) 'Horizontal Rotation
            reBuff.Add(New TypedValue(DxfCode.ExtendedDataReal, SampleFlipHorizontally)) 'Flipped Horizontally
            reBuff.Add(New TypedValue(DxfCode.ExtendedDataReal, SampleFlipVertically)) 'Flipped Vertically
            ' The stack position is written back as 0. Any other values in the old buffer are
            ' dropped.
            reBuff.Add(New TypedValue(DxfCode.ExtendedDataInteger16, 0))
            blkRef.UpgradeOpen()
            blkRef.XData = reBuff
        End If
    End Sub
End Class
