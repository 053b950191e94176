Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Text
Imports Autodesk.AutoCAD.Colors
Imports ObvaRia.SymbolProperty
Imports HyDrawCAD2024_Utility.CUtility
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml

''' <summary>
''' Builds and checks net lists for the hydraulic drawing held in acDoc. CreateNetList works nets
''' out from the geometry: it walks connection lines outward from each unvisited line and records
''' the symbol ports at their ends. ReadNetList rebuilds nets from the net names already stored in
''' symbol and line xdata. Both fill the shared fields varSymbols, oConnections, mvarNetLists and
''' the bounding-box collections. SaveNetInfoInDrawing, AssignNetPressureToEntities and
''' CheckforUnconnectedNetList therefore only work after one of them has run on the same instance.
''' Faults are reported either as a CreateNetException or as error-dot blocks placed in model space.
''' </summary>
Public Class CNetList

    ''' <summary>
    ''' Error codes carried by CreateNetException. In this class MissingItemID is also used for
    ''' duplicate item IDs. UnconnectedConnector is also used for a selection without connection
    ''' lines and for a port reached by more than one line.
    ''' </summary>
    Public Enum NetListErrorID

        ''' <summary>
        ''' One of the items in the symbol for which ID is missing also is not included in the part list. 
        ''' </summary>
        MissingItemID = 1

        ''' <summary>
        ''' The ports are not connected to proper ports of the same component. 
        ''' </summary>
        ComponentPortNotConnected = 2

        ''' <summary>
        ''' The connection line is not connected to valid point, to start or to other elements or components. 
        ''' </summary>
        UnconnectedConnector = 3

        ''' <summary>
        ''' Visio application is not running
        ''' </summary>
        VisioApplicationNotSet = 4

    End Enum


    ''' <summary>
    ''' World-axis bounding box of one placed symbol, taken from GeometryExtentsBestFit, together
    ''' with the identity needed to match it back to net elements. ShapeHandle holds
    ''' Handle.ToString, the same hexadecimal form that net elements carry in ComponentHandle, so
    ''' the two can be compared as strings.
    ''' </summary>
    Private Structure AlignmentBoxData
        Public XMax As Double
        Public YMax As Double
        Public XMin As Double
        Public YMin As Double
        Public ShapeHandle As String
        Public ComponentType As String
        ''' <summary>
        ''' Falls back to ComponentType when the symbol has no type group, so the slip-in tests that
        ''' look for "Insert" or "Cover" also see the plain type.
        ''' </summary>
        Public ComponentGroup As String
        Public ItemID As String

    End Structure

    ''' <summary>
    ''' Shared across every CNetList instance. The document recorded by ShowNetList is the one named
    ''' in the "already open" message, even when another drawing is active. ReadNetList always
    ''' overwrites it with the active document; CreateNetList only fetches it when it or oEditor is
    ''' still Nothing.
    ''' </summary>
    Public Shared acDoc As Document

    'Declare private variables

    Private acCurDb As Database

    ''' <summary>
    ''' Nets built by the current CreateNetList or ReadNetList call; both replace it with a fresh
    ''' NetLists before filling it. In the create path the nets are keyed "NET-n". In the read path
    ''' they are keyed by the net name stored in the drawing.
    ''' </summary>
    Private mvarNetLists As NetLists
    ''' <summary>
    ''' Block references from the selection, without erased objects or jumping references, filled by
    ''' PopulateShapes. It is a 1-based Visual Basic Collection, which is why the index loops over
    ''' it run from 1 to Count.
    ''' </summary>
    Private varSymbols As VB.Collection

    ''' <summary>
    ''' Bounding boxes of all selected symbols except ports, envelopes and connector symbols.
    ''' IsPointOnShapeBoundingBox reads it, so StoreBoundingBoxdata must fill it before any port
    ''' check runs.
    ''' </summary>
    Private SymbolBoundingBoxColl As VB.Collection
    ''' <summary>
    ''' Subset of SymbolBoundingBoxColl whose component group names an insert or a cover.
    ''' SetSlipinCartridgeDisplayName searches only this subset when pairing the two halves of a
    ''' slip-in cartridge.
    ''' </summary>
    Private SpliInCartridgeBoundingBoxData As VB.Collection
    ''' <summary>
    ''' Number of the net being filled by ScanConnector and AddNet; both build the key "NET-" &amp;
    ''' count from it. ScanConnectorAndAssignNet raises it once per connection line not yet visited,
    ''' and CreateNetList resets it to zero.
    ''' </summary>
    Private count As Integer = 0

    ''' <summary>
    ''' Xdata application name under which net data is stored. Symbols receive their port list as
    ''' XML split into binary chunks; connection polylines receive one ASCII string holding the net
    ''' name. ReadNetInfoData tells the two formats apart by entity type.
    ''' </summary>
    Private Const AppName As String = "HyDrawNetInfo"
    ''' <summary>
    ''' Symbol helper used for item IDs, component types and design properties. The caller supplies
    ''' it, or it is created for acDoc at the start of CreateNetList and ReadDrawing, and every
    ''' later step depends on it.
    ''' </summary>
    Private oSymbolproperty As ObvaRia.SymbolProperty
    Dim oEditor As Editor
    'variables used for checking Connection line connectivity
    Private PointisEqTol As Tolerance
    'tollerence for geting an entity
    Private Const SelWinWidth As Double = 0.0025
    ''' <summary>
    ''' Distance under which a port is treated as sitting on an ISOPORTTERMINATOR of its own symbol
    ''' in CheckSymbolPortConnection; such ports are exempt from the connection check.
    ''' </summary>
    Private Const ZeroLengthTol As Double = 0.001
    'For moving Text and Line Grips
    Private ConRad As Double
    ''' <summary>
    ''' Set when the net list dialog is shown. While it is True, ShowNetList refuses to open a
    ''' second dialog in any document.
    ''' </summary>
    Public Shared isinitialize As Boolean = False
    'Declare for reading Connections
    Private oConnections As HyDrawCAD_Connections.Connections

    ''' <summary>
    ''' Handle values of the connection lines already visited by ScanConnector. The recursive walk
    ''' checks this collection before doing anything else, which is what stops it looping on lines
    ''' that join each other in a ring. It is created in the constructor and emptied at the start
    ''' of every CreateNetList call.
    ''' </summary>
    Private oProcessedConn As VB.Collection
    ''' <summary>
    ''' Cache of every entity in the drawing that carries HyDrawTerminator xdata. A SelectAll fills
    ''' it the first time a port is not matched by a connection line, and all later port checks of
    ''' this instance reuse it.
    ''' </summary>
    Private TerminatorsID As ObjectIdCollection
    Dim oResManager As New VestLocalization.ResManager
    Dim ProcessedSymForIntNameCheck As New ObjectIdCollection
    ''' <summary>
    '''Defining command
    ''' </summary>
    <CommandMethod("NetList")>
    Public Sub ShowNetList()
        ' Only one net list dialog may exist at a time; the shared isinitialize flag and acDoc
        ' track it.
        If (isinitialize = True) Then
            MsgBox("NetList is open in " + acDoc.Name + " please close that first. ", MsgBoxStyle.OkOnly, oResManager.GetString("NetList"))
        Else
            ' The command works on whichever drawing is active when it runs. Its document,
            ' database and editor go into the fields used by all later steps of this instance.
            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            acCurDb = acDoc.Database
            oEditor = acDoc.Editor
            'Checking for license
            Dim lic As HyDrawCAD2024_LicenseCheck.CLicenseCheck
            lic = New HyDrawCAD2024_LicenseCheck.CLicenseCheck
            Dim ExpryDate As String = String.Empty
            Dim bLicense As Boolean
            ' Returns without opening the dialog when the license check fails. The expiry date
            ' returned through ExpryDate is not used here.
            bLicense = lic.CheckLicenseOnCommandRun(ExpryDate)
            lic = Nothing
            If bLicense = False Then Exit Sub
            FShowNetList.SetResourceManager(oResManager)
            Dim oFShownetList As New FShowNetList

            'start a net list dialog
            Dim PrepareinfoFlag As Boolean = oFShownetList.PrepareNetInfo()
            ' The flag is set and the dialog shown only when PrepareNetInfo reports success.
            ' Otherwise nothing stays open, and another NetList command can run.
            If PrepareinfoFlag Then
                'show net list
                isinitialize = True
                ' ShowModelessDialog returns at once and leaves the dialog open while work
                ' continues in the drawing.
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oFShownetList)
            End If

            ' Releases only the local reference; the modeless dialog stays open.
            oFShownetList = Nothing
        End If
    End Sub

#Region "Contruction/Destruction"
    ''' <summary>
    ''' Creates the point tolerance and the visited-line collection. CreateNetList empties
    ''' oProcessedConn at the start of each call.
    ''' </summary>
    Sub New()
        PointisEqTol = New Tolerance(0.01, 0.01)
        oProcessedConn = New Collection
    End Sub

#End Region
    ''' <summary>
    ''' Check whether symbol is connected.
    ''' </summary>
    ''' <remarks>
    ''' Returns boolean 
    ''' </remarks>


    Public Function IsSymbolConnected(ByVal ObjId As ObjectId) As Boolean
        ' Scans every connection line read by the last CreateNetList or ReadNetList. A symbol
        ' counts as connected when a line lists its id among its To or From ids, or names it as
        ' the symbol at either end. oConnections must already be filled before this is called.
        For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
            If oConn.ToConnectsId.Contains(ObjId) Then Return True
            If oConn.FromConnectsId.Contains(ObjId) Then Return True
            If oConn.isEndContsToSymbol Then If oConn.EndConnectedToSymbolID = ObjId Then Return True
            If oConn.isStartContsToSymbol Then If oConn.StartConnectedToSymbolID = ObjId Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Check whether Symbol Port is Connected.
    ''' </summary>
    ''' <remarks>
    ''' Returns boolean 
    ''' </remarks>
    Public Function IsSymbolPortConnected(ByVal SymbolBlk As BlockReference, ByVal PortBlockRef As BlockReference) As Boolean

        ' Two tests decide the result. The first looks for a connection line whose start or end is
        ' recorded against exactly this symbol and port. Failing that, it looks for a terminator
        ' block in the drawing whose geometry crosses a small circle drawn at the port's world
        ' position. Any exception aborts the transaction and returns whatever was found before it.
        Dim RetValue As Boolean = False
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try

            Dim pointcoll As New Point3dCollection
            Dim num As IntPtr

            ' The port reference lives inside the symbol's block definition, so its Position is in
            ' definition coordinates. Transforming it by the symbol's BlockTransform gives the
            ' world point where lines and terminators are drawn.
            Dim pt As Point3d = PortBlockRef.Position.TransformBy(SymbolBlk.BlockTransform)
            ' Circle of radius 0.01 drawing units around the port. It is built in memory only and
            ' serves as the probe for the terminator intersection test.
            Dim acCirc As New Circle(pt, Vector3d.ZAxis, 0.01)

            For Each Conn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
                ' Both the port id and the owning symbol id must match. The port entity belongs to
                ' the block definition, so the same port id appears inside every placed symbol of
                ' that block.
                If Conn.EndConnectedToPortID.Equals(PortBlockRef.ObjectId) And Conn.EndConnectedToSymbolID.Equals(SymbolBlk.ObjectId) Then
                    RetValue = True
                    Exit For
                End If

                If Conn.StartConnectedToPortID.Equals(PortBlockRef.ObjectId) And Conn.StartConnectedToSymbolID.Equals(SymbolBlk.ObjectId) Then
                    RetValue = True
                    Exit For
                End If
            Next

            If RetValue = False Then

                ' Terminators are collected only once per instance. Later calls reuse these ids
                ' even if terminators were added or erased since.
                If (TerminatorsID Is Nothing) Then
                    TerminatorsID = New ObjectIdCollection

                    Dim acTypValAr(0) As TypedValue
                    acTypValAr.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "HyDrawTerminator"), 0)
                    Dim acSelFtr As New SelectionFilter(acTypValAr)
                    Dim acSSPrompt As PromptSelectionResult = acDoc.Editor.SelectAll(acSelFtr)

                    'If selection attempt was successful 
                    'get the collection of objects selected
                    Dim acSSet As SelectionSet = acSSPrompt.Value

                    If Not acSSet Is Nothing Then
                        For Each oId As ObjectId In acSSet.GetObjectIds
                            TerminatorsID.Add(oId)
                        Next
                    End If

                End If

                For Each ID As ObjectId In TerminatorsID

                    ' Open the object in read mode
                    Dim acBlkRef As BlockReference = acTrans.GetObject(ID, OpenMode.ForRead)

                    ' Check to see if intersection exists 
                    acBlkRef.IntersectWith(acCirc, Intersect.OnBothOperands, pointcoll, num, num)

                    If pointcoll.Count > 0 Then
                        RetValue = True
                        Exit For
                    End If
                Next
            End If

            acTrans.Commit()

        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return RetValue

    End Function

    ''' <summary>
    ''' Function for generating the net list 
    ''' </summary>
    ''' <param name="objectIdColl">Object ids of the selected objects to be used to generate net list</param>
    ''' <returns>Netlists for the selected objects</returns>
    Public Function ReadNetList(ByVal objectIdColl As ObjectIdCollection, Optional ByVal objSettingsutility As HyDrawCAD2024_Utility.Settings = Nothing, Optional ByVal oinsertsym As ObvaRia.SymbolProperty = Nothing, Optional ByVal objConnections As HyDrawCAD_Connections.Connections = Nothing) As NetLists
        ' Rebuilds nets from data already stored in the drawing instead of tracing lines. Stored
        ' symbol port lists and line net names are grouped by name and slip-in display names are
        ' set. Each net is then checked for having been split, and every line for having a stored
        ' name. Settings, the symbol helper and the connections may be passed in so they are not
        ' read again.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        'Read the settings data
        If objSettingsutility Is Nothing Then objSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)

        ' ConRad is set from the drawing unit: 0.254 for metric drawings, 0.01 otherwise.
        Dim tmpdrawingunit As HyDrawCAD2024_Utility.Settings.EnumUnitType = objSettingsutility.DrawingUnit
        'Radius for moving name dimension
        If tmpdrawingunit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Metric Then ConRad = 0.254 Else ConRad = 0.01

        mvarNetLists = New NetLists

        If objConnections Is Nothing Then
            oConnections = New HyDrawCAD_Connections.Connections(acDoc)
        Else
            oConnections = objConnections
        End If

        ' Connection geometry for the selection is read first, because ReadNetInfoFromDrawing
        ' looks up lines and port connections through oConnections.
        oConnections.ReadConnections(objectIdColl)

        ReadDrawing(objectIdColl, oinsertsym)

        ' A selection with no symbols returns an empty result rather than an error. Symbols with
        ' no connection line at all raise UnconnectedConnector.
        If varSymbols.Count = 0 Then Return mvarNetLists
        If oConnections.Connections.Count = 0 Then
            Throw New CreateNetException(oResManager.GetString("NoHyDrawConnectionSelected"), CNetList.NetListErrorID.UnconnectedConnector)
        End If

        ' ReadNetInfoFromDrawing needs both varSymbols and oConnections, so it follows
        ' ReadDrawing. ProcessForSlipInCartridgeCoverAndInsert then rewrites display IDs using the
        ' slip-in boxes that ReadDrawing stored.
        ReadNetInfoFromDrawing()
        ProcessForSlipInCartridgeCoverAndInsert()

        'To check any change in drawing
        CheckForBrockenNetError(mvarNetLists)

        'Second check
        If mvarNetLists.Count > 0 Then
            Dim Netnamestr As String = String.Empty
            ' CheckForallConnections returns an empty string as soon as it meets a line with no
            ' stored net name, and sets Netnamestr to the name of a line joined to it. The message
            ' asks for a recreate, and that neighbouring net is flagged. Example: a new line drawn
            ' onto a line stored as "NET-2" gives Netnamestr "NET-2", so that net gets ErrorInNet.
            Dim ToolTipStr As String = CheckForallConnections(Netnamestr)
            If ToolTipStr = "" Then
                MsgBox(oResManager.GetString("NetInformationHasChangedForOneOrMoreConnectionLinesClickOnRecreateButtonInTheCreateNetListWindowToRegenerateTheNetList"), MsgBoxStyle.OkOnly, oResManager.GetString("NetList"))
                If Netnamestr IsNot String.Empty Then
                    mvarNetLists.Item(Netnamestr).ErrorInNet = True
                End If
            End If
        End If
        Return mvarNetLists
    End Function
    ''' <summary>
    ''' Used to Check for all Connection line for any Changes
    ''' </summary>
    ''' <returns>Connectionline ID if isconnected to existing net name</returns>
    ''' <param name="oNetName">net name of connectionline cotains connections.</param>
    Public Function CheckForallConnections(ByRef oNetName As String) As String
        ' Walks all lines and reads each stored net name, stopping at the first line without one.
        ' For that line it collects every reachable line; the walk starts with the line itself, so
        ' the name comes from the next reachable line and goes back through oNetName, and an empty
        ' string is returned. When every line has a name, the last name read is returned, so a
        ' non-empty result means all lines were named.
        Dim NetInfoStr As String = String.Empty
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
                Dim acPoly As Polyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
                NetInfoStr = ReadNetInfoData(acPoly)
                If NetInfoStr = "" Then
                    Dim ConnectedLines As New ObjectIdCollection
                    GetConnectedLines(oConn, ConnectedLines)
                    If ConnectedLines.Count > 0 Then
                        If oConn.ObjectId.Equals(ConnectedLines(0)) Then
                            If ConnectedLines.Count > 1 And ConnectedLines(0) <> Nothing Then
                                oNetName = GetConnectorNetName(acTrans, ConnectedLines(1))
                            End If
                        Else
                            oNetName = GetConnectorNetName(acTrans, ConnectedLines(0))
                        End If

                    End If
                    ' The early return leaves the transaction uncommitted. Disposing it in Finally
                    ' aborts it, and nothing was written.
                    Return "" 'If net of any connector deleted the symbols will be connected to connector which in same net 
                End If
            Next

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return NetInfoStr
    End Function

#Region "CreateNetList"
    ''' <summary>
    ''' Function for generating the net list 
    ''' </summary>
    ''' <param name="objectIdColl">Object ids of the selected objects to be used to generate net list</param>
    ''' <returns>Netlists for the selected objects</returns>
    Public Function CreateNetList(objectIdColl As ObjectIdCollection, Optional ByVal objSymbolproperty As ObvaRia.SymbolProperty = Nothing, Optional ByVal oSettings As HyDrawCAD2024_Utility.Settings = Nothing, Optional ByVal objConnections As HyDrawCAD_Connections.Connections = Nothing) As NetLists
        ' Full rebuild from the geometry, and the order matters. Previous error dots are erased
        ' first so that only this run's dots remain. Connections and symbols are then read,
        ' and duplicate port connections and item IDs are checked, either of which throws. Only
        ' then are lines walked into nets. StoreBoundingBoxdata must precede
        ' CheckSymbolsConnection, and PopulateSlipinAlignBoxData must precede the final
        ' display-name step.
        count = 0
        oProcessedConn.Clear()
        mvarNetLists = New NetLists
        SymbolBoundingBoxColl = New VB.Collection
        ' The document is fetched only when it or the editor is missing, so an instance keeps
        ' working on the drawing it was first used with.
        If (acDoc Is Nothing) Or (oEditor Is Nothing) Then
            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oEditor = acDoc.Editor
        End If

        'Read the settings data
        If objSymbolproperty Is Nothing Then
            oSymbolproperty = New ObvaRia.SymbolProperty(acDoc)
        Else
            oSymbolproperty = objSymbolproperty
        End If
        'Read the settings data
        If oSettings Is Nothing Then oSettings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)

        If objConnections Is Nothing Then
            oConnections = New HyDrawCAD_Connections.Connections(acDoc)
        Else
            oConnections = objConnections
        End If

        oConnections.ReadConnections(objectIdColl)
        If oSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Metric Then ConRad = 0.254 Else ConRad = 0.01
        oSettings = Nothing

        ' Erases the previous run's markers before any new dot is placed.
        DeleteErrorDots()

        PopulateShapes(objectIdColl)

        If varSymbols.Count = 0 Then Return mvarNetLists
        If oConnections.Connections.Count = 0 Then
            Throw New CreateNetException(oResManager.GetString("NoHyDrawConnectionSelected"), CNetList.NetListErrorID.UnconnectedConnector)
        End If

        ' Runs before nets are built, so two lines landing on one port stop the whole run with an
        ' exception naming the ports.
        CheckFormultipleConnectioninOnePort()
        StoreBoundingBoxdata()
        PopulateSlipinAlignBoxData()
        ' Throws when a part-list symbol lacks an item ID or two symbols share one, so nets are
        ' only built when item IDs are complete and unique.
        CheckForItemID()

        ScanConnectorAndAssignNet()
        ' By now each new NET-n has its OldName, taken from the names stored on its lines or,
        ' failing that, on its symbol ports, ready for UpdateNetNameWithOldName.
        mvarNetLists.UpdateNetNameWithOldName()
        ' Any exception from the per-symbol port checks is discarded so that the net list is still
        ' returned; dots placed before the failure remain.
        Try
            CheckSymbolsConnection()
        Catch
        End Try

        CheckForUnconnectedConnectionLines()
        CombineNetListFor2BPort()
        ProcessForSlipInCartridgeCoverAndInsert()
        Return mvarNetLists
    End Function

    ''' <summary>
    ''' Merges nets that meet at the same slip-in cartridge port, scanning them from last to first.
    ''' Each port entry of the comma-separated NetListString is cut at "(". The first time an entry
    ''' is seen on an insert or cover element, it is recorded with its net index. When a
    ''' later-scanned net holds an entry already recorded, its elements move to the net that carries
    ''' that entry, and the scanned net is removed. The method calls itself until a pass merges
    ''' nothing or one net is left.
    ''' </summary>
    Private Sub CombineNetListFor2BPort()

        Dim PortNamePortInternalNameDic As New Dictionary(Of String, Integer)
        Dim IsNetCombined As Boolean = False
        Dim PortsStrArry() As String
        Dim objNet, preNet As NetList
        Dim PortNameInternalNameStrArry() As String
        Dim IsDeleted As Boolean = False
        Dim flg As Boolean
        Dim NameList As Generic.List(Of String)

        ' Descending order means that removing the net at netIndex - 1 never shifts the nets still
        ' to be visited.
        For netIndex = mvarNetLists.Count To 1 Step -1

            objNet = New NetList
            objNet = mvarNetLists.Item(netIndex - 1)

            Dim Delimeter As Char = ","
            PortsStrArry = objNet.NetListString.Split(Delimeter)
            Dim oldportstrindex As Int16 = -1
            Dim DistNetnameindx As Integer = -1

            For Each oelement As NetElement In objNet
                ' oldportstrindex advances only for elements that are not lightweight polylines.
                ' The code relies on NetListString listing its entries in that same order.
                If oelement.ObjectID.ObjectClass.DxfName.ToUpperInvariant.Equals("LWPOLYLINE") Then Continue For

                oldportstrindex += 1

                If oelement.PortName = "" Then Continue For

                ' Entry for this element. For example, " V1-B(2)" becomes "V1-B" after Trim and
                ' RemoveBrackets.
                Dim PortNameInternalNameStrstr As String = PortsStrArry(oldportstrindex).Trim

                RemoveBrackets(PortNameInternalNameStrstr)

                ' The entry was recorded by a net scanned earlier, so the two nets share this port
                ' and are combined.
                If PortNamePortInternalNameDic.ContainsKey(PortNameInternalNameStrstr) Then
                    Dim objNetcol As New VB.Collection

                    For Each obj As NetList In mvarNetLists
                        objNetcol.Add(obj)
                    Next

                    flg = False
                    ' The destination is the highest-indexed net whose string contains the same
                    ' cut entry; only its index is kept.
                    For netind = objNetcol.Count To 1 Step -1
                        Dim tmpstr() As String = objNetcol(netind).NetListString.Split(Delimeter)

                        For portindex = 0 To tmpstr.Length - 1
                            Dim PortNameInternalNameStr As String = tmpstr(portindex).Trim
                            RemoveBrackets(PortNameInternalNameStr)
                            If PortNameInternalNameStrstr.Trim = PortNameInternalNameStr Then
                                DistNetnameindx = netind - 1
                                flg = True
                                Exit For
                            End If
                        Next
                        If flg Then Exit For
                    Next
                    For idx As Integer = objNet.Count - 1 To 0 Step -1
                        Dim oElt As NetElement = objNet.Item(idx)
                        Dim PortNameInternalNameStr As String = oElt.DisplayID & "-" & oElt.PortName

                        ' Elements whose DisplayID and PortName are both empty go to the front of
                        ' the destination net. Elements of other ports are appended unless the
                        ' destination string already lists them. Their entries are recorded so
                        ' that nets visited later can join through them too.
                        If PortNameInternalNameStr.Trim.Equals("-") Then
                            mvarNetLists.Item(DistNetnameindx).AddElementAt(0, oElt)
                        ElseIf (Not PortNameInternalNameStr.Trim.Equals(PortNameInternalNameStrstr)) Then
                            preNet = New NetList
                            preNet = mvarNetLists.Item(DistNetnameindx)
                            Dim tmppaportnamestr() As String = preNet.NetListString.Split(Delimeter)
                            Dim alradyExist As Boolean = False

                            For pa As Integer = 0 To tmppaportnamestr.Length - 1
                                If PortNameInternalNameStr.Trim.Equals(tmppaportnamestr(pa).Trim) Then
                                    alradyExist = True
                                End If
                            Next

                            If alradyExist = False Then mvarNetLists.Item(DistNetnameindx).AddElement(oElt)

                            If Not PortNamePortInternalNameDic.ContainsKey(PortNameInternalNameStr.Trim) Then PortNamePortInternalNameDic.Add(PortNameInternalNameStr.Trim, netIndex - 1)
                        End If

                    Next

                    ' The scanned net is deleted only when its elements went to a different net.
                    ' The element loop ends after one merge, because the net's contents have
                    ' changed.
                    If Not (DistNetnameindx = netIndex - 1) Then
                        IsNetCombined = True
                        mvarNetLists.RemoveAt(netIndex - 1)
                    End If

                    Exit For

                Else
                    ' Only insert and cover elements register their entry, so only slip-in
                    ' cartridge ports can link two nets.
                    If Not PortNamePortInternalNameDic.ContainsKey(PortNameInternalNameStrstr) Then
                        If oelement.ComponentTypeGroup.Trim.Equals("SlipinCartridgeInsert") Or IsSlipInCoverSymbol(oelement.ComponentTypeGroup.Trim) Then
                            PortNamePortInternalNameDic.Add(PortNameInternalNameStrstr.Trim, netIndex - 1)
                        End If
                    End If
                End If
            Next
        Next

        ' Another full pass follows any merge, since a merged net may now share a port with a net
        ' visited earlier.
        If (IsNetCombined = True And mvarNetLists.Count > 1) Then
            CombineNetListFor2BPort()
        End If
        NameList = New Generic.List(Of String)
        ' Second check over nets whose first element is an insert. If the same cut entry appears
        ' twice among them, the merge runs again. NameList is not cleared between nets, so repeats
        ' are found across nets and not only within one.
        For netIndex = mvarNetLists.Count To 1 Step -1

            If mvarNetLists.Item(netIndex - 1).Item(0).ComponentTypeGroup.Trim = "SlipinCartridgeInsert" Then

                objNet = New NetList
                objNet = mvarNetLists.Item(netIndex - 1)

                Dim Delimeter As Char = ","
                PortsStrArry = objNet.NetListString.Split(Delimeter)
                Dim oldportstrindex As Int16 = -1
                Dim DistNetnameindx As Integer = -1

                For Each oelement As NetElement In objNet

                    If oelement.PortName = "" Then Continue For

                    oldportstrindex += 1

                    Dim PortNameInternalNameStrstr As String = PortsStrArry(oldportstrindex).Trim

                    RemoveBrackets(PortNameInternalNameStrstr)
                    If NameList.Contains(PortNameInternalNameStrstr) Then
                        CombineNetListFor2BPort()
                    End If
                    NameList.Add(PortNameInternalNameStrstr)
                Next

            End If
        Next

    End Sub
    ''' <summary>
    ''' Cuts the string in place at its first "(". "P-B(2)" becomes "P-B", a string without "(" is
    ''' left unchanged, and one starting with "(" becomes empty.
    ''' </summary>
    Private Sub RemoveBrackets(ByRef tempstr As String)
        Dim wordStr As String = String.Empty
        Dim index As Integer = 0
        Dim bchar As Char = "("
        If tempstr.Length > 0 Then
            For wordindex = 0 To tempstr.Length - 1
                Dim character As Char = tempstr(wordindex)
                If bchar = character Then
                    tempstr = tempstr.Substring(0, wordindex)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Ports of ordinary symbols are checked one by one. Port symbols go through
    ''' CheckExternalPortConnection, which tests only one chosen port. Both place error dots but
    ''' never throw.
    ''' </summary>
    Private Sub CheckSymbolsConnection()
        Dim count As Integer = varSymbols.Count
        For i = 1 To count
            If oSymbolproperty.IsPortSymbol(varSymbols(i)) = False Then
                CheckSymbolPortConnection(varSymbols(i))
            Else
                CheckExternalPortConnection(varSymbols(i))
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Builds a key "symbolHandle&amp;portHandle" from the numeric handle values for every line end
    ''' that lands on a symbol. A key seen a second time means two lines share one port. Example:
    ''' two lines both ending on symbol handle 419 at port 432 give "419&amp;432" twice. That key
    ''' goes into OveerLapPts, and the run stops with the item ID and port name listed.
    ''' </summary>
    Private Sub CheckFormultipleConnectioninOnePort()
        Dim Pointscoll As VB.Collection = New Collection
        Dim OveerLapPts As VB.Collection = New Collection
        For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
            Dim strstring As String
            If oConn.isStartContsToSymbol Then
                strstring = oConn.StartConnectedToSymbolID.Handle.Value & "&" & oConn.StartConnectedToPortID.Handle.Value
                ' Visual Basic Collection.Contains checks keys, so each string is also added as
                ' its own key.
                If Not Pointscoll.Contains(strstring) Then
                    Pointscoll.Add(strstring, strstring)
                Else
                    If Not OveerLapPts.Contains(strstring) Then OveerLapPts.Add(strstring, strstring)
                End If
            End If

            If oConn.isEndContsToSymbol Then
                strstring = oConn.EndConnectedToSymbolID.Handle.Value & "&" & oConn.EndConnectedToPortID.Handle.Value
                If Not Pointscoll.Contains(strstring) Then
                    Pointscoll.Add(strstring, strstring)
                Else
                    If Not OveerLapPts.Contains(strstring) Then OveerLapPts.Add(strstring, strstring)
                End If
            End If
        Next
        If OveerLapPts.Count > 0 Then

            ' The keys are turned back into "ItemID-PortName" text for the message; both branches
            ' below throw the same exception.
            Dim DuplicateConn As String = GetSymbolPortName(OveerLapPts)
            If OveerLapPts.Count = 1 Then
                Throw New CreateNetException(oResManager.GetString("MultipleConnectionsFoundForTheFollowingPortsInTheDrawing") & vbNewLine & DuplicateConn, CNetList.NetListErrorID.UnconnectedConnector)
            End If
            If OveerLapPts.Count > 1 Then
                Throw New CreateNetException(oResManager.GetString("MultipleConnectionsFoundForTheFollowingPortsInTheDrawing") & vbNewLine & DuplicateConn, CNetList.NetListErrorID.UnconnectedConnector)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Splits each key at "&amp;" into symbol and port handle values and joins the results as
    ''' "ItemID-PortName" separated by " , ", for example "V1-P , V2-T".
    ''' </summary>
    Private Function GetSymbolPortName(DuplicateConnectionsCol As VB.Collection) As String
        GetSymbolPortName = String.Empty
        Dim Delimeter() As String
        For setindx As Integer = 1 To DuplicateConnectionsCol.Count
            Delimeter = DuplicateConnectionsCol(setindx).ToString.Split("&")
            If Not Delimeter Is Nothing Then
                Dim LoopItmIDstr, PortNameStr As String
                LoopItmIDstr = GetItmID(Delimeter(0))
                PortNameStr = GetPortName(Delimeter(1))
                If setindx > 1 Then
                    GetSymbolPortName += " , " & LoopItmIDstr & "-" & PortNameStr
                Else
                    GetSymbolPortName += LoopItmIDstr & "-" & PortNameStr
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Resolves the handle value text to an entity and returns its PORT_NAME attribute; any failure
    ''' returns an empty string. The transaction is only read from and is never committed.
    ''' </summary>
    Private Function GetPortName(SymbloHandle As String) As String
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim oEntity As Entity = GetEntityFromHandle(SymbloHandle)
            Return GetPortName(acTrans, oEntity.ObjectId)
        Catch
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Resolves the handle value text to a symbol and returns its item ID; any failure returns an
    ''' empty string.
    ''' </summary>
    Private Function GetItmID(SymbloHandle As String) As String
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim oEntity As Entity = GetEntityFromHandle(SymbloHandle)
            Return oSymbolproperty.GetItemID(oEntity.ObjectId)
        Catch
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Looks only at valid component symbols that are included in the part list. Missing IDs are
    ''' counted, and each duplicated ID is collected once. Missing IDs are reported before
    ''' duplicates. Duplicates are listed as "A", "A and B" or "A, B and C" with the localized word
    ''' for "and". Returns True when neither check throws.
    ''' </summary>
    Private Function CheckForItemID() As Boolean
        Dim MissingItemID As Integer = 0
        Dim IDColl As VB.Collection = New Collection
        Dim DupColl As VB.Collection = New Collection
        For Each oEntity As Entity In varSymbols
            If oSymbolproperty.IsValidSymbol(oEntity) And Not oSymbolproperty.IsNoneComponentSymbol(oEntity) And oSymbolproperty.IsIncludedinPartList(oEntity) Then
                Dim ItemID As String = oSymbolproperty.GetItemID(oEntity.ObjectId)
                If ItemID = String.Empty Then
                    If oSymbolproperty.IsIncludedinPartList(oEntity) Then MissingItemID = MissingItemID + 1
                Else
                    IDColl.Add(ItemID)
                    Dim count As Integer = 0
                    ' Counts how often ItemID occurs in IDColl after adding it; a second
                    ' occurrence means an earlier symbol used it. Example: IDs V1, V2, V1 give
                    ' count 2 at the third symbol, so DupColl gets V1.
                    For Ctr = 1 To IDColl.Count
                        If IDColl(Ctr) = ItemID Then
                            Try
                                count = count + 1
                                If count > 1 Then
                                    If Not DupColl.Contains(ItemID) Then DupColl.Add(ItemID, ItemID)
                                End If
                            Catch ex As System.Exception
                            End Try
                        End If
                    Next
                End If
            End If
        Next
        If MissingItemID = 1 Then
            Throw New CreateNetException(oResManager.GetString("ItemIDIsMissingInOneSymbol"), CNetList.NetListErrorID.MissingItemID)
        End If
        If MissingItemID > 1 Then
            Throw New CreateNetException(oResManager.GetString("ItemIDIsMissingIn") & MissingItemID & " " & oResManager.GetString("Symbols"), CNetList.NetListErrorID.MissingItemID)
        End If
        If DupColl.Count > 0 Then
            Dim DupItemID As String = String.Empty
            For Ctr = 1 To DupColl.Count
                If Ctr = 1 Then
                    DupItemID = DupColl(Ctr)
                ElseIf Ctr = DupColl.Count Then
                    DupItemID &= " " & oResManager.GetString("And") & " " & DupColl(Ctr)
                Else
                    DupItemID &= ", " & DupColl(Ctr)
                End If
            Next
            Throw New CreateNetException(oResManager.GetString("ItemID") & " " & DupItemID & " " & oResManager.GetString("IsUsedForMultipleSymbols"), CNetList.NetListErrorID.MissingItemID)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Puts an error dot on every line end that is attached neither to another line nor to a
    ''' symbol, at the polyline's start or end point. Each dot is inserted through its own nested
    ''' transaction and document lock while this read transaction is open.
    ''' </summary>
    Private Sub CheckForUnconnectedConnectionLines()
        Dim UnconnectedConnLines As Integer

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
                If oConn.isStartContsToConnection = False Then
                    If oConn.isStartContsToSymbol = False Then
                        Dim acPoly As Polyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
                        InsertErrorDot(acPoly.StartPoint)
                    End If
                End If
                If oConn.isEndContsToConnection = False Then
                    If oConn.isEndContsToSymbol = False Then
                        Dim acPoly As Polyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
                        InsertErrorDot(acPoly.EndPoint)
                    End If
                End If
                If Not (oConn.isStartContsToConnection OrElse oConn.isStartContsToSymbol) OrElse Not (oConn.isEndContsToConnection OrElse oConn.isEndContsToSymbol) Then UnconnectedConnLines += 1
            Next
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

        If UnconnectedConnLines = 1 Then
            Throw New CreateNetException(oResManager.GetString("ThereIsOneUnconnectedConnectionLine"), CNetList.NetListErrorID.UnconnectedConnector)
        End If
        If UnconnectedConnLines > 1 Then
            Throw New CreateNetException(oResManager.GetString("ThereAre") & " " & UnconnectedConnLines & " " & oResManager.GetString("UnconnectedConnectionLines"), CNetList.NetListErrorID.UnconnectedConnector)
        End If
    End Sub

    ''' <summary>
    ''' Erases every error-dot block reference in model space. A single failure aborts the
    ''' transaction and leaves all dots as they were. The document
    ''' lock allows writing when the call comes from outside a command, such as from a modeless
    ''' dialog.
    ''' </summary>
    Private Sub DeleteErrorDots()
        Dim acBlkTbl As BlockTable
        Dim acBlkTblRec As BlockTableRecord

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim oEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            While oEnum.MoveNext = True
                Dim acEnt As Entity = acTrans.GetObject(oEnum.Current, OpenMode.ForRead)
                If TypeOf (acEnt) Is BlockReference AndAlso CType(acEnt, BlockReference).Name = "HyDrawNetListErrorDot" Then
                    acEnt.UpgradeOpen()
                    acEnt.Erase()
                End If
                acEnt = Nothing
            End While

            acTrans.Commit()

        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try
        ' Redraws so that the erased dots disappear from the screen at once.
        oEditor.UpdateScreen()
    End Sub

    ''' <summary>
    ''' This function will check for SlipInCartridgeInsert symbol
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsSlipInInsertSymbol(ComponentTypeGroup As String) As Boolean
        ' Any group name containing "Insert" counts, and the test is case-sensitive: "ValveInsert"
        ' returns True and "valveinsert" returns False.
        If ComponentTypeGroup = "SlipinCartridgeInsert" Or ComponentTypeGroup.Contains("Insert") Then Return True
        Return False
    End Function
    ''' <summary>
    ''' This function will check for SlipInCartridgeCover symbol
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsSlipInCoverSymbol(ComponentTypeGroup As String) As Boolean
        ' Any group name containing "Cover" counts, and the test is case-sensitive in the same way
        ' as the insert test.
        If ComponentTypeGroup = "SlipinCartridgeCover" Or ComponentTypeGroup.Contains("Cover") Then Return True
        Return False
    End Function
    ''' <summary>
    ''' This function will populate only SlipincartridgeInsert and SlipInCartridgeCover symbol
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulateSlipinAlignBoxData()
        ' Must run after StoreBoundingBoxdata. The subset collection is replaced on every call.
        SpliInCartridgeBoundingBoxData = New VB.Collection
        For Each obj As AlignmentBoxData In SymbolBoundingBoxColl
            If IsSlipInInsertSymbol(obj.ComponentGroup) = True Or IsSlipInCoverSymbol(obj.ComponentGroup) = True Then
                SpliInCartridgeBoundingBoxData.Add(obj)
            End If

        Next
    End Sub
    ''' <summary>
    ''' Ports, envelopes and connector symbols get no box. They can therefore neither be paired as
    ''' slip-in parts nor make a port count as touching another symbol.
    ''' </summary>
    Private Sub StoreBoundingBoxdata()
        For Each oEntity As Entity In varSymbols
            If oSymbolproperty.IsValidSymbol(oEntity) Then
                If oSymbolproperty.IsPortSymbol(oEntity) = False And oSymbolproperty.IsEnvelope(oEntity) = False And oSymbolproperty.IsHyDrawConnector(oEntity) = False Then
                    AddAligmentBoxData(oEntity)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Records one symbol's box, handle, item ID and type for the overlap and outline tests. It
    ''' receives the entities of varSymbols, which holds only block references.
    ''' </summary>
    Private Sub AddAligmentBoxData(ByVal oEntity As BlockReference)
        Dim angle As Double = oEntity.Rotation
        If angle = 0 Then
        Else
            angle = Math.PI / angle
        End If
        ' The extents are aligned to the world axes, so a rotated symbol gets the axis-aligned box
        ' that encloses it.
        Dim Bextent As Extents3d = oEntity.GeometryExtentsBestFit
        Dim MaxPoint As Point3d = Bextent.MaxPoint
        Dim MinPoint As Point3d = Bextent.MinPoint
        Dim boxwidth As Double = MaxPoint.X - MinPoint.X
        Dim boxheight As Double = MaxPoint.Y - MinPoint.Y
        Dim AlignBoxData As AlignmentBoxData
        AlignBoxData = AlignBoxData
        AlignBoxData.XMax = MaxPoint.X
        AlignBoxData.XMin = MinPoint.X
        AlignBoxData.YMax = MaxPoint.Y
        AlignBoxData.YMin = MinPoint.Y
        AlignBoxData.ShapeHandle = oEntity.ObjectId.Handle.ToString
        AlignBoxData.ItemID = oSymbolproperty.GetItemID(oEntity.ObjectId)
        AlignBoxData.ComponentType = oSymbolproperty.GetComponentType(oEntity)
        AlignBoxData.ComponentGroup = oSymbolproperty.GetComponentTypeGroup(oEntity)
        If AlignBoxData.ComponentGroup = String.Empty Then
            AlignBoxData.ComponentGroup = AlignBoxData.ComponentType
        End If
        SymbolBoundingBoxColl.Add(AlignBoxData)
        ' The structure was copied into the collection when it was added, so clearing the local
        ' copy leaves the stored box unchanged.
        AlignBoxData = Nothing
    End Sub

    ''' <summary>
    ''' Runs after the nets are complete. Every slip-in element in every net gets a combined display
    ''' ID.
    ''' </summary>
    Private Sub ProcessForSlipInCartridgeCoverAndInsert()
        For netindex = 0 To mvarNetLists.Count - 1
            Dim objNet As NetList = mvarNetLists.Item(netindex)
            For Each oelement As NetElement In objNet
                If oelement.IsSlipInCartridgeSymbol Then
                    Call SetSlipinCartridgeDisplayName(oelement, SpliInCartridgeBoundingBoxData)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Finds the element's own box by handle. Among the overlapping slip-in boxes it picks the
    ''' nearest partner of the other kind, measured between lower-left corners; partners 1000 units
    ''' or more away are ignored. The result is written as "insertID&amp;coverID" in both cases.
    ''' Example: insert C1 overlapping cover K1 gives "C1&amp;K1" on both elements.
    ''' </summary>
    Private Sub SetSlipinCartridgeDisplayName(ByRef NetElt As NetElement, SpliInCartridgeBoundingBoxData As VB.Collection)
        'Call this procedure if NetElt is having either SlipInCartridgeInsert or SlipInCartridgeCover 
        Dim SlipInCartridgeInsertBoxData As New AlignmentBoxData()
        ' If no box has this handle, the default structure stays, with zero coordinates and a
        ' Nothing ItemID.
        For Each obj As AlignmentBoxData In SpliInCartridgeBoundingBoxData
            If obj.ShapeHandle = NetElt.ComponentHandle Then
                SlipInCartridgeInsertBoxData = obj
                Exit For
            End If
        Next
        Dim DisName As String = NetElt.DisplayID
        Dim SymInsertionPt As New Point2d(SlipInCartridgeInsertBoxData.XMin, SlipInCartridgeInsertBoxData.YMin)
        Dim Distance As Double = 1000

        Dim objVector As New Vector2d
        Dim ClosestAlgBoxData As New AlignmentBoxData()
        Dim IntObjOverLapColl As New VB.Collection
        Dim IsInsertOverlapping As Boolean = False

        For Each obj As AlignmentBoxData In SpliInCartridgeBoundingBoxData
            If obj.ShapeHandle <> NetElt.ComponentHandle Then
                If AlignmentBoxOvelaps(SlipInCartridgeInsertBoxData, obj) Then
                    'for SLIPIN Cartidge Insert
                    If IsSlipInInsertSymbol(SlipInCartridgeInsertBoxData.ComponentGroup) Then
                        IsInsertOverlapping = True
                        If IsSlipInCoverSymbol(obj.ComponentGroup) Then
                            Dim SlipInCartridgeCoverPt As New Point2d(obj.XMin, obj.YMin)
                            objVector = SymInsertionPt.GetVectorTo(SlipInCartridgeCoverPt)
                            If objVector.Length < Distance Then
                                Distance = objVector.Length
                                ClosestAlgBoxData = obj
                            End If
                        End If
                    ElseIf IsSlipInCoverSymbol(SlipInCartridgeInsertBoxData.ComponentGroup) Then
                        'for SLIPIN Cartidge Cover
                        If IsSlipInInsertSymbol(obj.ComponentGroup) Then
                            Dim SlipInCartridgeInsertPt As New Point2d(obj.XMin, obj.YMin)
                            objVector = SymInsertionPt.GetVectorTo(SlipInCartridgeInsertPt)
                            If objVector.Length < Distance Then
                                Distance = objVector.Length
                                ClosestAlgBoxData = obj
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' An insert's ID is rewritten whenever it overlaps any slip-in box, even one that is not a
        ' cover; the partner part is then empty, as in "C1&". A cover's ID is rewritten only when
        ' an insert was found.
        If IsInsertOverlapping Then
            NetElt.DisplayID = SlipInCartridgeInsertBoxData.ItemID & "&" & ClosestAlgBoxData.ItemID
        Else
            If (ClosestAlgBoxData.ItemID IsNot Nothing) Then
                NetElt.DisplayID = ClosestAlgBoxData.ItemID & "&" & SlipInCartridgeInsertBoxData.ItemID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds each box as a closed four-vertex polyline held in memory and never added to the
    ''' database. Returns whether their outlines cross or touch. A box lying wholly inside the other
    ''' has no outline crossing: (2,2)-(4,4) inside (0,0)-(10,10) returns False.
    ''' </summary>
    Private Function AlignmentBoxOvelaps(AlBoxData1 As AlignmentBoxData, AlBoxData2 As AlignmentBoxData) As Boolean
        Dim RetValue As Boolean = False
        Dim MyPolyline1 As New Polyline()
        MyPolyline1.AddVertexAt(0, New Point2d(AlBoxData1.XMin, AlBoxData1.YMin), 0.0, 0.0, 0.0)
        MyPolyline1.AddVertexAt(1, New Point2d(AlBoxData1.XMax, AlBoxData1.YMin), 0.0, 0.0, 0.0)
        MyPolyline1.AddVertexAt(2, New Point2d(AlBoxData1.XMax, AlBoxData1.YMax), 0.0, 0.0, 0.0)
        MyPolyline1.AddVertexAt(3, New Point2d(AlBoxData1.XMin, AlBoxData1.YMax), 0.0, 0.0, 0.0)
        MyPolyline1.Closed = True ' Close the polyline
        Dim MyPolyline2 As New Polyline()
        MyPolyline2.AddVertexAt(0, New Point2d(AlBoxData2.XMin, AlBoxData2.YMin), 0.0, 0.0, 0.0)
        MyPolyline2.AddVertexAt(1, New Point2d(AlBoxData2.XMax, AlBoxData2.YMin), 0.0, 0.0, 0.0)
        MyPolyline2.AddVertexAt(2, New Point2d(AlBoxData2.XMax, AlBoxData2.YMax), 0.0, 0.0, 0.0)
        MyPolyline2.AddVertexAt(3, New Point2d(AlBoxData2.XMin, AlBoxData2.YMax), 0.0, 0.0, 0.0)
        MyPolyline2.Closed = True ' Close the polyline

        Dim PtCollection As New Point3dCollection
        Dim num As IntPtr
        num = IntPtr.Zero
        MyPolyline1.IntersectWith(MyPolyline2, Intersect.OnBothOperands, PtCollection, num, num)
        If PtCollection.Count > 0 Then RetValue = True

        Return RetValue
    End Function

    ''' <summary>
    ''' True when the symbol's stored port list has an entry for NetName whose PortName equals the
    ''' port's PORT_NAME attribute, ignoring case. For orifice discs any PORT_NAME attribute
    ''' matches. Net names are compared with case, and stored data that does not parse as XML gives
    ''' False.
    ''' </summary>
    Private Function GetEntityNetName(ByVal acTrans As Transaction, oEntityid As ObjectId, NetName As String, oPortid As ObjectId) As Boolean
        Dim oSymEntity As Entity = acTrans.GetObject(oEntityid, OpenMode.ForRead)
        Dim IsOrifice As Boolean = False

        If oSymbolproperty.ISOrificeDisc(oEntityid) Then IsOrifice = True
        Dim NetInfoStr As String = ReadNetInfoData(oSymEntity)
        Dim ConNetName As String = String.Empty
        If NetInfoStr <> String.Empty Then
            Dim xmldoc As New XmlDocument
            Try
                xmldoc.LoadXml(NetInfoStr)
            Catch ex As System.Exception
                Return False
            End Try

            If xmldoc.ChildNodes.Count > 0 Then
                For Each oXmlNode As XmlNode In xmldoc.ChildNodes.Item(0).ChildNodes
                    Dim oNetElt As New NetElement()
                    ConNetName = oXmlNode.Attributes.GetNamedItem("NetName").InnerText
                    If NetName = ConNetName Then
                        Dim PortBlkRef As BlockReference = acTrans.GetObject(oPortid, OpenMode.ForRead)
                        Dim PortNameColl As New VB.Collection
                        Dim AttColl As AttributeCollection = PortBlkRef.AttributeCollection
                        For Each attId As ObjectId In AttColl
                            Dim AttRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)
                            If AttRef.Tag.ToUpperInvariant = "PORT_NAME" Then
                                If IsOrifice Then
                                    Return True
                                ElseIf AttRef.TextString.ToUpperInvariant = oXmlNode.Attributes.GetNamedItem("PortName").InnerText.ToUpperInvariant Then
                                    Return True
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        End If
        Return False

    End Function
    ''' <summary>
    ''' For a polyline this is the stored net name; for a symbol it is the whole stored XML. The
    ''' result is empty when the entity has no data under AppName.
    ''' </summary>
    Private Function GetConnectorNetName(ByVal acTrans As Transaction, oConnid As ObjectId) As String
        Dim oConnEntity As Entity = acTrans.GetObject(oConnid, OpenMode.ForRead)
        Dim NetInfoStr As String = ReadNetInfoData(oConnEntity)
        oConnEntity.Dispose()
        Return NetInfoStr
    End Function

#Region "GetConnectors"

    ''' <summary>
    ''' Each line not yet visited starts a new net number. ScanConnector marks every line reachable
    ''' from it, so later lines of the same network are skipped. Example: L1 joined to L2 and a
    ''' separate L3 give NET-1 holding L1, L2 and their end ports, and NET-2 holding L3 and its
    ''' ports.
    ''' </summary>
    Private Sub ScanConnectorAndAssignNet()
        For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
            If Not oProcessedConn.Contains(oConn.ObjectId.Handle.Value) Then
                count += 1
                ScanConnector(oConn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first walk of one network of lines. The line is marked visited first so that rings
    ''' end. Ends attached to lines are followed, ends on symbols go to AddNet, and the lines listed
    ''' in the To and From ids are walked as well. The line itself is added last, so port elements
    ''' found deeper come before it. Each call opens its own nested transaction, and an exception
    ''' aborts only that level.
    ''' </summary>
    Private Sub ScanConnector(ByVal oConn As HyDrawCAD_Connections.Connection)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            If Not oProcessedConn.Contains(oConn.ObjectId.Handle.Value) Then
                oProcessedConn.Add(oConn.ObjectId, oConn.ObjectId.Handle.Value)
            Else
                Exit Sub
            End If
            Dim oNextConnID As ObjectId

            '---------------------get net info from extended data
            Dim NetName As String = GetConnectorNetName(acTrans, oConn.ObjectId)

            If oConn.isStartContsToConnection = True Then
                oNextConnID = oConn.StartConnectedToConnectionID
                ScanConnector(oConnections.Item(oNextConnID))
            ElseIf oConn.isStartContsToSymbol = True Then
                AddNet(acTrans, oConn, True)
            End If

            If oConn.isEndContsToConnection = True Then
                oNextConnID = oConn.EndConnectedToConnectionID
                ScanConnector(oConnections.Item(oNextConnID))
            ElseIf oConn.isEndContsToSymbol = True Then
                AddNet(acTrans, oConn, False)
            End If

            Dim ToConnectColl As ObjectIdCollection = oConn.ToConnectsId
            Dim FrmConnectColl As ObjectIdCollection = oConn.FromConnectsId

            If ToConnectColl.Count > 0 Then
                For i As Integer = 0 To ToConnectColl.Count - 1
                    ScanConnector(oConnections.Item(ToConnectColl.Item(i)))
                Next
            End If

            If FrmConnectColl.Count > 0 Then
                For i As Integer = 0 To FrmConnectColl.Count - 1
                    ScanConnector(oConnections.Item(FrmConnectColl.Item(i)))
                Next
            End If

            Dim oElt As New NetElement()
            With oElt
                .ItemID = ""
                .PortID = 0
                .PortName = ""
                .PortInternalName = ""
                .ObjectID = oConn.ObjectId
                .ComponentHandle = oConn.ObjectId.Handle.ToString
                .IsConnectorElement = True
            End With

            ' OldName is filled only while it is empty, so the first line or port that supplies a
            ' non-empty name fixes it.
            If Not mvarNetLists.Item("NET-" & count) Is Nothing Then
                mvarNetLists.Item("NET-" & count).AddElement(oElt)
                If mvarNetLists.Item("NET-" & count).OldName = String.Empty Then
                    mvarNetLists.Item("NET-" & count).OldName = NetName
                End If
            Else
                Dim objNet As NetList = mvarNetLists.AddNewNet("NET-" & count, NetName)
                objNet.AddElement(oElt)
            End If

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

