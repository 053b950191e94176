Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports System.Xml
Imports System.Windows.Forms

Partial Public Class SymbolProperty


    ''' <summary>
    ''' Works out where a new label of the given size should go beside the envelope, then moves it
    ''' down until it clears every label already tagged to that envelope. TextWidth is used only in
    ''' the left-side placement and the overlap test, so callers must pass a realistic estimate.
    ''' </summary>
    Private Function GetTextPosition(acTrans As Transaction, oEnvelope As Polyline, TextHeight As Double, TextWidth As Double) As Point3d
        Dim TextPos As Point3d
        ' Vertex 2 of the envelope is the anchor, and the edge from it toward vertex 3 decides
        ' which side the label sits on.
        Dim SPos As Point3d = oEnvelope.GetPoint3dAt(2)
        Dim VecWithEnv As Autodesk.AutoCAD.Geometry.Vector3d
        Dim Angle As Double

        If Not SPos.IsEqualTo(oEnvelope.GetPoint3dAt(2)) Then
            VecWithEnv = SPos.GetVectorTo(oEnvelope.GetPoint3dAt(2))
        Else
            VecWithEnv = SPos.GetVectorTo(oEnvelope.GetPoint3dAt(3))
        End If

        ' The gap is a fifth of the text height; for example, a height of 2.5 gives a 0.5 gap and
        ' a line step of 1.2 × 2.5 = 3.
        Dim offset As Double = TextHeight * 0.2

        ' With a height of 2.5 and an anchor at (10, 20), an edge running along +X puts the label
        ' at (10.5, 17). That is one line below the anchor and nudged right.
        If VecWithEnv.IsCodirectionalTo(Vector3d.XAxis) Then
            TextPos = New Point3d(SPos.X + TextHeight * 0.2, SPos.Y - TextHeight * 1.2, 0)
        ElseIf VecWithEnv.IsCodirectionalTo(Vector3d.XAxis.Negate) Then
            ' For an edge along −X the label is right-aligned against the anchor, so its whole
            ' width plus the gap is subtracted from X.
            TextPos = New Point3d(SPos.X - offset - TextWidth, SPos.Y - TextHeight * 1.2, 0)
        ElseIf VecWithEnv.IsCodirectionalTo(Vector3d.YAxis) Then
            TextPos = New Point3d(SPos.X + offset, SPos.Y + offset, 0)
        ElseIf VecWithEnv.IsCodirectionalTo(Vector3d.YAxis.Negate) Then
            TextPos = New Point3d(SPos.X + offset, SPos.Y - TextHeight * 1.2, 0)
        Else
            ' A slanted edge gets no offset, and the label starts on the anchor itself.
            TextPos = SPos
        End If

        Dim objCol As New Collection

        Dim hCol As Collection
        Dim hStr As String = ""

        'RefEditMode Case
        If IsRefEditMode(acDocument) Then
            Dim objData As Polyline = ReadChildDataUsingParentOrigin(oEnvelope, acDocument)
            hCol = GetEnvDisplayTextHandles(objData)
            hStr = objData.Handle.Value.ToString
        Else
            hCol = GetEnvDisplayTextHandles(oEnvelope)
            hStr = oEnvelope.Handle.Value.ToString
        End If

        ' Collects the extents of every live label whose own tag confirms this envelope as owner,
        ' ignoring stale handles left in the envelope's list.
        For Each stri As String In hCol
            Dim ObjID As ObjectId = GetObjectIDFromHandle(stri)
            If Not ObjID.IsNull And Not ObjID.IsErased Then

                Dim oDbText As DBText = acTrans.GetObject(ObjID, OpenMode.ForRead)
                Dim EnvHandleDbText As String = GetEnvHandleOfDisplayText(oDbText)

                If EnvHandleDbText = hStr Then
                    If oDbText.TextString.Trim() <> String.Empty Then
                        objCol.Add(oDbText.GeometricExtents)
                    Else
                        objCol.Add(New Extents3d(oDbText.Position, New Point3d(oDbText.Position.X + oDbText.Height * 3, oDbText.Position.Y + oDbText.Height, 0)))
                    End If

                End If
                ' Only the text object is disposed here. The transaction still owns it.
                oDbText.Dispose()
            End If

        Next

        ' A conflict means the label's mid-gap line (Y plus half the gap) falls strictly inside an
        ' existing box and the label's right end passes that box's left edge. Example: Y = 10, gap
        ' 0.5, and a box from Y 9 to 12 move the label to 9 − 3 = 6.
        If objCol.Count > 0 Then
            For i As Integer = 1 To objCol.Count
                Dim ext As Extents3d = objCol(i)
                If TextPos.Y + offset / 2 < ext.MaxPoint.Y And TextPos.Y + offset / 2 > ext.MinPoint.Y And TextPos.X + TextWidth > ext.MinPoint.X Then
                    ' Setting i to 0 makes Next resume at 1, so after every move all boxes are
                    ' checked again against the new position. This repeats until a full pass finds
                    ' no conflict.
                    i = 0
                    TextPos = New Point3d(TextPos.X, ext.MinPoint.Y - TextHeight * 1.2, 0)
                End If
            Next
        End If

        Return TextPos

    End Function

    ''' <summary>
    ''' Tags a label with its owning envelope's handle and its internal property name. It stores
    ''' them as an XML document in the label's xdata, which the lookup and update methods below read
    ''' back.
    ''' </summary>
    Public Sub AddEnvXdataToDisplayText(acDocument As Document, acTrans As Transaction, TextEnt As DBText, EnvHandleValue As String, oInternalName As String)

        Try
            Dim acRegAppTbl As RegAppTable
            ' The table is opened for write only so a missing application name can be registered.
            ' It is downgraded straight after.
            acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)
            If Not acRegAppTbl.Has(DisplayTextAppName) Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = DisplayTextAppName
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If

            acRegAppTbl.DowngradeOpen()

            ' Create the new XDocument.
            Dim doc As New System.Xml.Linq.XDocument()

            ' Create and add DisplayText.
            Dim Textelem As New System.Xml.Linq.XElement(strDisplayText)
            ' The result looks like <DisplayText
            ' EnvelopeHandle="h"><IntName>n</IntName></DisplayText>, where h is the decimal handle
            ' value the comparisons below expect.
            Textelem.Add(New System.Xml.Linq.XAttribute(strEnvelopeHandle, EnvHandleValue))
            Dim NameElement As New System.Xml.Linq.XElement("IntName", oInternalName)
            Textelem.Add(NameElement)
            doc.Add(Textelem)

            Dim tempXmlStr As String = doc.ToString

            Dim rb As New ResultBuffer
            ' Code 1001 names the application, and the XML follows as UTF-8 bytes in a 1004 binary
            ' chunk. Assigning XData replaces any earlier data this application had on the text.
            rb.Add(New TypedValue(1001, DisplayTextAppName))
            Dim utf8 As New UTF8Encoding
            rb.Add(New TypedValue(1004, utf8.GetBytes(tempXmlStr)))
            TextEnt.XData = rb

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same tagging as the overload above, but without the IntName element. The label then records
    ''' only its owner, not which property it shows.
    ''' </summary>
    Public Sub AddEnvXdataToDisplayText(acDocument As Document, acTrans As Transaction, TextEnt As DBText, EnvHandleValue As String)

        Try
            Dim acRegAppTbl As RegAppTable
            acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)
            If Not acRegAppTbl.Has(DisplayTextAppName) Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = DisplayTextAppName
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If

            acRegAppTbl.DowngradeOpen()

            ' Create the new XDocument.
            Dim doc As New System.Xml.Linq.XDocument()

            ' Create and add DisplayText.
            Dim Textelem As New System.Xml.Linq.XElement(strDisplayText)
            Textelem.Add(New System.Xml.Linq.XAttribute(strEnvelopeHandle, EnvHandleValue))
            doc.Add(Textelem)

            Dim tempXmlStr As String = doc.ToString

            Dim rb As New ResultBuffer
            rb.Add(New TypedValue(1001, DisplayTextAppName))
            Dim utf8 As New UTF8Encoding
            rb.Add(New TypedValue(1004, utf8.GetBytes(tempXmlStr)))
            TextEnt.XData = rb

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the text of a sub-system child's label and redraws its balloon when the item ID
    ''' changes. If the item ID label is missing, it creates a new one and records its handle on the
    ''' envelope.
    ''' </summary>
    Public Sub UpdateEnvelopeDisplayTextForSubSystemChild(SymbolId As ObjectId, InternalName As String, oValue As String)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim objEnv As Polyline = acTrans.GetObject(SymbolId, OpenMode.ForWrite)
                'Started-2023-10-20
                Dim CompStyle As String = GetComponentType(objEnv)
                'End-2023-10-20

                Dim hStr As String = GetEnvDisplayTextHandle(objEnv, InternalName)
                Dim ObjID As ObjectId = GetObjectIDFromHandle(hStr)
                ' An erased or unknown handle drops to the branch below. There, only a missing
                ' item ID label is rebuilt; other properties are left without a label.
                If Not ObjID.IsNull And Not ObjID.IsErased Then

                    Dim oDbText As DBText = acTrans.GetObject(ObjID, OpenMode.ForRead)
                    Dim EnvHandleDbText As String = GetEnvHandleOfDisplayText(oDbText)

                    ' The label's own tag must name this envelope. This stops a handle kept in the
                    ' envelope from editing text that belongs to another symbol.
                    If EnvHandleDbText = objEnv.Handle.Value.ToString() Then
                        oDbText.UpgradeOpen()
                        oDbText.TextString = oValue
                        oDbText.DowngradeOpen()

                        If InternalName.ToUpperInvariant() = "ITEMID" Then
                            DrawBalloonForSubsystemChild(objEnv.ObjectId())
                        End If
                    Else
                    End If
                    oDbText.Dispose()
                Else
                    'Added-2023-10-20 For Creating missing Display Text in child objects of Accessory children.'
                    If InternalName = strItemIDIntName Then
                        Dim objItemID As New HyDrawSystem.PropertySpec(strItemIDIntName, "Item ID")
                        objItemID.Value = oValue
                        objItemID.Visible = True
                        'End modification'
                        hStr = AddEnvelopeOtherDisplayTextForChild(acTrans, objEnv, objItemID, 2.5)
                        AddEnvelopeDisplayTextHandle(objEnv, objItemID.InternalName, hStr)
                        If ObjSettingsutility Is Nothing Then
                            'Added new 2020-10-05
                            ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
                        End If

                        Dim BalloonType As HyDrawCAD2024_Utility.Settings.EnumBalloonType = ObjSettingsutility.BalloonType
                        DrawBalloonForSubsystemChild(objEnv.ObjectId(), BalloonType)
                    End If
                End If

                ' Committing once covers the text change, the new label and the balloon drawn
                ' through this transaction's document. Any exception aborts all of them together.
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Reads the first 1004 chunk of the "ComponentHandleStr" xdata as XML and returns its first
    ''' SymbolID value. A chunk that fails to parse, or has no SymbolID, is skipped; the result is
    ''' an empty string when nothing matches.
    ''' </summary>
    Public Function oEntOriginalHandle(ByVal oEnt As Entity) As Object
        Dim rb As ResultBuffer = oEnt.GetXDataForApplication("ComponentHandleStr")
        If Not rb Is Nothing Then
            For Each tv As TypedValue In rb
                Try
                    If tv.TypeCode = 1004 Then
                        Dim objSymbolID As String = MInsertSymbol.ByteArrayToStr(tv.Value)
                        Dim doc As XDocument = XDocument.Parse(objSymbolID)
                        rb = Nothing
                        Return doc.Descendants("SymbolID").ElementAtOrDefault(0).Value
                    End If
                Catch ex As Exception

                End Try
            Next
        End If

        Return String.Empty
    End Function

    'Added new 2020-10-09
    Public Function BalloonEnumValue(ByVal BalStr As String) As HyDrawCAD2024_Utility.Settings.EnumBalloonType
        Select Case BalStr
            Case "None"
                Return HyDrawCAD2024_Utility.Settings.EnumBalloonType.kNone
            Case "Circle"
                Return HyDrawCAD2024_Utility.Settings.EnumBalloonType.kCircle
            Case "Oval"
                Return HyDrawCAD2024_Utility.Settings.EnumBalloonType.kOval
            Case "Rectangle"
                Return HyDrawCAD2024_Utility.Settings.EnumBalloonType.kRectangle
            Case "Rounded Rectangle"
                Return HyDrawCAD2024_Utility.Settings.EnumBalloonType.kRoundedRectangle
            Case "Hexagon"
                Return HyDrawCAD2024_Utility.Settings.EnumBalloonType.kHexagon
            Case Else
                Return HyDrawCAD2024_Utility.Settings.EnumBalloonType.kNone
        End Select

    End Function
    'End Added


    Public Sub UpdateEnvelopeDisplayTextNew(SymbolId As ObjectId, InternalName As String, oValue As String)
        ' The document is locked here because this path may run outside a command, for example
        ' from a modeless form. The other update methods rely on the caller's lock.
        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()

                ' This open is outside the Try, so a bad SymbolId throws to the caller. The Using
                ' block still disposes the uncommitted transaction, which aborts it.
                Dim objEnv As Polyline = acTrans.GetObject(SymbolId, OpenMode.ForWrite)

                Try
                    Dim bt As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead)
                    Dim ms As BlockTableRecord = acTrans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    ' Scans every model space entity rather than using the stored handle, so it
                    ' finds the label even when the envelope's handle list is out of date.
                    For Each objID As ObjectId In ms
                        Dim entity As Entity = acTrans.GetObject(objID, OpenMode.ForRead)

                        If TypeOf entity Is DBText Then
                            Dim MText As DBText = entity

                            Dim oEnvInternalName As String = ReturnInternalNameForDBText(objEnv, MText)
                            Dim EnvHandleDbText As String = GetEnvHandleOfDisplayText(MText)

                            If EnvHandleDbText = objEnv.Handle.Value.ToString() Then
                                Dim DisplayTextInternalName As String = ReturnDbTextInternalName(MText)

                                ' A label qualifies only when both its owner tag and its internal
                                ' name tag match. Only the first such label is updated before the
                                ' scan stops.
                                If DisplayTextInternalName = InternalName Then
                                    MText.UpgradeOpen()
                                    MText.TextString = oValue
                                    MText.DowngradeOpen()

                                    If InternalName.ToUpperInvariant() = "ITEMID" Then
                                        DrawBalloon(objEnv.ObjectId, False)
                                    End If

                                    MText.Dispose()
                                    Exit For
                                End If

                            End If
                        End If
                    Next

                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Finds which property a label shows by searching the envelope's own "VESTHyDrawEnv" XML. Each
    ''' attribute of the first DisplayText element there maps an internal name to a label handle.
    ''' </summary>
    Public Function ReturnInternalNameForDBText(oEnvelope As Entity, oDbText As DBText) As String
        Dim rb As ResultBuffer = oEnvelope.GetXDataForApplication("VESTHyDrawEnv")
        If Not rb Is Nothing Then
            Dim data As String = GetStrFromBuffer(rb)
            Dim doc As XDocument = XDocument.Parse(data)

            ' Without a DisplayText element, the loop below throws to the caller. An attribute
            ' whose value is not numeric also throws.
            Dim Elm As XElement = doc.Descendants(strDisplayText).ElementAtOrDefault(0)

            For Each attri As XAttribute In Elm.Attributes
                ' Handle values are stored as decimal numbers, so the label's handle is compared
                ' numerically and the attribute name is returned as the internal name.
                If oDbText.Handle.Value = CDbl(attri.Value) Then
                    Return attri.Name.ToString
                End If
            Next
        End If
        Return String.Empty
    End Function


    ''' <summary>
    ''' Sets the text of one labelled property, found through the handle stored under its internal
    ''' name. When the item ID changes, it redraws the balloon.
    ''' </summary>
    Public Sub UpdateEnvelopeDisplayText(SymbolId As ObjectId, InternalName As String, oValue As String)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim objEnv As Polyline = acTrans.GetObject(SymbolId, OpenMode.ForWrite)
                Dim hStr As String = GetEnvDisplayTextHandle(objEnv, InternalName)
                Dim envHandle As String = objEnv.Handle.Value.ToString()

                If IsRefEditMode(acDocument) Then
                    Dim objData As Polyline = ReadChildDataUsingParentOrigin(objEnv, acDocument)
                    envHandle = objData.Handle.Value.ToString
                    Dim hStrCol As Collection = GetEnvDisplayTextHandlesInRefEditMode(objData)

                    Try
                        ' The keyed Collection throws when the name is missing. That is ignored
                        ' here, so hStr keeps the handle read from the edited envelope.
                        hStr = hStrCol(InternalName)

                    Catch ex As Exception
                    End Try


                End If

                Dim ObjID As ObjectId = GetObjectIDFromHandle(hStr)

                If Not ObjID.IsNull And Not ObjID.IsErased Then

                    Dim oDbText As DBText = acTrans.GetObject(ObjID, OpenMode.ForRead)
                    Dim EnvHandleDbText As String = GetEnvHandleOfDisplayText(oDbText)

                    ' In reference edit mode the owner to match is the data polyline, because that
                    ' is the handle the labels were tagged with.
                    If EnvHandleDbText = envHandle Then
                        oDbText.UpgradeOpen()
                        oDbText.TextString = oValue
                        oDbText.DowngradeOpen()

                        If InternalName.ToUpperInvariant() = "ITEMID" Then
                            DrawBalloon(objEnv.ObjectId(), False)
                        End If
                    Else
                    End If
                    oDbText.Dispose()
                Else
                End If

                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Updates the Member Symbol ID value during component selection,
    ''' when the AccessoryItem ID is updated.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateEnvelopeAccessoryID(SymbolId As ObjectId, InternalName As String, oValue As String, TextHeight As Double, Show As Boolean, AccessoryIndex As Integer)
        ' Set only when an existing owned label was rewritten. It decides whether a new accessory
        ' item ID label is created afterwards.
        Dim ResultFound As Boolean = False
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim objEnv As Polyline = acTrans.GetObject(SymbolId, OpenMode.ForWrite)
                Dim envHandle As String = objEnv.Handle.Value.ToString()
                Dim hStr As String = GetEnvDisplayTextHandle(objEnv, InternalName)
                If IsRefEditMode(acDocument) Then
                    Dim objData As Polyline = ReadChildDataUsingParentOrigin(objEnv, acDocument)
                    envHandle = objData.Handle.Value.ToString
                    Dim hStrCol As Collection = GetEnvDisplayTextHandlesInRefEditMode(objData)

                    Try
                        ' A missing key clears the handle, so reference edit mode never falls back
                        ' to the edited envelope's own handle list.
                        hStr = hStrCol(InternalName)
                    Catch ex As Exception
                        hStr = ""
                    End Try


                End If
                Dim ObjID As ObjectId = GetObjectIDFromHandle(hStr)
                If Not ObjID.IsNull And Not ObjID.IsErased Then
                    Dim oDbText As DBText = acTrans.GetObject(ObjID, OpenMode.ForRead)
                    Dim EnvHandleDbText As String = GetEnvHandleOfDisplayText(oDbText)
                    ' Unlike the other updates, this path never redraws a balloon after changing
                    ' the text.
                    If EnvHandleDbText = envHandle Then
                        oDbText.UpgradeOpen()
                        oDbText.TextString = oValue
                        oDbText.DowngradeOpen()
                        ResultFound = True
                    End If
                    oDbText.Dispose()
                End If
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try

            ' This runs after the transaction has been committed or aborted. A label that was
            ' never found, or failed the owner check, is then added with the given height,
            ' visibility and accessory index.
            If Not ResultFound Then
                AddEnvelopeAcessoryItemID(SymbolId, AccessoryIndex, oValue, TextHeight, Show)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Changes the height of one labelled property using the same handle lookup and owner check as
    ''' the text update. When the item ID label is resized, the balloon is redrawn too.
    ''' </summary>
    Public Sub UpdateEnvelopeDisplayTextHeight(SymbolId As ObjectId, InternalName As String, oTextHeight As Double)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim objEnv As Polyline = acTrans.GetObject(SymbolId, OpenMode.ForWrite)
                Dim hStr As String = GetEnvDisplayTextHandle(objEnv, InternalName)
                Dim envHandle As String = objEnv.Handle.Value.ToString()

                If IsRefEditMode(acDocument) Then
                    Dim objData As Polyline = ReadChildDataUsingParentOrigin(objEnv, acDocument)
                    envHandle = objData.Handle.Value.ToString
                    Dim hStrCol As Collection = GetEnvDisplayTextHandlesInRefEditMode(objData)

                    Try
                        hStr = hStrCol(InternalName)

                    Catch ex As Exception
                        hStr = ""
                    End Try

                End If

                Dim ObjID As ObjectId = GetObjectIDFromHandle(hStr)
                If Not ObjID.IsNull And Not ObjID.IsErased Then

                    Dim oDbText As DBText = acTrans.GetObject(ObjID, OpenMode.ForRead)
                    Dim EnvHandleDbText As String = GetEnvHandleOfDisplayText(oDbText)

                    If EnvHandleDbText = envHandle Then
                        oDbText.UpgradeOpen()
                        ' Only the height changes. The insertion point stays put, so a taller
                        ' label can grow into neighbouring labels, and GetTextPosition is not
                        ' rerun to avoid them.
                        oDbText.Height = oTextHeight
                        oDbText.DowngradeOpen()

                        If InternalName.ToUpperInvariant() = "ITEMID" Then
                            DrawBalloon(objEnv.ObjectId(), False)
                        End If
                    End If
                    oDbText.Dispose()
                Else
                End If

                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub
End Class
