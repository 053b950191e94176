Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports VestLocalization
Imports SearchBarAndNavigator

Partial Public Class LibraryExplorer
    Inherits System.Windows.Forms.UserControl
#Region "Variables"

#End Region



#Region "Function Definitions"
    ''' <summary>
    ''' Runs only when the replaced symbol belongs to a stack. It moves the stack XData from the old
    ''' symbol to the new one, shifts the inserted symbol vertically (and in one case horizontally)
    ''' so its extents line up with the replaced symbol's, then hands off to
    ''' MoveStackedSymbolAfterReplace to realign the other members. It uses the stack count and the
    ''' rotation and flip state of the first stack member to choose the alignment.
    ''' </summary>
    Private Sub AdjustStackAfterRelaceSymbol(SymbolObjId As ObjectId, oTrans As Transaction)
        Dim Ccommandobj As New HyDrawCAD_CommonFunction.CCommand
        Dim RetIsStack As Boolean = False
        Dim StackSymbolCollection As New ObjectIdCollection
        Dim StackCount As Integer

        Dim RetResultbuffer As New ResultBuffer
        Dim oStackData As String = "StackData"

        ' Fills StackSymbolCollection and StackCount for the stack that holds
        ' ReplaceSymbolObjectId. Both are reused below to pick the alignment branch.
        RetIsStack = HyDrawCAD_CommonFunction.CCommand.IsStackedSymbols(ReplaceSymbolObjectId, StackSymbolCollection, StackCount)

        If RetIsStack = True Then
            Dim oblkRef As BlockReference = oTrans.GetObject(ReplaceSymbolObjectId, OpenMode.ForRead)
            RetResultbuffer = oblkRef.GetXDataForApplication(oStackData)
            If RetResultbuffer IsNot Nothing Then RetResultbuffer.Dispose()


            ' The XData is transferred before any geometry moves: the old symbol is removed from
            ' the stack and the new one is added, using the collection found above.
            Ccommandobj.RemoveSymbolFromStackXData(ReplaceSymbolObjectId, oTrans, StackSymbolCollection)
            Ccommandobj.AddSymbolToStackXData(StackSymbolCollection, SymbolObjId, oTrans)

            Dim oInsertedBlockRef As BlockReference = oTrans.GetObject(SymbolObjId, OpenMode.ForWrite)
            Dim oReplacedBlockRef As BlockReference = oTrans.GetObject(ReplaceSymbolObjectId, OpenMode.ForRead)

            ' All four extents are read before any move, so every matrix below is built from the
            ' pre-move positions of both symbols.
            Dim OriginalMinMaxY = oReplacedBlockRef.GeometryExtentsBestFit.MinPoint
            Dim OriginalMinMaxYMax = oReplacedBlockRef.GeometryExtentsBestFit.MaxPoint

            Dim OriginalInsertedSymMin = oInsertedBlockRef.GeometryExtentsBestFit.MinPoint
            Dim OriginalInsertedSymMax = oInsertedBlockRef.GeometryExtentsBestFit.MaxPoint

            ' A Matrix3d built from 16 doubles is row-major, so elements 3 and 7 are the X and Y
            ' translations. This is a pure Y shift that puts the inserted symbol's top on the
            ' replaced symbol's top. For example, a replaced top at Y=50 and an inserted top at
            ' Y=42 give a shift of +8.
            Dim MatrixAlign As Matrix3d = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, OriginalMinMaxYMax.Y - OriginalInsertedSymMax.Y, 0, 0, 1, 0, 0, 0, 0, 1})
            ' The opposite top-edge shift, from the replaced top to the inserted top.
            Dim MatrixAlign_1 As Matrix3d = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, OriginalInsertedSymMax.Y - OriginalMinMaxYMax.Y, 0, 0, 1, 0, 0, 0, 0, 1})

            ' Y shift that puts the inserted symbol's bottom on the replaced symbol's bottom. A
            ' replaced bottom at 10 and an inserted bottom at 4 give +6. The next matrix is the
            ' reverse shift.
            Dim MatrixAlignMin As Matrix3d = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, OriginalMinMaxY.Y - OriginalInsertedSymMin.Y, 0, 0, 1, 0, 0, 0, 0, 1})
            Dim MatrixAlignMin_1 As Matrix3d = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, OriginalInsertedSymMin.Y - OriginalMinMaxY.Y, 0, 0, 1, 0, 0, 0, 0, 1})

            ' The orientation is taken from the first member of the stack, so the collection must
            ' not be empty here.
            Dim oFirstblkRef As BlockReference = oTrans.GetObject(StackSymbolCollection(0), OpenMode.ForRead)
            Dim oFlipAndRotRef As ResultBuffer = oFirstblkRef.GetXDataForApplication("FlipAndRotate")
            Dim CountRotation As Integer = 0
            Dim Flip As Boolean
            Dim Rotate As Boolean
            Dim MirrorY As Boolean

            ' The FlipAndRotate XData is read in order. The first three real values go to MirrorY,
            ' Flip and Rotate in turn, with any nonzero real becoming True. A 16-bit integer sets
            ' CountRotation, and the last one seen wins. If the XData is missing, all three flags
            ' stay False and CountRotation stays 0.
            If oFlipAndRotRef IsNot Nothing Then
                Dim flag = 0
                CountRotation = 0
                For Each oT As TypedValue In oFlipAndRotRef
                    If oT.TypeCode = DxfCode.ExtendedDataReal Then
                        If flag = 0 Then
                            MirrorY = oT.Value
                        ElseIf flag = 1 Then
                            Flip = oT.Value
                        ElseIf flag = 2 Then
                            Rotate = oT.Value
                        End If
                        flag += 1

                    ElseIf oT.TypeCode = DxfCode.ExtendedDataInteger16 Then
                        CountRotation = oT.Value
                    End If
                Next
                oFlipAndRotRef.Dispose()
            End If


            ' With rotation recorded, a single stack with an even rotation count aligns bottoms.
            ' For stack counts 1 to 4, the fallback applies the same bottom-edge shift
            ' (oMatrixMoveSingle has the same Y offset as MatrixAlignMin).
            If CountRotation > 0 Then
                If (StackCount = 1 And CountRotation Mod 2 = 0) Then
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(SymbolObjId, MatrixAlignMin, oTrans, False)
                ElseIf (StackCount = 1 And CountRotation Mod 2 = 0) Then
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(SymbolObjId, MatrixAlignMin_1, oTrans, False)
                ElseIf StackCount = 1 Or StackCount = 2 Or StackCount = 3 Or StackCount = 4 Then
                    Dim oMatrixMoveSingle As Matrix3d = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, OriginalMinMaxY.Y - OriginalInsertedSymMin.Y, 0, 0, 1, 0, 0, 0, 0, 1})
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(SymbolObjId, oMatrixMoveSingle, oTrans, False)
                End If

            Else
                ' Without rotation, a flipped single stack aligns bottoms. An unflipped single
                ' stack aligns tops and then right edges. For example, a replaced max X of 100 and
                ' an inserted max X of 96 give an X shift of +4. Stack counts 3 and 4 leave the
                ' inserted symbol where it is.
                If (StackCount = 1 And Flip = True) Then
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(SymbolObjId, MatrixAlignMin, oTrans, False)
                ElseIf StackCount = 1 Then
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(SymbolObjId, MatrixAlign, oTrans, False)
                    Dim oMatrixMoveSingle As Matrix3d = New Matrix3d(New Double() {1, 0, 0, OriginalMinMaxYMax.X - OriginalInsertedSymMax.X, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(SymbolObjId, oMatrixMoveSingle, oTrans, False)
                ElseIf StackCount = 2 Then
                    ' When the inserted top is above the replaced top and the bottoms differ by
                    ' more than 0.1, the symbol is raised by its own height. For example, inserted
                    ' Y 0..30 and replaced Y 5..25 give a shift of +30. Otherwise, if the replaced
                    ' top is more than 0.1 above the inserted top, the bottoms are aligned.
                    If OriginalInsertedSymMax.Y > OriginalMinMaxYMax.Y Then
                        If OriginalMinMaxY.Y - OriginalInsertedSymMin.Y > 0.1 Then
                            Dim oMatrixMoveSingleTop As Matrix3d = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, OriginalInsertedSymMax.Y - OriginalInsertedSymMin.Y, 0, 0, 1, 0, 0, 0, 0, 1})
                            HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(SymbolObjId, oMatrixMoveSingleTop, oTrans, False)
                        End If
                    Else
                        If OriginalMinMaxYMax.Y - OriginalInsertedSymMax.Y > 0.1 Then
                            Dim oMatrixMoveSingleTop As Matrix3d = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, OriginalMinMaxY.Y - OriginalInsertedSymMin.Y, 0, 0, 1, 0, 0, 0, 0, 1})
                            HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(SymbolObjId, oMatrixMoveSingleTop, oTrans, False)
                        End If
                    End If
                End If
            End If

            ' The extents are read again at call time, so any change the moves above made to the
            ' inserted symbol's extents is passed on. StackCount is passed as IsStackOption.
            MoveStackedSymbolAfterReplace(SymbolObjId, oTrans, oReplacedBlockRef.GeometryExtentsBestFit, oInsertedBlockRef.GeometryExtentsBestFit, StackCount, Ccommandobj, CountRotation, Flip, Rotate)

        End If

    End Sub

    ''' <summary>
    ''' Realigns the other members of the stack around the inserted symbol. Vertical cases chain
    ''' members edge to edge, walking toward index 0 or toward the end of the stack. Horizontal
    ''' cases put the inserted symbol's right edge (options 1 and 3) or left edge (options 2 and 4)
    ''' on the replaced symbol's, then shift the later members by the difference in width. The
    ''' branch is chosen by IsStackOption, CountRotation and Flip, as in the caller.
    ''' </summary>
    Private Sub MoveStackedSymbolAfterReplace(SymbolObjId As ObjectId, ByVal oTrans As Transaction, ReplacedGeometryExtn As Extents3d, InsertedGeometryExtn As Extents3d, IsStackOption As Integer, Commonobj As HyDrawCAD_CommonFunction.CCommand, CountRotation As Integer, Flip As Boolean, Rotate As Boolean)
        Dim InsertedSymMinMaxX As Point3d = InsertedGeometryExtn.MinPoint
        Dim InsertedSymMinMaxY As Point3d = InsertedGeometryExtn.MaxPoint
        Dim ReplacedSymMinMaxX As Point3d = ReplacedGeometryExtn.MinPoint
        Dim ReplacedSymMinMaxY As Point3d = ReplacedGeometryExtn.MaxPoint

        ' This point's X is the replaced symbol's max X. Only its X is used below.
        Dim ReplacedSymbolMaxExtn As Point3d = New Point3d(ReplacedGeometryExtn.MaxPoint.X, ReplacedGeometryExtn.MinPoint.Y, ReplacedGeometryExtn.MaxPoint.Z)
        ' The X offset works out to the replaced width minus the inserted width. For example, a
        ' replaced width of 20 and an inserted width of 12 give +8. oMatrixMove_1 is the same
        ' amount with the sign reversed (-8).
        Dim oMatrixMove As Matrix3d = New Matrix3d(New Double() {1, 0, 0, ReplacedSymbolMaxExtn.X - InsertedGeometryExtn.MaxPoint.X + InsertedSymMinMaxX.X - ReplacedSymMinMaxX.X, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
        Dim oMatrixMove_1 As Matrix3d = New Matrix3d(New Double() {1, 0, 0, InsertedSymMinMaxY.X - ReplacedSymbolMaxExtn.X + ReplacedSymMinMaxX.X - InsertedSymMinMaxX.X, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})

        Dim IsStack As Boolean
        Dim StackSymbolCollection As New ObjectIdCollection
        Dim StackCount As Integer

        ' The stack is looked up again from ReplaceSymbolObjectId after the XData transfer, so the
        ' collection reflects the membership as it stands now.
        IsStack = HyDrawCAD_CommonFunction.CCommand.IsStackedSymbols(ReplaceSymbolObjectId, StackSymbolCollection, StackCount)

        Dim EditObjIndex As Integer = 0
        Dim CountGetIndex As Integer
        Dim MatrixToplace As Matrix3d
        ' Finds the inserted symbol's position in the stack. If it is not found, EditObjIndex
        ' stays 0: the backward loops below then do nothing and the forward loops start at the
        ' first member.
        For CountGetIndex = 0 To StackSymbolCollection.Count - 1
            If StackSymbolCollection.Item(CountGetIndex).Equals(SymbolObjId) Then
                EditObjIndex = CountGetIndex
                Exit For
            End If
        Next

        Dim PreviousIndexBlkMax As Point3d = New Point3d
        Dim PreviousIndexBlkMin As Point3d = New Point3d
        Dim SelectedMinMax As Point3d = InsertedGeometryExtn.MinPoint
        Dim SelectedMiaxMaxY As Point3d = InsertedGeometryExtn.MaxPoint
        ' SelectedMinMax and SelectedMiaxMaxY are the running bottom and top edges that each
        ' realigned member is stacked against. They start from the inserted symbol's extents.
        If CountRotation > 0 Then
            If (IsStackOption = 1 And CountRotation Mod 2 = 0) Or (IsStackOption = 3) Then
                Dim CountIndexForMinMaxY As Integer
                ' Walks the earlier members from nearest to farthest, putting each one's bottom on
                ' the running top. For example, a running top of 40 and a member spanning Y 10..25
                ' give a shift of +30. The running top is then read from that member's extents
                ' after the call, so the next member stacks on it.
                For CountIndexForMinMaxY = EditObjIndex - 1 To 0 Step -1
                    Dim oPreviousBlockRef As BlockReference = oTrans.GetObject(StackSymbolCollection.Item(CountIndexForMinMaxY), OpenMode.ForRead)
                    PreviousIndexBlkMin = oPreviousBlockRef.GeometryExtentsBestFit.MinPoint
                    MatrixToplace = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, SelectedMiaxMaxY.Y - PreviousIndexBlkMin.Y, 0, 0, 1, 0, 0, 0, 0, 1})
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CountIndexForMinMaxY), MatrixToplace, oTrans, False)
                    SelectedMiaxMaxY = oPreviousBlockRef.GeometryExtentsBestFit.MaxPoint
                Next

            ElseIf (IsStackOption = 2 And CountRotation Mod 2 = 0) Or (IsStackOption = 4) Then
                Dim CountIndexForMinMaxY As Integer
                ' Mirror of the loop above: each earlier member's top is put on the running
                ' bottom, and the running bottom is then taken from that member's min point.
                For CountIndexForMinMaxY = EditObjIndex - 1 To 0 Step -1
                    Dim oPreviousBlockRef As BlockReference = oTrans.GetObject(StackSymbolCollection.Item(CountIndexForMinMaxY), OpenMode.ForRead)
                    PreviousIndexBlkMax = oPreviousBlockRef.GeometryExtentsBestFit.MaxPoint
                    MatrixToplace = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, SelectedMinMax.Y - PreviousIndexBlkMax.Y, 0, 0, 1, 0, 0, 0, 0, 1})
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CountIndexForMinMaxY), MatrixToplace, oTrans, False)
                    SelectedMinMax = oPreviousBlockRef.GeometryExtentsBestFit.MinPoint
                Next
            ElseIf IsStackOption = 1 Then
                Dim CoVarStartingIndex As Integer
                For CoVarStartingIndex = EditObjIndex To StackSymbolCollection.Count - 1
                    If CoVarStartingIndex = EditObjIndex Then
                        Dim oMatrixMirrored As Matrix3d = New Matrix3d(New Double() {1, 0, 0, ReplacedSymMinMaxY.X - InsertedSymMinMaxY.X, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
                        HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), oMatrixMirrored, oTrans, False)
                    Else
                        HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), oMatrixMove, oTrans, False)
                    End If
                Next

            ElseIf IsStackOption = 2 Then
                Dim CoVarStartingIndex As Integer
                For CoVarStartingIndex = EditObjIndex To StackSymbolCollection.Count - 1
                    If CoVarStartingIndex = EditObjIndex Then
                        Dim oMatrixMirrored As Matrix3d = New Matrix3d(New Double() {1, 0, 0, ReplacedSymMinMaxX.X - InsertedSymMinMaxX.X, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
                        HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), oMatrixMirrored, oTrans, False)
                    Else
                        HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), oMatrixMove_1, oTrans, False)
                    End If
                Next
            End If

        Else

            ' Without rotation, the flipped cases chain earlier members exactly as the rotated
            ' cases above do. Bottoms go onto the running top for option 1, and tops go onto the
            ' running bottom for option 2.
            If IsStackOption = 1 And Flip Then
                Dim CountIndexForMinMaxY As Integer
                For CountIndexForMinMaxY = EditObjIndex - 1 To 0 Step -1
                    Dim oPreviousBlockRef As BlockReference = oTrans.GetObject(StackSymbolCollection.Item(CountIndexForMinMaxY), OpenMode.ForRead)
                    PreviousIndexBlkMin = oPreviousBlockRef.GeometryExtentsBestFit.MinPoint
                    MatrixToplace = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, SelectedMiaxMaxY.Y - PreviousIndexBlkMin.Y, 0, 0, 1, 0, 0, 0, 0, 1})
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CountIndexForMinMaxY), MatrixToplace, oTrans, False)
                    SelectedMiaxMaxY = oPreviousBlockRef.GeometryExtentsBestFit.MaxPoint
                Next

            ElseIf IsStackOption = 2 And Flip Then
                Dim CountIndexForMinMaxY As Integer
                For CountIndexForMinMaxY = EditObjIndex - 1 To 0 Step -1
                    Dim oPreviousBlockRef As BlockReference = oTrans.GetObject(StackSymbolCollection.Item(CountIndexForMinMaxY), OpenMode.ForRead)
                    PreviousIndexBlkMax = oPreviousBlockRef.GeometryExtentsBestFit.MaxPoint
                    MatrixToplace = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, SelectedMinMax.Y - PreviousIndexBlkMax.Y, 0, 0, 1, 0, 0, 0, 0, 1})
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CountIndexForMinMaxY), MatrixToplace, oTrans, False)
                    SelectedMinMax = oPreviousBlockRef.GeometryExtentsBestFit.MinPoint
                Next

            ElseIf IsStackOption = 1 Then
                Dim CoVarStartingIndex As Integer
                For CoVarStartingIndex = EditObjIndex + 1 To StackSymbolCollection.Count - 1
                    Dim oPreviousBlockRef As BlockReference = oTrans.GetObject(StackSymbolCollection.Item(CoVarStartingIndex), OpenMode.ForRead)
                    PreviousIndexBlkMax = oPreviousBlockRef.GeometryExtentsBestFit.MaxPoint
                    MatrixToplace = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, SelectedMinMax.Y - PreviousIndexBlkMax.Y, 0, 0, 1, 0, 0, 0, 0, 1})
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), MatrixToplace, oTrans, False)
                    SelectedMinMax = oPreviousBlockRef.GeometryExtentsBestFit.MinPoint

                Next

            ElseIf IsStackOption = 2 Then
                Dim CoVarStartingIndex As Integer
                For CoVarStartingIndex = EditObjIndex + 1 To StackSymbolCollection.Count - 1
                    Dim oPreviousBlockRef As BlockReference = oTrans.GetObject(StackSymbolCollection.Item(CoVarStartingIndex), OpenMode.ForRead)
                    PreviousIndexBlkMin = oPreviousBlockRef.GeometryExtentsBestFit.MinPoint
                    MatrixToplace = New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, SelectedMiaxMaxY.Y - PreviousIndexBlkMin.Y, 0, 0, 1, 0, 0, 0, 0, 1})
                    HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), MatrixToplace, oTrans, False)
                    SelectedMiaxMaxY = oPreviousBlockRef.GeometryExtentsBestFit.MaxPoint

                Next
            ElseIf IsStackOption = 3 Then
                Dim CoVarStartingIndex As Integer
                For CoVarStartingIndex = EditObjIndex To StackSymbolCollection.Count - 1
                    If CoVarStartingIndex = EditObjIndex Then
                        Dim oMatrixMirrored As Matrix3d = New Matrix3d(New Double() {1, 0, 0, ReplacedSymMinMaxY.X - InsertedSymMinMaxY.X, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
                        HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), oMatrixMirrored, oTrans, False)
                    Else
                        HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), oMatrixMove, oTrans, False)
                    End If
                Next
            ElseIf IsStackOption = 4 Then
                Dim CoVarStartingIndex As Integer
                For CoVarStartingIndex = EditObjIndex To StackSymbolCollection.Count - 1
                    If CoVarStartingIndex = EditObjIndex Then
                        Dim oMatrixMirrored As Matrix3d = New Matrix3d(New Double() {1, 0, 0, ReplacedSymMinMaxX.X - InsertedSymMinMaxX.X, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
                        HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), oMatrixMirrored, oTrans, False)
                    Else
                        HyDrawCAD_CommonFunction.CCommand.MoveSelectedSymbolPart(StackSymbolCollection.Item(CoVarStartingIndex), oMatrixMove_1, oTrans, False)
                    End If
                Next
            End If

        End If
    End Sub