#End Region

#Region "InsertErrorDots"
    ''' <summary>
    ''' Places an error-dot block at a world point. The first time, its definition is loaded from
    ''' ErrorDot.dwg in the add-in's folder. Imperial drawings scale the dot by 1/25.4 rounded to
    ''' six places, 0.03937; metric drawings use 1. If the file is missing, a message is written and
    ''' nothing is drawn.
    ''' </summary>
    Public Sub InsertErrorDot(ByVal oPoint As Point3d)
        'Insert the "Error Dot" on this location
        Dim strBlockName As String = "HyDrawNetListErrorDot"

        Dim obj As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility
        Dim strSuppBlkFilePath As String = My.Application.Info.DirectoryPath & "\" & "ErrorDot.dwg"
        If File.Exists(strSuppBlkFilePath) = False Then
            acDoc.Editor.WriteMessage(oResManager.GetString("ErrorFlagDrawingNotExist") & vbLf)
            Return
        End If
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        ' Settings are read again on every dot, so the scale always follows the drawing's current
        ' unit.
        Dim oSetting As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
        Dim dScaleFact As Double
        If oSetting.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
            dScaleFact = Math.Round(1.0 / 25.4, 6)
        Else
            dScaleFact = 1.0
        End If
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim BlkId As ObjectId

            '-------------------------------------
            'Insert block if it is not inserted 
            '-------------------------------------

            If acBlkTbl.Has(strBlockName) Then
                Dim blk As BlockTableRecord = acTrans.GetObject(acBlkTbl(strBlockName), OpenMode.ForRead)
                BlkId = blk.Id
            Else
                ' The definition drawing is read into a side database and inserted into this
                ' drawing as a block definition. It is then given the fixed name so that later
                ' calls find it through Has.
                Dim acSuppDb As Database = New Database(False, True)
                acSuppDb.ReadDwgFile(strSuppBlkFilePath, System.IO.FileShare.Read, True, "")
                BlkId = acDoc.Database.Insert(String.Empty, acSuppDb, True)
                acSuppDb.Dispose()
                Dim blk As BlockTableRecord = acTrans.GetObject(BlkId, OpenMode.ForWrite)
                blk.Name = strBlockName
                blk.Dispose()
            End If


            '-------------------------------------
            'Insert error dot  
            '-------------------------------------
            Dim acBlkRef As New BlockReference(oPoint, BlkId)
            acBlkRef.ScaleFactors = New Scale3d(dScaleFact)
            acBlkTblRec.AppendEntity(acBlkRef)
            acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
            'Add XDataApp

            AddXdataToErrorDot(acTrans, acBlkRef)

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Same as the point overload, but the dot is placed at the port's world position, which is the
    ''' port position transformed by the symbol's BlockTransform. It copies the symbol's scale
    ''' factors instead of using the unit setting.
    ''' </summary>
    Public Sub InsertErrorDot(ByVal SymbolObjID As ObjectId, ByVal PortBlockObjID As ObjectId)
        'Insert the "Error Dot" on this location
        Dim strBlockName As String = "HyDrawNetListErrorDot"

        Dim obj As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility
        Dim strSuppBlkFilePath As String = My.Application.Info.DirectoryPath & "\" & "ErrorDot.dwg"
        If File.Exists(strSuppBlkFilePath) = False Then
            acDoc.Editor.WriteMessage(oResManager.GetString("ErrorFlagDrawingNotExist") & vbLf)
            Exit Sub
        End If
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try

            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim BlkId As ObjectId

            '-------------------------------------
            'Insert block if it is not inserted 
            '-------------------------------------

            If acBlkTbl.Has(strBlockName) Then
                Dim blk As BlockTableRecord = acTrans.GetObject(acBlkTbl(strBlockName), OpenMode.ForRead)
                BlkId = blk.Id

            Else
                Dim acSuppDb As Database = New Database(False, True)
                acSuppDb.ReadDwgFile(strSuppBlkFilePath, System.IO.FileShare.Read, True, "")
                BlkId = acDoc.Database.Insert(String.Empty, acSuppDb, True)
                acSuppDb.Dispose()
                Dim blk As BlockTableRecord = acTrans.GetObject(BlkId, OpenMode.ForWrite)
                blk.Name = strBlockName
                blk.Dispose()
            End If

            '-------------------------------------
            'Insert error dot  
            '-------------------------------------
            Dim acSymbolBlkRef As BlockReference = acTrans.GetObject(SymbolObjID, OpenMode.ForWrite)
            Dim acPortBlkRef As BlockReference = acTrans.GetObject(PortBlockObjID, OpenMode.ForRead)
            Dim Position As Point3d = acPortBlkRef.Position.TransformBy(acSymbolBlkRef.BlockTransform)
            Dim acBlkRef As New BlockReference(Position, BlkId)
            acBlkRef.ScaleFactors = acSymbolBlkRef.ScaleFactors
            acBlkTblRec.AppendEntity(acBlkRef)
            acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
            'Add XDataApp
            AddXdataToErrorDot(acTrans, acBlkRef)
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Registers the application name when needed before attaching xdata, because AutoCAD rejects
    ''' xdata for an unregistered application. The xdata carries the name twice, as the application
    ''' and as a string. Any error is ignored, and the dot then has no tag.
    ''' </summary>
    Private Sub AddXdataToErrorDot(ByVal acTrans As Transaction, ByVal ErrorDotBlkRef As BlockReference)
        Try
            Dim acRegAppTbl As RegAppTable = acTrans.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForWrite)
            Dim TableRec As RegAppTableRecord
            Dim acResBuf As ResultBuffer

            If Not acRegAppTbl.Has("HyDrawNetListErrorDot") Then
                TableRec = New RegAppTableRecord
                TableRec.Name = "HyDrawNetListErrorDot"
                acRegAppTbl.Add(TableRec)
                acTrans.AddNewlyCreatedDBObject(TableRec, True)
            End If

            acResBuf = New ResultBuffer()
            acResBuf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "HyDrawNetListErrorDot"))
            acResBuf.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "HyDrawNetListErrorDot"))

            ErrorDotBlkRef.XData = acResBuf
        Catch ex As System.Exception

        End Try
    End Sub

