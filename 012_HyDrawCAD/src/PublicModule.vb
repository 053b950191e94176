Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD2024_Utility

''' <summary>
''' Helpers of the event handler over the drawing's edit record ("AddEditType", written by the
''' Library Explorer when a symbol or master is opened for editing) and its queue of nested blocks.
''' </summary>
Public Module PublicModule
    Private Const EditXRecordName As String = "AddEditType"
    Private Const NestedBlockXRecordName As String = "NestedBlockList"

    ''' <summary>Stored as an Int32 at index 1 of the edit record, with the Library Explorer's numbers.</summary>
    Public Enum EditMode
        IsEditMaster = 1
        IsAddMaster = 2
        IsEditSymbol = 3
        IsBuildSymbol = 4
        None
    End Enum

    ''' <summary>Stored as an Int32 at index 7 of the edit record.</summary>
    Public Enum EditorType
        IsSymbolEditor = 1
        IsBlockEditor = 2
        IsLibraryEditor = 3
        None
    End Enum

    Public Sub log(ByVal message As String)
        Trace.WriteLine(message)
    End Sub

    Private Function ReadEditRecord() As TypedValue()
        Dim rb As ResultBuffer = CCommand.ReadDocumentXData(EditXRecordName)
        If rb Is Nothing Then Return Nothing
        Return rb.AsArray()
    End Function

    ''' <summary>The edit mode, with the editor type and the library type of the edit record.</summary>
    Public Function ReadEditModeAndTypeFromXData(ByRef oEditorType As EditorType, ByRef LibraryType As String) As EditMode
        Dim xData() As TypedValue = ReadEditRecord()
        If xData Is Nothing OrElse xData.Length < 8 Then Return EditMode.None
        LibraryType = xData(3).Value.ToString()
        oEditorType = CType(CInt(xData(7).Value), EditorType)
        Return CType(CInt(xData(1).Value), EditMode)
    End Function

    ''' <summary>The edit mode, with the library type and the name of the edited symbol's block.</summary>
    Public Function ReadEditModeFromXData(ByRef LibraryType As String, ByRef BlockName As String) As EditMode
        Dim xData() As TypedValue = ReadEditRecord()
        If xData Is Nothing OrElse xData.Length < 4 Then Return EditMode.None
        BlockName = IO.Path.GetFileNameWithoutExtension(xData(0).Value.ToString())
        LibraryType = xData(3).Value.ToString()
        Return CType(CInt(xData(1).Value), EditMode)
    End Function

    ''' <summary>True when the drawing holds an edit record; EditModeValue gets its edit mode ("1" for a master).</summary>
    Public Function IsOpenForEditing(ByRef EditModeValue As String) As Boolean
        Dim xData() As TypedValue = ReadEditRecord()
        If xData Is Nothing Then Return False
        If xData.Length > 1 Then EditModeValue = xData(1).Value.ToString()
        Return True
    End Function

    Public Function IsOpenINBE() As Boolean
        Return CInt(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR")) = 1
    End Function

    ''' <summary>Rewrites the editor type in the edit record.</summary>
    Public Sub UpdateEditTypeInXData(ByVal oDoc As Document, ByVal oEditorType As EditorType)
        UpdateRecord(oDoc, EditXRecordName, Function(values) values.Count >= 8, Sub(values) values(7) = New TypedValue(DxfCode.ExtendedDataInteger32, CInt(oEditorType)))
    End Sub

    ''' <summary>
    ''' The queue of nested blocks still to edit: with RemoveFirst False, the next block's name
    ''' (empty when none is queued); with True, that block is taken off the queue.
    ''' </summary>
    Public Function UpdateNestedBlockListXData(ByVal oDoc As Document, ByVal RemoveFirst As Boolean) As String
        Dim xData() As TypedValue = CCommand.ReadDocumentXData(NestedBlockXRecordName)?.AsArray()
        If xData Is Nothing OrElse xData.Length = 0 Then Return ""
        If RemoveFirst Then UpdateRecord(oDoc, NestedBlockXRecordName, Function(values) values.Count > 0, Sub(values) values.RemoveAt(0))
        Return xData(0).Value.ToString()
    End Function

    Public Function GetNestedBlockListCount(ByVal oDoc As Document) As Integer
        Dim rb As ResultBuffer = CCommand.ReadDocumentXData(NestedBlockXRecordName)
        If rb Is Nothing Then Return 0
        Return rb.AsArray().Length
    End Function

    Private Sub UpdateRecord(ByVal oDoc As Document, ByVal RecordName As String, ByVal CanChange As Func(Of List(Of TypedValue), Boolean), ByVal Change As Action(Of List(Of TypedValue)))
        Using oLock As DocumentLock = oDoc.LockDocument(), acTrans As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim nod As DBObject = acTrans.GetObject(oDoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            If nod.ExtensionDictionary.IsNull Then Return
            Dim dict As DBDictionary = acTrans.GetObject(nod.ExtensionDictionary, OpenMode.ForRead)
            If Not dict.Contains(RecordName) Then Return
            Dim rec As Xrecord = acTrans.GetObject(dict.GetAt(RecordName), OpenMode.ForWrite)
            Dim values As New List(Of TypedValue)(rec.Data.AsArray())
            If Not CanChange(values) Then Return
            Change(values)
            rec.Data = New ResultBuffer(values.ToArray())
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>The X scale of a symbol reference (its scales are uniform), or 1 when it is none.</summary>
    Public Function GetSymbolScale(ByVal oDoc As Document, ByVal blkrefid As ObjectId) As Double
        Using acTrans As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim oRef As BlockReference = TryCast(acTrans.GetObject(blkrefid, OpenMode.ForRead), BlockReference)
            If oRef Is Nothing Then Return 1.0
            Return oRef.ScaleFactors.X
        End Using
    End Function

    ''' <summary>
    ''' Scales every entity of the space being edited about the origin: on opening the editor
    ''' (IsOpening True) and, by the reciprocal, on closing it.
    ''' </summary>
    Public Sub ScaleAllEntites(ByVal oDoc As Document, ByVal ScaleFactor As Double, ByVal IsOpening As Boolean, ByVal DrawingSetting As Settings)
        Using oLock As DocumentLock = oDoc.LockDocument(), acTrans As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim oSpace As BlockTableRecord = acTrans.GetObject(oDoc.Database.CurrentSpaceId, OpenMode.ForRead)
            Dim oScale As Matrix3d = Matrix3d.Scaling(ScaleFactor, Point3d.Origin)
            For Each oId As ObjectId In oSpace
                Dim oEnt As Entity = TryCast(acTrans.GetObject(oId, OpenMode.ForWrite), Entity)
                If oEnt IsNot Nothing Then oEnt.TransformBy(oScale)
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>Erases the insertion-point marker (the point carrying "InsertionPoint" XData) from model space.</summary>
    Public Sub RemoveInsertionPoint(ByVal oDoc As Document)
        Using oLock As DocumentLock = oDoc.LockDocument(), acTrans As Transaction = oDoc.TransactionManager.StartTransaction()
            Dim oBlkTbl As BlockTable = acTrans.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim oModel As BlockTableRecord = acTrans.GetObject(oBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            For Each oId As ObjectId In oModel
                Dim oPoint As DBPoint = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), DBPoint)
                If oPoint IsNot Nothing AndAlso oPoint.GetXDataForApplication("InsertionPoint") IsNot Nothing Then
                    oPoint.UpgradeOpen()
                    oPoint.Erase()
                End If
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>Sets grid, snap and linetype scale for editing; in an imperial drawing the editor's millimetre values are turned into inches.</summary>
    Public Sub SetgridSpacingAndLTS(ByVal oDoc As Document, ByVal gridspc As Double, ByVal LTS As Double, ByVal UnitSpc As Double, ByVal LibraryType As String, ByVal ToDefault As Boolean, ByVal DrawingSetting As Settings)
        If LibraryType.ToUpperInvariant() = "SUBSYSTEM" Then Return
        If Not ToDefault AndAlso DrawingSetting.DrawingUnit = Settings.EnumUnitType.Imperial Then
            gridspc /= 25.4 : UnitSpc /= 25.4 : LTS /= 25.4
        End If
        Using oLock As DocumentLock = oDoc.LockDocument()
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("GRIDUNIT", New Point2d(gridspc, gridspc))
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("SNAPUNIT", New Point2d(UnitSpc, UnitSpc))
            oDoc.Database.Ltscale = LTS
        End Using
    End Sub

    ''' <summary>Puts back the grid, snap and linetype scale the drawing had before editing (kept in the edit record).</summary>
    Public Sub SetgridSpacingAndLTSToDefault(ByVal oDoc As Document, ByVal DrawingSetting As Settings)
        Dim xData() As TypedValue = ReadEditRecord()
        If xData Is Nothing OrElse xData.Length < 7 Then Return
        SetgridSpacingAndLTS(oDoc, CDbl(xData(2).Value), CDbl(xData(5).Value), CDbl(xData(6).Value), xData(3).Value.ToString(), True, DrawingSetting)
    End Sub

    Public Function ReadDocumentXData(ByVal XRecordName As String) As ResultBuffer
        Return CCommand.ReadDocumentXData(XRecordName)
    End Function

    ''' <summary>Keeps a value in the document's user data, in place of any value under the same key.</summary>
    Public Sub AddUserDataInDoc(ByVal oDoc As Document, ByVal Key As String, ByVal Val As Object)
        oDoc.UserData(Key) = Val
    End Sub

    ''' <summary>True for a symbol that is part of a stack (it carries stack XData).</summary>
    Public Function IsStack(ByVal oRef As BlockReference) As Boolean
        Return CCommand.IsStacked(oRef.ObjectId)
    End Function

    ''' <summary>The text kept in a buffer's binary chunks (code 1004), joined in order and read as UTF-8.</summary>
    Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        If myResBuffer Is Nothing Then Return String.Empty
        Dim oBytes As New List(Of Byte)
        For Each tVal As TypedValue In myResBuffer
            If tVal.TypeCode = DxfCode.ExtendedDataBinaryChunk Then oBytes.AddRange(CType(tVal.Value, Byte()))
        Next
        Return System.Text.Encoding.UTF8.GetString(oBytes.ToArray())
    End Function

    Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Return CUtility.ByteArrayToStr(dBytes)
    End Function
End Module
