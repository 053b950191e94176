Imports System.Text
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class ExportToMDTools

    ''' <summary>
    ''' The elements of a symbol's QMsymbolDataAppName XData, in the order SetQMDataFromSymbol reads
    ''' them back; CompOutline is kept under the ComponentOutline property key.
    ''' </summary>
    Private Shared ReadOnly QMSymbolDataTags() As String = {"QMCavityName", "FaceConstraints", "StampingText", "TypeOfCompOutline", "CompOutline", "FPEnvelopeAngle", "Constraint_W_Edge1", "Constraint_W_Edge2", "Constraint_W_Cavity_ID1", "UseMaxPortDia"}

    ''' <summary>
    ''' Joins the binary chunks that GetBufferFromString wrote, in order, back into the text; the
    ''' application-name entry is skipped. No buffer gives an empty string.
    ''' </summary>
    Private Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        Dim strData As New StringBuilder
        If myResBuffer Is Nothing Then Return String.Empty
        For Each tv As TypedValue In myResBuffer
            If tv.TypeCode = CInt(DxfCode.ExtendedDataBinaryChunk) Then strData.Append(Encoding.ASCII.GetString(CType(tv.Value, Byte())))
        Next
        Return strData.ToString
    End Function

    ''' <summary>
    ''' Reads the manifold properties saved by SaveManifoldProperies: the QMUserDataAppName Xrecord
    ''' in the extension dictionary of the named objects dictionary. Empty when none was saved.
    ''' </summary>
    Private Function ReadManifoldProperties() As String
        Using trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Dim nod As DBDictionary = trans.GetObject(acDoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
            If nod.ExtensionDictionary.IsNull Then Return String.Empty
            Dim extDict As DBDictionary = trans.GetObject(nod.ExtensionDictionary, OpenMode.ForRead)
            If Not extDict.Contains(QMUserDataAppName) Then Return String.Empty
            Dim xRec As Xrecord = trans.GetObject(extDict.GetAt(QMUserDataAppName), OpenMode.ForRead)
            Return GetStrFromBuffer(xRec.Data)
        End Using
    End Function

    ''' <summary>
    ''' Saves the manifold properties text in the drawing, as the QMUserDataAppName Xrecord of the
    ''' named objects dictionary's extension dictionary. The document is locked, as the panel
    ''' changes the database from outside a command.
    ''' </summary>
    Private Sub SaveManifoldProperies(ByVal UserData As String)
        Using acDocLock As DocumentLock = acDoc.LockDocument()
            Using trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim nod As DBDictionary = trans.GetObject(acDoc.Database.NamedObjectsDictionaryId, OpenMode.ForWrite)
                If nod.ExtensionDictionary.IsNull Then nod.CreateExtensionDictionary()
                Dim extDict As DBDictionary = trans.GetObject(nod.ExtensionDictionary, OpenMode.ForWrite)
                Dim xRec As Xrecord
                If extDict.Contains(QMUserDataAppName) Then
                    xRec = trans.GetObject(extDict.GetAt(QMUserDataAppName), OpenMode.ForWrite)
                Else
                    xRec = New Xrecord
                    extDict.SetAt(QMUserDataAppName, xRec)
                    trans.AddNewlyCreatedDBObject(xRec, True)
                End If
                xRec.Data = GetBufferFromString(UserData, QMUserDataAppName)
                trans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Writes the MDTools data of every component, port and orifice symbol as XML into the symbol's
    ''' QMsymbolDataAppName XData, where SetQMDataFromSymbol reads it back. Properties an item lacks
    ''' are left out.
    ''' </summary>
    Private Sub SaveQMDataToComponentPortAndOrificesymbol()
        Dim items As New List(Of Object)
        For i As Integer = 0 To hydSysComp.Count - 1
            items.Add(hydSysComp.Item(i))
        Next
        For i As Integer = 0 To hydSysPort.Count - 1
            items.Add(hydSysPort.Item(i))
        Next
        For i As Integer = 0 To hydSysOrifice.Count - 1
            items.Add(hydSysOrifice.Item(i))
        Next
        Using acDocLock As DocumentLock = acDoc.LockDocument()
            Using trans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim regApps As RegAppTable = trans.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForWrite)
                If Not regApps.Has(QMsymbolDataAppName) Then
                    Dim regApp As New RegAppTableRecord
                    regApp.Name = QMsymbolDataAppName
                    regApps.Add(regApp)
                    trans.AddNewlyCreatedDBObject(regApp, True)
                End If
                For Each item As Object In items
                    Dim root As New XElement(QMsymbolDataAppName)
                    For Each tag As String In QMSymbolDataTags
                        Dim key As String = If(tag = "CompOutline", "ComponentOutline", tag)
                        If item.InternalProperties.PropertyExists(key) Then root.Add(New XElement(tag, item.InternalProperties.Item(key).Value))
                    Next
                    Dim symbol As BlockReference = GetEntityFromHandle(trans, item.Symbol.ShapeID)
                    symbol.UpgradeOpen()
                    symbol.XData = GetBufferFromString(root.ToString, QMsymbolDataAppName)
                Next
                trans.Commit()
            End Using
        End Using
    End Sub

End Class