#Region "AddConnector"


    ''' <summary>
    ''' Adds the symbol port at one end of a line to the current net NET-count, skipping symbols
    ''' without an item ID. For orifices the recorded port name is the internal name; otherwise it
    ''' is the PORT_NAME attribute. An element already in the net is not added twice. While the net
    ''' has no old name, it takes the line's stored name, or failing that the name the symbol stored
    ''' for this port.
    ''' </summary>
    Private Sub AddNet(ByVal actrans As Transaction, ByVal oConn As HyDrawCAD_Connections.Connection, ByVal IsStartConnToSymbol As Boolean)
        Dim oElt As NetElement
        Dim oEntID As ObjectId
        Dim oPortID As ObjectId
        Dim oPortName As String = ""
        If IsStartConnToSymbol Then
            oEntID = oConn.StartConnectedToSymbolID
            oPortID = oConn.StartConnectedToPortID
        Else
            oEntID = oConn.EndConnectedToSymbolID
            oPortID = oConn.EndConnectedToPortID
        End If

        Dim ItemID As String = oSymbolproperty.GetItemID(oEntID)
        If ItemID.Trim = "" Then Exit Sub ' Check for the invalid shape
        Dim IsOrifice As Boolean = False
        Dim ComponentTypeGroup As String = oSymbolproperty.GetComponentTypeGroup(actrans, oEntID)
        ' Compared in upper case, so "Orifice" and "ORIFICE" both select the orifice handling.
        If ComponentTypeGroup.ToUpper.Equals("ORIFICE") Then IsOrifice = True
        Dim PortInternalname As String = GetPortInternalName(actrans, oPortID, IsOrifice)
        If IsOrifice Then
            oPortName = PortInternalname
        Else
            oPortName = GetPortName(actrans, oPortID)
        End If

        Dim ConnNetName As String = GetConnectorNetName(actrans, oConn.ObjectId)

        oElt = New NetElement
        With oElt
            .ItemID = ItemID
            .PortID = oPortID.Handle.Value
            .PortName = oPortName
            .PortInternalName = PortInternalname
            .ObjectID = oEntID
            .ComponentHandle = oEntID.Handle.ToString
            .ComponentType = oSymbolproperty.GetComponentType(actrans, oEntID)
            .ComponentTypeGroup = oSymbolproperty.GetComponentTypeGroup(actrans, oEntID)
            If .ComponentTypeGroup = String.Empty Then
                .ComponentTypeGroup = .ComponentType
            End If
        End With

        If Not mvarNetLists.Item("NET-" & count) Is Nothing Then
            If (isItemExistInNet(mvarNetLists.Item("NET-" & count), oElt)) Then Exit Sub
            mvarNetLists.Item("NET-" & count).AddElement(oElt)

            If mvarNetLists.Item("NET-" & count).OldName = String.Empty Then
                If ConnNetName = String.Empty Then
                    ' Example: a newly drawn line has no stored name. If the symbol it ends on was
                    ' saved with port "P" in "NET-3", the net's old name becomes "NET-3".
                    ConnNetName = GetPortNetNameFromShape(actrans, oEntID, oPortName)
                End If
                mvarNetLists.Item("NET-" & count).OldName = ConnNetName
            End If

        Else
            If ConnNetName = String.Empty Then
                ConnNetName = GetPortNetNameFromShape(actrans, oEntID, oPortName)
            End If
            Dim objNet As NetList = mvarNetLists.AddNewNet("NET-" & count, ConnNetName)
            objNet.AddElement(oElt)
        End If

    End Sub

    ''' <summary>
    ''' Returns the trimmed PORT_NAME text from an attribute collection, matching the upper-case tag
    ''' exactly; empty when the tag is absent.
    ''' </summary>
    Private Function GetPortName(oAttCol As AttributeCollection, acTrans As Transaction) As String
        'Return the Port Name from attribute collection
        Dim oAttRef As AttributeReference
        For Each attId As ObjectId In oAttCol
            oAttRef = acTrans.GetObject(attId, OpenMode.ForRead)
            If oAttRef.Tag = "PORT_NAME" Then
                Return oAttRef.TextString.Trim
            End If
        Next
        Return String.Empty
    End Function

#End Region

#End Region

#Region "NetListSaving"
    ''' <summary>
    '''Save Netinfo in Drawing
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' </remarks>
    Public Sub SaveNetInfoInDrawing(Optional ByVal objconnectionprop As HyDrawCAD_Connections.ConnectionProperties = Nothing, Optional ByVal HyDrawInsertSymb As ObvaRia.SymbolProperty = Nothing)
        ' Writes the current nets back into the drawing in two passes. Every selected symbol gets
        ' its complete port list rebuilt as XML and stored as binary chunks, so ports no longer in
        ' any net drop out of its data. Then each connection line that is a net element gets the
        ' net name as its one string. Its id is passed to
        ' HyDrawObjectsManager.UpdateActiveHyDrawSystem with the optional helpers.
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            'Save Symbols Netinfo
            Dim count As Integer = varSymbols.Count
            For i As Integer = 1 To count
                Dim oBlockRef As BlockReference = acTrans.GetObject(CType(varSymbols(i), BlockReference).ObjectId, OpenMode.ForRead)

                'Save Symbol's NetInfo
                Dim NetInfoStr As String = SaveNetInfoInSymbol(oBlockRef)

                'Write the Binary data to xdata
                Dim ByteInfoBuffer As ResultBuffer = GetBufferFromString(NetInfoStr, AppName)
                'Add Xdata Application Name
                AddXDataApp(AppName)
                'Write Xdata to Symbol
                oBlockRef.UpgradeOpen()
                ' Assigning XData replaces only the data of the application named in the buffer;
                ' other applications' data on the symbol is kept.
                oBlockRef.XData = ByteInfoBuffer
            Next

            '--------------------------------------------------------------
            'Write the NetName on Connector
            '--------------------------------------------------------------
            For Each oNetList As NetList In mvarNetLists
                For Each oNetElement As NetElement In oNetList
                    For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
                        Dim acPoly As Polyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
                        ' Connector elements carry the polyline's hexadecimal handle string as
                        ' ComponentHandle, as set in ScanConnector and ReadNetInfoFromDrawing, so
                        ' a string match finds the line. Every element is compared with every
                        ' line, and the inner loop stops at the first match.
                        If acPoly.ObjectId.Handle.ToString = oNetElement.ComponentHandle Then
                            Dim ResultBuffer As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer()

                            ResultBuffer.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, AppName))
                            ResultBuffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, oNetList.NetName))
                            'Add Xdata Application Name
                            AddXDataApp(AppName)
                            'Write Xdata to Symbol
                            acPoly.UpgradeOpen()
                            acPoly.XData = ResultBuffer
                            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateActiveHyDrawSystem(acPoly.ObjectId, HyDrawInsertSymb, objconnectionprop)
                            Exit For
                        End If
                    Next
                Next
            Next
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Joins the payloads of all binary-chunk groups (code 1004) in buffer order into one array and
    ''' decodes it as ASCII. Example: chunks of 127 and 73 bytes give a 200-byte array, with the
    ''' second chunk copied at offset 127. No buffer or no chunks gives an empty string, and an
    ''' entry that fails is skipped.
    ''' </summary>
    Private Function GetStrFromBuffer(myResBuffer As ResultBuffer) As String
        If myResBuffer Is Nothing Then
            Return String.Empty
        End If
        Dim BinData() As Byte
        Dim BinData1() As Byte
        Dim DataCount As Integer = 1
        Dim Desti As Integer
        Dim Source As Integer
        Dim strNetData As String = String.Empty

        For Each TypedVal As TypedValue In myResBuffer
            Try
                If TypedVal.TypeCode = 1004 Then
                    BinData = CType(TypedVal.Value, Byte())

                    If DataCount = 1 Then
                        Desti = 0
                        DataCount = DataCount + 1
                    Else
                        Desti = BinData1.Length
                        DataCount = DataCount + 1
                    End If
                    Source = Desti + BinData.Length - 1
                    ReDim Preserve BinData1(Source)
                    BinData.CopyTo(BinData1, Desti)
                End If
            Catch
            End Try
        Next
        If Not IsNothing(BinData1) Then
            strNetData = ByteArrayToStr(BinData1)
        End If
        Return strNetData
    End Function

    ''' <summary>
    ''' ASCII-encodes the string, so characters outside ASCII become "?". It then splits the bytes
    ''' into binary chunks of at most 127 bytes, the limit for one xdata binary group. BufferCount
    ''' uses "/", so the quotient is rounded to an Integer; an extra pass caused by rounding up
    ''' finds nothing left and adds nothing. Example: 300 bytes give 299/127 = 2.35, rounded to 2,
    ''' so three passes of 127, 127 and 46 bytes. An empty string yields only the application name.
    ''' </summary>
    Private Function GetBufferFromString(Str As String, AppName As String) As ResultBuffer
        Dim ResDataBuf As New ResultBuffer
        ResDataBuf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, AppName))

        Dim enc As New ASCIIEncoding
        Dim NetInfoDataBuffer() As Byte
        Dim Compbytedata(126) As Byte
        Dim CurrentPos As Integer = 0
        Dim ActualLength As Integer
        Dim BufferCount As Integer

        NetInfoDataBuffer = enc.GetBytes(Str)

        BufferCount = (NetInfoDataBuffer.Length - 1) / 127

        'Split the data into chunks of 127 bytes
        For i As Integer = 0 To BufferCount
            If CurrentPos < NetInfoDataBuffer.Length - 127 Then
                System.Array.Copy(NetInfoDataBuffer, CurrentPos, Compbytedata, 0, 127)
                ResDataBuf.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, Compbytedata))
                CurrentPos = CurrentPos + 127
            Else
                If CurrentPos < NetInfoDataBuffer.Length Then
                    ActualLength = NetInfoDataBuffer.Length - CurrentPos
                    ReDim Compbytedata(ActualLength - 1)
                    System.Array.Copy(NetInfoDataBuffer, CurrentPos, Compbytedata, 0, ActualLength)
                    ResDataBuf.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, Compbytedata))
                    CurrentPos = CurrentPos + 127
                End If
            End If
        Next
        Return ResDataBuf
    End Function

    ''' <summary>
    ''' Builds the XML stored on one symbol, with one port element per net element of this symbol.
    ''' Each element holds its port ID and names, plus the net's name, pressure and unit. Example:
    ''' &lt;NetInfo&gt;&lt;port ID = "432" PortName = "P" PortInternalName = "P" NetName = "NET-1"
    ''' NetPressure = "" NetUnit = ""/&gt;&lt;/NetInfo&gt;.
    ''' </summary>
    Private Function SaveNetInfoInSymbol(oBlockRef As BlockReference) As String
        '--------------------------------------------------------------------------
        'Write the complete NetInfo to xdata as Binary data.
        '--------------------------------------------------------------------------
        Dim NetInfoStr As String = "<NetInfo>"

        For Each oNetList As NetList In mvarNetLists
            For Each oNetElement As NetElement In oNetList
                ' Matching on the item ID as well as the handle leaves out elements recorded under
                ' an item ID the symbol no longer has.
                If (oNetElement.ComponentHandle = oBlockRef.ObjectId.Handle.ToString And oNetElement.ItemID = oSymbolproperty.GetItemID(oBlockRef.ObjectId)) Then
                    NetInfoStr &= "<port"
                    NetInfoStr &= " ID = " & """" & oNetElement.PortID & """"
                    NetInfoStr &= " PortName = " & """" & System.Security.SecurityElement.Escape(oNetElement.PortName) & """"
                    NetInfoStr &= " PortInternalName = " & """" & System.Security.SecurityElement.Escape(oNetElement.PortInternalName) & """"
                    NetInfoStr &= " NetName = " & """" & System.Security.SecurityElement.Escape(oNetList.NetName) & """"
                    NetInfoStr &= " NetPressure = " & """" & oNetList.NetPressure & """"
                    NetInfoStr &= " NetUnit = " & """" & oNetList.NetUnit & """"
                    NetInfoStr &= "/>"
                End If
            Next
        Next
        NetInfoStr &= "</NetInfo>"
        Return NetInfoStr
    End Function

    ''' <summary>
    ''' A non-connector element counts as already present when its shape name, port ID and item ID
    ''' all match.
    ''' </summary>
    Private Function isItemExistInNet(ByVal Net As NetList, ByVal Element As NetElement) As Boolean
        Dim count As Integer = Net.ElementCount
        For i As Integer = 0 To count - 1
            Dim Elt As NetElement = Net.Item(i)
            If (Not Elt.IsConnectorElement) Then
                If Elt.ShapeName = Element.ShapeName Then
                    If Elt.PortID = Element.PortID And Elt.ItemID = Element.ItemID Then
                        Return True
                    End If
                End If
            End If
        Next

        Return False
    End Function
