Option Strict Off
#Region "Imports directives"
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports System.Math
Imports HyDrawCAD2024_Utility
Imports System.Xml.XPath
Imports System.IO
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Windows
Imports System.ComponentModel
Imports System.Object
Imports Autodesk.AutoCAD.ApplicationServices

#End Region
Namespace Global.HyDrawCAD_CommonFunction
Partial Public Class CCommand
    ''' <summary>
    ''' Registered application name used for stack extended data; each stored name must exist in the
    ''' drawing's RegAppTable before xdata can be attached under it.
    ''' </summary>
    Private Const StackXData As String = "StackData"

#Region "Command to create Process Stream Number"

#Region "Declaration"

    ''' <summary>
    ''' Name of the nested block that marks a connection port inside a symbol block.
    ''' </summary>
    Private Const SymbolPortBlockName As String = "PORT"
    Private Const SymbolPortNameTag As String = "PORT_NAME"
    Private Const EnvelopeXdataAppName As String = "VESTHyDrawEnv"
    Public Const StrEnvHandle As String = "HyDrawEnvHandle"
    Public Const DisplayEnvTextAppName As String = "HyDrawEnvText"
    Private Const strRootElement As String = "HyDrawEnveloope"
    Private Const strDisplayText As String = "DisplayText"
    ''' <summary>
    ''' Registered application name under which AddXdataToTerminator stores the symbol and port
    ''' handles on every terminator it places.
    ''' </summary>
    Private Const TerminatorXdataAppName As String = "HyDrawTerminator"

    ''' <summary>
    ''' Document that every command in this class works on; all transactions and locks are taken
    ''' against its database.
    ''' </summary>
    Private acDoc As Document
    Private WithEvents odb As Database
    Private oSymbolProperty As ObvaRia.SymbolProperty
    Private ObjsettingsUtility As Settings = Nothing
    Private Objutility As CUtility = Nothing
    Private ObjHyDrawUnits As HyDrawUnits = Nothing
    ''' <summary>
    ''' Status-bar panes that ShowStatusMessage hid, kept so HideStausMessage can make exactly those
    ''' panes visible again.
    ''' </summary>
    Private acPanesMadeInvisible As Collection
    ''' <summary>
    ''' Pane added by ShowStatusMessage; UpdateStausMessage and HideStausMessage act on this same
    ''' instance.
    ''' </summary>
    Private statusPane As Pane
    Private Shared acEnvColor As Color


#End Region

#Region "Constructors"

    ''' <summary>
    ''' Binds the commands to whatever document is active when the class is created, then loads that
    ''' document's settings and helpers.
    ''' </summary>
    Public Sub New()
        acDoc = Core.Application.DocumentManager.MdiActiveDocument
        oSymbolProperty = New ObvaRia.SymbolProperty(acDoc)
        ObjsettingsUtility = CUtility.ReadData(acDoc)
        Objutility = New CUtility
        ObjHyDrawUnits = New HyDrawUnits(acDoc, False)
    End Sub

    ''' <summary>
    ''' Same setup as the parameterless constructor, but for a given document, so work can target a
    ''' drawing other than the active one.
    ''' </summary>
    Public Sub New(ByVal Doc As Document)
        acDoc = Doc
        oSymbolProperty = New ObvaRia.SymbolProperty(acDoc)
        ObjsettingsUtility = CUtility.ReadData(acDoc)
        Objutility = New CUtility
        ObjHyDrawUnits = New HyDrawUnits(acDoc, False)
    End Sub

    ''' <summary>
    ''' Creates the localization resource manager on first use and returns the same instance on
    ''' every later call.
    ''' </summary>
    Private Function GetResManagerObject() As VestLocalization.ResManager
        If oResManager Is Nothing Then oResManager = New VestLocalization.ResManager
        Return oResManager
    End Function

#End Region

#Region "Status Bar"
    ''' <summary>
    ''' Swaps the whole status bar for a single message pane, so it must be paired with a later call
    ''' to HideStausMessage to restore the bar.
    ''' </summary>
    Sub ShowStatusMessage(ByVal Message As String)
        Try
            ' Make all panes but ours invisible
            acPanesMadeInvisible = New Collection
            ' Only panes that are currently visible are recorded, so panes that were already
            ' hidden stay hidden after the restore.
            For Each Pan As Pane In Application.StatusBar.Panes
                If Pan.Visible Then
                    acPanesMadeInvisible.Add(Pan)
                    Pan.Visible = False
                End If
            Next Pan

            ' Make a new pane
            statusPane = New Pane()

            '' Now with our pane...
            With statusPane
                .Enabled = True
                .Visible = True

                .Style = PaneStyles.Normal

                '' Display who we are. Later we can add images.
                .Text = Message

            End With

            ' Add the pane
            Application.StatusBar.Panes.Add(statusPane)
            ' Without this refresh the new pane and the hidden panes would not show their new
            ' state until the status bar next redraws.
            Application.StatusBar.Update()
        Catch ex As System.Exception
            MsgBox(ex.Message & GetResManagerObject.GetString("ShowStatusMessage"))
        End Try
    End Sub

    ''' <summary>
    ''' Undoes ShowStatusMessage by showing the recorded panes again and removing the message pane;
    ''' if ShowStatusMessage never ran, both fields are Nothing and nothing changes.
    ''' </summary>
    Sub HideStausMessage()
        Try

            ' First bring back the invisible ones
            If Not (acPanesMadeInvisible Is Nothing) Then
                For Each Pan As Pane In acPanesMadeInvisible
                    Pan.Visible = True
                Next
            End If


            ' Remove ours
            If Not (statusPane Is Nothing) Then
                Application.StatusBar.Panes.Remove(statusPane)
                Application.StatusBar.Update()
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message & GetResManagerObject.GetString("HideStausMessage"))
        End Try
    End Sub

    ''' <summary>
    ''' Needs ShowStatusMessage to have run first, because statusPane is Nothing until then and
    ''' setting its text would throw.
    ''' </summary>
    Sub UpdateStausMessage(ByVal NewMessage As String)
        statusPane.Text = NewMessage
        Application.StatusBar.Update()
    End Sub

#End Region

#End Region

#Region "Variable Declarion"
    Private oConnCompletedCollection As ObjectIdCollection
    Private mvarComponent As HyDrawSystem.Component
    Private oHydrwSystem As HyDrawSystem.HyDSystem = New HyDrawSystem.HyDSystem
    Private TopPortObjID As ObjectId
    Private LeftPortObjID As ObjectId
    Private ReferenceName As String
    Private DS As String
    Private SGP As String
    Private CT As String
    Private btrname As String
    Private Alignment As String
    Private NewLineHandle As String
    Private PrevEnvelopeLine As String = String.Empty
    Private CurrentEnvelopeLine As String = String.Empty
    Private Shared AlreadyMovedOrificeDisks As New ObjectIdCollection
    Private Shared StackMaxPoint As Point3d
    Private Shared StackMinPoint As Point3d
    Private Shared IsInsideDict As New Dictionary(Of String, Boolean)
    Public ErasedConn As List(Of Polyline)
    Private oResManager As VestLocalization.ResManager
#End Region
#Region "Get Connection Completted Collection"

    ''' <summary>
    ''' Returns the envelope lines in model space that lie within about half the object's size of
    ''' either corner of the given extents; only horizontal or vertical envelope lines can qualify.
    ''' </summary>
    Private Shared Function GetEnvelopeLinePassingThrough(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal Extents As Extents3d) As ObjectIdCollection
        Dim ObjIDSelect As New ObjectIdCollection

        ' The 1.1 factor adds ten percent of slack, e.g. extents from y 0 to 20 give (20 / 2) *
        ' 1.1 = 11.
        Dim HeightDiv2 As Double = ((Extents.MaxPoint.Y - Extents.MinPoint.Y) / 2) * 1.1
        Dim WidthDiv2 As Double = ((Extents.MaxPoint.X - Extents.MinPoint.X) / 2) * 1.1

        Try
            Dim acBlkTbl As BlockTable
            ' Everything is opened for read, so this search never changes the drawing.
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim acBtrObj As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
            While acBtrObj.MoveNext
                Dim TestObject As DBObject = acTrans.GetObject(acBtrObj.Current, OpenMode.ForRead)
                If TypeOf TestObject Is Line Then
                    Dim acLine As Line = TestObject
                    ' Lines that isEnvelopeLine does not accept are skipped.
                    If isEnvelopeLine(acTrans, acLine) Then
                        Dim Vector As Vector3d = acLine.StartPoint.GetVectorTo(acLine.EndPoint).GetNormal

                        ' The closest point is taken on the line as drawn (not extended), so a
                        ' line that stops short of the corner is measured to its nearer end, and
                        ' the distance includes both X and Y offsets.
                        Dim DistFromEnvLine As Double = Extents.MinPoint.DistanceTo(acLine.GetClosestPointTo(Extents.MinPoint, False))
                        ' A horizontal line is tested against half the height and a vertical one
                        ' against half the width; with extents (0,0)-(40,20), a horizontal line at
                        ' y = 10 running from x = -5 to 50 is 10 from the minimum corner, within
                        ' 11, so it is selected.
                        If Vector.IsParallelTo(Vector3d.XAxis) Then
                            If DistFromEnvLine <= HeightDiv2 Then ObjIDSelect.Add(acLine.ObjectId)
                        ElseIf Vector.IsParallelTo(Vector3d.YAxis) Then
                            If DistFromEnvLine <= WidthDiv2 Then ObjIDSelect.Add(acLine.ObjectId)
                        End If

                        ' The maximum corner is tried only when the minimum corner did not already
                        ' select the line, so no line id is added twice.
                        If Not ObjIDSelect.Contains(acLine.ObjectId) Then
                            DistFromEnvLine = Extents.MaxPoint.DistanceTo(acLine.GetClosestPointTo(Extents.MaxPoint, False))
                            If Vector.IsParallelTo(Vector3d.XAxis) Then
                                If DistFromEnvLine <= HeightDiv2 Then ObjIDSelect.Add(acLine.ObjectId)
                            ElseIf Vector.IsParallelTo(Vector3d.YAxis) Then
                                If DistFromEnvLine <= WidthDiv2 Then ObjIDSelect.Add(acLine.ObjectId)
                            End If
                        End If
                    End If
                End If
            End While
        Catch
        End Try
        Return ObjIDSelect
    End Function

#End Region

#Region "Insert Terminator"

    ''' <summary>
    ''' Runs as the Ter command and keeps asking for another port after each terminator is placed,
    ''' until selection returns False or an insertion throws.
    ''' </summary>
    <CommandMethod("Ter")>
    Public Sub InsertTermininator()

        Const TerminatorBlkName As String = "PortTerminator"

        If Objutility Is Nothing Then Objutility = New CUtility
        ' The terminator drawing must exist in the symbol library even when the block is already
        ' defined in this drawing, because the command stops here before looking at the block
        ' table.
        Dim TerminatorPath As String = Objutility.SymbolLibraryPath & "\Miscellaneous Symbols\dwg\" & "PortTerminator.dwg"
        If File.Exists(TerminatorPath) = False Then
            MsgBox(GetResManagerObject().GetString("TerminatorSymbolNotExistInLibrary"), , GetResManagerObject().GetString("InsertTerminator"))

            Exit Sub
        End If

        Dim Port As ObjectId = Nothing
        Dim Symbol As ObjectId = Nothing

        Dim IsContinue As Boolean = False

        While Not IsContinue
            Dim PortBlockRef As ObjectId = New ObjectId
            Dim AllowLeftPortSelaction As Boolean = False

            ' Symbol, Port, PortBlockRef and AllowLeftPortSelaction are read after this call, so
            ' the loop depends on the call setting them.
            If SelectSymbolPort(acDoc, Symbol, Port, GetResManagerObject.GetString("SelectSymbolPort"), False, oSymbolProperty, PortBlockRef, AllowLeftPortSelaction) = True Then
                If AllowLeftPortSelaction Then
                    ' In the left-port case a null reference ends the whole command, not just this
                    ' pass of the loop.
                    If PortBlockRef.IsNull Then Return
                End If

                Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim acDocLock As DocumentLock = acDoc.LockDocument
                Try
                    Dim acBlkTbl As BlockTable

                    acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRec As BlockTableRecord
                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim TerminatorBlkID As ObjectId
                    ' The PortTerminator definition is reused when present; otherwise the library
                    ' drawing is read into a side database, inserted as a block and renamed, so
                    ' later insertions find it by name and skip the file read.
                    If acBlkTbl.Has(TerminatorBlkName) Then
                        Dim acBlkTblRcd As BlockTableRecord
                        acBlkTblRcd = acTrans.GetObject(acBlkTbl(TerminatorBlkName), OpenMode.ForRead)
                        TerminatorBlkID = acBlkTblRcd.Id
                    Else
                        Dim acDB As Database
                        acDB = New Database(False, True)
                        Try
                            acDB.ReadDwgFile(TerminatorPath, FileShare.Read, True, "")

                            TerminatorBlkID = acDoc.Database.Insert("", acDB, True)
                        Finally
                            acDB.Dispose()
                        End Try
                        Dim acBlkTblRcd As BlockTableRecord
                        acBlkTblRcd = acTrans.GetObject(TerminatorBlkID, OpenMode.ForWrite)
                        acBlkTblRcd.Name = TerminatorBlkName
                        acBlkTblRcd.Dispose()
                    End If


                    Dim PortBlockRefEntity As BlockReference = acTrans.GetObject(Port, OpenMode.ForRead)
                    Dim SymbolBlockRefEntity As BlockReference = acTrans.GetObject(Symbol, OpenMode.ForWrite)
                    ' The port's position is in the symbol's block coordinates, so it is
                    ' transformed by the symbol's transform; e.g. an unrotated, unscaled symbol at
                    ' (100,50) with its port at (5,0) puts the terminator at (105,50).
                    Dim PortPos As Point3d = PortBlockRefEntity.Position.TransformBy(SymbolBlockRefEntity.BlockTransform)

                    Dim BlkRef As BlockReference

                    If AllowLeftPortSelaction Then
                        Dim LeftBlockReference As BlockReference = acTrans.GetObject(PortBlockRef, OpenMode.ForWrite)
                        ' For a left port the point is transformed a second time, by the selected
                        ' reference's own transform.
                        Dim PortPosLeft As Point3d = PortPos.TransformBy(LeftBlockReference.BlockTransform)
                        BlkRef = New BlockReference(PortPosLeft, TerminatorBlkID)
                    Else
                        BlkRef = New BlockReference(PortPos, TerminatorBlkID)
                    End If

                    If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = CUtility.ReadData(acDoc)
                    Dim strUnits As Settings = ObjsettingsUtility
                    Dim DefaultScaleFactor As Double = 1.0
                    ' Imperial drawings get a uniform scale of 0.03937; all other unit settings keep
                    ' 1.0.
                    If strUnits.DrawingUnit = Settings.EnumUnitType.Imperial Then
                        DefaultScaleFactor = 0.03937
                    End If

                    BlkRef.ScaleFactors = New Scale3d(DefaultScaleFactor)

                    DefaultScaleFactor = 0.0

                    Dim Rotation As Double = GetTerminatorRotation(PortPos, SymbolBlockRefEntity, PortBlockRefEntity)
                    ' GetTerminatorRotation returns degrees while Rotation takes radians, so 90
                    ' becomes PI / 2.
                    BlkRef.Rotation = (Rotation * PI) / 180.0

                    acBlkTblRec.AppendEntity(BlkRef)
                    acTrans.AddNewlyCreatedDBObject(BlkRef, True)

                    ' Handle.Value is a Long, and with Option Strict Off it is turned into the
                    ' String parameters, so both handles are stored as decimal text.
                    Call AddXdataToTerminator(acTrans, BlkRef, SymbolBlockRefEntity.Handle.Value, PortBlockRefEntity.Handle.Value)

                    'Set Symbol XData
                    PortBlockRefEntity.UpgradeOpen()
                    Dim TerminatorRegTable As RegAppTable = acTrans.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForRead)
                    Dim TerminatorAppName As String = "TerminatorHandle"
                    ' An xdata application name must be registered in the RegAppTable before any
                    ' object can carry xdata under it, so the name is added once when missing.
                    If TerminatorRegTable.Has(TerminatorAppName) = False Then
                        TerminatorRegTable.UpgradeOpen()
                        Dim TerminatorRegAppTblRec As New RegAppTableRecord
                        TerminatorRegAppTblRec.Name = TerminatorAppName
                        TerminatorRegTable.Add(TerminatorRegAppTblRec)
                        acTrans.AddNewlyCreatedDBObject(TerminatorRegAppTblRec, True)
                    End If
                    Dim acResultBufTerm As New ResultBuffer
                    acResultBufTerm.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, TerminatorAppName))
                    acResultBufTerm.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, BlkRef.Handle.Value))

                    ' This writes the terminator's handle onto the port, so together with the
                    ' terminator's own xdata the port and terminator point at each other.
                    PortBlockRefEntity.XData = acResultBufTerm
                    PortBlockRefEntity.DowngradeOpen()

                    ' Marks the symbol's graphics as changed so it is redrawn with the new
                    ' terminator when the transaction commits.
                    SymbolBlockRefEntity.RecordGraphicsModified(True)
                    SymbolBlockRefEntity.DowngradeOpen()

                    acTrans.Commit()

                Catch ex As System.Exception
                    ' Any failure undoes this insertion and sets the flag that ends the loop, so
                    ' no further ports are asked for.
                    acTrans.Abort()
                    IsContinue = True
                    MsgBox(ex.Message, , GetResManagerObject().GetString("InsertTerminator"))
                Finally
                    acDocLock.Dispose()
                    acTrans.Dispose()
                End Try
            Else
                IsContinue = True
            End If
        End While

    End Sub

    ''' <summary>
    ''' Places a terminator without user input, at the port of the given symbol whose handle is
    ''' passed in; it runs once and does not loop.
    ''' </summary>
    Public Sub InsertTermininator(ByVal SymbolObjID As ObjectId, ByVal PortHandle As String)

        Const TerminatorBlkName As String = "PortTerminator"

        If Objutility Is Nothing Then Objutility = New CUtility
        Dim TerminatorPath As String = Objutility.SymbolLibraryPath & "\Miscellaneous Symbols\dwg\" & "PortTerminator.dwg"
        ' A missing library file stops the insertion before any transaction starts.
        If File.Exists(TerminatorPath) = False Then
            MsgBox(GetResManagerObject().GetString("TerminatorSymbolNotExistInLibrary"), , GetResManagerObject().GetString("InsertTerminator"))

            Exit Sub
        End If

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acDoc.LockDocument
        Try
            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim TerminatorBlkID As ObjectId
            If acBlkTbl.Has(TerminatorBlkName) Then
                Dim acBlkTblRcd As BlockTableRecord
                acBlkTblRcd = acTrans.GetObject(acBlkTbl(TerminatorBlkName), OpenMode.ForRead)
                TerminatorBlkID = acBlkTblRcd.Id
            Else
                Dim acDB As Database
                acDB = New Database(False, True)
                Try
                    acDB.ReadDwgFile(TerminatorPath, FileShare.Read, True, "")

                    TerminatorBlkID = acDoc.Database.Insert("", acDB, True)
                Finally
                    acDB.Dispose()
                End Try
                Dim acBlkTblRcd As BlockTableRecord
                acBlkTblRcd = acTrans.GetObject(TerminatorBlkID, OpenMode.ForWrite)
                acBlkTblRcd.Name = TerminatorBlkName
                acBlkTblRcd.Dispose()
            End If


            Dim SymbolBlkRefEntity As BlockReference = acTrans.GetObject(SymbolObjID, OpenMode.ForWrite)

            ' GetPortObjId locates the port block within the symbol by the handle passed in.
            Dim PortObjID As ObjectId = GetPortObjId(acTrans, SymbolBlkRefEntity, PortHandle)
            Dim PortBlockRef As BlockReference = acTrans.GetObject(PortObjID, OpenMode.ForRead)
            Dim PortPos As Point3d = PortBlockRef.Position.TransformBy(SymbolBlkRefEntity.BlockTransform)

            Dim BlkRef As BlockReference = New BlockReference(PortPos, TerminatorBlkID)
            ' Here the terminator copies the symbol's scale instead of using the unit-based factor
            ' of the command version.
            BlkRef.ScaleFactors = SymbolBlkRefEntity.ScaleFactors

            Dim Rotation As Double = GetTerminatorRotation(PortPos, SymbolBlkRefEntity, PortBlockRef)
            BlkRef.Rotation = (Rotation * PI) / 180.0

            acBlkTblRec.AppendEntity(BlkRef)
            acTrans.AddNewlyCreatedDBObject(BlkRef, True)

            ' Only the terminator gets link xdata in this version; the port's TerminatorHandle
            ' xdata is not written here.
            Call AddXdataToTerminator(acTrans, BlkRef, SymbolBlkRefEntity.Handle.Value, PortBlockRef.Handle.Value)

            acTrans.Commit()

        Catch ex As System.Exception
            ' Any exception aborts the whole insertion, and no message is shown.
            acTrans.Abort()
        Finally
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Tags a terminator with the handles of its symbol and port, as ASCII-encoded XML held in a
    ''' single binary chunk under TerminatorXdataAppName.
    ''' </summary>
    Public Sub AddXdataToTerminator(ByVal acTrans As Transaction, TerminBlkRef As BlockReference, ByVal SymbolHandle As String, ByVal PortHandle As String)
        Try

            ' The table is opened for write up front so the application name can be registered
            ' here when it is missing.
            Dim TerminatorRegTable As RegAppTable = acTrans.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForWrite)
            If TerminatorRegTable.Has(TerminatorXdataAppName) = False Then
                Dim TerminatorRegAppTblRec As New RegAppTableRecord
                TerminatorRegAppTblRec.Name = TerminatorXdataAppName
                TerminatorRegTable.Add(TerminatorRegAppTblRec)
                acTrans.AddNewlyCreatedDBObject(TerminatorRegAppTblRec, True)
            End If

            ' The stored text has the form of a TerminatorInfo root with SymbolHandle and
            ' PortHandle children, so a reader must decode the bytes as ASCII and parse the XML.
            Dim doc As XDocument = New XDocument()
            Dim root As XElement = New XElement("TerminatorInfo")
            Dim info As XElement = New XElement("SymbolHandle", SymbolHandle)
            root.Add(info)
            info = New XElement("PortHandle", PortHandle)
            root.Add(info)
            doc.Add(root)
            Dim PortXDocumentContent As String = doc.ToString()

            Dim acTypValAr As ResultBuffer = New ResultBuffer()
            acTypValAr.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, TerminatorXdataAppName))

            Dim encoding As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
            acTypValAr.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, encoding.GetBytes(PortXDocumentContent)))
            ' Setting XData replaces any earlier HyDrawTerminator xdata on this terminator.
            TerminBlkRef.XData = acTypValAr
        Catch ex As System.Exception

        End Try
    End Sub

#End Region

End Class
End Namespace
