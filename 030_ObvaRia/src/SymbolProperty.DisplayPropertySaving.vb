Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunctions.CommonFunction
Imports System.Collections.ObjectModel


Partial Public Class SymbolProperty

#Region "Variables"
    
#End Region
#Region "Definition:Setting attributes alignment"

    ''' <summary>
    ''' Moves the attribute references of PortSymbol, opened for write in acTrans, outside the
    ''' symbol's best-fit extents on the side chosen by the style: 0 stacks labels upward above the
    ''' top, 1 stacks them downward below the bottom, 2 places them to the left and 4 to the right.
    ''' Any other style leaves them where they are. Nothing here commits acTrans.
    ''' </summary>
    Private Sub SetAttibuteAlignment(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal PortSymbol As BlockReference)
        Dim pTemp As Point3d
        Dim pPos As Point3d
        Dim pMax As Point3d = PortSymbol.GeometryExtentsBestFit.MaxPoint
        Dim pMin As Point3d = PortSymbol.GeometryExtentsBestFit.MinPoint
        Dim pMinPoint As Point3d
        Dim pMaxPoint As Point3d
        Dim attcoll As New Collection
        Dim attRefIds As AttributeCollection = PortSymbol.AttributeCollection
        ' Running offset for the Top and Bottom styles. Each placed label adds its height plus
        ' half its height, so successive labels stack without overlapping.
        Dim ySpacing As Double = 0.0
        Dim xSpacing As Double = 0.0
        Dim AttAlignmentStyle As Integer
        Dim envelopedata As ResultBuffer = New ResultBuffer()
        ' Without EnvelopeData xdata the style stays 0, so labels go to the top.
        envelopedata = PortSymbol.GetXDataForApplication("EnvelopeData")
        Dim isLastAttributeRead As Boolean
        If envelopedata IsNot Nothing Then
            Dim entityEnum As ResultBufferEnumerator = envelopedata.GetEnumerator()
            Do While entityEnum.MoveNext()
                Dim typedVal As TypedValue = entityEnum.Current
                ' Only the first real value in the xdata counts, and CInt converts it to the style
                ' number.
                If typedVal.TypeCode = DxfCode.ExtendedDataReal Then
                    AttAlignmentStyle = CInt(typedVal.Value)
                    Exit Do
                End If
            Loop
        End If

        For Each AttRefId As ObjectId In attRefIds
            Dim AttRef As AttributeReference
            ' With more than two attributes, only the last one in the collection is opened and
            ' positioned, and the loop exits on its second pass. With two or fewer, each attribute
            ' is handled in turn.
            If attRefIds.Count > 2 Then
                If isLastAttributeRead Then Exit For
                AttRef = TryCast(acTrans.GetObject(attRefIds(attRefIds.Count - 1), OpenMode.ForWrite), AttributeReference)
                isLastAttributeRead = True
            Else
                AttRef = acTrans.GetObject(AttRefId, OpenMode.ForWrite)
            End If
            Try
                If Not AttRef.Invisible Then
                    ' Tags that begin with AccessoryID (case-sensitive) and the ITEM# tag (any
                    ' case) keep their places.
                    If Not AttRef.Tag.StartsWith(strAccessoryID) And AttRef.Tag.ToUpperInvariant <> strItemIDTag Then
                        Dim attExtents As Extents3d
                        If AttRef.TextString.Trim <> String.Empty Then
                            attExtents = AttRef.GeometricExtents
                        Else
                            ' Blank text has no usable extents, so a box six heights wide and one
                            ' height tall is built from the insertion position. For height 2 at
                            ' (5,5) it spans to (17,7).
                            attExtents = New Extents3d(AttRef.Position, New Point3d(AttRef.Position.X + AttRef.Height * 6, AttRef.Position.Y + AttRef.Height, 0))
                        End If

                        ' Ypadding, half the text height, is the gap kept between label and symbol
                        ' in every style.
                        Dim Ypadding As Double = AttRef.Height / 2
                        Dim XPadding As Double = AttRef.Height
                        Select Case AttAlignmentStyle
                            Case 0          'Top
                                pMinPoint = attExtents.MinPoint
                                ' Moves the text's lower-left corner straight up to just above the
                                ' symbol. With pMax.Y 10 and height 2, the first label's bottom
                                ' lands at 11, ySpacing becomes 3, and the next label lands at 14.
                                pPos = New Point3d(pMinPoint.X, pMax.Y + Ypadding + ySpacing, 0)
                                Try
                                    ' Only the alignment point is shifted. If setting it throws,
                                    ' the label stays where it was.
                                    AttRef.AlignmentPoint = AttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(pMinPoint.GetVectorTo(pPos)))
                                Catch
                                End Try
                                ySpacing += AttRef.Height + Ypadding
                            Case 1          ' Bottom
                                pMaxPoint = attExtents.MaxPoint
                                ' Mirrors Top by moving the upper-right corner below the symbol.
                                ' With pMin.Y 0 and height 2, the first label's top sits at -1 and
                                ' the next at -4.
                                pPos = New Point3d(pMaxPoint.X, pMin.Y - Ypadding - ySpacing, 0)
                                Try
                                    AttRef.AlignmentPoint = AttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(pMaxPoint.GetVectorTo(pPos)))
                                Catch
                                End Try
                                ySpacing += AttRef.Height + Ypadding
                            Case 2          ' Side
                                Dim Padding As Double = 0.0
                                If AttRef.TextString.Trim = String.Empty Then Padding = AttRef.Height * 2
                                ' pTemp is the text's upper-right corner, pushed right by two
                                ' heights for blank text. pPos keeps that Y and puts X half a
                                ' height left of the symbol, so the label ends just left of it.
                                ' With pMin.X 0, height 2 and text ending at X 8, the shift is -9.
                                pTemp = New Point3d(((attExtents.MaxPoint.X + Padding)), attExtents.MaxPoint.Y, 0)
                                pPos = New Point3d(pMin.X - Ypadding, pTemp.Y, 0)
                                ' The alignment is refreshed and justification set to BaseLeft
                                ' before the shift. If moving the alignment point throws on a port
                                ' symbol, the position is moved instead.
                                AttRef.AdjustAlignment(HostApplicationServices.WorkingDatabase)
                                AttRef.Justify = AttachmentPoint.BaseLeft
                                Try
                                    AttRef.AlignmentPoint = AttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(pTemp.GetVectorTo(pPos)))
                                Catch
                                    If IsPortSymbol(PortSymbol) Then
                                        AttRef.Position = AttRef.Position.TransformBy(Matrix3d.Displacement(pTemp.GetVectorTo(pPos)))
                                    End If
                                End Try

                            Case 4          ' Other    
                                pMinPoint = attExtents.MinPoint
                                ' The text's lower-left corner goes half a height right of the
                                ' symbol's right edge, keeping its Y.
                                pPos = New Point3d(pMax.X + Ypadding, pMinPoint.Y, 0)
                                AttRef.AdjustAlignment(HostApplicationServices.WorkingDatabase)
                                Try
                                    AttRef.AlignmentPoint = AttRef.AlignmentPoint.TransformBy(Matrix3d.Displacement(pMinPoint.GetVectorTo(pPos)))
                                Catch
                                    If IsPortSymbol(PortSymbol) Then
                                        AttRef.Position = AttRef.Position.TransformBy(Matrix3d.Displacement(pMinPoint.GetVectorTo(pPos)))
                                    End If
                                End Try

                        End Select
                    End If
                End If
            Catch
            End Try
            ' Returns the attribute to read mode after it was opened for write, whether or not
            ' placing it failed.
            AttRef.DowngradeOpen()
        Next
    End Sub