#End Region

    ''' <summary>
    ''' Returns the first selected symbol whose item ID equals the argument, or Nothing when none
    ''' does.
    ''' </summary>
    Private Function GetBlockRefFromItemID(ItemID As String) As BlockReference
        For Each oEntity As BlockReference In varSymbols
            Dim oSymItemID As String = oSymbolproperty.GetItemID(oEntity.ObjectId)
            If ItemID = oSymItemID Then Return oEntity
        Next
        Return Nothing
    End Function
#Region "XDATA"

    ''' <summary>
    ''' Registers AppName in the drawing's application table when absent, inside its own locked
    ''' transaction. ObjectId.GetObject opens the table through this newly started top transaction.
    ''' </summary>
    Private Sub AddXDataApp(ByVal AppName As String)
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
        Try
            Dim AcRegAppTbl As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
            Dim acRegApp As RegAppTableRecord

            If Not AcRegAppTbl.Has(AppName) Then
                acRegApp = New RegAppTableRecord
                acRegApp.Name = AppName
                AcRegAppTbl.Add(acRegApp)
                acTrans.AddNewlyCreatedDBObject(acRegApp, True)
            End If

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' Extracts one byte of a 24-bit colour value: Num 1 gives the lowest byte and 3 the highest.
    ''' Example: 16744512 with Num 2 gives 16744512 \ 256 = 65408, and 65408 And 255 = 128. Values
    ''' of 16777216 or more, or below 0, keep only their low 24 bits. Num must be 1
    ''' to 3 and RGBVal must not be negative.
    ''' </summary>
    Private Function GetRGB(ByRef RGBVal As Integer, ByRef Num As Int16) As Integer
        If (Num > 0 And Num < 4) And (RGBVal > -1 And RGBVal < 16777216) Then
            Return ((RGBVal \ 256 ^ (Num - 1)) And 255)
        Else
            Return GetRGB(((RGBVal Mod 16777216) + 16777216) Mod 16777216, Num)
        End If
    End Function
