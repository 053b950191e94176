' Builds small drawings and checks SymbolProperty against the entities in them. Each test opens a
' fresh document and puts its entities into model space through Add, which registers the
' VESTHyDraw application and attaches XData made by HyDrawXData. Only after that does it construct
' a SymbolProperty over the document, so the objects it queries already exist. No drawing state is
' shared between tests.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports ObvaRia
Imports Xunit

''' <summary>The cycle's symbol rules on a drawing of the AutoCAD stand-in: a valve symbol, a port, a plain line and a connection polyline.</summary>
Public Class SymbolPropertyTests
    ''' <summary>The symbol's internal properties as its "VESTHyDraw" XData holds them: UTF-8 XML in binary chunks.</summary>
    Friend Shared Function HyDrawXData(ByVal ComponentType As String) As ResultBuffer
        ' ComponentType is concatenated into the attribute without escaping, so the tests pass
        ' only plain words with no quotes or angle brackets.
        Dim Xml As String = "<Properties><Property InternalName=""ComponentType"" Value=""" & ComponentType & """ /></Properties>"
        ' The first value names the registered application (group code 1001) and the second
        ' carries the XML as a binary chunk (1004). The name must match the RegAppTableRecord that
        ' Add creates, because AutoCAD refuses XData for an application it does not know.
        Return New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VESTHyDraw"),
                                New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes(Xml)))
    End Function

    ''' <summary>
    ''' Appends the entity to model space and optionally sets its XData, all in one committed
    ''' transaction. It returns the same entity so callers can read its ObjectId afterwards.
    ''' </summary>
    Private Shared Function Add(ByVal oDoc As Document, ByVal oEntity As Entity, ByVal oXData As ResultBuffer) As Entity
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The table is opened for write so a missing record can be added. The Has check stops
            ' a second call from adding the same name again.
            Dim oRegApps As RegAppTable = CType(tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)
            If Not oRegApps.Has("VESTHyDraw") Then
                Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDraw"}
                oRegApps.Add(oRegApp)
                ' Hands the new record to the transaction so it is committed together with the
                ' entity.
                tr.AddNewlyCreatedDBObject(oRegApp, True)
            End If
            Dim bt As BlockTable = CType(tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim ms As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            ms.AppendEntity(oEntity)
            tr.AddNewlyCreatedDBObject(oEntity, True)
            ' XData is attached only after the entity is in the database, and only when a buffer
            ' is given. This is why the connection polyline ends up without any XData.
            If oXData IsNot Nothing Then oEntity.XData = oXData
            tr.Commit()
        End Using
        Return oEntity
    End Function

    <Fact>
    Public Sub IsValidSymbolAndIsPortSymbolTellTheEntitiesApart()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        ' The valve and the port differ only in the ComponentType written into their XData, and
        ' that is what IsPortSymbol separates.
        Dim oValve As Entity = Add(oDoc, New BlockReference(New Point3d(0, 0, 0), oDoc.Database.BlockTableId), HyDrawXData("Valve"))
        Dim oPort As Entity = Add(oDoc, New BlockReference(New Point3d(10, 0, 0), oDoc.Database.BlockTableId), HyDrawXData("Port"))
        ' Same valve XData as the symbol above, but on a Line, so the entity type alone decides
        ' the outcome.
        Dim oLine As Entity = Add(oDoc, New Line(New Point3d(0, 0, 0), New Point3d(10, 0, 0)), HyDrawXData("Valve"))
        Dim oConnection As New Polyline
        oConnection.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        oConnection.AddVertexAt(1, New Point2d(10, 0), 0, 0, 0)
        Add(oDoc, oConnection, Nothing)
        Dim oSymbols As New SymbolProperty(oDoc)

        Assert.True(oSymbols.IsValidSymbol(oValve.ObjectId))
        Assert.False(oSymbols.IsPortSymbol(oValve.ObjectId))
        Assert.True(oSymbols.IsPortSymbol(oPort.ObjectId))
        ' Only block references carry symbols, whatever XData a line has.
        Assert.False(oSymbols.IsValidSymbol(oLine.ObjectId))
        ' The polyline has neither XData nor a block reference, so both checks must answer False
        ' for it.
        Assert.False(oSymbols.IsValidSymbol(oConnection.ObjectId))
        Assert.False(oSymbols.IsPortSymbol(oConnection.ObjectId))
    End Sub

    <Fact>
    Public Sub GetItemIDOnlyLeavesABareNumberWhole()
        ' A subsystem in assembly "A12" whose label shows only its number, as when assembly IDs are hidden.
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        ' The parent is a SubSystem symbol. Its ITEM# label and its extension-dictionary record
        ' are added in the transaction below.
        Dim oParent As New BlockReference(New Point3d(0, 0, 0), oDoc.Database.BlockTableId)
        Add(oDoc, oParent, HyDrawXData("SubSystem"))
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oItemID As New AttributeReference With {.Tag = "ITEM#", .TextString = "7"}
            oParent.UpgradeOpen()
            oParent.AttributeCollection.AppendAttribute(oItemID)
            tr.AddNewlyCreatedDBObject(oItemID, True)
            oParent.CreateExtensionDictionary()
            Dim Record As String = "<Component><InternalProperties><Property InternalName=""AssemblyID"" Value=""A12"" /></InternalProperties></Component>"
            ' The Xrecord mirrors the XData layout: the application name first, then the XML as a
            ' binary chunk. The dictionary key is also VESTHyDraw.
            Dim oRecord As New Xrecord With {.Data = New ResultBuffer(New TypedValue(1001, "VESTHyDraw"), New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes(Record)))}
            CType(tr.GetObject(oParent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("VESTHyDraw", oRecord)
            tr.AddNewlyCreatedDBObject(oRecord, True)
            tr.Commit()
        End Using
        Dim oSymbols As New SymbolProperty(oDoc)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' GetAssemblyID reads "A12" out of the extension-dictionary XML, not out of the label.
            Assert.Equal("A12", oSymbols.GetAssemblyID(oParent))
            ' The label holds only "7". Even with an assembly ID of "A12" known, GetItemIDOnly
            ' returns "7" unchanged rather than trimming it further.
            Assert.Equal("7", oSymbols.GetItemIDOnly(oParent, tr))
            tr.Commit()
        End Using
    End Sub

    ''' <summary>Writes the same display text twice, as the display-format dialog and the refresh do, on a valve
    ''' whose block holds a line and no ITEM# definition: the block gains one definition and the valve one label.</summary>
    <Fact>
    Public Sub DisplayTextWrittenTwiceAddsOneDefinitionToTheBlock()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        ' The block definition starts with one Line and no AttributeDefinition, so the first write
        ' has to create the definition.
        Dim oValveDef As New BlockTableRecord With {.Name = "Valve"}
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            CType(tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForWrite), BlockTable).Add(oValveDef)
            tr.AddNewlyCreatedDBObject(oValveDef, True)
            Dim oOutline As New Line(New Point3d(-5, -5, 0), New Point3d(5, 5, 0))
            oValveDef.AppendEntity(oOutline)
            tr.AddNewlyCreatedDBObject(oOutline, True)
            tr.Commit()
        End Using
        Dim oValve As Entity = Add(oDoc, New BlockReference(New Point3d(0, 0, 0), oValveDef.ObjectId), HyDrawXData("Valve"))
        Dim oSymbols As New SymbolProperty(oDoc)
        ' Two calls with the same property name, first with "10" and then with "20", as the dialog
        ' and a later refresh would make.
        oSymbols.AddDisplayPropertyTextEntity(oValve.ObjectId, "FlowRate", "10", 2.5, 5, True)
        oSymbols.AddDisplayPropertyTextEntity(oValve.ObjectId, "FlowRate", "20", 2.5, 5, True)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' Collects every AttributeDefinition now inside the valve's block definition.
            Dim oDefinitions = CType(tr.GetObject(oValveDef.ObjectId, OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId)().
                Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of AttributeDefinition)()
            ' Exactly one FlowRate definition exists, so the second call reused the definition
            ' made by the first.
            Assert.Equal({"FlowRate"}, oDefinitions.Select(Function(a) a.Tag).ToArray())
            Dim oLabels = CType(oValve, BlockReference).AttributeCollection.Cast(Of ObjectId)().Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference))
            ' The valve carries one label holding the later value "20". The second call updated it
            ' rather than appending another.
            Assert.Equal({"20"}, oLabels.Select(Function(a) a.TextString).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub AnEnvelopeWithoutAnExtensionDictionaryHasNoISODisplayProperty()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oEnvelope As New Polyline
        oEnvelope.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        oEnvelope.AddVertexAt(1, New Point2d(10, 0), 0, 0, 0)
        ' Added with no XData and no extension dictionary created.
        Add(oDoc, oEnvelope, Nothing)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The missing extension dictionary yields False instead of an exception.
            Assert.False(New SymbolProperty(oDoc).EnvelopeWithISODisplayProperty(tr, oEnvelope))
        End Using
    End Sub
End Class
