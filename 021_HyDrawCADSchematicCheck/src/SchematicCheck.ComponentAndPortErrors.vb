Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Colors
Imports Microsoft.VisualBasic.ControlChars
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Autodesk.AutoCAD.Runtime
Imports ObvaRia
Imports System.Linq

Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD

Imports System.Windows.Forms
Imports HyDrawCAD_ObjectsManager
Imports VestLocalization
Imports HyDrawControls
Imports HyDrawCAD2024_LicenseCheck
Imports HyDrawCAD_Connections
Partial Public Class SchematicCheck
    Inherits System.Windows.Forms.Form

    'HyDrawCAD 2024

    'HyDrawCAD 2024


    ''' <summary>
    ''' Rebuilds the ports grid from scratch on every call. With an empty dictionary the control
    ''' collapses to a 24‑pixel header, scaled for DPI, that shows the no‑issues label. Otherwise
    ''' each handle becomes one row.
    ''' </summary>
    Private Sub PortsReport(ByVal PortErrorDict As Dictionary(Of String, String))
        PortsUC.ShowReportDatagrid.Rows.Clear()

        PortsUC.Visible = True
        PortsUC.ShowReportDatagrid.Visible = False
        PortsUC.PnlTitlename.BackColor = SystemColors.Control

        PortsUC.ControlHeaderText = oResManager.GetString("Ports")

        If PortErrorDict.Count > 0 Then
            PortsUC.IssuesFound = True

            PortsUC.lblTitle.ImageIndex = 1

            PortsUC.ShowReportDatagrid.Visible = True
            PortsUC.lblnoissuesfound.Visible = False

        Else
            PortsUC.IssuesFound = False

            PortsUC.lblTitle.ImageIndex = 1

            PortsUC.ShowReportDatagrid.Visible = False

            PortsUC.lblnoissuesfound.Visible = True

            ' 24 is logical pixels. ChangeDimValueAccordingToDPI scales it, so the collapsed
            ' header keeps its size on high‑DPI screens.
            PortsUC.Height = ChangeDimValueAccordingToDPI(24, Me)
        End If

        Dim first As Boolean = True
        Dim PortHandle As String = String.Empty

        ' Numbers unnamed ports in the order met. It advances only on unnamed rows. Example:
        ' entries named P1, none, none give rows "P1", "Port [1]", "Port [2]".
        Dim MissingConnector As Integer = 1

        For i = 0 To PortErrorDict.Count - 1
            ' Indexing Keys takes the i‑th key in the dictionary's enumeration order. Rows
            ' therefore keep the order in which errors were first added during the check.
            PortHandle = PortErrorDict.Keys(i)
            ' Column headers are set only on the first pass, so a grid with no rows keeps whatever
            ' headers it already had.
            If first = True Then
                PortsUC.ShowReportDatagrid.Columns(0).HeaderText = oResManager.GetString("Items")
                PortsUC.ShowReportDatagrid.Columns(1).HeaderText = oResManager.GetString("ErrorType")
                PortsUC.ShowReportDatagrid.ColumnHeadersDefaultCellStyle.Font = New Drawing.Font(PortsUC.ShowReportDatagrid.ColumnHeadersDefaultCellStyle.Font, Drawing.FontStyle.Bold)
                first = False
            End If

            Dim ItemNM As String = String.Empty

            ' The key is a handle string, so it is turned back into an ObjectId before the item
            ' name can be read.
            ItemNM = oSymbolproperty.GetItemID(GetObjectIDFromHandle(PortHandle))

            If ItemNM <> "" Then

                PortsUC.PopulateGrid(ItemNM, PortErrorDict(PortHandle), GetObjectIDFromHandle(PortHandle))
            Else
                PortsUC.PopulateGrid(oResManager.GetString("Port") + " [" + CStr(MissingConnector) + "]", PortErrorDict(PortHandle), GetObjectIDFromHandle(PortHandle))
                MissingConnector = MissingConnector + 1
            End If

        Next
    End Sub

    ''' <summary>
    ''' Same flow as PortsReport, but labels come from GetEnvelopeItemID and unnamed rows read
    ''' "Envelope [n]".
    ''' </summary>
    Private Sub EnvelopeReport(ByVal EnvelopeErrorDict As Dictionary(Of String, String))

        EnvelopesUC.ShowReportDatagrid.Rows.Clear()

        EnvelopesUC.Visible = True
        EnvelopesUC.ShowReportDatagrid.Visible = False
        EnvelopesUC.PnlTitlename.BackColor = SystemColors.Control

        EnvelopesUC.ControlHeaderText = oResManager.GetString("Envelopes")

        If EnvelopeErrorDict.Count > 0 Then
            EnvelopesUC.IssuesFound = True

            EnvelopesUC.lblTitle.ImageIndex = 1
            EnvelopesUC.ShowReportDatagrid.Visible = True
            EnvelopesUC.lblnoissuesfound.Visible = False
        Else
            EnvelopesUC.IssuesFound = False

            EnvelopesUC.lblTitle.ImageIndex = 1


            EnvelopesUC.ShowReportDatagrid.Visible = False

            EnvelopesUC.lblnoissuesfound.Visible = True

            EnvelopesUC.Height = ChangeDimValueAccordingToDPI(24, Me)
        End If

        Dim Qty_Text As String = String.Empty
        Dim first As Boolean = True
        Dim EnvelopeHandle As String = String.Empty
        Dim MissingEnvelope As Integer = 1

        ' The visibility set again on the first entry repeats what the Count > 0 branch already
        ' did, so either one alone would show the grid.
        For i = 0 To EnvelopeErrorDict.Count - 1
            EnvelopeHandle = EnvelopeErrorDict.Keys(i)
            If first = True Then
                EnvelopesUC.ShowReportDatagrid.Visible = True
                EnvelopesUC.lblnoissuesfound.Visible = False
                EnvelopesUC.ShowReportDatagrid.Columns(0).HeaderText = oResManager.GetString("Items")
                EnvelopesUC.ShowReportDatagrid.Columns(1).HeaderText = oResManager.GetString("ErrorType")
                EnvelopesUC.ShowReportDatagrid.ColumnHeadersDefaultCellStyle.Font = New Drawing.Font(PortsUC.ShowReportDatagrid.ColumnHeadersDefaultCellStyle.Font, Drawing.FontStyle.Bold)
                first = False
            End If

            Dim ItemNM As String = String.Empty

            Dim EnvelopeDwgID As ObjectId = GetObjectIDFromHandle(EnvelopeHandle)

            ' Envelopes keep their name through a separate lookup from GetItemID, which is used
            ' for components and ports.
            ItemNM = oSymbolproperty.GetEnvelopeItemID(EnvelopeDwgID)

            If ItemNM <> "" Then
                EnvelopesUC.PopulateGrid(ItemNM, EnvelopeErrorDict(EnvelopeHandle), GetObjectIDFromHandle(EnvelopeHandle))
            Else
                EnvelopesUC.PopulateGrid(oResManager.GetString("Envelope") + " [" + CStr(MissingEnvelope) + "]", EnvelopeErrorDict(EnvelopeHandle), GetObjectIDFromHandle(EnvelopeHandle))
                MissingEnvelope = MissingEnvelope + 1
            End If

        Next
    End Sub
    ''' <summary>
    ''' Same flow as PortsReport for component symbols; unnamed rows read "Component [n]", numbered
    ''' from 1 in the order met.
    ''' </summary>
    Private Sub ComponentReport(ByVal ComponentErrorDict As Dictionary(Of String, String))

        ComponentsUC.ShowReportDatagrid.Rows.Clear()

        ComponentsUC.Visible = True

        ComponentsUC.ShowReportDatagrid.Visible = False
        ComponentsUC.PnlTitlename.BackColor = SystemColors.Control

        ComponentsUC.ControlHeaderText = oResManager.GetString("Components")

        If ComponentErrorDict.Count > 0 Then
            ComponentsUC.IssuesFound = True

            ComponentsUC.lblTitle.ImageIndex = 1
            ComponentsUC.ShowReportDatagrid.Visible = True
            ComponentsUC.lblnoissuesfound.Visible = False

        Else
            ComponentsUC.IssuesFound = False

            ComponentsUC.lblTitle.ImageIndex = 1

            ComponentsUC.ShowReportDatagrid.Visible = False
            ComponentsUC.lblnoissuesfound.Visible = True

            ComponentsUC.Height = ChangeDimValueAccordingToDPI(24, Me)
        End If

        Dim Qty_Text As String = String.Empty
        Dim first As Boolean = True
        Dim componentHandle As String = String.Empty


        Dim MissingComponent As Integer = 1

        For i = 0 To ComponentErrorDict.Count - 1
            componentHandle = ComponentErrorDict.Keys(i)
            If first = True Then
                ComponentsUC.ShowReportDatagrid.Visible = True
                ComponentsUC.lblnoissuesfound.Visible = False

                ComponentsUC.ShowReportDatagrid.Columns(0).HeaderText = oResManager.GetString("Items")
                ComponentsUC.ShowReportDatagrid.Columns(1).HeaderText = oResManager.GetString("ErrorType")
                ComponentsUC.ShowReportDatagrid.ColumnHeadersDefaultCellStyle.Font = New Drawing.Font(PortsUC.ShowReportDatagrid.ColumnHeadersDefaultCellStyle.Font, Drawing.FontStyle.Bold)
                first = False
            End If

            Dim ItemNM As String = String.Empty

            Dim componentDwgID As ObjectId = GetObjectIDFromHandle(componentHandle)

            ItemNM = oSymbolproperty.GetItemID(componentDwgID)

            If ItemNM <> "" Then
                ComponentsUC.PopulateGrid(ItemNM, ComponentErrorDict(componentHandle), GetObjectIDFromHandle(componentHandle))
            Else
                ComponentsUC.PopulateGrid(oResManager.GetString("Component") + " [" + CStr(MissingComponent) + "]", ComponentErrorDict(componentHandle), GetObjectIDFromHandle(componentHandle))
                MissingComponent = MissingComponent + 1
            End If

        Next
    End Sub
    ''' <summary>
    ''' Turns a decimal handle string, as stored in the error dictionaries, back into an ObjectId in
    ''' oDoc's database. Example: "1234" becomes Handle(1234). A string that is not numeric makes
    ''' CLng throw.
    ''' </summary>
    Private Function GetObjectIDFromHandle(ByVal EntityHandleValue As String) As ObjectId

        Dim Reserved As Integer

        Dim Handlevalue As Long = CLng(EntityHandleValue)
        ' False asks the database not to create an id for a handle it does not hold. Reserved fills the
        ' third, integer argument and is not read afterwards.
        Return oDoc.Database.GetObjectId(False, New Handle(Handlevalue), Reserved)
    End Function
    ''' <summary>
    ''' Reports whether any segment of acPline overlaps a segment of another polyline in objidColl.
    ''' acPline's own id is removed first so it is never compared with itself. It is added back only
    ''' on a True result, so after a False result the caller's collection no longer holds it.
    ''' </summary>
    Private Function CheckForOverlappingConnections(ByVal acPline As Polyline, ByVal objidColl As ObjectIdCollection, ByVal oTrans As Transaction, ByVal drgSettig As Settings) As Boolean


        ' Unit X and Y vectors. Overlap along a line is tested only for segment pairs that are
        ' both horizontal or both vertical.
        Dim vectt1 As New Vector3d(1, 0, 0)
        Dim vectt2 As New Vector3d(0, 1, 0)

        ' Tolerance in drawing units: 0.01 for metric drawings and 0.0004 for imperial ones.
        Dim precision As Double = 0.01

        If (drgSettig.DrawingUnit = Settings.EnumUnitType.Imperial) Then

            precision = 0.0004

        End If

        objidColl.Remove(acPline.ObjectId)

        If objidColl.Count > 0 Then
            For Each lineID As ObjectId In objidColl
                Dim oLine As Polyline = DirectCast(oTrans.GetObject(lineID, OpenMode.ForRead), Polyline)

                ' CanLineIntersectWith acts as a pre‑filter, so the segment‑by‑segment loops run
                ' only for candidate pairs. The last segment index is NumberOfVertices − 2.
                If CanLineIntersectWith(acPline, oLine) = True Then
                    For i = 0 To acPline.NumberOfVertices - 2
                        Dim StartPt = acPline.GetPoint3dAt(i)
                        Dim EndPt = acPline.GetPoint3dAt(i + 1)
                        ' The direction vectors are taken from the unrounded points, so the
                        ' horizontal and vertical tests use the raw geometry while the coordinate
                        ' comparisons below use ReturnRoundPoint values.
                        Dim vect As Vector3d = StartPt.GetVectorTo(EndPt)
                        For j = 0 To oLine.NumberOfVertices - 2
                            Dim oStPt = oLine.GetPoint3dAt(j)
                            Dim oEndPt = oLine.GetPoint3dAt(j + 1)
                            Dim ovect As Vector3d = oStPt.GetVectorTo(oEndPt)
                            StartPt = ReturnRoundPoint(StartPt)
                            EndPt = ReturnRoundPoint(EndPt)
                            oStPt = ReturnRoundPoint(oStPt)
                            oEndPt = ReturnRoundPoint(oEndPt)

                            ' Matches a segment that repeats another with the same start and end
                            ' in the same order, after rounding.
                            If (StartPt = oStPt And EndPt = oEndPt) Then
                                objidColl.Add(acPline.ObjectId)
                                CheckForOverlappingConnections = True
                                Exit Function

                            End If

                            ' Both segments horizontal: they overlap when an end of the other
                            ' segment lies strictly inside this one's X range and the Y values
                            ' agree. Example: X 0→10 at Y 2 and X 5→15 at Y 2.005: 5 lies inside
                            ' 0–10, and |1 − 1.0025| = 0.0025 < 0.01, so True.
                            If (vect.IsParallelTo(vectt1) And ovect.IsParallelTo(vectt1)) Then
                                If CheckIfPointLiesOnLinesOverlappingNew(oStPt.X, oEndPt.X, StartPt.X, EndPt.X) = True Then
                                    ' Each Y is halved before subtracting, so the raw Y values may
                                    ' differ by up to twice precision, for example 0.02 in a
                                    ' metric drawing.
                                    If (Math.Abs((StartPt.Y) / 2 - (oStPt.Y) / 2) < precision And Math.Abs((EndPt.Y) / 2 - (oEndPt.Y) / 2) < precision) Then
                                        objidColl.Add(acPline.ObjectId)
                                        CheckForOverlappingConnections = True
                                        Exit Function

                                    End If

                                End If


                            ElseIf (vect.IsParallelTo(vectt2) And ovect.IsParallelTo(vectt2)) Then
                                ' Vertical case mirrors the horizontal one, with the overlap range
                                ' on Y and the alignment test on X.
                                If CheckIfPointLiesOnLinesOverlappingNew(oStPt.Y, oEndPt.Y, StartPt.Y, EndPt.Y) = True Then
                                    If (Math.Abs((StartPt.X) / 2 - (oStPt.X) / 2) < precision And Math.Abs((EndPt.X) / 2 - (oEndPt.X) / 2) < precision) Then
                                        objidColl.Add(acPline.ObjectId)
                                        CheckForOverlappingConnections = True
                                        Exit Function
                                    End If
                                End If

                            End If
                        Next

                    Next
                End If

            Next

        End If
        Return CheckForOverlappingConnections
    End Function

    ''' <summary>
    ''' Returns True exactly when oStPt equals neither StPt nor EndPt. The four branches cover
    ''' inside the range (either direction), above both ends and below both ends. Example: (5, 0,
    ''' 10) gives True and (0, 0, 10) gives False.
    ''' </summary>
    Private Function CheckIfPointLiesOnLinesOverlapping(ByVal oStPt As Double, ByVal StPt As Double, ByVal EndPt As Double) As Boolean

        If ((oStPt > StPt And oStPt < EndPt)) Then
            CheckIfPointLiesOnLinesOverlapping = True
        ElseIf ((oStPt > StPt And oStPt > EndPt)) Then
            CheckIfPointLiesOnLinesOverlapping = True
        ElseIf ((oStPt < StPt And oStPt < EndPt)) Then
            CheckIfPointLiesOnLinesOverlapping = True
        ElseIf ((oStPt < StPt And oStPt > EndPt)) Then
            CheckIfPointLiesOnLinesOverlapping = True

        End If
        Return CheckIfPointLiesOnLinesOverlapping
    End Function

    ''' <summary>
    ''' True when either endpoint of the other segment (oStPt or oEndPt) lies strictly between StPt
    ''' and EndPt, in either order. Ends that only touch do not count. Example: (10, 20, 0, 10) is
    ''' False, because 10 equals an end and 20 lies outside.
    ''' </summary>
    Private Function CheckIfPointLiesOnLinesOverlappingNew(ByVal oStPt As Double, ByVal oEndPt As Double, ByVal StPt As Double, ByVal EndPt As Double) As Boolean

        If ((oStPt > StPt And oStPt < EndPt)) Then
            CheckIfPointLiesOnLinesOverlappingNew = True
        ElseIf ((oStPt < StPt And oStPt > EndPt)) Then
            CheckIfPointLiesOnLinesOverlappingNew = True
        ElseIf ((oEndPt > StPt And oEndPt < EndPt)) Then
            CheckIfPointLiesOnLinesOverlappingNew = True
        ElseIf ((oEndPt < StPt And oEndPt > EndPt)) Then
            CheckIfPointLiesOnLinesOverlappingNew = True
        End If
        Return CheckIfPointLiesOnLinesOverlappingNew
    End Function


    ''' <summary>
    ''' Runs over every valid symbol that is not a "none component" symbol and sorts it into
    ''' envelope, component or port checks. All of them fill the shared error dictionaries.
    ''' SymbolPortHandle is cleared first, but the error dictionaries are not cleared here.
    ''' </summary>
    Private Sub CheckForComponentAndPortErrors(ByVal drgSettig As Settings)
        Dim countPort As Integer = 0
        Dim cloCompNM As New Collection
        Dim ErrorItems As New Dictionary(Of String, String)

        EnvNamesCol = New Collection
        CompNamesCol = New Collection
        SymbolPortHandle.Clear()

        Dim PortCount As Integer
        Dim objComp As Object
        ' Set per drawing unit below, so the 0.5 initial value only matters for the imperial
        ' branch, which sets the same value.
        Dim chek_precision As Double = 0.5

        If (drgSettig.DrawingUnit = Settings.EnumUnitType.Imperial) Then
            chek_precision = 0.5
        Else
            chek_precision = 12.7
        End If

        ' A single OpenCloseTransaction covers the whole pass. An exception on one symbol is
        ' written to the command line and the loop goes on with the next symbol.
        Dim oTransAc As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction
        Try

            For Each oBlkRef As Entity In BlkRefCollection
                Try
                If oSymbolproperty.IsValidSymbol(oBlkRef) = True And oSymbolproperty.IsNoneComponentSymbol(oBlkRef) = False Then


                    ' objComp is late bound (Object with Option Strict Off), so ComponentType and
                    ' ModelData are resolved at run time on whatever AddComponent returns.
                    objComp = AddComponent(oBlkRef)

                    If objComp.ComponentType.ToUpper <> SymbolPortBlockName Then
                        'Components / Envelopes

                        Dim blkName As String = String.Empty
                        If oSymbolproperty.IsEnvelope(oBlkRef) Then
                            CheckForEnvelopeErrors(oTransAc, oBlkRef, objComp, EnvelopeErrorDict)
                        Else
                            ' Only ordinary components get alignment box data. Envelopes go
                            ' straight to their own checks.
                            AddAligmentBoxData(DirectCast(oBlkRef, BlockReference))
                            AddSymbolPortHandle(oTransAc, DirectCast(oBlkRef, BlockReference))
                            CheckForComponentErrors(oBlkRef, objComp)
                        End If

                    Else
                        'Ports 
                        If ChkPorts.Checked = True Then
                            AddSymbolPortHandle(oTransAc, DirectCast(oBlkRef, BlockReference))

                            ' An empty PortSize model value counts as a missing size.
                            If (objComp.ModelData.Item("PortSize").Value = "") Then
                                ' The Long handle value becomes its decimal string when used as a
                                ' key, the same form GetObjectIDFromHandle later parses with CLng.
                                If PortsErrorDict.ContainsKey(oBlkRef.ObjectId.Handle.Value) = False Then
                                    PortsErrorDict.Add(oBlkRef.ObjectId.Handle.Value, oResManager.GetString("PortSizeMissing"))
                                Else
                                    Dim orgval As String = PortsErrorDict.Item(oBlkRef.ObjectId.Handle.Value)
                                    ' Further errors for the same port are appended with a comma,
                                    ' so one grid row can list several problems.
                                    PortsErrorDict.Item(oBlkRef.ObjectId.Handle.Value) = orgval + "," + oResManager.GetString("PortSizeMissing")
                                End If

                            End If
                            Dim PortNM As String = oSymbolproperty.GetItemID(oBlkRef.ObjectId)
                            If PortNM = String.Empty Then
                                countPort = countPort + 1
                                If PortsErrorDict.ContainsKey(oBlkRef.ObjectId.Handle.Value) = False Then
                                    PortsErrorDict.Add(oBlkRef.ObjectId.Handle.Value, oResManager.GetString("PortNameMissing"))
                                Else
                                    Dim orgval As String = PortsErrorDict.Item(oBlkRef.ObjectId.Handle.Value)
                                    PortsErrorDict.Item(oBlkRef.ObjectId.Handle.Value) = orgval + "," + oResManager.GetString("PortNameMissing")
                                End If
                            Else
                                ' cloCompNM keeps every named port seen so far, repeats included.
                                ' The current name is added before the scan, so the match count is
                                ' at least 1. A count above 1 means an earlier port already uses
                                ' the name. Example: ports A, B, A flag only the third one.
                                cloCompNM.Add(PortNM)
                                Dim pos As Integer
                                PortCount = 0

                                ' Collection indexes start at 1. The scan visits every earlier
                                ' entry, so the third "A" reaches count 2 and then 3.
                                For pos = 1 To cloCompNM.Count
                                    If cloCompNM(pos) = PortNM Then
                                        Try
                                            PortCount = PortCount + 1
                                            If PortCount > 1 Then
                                                If PortsErrorDict.ContainsKey(oBlkRef.ObjectId.Handle.Value) = False Then
                                                    PortsErrorDict.Add(oBlkRef.ObjectId.Handle.Value, oResManager.GetString("DuplicatePortName"))
                                                Else
                                                    Dim orgval As String = PortsErrorDict.Item(oBlkRef.ObjectId.Handle.Value)
                                                    ' Prevents the duplicate text from being appended
                                                    ' twice when the count passes 1 more than once in
                                                    ' the same scan.
                                                    If orgval.Contains(oResManager.GetString("DuplicatePortName")) = False Then
                                                        PortsErrorDict.Item(oBlkRef.ObjectId.Handle.Value) = orgval + "," + oResManager.GetString("DuplicatePortName")
                                                    End If

                                                End If
                                            End If

                                        Catch ex As System.Exception
                                        End Try

                                    End If
                                Next
                            End If


                        End If

                    End If
                    objComp = Nothing
                End If
                Catch ex As System.Exception
                    oDoc.Editor.WriteMessage(ex.Message + vbLf)
                End Try

            Next

            CompNamesCol = Nothing
            EnvNamesCol = Nothing
            oTransAc.Commit()
        Catch
            oTransAc.Abort()
        Finally
            oTransAc.Dispose()

        End Try


    End Sub

    ''' <summary>
    ''' A block reference counts as stacked exactly when it carries extended data registered under
    ''' the "StackData" application name.
    ''' </summary>
    Private Function IsStack(ByVal oEntity As BlockReference) As Boolean

        Dim resbuff As ResultBuffer = oEntity.GetXDataForApplication("StackData")

        If resbuff Is Nothing Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Decides whether a stacked block is an open end. It reads the stack members' handles (code
    ''' 1000 strings) and the stack side (first code 1070 value) from StackData. It then orders the
    ''' members by coordinate and, if this block is the first or last, returns True when its port
    ''' does not touch the neighbouring block.
    ''' </summary>
    Private Function IsFirstOrLastStackedEntity(ByVal oEntity As BlockReference) As Boolean

        Dim IsFirstOrLast As Boolean = False

        Dim acTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction

        Try

            Dim Reserved, SelectedStackSide As Integer
            Dim i As Integer = 0

            Dim acStackBLkID As New ObjectIdCollection

            Dim StackXData As ResultBuffer = oEntity.GetXDataForApplication("StackData")
            If Not StackXData Is Nothing Then

                Dim oStackedData As ResultBufferEnumerator

                oStackedData = StackXData.GetEnumerator

                Do While oStackedData.MoveNext
                    Dim a As TypedValue = oStackedData.Current

                    If (a.TypeCode.ToString.Equals("1000")) Then
                        Dim ptHandleValue As Long = CLng(a.Value)
                        Dim blkID = oDoc.Database.GetObjectId(False, New Handle(ptHandleValue), Reserved)
                        acStackBLkID.Add(blkID)

                    End If

                    ' Only the first 1070 value sets the stack side. i stops any later 1070
                    ' entries from overwriting it.
                    If i = 0 Then
                        If (a.TypeCode.ToString.Equals("1070")) Then
                            SelectedStackSide = CInt(a.Value)
                            i = i + 1
                        End If
                    End If


                Loop

                Dim CoordinatesDict As New Dictionary(Of Double, BlockReference)

                For Each ObjID As ObjectId In acStackBLkID
                    Dim oBlkRef As BlockReference = DirectCast(acTrans.GetObject(ObjID, OpenMode.ForRead), BlockReference)
                    Dim pt As Point3d = oBlkRef.GeometryExtentsBestFit.MaxPoint
                    ' Sides 1 and 2 order the members by the Y of their extents' maximum point,
                    ' and sides 3 and 4 by X. A side outside 1–4 adds no entries. Each member must
                    ' have a distinct coordinate, because Dictionary.Add throws on a repeated key.
                    If SelectedStackSide = 1 Or SelectedStackSide = 2 Then
                        Dim Y_Coord As Double = pt.Y
                        CoordinatesDict.Add(Y_Coord, oBlkRef)
                    ElseIf SelectedStackSide = 3 Or SelectedStackSide = 4 Then
                        Dim X_Coord As Double = pt.X
                        CoordinatesDict.Add(X_Coord, oBlkRef)
                    End If


                Next

                Dim myList As List(Of Double) = CoordinatesDict.Keys.ToList

                ' After the ascending sort, myList(0) is the lowest member and the last item is
                ' the highest. A block in the middle of the stack matches neither end and returns
                ' False.
                myList.Sort()

                If CoordinatesDict(myList(0)) = oEntity Then

                    ' Tests the lowest member against its direct neighbour, myList(1). A connected
                    ' end is not open, so the result is inverted.
                    If IsFirstOrLastStackedSymbolConnected(acTrans, CoordinatesDict(myList(0)), CoordinatesDict(myList(1)), SelectedStackSide) = True Then
                        IsFirstOrLast = False
                    Else
                        IsFirstOrLast = True

                    End If


                ElseIf CoordinatesDict(myList(myList.Count - 1)) = oEntity Then

                    If IsFirstOrLastStackedSymbolConnected(acTrans, CoordinatesDict(myList(myList.Count - 1)), CoordinatesDict(myList(myList.Count - 2)), SelectedStackSide) = True Then
                        IsFirstOrLast = False
                    Else
                        IsFirstOrLast = True

                    End If

                End If

            End If
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()

        End Try
        Return IsFirstOrLast

    End Function

    ''' <summary>
    ''' Finds the first nested block named PORT in FirstEntity's definition and moves its position
    ''' into world coordinates with FirstEntity.BlockTransform. It returns True when that point lies
    ''' within 0.1 of SecondEntity's minimum or maximum extent on the stacking axis.
    ''' </summary>
    Private Function IsFirstOrLastStackedSymbolConnected(ByVal acTrans As Transaction, ByVal FirstEntity As BlockReference, ByVal SecondEntity As BlockReference, ByVal StackSide As Integer) As Boolean

        ' The document is locked for the duration of the reads made through acTrans.
        Using (oDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.Write Or Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.Read, "SchematicCheck", "SchematicCheck", False))
            Dim acSSet As SelectionSet

            Dim objects As IntPtr = New IntPtr(0)
            Dim Selobjects As IntPtr = New IntPtr(0)

            'to get the first entity port
            Dim btr As BlockTableRecord = acTrans.GetObject(FirstEntity.BlockTableRecord, OpenMode.ForRead)
            Dim Entity As BlockReference 'The entity to be searched
            For Each item In btr
                Dim Ent As DBObject = acTrans.GetObject(item, OpenMode.ForRead)
                If TypeOf (Ent) Is BlockReference Then
                    Dim blkEnt As BlockReference = DirectCast(Ent, BlockReference)
                    If (blkEnt.Name.ToUpper = SymbolPortBlockName) Then
                        Entity = blkEnt
                        Exit For
                    End If
                End If
            Next

            If Entity Is Nothing Then
                Return False
            End If

            'to get the second entity bounderies
            Dim MinMaxPt As Point3d = SecondEntity.GeometryExtentsBestFit.MaxPoint
            Dim MinMaxPt2 As Point3d = SecondEntity.GeometryExtentsBestFit.MinPoint

            ' Entity.Position is in block‑definition space. BlockTransform applies the insertion
            ' point, rotation and scale, giving the port's position in the drawing.
            Dim RotatedPoint As Point3d = Entity.Position.TransformBy(FirstEntity.BlockTransform)

            If StackSide = 1 Or StackSide = 2 Then

                'Add condition based on Stacking side

                If Math.Abs(RotatedPoint.Y - MinMaxPt.Y) < 0.1 Or Math.Abs(RotatedPoint.Y - MinMaxPt2.Y) < 0.1 Then
                    Return True
                End If

            ElseIf StackSide = 3 Or StackSide = 4 Then

                If Math.Abs(RotatedPoint.X - MinMaxPt.X) < 0.1 Or Math.Abs(RotatedPoint.X - MinMaxPt2.X) < 0.1 Then
                    Return True
                End If

            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Records every PORT block nested in blkRef's definition under a "port&amp;owner" handle key.
    ''' A stacked symbol contributes its ports only when it sits at an open end of the stack, and an
    ''' unstacked one always does. Keys already present are left as they are.
    ''' </summary>
    Private Sub AddSymbolPortHandle(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)

        'Condition to insert the port only when the entity is not Stacked or the entity is first or last among stacks
        Dim AddPort As Boolean = False

        ' The enumerator is taken before the stack test but is only walked when AddPort is True.
        Dim btr As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim enumBtr As BlockTableRecordEnumerator = btr.GetEnumerator()
        ' Check if the entity stacked or not
        'First or last entity in the stack
        If IsStack(blkRef) = True Then
            If IsFirstOrLastStackedEntity(blkRef) = True Then
                AddPort = True
            End If
        Else

            AddPort = True
        End If
        If AddPort = True Then
            Do While enumBtr.MoveNext()

                Dim Ent As DBObject = acTrans.GetObject(enumBtr.Current, OpenMode.ForRead)

                If TypeOf (Ent) Is BlockReference Then
                    Dim blkEnt As BlockReference = DirectCast(Ent, BlockReference)
                    If blkEnt.Name.ToUpper = SymbolPortBlockName Then
                        ' The nested port handle belongs to the shared definition. Adding the
                        ' owner's handle keeps two insertions of the same symbol from colliding on
                        ' one key.
                        If SymbolPortHandle.ContainsKey(blkEnt.ObjectId.Handle.Value.ToString + "&" + blkRef.ObjectId.Handle.Value.ToString) = False Then
                            SymbolPortHandle.Add(blkEnt.ObjectId.Handle.Value.ToString + "&" + blkRef.ObjectId.Handle.Value.ToString, blkRef.ObjectId)
                        End If
                    End If

                End If

            Loop

        End If
    End Sub

End Class