#End Region

#Region "ReadDrawing"
    ''' <summary>
    ''' reading all the cadsoft shapes in the selection set
    ''' </summary>
    Public Sub ReadDrawing(ObjectIdColl As ObjectIdCollection, Optional ByVal symbolprop As ObvaRia.SymbolProperty = Nothing)
        'Read the settings data
        If symbolprop Is Nothing Then
            oSymbolproperty = New ObvaRia.SymbolProperty(acDoc)
        Else
            oSymbolproperty = symbolprop
        End If

        ' Refreshes the symbol collection and the bounding boxes without building nets;
        ' ReadNetList relies on this before it reads the stored data.
        PopulateShapes(ObjectIdColl)
        SymbolBoundingBoxColl = New VB.Collection
        StoreBoundingBoxdata()
        PopulateSlipinAlignBoxData()
    End Sub
    ''' <summary>
    ''' Keeps only live block references that are not jumping references. The objects opened here
    ''' stay in varSymbols after the read transaction ends, and later steps use them.
    ''' </summary>
    Private Sub PopulateShapes(ByVal objectIdColl As ObjectIdCollection)

        varSymbols = New VB.Collection
        Dim oEnt As Entity
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Try
            For Each objId As ObjectId In objectIdColl
                If Not objId.IsErased And Not objId.IsEffectivelyErased Then
                    oEnt = acTrans.GetObject(objId, OpenMode.ForRead)
                    If TypeOf (oEnt) Is BlockReference Then
                        'if not hydraw junping reference symbol then add the inserted symbol to collection.
                        If Not oSymbolproperty.IsHyDrawJumpingReference(oEnt) Then varSymbols.Add(oEnt)
                    End If
                End If
            Next

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' First turns each symbol's stored port list into net elements grouped by net name, then adds
    ''' every named connection line to its net. A line whose neighbours or end ports disagree with
    ''' its stored name marks that net as faulty. Lines without a name are skipped.
    ''' </summary>
    Private Sub ReadNetInfoFromDrawing()
        For Each oEntity As Entity In varSymbols
            ReadNetinfoInShape(oEntity)
        Next

        '------------------------------------------------------
        'Read Netinfo from Connectors 
        '------------------------------------------------------
        Dim NetInfoStr As String
        Dim acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
        Try
            For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
                Dim acPoly As Polyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
                NetInfoStr = ReadNetInfoData(acPoly)
                If IsConnectedItemsInSameNet(acPoly) = False Then
                    If Not mvarNetLists.Item(NetInfoStr) Is Nothing Then
                        mvarNetLists.Item(NetInfoStr).ErrorInNet = True
                    End If
                End If
                If NetInfoStr = String.Empty Then Continue For
                Dim oElt As NetElement = New NetElement()
                With oElt
                    .ItemID = ""
                    .PortID = 0
                    .PortName = ""
                    .PortInternalName = ""
                    .ObjectID = acPoly.ObjectId
                    .ComponentHandle = acPoly.ObjectId.Handle.ToString
                    .IsConnectorElement = True
                End With

                If Not mvarNetLists.Item(NetInfoStr) Is Nothing Then
                    mvarNetLists.Item(NetInfoStr).AddElement(oElt)
                Else
                    ' The stored name serves as both the current name and the old name.
                    Dim objNet As NetList = mvarNetLists.AddNewNet(NetInfoStr, NetInfoStr)
                    objNet.AddElement(oElt)
                End If
            Next

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Checks that a named line agrees with what touches it. A line joined to no other line needs
    ''' the symbol at each end to store this net name for that port. A line joined to others needs
    ''' every line in its To and From ids to carry the same name. Unnamed lines return False.
    ''' Example: L1 "NET-2" joined to L2 "NET-5" returns False. An exception falls through to True.
    ''' </summary>
    Private Function IsConnectedItemsInSameNet(oLine As Polyline) As Boolean
        Dim oconnNetname As String = ReadNetInfoData(oLine)
        Dim endAttchNetName As String = String.Empty
        If oconnNetname = String.Empty Then Return False
        Dim sNetname As String = String.Empty
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim oConnLine As HyDrawCAD_Connections.Connection = oConnections.Item(oLine.ObjectId)
            Dim ToConnectColl As ObjectIdCollection = oConnLine.ToConnectsId
            Dim FrmConnectColl As ObjectIdCollection = oConnLine.FromConnectsId
            If FrmConnectColl.Count = 0 And ToConnectColl.Count = 0 Then
                If Not oConnLine.StartConnectedToSymbolID.IsNull Then
                    If Not GetEntityNetName(acTrans, oConnLine.StartConnectedToSymbolID, oconnNetname, oConnLine.StartConnectedToPortID) Then
                        Return False
                    End If

                End If
                If Not oConnLine.EndConnectedToSymbolID.IsNull Then
                    If Not GetEntityNetName(acTrans, oConnLine.EndConnectedToSymbolID, oconnNetname, oConnLine.EndConnectedToPortID) Then
                        Return False
                    End If

                End If
            End If
            For Each objId As ObjectId In ToConnectColl
                sNetname = GetConnectorNetName(acTrans, oConnections.Item(objId).ObjectId)
                If sNetname <> oconnNetname Then
                    Return False
                End If
            Next
            For Each objId As ObjectId In FrmConnectColl
                sNetname = GetConnectorNetName(acTrans, oConnections.Item(objId).ObjectId)
                If sNetname <> oconnNetname Then
                    Return False
                End If
            Next
            Return True
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns the name of the net that holds the given symbol and port, matched by shape name,
    ''' handle and numeric port ID; empty when none matches. The PortID text is converted with CDbl,
    ''' so it must be numeric.
    ''' </summary>
    Private Function GetSymbolPortNetNameFromPopulatedNetLists(oEntity As BlockReference, PortID As String) As String
        For Each oNetList As NetList In mvarNetLists
            For Each oNetElement As NetElement In oNetList
                If oNetElement.ShapeName = oEntity.Name And oNetElement.ComponentHandle = oEntity.Handle.ToString Then
                    If oNetElement.PortID = CDbl(PortID) Then
                        Return oNetList.NetName
                    End If
                End If
            Next
        Next
        Return String.Empty
    End Function
    ''' <summary>
    ''' The handle text is parsed with CLng as a decimal number. That fits the Handle.Value keys
    ''' built in CheckFormultipleConnectioninOnePort, not the hexadecimal Handle.ToString text.
    ''' Example: "419" resolves handle 1A3. Returns Nothing when the id cannot be opened.
    ''' </summary>
    Private Function GetEntityFromHandle(EntityHandleValue As String) As Entity
        Dim iErrValue As Integer
        Dim EntityId As ObjectId = acDoc.Database.GetObjectId(False, New Handle(CLng(EntityHandleValue)), iErrValue)

        Dim oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Try
            Dim oentity As Entity
            oentity = oTrans.GetObject(EntityId, OpenMode.ForRead)
            oTrans.Commit()
            Return oentity
        Catch
            oTrans.Abort()
        Finally
            oTrans.Dispose()
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the net name of the first stored port entry with a non-empty name whose PortName
    ''' equals the argument exactly, with case. Unparsable data or no match gives an empty string.
    ''' </summary>
    Private Function GetPortNetNameFromShape(acTrans As Transaction, oEntityId As ObjectId, PortName As String) As String
        '-----------------------------------------------------
        'Read the port net name from shape.
        '-----------------------------------------------------
        Dim oEntity As Entity = acTrans.GetObject(oEntityId, OpenMode.ForRead)
        Dim NetInfoStr As String = ReadNetInfoData(oEntity)
        If NetInfoStr <> String.Empty Then
            Dim xmldoc As New XmlDocument
            Try
                xmldoc.LoadXml(NetInfoStr)
            Catch ex As System.Exception
                Return String.Empty
            End Try

            If xmldoc.ChildNodes.Count > 0 Then
                For Each oXmlNode As XmlNode In xmldoc.ChildNodes.Item(0).ChildNodes
                    Dim ConNetName As String = oXmlNode.Attributes.GetNamedItem("NetName").InnerText
                    If Not ConNetName.Trim = String.Empty Then
                        Dim sPortName As String = oXmlNode.Attributes.GetNamedItem("PortName").InnerText
                        If PortName = sPortName Then
                            Return ConNetName
                        End If
                    End If
                Next
            End If
            xmldoc = Nothing
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Each stored port entry with a net name becomes an element of that net, creating the net if
    ''' needed. PortInternalName is optional: when an entry lacks it, GetNamedItem returns Nothing,
    ''' the access throws, and PortName is used instead. NetPressure and NetUnit, when present,
    ''' overwrite the net's values, so the last symbol read wins. A port that is no longer connected
    ''' marks its net as faulty.
    ''' </summary>
    Private Sub ReadNetinfoInShape(oEntity As Entity)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim NetInfoStr As String = ReadNetInfoData(oEntity)
            If NetInfoStr <> String.Empty Then
                Dim xmldoc As New XmlDocument
                Try
                    xmldoc.LoadXml(NetInfoStr)
                Catch ex As System.Exception
                    ' Exit Sub inside Try still runs Finally, so the transaction is disposed.
                    Exit Sub
                End Try

                If xmldoc.ChildNodes.Count > 0 Then
                    For Each oXmlNode As XmlNode In xmldoc.ChildNodes.Item(0).ChildNodes
                        Dim oElt As NetElement = New NetElement
                        Dim ConNetName As String = oXmlNode.Attributes.GetNamedItem("NetName").InnerText
                        If Not ConNetName.Trim = String.Empty Then
                            oElt.PortID = CLng(oXmlNode.Attributes.GetNamedItem("ID").InnerText)
                            oElt.PortName = oXmlNode.Attributes.GetNamedItem("PortName").InnerText
                            Try
                                oElt.PortInternalName = oXmlNode.Attributes.GetNamedItem("PortInternalName").InnerText
                            Catch
                                oElt.PortInternalName = oXmlNode.Attributes.GetNamedItem("PortName").InnerText
                            End Try

                            If TypeOf oEntity Is BlockReference Then
                                Dim oActEnt As BlockReference = oEntity
                                oElt.ShapeName = oActEnt.Name
                            Else
                                oElt.ShapeName = oEntity.BlockName
                            End If

                            oElt.ObjectID = oEntity.ObjectId
                            oElt.ComponentHandle = oEntity.ObjectId.Handle.ToString
                            Dim ItemID As String = oSymbolproperty.GetItemID(oEntity, acTrans)
                            If ItemID.Trim <> String.Empty Then
                                oElt.ItemID = ItemID
                            Else
                                ' A symbol without an item ID gets a localized placeholder text,
                                ' so its elements still show in the list.
                                oElt.ItemID = oResManager.GetString("ItemidMissing")
                            End If

                            oElt.ComponentType = oSymbolproperty.GetComponentType(oEntity)
                            oElt.ComponentTypeGroup = oSymbolproperty.GetComponentTypeGroup(oEntity)
                            If Not mvarNetLists.Item(ConNetName) Is Nothing Then
                                mvarNetLists.Item(ConNetName).AddElement(oElt)
                                If Not oXmlNode.Attributes.GetNamedItem("NetPressure") Is Nothing Then mvarNetLists.Item(ConNetName).NetPressure = oXmlNode.Attributes.GetNamedItem("NetPressure").InnerText
                                If Not oXmlNode.Attributes.GetNamedItem("NetUnit") Is Nothing Then mvarNetLists.Item(ConNetName).NetUnit = oXmlNode.Attributes.GetNamedItem("NetUnit").InnerText
                            Else
                                mvarNetLists.AddNewNet(ConNetName, ConNetName).AddElement(oElt)
                                If Not oXmlNode.Attributes.GetNamedItem("NetPressure") Is Nothing Then mvarNetLists.Item(ConNetName).NetPressure = oXmlNode.Attributes.GetNamedItem("NetPressure").InnerText
                                If Not oXmlNode.Attributes.GetNamedItem("NetUnit") Is Nothing Then mvarNetLists.Item(ConNetName).NetUnit = oXmlNode.Attributes.GetNamedItem("NetUnit").InnerText
                            End If
                            ' PortID is the numeric handle value saved by SaveNetInfoInSymbol. It
                            ' is passed as text and compared with each port's Handle.Value text,
                            ' so 432 is compared as "432".
                            If Not (IsSymbolPortConnected(oEntity, oElt.PortID)) Then
                                mvarNetLists.Item(ConNetName).ErrorInNet = True
                            End If
                        End If
                    Next
                End If
                xmldoc = Nothing
            End If
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Searches the symbol's block definition for the port block whose handle value text equals
    ''' PortHandle. Ports are blocks named PORT, with dynamic blocks matched by their base
    ''' definition name, or PortOutside. The match is then tested with the other overload. No
    ''' matching port, or any exception, gives False.
    ''' </summary>
    Private Function IsSymbolPortConnected(oEntity As BlockReference, PortHandle As String) As Boolean
        Dim OutValue As Boolean = False
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim blkTblRec As BlockTableRecord = acTrans.GetObject(oEntity.BlockTableRecord, OpenMode.ForRead)

            Dim myEnumerator As System.Collections.IEnumerator = blkTblRec.GetEnumerator()
            While (myEnumerator.MoveNext())
                Dim obj As Entity = acTrans.GetObject(CType(myEnumerator.Current, ObjectId), OpenMode.ForRead)
                If Not TypeOf obj Is BlockReference Then Continue While
                Dim oPortBlock As BlockReference = CType(obj, BlockReference)
                Dim PortBlkName As String = ""
                If (oPortBlock.IsDynamicBlock) Then
                    Dim IDynBlkTblRec As BlockTableRecord = acTrans.GetObject(oPortBlock.DynamicBlockTableRecord, OpenMode.ForRead)
                    PortBlkName = IDynBlkTblRec.Name
                Else
                    PortBlkName = oPortBlock.Name
                End If
                If PortBlkName.ToUpperInvariant = "PORT" Or oPortBlock.Name.ToUpperInvariant = "PortOutside".ToUpperInvariant Then
                    Dim collAttributes As AttributeCollection = oPortBlock.AttributeCollection
                    If oPortBlock.Handle.Value.ToString = PortHandle Then
                        OutValue = IsSymbolPortConnected(oEntity, oPortBlock)
                    End If

                End If
            End While
            acTrans.Commit()
        Catch ex As System.Exception
            Return False
        Finally
            acTrans.Dispose()
        End Try
        Return OutValue
    End Function

#End Region

#Region "Utility"

    ''' <summary>
    ''' Collects, for every selected symbol, text describing its unconnected ports, based on the net
    ''' data stored on the symbols; an empty collection means every port is connected. Needs
    ''' varSymbols and oConnections from an earlier CreateNetList or ReadNetList.
    ''' </summary>
    Public Function CheckforUnconnectedNetList() As VB.Collection
        Dim _StrID As String = String.Empty
        Dim UnconnectedItems As New VB.Collection

        For Each oShp As Entity In varSymbols
            '-------------------------------------------------
            'Check the symbols port is connected or not.
            '-------------------------------------------------

            _StrID = String.Empty
            'Check for Connected Symbol Ports
            If Not CheckforUnconnectedNet(oShp, _StrID) Then
                UnconnectedItems.Add(_StrID)
            End If
        Next

        Return UnconnectedItems

    End Function

    ''' <summary>
    ''' Goes through the stored port entries that have a net name. For ordinary symbols, every
    ''' unconnected port adds "ItemID - PortName", comma-separated, for example "V1 - P,V1 - T". For
    ''' port symbols, a failed check sets Stritem to the item ID alone and returns False. Returns
    ''' False whenever Stritem ends up non-empty, including text the caller left in it.
    ''' </summary>
    Private Function CheckforUnconnectedNet(oEntity As Entity, ByRef Stritem As String) As Boolean
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim NetInfoStr As String = ReadNetInfoData(oEntity)
            If NetInfoStr <> String.Empty Then
                Dim xmldoc As New XmlDocument
                Try
                    xmldoc.LoadXml(NetInfoStr)
                Catch ex As System.Exception
                    Return False
                End Try

                If xmldoc.ChildNodes.Count > 0 Then
                    For Each oXmlNode As XmlNode In xmldoc.ChildNodes.Item(0).ChildNodes
                        Dim oElt As NetElement = New NetElement
                        Dim ConNetName As String = oXmlNode.Attributes.GetNamedItem("NetName").InnerText
                        If Not ConNetName.Trim = String.Empty Then
                            oElt.PortID = CLng(oXmlNode.Attributes.GetNamedItem("ID").InnerText)
                            Dim ItemID As String = oSymbolproperty.GetItemID(oEntity, acTrans)
                            If Not oSymbolproperty.IsPortSymbol(oEntity) Then
                                'Check for symbol ports connected
                                If Not IsSymbolPortConnected(oEntity, oElt.PortID) Then
                                    Dim PortName As String = oXmlNode.Attributes.GetNamedItem("PortName").InnerText
                                    If Stritem <> "" Then
                                        Stritem = Stritem & "," & ItemID & " - " & PortName
                                    Else
                                        Stritem = ItemID & " - " & PortName
                                    End If
                                End If
                            Else
                                'Check for external port connected
                                If Not IsExternalPortPortConnected(oEntity) Then
                                    Stritem = ItemID
                                    Return False
                                End If
                            End If
                        End If

                    Next
                End If
                xmldoc = Nothing
            End If
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        If Stritem <> "" Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' An external port symbol is accepted with one free port. A second port that is neither
    ''' connected nor lying on another symbol's box outline makes it fail. Example: two ports with
    ''' one free returns True; both free returns False. Exceptions are swallowed and give True.
    ''' </summary>
    Private Function IsExternalPortPortConnected(blkRef As BlockReference) As Boolean
        Dim IsConn As Boolean = False
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            Dim myEnumerator As System.Collections.IEnumerator = blkTblRec.GetEnumerator()
            Dim UnconnectedPortCount As Boolean = False
            While (myEnumerator.MoveNext())
                Dim acEnt As DBObject = acTrans.GetObject(myEnumerator.Current, OpenMode.ForRead)
                If Not (TypeOf acEnt Is BlockReference) Then Continue While
                Dim acBlkRef As BlockReference = acEnt
                Dim BlkName As String = ""
                If acBlkRef.IsDynamicBlock Then
                    Dim EntActDynBlkTblRec As BlockTableRecord
                    EntActDynBlkTblRec = acTrans.GetObject(acBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                    BlkName = EntActDynBlkTblRec.Name
                Else
                    BlkName = acBlkRef.Name
                End If

                If BlkName.ToUpperInvariant = "PORT" Then


                    Dim InterPos As Point3d = acBlkRef.Position.TransformBy(blkRef.BlockTransform)

                    If Not IsSymbolPortConnected(blkRef, acBlkRef) Then
                        If Not (IsPointOnShapeBoundingBox(blkRef, InterPos.X, InterPos.Y)) Then
                            If UnconnectedPortCount = False Then
                                UnconnectedPortCount = True
                            Else
                                Return False
                            End If
                        End If
                    End If


                End If
            End While
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return True
    End Function
    ''' <summary>
    '''Read Connection line ID
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub ReadLineConnectionID(oEntity As Entity, ByRef StConnectionID As String, ByRef EndConnectionID As String)
        ' Reads the string values of the AppName xdata. The second string goes to EndConnectionID
        ' and the third to StConnectionID; the first is skipped.
        Dim myResultBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        'Application Name
        myResultBuffer = oEntity.GetXDataForApplication(AppName)
        If Not myResultBuffer Is Nothing Then
            Dim count As Integer = 0
            For Each TypedVal As TypedValue In myResultBuffer
                Try
                    If TypedVal.TypeCode = 1000 Then
                        If count = 1 Then
                            EndConnectionID = TypedVal.Value
                        ElseIf count = 2 Then
                            StConnectionID = TypedVal.Value
                        End If
                        count = count + 1
                    End If
                Catch ex As System.Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Read Net Info Data
    ''' </summary>
    ''' <param name="oEntity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadNetInfoData(oEntity As Entity) As String
        ' A polyline stores its net name as the first string under AppName, which is returned
        ' directly. Other entities store XML in binary chunks, which are reassembled, parsed and
        ' returned in XDocument.ToString form. No data, no string, or text that is not valid XML
        ' gives an empty string. Example: a line with xdata ("HyDrawNetInfo", "NET-4") returns
        ' "NET-4".
        Dim myResultBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        'Application Name
        myResultBuffer = oEntity.GetXDataForApplication(AppName)
        If myResultBuffer Is Nothing Then Return String.Empty
        If TypeOf oEntity Is Polyline Then
            For Each TypedVal As TypedValue In myResultBuffer
                Try
                    If TypedVal.TypeCode = 1000 Then
                        Return CStr(TypedVal.Value)
                    End If
                Catch ex As System.Exception
                End Try
            Next
        Else
            Dim NetInfoStr As String = GetStrFromBuffer(myResultBuffer)
            Try
                Dim xmlDoc = System.Xml.Linq.XDocument.Parse(NetInfoStr)
                Return xmlDoc.ToString
            Catch ex As System.Exception
            End Try
        End If
        Return String.Empty
    End Function

#End Region

#Region "Checkconditions"
    ''' <summary>
    '''Checkconditions
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub CheckForBrockenNetError(ByRef Nets As NetLists)
        ' Tests only nets not yet flagged. A net with any slip-in element uses
        ' IsNetBrokenBPortSym, which starts the reachability walk from every line touching a dual
        ' port instead of from a single line.
        Dim slipInCartInsertAndCoverFlag As Boolean = False
        For Each oNetList As NetList In Nets

            If oNetList.ErrorInNet = False Then
                slipInCartInsertAndCoverFlag = False
                'First Check
                For Each oNetElement As NetElement In oNetList
                    If oNetElement.IsSlipInCartridgeSymbol Then
                        slipInCartInsertAndCoverFlag = True
                        Exit For
                    End If
                Next
                If slipInCartInsertAndCoverFlag = True Then
                    If IsNetBrokenBPortSym(oNetList.NetName) = True Then
                        oNetList.ErrorInNet = True
                    End If
                Else
                    If IsNetBroken(oNetList.NetName) = True Then
                        oNetList.ErrorInNet = True
                    End If

                End If
            End If
        Next
    End Sub
    ''' <summary>
    '''To check NetBroken 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function IsNetBroken(NetName As String) As Boolean
        ' A net counts as broken when its lines no longer form one connected group. The walk
        ' starts at the first line carrying the name. Any other line with the same name, compared
        ' without case, that the walk cannot reach makes the result True. A name carried by no
        ' line also counts as broken. Example: L1 and L2 both stored as "NET-1" but no longer
        ' joined leaves L2 unreachable, so the result is True.
        Dim ConnectedLines As New ObjectIdCollection
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim oteerconn As HyDrawCAD_Connections.Connection = GetNetConnector(NetName, acTrans)
        Try
            If oteerconn IsNot Nothing Then
                GetConnectedLines(oteerconn, ConnectedLines)
                For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
                    Dim acPoly As Polyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
                    If ReadNetInfoData(acPoly).ToLower(oResManager.GetEnCurrentCulture).ToString = NetName.ToLower(oResManager.GetEnCurrentCulture) Then
                        If Not IsConectLineExist(ConnectedLines, acPoly) Then
                            Return True
                        End If
                    End If
                Next
                Return False
            Else
                Return True
            End If
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Returns every line of the net that touches a dual port (see isSecBport) at either end. If no
    ''' line does, the first line carrying that net name is returned alone.
    ''' </summary>
    Private Function GetNetConnectorBPortSym(NetName As String, acTrans As Transaction) As HyDrawCAD_Connections.Connection()
        Dim findconn() As HyDrawCAD_Connections.Connection
        Dim count As Integer = 0
        For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
            Dim oEntity As Entity = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
            Dim sToolTip1 As String = ReadNetInfoData(oEntity)
            If sToolTip1.ToLower(oResManager.GetEnCurrentCulture) = NetName.ToLower(oResManager.GetEnCurrentCulture) Then
                If isSecBport(oConn.EndConnectedToPortID, acTrans) Or isSecBport(oConn.StartConnectedToPortID, acTrans) Then
                    ReDim Preserve findconn(count)
                    findconn(count) = oConn
                    count = count + 1
                End If
            End If
        Next
        If count = 0 Then
            ReDim findconn(count)
            Dim findconn1 As HyDrawCAD_Connections.Connection = GetNetConnector(NetName, acTrans)
            findconn(count) = findconn1
        End If
        Return findconn
    End Function

    ''' <summary>
    '''To check NetBroken 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function IsNetBrokenBPortSym(NetName As String) As Boolean
        ' Same test as IsNetBroken, but the walk starts from every dual-port line of the net at
        ' once, so groups linked only through a dual port still count as one net. Example: NET-1
        ' lines on both sides of a cartridge's dual port are all reached from the two seed lines,
        ' so the result is False.
        Dim ConnectedLines As New ObjectIdCollection
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Dim oteerconn() As HyDrawCAD_Connections.Connection = GetNetConnectorBPortSym(NetName, acTrans)
        Try
            If oteerconn IsNot Nothing Then
                GetConnectedLines(oteerconn, ConnectedLines)
                For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
                    Dim acPoly As Polyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
                    If ReadNetInfoData(acPoly).ToLower(oResManager.GetEnCurrentCulture).ToString = NetName.ToLower(oResManager.GetEnCurrentCulture) Then
                        If Not IsConectLineExist(ConnectedLines, acPoly) Then
                            Return True
                        End If
                    End If
                Next
                Return False
            Else
                Return True
            End If
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return False

    End Function

#End Region


    ''' <summary>
    ''' A port counts as dual when any of its attributes carries DualPortName xdata; a null or
    ''' erased id gives False.
    ''' </summary>
    Private Function isSecBport(ByVal PortObjdID As ObjectId, acTrans As Transaction) As Boolean
        If PortObjdID.IsNull Then Return False
        If PortObjdID.IsErased Then Return False

        Dim blkRef As BlockReference = acTrans.GetObject(PortObjdID, OpenMode.ForRead)
        Dim AttrColl As AttributeCollection = blkRef.AttributeCollection

        For Each attId As ObjectId In AttrColl
            Dim attdef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)
            Dim myResultBuffer As ResultBuffer = attdef.GetXDataForApplication("DualPortName")

            If Not myResultBuffer Is Nothing Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Getting the connected lines 
    ''' </summary>
    ''' <param name="oconn"></param>
    ''' <param name="ConnectedLinesColl"></param>
    ''' <remarks></remarks>
    Private Sub GetConnectedLines(oconn() As HyDrawCAD_Connections.Connection, ByRef ConnectedLinesColl As ObjectIdCollection)
        ' Adds every seed line and walks from each, so ConnectedLinesColl ends up holding the
        ' union of all groups reachable from the seeds.
        For Each ocon1 As HyDrawCAD_Connections.Connection In oconn

            If Not ConnectedLinesColl.Contains(ocon1.ObjectId) Then
                ConnectedLinesColl.Add(ocon1.ObjectId)
            End If

            Dim ToConnectColl As ObjectIdCollection = ocon1.ToConnectsId
            Dim FrmConnectColl As ObjectIdCollection = ocon1.FromConnectsId

            If ToConnectColl.Count > 0 Then
                For Each objID As ObjectId In ToConnectColl
                    GetConnectedLines(oConnections.Item(objID), ConnectedLinesColl)
                Next
            End If

            If FrmConnectColl.Count > 0 Then
                For Each objID As ObjectId In FrmConnectColl
                    GetConnectedLines(oConnections.Item(objID), ConnectedLinesColl)
                Next
            End If

            If ocon1.isStartContsToConnection Then
                GetConnectedLines(oConnections.Item(ocon1.StartConnectedToConnectionID), ConnectedLinesColl)
            End If
            If ocon1.isEndContsToConnection Then
                GetConnectedLines(oConnections.Item(ocon1.EndConnectedToConnectionID), ConnectedLinesColl)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Getting the connected lines 
    ''' </summary>
    ''' <param name="Oline"></param>
    ''' <param name="ConnectedLinesColl"></param>
    ''' <remarks></remarks>
    Private Sub GetConnectedLines(Oline As HyDrawCAD_Connections.Connection, ByRef ConnectedLinesColl As ObjectIdCollection)
        ' Depth-first walk through the To and From ids and through the lines attached at either
        ' end. The collection is both the result and the visited set, so each line is entered once
        ' and rings end. Contains is a linear search, so long networks take quadratic time.
        If Not ConnectedLinesColl.Contains(Oline.ObjectId) Then
            ConnectedLinesColl.Add(Oline.ObjectId)
        Else
            Exit Sub
        End If

        Dim ToConnectColl As ObjectIdCollection = Oline.ToConnectsId
        Dim FrmConnectColl As ObjectIdCollection = Oline.FromConnectsId

        If ToConnectColl.Count > 0 Then
            For Each objID As ObjectId In ToConnectColl
                GetConnectedLines(oConnections.Item(objID), ConnectedLinesColl)
            Next
        End If

        If FrmConnectColl.Count > 0 Then
            For Each objID As ObjectId In FrmConnectColl
                GetConnectedLines(oConnections.Item(objID), ConnectedLinesColl)
            Next
        End If

        If Oline.isStartContsToConnection Then
            GetConnectedLines(oConnections.Item(Oline.StartConnectedToConnectionID), ConnectedLinesColl)
        End If
        If Oline.isEndContsToConnection Then
            GetConnectedLines(oConnections.Item(Oline.EndConnectedToConnectionID), ConnectedLinesColl)
        End If
    End Sub

    ''' <summary>
    ''' Check if a line exist or not 
    ''' </summary>
    ''' <param name="ConnectedLines"></param>
    ''' <param name="ConnectLine"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsConectLineExist(ConnectedLines As ObjectIdCollection, ConnectLine As Polyline) As Boolean
        ' Linear search by ObjectId; a Nothing line gives False.
        If Not ConnectLine Is Nothing Then

            For Each OBJID As ObjectId In ConnectedLines
                If OBJID = ConnectLine.ObjectId Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the first line, in connection order, whose stored name equals the net name ignoring
    ''' case in the resource manager's culture; Nothing when none does.
    ''' </summary>
    Private Function GetNetConnector(NetName As String, acTrans As Transaction) As HyDrawCAD_Connections.Connection
        For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
            Dim oEntity As Entity = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)
            Dim sToolTip1 As String = ReadNetInfoData(oEntity)
            If sToolTip1.ToLower(oResManager.GetEnCurrentCulture) = NetName.ToLower(oResManager.GetEnCurrentCulture) Then
                Return oConn
            End If
        Next
        Return Nothing
    End Function

