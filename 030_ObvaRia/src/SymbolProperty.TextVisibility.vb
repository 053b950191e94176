Imports System.ComponentModel
Imports AcadLib
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports ChangeSettingManagaer
Imports HyDrawCAD2024_Utility
Imports System.Xml.Linq
Imports Dispatcher2024.General
Imports HyDrawCAD_PipeRoute
Imports HyDrawBlock
Imports System.Windows.Forms
Imports HyDrawSystem


Partial Public Class SymbolProperty

    ''' <summary>
    ''' Sets Invisible on the first ITEM# attribute of the block reference while the document is
    ''' locked; any exception aborts the transaction, so no partial change is kept.
    ''' </summary>
    Public Sub ShowHideItemID(ByVal acBlockRef As BlockReference, ByVal Show As Boolean)
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Dim acLckDoc As DocumentLock = acDocument.LockDocument

        Try
            Dim acAtrColl As Autodesk.AutoCAD.DatabaseServices.AttributeCollection = acBlockRef.AttributeCollection
            Dim acAtrId As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Dim acAtrIn As AttributeReference

            ' Each attribute before the match is opened for write. The loop stops at the first
            ' ITEM# attribute, so any later attribute with the same tag is left untouched.
            For Each acAtrId In acAtrColl
                acAtrIn = acTrans.GetObject(acAtrId, OpenMode.ForWrite)

                If acAtrIn.Tag = strItemIDTag Then
                    acAtrIn.Invisible = Not Show
                    Exit For
                End If
            Next
            ' The transaction is committed even when no ITEM# attribute exists; nothing has
            ' changed in that case.
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            ' The lock is released before the transaction is disposed.
            acLckDoc.Dispose()
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the label handle stored on the outline for InternalName and shows or hides that
    ''' label. It never creates a missing label; a handle that is null or erased leaves the drawing
    ''' unchanged.
    ''' </summary>
    Public Sub ShowHideEnvelopeDisplayText(ByVal objid As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal InternalName As String, ByVal Visible As Boolean)
        Dim TextHanldeValue As String = String.Empty
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim objEnvlp As DbObject = acTrans.GetObject(objid, OpenMode.ForWrite)
                TextHanldeValue = GetEnvDisplayTextHandle(CType(objEnvlp, Polyline), InternalName)
                Dim sEnvHandle As String = objEnvlp.Handle.Value.ToString
                ' In reference edit mode, the outline read through ReadChildDataUsingParentOrigin
                ' supplies both the handle list and the handle to compare against, replacing the
                ' values taken from the opened object.
                If IsRefEditMode(acDocument) Then
                    Dim Envelope As Polyline = CType(ReadChildDataUsingParentOrigin(objEnvlp, acDocument), Polyline)

                    sEnvHandle = Envelope.Handle.Value.ToString
                    Dim arrEnvelope As Collection = GetEnvDisplayTextHandlesInRefEditMode(Envelope)
                    ' If the reference edit collection has no key for InternalName, the exception
                    ' is swallowed and the handle from the first lookup is kept.
                    Try
                        TextHanldeValue = arrEnvelope(InternalName)
                    Catch ex As System.Exception

                    End Try

                End If
                Dim idTextObj As ObjectId = GetObjectIDFromHandle(TextHanldeValue)
                If Not idTextObj.IsNull And Not idTextObj.IsErased Then
                    Dim acText As DBText = acTrans.GetObject(idTextObj, OpenMode.ForRead)
                    Dim sHandle As String = GetEnvHandleOfDisplayText(acText)
                    ' The label must name this outline in its own back reference. A stored handle
                    ' that points at a label whose back reference names another outline is
                    ' ignored, so labels of other outlines are never changed.
                    If sHandle = sEnvHandle Then
                        ' The label is opened for read and only upgraded when it really belongs to
                        ' this outline, which keeps foreign labels out of write mode.
                        acText.UpgradeOpen()
                        acText.Visible = Visible
                        acText.DowngradeOpen()
                    End If
                    acText.Dispose()
                End If
                acTrans.Commit()
            Catch
                acTrans.Abort()
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Writes NewItemID into the label stored under ITEMID, then moves that label relative to the
    ''' outline.
    ''' </summary>
    Public Function ChangeEnvelopeItemID(ByVal EnvelopeID As ObjectId, ByVal NewItemID As String) As String
        Dim TextHanldeValue As String = String.Empty
        Dim InternalName As String = "ITEMID"
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
        Try
            Dim objEnvlp As Polyline = acTrans.GetObject(EnvelopeID, OpenMode.ForRead)
            Dim TextHandle As String = GetEnvDisplayTextHandle(objEnvlp, InternalName)
            Dim idTextObj As ObjectId = GetObjectIDFromHandle(TextHandle)
            If Not idTextObj.IsNull And Not idTextObj.IsErased Then
                Dim acText As DBText = acTrans.GetObject(idTextObj, OpenMode.ForRead)
                acText.UpgradeOpen()
                ' The string is set before repositioning because the position formula reads
                ' GeometricExtents, which must already reflect the new text's width.
                acText.TextString = NewItemID
                Dim TextExt As Extents3d = acText.GeometricExtents
                acText.Position = GetEnvItemIDTextPositionWithAssemblyID(objEnvlp, acText)

                acText.DowngradeOpen()
                acText.Dispose()
                TextHanldeValue = TextHandle
            End If
            acTrans.Commit()
        Catch
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return TextHanldeValue
    End Function
    ''' <summary>
    ''' Places the label so that its right edge ends ten gaps left of vertex 2 and its baseline sits
    ''' 1.2 heights above that vertex. Example: vertex (100,50), height 2.5, Position.X 120, extents
    ''' MaxPoint.X 130 gives a gap of 0.5 and X = 120 - (130 - 100 + 5) = 85, so the right edge
    ''' lands at 95; Y = 53 and Z = 0. The outline needs at least three vertices, or GetPoint3dAt
    ''' throws and the caller's transaction aborts.
    ''' </summary>
    Private Function GetEnvItemIDTextPositionWithAssemblyID(ByVal oEnvelope As Polyline, ByVal Text As DBText) As Point3d
        ' by defulat item-id will be placed on the top right side of the envelope.
        Dim PrevEndPos As Point3d = oEnvelope.GetPoint3dAt(2)
        Dim LastItemIDHeight As Double = Text.Height
        Dim ItemIDGap As Double = LastItemIDHeight * 0.2
        Return New Point3d(Text.Position.X - (Text.GeometricExtents.MaxPoint.X - PrevEndPos.X + 10 * ItemIDGap), PrevEndPos.Y + LastItemIDHeight * 1.2, 0)
    End Function


    ''' <summary>
    ''' Overload with a late bound property spec, so InternalName is resolved at run time. It has no
    ''' reference edit handling. When no live label is found, it can create one at the configured
    ''' text size and record that label's handle on the outline.
    ''' </summary>
    Public Sub ShowHideEnvelopeDisplayText(ByVal objid As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal oPropSpec As Object, ByVal Visible As Boolean)
        Dim TextHanldeValue As String = String.Empty
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                ' The outline is opened for write so that AddEnvelopeDisplayTextHandle can set
                ' XData without upgrading it.
                Dim objEnvlp As DbObject = acTrans.GetObject(objid, OpenMode.ForWrite)
                TextHanldeValue = GetEnvDisplayTextHandle(objEnvlp, oPropSpec.InternalName)
                Dim idTextObj As ObjectId = GetObjectIDFromHandle(TextHanldeValue)
                If Not idTextObj.IsNull And Not idTextObj.IsErased Then
                    Dim acText As DBText = acTrans.GetObject(idTextObj, OpenMode.ForRead)
                    Dim sHandle As String = GetEnvHandleOfDisplayText(acText)
                    If sHandle = objEnvlp.Handle.Value.ToString Then
                        acText.UpgradeOpen()
                        acText.Visible = Visible
                        acText.DowngradeOpen()
                    End If
                    acText.Dispose()
                ElseIf Visible Or idTextObj.IsErased Then
                    If ObjSettingsutility Is Nothing Then
                        ObjSettingsutility = CUtility.ReadData(acDocument)
                    End If

                    Dim DisplayTextSize As Double
                    With ObjSettingsutility
                        DisplayTextSize = .DisplayTextSize
                    End With
                    TextHanldeValue = AddEnvelopeOtherDisplayText(acTrans, CType(objEnvlp, Polyline), oPropSpec, DisplayTextSize)
                    ' The new handle overwrites whatever handle was stored under this internal
                    ' name.
                    AddEnvelopeDisplayTextHandle(CType(objEnvlp, Polyline), oPropSpec.InternalName, TextHanldeValue)
                End If
                acTrans.Commit()
            Catch
                acTrans.Abort()
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Ignores stored handles and scans every model space DBText that carries HyDrawEnvText xdata.
    ''' It toggles each text whose back reference equals this outline's handle and whose internal
    ''' name equals PropIntName, so several duplicates can all change. The cost grows with the size
    ''' of model space.
    ''' </summary>
    Public Sub ShowHideEnvelopeDisplayTextNew(ByVal oEnvelope As Polyline, ByVal oPropSpec As Object, ByVal Visible As Boolean, ByVal PropIntName As String)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try
                Dim acBlckTb As BlockTable = acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead)
                Dim acBlckTbRecord As BlockTableRecord = acTrans.GetObject(acBlckTb(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                Dim acBlckTbRecordEnumerator As BlockTableRecordEnumerator = acBlckTbRecord.GetEnumerator
                Dim ObjChanged As Boolean = False
                While acBlckTbRecordEnumerator.MoveNext
                    Dim acEnt As Entity = acTrans.GetObject(acBlckTbRecordEnumerator.Current, OpenMode.ForRead)
                    If TypeOf acEnt Is DBText Then
                        Dim rbxdata As ResultBuffer = acEnt.GetXDataForApplication(DisplayTextAppName)
                        If rbxdata IsNot Nothing Then
                            Dim idTextObj As ObjectId
                            Dim sHandle As String
                            Dim acDBText As DBText = acEnt
                            idTextObj = acDBText.ObjectId
                            sHandle = acDBText.Handle.Value
                            If Not idTextObj.IsNull And Not idTextObj.IsErased Then
                                Dim sEnvHandle As String = GetEnvHandleOfDisplayText(acDBText)
                                ' The back reference string is converted with CDbl and compared
                                ' numerically with Handle.Value. A non-numeric value throws, and
                                ' the outer Catch then rolls back every visibility change already
                                ' made in this scan.
                                If oEnvelope.Handle.Value = CDbl(sEnvHandle) Then
                                    Dim TextIntName As String = ReturnDbTextInternalName(acDBText)
                                    If PropIntName = TextIntName Then
                                        acDBText.UpgradeOpen()
                                        acDBText.Visible = Visible
                                        acDBText.DowngradeOpen()
                                        ObjChanged = True
                                    End If
                                End If
                                acDBText.Dispose()
                            End If
                        End If

                    End If
                End While
                ' A label is created whenever nothing matched, whatever the Visible argument. The
                ' argument is not passed on; only the spec's own Visible value, copied below,
                ' reaches AddEnvelopeOtherDisplayText.
                If Not ObjChanged Then
                    If ObjSettingsutility Is Nothing Then
                        ObjSettingsutility = CUtility.ReadData(acDocument)
                    End If

                    Dim DisplayTextSize As Double
                    With ObjSettingsutility
                        DisplayTextSize = .DisplayTextSize
                    End With
                    Dim newPropSpec As New HyDrawSystem.PropertySpec
                    newPropSpec.InternalName = oPropSpec.InternalName
                    ' The caller's object must expose DispalyName, spelled this way, because the
                    ' member is bound late at run time.
                    newPropSpec.Name = oPropSpec.DispalyName
                    newPropSpec.Visible = oPropSpec.Visible
                    Dim TextHanldeValue As String = AddEnvelopeOtherDisplayText(acTrans, oEnvelope, newPropSpec, DisplayTextSize)
                    ' The passed outline is reopened for write through this transaction before its
                    ' xdata is rewritten.
                    Dim colEnvelope As Entity = acTrans.GetObject(oEnvelope.ObjectId, OpenMode.ForWrite)
                    AddEnvelopeDisplayTextHandle(CType(colEnvelope, Polyline), newPropSpec.InternalName, TextHanldeValue)
                End If
                acTrans.Commit()

            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Overload for an outline the caller already holds. It combines the reference edit lookup of
    ''' the ObjectId version with the create-on-missing rule of the late bound version.
    ''' </summary>
    Public Sub ShowHideEnvelopeDisplayText(ByVal oEnvelope As Polyline, ByVal oPropSpec As Object, ByVal Visible As Boolean)
        Dim TextHanldeValue As String = String.Empty
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try

                TextHanldeValue = GetEnvDisplayTextHandle(oEnvelope, oPropSpec.InternalName)

                Dim sEnvHandle As String = oEnvelope.Handle.Value.ToString
                If IsRefEditMode(acDocument) Then
                    Dim Envelope As Polyline = CType(ReadChildDataUsingParentOrigin(oEnvelope, acDocument), Polyline)

                    sEnvHandle = Envelope.Handle.Value.ToString
                    Dim arrEnvelope As Collection = GetEnvDisplayTextHandlesInRefEditMode(Envelope)
                    Try
                        TextHanldeValue = arrEnvelope(oPropSpec.InternalName)
                    Catch ex As System.Exception

                    End Try

                End If
                Dim idTextObj As ObjectId = GetObjectIDFromHandle(TextHanldeValue)
                If Not idTextObj.IsNull And Not idTextObj.IsErased Then
                    Dim acText As DBText = acTrans.GetObject(idTextObj, OpenMode.ForRead)
                    Dim sHandle As String = GetEnvHandleOfDisplayText(acText)
                    If sHandle = sEnvHandle Then
                        acText.UpgradeOpen()
                        acText.Visible = Visible
                        acText.DowngradeOpen()
                    End If
                    acText.Dispose()
                ElseIf Visible Or idTextObj.IsErased Then
                    If ObjSettingsutility Is Nothing Then
                        ObjSettingsutility = CUtility.ReadData(acDocument)
                    End If

                    Dim DisplayTextSize As Double
                    With ObjSettingsutility
                        DisplayTextSize = .DisplayTextSize
                    End With
                    TextHanldeValue = AddEnvelopeOtherDisplayText(acTrans, oEnvelope, oPropSpec, DisplayTextSize)
                    ' The outline is opened again for write in this transaction, because the
                    ' caller's copy may be read-only or belong to another transaction.
                    Dim colEnvelope As DBObject = acTrans.GetObject(oEnvelope.ObjectId, OpenMode.ForWrite)
                    AddEnvelopeDisplayTextHandle(CType(colEnvelope, Polyline), oPropSpec.InternalName, TextHanldeValue)
                    colEnvelope.Dispose()
                End If
                acTrans.Commit()

            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Parses the XML stored in the outline's VESTHyDrawEnv xdata and sets an attribute named
    ''' InternalName to the handle on the first DisplayText element, creating that element if
    ''' needed. It then writes the serialized XML back. An outline without that xdata is left
    ''' unchanged. Failures such as bad XML or an InternalName that is not a valid XML name are
    ''' swallowed, and nothing is stored.
    ''' </summary>
    Public Sub AddEnvelopeDisplayTextHandle(ByVal oEnvelope As Polyline, ByVal InternalName As String, ByVal TextHanldeValue As String)
        Try
            Dim oResBuff As ResultBuffer = oEnvelope.GetXDataForApplication("VESTHyDrawEnv")
            If oResBuff IsNot Nothing Then
                Dim StrXmlData As String = MInsertSymbol.GetStrFromBuffer(oResBuff)
                Dim TaskEnv_XMLdoc As XDocument = XDocument.Parse(StrXmlData)
                ' Indexing the sequence returns Nothing when no DisplayText element exists, which
                ' is what drives the branch below.
                Dim ModelInformation As XElement = TaskEnv_XMLdoc.Descendants(strDisplayText)(0)
                Dim xBuffer As ResultBuffer
                If ModelInformation Is Nothing Then
                    ModelInformation = New XElement(strDisplayText)
                    ModelInformation.Add(New XAttribute(InternalName, TextHanldeValue))

                    ' If the root element is absent, root is Nothing and Add throws; the Catch
                    ' then leaves the xdata as it was.
                    Dim root As XElement = TaskEnv_XMLdoc.Descendants(strRootElement)(0)
                    root.Add(ModelInformation)
                Else
                    ' Updating an existing attribute instead of adding another is required,
                    ' because XElement rejects a duplicate attribute name; calling again with the
                    ' same name therefore replaces the handle.
                    Dim Att As XAttribute = ModelInformation.Attributes(InternalName)(0)
                    If Att Is Nothing Then
                        ModelInformation.Add(New XAttribute(InternalName, TextHanldeValue))
                    Else
                        Att.Value = TextHanldeValue
                    End If
                End If
                StrXmlData = TaskEnv_XMLdoc.ToString
                xBuffer = GetBufferFromString(StrXmlData, "VESTHyDrawEnv")
                ' A read-only outline is upgraded only for the write and then downgraded, so the
                ' caller's open mode is restored.
                If oEnvelope.IsWriteEnabled Then
                    oEnvelope.XData = xBuffer
                Else
                    oEnvelope.UpgradeOpen()
                    oEnvelope.XData = xBuffer
                    oEnvelope.DowngradeOpen()
                End If
            End If


        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Finds the rightmost non-blank label that belongs to this outline and returns its insertion
    ''' point and width through the ByRef arguments. If no label qualifies, both arguments keep the
    ''' values the caller passed in.
    ''' </summary>
    Private Sub GetEnvelopeIdPosition(ByVal acTrans As Transaction, ByVal oEnvelope As Polyline, ByRef prvItemIDWidth As Double, ByRef PrvItemIDPosition As Point3d)
        Dim TextHandleslist As Collection
        Dim oEnv As Polyline
        Dim EnvHandle As String
        ' In reference edit mode the child outline's handle list and handle are used; if the child
        ' cannot be read, the method falls back to the outline's own list.
        If IsRefEditMode(acDocument) Then
            Dim Envelope As Polyline = CType(ReadChildDataUsingParentOrigin(oEnvelope, acDocument), Polyline)
            If Not Envelope Is Nothing Then
                oEnv = Envelope
                TextHandleslist = GetEnvDisplayTextHandlesInRefEditMode(Envelope)

                EnvHandle = Envelope.Handle.Value.ToString
            Else
                TextHandleslist = GetEnvDisplayTextHandles(oEnvelope)

                EnvHandle = oEnvelope.Handle.Value.ToString
            End If
        Else
            TextHandleslist = GetEnvDisplayTextHandles(oEnvelope)

            EnvHandle = oEnvelope.Handle.Value.ToString
        End If

        Dim tgtHandle As String
        Dim idTextObj As ObjectId
        Dim acText As Entity
        Dim acbText As DBText
        Dim SHandle As String
        Dim PrvItemx As Double = Double.MinValue
        For Each tgtHandle In TextHandleslist
            idTextObj = GetObjectIDFromHandle(tgtHandle)
            If Not idTextObj.IsNull And Not idTextObj.IsErased Then
                acText = acTrans.GetObject(idTextObj, OpenMode.ForRead)
                If TypeOf acText Is DBText Then
                    acbText = acText
                    acText = Nothing
                    SHandle = GetEnvHandleOfDisplayText(acbText)
                    ' Labels whose back reference names another outline are skipped, even when
                    ' their handle is in this outline's list.
                    If SHandle = EnvHandle Then
                        If acbText.TextString.Trim() <> String.Empty Then
                            If acbText.Position.X > PrvItemx Then
                                ' Nothing for a Point3d is the origin, so Position is used only
                                ' when the alignment point is exactly (0,0,0).
                                If acbText.AlignmentPoint = Nothing Then
                                    PrvItemIDPosition = acbText.Position
                                Else

                                    PrvItemIDPosition = acbText.AlignmentPoint
                                End If
                                PrvItemx = PrvItemIDPosition.X
                                ' Width is measured along X from the label's current geometric
                                ' extents.
                                prvItemIDWidth = acbText.GeometricExtents.MaxPoint.X - acbText.GeometricExtents.MinPoint.X
                            End If
                        End If
                    End If
                    acbText.Dispose()


                End If
            End If
        Next
    End Sub
End Class
