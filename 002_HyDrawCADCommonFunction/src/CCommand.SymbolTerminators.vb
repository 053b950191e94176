Option Strict Off
Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports ObvaRia
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Autodesk.AutoCAD.Colors
Imports System.Math
Imports System.Data.OleDb
Imports VestLocalization
Imports HyDrawCAD_PropertyManager
Imports HyDrawCAD_ObjectsManager
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand


#Region "Terminator"
    ''' <summary>
    ''' Collects into subsysportlist the position of the port block whose handle equals PortHandle,
    ''' searching the sub-symbol's definition and one further level of nested blocks. The list is
    ''' ByRef and is only appended to, so a caller can gather ports across several calls. Positions
    ''' found at the first level are in the sub-symbol's block-definition coordinates, not world
    ''' coordinates. Any exception ends the search silently, and points already added stay in the
    ''' list.
    ''' </summary>
    Private Shared Sub GetAllPortsInsideSubSymbol(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal SubSystemblkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByRef subsysportlist As List(Of Autodesk.AutoCAD.Geometry.Point3d), ByVal oSymbolProperty As ObvaRia.SymbolProperty, ByVal PortHandle As String)
        Try
            ' Walks the block definition shared by every insert of this sub-symbol, not the
            ' reference itself. That is why the result is expressed in definition space.
            Dim BTR As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = acTrans.GetObject(SubSystemblkRef.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
            Dim i As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator
            i = BTR.GetEnumerator
            While i.MoveNext
                Dim dbobj As Autodesk.AutoCAD.DatabaseServices.DBObject = acTrans.GetObject(i.Current, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If TypeOf (dbobj) Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                    Dim objblkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference
                    objblkRef = dbobj
                    ' A match needs all three tests: the insert's block name is "port" (case
                    ' ignored), its handle value equals PortHandle, and the component type
                    ' reported for it is not "port". With Option Strict Off the string PortHandle
                    ' is converted for the numeric comparison, so it must hold the handle as
                    ' decimal text. VB's And does not short-circuit, so GetComponentType runs for
                    ' every nested insert.
                    If (objblkRef.Name.ToLowerInvariant = "port") And dbobj.Handle.Value = (PortHandle) And (oSymbolProperty.GetComponentType(objblkRef).ToLowerInvariant <> "port") Then
                        subsysportlist.Add(objblkRef.Position) '新增點位置
                    Else
                        ' Inserts that count as valid sub-systems are not entered, so ports inside
                        ' another sub-system are never collected. Any other insert, including a
                        ' port whose handle differs, is opened one level down.
                        If oSymbolProperty.IsValidSubSystem(dbobj.ObjectId) Then
                            'Break, we don't go further.
                        Else
                            'Check if there is another system, but exclude title block 
                            Dim SubSubsyspidblkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference
                            SubSubsyspidblkRef = objblkRef
                            ' The second-level search covers only this one nested definition.
                            ' Inserts inside it are checked for the port but are never descended
                            ' into further.
                            Dim SubSubsyspidBTR As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = acTrans.GetObject(SubSubsyspidblkRef.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                            Dim blkname As String = ""
                            Dim k As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator
                            k = SubSubsyspidBTR.GetEnumerator
                            While k.MoveNext
                                Dim dbobj2 As Autodesk.AutoCAD.DatabaseServices.DBObject = acTrans.GetObject(k.Current, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                                If TypeOf (dbobj2) Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                                    Dim objblkRef2 As Autodesk.AutoCAD.DatabaseServices.BlockReference

                                    objblkRef2 = dbobj2
                                    If (objblkRef2.Name.ToLowerInvariant = "port") And dbobj2.Handle.Value = (PortHandle) And (oSymbolProperty.GetComponentType(objblkRef2).ToLowerInvariant <> "port") Then
                                        ' A port found one level down sits in the nested block's
                                        ' own coordinates. Transforming it by the nested insert's
                                        ' BlockTransform brings it into the outer sub-symbol's
                                        ' definition space, the same space as first-level results.
                                        ' For example, a port at (1,0,0) inside an insert placed
                                        ' at (10,5,0) with no rotation or scale is added as
                                        ' (11,5,0).
                                        subsysportlist.Add(objblkRef2.Position.TransformBy(objblkRef.BlockTransform)) '新增轉換後點位置 Added on 2014/02/28

                                    Else
                                        '8/2/2012, We don't go further
                                        'Check if there is another system, but exclude title block 
                                    End If
                                Else
                                    'Break, not interested
                                End If
                            End While
                        End If
                    End If
                Else
                    'Break, not interested
                End If
            End While
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Applies the same transformation matrix to every terminator in model space that belongs to
    ''' the symbol with the given handle, so terminators follow a symbol that has been moved or
    ''' aligned. Terminators in other layouts or nested in blocks are not visited. Exceptions are
    ''' swallowed, so a failure partway leaves earlier terminators already transformed within the
    ''' caller's transaction.
    ''' </summary>
    Public Shared Sub RelocateTerminatorsInAlignedSymbols(ByVal acDocument As Autodesk.AutoCAD.ApplicationServices.Document, ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal SymbolHandle As Autodesk.AutoCAD.DatabaseServices.Handle, ByVal displacement As Autodesk.AutoCAD.Geometry.Matrix3d)
        Try

            Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable
            acBlkTbl = acTrans.GetObject(acDocument.Database.BlockTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            Dim acBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
            ' Only model space is enumerated, opened read-only. Each terminator is upgraded
            ' individually when it needs changing.
            acBlkTblRec = acTrans.GetObject(acBlkTbl(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            Dim i As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator
            i = acBlkTblRec.GetEnumerator
            While i.MoveNext
                Dim acEnt As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(i.Current, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If TypeOf (acEnt) Is Autodesk.AutoCAD.DatabaseServices.BlockReference Then
                    Dim blkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference
                    blkRef = acEnt

                    Dim rb As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                    ' A block reference counts as a terminator only when it has extended data
                    ' under the terminator application name. Inserts without it return Nothing and
                    ' are skipped.
                    rb = blkRef.GetXDataForApplication(TerminatorXdataAppName)
                    If rb IsNot Nothing Then
                        ' The owner ID stored in the terminator's extended data is compared with
                        ' the decimal text of the symbol's handle value. A terminator stored with
                        ' any other format for that ID is never matched.
                        If GetTerminatorSymbolID(rb) = SymbolHandle.Value.ToString Then
                            '2/22/2022, handles a case with null terminator
                            Dim xMatrix As Autodesk.AutoCAD.Geometry.Matrix3d
                            ' A matrix whose sixteen entries are all zero. The displacement is
                            ' applied only when it differs from this matrix, so a caller passing
                            ' such a matrix leaves every terminator untouched.
                            xMatrix = New Matrix3d(New Double(15) {})
                            If xMatrix = displacement Then
                                'No need to alter anything
                            Else
                                ' The entity was opened for read during enumeration and must be
                                ' upgraded before TransformBy can modify it.
                                blkRef.UpgradeOpen()
                                blkRef.TransformBy(displacement)
                            End If
                        End If
                    End If
                End If
            End While

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds a symbol's terminators. It erases every existing terminator tagged with the
    ''' symbol's handle, remembers the port ID each one was attached to, and then inserts a fresh
    ''' terminator for each remembered port. The new terminators are therefore placed by
    ''' InsertTermininator's current rules rather than copied from the old geometry. If erasing
    ''' fails with an exception, nothing is reinserted.
    ''' </summary>
    Public Sub UpdateSymbolTerminater(ByVal acDocument As Autodesk.AutoCAD.ApplicationServices.Document, ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal Symbol As Autodesk.AutoCAD.DatabaseServices.BlockReference)
        Try

            Dim SelectedObjectIDs() As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Dim TypeFilter(0) As Autodesk.AutoCAD.DatabaseServices.TypedValue
            ' DXF group code 1001 is the extended-data application name, so SelectAll returns only
            ' entities carrying terminator extended data, across the whole drawing.
            TypeFilter.SetValue(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, TerminatorXdataAppName), 0)
            Dim sFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(TypeFilter)
            Dim sSet As Autodesk.AutoCAD.EditorInput.PromptSelectionResult
            sSet = acDocument.Editor.SelectAll(sFilter)
            Dim ss As Autodesk.AutoCAD.EditorInput.SelectionSet
            ss = sSet.Value
            Dim Portavail As String() = Nothing
            'Get ss object
            '7/31/2015, Modified to locate terminators according to previously determined co-ordinate scheme.
            'In970C AutoCAD, we add extended data for explicit port to help determine the location of terminator,
            '6/7/2018, "(sSet.Status = PromptStatus.OK) And (Not ss Is Nothing)" to " sSet.Status = 5100 'PromptStatus.OK). Looks like the compiler has a bit problem in this small case
            If sSet.Status = 5100 Then 'PromptStatus.OK Then
                ss = sSet.Value
                If Not ss Is Nothing Then
                    'Part 2
                    SelectedObjectIDs = ss.GetObjectIds '8/23/2012
                    'End Part 2

                    For Each SelectedObjectID As Autodesk.AutoCAD.DatabaseServices.ObjectId In SelectedObjectIDs
                        Dim acEnt As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(SelectedObjectID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                        Dim rb As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                        rb = acEnt.GetXDataForApplication(TerminatorXdataAppName)
                        If rb IsNot Nothing Then
                            If GetTerminatorSymbolID(rb) = Symbol.Handle.Value.ToString Then
                                Dim PortID As String
                                ' The port ID must be read before Erase, because it is needed
                                ' afterwards to recreate the terminator at the same port.
                                PortID = GetTerminatorPortID(rb)
                                acEnt.UpgradeOpen()
                                acEnt.Erase()
                                ' Grows the array by one slot per erased terminator. The first
                                ' ReDim gives length 1, and each later ReDim to the current Length
                                ' adds one more slot. After two terminators, the array has length
                                ' 2 and their port IDs sit at indices 0 and 1, in selection order.
                                If Portavail Is Nothing Then
                                    ReDim Preserve Portavail(0)
                                Else
                                    ReDim Preserve Portavail(Portavail.Length)
                                End If
                                Portavail(Portavail.Length - 1) = PortID
                            End If
                        End If
                    Next
                End If
            End If
            'Locate new terminator
            If Portavail IsNot Nothing Then
                ' Reinsertion happens only after every old terminator has been erased, so the
                ' selection gathered above never contains the new ones. Entries that are Nothing
                ' are skipped, and one terminator is inserted per remaining entry, duplicates
                ' included.
                For i As Integer = 0 To Portavail.Length - 1
                    If Portavail(i) IsNot Nothing Then
                        InsertTermininator(Symbol.ObjectId, Portavail(i))
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sets the rotation of every terminator belonging to the symbol with the given handle to
    ''' RotationAngle. The assignment replaces the terminator's rotation rather than adding to it,
    ''' so callers must pass the final angle, in radians as Rotation expects. Terminators of other
    ''' symbols keep their rotation.
    ''' </summary>
    Public Shared Sub RotateSymbolTerminators(ByVal acDocument As Autodesk.AutoCAD.ApplicationServices.Document, ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal SymbolHandle As Autodesk.AutoCAD.DatabaseServices.Handle, ByVal RotationAngle As Double)
        Try

            Dim SelectedObjectIDs() As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Dim TypeFilter(0) As Autodesk.AutoCAD.DatabaseServices.TypedValue
            TypeFilter.SetValue(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, TerminatorXdataAppName), 0)
            Dim sFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(TypeFilter)
            Dim sSet As Autodesk.AutoCAD.EditorInput.PromptSelectionResult
            sSet = acDocument.Editor.SelectAll(sFilter)
            Dim ss As Autodesk.AutoCAD.EditorInput.SelectionSet
            ss = sSet.Value
            Dim Portavail As String() = Nothing
            'Get ss object
            '7/31/2015, Modified to locate terminators according to previously determined co-ordinate scheme.
            'In970C AutoCAD, we add extended data for explicit port to help determine the location of terminator,
            '6/7/2018, "(sSet.Status = PromptStatus.OK) And (Not ss Is Nothing)" to " sSet.Status = 5100 'PromptStatus.OK). Looks like the compiler has a bit problem in this small case
            If sSet.Status = 5100 Then 'PromptStatus.OK Then
                ss = sSet.Value
                If Not ss Is Nothing Then
                    'Part 2
                    SelectedObjectIDs = ss.GetObjectIds '8/23/2012
                    'End Part 2

                    For Each SelectedObjectID As Autodesk.AutoCAD.DatabaseServices.ObjectId In SelectedObjectIDs
                        Dim acEnt As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(SelectedObjectID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                        Dim rb As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                        rb = acEnt.GetXDataForApplication(TerminatorXdataAppName)
                        If rb IsNot Nothing Then
                            Dim termBlkref As Autodesk.AutoCAD.DatabaseServices.BlockReference
                            ' The cast to BlockReference is made before the owner check, so every
                            ' entity tagged with terminator extended data is expected to be a
                            ' block reference. Any other kind raises an exception here, which ends
                            ' the loop for all remaining entities.
                            termBlkref = acEnt
                            If GetTerminatorSymbolID(rb) = SymbolHandle.Value.ToString Then
                                'Rotate terminator
                                termBlkref.UpgradeOpen()
                                ' Rotation turns the reference about its own insertion point, so
                                ' the terminator's position is unchanged. Only its orientation
                                ' follows the symbol.
                                termBlkref.Rotation = RotationAngle
                            Else
                                'No change
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Erases every terminator whose extended data names the symbol with the given handle. Callers
    ''' use this when the symbol itself is removed, and may also use it before reinserting.
    ''' Terminators of other symbols are left alone, and an exception stops the loop with earlier
    ''' erasures kept in the transaction.
    ''' </summary>
    Public Shared Sub DeleteSymbolTerminators(ByVal acDocument As Autodesk.AutoCAD.ApplicationServices.Document, ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal SymbolHandle As Autodesk.AutoCAD.DatabaseServices.Handle)
        Try
            Dim SelectedObjectIDs() As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Dim TypeFilter(0) As Autodesk.AutoCAD.DatabaseServices.TypedValue
            TypeFilter.SetValue(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, TerminatorXdataAppName), 0)
            Dim sFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(TypeFilter)
            Dim sSet As Autodesk.AutoCAD.EditorInput.PromptSelectionResult
            sSet = acDocument.Editor.SelectAll(sFilter)
            Dim ss As Autodesk.AutoCAD.EditorInput.SelectionSet
            ss = sSet.Value
            Dim Portavail As String() = Nothing
            'Get ss object
            '7/31/2015, Modified to locate terminators according to previously determined co-ordinate scheme.
            'In970C AutoCAD, we add extended data for explicit port to help determine the location of terminator,
            '6/7/2018, "(sSet.Status = PromptStatus.OK) And (Not ss Is Nothing)" to " sSet.Status = 5100 'PromptStatus.OK). Looks like the compiler has a bit problem in this small case
            If sSet.Status = 5100 Then 'PromptStatus.OK Then
                ss = sSet.Value
                If Not ss Is Nothing Then
                    'Part 2
                    SelectedObjectIDs = ss.GetObjectIds '8/23/2012
                    'End Part 2

                    For Each SelectedObjectID As Autodesk.AutoCAD.DatabaseServices.ObjectId In SelectedObjectIDs
                        Dim acEnt As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(SelectedObjectID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                        Dim rb As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                        rb = acEnt.GetXDataForApplication(TerminatorXdataAppName)
                        If rb IsNot Nothing Then
                            ' Matching uses the same decimal-handle comparison as the move, rotate
                            ' and rebuild methods, so all four agree on which terminators belong
                            ' to a symbol.
                            If GetTerminatorSymbolID(rb) = SymbolHandle.Value.ToString Then
                                acEnt.UpgradeOpen()
                                acEnt.Erase()
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Options"
    ''' <summary>
    ''' Asks the user which item kinds to include and writes the answers into the four ByRef flags.
    ''' It returns True when a choice was completed and False when a prompt does not end OK. A
    ''' single keyword sets a preset combination, while the more-options keyword asks four yes/no
    ''' questions in turn. When the keyword matches no branch, the function reaches its end and
    ''' returns False.
    ''' </summary>
    Public Shared Function GetItemsIncludedForColate(ByVal acDoc As Document, ByRef IncludeComponents As Boolean, ByRef IncludePorts As Boolean, ByRef IncludeComponentAccessories As Boolean, ByRef IncludeSystemAccessories As Boolean) As Boolean
        Dim Resman As New ResManager
        ' Keywords and the prompt text come from localized resources, so the same resource keys
        ' must be used when comparing the result below.
        Dim pkoItemsIncluded As New PromptKeywordOptions(Resman.GetString("SpecifyItemsIncluded"))
        Dim pr As PromptResult
        pkoItemsIncluded.Keywords.Add(Resman.GetString("PromptoptionComponents"))
        pkoItemsIncluded.Keywords.Add(Resman.GetString("PromptoptionExternalports_DispName"))
        pkoItemsIncluded.Keywords.Add(Resman.GetString("PromptoptionAccessories"))
        pkoItemsIncluded.Keywords.Add(Resman.GetString("PromptoptionIncludeAll"))
        pkoItemsIncluded.Keywords.Add(Resman.GetString("PromptoptionMoreOptions"))
        ' The include-all keyword is the default. The Include resource tested first below is never
        ' added as a keyword; it only widens what the first branch accepts.
        pkoItemsIncluded.Keywords.Default = Resman.GetString("PromptoptionIncludeAll")

        pkoItemsIncluded.AllowNone = False
        pr = acDoc.Editor.GetKeywords(pkoItemsIncluded)
        If pr.Status = PromptStatus.OK Then
            ' Matching uses Contains, which tests whether the keyword text contains the returned
            ' string, not equality. Branches are tested in order, so a result that occurs inside
            ' the include-all text is taken by this branch before the later ones are tried.
            If Resman.GetString("PromptoptionInclude").Contains(pr.StringResult) Or Resman.GetString("PromptoptionIncludeAll").Contains(pr.StringResult) Then
                IncludeComponents = True
                IncludePorts = True
                IncludeComponentAccessories = True
                IncludeSystemAccessories = True
                Return True
            ElseIf Resman.GetString("PromptoptionComponents").Contains(pr.StringResult) Then
                ' This preset leaves IncludePorts as the caller passed it, unlike the other
                ' presets, which set all four flags.
                IncludeComponents = True
                IncludeComponentAccessories = False
                IncludeSystemAccessories = False
                Return True
            ElseIf Resman.GetString("PromptoptionExternalports_DispName").Contains(pr.StringResult) Then
                IncludeComponents = False
                IncludePorts = True
                IncludeComponentAccessories = False
                IncludeSystemAccessories = False
                Return True
            ElseIf Resman.GetString("PromptoptionAccessories").Contains(pr.StringResult) Then
                ' Choosing accessories turns on both component and system accessories together.
                ' Separate control over them is available only through more options.
                IncludeComponents = False
                IncludePorts = False
                IncludeComponentAccessories = True
                IncludeSystemAccessories = True
                Return True
            ElseIf Resman.GetString("PromptoptionMoreOptions").Contains(pr.StringResult) Then
                ' One options object serves all four yes/no questions. Only its message changes
                ' between prompts, so the Yes/No keywords and the Yes default carry over.
                Dim pkoIncludeComponent As New PromptKeywordOptions("")
                pkoIncludeComponent.Message = Resman.GetString("PromptOptionIncludeComponents")
                pkoIncludeComponent.Keywords.Add(Resman.GetString("PromptDoptionYes"))
                pkoIncludeComponent.Keywords.Add(Resman.GetString("PromptDoptionNo"))
                pkoIncludeComponent.Keywords.Default = Resman.GetString("PromptDoptionYes")
                pr = acDoc.Editor.GetKeywords(pkoIncludeComponent)
                If pr.Status = PromptStatus.OK Then
                    ' Yes is an exact string comparison. Any other OK result, such as No, clears
                    ' the flag.
                    If pr.StringResult = Resman.GetString("PromptDoptionYes") Then
                        IncludeComponents = True
                    Else
                        IncludeComponents = False
                    End If
                Else
                    ' Cancelling any question returns False at once. Flags already answered in
                    ' earlier questions keep their new values, so callers should ignore all flags
                    ' on False.
                    Return False
                End If

                ' Second question: the ports flag, asked after components and before the two
                ' accessory flags.
                pkoIncludeComponent.Message = Resman.GetString("PromptoptionPort")
                pr = acDoc.Editor.GetKeywords(pkoIncludeComponent)
                If pr.Status = PromptStatus.OK Then
                    If pr.StringResult = Resman.GetString("PromptDoptionYes") Then
                        IncludePorts = True
                    Else
                        IncludePorts = False
                    End If
                Else
                    Return False
                End If

                ' Third question: component accessories, reusing the same yes/no keywords.
                pkoIncludeComponent.Message = Resman.GetString("PromptMIncludeComponentAccessories")
                pr = acDoc.Editor.GetKeywords(pkoIncludeComponent)
                If pr.Status = PromptStatus.OK Then
                    If pr.StringResult = Resman.GetString("PromptDoptionYes") Then
                        IncludeComponentAccessories = True
                    Else
                        IncludeComponentAccessories = False
                    End If
                Else
                    Return False
                End If

                ' Fourth question: system accessories. Answering it completes the sequence, and
                ' the function returns True.
                pkoIncludeComponent.Message = Resman.GetString("PromptMIncludeSystemAccessories")
                pr = acDoc.Editor.GetKeywords(pkoIncludeComponent)
                If pr.Status = PromptStatus.OK Then
                    If pr.StringResult = Resman.GetString("PromptDoptionYes") Then
                        IncludeSystemAccessories = True
                    Else
                        IncludeSystemAccessories = False
                    End If
                Else
                    Return False
                End If

                Return True
            End If
        Else
            ' Any non-OK status from the first prompt, such as cancel, returns False and leaves
            ' all four flags untouched.
            Return False
        End If
        Resman = Nothing

    End Function

    ''' <summary>
    ''' Works like GetItemsIncludedForColate, but the fourth flag says whether child items are
    ''' included instead of ports. The presets set all four flags. Completing the more-options
    ''' questions returns True, and cancelling any prompt returns False.
    ''' </summary>
    Public Shared Function GetItemsIncluded(ByVal acDoc As Document, ByRef IncludeComponents As Boolean, ByRef IncludeComponentAccessories As Boolean, ByRef IncludeSystemAccessories As Boolean, ByRef IncludeSubItems As Boolean) As Boolean
        Dim Resman As New ResManager
        Dim pkoItemsIncluded As New PromptKeywordOptions(Resman.GetString("SpecifyItemsIncluded"))
        Dim pr As PromptResult
        pkoItemsIncluded.Keywords.Add(Resman.GetString("PromptoptionComponents"))
        pkoItemsIncluded.Keywords.Add(Resman.GetString("PromptoptionAccessories"))
        ' The same resource string serves as a keyword here and later as the message of the last
        ' yes/no question.
        pkoItemsIncluded.Keywords.Add(Resman.GetString("IncludeChildItems"))

        pkoItemsIncluded.Keywords.Add(Resman.GetString("PromptoptionIncludeAll"))
        pkoItemsIncluded.Keywords.Add(Resman.GetString("PromptoptionMoreOptions"))
        pkoItemsIncluded.Keywords.Default = Resman.GetString("PromptoptionIncludeAll")
        pkoItemsIncluded.AllowNone = False
        pr = acDoc.Editor.GetKeywords(pkoItemsIncluded)
        If pr.Status = PromptStatus.OK Then
            ' Contains matching in branch order decides the keyword, as in the other function. A
            ' result found inside the include-all text therefore sets every flag.
            If Resman.GetString("PromptoptionInclude").Contains(pr.StringResult) Or Resman.GetString("PromptoptionIncludeAll").Contains(pr.StringResult) Then
                IncludeComponents = True
                IncludeComponentAccessories = True
                IncludeSystemAccessories = True
                IncludeSubItems = True
                Return True
            ElseIf Resman.GetString("PromptoptionComponents").Contains(pr.StringResult) Then
                IncludeComponents = True
                IncludeComponentAccessories = False
                IncludeSystemAccessories = False
                IncludeSubItems = False
                Return True
            ElseIf Resman.GetString("PromptoptionAccessories").Contains(pr.StringResult) Then
                IncludeComponents = False
                IncludeComponentAccessories = True
                IncludeSystemAccessories = True
                IncludeSubItems = False
                Return True
            ElseIf Resman.GetString("IncludeChildItems").Contains(pr.StringResult) Then
                ' The child-items preset also includes components, because sub-items are listed
                ' under their components, but it excludes both accessory kinds.
                IncludeComponents = True
                IncludeSubItems = True
                IncludeComponentAccessories = False
                IncludeSystemAccessories = False
                Return True
            ElseIf Resman.GetString("PromptoptionMoreOptions").Contains(pr.StringResult) Then
                ' The four questions are asked in a fixed order: components, component
                ' accessories, system accessories, then child items. A cancel at any point returns
                ' False with earlier answers already written.
                Dim pkoIncludeComponent As New PromptKeywordOptions("")
                pkoIncludeComponent.Message = Resman.GetString("PromptOptionIncludeComponents")
                pkoIncludeComponent.Keywords.Add(Resman.GetString("PromptDoptionYes"))
                pkoIncludeComponent.Keywords.Add(Resman.GetString("PromptDoptionNo"))
                pkoIncludeComponent.Keywords.Default = Resman.GetString("PromptDoptionYes")
                pr = acDoc.Editor.GetKeywords(pkoIncludeComponent)
                If pr.Status = PromptStatus.OK Then
                    If pr.StringResult = Resman.GetString("PromptDoptionYes") Then
                        IncludeComponents = True
                    Else
                        IncludeComponents = False
                    End If
                Else
                    ' Leaving at the first question changes no flags. Leaving at a later one keeps
                    ' the answers already given.
                    Return False
                End If

                ' Second question: component accessories.
                pkoIncludeComponent.Message = Resman.GetString("PromptMIncludeComponentAccessories")
                pr = acDoc.Editor.GetKeywords(pkoIncludeComponent)
                If pr.Status = PromptStatus.OK Then
                    If pr.StringResult = Resman.GetString("PromptDoptionYes") Then
                        IncludeComponentAccessories = True
                    Else
                        IncludeComponentAccessories = False
                    End If
                Else
                    Return False
                End If

                ' Third question: system accessories.
                pkoIncludeComponent.Message = Resman.GetString("PromptMIncludeSystemAccessories")

                pr = acDoc.Editor.GetKeywords(pkoIncludeComponent)
                If pr.Status = PromptStatus.OK Then
                    If pr.StringResult = Resman.GetString("PromptDoptionYes") Then
                        IncludeSystemAccessories = True
                    Else
                        IncludeSystemAccessories = False
                    End If
                Else
                    Return False
                End If


                ' Last question. Its message reuses the child-items keyword text as the prompt.
                pkoIncludeComponent.Message = Resman.GetString("IncludeChildItems")

                pr = acDoc.Editor.GetKeywords(pkoIncludeComponent)
                If pr.Status = PromptStatus.OK Then
                    ' Only an exact Yes turns child items on.
                    If pr.StringResult = Resman.GetString("PromptDoptionYes") Then
                        IncludeSubItems = True
                    Else
                        IncludeSubItems = False
                    End If
                Else
                    Return False
                End If

                Return True
            End If
        Else
            ' A non-OK first prompt leaves every flag as the caller passed it.
            Return False
        End If
        Resman = Nothing
    End Function

    ''' <summary>
    ''' Asks one yes/no question and sets UseItemID from the answer. Yes is the default keyword.
    ''' </summary>
    Public Shared Function GetItemIDIncluded(ByVal acDoc As Document, ByRef UseItemID As Boolean) As Boolean
        Dim Resman As New ResManager
        Dim pkoItemIDIncluded As New PromptKeywordOptions(Resman.GetString("PromptoptionUseItemID"))
        Dim pr As PromptResult
        pkoItemIDIncluded.Keywords.Add(Resman.GetString("PromptDoptionYes"))
        pkoItemIDIncluded.Keywords.Add(Resman.GetString("PromptDoptionNo"))
        pkoItemIDIncluded.Keywords.Default = Resman.GetString("PromptDoptionYes")
        pr = acDoc.Editor.GetKeywords(pkoItemIDIncluded)
        ' When the prompt does not end OK, UseItemID keeps the value the caller passed in.
        If pr.Status = PromptStatus.OK Then
            ' Only an exact match with the Yes text sets the flag. Any other keyword returned
            ' clears it.
            If pr.StringResult = Resman.GetString("PromptDoptionYes") Then
                UseItemID = True
            Else
                UseItemID = False
            End If
        End If
        Resman = Nothing
        Return pr.Status = PromptStatus.OK
    End Function
#End Region
End Class
End Namespace