#End Region
#Region "Control Events"

#Region "KeyEvents"

    ''' <summary>
    ''' Enter (key code 13) in the model code box runs the component search.
    ''' </summary>
    Private Sub TextModelCode_KeyUp(sender As Object, e As KeyEventArgs) Handles TextModelCode.KeyUp
        If e.KeyCode = 13 Then
            BtnSearch.PerformClick()
        End If
    End Sub

    Private Sub CombCompGroup_KeyUp(sender As Object, e As KeyEventArgs) Handles CombCompGroup.KeyUp
    End Sub

    Private Sub CombCompType_KeyUp(sender As Object, e As KeyEventArgs) Handles CombCompType.KeyUp
    End Sub

    Private Sub cmbApplication_KeyUp(sender As Object, e As KeyEventArgs) Handles cmbApplication.KeyUp

    End Sub

    Private Sub TextParameter1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextParameterTest.KeyUp
        If e.KeyCode = 13 Then
            BtnSearch.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Enter in a stack parameter box runs the subsystem search. There is no Handles clause, so
    ''' this runs only if it is attached elsewhere.
    ''' </summary>
    Private Sub TextStackParameter5_KeyUp(sender As Object, e As KeyEventArgs)
        If e.KeyCode = 13 Then
            BtnSearchSubSystem.PerformClick()
        End If
    End Sub

    Private Sub TxtSubSystemModelCode_KeyUp(sender As Object, e As KeyEventArgs) Handles TxtSubSystemModelCode.KeyUp
        If e.KeyCode = 13 Then
            BtnSearchSubSystem.PerformClick()
        End If
    End Sub

    Private Sub CombStackCategory_KeyUp(sender As Object, e As KeyEventArgs) Handles CombStackCategory.KeyUp
        If e.KeyCode = 13 Then
            BtnSearchSubSystem.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Enter in the symbol search box calls the search icon's click handler directly, passing along
    ''' the key event arguments.
    ''' </summary>
    Private Sub TextBoxSearchSymbolKeyUp(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            PictBoxSearchSymbol_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' The tooltip shows the full text of the checked items, which may be wider than the box.
    ''' ShowAlways keeps it visible even when the form is not active.
    ''' </summary>
    Private Sub CheckedComboBoxManufacturer_MouseHover(sender As Object, e As EventArgs) Handles CheckedComboBoxManufacturer.MouseHover
        ToolTip1.SetToolTip(CheckedComboBoxManufacturer, CheckedComboBoxManufacturer.Text)
        ToolTip1.ShowAlways = True
    End Sub
    Private Sub CombStackManufacturer_MouseHover(sender As Object, e As EventArgs) Handles CombStackManufacturer.MouseHover
        ToolTip1.SetToolTip(CombStackManufacturer, CombStackManufacturer.Text)
        ToolTip1.ShowAlways = True
    End Sub
    Private Sub CheckedComboBoxManufacturer_KeyPress(sender As Object, e As EventArgs) Handles CheckedComboBoxManufacturer.KeyPress
        ' sender.windowText is late-bound, resolved on the sender at run time. The box's text is
        ' overwritten with it on every key press.
        CheckedComboBoxManufacturer.Text = sender.windowText
    End Sub

    Private Sub CombStackManufacturer_KeyUp(sender As Object, e As KeyEventArgs) Handles CombStackManufacturer.KeyUp
        If e.KeyCode = 13 Then
            BtnSearchSubSystem.PerformClick()
        End If
    End Sub

    Private Sub CheckedComboBoxManufacturer_KeyUp(sender As Object, e As KeyEventArgs) Handles CheckedComboBoxManufacturer.KeyUp
        If e.KeyCode = 13 Then
            BtnSearch.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Shared Enter handler for criteria boxes. It is routed by the sender's name, resolved at run
    ''' time: names containing "StackParameter" run the subsystem search and all others run the
    ''' component search.
    ''' </summary>
    Private Sub CriteriaKeyUp(sender As Object, e As KeyEventArgs)
        If e.KeyCode = 13 Then
            If sender.name.ToString.Contains("StackParameter") Then
                BtnSearchSubSystem.PerformClick()
            Else
                BtnSearch.PerformClick()
            End If
        End If
    End Sub

    Private Sub CombStackManufacturer_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CombStackManufacturer.KeyPress
        CombStackManufacturer.Text = sender.windowText
    End Sub
