Imports System.Text
Imports System.Xml
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports VestLocalization
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_Connections

Partial Public Class SymbolProperty

    ''' <summary>
    ''' The upper bound is 5, so six slots (0 to 5), filled in a fixed order by AddBalloonTypes with
    ''' localized shape names.
    ''' </summary>
    Private strBalloonTypes(5) As String

    Public CommandInProgress As String = ""
    Dim AccessoryAutostack As HyDrawCAD2024_Utility.Settings.EnumAutoStackAccessoryID = HyDrawCAD2024_Utility.Settings.EnumAutoStackAccessoryID.AutoPositionFromCenterOfAccessrory

    ''' <summary>
    ''' Walks the xdata and, for every binary-chunk entry, decodes the bytes to a string, parses it
    ''' as XML and takes the value of the first Tag element. A later chunk overwrites an earlier
    ''' result, and a chunk that fails to decode or parse is skipped silently. The result is empty
    ''' when the buffer is Nothing or no chunk yields a Tag.
    ''' </summary>
    Private Function GetBalloonTextName(xDataResBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer) As String
        Dim sTextTagValue As String = String.Empty
        If xDataResBuffer Is Nothing Then Return String.Empty
        Dim BalloonXMLString As String = ""
        Dim resBufEnum As ResultBufferEnumerator = xDataResBuffer.GetEnumerator()
        Do While (resBufEnum.MoveNext())
            Dim typVal As TypedValue = resBufEnum.Current

            Try
                ' 1004 is the DXF group code for an xdata binary chunk, the form in which the
                ' balloon XML is stored.
                If (typVal.TypeCode = 1004) Then
                    BalloonXMLString = ByteArrayToStr(CType(typVal.Value, Byte()))
                    ' Create an XDocument instance from the XML string
                    Dim doc As XDocument = XDocument.Parse(BalloonXMLString)

                    ' If the XML has no Tag element, this lookup throws and the catch below leaves
                    ' the value from any earlier chunk in place.
                    sTextTagValue = doc.Descendants("Tag")(0).Value


                End If
            Catch ex As Exception

            End Try

        Loop

        Return sTextTagValue

    End Function
    ''' <summary>
    ''' Same walk as GetBalloonTextName, but returns the first SymbolID element of the last binary
    ''' chunk that parses, or an empty string.
    ''' </summary>
    Private Function GetBalloonSymbolID(xDataResBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer) As String
        Dim SymboId As String = String.Empty
        If xDataResBuffer Is Nothing Then Return String.Empty
        Dim BalloonXMLString As String = ""
        Dim resBufEnum As ResultBufferEnumerator = xDataResBuffer.GetEnumerator()
        Do While (resBufEnum.MoveNext())
            Dim typVal As TypedValue = resBufEnum.Current

            Try
                If (typVal.TypeCode = 1004) Then
                    BalloonXMLString = ByteArrayToStr(CType(typVal.Value, Byte()))
                    ' Create an XDocument instance from the XML string
                    Dim doc As XDocument = XDocument.Parse(BalloonXMLString)

                    SymboId = doc.Descendants("SymbolID")(0).Value


                End If
            Catch ex As Exception

            End Try

        Loop

        Return SymboId

    End Function

    ''' <summary>
    ''' Opens the symbol for write and hands its handle to deleteOldBalloon together with the
    ''' accessory ID. During in-place reference editing, the handle comes from the entity that
    ''' ReadChildDataUsingParentOrigin returns instead. Any exception aborts this transaction and is
    ''' swallowed, so the caller gets no failure signal.
    ''' </summary>
    Public Sub DeleteAccssryBalloon(SymbolID As ObjectId, AccessryID As String)
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction

            Try
                Dim PortSymbol As Entity = CType(acTrans.GetObject(SymbolID, OpenMode.ForWrite), Entity)
                If IsRefEditMode(acDocument) Then
                    PortSymbol = ReadChildDataUsingParentOrigin(PortSymbol, acDocument)
                End If
                deleteOldBalloon(PortSymbol.Handle, AccessryID)
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Returns the balloon IDs that GetSymbolBalloonIDs finds for the symbol's handle. If the ID
    ''' does not open as a BlockReference, the cast throws and the method returns an empty
    ''' collection.
    ''' </summary>
    Public Function GetAllBalloons(SymbolID As ObjectId) As ObjectIdCollection
        Dim BalloonIDs As New ObjectIdCollection
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction

            Try
                Dim PortSymbol As BlockReference = CType(acTrans.GetObject(SymbolID, OpenMode.ForRead), BlockReference)
                BalloonIDs = GetSymbolBalloonIDs(acTrans, PortSymbol.Handle)
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
        Return BalloonIDs
    End Function

    ''' <summary>
    ''' Builds its own CUtility, reads settings and unit helpers from the document, picks the
    ''' balloon tolerance from the drawing unit, and points MInsertSymbol.oDocument at this document
    ''' for code that reads that shared field.
    ''' </summary>
    Public Sub New(acDoc As Document)
        acDocument = acDoc
        oTransactionManager = acDocument.Database.TransactionManager
        ObjCutility = New CUtility
        ObjSettingsutility = CUtility.ReadData(acDocument)
        ObjhyDrawUnits = New HyDrawCAD2024_Utility.HyDrawUnits(acDocument, False)
        If ObjSettingsutility.DrawingUnit = Settings.EnumUnitType.Inch Then
            BalloonAlignmentTolerance = 0.02
        Else
            BalloonAlignmentTolerance = 0.5
        End If

        ObvaRia.MInsertSymbol.oDocument = acDoc
    End Sub
    ''' <summary>
    ''' Overload that reuses helper objects the caller already holds. With a Nothing document it
    ''' returns at once, which leaves the helpers unset, the tolerance at 0 and
    ''' MInsertSymbol.oDocument unchanged.
    ''' </summary>
    Public Sub New(ByVal acDoc As Document, CutilityObject As CUtility, SettingsutilityObject As Settings, HyDrawUnitsObject As HyDrawCAD2024_Utility.HyDrawUnits)
        acDocument = acDoc
        If acDocument Is Nothing Then
            Return
        End If
        ' A failure to reach the transaction manager is swallowed; later methods in this class
        ' start transactions from acDocument.Database directly.
        Try
            oTransactionManager = acDocument.Database.TransactionManager

        Catch ex As Exception

        End Try
        ObjCutility = CutilityObject
        ObjSettingsutility = SettingsutilityObject
        ObjhyDrawUnits = HyDrawUnitsObject

        If ObjSettingsutility.DrawingUnit = Settings.EnumUnitType.Inch Then
            BalloonAlignmentTolerance = 0.02
        Else
            BalloonAlignmentTolerance = 0.5
        End If
        ObvaRia.MInsertSymbol.oDocument = acDoc
    End Sub
    ''' <summary>
    ''' Creates the data object on first use and returns the same instance on every later call.
    ''' </summary>
    Private Function GetHyDrawDataObject() As TalvaBex.HyDrawGenData

        If oHyDrawData Is Nothing Then oHyDrawData = New TalvaBex.HyDrawGenData

        Return oHyDrawData

    End Function
    ''' <summary>
    ''' Lazy single instance, shared by every GetString call in AddBalloonTypes.
    ''' </summary>
    Private Function GetResmanagerObject() As ResManager

        If oResManager Is Nothing Then oResManager = New ResManager
        Return oResManager

    End Function
    Private Sub AddBalloonTypes()

        strBalloonTypes(0) = GetResmanagerObject.GetString("Circle")
        strBalloonTypes(1) = GetResmanagerObject.GetString("Oval")
        strBalloonTypes(2) = GetResmanagerObject.GetString("Rectangle")
        strBalloonTypes(3) = GetResmanagerObject.GetString("RoundedRectangle")
        strBalloonTypes(4) = GetResmanagerObject.GetString("Hexagon")
        strBalloonTypes(5) = GetResmanagerObject.GetString("None")

    End Sub
    ''' <summary>
    ''' Returns True only when the link holds in both directions: the envelope stores a handle for
    ''' the named display text, and that text stores the envelope's handle back. The handle is first
    ''' read from the polyline itself. During in-place reference editing, both the envelope handle
    ''' and the text handle come from the child entity instead. Any failure, including an ID that is
    ''' not a Polyline, gives False.
    ''' </summary>
    Public Function EnvelopeDisplayTextExist(SymbolID As ObjectId, InternalName As String) As Boolean

        Dim TextExist As Boolean = False

        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try

                Dim PortSymbolEnvelope As Polyline = CType(acTrans.GetObject(SymbolID, OpenMode.ForRead), Polyline)
                Dim NewTextHandletoCheck As String = GetEnvDisplayTextHandle(PortSymbolEnvelope, InternalName)
                Dim Envhandle As String = PortSymbolEnvelope.Handle.Value.ToString
                If IsRefEditMode(acDocument) Then
                    Dim NewPortSymbolEnvelope As Polyline = CType(ReadChildDataUsingParentOrigin(PortSymbolEnvelope, acDocument), Polyline)
                    Envhandle = NewPortSymbolEnvelope.Handle.Value.ToString
                    Dim envelopTextHandleDic As Collection = GetEnvDisplayTextHandlesInRefEditMode(NewPortSymbolEnvelope)

                    Try

                        ' Indexing a Collection with a missing key throws. The catch keeps the
                        ' handle read from the original envelope.
                        NewTextHandletoCheck = envelopTextHandleDic(InternalName)

                    Catch ex As Exception

                    End Try


                End If

                Dim TextID As ObjectId = GetObjectIDFromHandle(NewTextHandletoCheck)
                Dim EnvHandle2 As String
                ' An unknown handle gives a null ID, and an erased text counts as absent. In both
                ' cases the result stays False.
                If TextID.IsNull = False And TextID.IsErased = False Then
                    Dim EnvDisplayText As DBText = CType(acTrans.GetObject(TextID, OpenMode.ForRead), DBText)
                    EnvHandle2 = GetEnvHandleOfDisplayText(EnvDisplayText)

                    ' Both sides are the decimal string of the handle value, so the comparison is
                    ' plain text equality.
                    If EnvHandle2 = Envhandle Then
                        TextExist = True
                    End If

                    EnvDisplayText.Dispose()

                End If

                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            End Try

        End Using
        Return TextExist
    End Function
    ''' <summary>
    ''' True when any attribute's tag matches the internal name, ignoring case and visibility. A
    ''' hidden attribute still counts as existing.
    ''' </summary>
    Public Function DisplayTextExist(SymbolID As ObjectId, PropInternalName As String) As Boolean
        Dim TextExist As Boolean = False
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try


                Dim PortSymbol As BlockReference = CType(acTrans.GetObject(SymbolID, OpenMode.ForRead), BlockReference)
                Dim Attcol As AttributeCollection = PortSymbol.AttributeCollection()

                For Each sAttID As ObjectId In Attcol

                    Dim sAtt As AttributeReference = CType(acTrans.GetObject(sAttID, OpenMode.ForRead), AttributeReference)

                    If sAtt.Tag.ToUpperInvariant = PropInternalName.ToUpperInvariant() Then
                        TextExist = True
                        Exit For
                    End If
                Next

                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
        Return TextExist
    End Function

    ''' <summary>
    ''' Repositions visible attributes whose tag matches the property, skipping AccessoryID-prefixed
    ''' and ITEM# tags. The side comes from the first 32-bit integer in the symbol's EnvelopeData
    ''' xdata, and it defaults to 0 when there is none: 0 places text above the symbol extents, 1
    ''' below, 2 to the left and 4 to the right. Any other value moves nothing.
    ''' </summary>
    Private Sub SetAttibuteAlignment(acTrans As Transaction, PortSymbol As BlockReference, PropInternalName As String)
        Dim MaxPoint As Point3d = PortSymbol.GeometricExtents.MaxPoint
        Dim MinPoint As Point3d = PortSymbol.GeometricExtents.MinPoint
        Dim MinExtPoint As Point3d

        Dim NewMinPoint As Point3d
        Dim EntListBBox As New Collection
        Dim Attcol As AttributeCollection = PortSymbol.AttributeCollection()
        Dim offset As Double = 0
        Dim RightSideOffset As Double = 0
        Dim alignmethod As Integer
        Dim xData As New ResultBuffer
        xData = PortSymbol.GetXDataForApplication("EnvelopeData")
        If xData IsNot Nothing Then
            Dim resBufEnum As ResultBufferEnumerator = xData.GetEnumerator()
            Do While (resBufEnum.MoveNext())
                Dim typVal As TypedValue = resBufEnum.Current
                If typVal.TypeCode = DxfCode.ExtendedDataInteger32 Then
                    alignmethod = typVal.Value
                    Exit Do
                End If
            Loop
        End If

        ' Each attribute is opened for write and downgraded at the end of the loop, whether or not
        ' it was moved.
        For Each sAttID As ObjectId In Attcol

            Dim sAtt As AttributeReference = CType(acTrans.GetObject(sAttID, OpenMode.ForWrite), AttributeReference)

            Try
                If Not sAtt.Invisible Then
                    If Not sAtt.Tag.StartsWith(strAccessoryID) And Not sAtt.Tag.ToUpperInvariant = strItemIDTag And sAtt.Tag.ToUpperInvariant = PropInternalName.ToUpperInvariant Then

                        Dim ExtPoint As Extents3d
                        ' Empty text has no usable geometric extents, so a box six text heights
                        ' wide and one high is built from the insertion position. For example,
                        ' height 2 at (0,0) gives a box to (12,2).
                        If sAtt.TextString.Trim <> String.Empty Then
                            ExtPoint = sAtt.GeometricExtents
                        Else
                            ExtPoint = New Extents3d(sAtt.Position, New Point3d(sAtt.Position.X + sAtt.Height * 6, sAtt.Position.Y + sAtt.Height, 0))
                        End If

                        ' The gap between symbol and text is half the text height.
                        Dim ProtrudedDistance As Double = sAtt.Height / 2

                        Select Case alignmethod
                            ' Moves the text's lower-left corner to half a height above the
                            ' symbol's top. offset grows by height plus gap after each moved
                            ' attribute, so matches stack upward. For example, with height 2.5 and
                            ' symbol top 10, the first text's bottom goes to 11.25 and offset
                            ' becomes 3.75.
                            Case "0"
                                MinExtPoint = ExtPoint.MinPoint
                                NewMinPoint = New Point3d(MinExtPoint.X, MaxPoint.Y + ProtrudedDistance + offset, 0)
                                Try
                                    sAtt.AlignmentPoint = sAtt.AlignmentPoint.TransformBy(Matrix3d.Displacement(MinExtPoint.GetVectorTo(NewMinPoint)))
                                Catch ex As Exception

                                End Try
                                offset = offset + sAtt.Height + ProtrudedDistance

                            Case "1"
                                ' Mirror of case 0: the text's upper-right corner goes half a
                                ' height below the symbol's bottom, and further matches stack
                                ' downward by offset.
                                MinExtPoint = ExtPoint.MaxPoint
                                NewMinPoint = New Point3d(MinExtPoint.X, MinPoint.Y - ProtrudedDistance - offset, 0)
                                Try
                                    sAtt.AlignmentPoint = sAtt.AlignmentPoint.TransformBy(Matrix3d.Displacement(MinExtPoint.GetVectorTo(NewMinPoint)))
                                Catch ex As Exception
                                End Try
                                offset = offset + sAtt.Height + ProtrudedDistance

                            Case "2"
                                Dim ExtraDistance As Double = 0
                                ' For empty text the reference point is pushed two heights further
                                ' right, which widens the gap left of the symbol.
                                If sAtt.TextString.Trim = String.Empty Then
                                    ExtraDistance = sAtt.Height * 2
                                End If

                                MinExtPoint = New Point3d(ExtPoint.MaxPoint.X + ExtraDistance, ExtPoint.MaxPoint.Y, 0)
                                ' Only X changes: the reference point's X becomes half a height
                                ' left of the symbol's minimum X, and Y stays the same.
                                NewMinPoint = New Point3d(MinPoint.X - ProtrudedDistance, MinExtPoint.Y, 0)
                                sAtt.AdjustAlignment(HostApplicationServices.WorkingDatabase)
                                ' With middle-right justification, the text grows leftward away
                                ' from the symbol as its content lengthens.
                                sAtt.Justify = AttachmentPoint.MiddleRight
                                Try
                                    sAtt.AlignmentPoint = sAtt.AlignmentPoint.TransformBy(Matrix3d.Displacement(MinExtPoint.GetVectorTo(NewMinPoint)))
                                Catch ex As Exception
                                    ' If moving the alignment point throws, port symbols fall back
                                    ' to moving Position by the same vector. Other symbols stay
                                    ' where they were.
                                    If IsPortSymbol(PortSymbol) Then
                                        sAtt.Position = sAtt.Position.TransformBy(Matrix3d.Displacement(MinExtPoint.GetVectorTo(NewMinPoint)))
                                    End If
                                End Try

                            Case "4"
                                MinExtPoint = ExtPoint.MinPoint
                                ' The text's left edge goes half a height right of the symbol's
                                ' maximum X, at the same Y.
                                NewMinPoint = New Point3d(MaxPoint.X + ProtrudedDistance, MinExtPoint.Y, 0)
                                sAtt.AdjustAlignment(HostApplicationServices.WorkingDatabase)

                                Try
                                    sAtt.AlignmentPoint = sAtt.AlignmentPoint.TransformBy(Matrix3d.Displacement(MinExtPoint.GetVectorTo(NewMinPoint)))
                                Catch ex As Exception
                                    If IsPortSymbol(PortSymbol) Then
                                        sAtt.Position = sAtt.Position.TransformBy(Matrix3d.Displacement(MinExtPoint.GetVectorTo(NewMinPoint)))
                                    End If

                                End Try

                        End Select

                    End If
                End If
            Catch ex As Exception

            End Try
            sAtt.DowngradeOpen()

        Next

    End Sub
    ''' <summary>
    ''' Sets Invisible on the first attribute whose tag matches, ignoring case, and returns True
    ''' when one was found. The change is kept only if the transaction commits. An exception aborts
    ''' it and returns False.
    ''' </summary>
    Public Function ShowHideDisplayText(SymbolId As ObjectId, PropInternalName As String, Visible As Boolean) As Boolean
        Dim TextShown As Boolean = False
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
            Try


                Dim PortSymbol As BlockReference = CType(acTrans.GetObject(SymbolId, OpenMode.ForRead), BlockReference)
                Dim Attcol As AttributeCollection = PortSymbol.AttributeCollection()

                For Each sAttID As ObjectId In Attcol

                    Dim sAtt As AttributeReference = CType(acTrans.GetObject(sAttID, OpenMode.ForWrite), AttributeReference)

                    If sAtt.Tag.ToUpperInvariant = PropInternalName.ToUpperInvariant() Then
                        sAtt.Invisible = Not Visible
                        If Visible And IsPortSymbol(PortSymbol) Then
                        End If
                        TextShown = True
                        Exit For
                    End If
                Next

                acTrans.Commit()

            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using

        Return TextShown
    End Function
    ''' <summary>
    ''' Locks the document so that writes are allowed even when no command holds the lock, then
    ''' delegates the attribute change to UpdateEntityDisplayText inside a transaction that is
    ''' committed on success and aborted on any exception.
    ''' </summary>
    Public Function UpdateDisplayText(SymbolId As ObjectId, PropDisplayName As String, PropInternalName As String, Text As String) As Boolean
        Dim Success As Boolean = False
        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction
                Try
                    Dim PortSymbol As BlockReference = CType(acTrans.GetObject(SymbolId, OpenMode.ForRead), BlockReference)


                    Dim Updated As Boolean = UpdateEntityDisplayText(acTrans, PortSymbol, PropDisplayName, PropInternalName, Text)

                    acTrans.Commit()
                    Success = Updated

                Catch ex As System.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using

        Return Success
    End Function

    ''' <summary>
    ''' Uses the caller's open transaction, so nothing is committed here. Only the first attribute
    ''' whose tag matches, ignoring case, gets the new text, and the return value reports whether
    ''' one was found.
    ''' </summary>
    Public Function UpdateEntityDisplayText(acTrans As Transaction, blkRef As BlockReference, PropDisplayName As String, PropInternalName As String, Text As String) As Boolean

        For Each sAttID As ObjectId In blkRef.AttributeCollection
            Dim sAtt As AttributeReference = CType(acTrans.GetObject(sAttID, OpenMode.ForWrite), AttributeReference)
            If sAtt.Tag.ToUpperInvariant = PropInternalName.ToUpperInvariant() Then
                sAtt.TextString = Text
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same first-match rule as UpdateEntityDisplayText, but it sets the attribute's Position to
    ''' the given point and leaves its alignment point untouched.
    ''' </summary>
    Public Function UpdateEntityDisplayTextPosition(acTrans As Transaction, blkRef As BlockReference, PropInternalName As String, oposion As Point3d) As Boolean

        For Each sAttID As ObjectId In blkRef.AttributeCollection
            Dim sAtt As AttributeReference = CType(acTrans.GetObject(sAttID, OpenMode.ForWrite), AttributeReference)
            If sAtt.Tag.ToUpperInvariant = PropInternalName.ToUpperInvariant() Then
                sAtt.Position = oposion
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Parses the entity's properties XML and looks under the root for the ModelData element.
    ''' Inside it, it finds the entry whose InternalName attribute matches exactly, case included,
    ''' and whose DataType is Dimensional, then copies its four unit attributes into the ByRef
    ''' outputs. The outputs keep whatever the caller passed when the XML does not parse, no entry
    ''' matches, or the matching entry is not dimensional.
    ''' </summary>
    Private Sub GetPropertyCurrentUnits(blkRef As Entity, InternalName As String, ByRef PrimaryUnit As String, ByRef AlternateUnit As String, ByRef PmUnitInternalName As String, ByRef AltUnitinternalName As String)
        Dim ModelPropertiesXMLString As String = GetPropertiesXMLStringFromEntity(blkRef)
        Dim ModelXMLDocument As New XmlDocument

        Try
            ModelXMLDocument.LoadXml(ModelPropertiesXMLString)
        Catch ex As System.Exception
            Return
        End Try
        Dim NodeModelData As XmlNode
        ' The document's first child node is taken as the root whose children are searched for
        ' ModelData.
        If ModelXMLDocument.ChildNodes.Item(0).ChildNodes.Count > 0 Then

            For index As Integer = 0 To ModelXMLDocument.ChildNodes.Item(0).ChildNodes.Count - 1
                If ModelXMLDocument.ChildNodes.Item(0).ChildNodes(index).Name = strModelData Then

                    For Each NodeModelData In ModelXMLDocument.ChildNodes.Item(0).ChildNodes(index).ChildNodes
                        If NodeModelData.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then

                            If NodeModelData.Attributes.GetNamedItem(strDataType).InnerText = TalvaBex.HyDrawGenData.ProprtyValueDataType.Dimensional Then
                                PrimaryUnit = NodeModelData.Attributes.GetNamedItem("PrimaryUnit").InnerText
                                AlternateUnit = NodeModelData.Attributes.GetNamedItem("AlternateUnit").InnerText
                                PmUnitInternalName = NodeModelData.Attributes.GetNamedItem("PmUnitInternalName").InnerText
                                AltUnitinternalName = NodeModelData.Attributes.GetNamedItem("AltUnitInternalName").InnerText
                                ' Exit For leaves only the inner loop over entries; the outer loop
                                ' still checks the root's remaining children for further ModelData
                                ' elements.
                                Exit For
                            End If
                        End If

                    Next
                End If
            Next

        End If
    End Sub



End Class