#End Region

#Region "save display properties as xml"
    ''' <summary>
    ''' Builds the display-property XML for the component type and writes it to oEntity's extension
    ''' dictionary. "PORT" in any letter case reads port display properties, and every other type
    ''' reads component display properties for ApplicationId. oEntity must already be open, since
    ''' the method upgrades and downgrades it.
    ''' </summary>
    Public Sub SaveDisplayProperties(ByRef oEntity As Entity, ByVal mvrApp As String, ByVal ApplicationId As Integer, ByVal mvarCompType As String, Optional ByVal ConnTypeID As Integer = 1)
        Dim objDsplayConfig As Object
        Dim strListData As String
        Dim ObjDisplayPropertyData As DataTable
        If mvarCompType.ToUpperInvariant = "PORT" Then
            Dim objConnData As New ExternalPortData()
            objDsplayConfig = objConnData
            ObjDisplayPropertyData = objDsplayConfig.GetDisplayProperties
        Else
            Dim objConnData As New ComponentData()
            objDsplayConfig = objConnData
            ObjDisplayPropertyData = objDsplayConfig.GetComponentDisplayProperties(mvarCompType, ApplicationId)
        End If

        ' Detail rows are matched to each display property by DisplayPropID against column 0 of
        ' its row. Columns 1 and 2 supply the internal and display names.
        Dim objPropDetails As DataTable = objDsplayConfig.GetDisplayPropertyInfoWithPropDetails(ObjDisplayPropertyData)
        ' The result is one DisplayProperties root holding a DisplayProperty element per row, each
        ' holding a Property element per matched detail row. Display names, prefixes and suffixes
        ' go through ReplaceSpecialCharatersInXmlString.
        strListData = "<DisplayProperties>"
        For i As Integer = 0 To ObjDisplayPropertyData.Rows.Count - 1
            strListData = strListData & "<DisplayProperty"
            Dim strDispInternalName As String = ObjDisplayPropertyData.Rows(i).Item(1)
            Dim strDispName As String = ObjDisplayPropertyData.Rows(i).Item(2)
            strListData = strListData & " InternalName = """ & strDispInternalName & """"
            strListData = strListData & " DisplayName = """ & ReplaceSpecialCharatersInXmlString(strDispName) & """"
            strListData = strListData & ">"
            Dim drArr() As DataRow = objPropDetails.Select("DisplayPropID ='" & ObjDisplayPropertyData.Rows(i).Item(0) & "'")
#Region "Get User Unit Setting"
            Dim ObjUnitSettings As Settings = Nothing
            ' Settings and the unit helper are created only when their fields are empty, so later
            ' rows and calls reuse them.
            If ObjSettingsutility Is Nothing Then
                ObjSettingsutility = CUtility.ReadData(acDocument)
            End If
            If ObjhyDrawUnits Is Nothing Then
                ObjhyDrawUnits = New HyDrawUnits(MInsertSymbol.oDocument, False)
            End If

            Try
                ObjUnitSettings = ObjSettingsutility
            Catch ex As Exception
            End Try
#End Region
            For Each row As DataRow In drArr
                strListData = strListData & "<Property"
                Dim PropIndex As Integer = row.Item("PropIndex")
                Dim PmUnitInternalName As String = String.Empty
                Dim AltUnitInternalName As String = String.Empty
                Dim IsDesignProperty As Boolean = row.Item("isDesignProperty")
                Dim Internalname, DisplayName, DispUnitCategory As String
                ' Design properties take their names and unit category from the Design columns
                ' instead.
                If Not IsDesignProperty Then
                    Internalname = row.Item(strInternalName)
                    DisplayName = row.Item(strDisplayName)
                    DispUnitCategory = row.Item(strUnitCategory)
                Else
                    Internalname = row.Item("DesignInternalName")
                    DisplayName = row.Item("DesignDispName")
                    DispUnitCategory = row.Item("DesignUnitCat")
                End If
                strListData = strListData & " DisplayName = """ & ReplaceSpecialCharatersInXmlString(DisplayName) & """"
                strListData = strListData & " InternalName = """ & Internalname & """"
                ' A null prefix or suffix is written as an empty attribute, so every Property
                ' element carries both.
                If Not IsDBNull(row.Item("Prefix")) Then
                    strListData = strListData & " Prefix = """ & ReplaceSpecialCharatersInXmlString(row.Item("Prefix")) & """"
                Else
                    strListData = strListData & " Prefix = """ & String.Empty & """"
                End If
                If Not IsDBNull(row.Item("Suffix")) Then
                    strListData = strListData & " Suffix = """ & ReplaceSpecialCharatersInXmlString(row.Item("Suffix")) & """"
                Else
                    strListData = strListData & " Suffix = """ & String.Empty & """"
                End If
                ' Unit and PrimaryUnit come from the same primary-unit lookup, and AlternateUnit
                ' passes False for the alternate unit. DispUnitCategory must convert with CInt, or
                ' the exception leaves this method.
                strListData = strListData & " Unit = """ & GetUnitForInsertSymbol(CInt(DispUnitCategory), PmUnitInternalName, True, ObjUnitSettings, ObjhyDrawUnits) & """"
                strListData = strListData & " UnitCategory = """ & DispUnitCategory & """"
                strListData = strListData & " ShowUnit = """ & row.Item("ShowUnit") & """"
                strListData = strListData & " PrimaryUnit = """ & GetUnitForInsertSymbol(CInt(DispUnitCategory), PmUnitInternalName, True, ObjUnitSettings, ObjhyDrawUnits) & """"
                strListData = strListData & " PmUnitInternalName = """ & PmUnitInternalName & """"
                strListData = strListData & " AlternateUnit = """ & GetUnitForInsertSymbol(CInt(DispUnitCategory), AltUnitInternalName, False, ObjUnitSettings, ObjhyDrawUnits) & """"
                strListData = strListData & " AltUnitInternalName = """ & AltUnitInternalName & """"
                strListData = strListData & " IsDesignProperty = """ & row.Item("isDesignProperty") & """"
                strListData = strListData & "></" & "Property" & ">"
            Next
            strListData = strListData & "</" & "DisplayProperty" & ">"
        Next
        strListData = strListData & "</" & "DisplayProperties" & ">"

        ' The data object is disposed before the entity is written.
        If Not objDsplayConfig Is Nothing Then objDsplayConfig.Dispose()


        ' RegisterXDataApp runs after the transaction starts but before the Using block, so it is
        ' outside the Try.
        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction()
        RegisterXDataApp(acDocument, acTrans, strDispProp)
        Using acTrans
            Try

                Dim resBuf As ResultBuffer = GetBufferFromString(strListData, strDispProp)
                ' An entity without an extension dictionary gets one first.
                If oEntity.ExtensionDictionary.IsNull Then
                    oEntity.UpgradeOpen()
                    oEntity.CreateExtensionDictionary()
                    oEntity.DowngradeOpen()
                End If

                Dim oExtnDictionary As DBDictionary = acTrans.GetObject(oEntity.ExtensionDictionary, OpenMode.ForRead)
                Dim ObjPropData As Xrecord
                Dim ObjId As ObjectId
                Try

                    ' GetAt throws when no DisplayProperty entry exists. The Catch then creates a
                    ' new Xrecord, stores it under that key and adds it to the transaction. An
                    ' existing entry simply has its data replaced.
                    ObjId = oExtnDictionary.GetAt(strDispProp)
                    ObjPropData = acTrans.GetObject(ObjId, OpenMode.ForRead)
                    ObjPropData.UpgradeOpen()
                    ObjPropData.Data = resBuf
                    ObjPropData.DowngradeOpen()

                Catch
                    ObjPropData = New Xrecord
                    ObjPropData.Data = resBuf
                    oExtnDictionary.UpgradeOpen()
                    oExtnDictionary.SetAt(strDispProp, ObjPropData)
                    oExtnDictionary.DowngradeOpen()
                    acTrans.AddNewlyCreatedDBObject(ObjPropData, True)
                End Try
                ' Any exception during the write aborts the transaction, so the Xrecord change is
                ' lost and nothing is passed on to the caller.
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub

#End Region
End Class