#End Region
#End Region
    ''' <summary>
    ''' Re-evaluates whether the subsystem search button can be used whenever the stack manufacturer
    ''' text changes.
    ''' </summary>
    Private Sub CombStackManufacturer_TextChanged(sender As Object, e As EventArgs) Handles CombStackManufacturer.TextChanged
        ButtonSearchSubSysEnable()
    End Sub
#Region "TextChangedEvents"

    Private WithEvents SearchBar As Navigator

    ''' <summary>
    ''' Filters the component type tree on every text change. When the text becomes blank after a
    ''' tree search, the full tree is rebuilt from the active source: OEMMenuTable for RbtMC, or the
    ''' library named in ComLibrary for RbtLocalDB.
    ''' </summary>
    Private Sub ComponentTextChangedHandler(sender As Object, ByVal e As TextChangedEventArgs)

        Dim pattern As String = e.NewText
        SearchComponentType(pattern)


        If e.NewText.Trim = "" Then
            If IsCompTypeTreeSearch Then
                If RbtMC.Checked Then
                    PopulateSearchTreeView(OEMMenuTable, False)
                ElseIf RbtLocalDB.Checked Then
                    PopulateTreeView(ComLibrary.Text)
                End If
                IsCompTypeTreeSearch = False
            End If
        End If
        ' The navigator is rebound to the tree after each change, since the nodes may have been
        ' replaced by the search or the rebuild.
        SearchAndNavigatorCompType.SetTreeView(TreeViewComponent)

    End Sub

    Private Sub CheckedComboBoxManufacturer_TextChanged(sender As Object, e As EventArgs) Handles CheckedComboBoxManufacturer.TextChanged
        ' Skips the button check while manufacturers are being loaded.
        If ManufacturersLoading Then Exit Sub

        ButtonSearchEnable()
    End Sub

    ''' <summary>
    ''' Clearing the search restores the unfiltered tree once, using the same source choice as the
    ''' text-changed handler.
    ''' </summary>
    Private Sub ClearClicked(sender As Object, e As ButtonEventArgs)

        SearchAndNavigatorCompType.SetTreeView(TreeViewComponent)
        If IsCompTypeTreeSearch Then
            If RbtMC.Checked Then
                PopulateSearchTreeView(OEMMenuTable, False)
            ElseIf RbtLocalDB.Checked Then
                PopulateTreeView(ComLibrary.Text)
            End If
            IsCompTypeTreeSearch = False
        End If

    End Sub
    ''' <summary>
    ''' Returns to the tree view: the tree panel is shown and the detail panel is collapsed. Edit
    ''' mode is available only for the local database and only when PublicModule.IsOpenINBE() is
    ''' False. Otherwise it is disabled and any open edit panels are collapsed.
    ''' </summary>
    Private Sub NavigatorBackButtonClicked(sender As Object, e As ButtonEventArgs)

        SplitContainerLibrary.Panel1Collapsed = False
        SplitContainerLibrary.Panel2Collapsed = True

        LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
        If Not PublicModule.IsOpenINBE() Then
            If RbtLocalDB.Checked Then
                BtnEditMode.Enabled = True
            ElseIf RbtMC.Checked Then
                BtnEditMode.Enabled = False
                If PanelEditControls.Visible Then
                    ExpandedEditModeComponent(False, False)
                    ExpandedEditPort(False)
                    ExpandedEditModeSubsystem(False, False)
                End If
            End If
        Else
            BtnEditMode.Enabled = False
            If PanelEditControls.Visible Then
                ExpandedEditModeComponent(False, False)
                ExpandedEditPort(False)
                ExpandedEditModeSubsystem(False, False)
            End If
        End If

        ShowHideEditButtonsComponent()
    End Sub

    ''' <summary>
    ''' Returns to the tree view like the back button, but leaves edit-mode availability unchanged.
    ''' </summary>
    Private Sub NavigatorParentLabelClicked(sender As Object, e As ButtonEventArgs)
        SplitContainerLibrary.Panel1Collapsed = False
        SplitContainerLibrary.Panel2Collapsed = True
        LblHelp.Text = resManager.GetString("NavigateThroughSymbolLibrary")
        ShowHideEditButtonsComponent()
    End Sub

#End Region

    Private Sub CheckedComboBoxManufacturer_KeyPress(sender As Object, e As KeyPressEventArgs)

    End Sub

    ''' <summary>
    ''' The port type and size combo boxes are hidden whenever a column width changes. They are not
    ''' repositioned here.
    ''' </summary>
    Private Sub DataGridPort_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridPort.ColumnWidthChanged

        ComboPortType.Visible = False
        ComboPortSize.Visible = False

    End Sub

    Private Sub DataGridPort_MouseUp(sender As Object, e As MouseEventArgs) Handles DataGridPort.MouseUp

        ' A right-click on a cell starts editing it with its contents selected. A right-click
        ' anywhere else commits the current edit.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Dim hti As DataGridView.HitTestInfo = DataGridPort.HitTest(e.X, e.Y)

            If hti.Type = DataGridViewHitTestType.Cell Then 'check if cell type
                DataGridPort.BeginEdit(True)

            Else
                DataGridPort.EndEdit()

            End If

        End If
    End Sub



End Class