#Region "Functions - ToolTips"

    ''' <summary>
    ''' ASCII decoding, in which bytes above 127 become "?".
    ''' </summary>
    Private Function ByteArrayToStr(dBytes As Byte()) As String
        Dim enc As New ASCIIEncoding
        Return enc.GetString(dBytes)
    End Function


#End Region

    ''' <summary>
    ''' Tests only one of a port symbol's PORT blocks. Their world positions are collected, and
    ''' GetPositionOfPort picks one by the symbol's orientation. If that port has no line or
    ''' terminator, an error dot is placed on it. referencepoint is passed by value, so it stays at
    ''' the origin here.
    ''' </summary>
    Private Sub CheckExternalPortConnection(blkRef As BlockReference)

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            Dim myEnumerator As System.Collections.IEnumerator = blkTblRec.GetEnumerator()
            Dim acBlkRef As BlockReference

            Dim referencepoint As Point3d = Point3d.Origin
            Dim posCol As New Dictionary(Of ObjectId, Point3d)
            Dim Portid As New ObjectId
            While (myEnumerator.MoveNext())
                Dim acEnt As DBObject = acTrans.GetObject(myEnumerator.Current, OpenMode.ForRead)
                If (TypeOf acEnt Is BlockReference) Then
                    acBlkRef = acEnt
                    Dim BlkName As String = ""
                    If acBlkRef.IsDynamicBlock Then
                        Dim EntActDynBlkTblRec As BlockTableRecord
                        EntActDynBlkTblRec = acTrans.GetObject(acBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        BlkName = EntActDynBlkTblRec.Name
                    Else
                        BlkName = acBlkRef.Name
                    End If
                    If BlkName.ToUpperInvariant = "PORT" Then
                        posCol.Add(acBlkRef.ObjectId, acBlkRef.Position.TransformBy(blkRef.BlockTransform))
                    End If
                End If
            End While
            GetPositionOfPort(posCol, referencepoint, blkRef, Portid)
            If Not Portid.IsNull Then
                acBlkRef = acTrans.GetObject(Portid, OpenMode.ForRead)
                If Not IsSymbolPortConnected(blkRef, acBlkRef) Then
                    InsertErrorDot(blkRef.ObjectId, acBlkRef.ObjectId)
                End If

            End If

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Picks one of up to two ports by an orientation code. The code comes from the first real
    ''' value (group 1040) of the EnvelopeData xdata, converted with CInt. Without that xdata it is
    ''' derived from the ports: with x within 0.1 it is 0 when the first port is lower and 1
    ''' otherwise; else 4 when the first is further left and 2 otherwise. Code 0 picks the lower
    ''' port, 1 the upper, 2 the larger X and 4 the smaller X; any other code leaves the id null.
    ''' Example: ports at (0,0) and (0,5) give code 0 and the first port.
    ''' </summary>
    Private Sub GetPositionOfPort(ByVal oPointColl As Dictionary(Of ObjectId, Point3d), OPostion As Point3d,
                                  blkref As BlockReference, ByRef ObjectIdForInternalPort As ObjectId)
        '-----------------------------------------------------------------------------------------------
        'This function is for getting the position of port from Envelope data
        '-----------------------------------------------------------------------------------------------

        Dim oPoint1 As Point3d
        Dim oPoint2 As Point3d
        If oPointColl.Count = 1 Then
            oPoint1 = oPointColl.Values(0)
        ElseIf oPointColl.Count = 2 Then
            oPoint1 = oPointColl.Values(0)
            oPoint2 = oPointColl.Values(1)
        End If


        Dim SymbolRotation As Integer = 0
        Dim myResultBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        'Application Name
        myResultBuffer = blkref.GetXDataForApplication("EnvelopeData")
        If Not myResultBuffer Is Nothing Then
            For Each TypedVal As TypedValue In myResultBuffer
                If TypedVal.TypeCode = 1040 Then
                    SymbolRotation = CInt(TypedVal.Value)
                    Exit For
                End If
            Next
        Else 'Done for getting the postion of port for other ports which are not allocated its position from NETLIST
            If Abs(oPoint1.X - oPoint2.X) < 0.1 Then
                If oPoint1.Y < oPoint2.Y Then
                    SymbolRotation = 0
                Else
                    SymbolRotation = 1
                End If
            Else
                If oPoint1.X < oPoint2.X Then
                    SymbolRotation = 4
                Else
                    SymbolRotation = 2
                End If
            End If
        End If
        '-----------------------------------------------------------------------------------------------------
        'This code block is used to get the proper postion of external port to get the proper alignment box
        '-----------------------------------------------------------------------------------------------------
        If SymbolRotation = 0 Then
            If oPoint1.Y > oPoint2.Y Then
                OPostion = oPoint2
                ObjectIdForInternalPort = oPointColl.Keys(1)
            Else
                OPostion = oPoint1
                ObjectIdForInternalPort = oPointColl.Keys(0)
            End If
        ElseIf SymbolRotation = 1 Then
            If oPoint1.Y > oPoint2.Y Then
                OPostion = oPoint1
                ObjectIdForInternalPort = oPointColl.Keys(0)
            Else
                OPostion = oPoint2
                ObjectIdForInternalPort = oPointColl.Keys(1)
            End If
        ElseIf SymbolRotation = 2 Then
            If oPoint1.X > oPoint2.X Then
                OPostion = oPoint1
                ObjectIdForInternalPort = oPointColl.Keys(0)
            Else
                OPostion = oPoint2
                ObjectIdForInternalPort = oPointColl.Keys(1)
            End If
        ElseIf SymbolRotation = 4 Then
            If oPoint1.X > oPoint2.X Then
                OPostion = oPoint2
                ObjectIdForInternalPort = oPointColl.Keys(1)
            Else
                OPostion = oPoint1
                ObjectIdForInternalPort = oPointColl.Keys(0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks each PORT block in the symbol's definition. A port within 0.001 of an
    ''' ISOPORTTERMINATOR of the same symbol is skipped. Any other port with no line or drawing
    ''' terminator, and not lying on another symbol's box outline, gets an error dot. Each dot is
    ''' placed through its own nested transaction.
    ''' </summary>
    Private Sub CheckSymbolPortConnection(blkRef As BlockReference)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim IsoPortSymCol As VB.Collection = IsSymbolHasTerminators(acTrans, blkRef)
            Dim Flag As Boolean = False
            Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            Dim myEnumerator As System.Collections.IEnumerator = blkTblRec.GetEnumerator()
            While (myEnumerator.MoveNext())
                Dim acEnt As DBObject = acTrans.GetObject(myEnumerator.Current, OpenMode.ForRead)
                If (TypeOf acEnt Is BlockReference) Then
                    Dim acBlkRef As BlockReference = acEnt
                    Dim BlkName As String = ""
                    If acBlkRef.IsDynamicBlock Then
                        Dim EntActDynBlkTblRec As BlockTableRecord
                        EntActDynBlkTblRec = acTrans.GetObject(acBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                        BlkName = EntActDynBlkTblRec.Name
                    Else
                        BlkName = acBlkRef.Name
                    End If
                    If BlkName.ToUpperInvariant = "PORT" Then
                        Dim InterPos As Point3d = acBlkRef.Position.TransformBy(blkRef.BlockTransform)
                        Flag = False
                        'Checking for Slipincartridge cover symbol because this symbol has multiple terminator
                        If IsoPortSymCol.Count > 0 Then
                            For index = 1 To IsoPortSymCol.Count
                                If (InterPos - IsoPortSymCol.Item(index)).Length <= ZeroLengthTol Then
                                    Flag = True
                                    Exit For
                                End If
                            Next
                        End If
                        If Flag = False Then
                            If Not IsSymbolPortConnected(blkRef, acBlkRef) Then
                                If Not (IsPointOnShapeBoundingBox(blkRef, InterPos.X, InterPos.Y)) Then
                                    InsertErrorDot(blkRef.ObjectId, acBlkRef.ObjectId)
                                End If
                            End If
                        End If
                    End If
                End If
            End While
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the world positions of all ISOPORTTERMINATOR blocks in the symbol's definition,
    ''' matched by reference name without case. An error returns the collection as far as it was
    ''' filled.
    ''' </summary>
    Private Function IsSymbolHasTerminators(acTrans As Transaction, blkref As BlockReference) As VB.Collection
        Dim IsoPortSymCol As New VB.Collection
        Try
            Dim Position As New Point3d
            Dim blkTblRec As BlockTableRecord = acTrans.GetObject(blkref.BlockTableRecord, OpenMode.ForRead)
            Dim myEnumerator As System.Collections.IEnumerator = blkTblRec.GetEnumerator()
            While (myEnumerator.MoveNext())
                Dim acEnt As DBObject = acTrans.GetObject(myEnumerator.Current, OpenMode.ForRead)
                If (TypeOf acEnt Is BlockReference) Then
                    Dim acBlkRef As BlockReference = acEnt
                    If acBlkRef.Name.ToUpperInvariant = "ISOPORTTERMINATOR" Then
                        Position = acBlkRef.Position.TransformBy(blkref.BlockTransform)
                        IsoPortSymCol.Add(Position)
                    End If
                End If
            End While
        Catch
        End Try
        Return IsoPortSymCol
    End Function
    ''' <summary>
    ''' Tests whether a point lies on another symbol's box outline, after rounding to three
    ''' decimals. It does when it is within the box's X range and within 0.01 of its bottom or top
    ''' edge, or within its Y range and within 0.01 of its left or right edge. The symbol's own box
    ''' is skipped, and interior points do not count. Example: for box X 0 to 10, Y 0 to 5, (4,
    ''' 5.004) gives True and (4, 2) gives False.
    ''' </summary>
    Private Function IsPointOnShapeBoundingBox(blkRef As BlockReference, X As Double, Y As Double) As Boolean
        Dim ShpAlignmentBoxData As AlignmentBoxData
        For Each ShpAlignmentBoxData In SymbolBoundingBoxColl
            If ShpAlignmentBoxData.ShapeHandle = blkRef.Handle.ToString Then Continue For
            If Round(X, 3) >= Round(ShpAlignmentBoxData.XMin, 3) And Round(X, 3) <= Round(ShpAlignmentBoxData.XMax, 3) Then
                If Abs(Round(Y, 3) - Round(ShpAlignmentBoxData.YMin, 3)) < 0.01 Then Return True
                If Abs(Round(Y, 3) - Round(ShpAlignmentBoxData.YMax, 3)) < 0.01 Then Return True
            End If

            If Round(Y, 3) >= Round(ShpAlignmentBoxData.YMin, 3) And Round(Y, 3) <= Round(ShpAlignmentBoxData.YMax, 3) Then
                If Abs(Round(X, 3) - Round(ShpAlignmentBoxData.XMin, 3)) < 0.01 Then Return True
                If Abs(Round(X, 3) - Round(ShpAlignmentBoxData.XMax, 3)) < 0.01 Then Return True
            End If
        Next
        Return False
    End Function

    Private Sub Log(ByVal str As String)
    End Sub

    ''' <summary>
    ''' Returns the PORT_NAME text, untrimmed, of a PORT block, with dynamic blocks matched by their
    ''' base definition name. Other blocks, or a missing tag, give an empty string. The tag is
    ''' compared exactly.
    ''' </summary>
    Private Function GetPortName(acTrans As Transaction, PortID As ObjectId) As String
        'Return the Port Name from attribute collection
        Dim oPortBlk As BlockReference
        oPortBlk = acTrans.GetObject(PortID, OpenMode.ForRead)

        Dim oAttrCol As AttributeCollection
        Dim oAttRef As AttributeReference
        Dim PortBlkName As String = ""
        If oPortBlk.IsDynamicBlock Then
            Dim IDynBlkTblRec As BlockTableRecord = acTrans.GetObject(oPortBlk.DynamicBlockTableRecord, OpenMode.ForRead)
            PortBlkName = IDynBlkTblRec.Name
        Else
            PortBlkName = oPortBlk.Name
        End If

        If PortBlkName.ToUpperInvariant = "PORT" Then
            oAttrCol = oPortBlk.AttributeCollection
            For Each attId As ObjectId In oAttrCol
                oAttRef = acTrans.GetObject(attId, OpenMode.ForRead)
                If oAttRef.Tag = "PORT_NAME" Then
                    Return oAttRef.TextString
                End If
            Next
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Without DualPortName xdata on the PORT_NAME attribute, the port name is returned. With it,
    ''' the values after the application name are a first name, a second name and a numeric flag.
    ''' Orifices get the first name, or an empty string if it is empty. Other symbols get the first
    ''' name only when the flag is 3, and the port name otherwise. Example: xdata (app, "A", "B",
    ''' "3") gives "A" for a non-orifice.
    ''' </summary>
    Private Function GetPortInternalName(acTrans As Transaction, PortID As ObjectId, IsOrifice As Boolean) As String
        'Return the Port Name from attribute collection
        Dim oPortBlk As BlockReference
        oPortBlk = acTrans.GetObject(PortID, OpenMode.ForRead)

        Dim oAttrCol As AttributeCollection
        Dim oAttRef As AttributeReference
        Dim PortBlkName As String = ""

        If oPortBlk.IsDynamicBlock Then
            Dim IDynBlkTblRec As BlockTableRecord = acTrans.GetObject(oPortBlk.DynamicBlockTableRecord, OpenMode.ForRead)
            PortBlkName = IDynBlkTblRec.Name
        Else
            PortBlkName = oPortBlk.Name
        End If
        Dim IsDualPort = 0
        Dim PortInternalName As String = ""
        Dim PortName As String = ""
        Dim FirstPortName As String = ""
        Dim SecondPortName As String = ""
        If PortBlkName.ToUpperInvariant = "PORT" Then
            oAttrCol = oPortBlk.AttributeCollection
            For Each attId As ObjectId In oAttrCol
                oAttRef = acTrans.GetObject(attId, OpenMode.ForRead)
                If oAttRef.Tag = "PORT_NAME" Then
                    PortName = oAttRef.TextString
                    Dim myResultBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                    myResultBuffer = oAttRef.GetXDataForApplication("DualPortName")
                    If Not myResultBuffer Is Nothing Then
                        Dim count As Integer = 0

                        For Each acTypVal As TypedValue In myResultBuffer
                            If count = 1 Then
                                FirstPortName = acTypVal.Value.ToString
                            ElseIf count = 2 Then
                                SecondPortName = acTypVal.Value.ToString
                            ElseIf count = 3 Then
                                IsDualPort = Integer.Parse(acTypVal.Value.ToString)
                            End If

                            count = count + 1
                        Next
                    Else
                        Return PortName
                    End If
                    Exit For
                End If
            Next
        End If
        If IsOrifice Then
            If FirstPortName <> "" Then
                Return FirstPortName
            End If
        Else
            If IsDualPort = 3 Then
                Return FirstPortName
            Else
                Return PortName
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    '''  Assigns Net pressure to entities
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub AssignNetPressureToEntities()
        ' Pushes each net's pressure into the drawing in two passes, skipping nets without a
        ' pressure. For ordinary components the pressure goes into the PortOpParams xdata of the
        ' matching port attribute. For components of type Port it becomes DesignPressure when not
        ' above RatedPressure, which defaults to 1.0E+14. Each line then gets DesignPressure on
        ' the same rule. Pressure text is converted to Double implicitly; text that does not parse
        ' throws and is ignored by the inner handlers.
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try

            Dim count As Integer = varSymbols.Count
            For i As Integer = 1 To count
                Dim oBlockRef As BlockReference = CType(varSymbols(i), BlockReference)
                For Each NetList As NetList In mvarNetLists
                    Dim modeldata As HyDrawSystem.Properties = Nothing
                    Dim designdata As HyDrawSystem.Properties = Nothing

                    If Not NetList.NetPressure Is Nothing Then
                        If NetList.NetPressure <> String.Empty Then
                            For Each NetElement As NetElement In NetList
                                ' An element belongs to this symbol when both its handle and its
                                ' current item ID match.
                                If NetElement.ComponentHandle = oBlockRef.ObjectId.Handle.ToString And NetElement.ItemID = oSymbolproperty.GetItemID(oBlockRef.ObjectId) Then
                                    If NetElement.ComponentType <> "Port" Then

                                        Dim blkTblRec As BlockTableRecord = acTrans.GetObject(oBlockRef.BlockTableRecord, OpenMode.ForRead)
                                        Dim myEnumerator As System.Collections.IEnumerator = blkTblRec.GetEnumerator()
                                        While (myEnumerator.MoveNext())
                                            Dim acEnt As DBObject = acTrans.GetObject(myEnumerator.Current, OpenMode.ForRead)
                                            If (TypeOf acEnt Is BlockReference) Then
                                                Dim acBlkRef As BlockReference = acEnt
                                                Dim BlkName As String = ""
                                                If acBlkRef.IsDynamicBlock Then
                                                    Dim EntActDynBlkTblRec As BlockTableRecord
                                                    EntActDynBlkTblRec = acTrans.GetObject(acBlkRef.DynamicBlockTableRecord, OpenMode.ForRead)
                                                    BlkName = EntActDynBlkTblRec.Name
                                                Else
                                                    BlkName = acBlkRef.Name
                                                End If
                                                If BlkName.ToUpperInvariant = "Port".ToUpperInvariant Then
                                                    Dim AttColl As New VB.Collection
                                                    Dim AttrColl As AttributeCollection = acBlkRef.AttributeCollection
                                                    For Each attId As ObjectId In AttrColl
                                                        Try
                                                            Dim oAttRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)
                                                            If oAttRef.Tag.ToUpperInvariant = "PORT_NAME" Then
                                                                If oAttRef.TextString = NetElement.PortName Then
                                                                    modeldata = oSymbolproperty.ReadModelProperties(oBlockRef)
                                                                    Dim PortOpParamsstr As String = String.Empty
                                                                    Dim RatedPress As Double = 1.0E+14
                                                                    Dim myResultBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                                                                    'Application Name
                                                                    myResultBuffer = oAttRef.GetXDataForApplication("PortOpParams")

                                                                    ' Only the first string of the old PortOpParams data
                                                                    ' is kept. It is written back followed by the net
                                                                    ' pressure as a second string.
                                                                    If Not myResultBuffer Is Nothing Then
                                                                        Dim valCount As Integer = 0
                                                                        For Each TypedVal As TypedValue In myResultBuffer
                                                                            If TypedVal.TypeCode = 1000 Then
                                                                                If valCount = 0 Then
                                                                                    PortOpParamsstr = TypedVal.Value
                                                                                End If
                                                                                valCount = valCount + 1
                                                                            End If
                                                                        Next
                                                                    End If
                                                                    Dim NewPressure As Double
                                                                    If NetList.NetPressure <> String.Empty Then
                                                                        NewPressure = NetList.NetPressure
                                                                    End If
                                                                    If Not modeldata Is Nothing Then
                                                                        If modeldata("RatedPressure").Value <> String.Empty Then
                                                                            RatedPress = modeldata("RatedPressure").Value
                                                                        End If
                                                                    End If
                                                                    If (NewPressure <= RatedPress) Then
                                                                        acBlkRef.UpgradeOpen()
                                                                        myResultBuffer = New ResultBuffer()
                                                                        myResultBuffer.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "PortOpParams"))
                                                                        myResultBuffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, PortOpParamsstr))
                                                                        myResultBuffer.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, NetList.NetPressure))
                                                                        ' AddXData registers PortOpParams and writes through
                                                                        ' its own nested transaction, replacing the
                                                                        ' attribute's PortOpParams data.
                                                                        AddXData(oAttRef.ObjectId, myResultBuffer)
                                                                    End If

                                                                    ' Leaves the Try block for this attribute only; the
                                                                    ' loop goes on with the remaining attributes.
                                                                    Exit Try
                                                                End If
                                                            End If
                                                        Catch
                                                        End Try
                                                    Next

                                                End If
                                            End If
                                        End While

                                    ElseIf NetElement.ComponentType = "Port" Then
                                        Try
                                            Dim modelentData As HyDrawSystem.Properties = oSymbolproperty.ReadModelProperties(oBlockRef)
                                            Dim designentData As HyDrawSystem.Properties = oSymbolproperty.ReadDesignProperties(oBlockRef)
                                            Dim newPres As Double
                                            Dim PressureforPortCheck As Double = 1.0E+14

                                            If Not designentData Is Nothing Then
                                                If NetList.NetPressure <> String.Empty Then
                                                    newPres = NetList.NetPressure
                                                End If
                                            End If
                                            If Not modelentData Is Nothing Then
                                                If modelentData("RatedPressure").Value <> String.Empty Then
                                                    PressureforPortCheck = modelentData("RatedPressure").Value
                                                End If
                                            End If

                                            ' Example: a net pressure of "210" with RatedPressure
                                            ' "250" writes DesignPressure 210. With "160" the
                                            ' value is left unchanged, but SaveDesignProperties
                                            ' still saves the design data.
                                            If (newPres <= PressureforPortCheck) Then
                                                If Not designentData Is Nothing Then
                                                    If Not designentData("DesignPressure") Is Nothing Then
                                                        designentData("DesignPressure").Value = NetList.NetPressure
                                                    End If
                                                End If
                                            End If

                                            oSymbolproperty.SaveDesignProperties(oBlockRef, designentData)
                                        Catch
                                        End Try
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            Next
            ' Second pass over the lines. Each line's properties are read through
            ' ConnectionProperties. DesignPressure is updated when the net pressure does not
            ' exceed the line's RatedPressure, which defaults to 1.0E+14. NewPress stays 0 when
            ' the line has no design data.
            Dim _connProp As New HyDrawCAD_Connections.ConnectionProperties(acDoc)
            For Each NetList As NetList In mvarNetLists
                Dim modeldata As HyDrawSystem.Properties = Nothing
                If Not NetList.NetPressure Is Nothing Then
                    If NetList.NetPressure <> String.Empty Then
                        For Each NetElement As NetElement In NetList
                            For Each oConn As HyDrawCAD_Connections.Connection In oConnections.Connections.Values
                                Dim acPoly As Polyline = acTrans.GetObject(oConn.ObjectId, OpenMode.ForRead)

                                If acPoly.ObjectId.Handle.ToString = NetElement.ComponentHandle Then
                                    'Getting the modelvalue based on the symbol name
                                    Try

                                        Dim conn As New HyDrawSystem.Connection
                                        _connProp.ReadData(acPoly, conn)
                                        Dim RatedPress As Double = 1.0E+14

                                        If Not conn Is Nothing Then

                                            If Not (conn.ModelData Is Nothing) And Not (conn.ModelData("RatedPressure") Is Nothing) Then
                                                If Not conn.ModelData("RatedPressure").Value = String.Empty Then
                                                    RatedPress = conn.ModelData("RatedPressure").Value
                                                End If
                                            End If
                                            Dim NewPress As Double
                                            If Not (conn.DesignData Is Nothing) Then
                                                If Not NetList.NetPressure = String.Empty Then
                                                    NewPress = NetList.NetPressure
                                                End If
                                            End If
                                            If (NewPress <= RatedPress) Then
                                                If Not (conn.DesignData Is Nothing) Then
                                                    If Not (conn.DesignData("DesignPressure") Is Nothing) Then
                                                        conn.DesignData("DesignPressure").Value = NetList.NetPressure
                                                        oSymbolproperty.UpadateDesignPropertyValue(acPoly, conn.DesignData("DesignPressure"))

                                                    End If
                                                End If
                                            End If
                                        End If
                                    Catch
                                    End Try

                                End If

                                acPoly.Dispose()
                            Next

                        Next

                    End If

                End If
            Next
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Registers PortOpParams, then replaces the entity's xdata for the applications named in
    ''' BufferIn. Any application other than PortOpParams used in the buffer must already be
    ''' registered.
    ''' </summary>
    Public Sub AddXData(EntityID As ObjectId, BufferIn As ResultBuffer)
        AddXDataApp()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim acEntity As Entity = acTrans.GetObject(EntityID, OpenMode.ForWrite)
            acEntity.XData = BufferIn
            acEntity.Dispose()
            acTrans.Commit()

        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Registers PortOpParams in the application table when it is absent, inside its own locked
    ''' transaction.
    ''' </summary>
    Public Sub AddXDataApp()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            Dim AcRegAppTbl As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
            Dim acRegApp As RegAppTableRecord

            If Not AcRegAppTbl.Has("PortOpParams") Then
                acRegApp = New RegAppTableRecord
                acRegApp.Name = "PortOpParams"
                AcRegAppTbl.Add(acRegApp)
                acTrans.AddNewlyCreatedDBObject(acRegApp, True)
            End If

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            acDocLock.Dispose()
        End Try
    End Sub
End Class
