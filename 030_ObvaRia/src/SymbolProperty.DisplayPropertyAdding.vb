Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports System.Xml
Imports System.Runtime.Serialization.Formatters.Binary
Imports TalvaBex
Imports System.Data.OleDb
Imports System.Math
Imports HyDrawSystem.Utilities
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Runtime.InteropServices
Imports HyDrawCAD2024_Utility.CUtility
Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_Connections
Imports CalvaTec
Imports utf = UnitConverter.frmUnitConverter
Imports clsLine = HyDrawCAD_ObjectsManager.clsLine
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD_DesignNote
Imports Exception = System.Exception
Imports Rectangle = Autodesk.AutoCAD.DatabaseServices.Rectangle
Imports ColorMethod = Autodesk.AutoCAD.Colors.ColorMethod

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Reads the units of one property from an already-loaded property XML string. The root's
    ''' children are scanned for ModelData sections, and within each one the node whose InternalName
    ''' matches and whose DataType is 2 fills all four ByRef outputs. If the XML does not parse, or
    ''' no node matches, the outputs keep whatever the caller passed in.
    ''' </summary>
    Private Sub GetPropertyCurrentUnits(ByVal StrProp As String,
                                        ByVal InternalName As String,
                                        ByRef PrimaryUnit As String,
                                        ByRef AlternateUnit As String, ByRef PmUnitInternalName As String,
                                        ByRef AltUnitInternalName As String)
        Dim doc As New XmlDocument()
        Try
            doc.LoadXml(StrProp)
        Catch ex As System.Exception
            Return
        End Try

        ' Only the first child node of the document is treated as the root. When it has no
        ' children, nothing is found.
        If doc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
            For intCount1 As Integer = 0 To doc.ChildNodes.Item(0).ChildNodes.Count - 1
                If doc.ChildNodes.Item(0).ChildNodes(intCount1).Name = strModelData Then
                    For Each node As XmlNode In doc.ChildNodes.Item(0).ChildNodes(intCount1).ChildNodes
                        If node.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                            If node.Attributes.GetNamedItem(strDataType).InnerText = 2 Then
                                PrimaryUnit = node.Attributes.GetNamedItem("PrimaryUnit").InnerText
                                AlternateUnit = node.Attributes.GetNamedItem("AlternateUnit").InnerText
                                PmUnitInternalName = node.Attributes.GetNamedItem("PmUnitInternalName").InnerText
                                AltUnitInternalName = node.Attributes.GetNamedItem("AltUnitInternalName").InnerText
                                ' Exit For leaves only the inner node loop while the outer loop
                                ' keeps scanning, so a later ModelData section holding the same
                                ' name can overwrite the outputs.
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does the same search as the string overload, but first opens its own read transaction, loads
    ''' the block reference and fetches its property XML. A parse failure returns early, and
    ''' disposing the uncommitted transaction at the end of the Using aborts it. Any other failure,
    ''' such as the ID not being a block reference, is caught and aborted, leaving the outputs
    ''' unchanged.
    ''' </summary>
    Private Sub GetPropertyCurrentUnits(ByVal EntityID As ObjectId,
                                        ByVal InternalName As String,
                                        ByRef PrimaryUnit As String,
                                        ByRef AlternateUnit As String, ByRef PmUnitInternalName As String,
                                        ByRef AltUnitInternalName As String)
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
        Using acTrans
            Try
                Dim acBlkRef As BlockReference = DirectCast(acTrans.GetObject(EntityID,
                                                   OpenMode.ForRead),
                                                   BlockReference)

                Dim StrProp As String = GetPropertiesXMLStringFromEntity(acBlkRef)

                Dim doc As New XmlDocument()
                Try
                    doc.LoadXml(StrProp)
                Catch ex As System.Exception
                    Return
                End Try

                If doc.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                    For intCount1 As Integer = 0 To doc.ChildNodes.Item(0).ChildNodes.Count - 1
                        If doc.ChildNodes.Item(0).ChildNodes(intCount1).Name = strModelData Then
                            For Each node As XmlNode In doc.ChildNodes.Item(0).ChildNodes(intCount1).ChildNodes
                                If node.Attributes.GetNamedItem(strInternalName).InnerText = InternalName Then
                                    If node.Attributes.GetNamedItem(strDataType).InnerText = 2 Then
                                        PrimaryUnit = node.Attributes.GetNamedItem("PrimaryUnit").InnerText
                                        AlternateUnit = node.Attributes.GetNamedItem("AlternateUnit").InnerText
                                        PmUnitInternalName = node.Attributes.GetNamedItem("PmUnitInternalName").InnerText
                                        AltUnitInternalName = node.Attributes.GetNamedItem("AltUnitInternalName").InnerText
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

                ' Nothing was modified, so the commit only closes the transaction. The Catch
                ' aborts instead when any step throws.
                acTrans.Commit()

            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Builds the text for one display property, then writes it onto the symbol. The property
    ''' catalogue comes from ExternalPortData when the component type is PORT in any case, and from
    ''' ComponentData otherwise. Each catalogue row whose DisplayPropInternalName matches
    ''' PropInternalName appends prefix, value, unit, optional converted unit and suffix to oValue.
    ''' The finished string goes to AddDisplayPropertyTextEntity, which creates or updates the
    ''' attribute.
    ''' </summary>
    Public Sub AddDisplayProperties(ByVal EntityObjID As ObjectId,
                                    ByVal PropInternalName As String,
                                    ByVal ApplicationId As Integer,
                                    ByVal mvarCompType As String,
                                    ByVal TextSize As Double,
                                    ByVal DeltaDist As Double,
                                    Optional ByVal IsVisible As Boolean = False,
                                    Optional ByVal oValue As String = "",
                                    Optional ByVal pAddonRight As Boolean = False,
                                    Optional ByVal isFlip As Boolean = False,
                                    Optional ByVal FlipHorizontal As Boolean = False,
                                    Optional ByVal settingUtility As Settings = Nothing)

        ' Held as Object so the same late-bound calls work on either data class. The typed
        ' variables exist so that Finally can dispose whichever one was created.
        Dim exDataObj As Object = Nothing
        Dim oExternalPortData As ExternalPortData = Nothing
        Dim oComponentData As ComponentData = Nothing

        Try
            Dim Suffix As String = String.Empty
            Dim Prefix As String = String.Empty

            ' The XML is read once up front and reused for every matching row's value, while units
            ' are re-read per row through the ObjectId overload.
            Dim StrProp As String = GetPropertiesXMLStringFromEntity(EntityObjID)

            Dim dt As DataTable
            If mvarCompType.ToUpperInvariant = "PORT" Then
                oExternalPortData = New ExternalPortData
                exDataObj = oExternalPortData
                dt = exDataObj.GetDisplayProperties
            Else
                oComponentData = New ComponentData
                exDataObj = oComponentData
                dt = exDataObj.GetComponentDisplayProperties(mvarCompType, ApplicationId)
            End If

            If ObjSettingsutility Is Nothing Then
                ObjSettingsutility = HyDrawCAD2024_Utility.CUtility.ReadData(acDocument)
            End If
            Dim objSetting As HyDrawCAD2024_Utility.Settings = ObjSettingsutility
            Dim CurrentUnit As EnumUnitType = objSetting.DrawingUnit

            Dim strCurrentUnit As String = String.Empty

            ' Replaces dt with the detailed table whose columns the loop below reads: Prefix,
            ' Suffix, ShowUnit, isDesignProperty and the internal names.
            dt = exDataObj.GetDisplayPropertyInfoWithPropDetails(dt)

            ' oValue starts as the caller's text, empty by default. Every matching row appends to
            ' it with no separator between rows.
            For Each dr As DataRow In dt.Rows
                Dim PropInternal As String = dr("DisplayPropInternalName").ToString
                If PropInternal = PropInternalName Then
                    Dim IsDesignProperty As Boolean = CBool(dr("isDesignProperty"))

                    Dim PropIndex As Integer = CInt(dr("PropIndex"))
                    Dim ShowUnit As Boolean = CBool(dr("ShowUnit"))

                    Dim PrimaryUnit As String = String.Empty
                    Dim AlternateUnit As String = String.Empty
                    Dim PmUnitInternalName As String = String.Empty
                    Dim AltUnitInternalName As String = String.Empty
                    Dim PropValue As String = String.Empty

                    ' DBNull prefixes and suffixes become empty strings. Prefix and Suffix are
                    ' reset per row, so one row's affixes never carry into the next.
                    If IsDBNull(dr("Prefix")) = False Then
                        Prefix = dr("Prefix")
                    Else
                        Prefix = String.Empty
                    End If
                    If IsDBNull(dr("Suffix")) = False Then
                        Suffix = dr("Suffix")
                    Else
                        Suffix = String.Empty
                    End If

                    Dim MainInternalName As String

                    ' Model properties take their value from the ModelData section under the row's
                    ' InternalName, and design properties take it from DesignData under
                    ' DesignInternalName. In both cases the units are looked up in ModelData under
                    ' that same name, so a design property with no matching ModelData node gets
                    ' empty units.
                    If IsDesignProperty = False Then
                        MainInternalName = dr(strInternalName)

                        GetPropertyCurrentUnits(EntityObjID,
                                                MainInternalName,
                                                PrimaryUnit,
                                                AlternateUnit, PmUnitInternalName, AltUnitInternalName)
                        strCurrentUnit = PrimaryUnit

                        PropValue = GetPropertyValueFromInternalName(StrProp, MainInternalName,
                                                                     strModelData)
                    Else
                        MainInternalName = dr("DesignInternalName")
                        GetPropertyCurrentUnits(EntityObjID,
                                                MainInternalName,
                                                PrimaryUnit,
                                                AlternateUnit, PmUnitInternalName, AltUnitInternalName)
                        strCurrentUnit = PrimaryUnit

                        PropValue = GetPropertyValueFromInternalName(StrProp, MainInternalName,
                                                                     strDesignData)
                    End If

                    ' Nothing is appended when the name or the value is empty, so an unset
                    ' property adds no prefix, unit or suffix.
                    If MainInternalName <> "" Then
                        If PropValue <> "" Then

                            ' Worked example: Prefix "P=", value "210", ShowUnit set, primary unit
                            ' "bar", alternate "psi", dual units on with the converter returning
                            ' "3046", and Suffix " max" together give "P=210 bar (3046 psi) max".
                            If Prefix = "" Then
                                oValue = oValue + "" + ""
                            Else
                                oValue = oValue + Prefix + ""
                            End If

                            oValue = oValue + PropValue

                            ' The unit follows the value after one space. The converted value is
                            ' added only when dual units are enabled, an alternate unit exists and
                            ' the conversion returned text.
                            If ShowUnit Then
                                oValue = oValue + " " + strCurrentUnit
                                If ObjSettingsutility.DisplayDualUnit = True Then
                                    If Not AlternateUnit = "" Then
                                        oHyDrawData = GetHyDrawDataObject()
                                        Dim DALT As String = oHyDrawData.GetConvertedValue(PropValue, strCurrentUnit, AlternateUnit)
                                        If (DALT <> "") Then
                                            oValue = oValue + " " + "(" + DALT + " " + AlternateUnit + ")"
                                        End If
                                    End If
                                End If

                            End If

                            If Suffix <> "" Then
                                oValue = oValue + Suffix
                            End If

                        End If
                    End If
                End If
            Next

            ' Called even when no row matched, in which case oValue is just the caller's text and
            ' may be empty.
            AddDisplayPropertyTextEntity(EntityObjID,
                                         PropInternalName,
                                         oValue,
                                         TextSize,
                                         DeltaDist, IsVisible,
                                         isFlip, FlipHorizontal)
        Catch ex As Exception
        Finally
            ' Any exception above is swallowed, so a failure leaves the symbol's label untouched.
            ' Whichever data object was created is disposed on every path.
            If oExternalPortData IsNot Nothing Then oExternalPortData.Dispose()
            If oComponentData IsNot Nothing Then oComponentData.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes oValue into the symbol's attribute whose tag equals PropInternalName, ignoring case,
    ''' and adds the attribute if it is missing. The document is locked first so the database can be
    ''' modified when no command holds the lock. All changes happen in one transaction that is
    ''' aborted on any error, so either the whole update lands or none of it does.
    ''' </summary>
    Public Sub AddDisplayPropertyTextEntity(ByVal SymbolId As ObjectId,
                                            ByVal PropInternalName As String,
                                            ByVal oValue As String,
                                            ByVal TextHeight As Double,
                                            ByVal DistanceFromItemID As Double,
                                            ByVal Visible As Boolean,
                                            Optional ByVal isFlip As Boolean = False,
                                            Optional ByVal FlipHorizontal As Boolean = False)
        With acDocument
            Using .LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Dim acTrans As Transaction = .Database.TransactionManager.StartTransaction()
                Using acTrans
                    Try
                        Dim blkRef As BlockReference = DirectCast(acTrans.GetObject(SymbolId,
                                                                              OpenMode.ForWrite),
                                                          BlockReference)

                        ' The block definition is opened for write because a new attribute
                        ' definition may be appended to it.
                        Dim btrBlock As BlockTableRecord = DirectCast(acTrans.GetObject(blkRef.BlockTableRecord,
                                                                               OpenMode.ForWrite),
                                                        BlockTableRecord)

                        Dim atrbDef As AttributeDefinition

                        Dim ItemIDPosition As Point3d = New Point3d()

                        atrbDef = Nothing

                        ' atrbDef starts as Nothing and is handed to AtrbDefinitionExist with the
                        ' ITEM# tag, then with the property tag. Only when neither is found is a
                        ' new definition built here and added to the block, giving
                        ' AddNewAttributeReference a definition to copy from.
                        Dim IsAtrbDefinitionExist As Boolean = AtrbDefinitionExist(atrbDef, strItemIDTag, btrBlock, acTrans)
                        If IsAtrbDefinitionExist = False Then
                            IsAtrbDefinitionExist = AtrbDefinitionExist(atrbDef, PropInternalName, btrBlock, acTrans)
                        End If
                        Dim ItemIDExtents As Extents3d

                        If IsAtrbDefinitionExist = False Then
                            atrbDef = New AttributeDefinition()
                            atrbDef.Tag = PropInternalName
                            atrbDef.Visible = True
                            atrbDef.TextString = oValue
                            atrbDef.Position = New Point3d(1, 1, 0)
                            ' The height is divided by the block's X scale because the definition
                            ' lives in block space. For a scale of 2 and a TextHeight of 2.5, the
                            ' definition height is 1.25, which scales back to 2.5 in the drawing.
                            atrbDef.Height = TextHeight / blkRef.ScaleFactors.X
                            atrbDef.Preset = True
                            atrbDef.Justify = AttachmentPoint.MiddleCenter

                            btrBlock.AppendEntity(atrbDef)
                            acTrans.AddNewlyCreatedDBObject(atrbDef, True)
                        End If

                        ' Check to see if attribute exists already
                        Dim PropLineUpdated As Boolean = False
                        ' One pass both updates an existing label and records where the ITEM#
                        ' attribute sits. Exit For on a match can stop the scan before ITEM# is
                        ' reached, which does not matter because no new label is placed in that
                        ' case.
                        For Each attId As ObjectId In blkRef.AttributeCollection
                            Dim attRef As AttributeReference = DirectCast(acTrans.GetObject(attId,
                                                                   OpenMode.ForWrite),
                                                                   AttributeReference)

                            If attRef.Tag.ToUpperInvariant = PropInternalName.ToUpperInvariant Then
                                attRef.TextString = oValue
                                attRef.Height = TextHeight
                                attRef.Invisible = Not Visible
                                PropLineUpdated = True
                                Exit For
                            End If
                            If attRef.Tag.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                                ItemIDPosition = attRef.Position
                                Try
                                    ' If GeometricExtents throws, the extents stay at their
                                    ' default value, which AddNewAttributeReference treats as
                                    ' unknown.
                                    ItemIDExtents = attRef.GeometricExtents
                                Catch ex As Exception

                                End Try
                            End If
                        Next

                        ' A missing visible label is always created, but a missing hidden one only
                        ' when it has text, so empty hidden attributes are never added. If no
                        ' ITEM# attribute exists, the position stays at the origin.
                        If PropLineUpdated = False Then
                            If Visible Then
                                AddNewAttributeReference(acTrans, SymbolId, atrbDef, blkRef, oValue, TextHeight, Visible, PropInternalName, ItemIDPosition, DistanceFromItemID, ItemIDExtents)
                            Else
                                If oValue <> "" Then
                                    AddNewAttributeReference(acTrans, SymbolId, atrbDef, blkRef, oValue, TextHeight, Visible, PropInternalName, ItemIDPosition, DistanceFromItemID, ItemIDExtents)
                                End If
                            End If
                        End If

                        acTrans.Commit()
                    Catch ex As System.Exception
                        acTrans.Abort()
                        Throw
                    End Try
                End Using
            End Using
        End With
    End Sub

    ''' <summary>
    ''' Creates the new attribute on the symbol from the definition, then places it relative to the
    ''' ITEM# attribute. With EnvelopeData XData, the first 1040 entry selects stacking above or a
    ''' spot below. Without it, the ITEM# extents decide between above, below with right edges
    ''' aligned, or plain below.
    ''' </summary>
    Private Sub AddNewAttributeReference(ByVal acTrans As Transaction,
                                        ByVal SymbolId As ObjectId,
                                        ByVal atrbDef As AttributeDefinition,
                                        ByVal blkRef As BlockReference,
                                        ByVal oValue As String,
                                        ByVal TextHeight As Double,
                                        ByVal Visible As Boolean,
                                        ByVal PropInternalName As String,
                                        ByVal ItemIDPosition As Point3d,
                                        ByVal DistanceFromItemID As Double,
                                        Optional ByVal ItemIDextents As Extents3d = Nothing)
        ' Computed before the extents are checked. The result is used only when the ITEM# extents
        ' are not the default value.
        Dim ItemIDonTop As Boolean = CheckItemIDonTop(blkRef.GeometryExtentsBestFit, ItemIDextents)

        Dim atrb As AttributeReference = New AttributeReference()
        ' SetAttributeFromBlock copies the definition's properties under the block transform. The
        ' lines after it override text, height, visibility, justification and tag, so the label
        ' carries the property name as its tag.
        atrb.SetAttributeFromBlock(atrbDef,
                                   blkRef.BlockTransform)
        atrb.TextString = oValue
        atrb.Height = TextHeight
        atrb.Invisible = Not Visible
        atrb.Justify = AttachmentPoint.BaseLeft

        atrb.Tag = PropInternalName

        ' The caller's distance is replaced by whatever ReturnDisplayPropertyDistanceFromItemID
        ' computes for this attribute and side.
        DistanceFromItemID = ReturnDisplayPropertyDistanceFromItemID(SymbolId, DistanceFromItemID, ItemIDPosition, atrb, ItemIDonTop)

        Dim DisplayPosition As Integer
        Dim PropData As ResultBuffer = New ResultBuffer()
        PropData = blkRef.GetXDataForApplication("EnvelopeData")
        If Not PropData Is Nothing Then
            Dim itemE As ResultBufferEnumerator = PropData.GetEnumerator()
            Do While itemE.MoveNext()
                ' Check the value for the item being iterated
                Dim item As TypedValue = itemE.Current
                If item.TypeCode = 1040 Then
                    ' Only the first 1040 entry is read, and its value is converted to Integer. A
                    ' missing entry leaves DisplayPosition at 0.
                    DisplayPosition = item.Value
                    Exit Do
                End If
            Loop
            Dim attrColl As AttributeCollection = blkRef.AttributeCollection

            If DisplayPosition = 0 Then
                ' Position 0 stacks the label above ITEM# by the current attribute count times the
                ' distance, with the count taken before this attribute is appended. For example,
                ' ITEM# at Y 10 with three existing attributes and a distance of 2.5 gives Y 17.5.
                ' Any other value puts the label one distance below.
                atrb.Position = New Point3d(ItemIDPosition.X, ItemIDPosition.Y + (attrColl.Count * DistanceFromItemID), 0)
            Else
                atrb.Position = New Point3d(ItemIDPosition.X, ItemIDPosition.Y - DistanceFromItemID, 0)
            End If
        Else
            ' Default extents mean the ITEM# extents were never obtained, so the plain placement
            ' below is used.
            If Not ItemIDextents = New Extents3d Then

                If ItemIDonTop = True Then
                    atrb.Position = New Point3d(ItemIDPosition.X, ItemIDPosition.Y + DistanceFromItemID, 0)
                ElseIf CheckItemIDonLeft(blkRef.GeometryExtentsBestFit, ItemIDPosition) = True Then
                    atrb.Position = New Point3d(ItemIDPosition.X, ItemIDPosition.Y - DistanceFromItemID, 0)
                    Try
                        ' When ITEM# sits left of the symbol, the label is first placed below it,
                        ' then moved horizontally so its right edge lines up with the right edge
                        ' of ITEM#. The Y of p2 equals the label's own top, so the move has no
                        ' vertical part. If measuring fails, the label stays at the plain position
                        ' below.
                        Dim p2 As Point3d = New Point3d(ItemIDextents.MaxPoint.X, atrb.GeometricExtents.MaxPoint.Y, 0)
                        Dim Vector As Matrix3d = Matrix3d.Displacement(atrb.GeometricExtents.MaxPoint.GetVectorTo(p2))
                        atrb.TransformBy(Vector)
                    Catch ex As Exception

                    End Try

                Else
                    atrb.Position = New Point3d(ItemIDPosition.X, ItemIDPosition.Y - DistanceFromItemID, 0)
                End If
            Else
                atrb.Position = New Point3d(ItemIDPosition.X, ItemIDPosition.Y - DistanceFromItemID, 0)
            End If
        End If

        ' Labels always go on the ISO_TEX_DES layer. They are un-mirrored and set to zero rotation
        ' so they read normally whatever the symbol's flip or rotation.
        atrb.LayerId = GetLayer(acDocument, acTrans, "ISO_TEX_DES")
        atrb.IsMirroredInX = False
        atrb.IsMirroredInY = False
        atrb.Rotation = 0

        ' The attribute is appended to the reference before it is registered with the transaction.
        ' Port symbols then get their attribute alignment adjusted.
        blkRef.AttributeCollection.AppendAttribute(atrb)
        acTrans.AddNewlyCreatedDBObject(atrb, True)
        If IsPortSymbol(blkRef) = True Then
            SetAttibuteAlignment(acTrans, blkRef)
        End If
    End Sub

    ''' <summary>
    ''' Treats ITEM# as on top when either corner of its extents lies within the symbol's X span and
    ''' at or above the symbol's top edge. Example: with symbol extents (0,0)-(10,8) and ITEM#
    ''' extents (2,8.5)-(5,9.5), X 2 lies in 0..10 and Y 8.5 is at least 8, so the result is True.
    ''' ITEM# at (2,-3)-(5,-2) fails both tests, so the result is False.
    ''' </summary>
    Public Function CheckItemIDonTop(ByVal ExtOfSymb As Extents3d, ByVal ItemIDExtents As Extents3d) As Boolean
        Dim MinPntItemID As Point3d = ItemIDExtents.MinPoint
        Dim MaxPntItemID As Point3d = ItemIDExtents.MaxPoint
        ' Both points lie on the symbol's top edge, so only their X values bound the span, and the
        ' shared Y is the threshold.
        Dim MinPtBlk As Point3d = New Point3d(ExtOfSymb.MinPoint.X, ExtOfSymb.MaxPoint.Y, 0)
        Dim MaxPtBlk As Point3d = New Point3d(ExtOfSymb.MaxPoint.X, ExtOfSymb.MaxPoint.Y, 0)
        If ((MinPtBlk.X <= MinPntItemID.X) And (MaxPtBlk.X >= MinPntItemID.X) And (MinPntItemID.Y >= MinPtBlk.Y)) Or
            ((MinPtBlk.X <= MaxPntItemID.X) And (MaxPtBlk.X >= MaxPntItemID.X) And (MaxPntItemID.Y >= MinPtBlk.Y)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' An ITEM# insertion point exactly on the symbol's left edge counts as left.
    ''' </summary>
    Public Function CheckItemIDonLeft(ByVal ExtOfSymb As Extents3d, ByVal ItemIDPosition As Point3d) As Boolean
        If ItemIDPosition.X <= ExtOfSymb.MinPoint.X Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the FlipAndRotate XData, where the first three 1040 entries, in order, set horizontal
    ''' flip, vertical flip and rotation, with nonzero meaning True. Further entries are ignored.
    ''' Outputs with no entry, or all of them when the XData is absent, keep the caller's values.
    ''' </summary>
    Private Sub GetFlipAndRotation(ByVal blkref As BlockReference, ByRef FHor As Boolean, ByRef FVer As Boolean, ByRef Rotate As Boolean)
        Dim FlipAndRotateData As ResultBuffer = blkref.GetXDataForApplication("FlipAndRotate")
        If Not FlipAndRotateData Is Nothing Then
            Dim itemCount As Integer = 0
            Dim itemE As ResultBufferEnumerator = FlipAndRotateData.GetEnumerator()
            Do While itemE.MoveNext()
                ' Check the value for the item being iterated
                Dim item As TypedValue = itemE.Current
                If item.TypeCode = 1040 Then
                    If itemCount = 0 Then
                        FHor = CBool(item.Value)
                    ElseIf itemCount = 1 Then
                        FVer = CBool(item.Value)
                    ElseIf itemCount = 2 Then
                        Rotate = CBool(item.Value)
                    End If
                    itemCount = itemCount + 1
                End If
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Looks inside the symbol's block definition for a nested block named PORT and reports whether
    ''' its PORT_NAME attribute is mirrored in X or Y. The first PORT_NAME found decides. If none is
    ''' found, the function ends without a Return and yields False, the Boolean default.
    ''' </summary>
    Private Function IsPortMirrored(ByVal blkref As BlockReference, ByVal trans As Transaction) As Boolean

        Dim acCurDb As Database = Application.DocumentManager.MdiActiveDocument.Database

        Dim syoAcBlTblRec As BlockTableRecord
        syoAcBlTblRec = trans.GetObject(blkref.BlockTableRecord,
                                       OpenMode.ForRead)

        Dim blkEnum As BlockTableRecordEnumerator = syoAcBlTblRec.GetEnumerator()
        While blkEnum.MoveNext()
            Dim obj As DBObject = trans.GetObject(blkEnum.Current, OpenMode.ForRead)
            If TypeOf obj Is BlockReference Then
                Dim bloRef As BlockReference = DirectCast(obj, BlockReference)
                Dim strBlockName As String = ""
                ' Dynamic block references carry anonymous names, so the name is taken from the
                ' dynamic block's own definition record.
                If bloRef.IsDynamicBlock Then
                    Dim objDbo As DBObject = trans.GetObject(bloRef.DynamicBlockTableRecord, OpenMode.ForRead)
                    Dim btr As BlockTableRecord = DirectCast(objDbo, BlockTableRecord)
                    strBlockName = btr.Name
                Else
                    strBlockName = bloRef.Name
                End If
                If strBlockName.ToUpperInvariant = "PORT" Then
                    Dim acAtrRef As AttributeReference
                    Dim acAttCol As AttributeCollection
                    acAttCol = bloRef.AttributeCollection
                    For inAtrRf As Integer = 0 To acAttCol.Count - 1
                        acAtrRef = DirectCast(trans.GetObject(acAttCol.Item(inAtrRf),
                                                   OpenMode.ForRead),
                                     AttributeReference)
                        If acAtrRef.Tag.ToUpperInvariant = "PORT_NAME" Then
                            If acAtrRef.IsMirroredInX = True Or acAtrRef.IsMirroredInY = True Then
                                Return True
                            Else
                                Return False
                            End If
                        End If
                    Next
                End If
            End If
        End While

    End Function

End Class
