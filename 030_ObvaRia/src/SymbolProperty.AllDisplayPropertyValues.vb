Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Xml
Imports System.Data.OleDb
Imports Autodesk.AutoCAD.Windows
Imports HyDrawCAD2024_Utility


Partial Public Class SymbolProperty

    ''' <summary>
    ''' Rebuilds every display label of a symbol from the property values in oCompData.
    ''' oCompData is late bound, so its DesignData and ModelData members are resolved at run
    ''' time. A missing label is created only when its text is non-empty; an existing label is
    ''' rewritten, even with empty text.
    ''' </summary>
    Sub UpdateAllDisplayPropertyValue(ByVal oCompData As Object, ByVal SymbolId As ObjectId)
        'first read exiting display proerty
        Dim oDspProp As New HyDrawSystem.DisplayProperties
        Dim mResultBuffer As ResultBuffer = Nothing
        Dim strProp As String = String.Empty
        Dim XDoc As XmlDocument

        'get the required values from model data or design data
        'obtain frame type and display properties from XData
        Using acDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            ' All reads and writes go through one transaction. Any exception below, including
            ' a failed object open or cast, is caught and aborts the transaction, so nothing
            ' is saved. The transaction is disposed in every case.
            Dim tr As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction
            Try
                ' The block reference is opened for write because labels may be added to it or
                ' updated on it.
                Dim OuterBlockReference As BlockReference = CType(tr.GetObject(SymbolId, OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockReference)
                'read xrecord
                If OuterBlockReference.ExtensionDictionary.IsNull Then

                    mResultBuffer = Nothing
                End If

                Dim xrecDict As DBDictionary = CType(tr.GetObject(OuterBlockReference.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
                Dim xrecId1 As ObjectId
                Dim xRec1 As Xrecord
                Try
                    ' A missing DisplayProperty entry makes GetAt throw. The buffer is then
                    ' passed on as Nothing instead of ending the update.
                    xrecId1 = xrecDict.GetAt(strDispProp)
                    xRec1 = CType(tr.GetObject(xrecId1, OpenMode.ForRead), Xrecord)
                    mResultBuffer = xRec1.Data
                Catch ex As Exception
                    mResultBuffer = Nothing
                End Try

                Dim oDisp As String = String.Empty
                strProp = GetStrFromBuffer(mResultBuffer)

                ' Empty XML means the symbol has no configured labels, so only the port check
                ' and the commit follow.
                If strProp = String.Empty Then
                Else
                    XDoc = New XmlDocument
                    Dim oException As Exception

                    ' A parse error is swallowed. Whether any entries are processed then
                    ' depends only on what ChildNodes holds.
                    Try
                        XDoc.LoadXml(strProp)
                    Catch exit1 As Exception
                        oException = exit1
                    End Try
                    If XDoc.ChildNodes.Count > 0 Then
                        Dim oSelectNode As XmlNode = Nothing
                        ' Each child of the root element is one label. InternalName identifies
                        ' the label text on the symbol, and DisplayName is passed on when an
                        ' existing label is updated.
                        For j As Integer = 0 To XDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                            Dim strText As String = XDoc.ChildNodes.Item(0).ChildNodes.Item(j).Attributes(strInternalName).Value
                            Dim strListName As String = XDoc.ChildNodes.Item(0).ChildNodes.Item(j).Attributes(strDisplayName).Value
                            ' An XmlAttribute has a text child only when its value is
                            ' non-empty. So a label whose first attribute is empty is skipped
                            ' entirely, and its text in the drawing is left untouched.
                            If XDoc.ChildNodes.Item(0).ChildNodes.Item(j).Attributes(0).HasChildNodes = True Then
                                'LoopSubNodes for multiple selected text
                                oDisp = String.Empty
                                ' Each sub-node is one property chosen for this label. Their
                                ' formatted pieces are joined in document order into oDisp
                                ' with no separator. Example: prefixes "D=" and " L=", values
                                ' 25 and 100, no units and no suffix give "D=25 L=100".
                                For k As Integer = 0 To XDoc.ChildNodes.Item(0).ChildNodes.Item(j).ChildNodes.Count - 1
                                    oSelectNode = XDoc.ChildNodes.Item(0).ChildNodes.Item(j).ChildNodes.Item(k)
                                    Dim strProp1 As String = oSelectNode.Attributes.Item(strInternalName).Value
                                    Dim dataStr As String = String.Empty


                                    Dim oType As HyDrawSystem.PropertySpec.EnumDataType

                                    ' VB converts the attribute string to Boolean, so it must
                                    ' read True or False; any other text throws and aborts the
                                    ' whole update. The flag decides whether the value comes
                                    ' from design data or model data.
                                    If oSelectNode.Attributes.Item("IsDesignProperty").Value = True Then
                                        'obtain data type
                                        If oCompData.DesignData.PropertyExists(strProp1) = True Then
                                            dataStr = oCompData.DesignData.Item(strProp1).Value
                                            oType = oCompData.DesignData.Item(strProp1).Datatype
                                        End If
                                    Else
                                        ' Only the model-data read is guarded here. A failure
                                        ' yields an empty value, so that property is skipped
                                        ' rather than ending the update.
                                        If oCompData.ModelData.PropertyExists(strProp1) = True Then
                                            Try
                                                dataStr = oCompData.ModelData.Item(strProp1).Value
                                                oType = oCompData.ModelData.Item(strProp1).Datatype
                                            Catch ex As Exception
                                                dataStr = ""
                                            End Try
                                        End If
                                    End If

                                    ' A property with no value adds nothing, not even its
                                    ' prefix or suffix. A label whose properties are all empty
                                    ' therefore ends up with empty text.
                                    If dataStr <> "" Then
                                        oDisp += oSelectNode.Attributes.Item("Prefix").Value
                                        Dim showUnit As Boolean = oSelectNode.Attributes.Item("ShowUnit").Value
                                        Dim PrimaryUnit As String = String.Empty
                                        Dim AlternateUnit As String = String.Empty
                                        'Read display proprty if unit added then proceed to add display text for unit

                                        PrimaryUnit = oSelectNode.Attributes.Item("PrimaryUnit").Value
                                        AlternateUnit = oSelectNode.Attributes.Item("AlternateUnit").Value
                                        Dim value As String = ""
                                        ' Only values typed ValueWithUnit go through
                                        ' DisplayDualUnit, along with the primary and
                                        ' alternate unit names and the ShowUnit flag. If that
                                        ' returns empty, the value is dropped but the prefix
                                        ' and suffix already or later added stay. Other types
                                        ' are appended as stored.
                                        If oType = HyDrawSystem.PropertySpec.EnumDataType.UnitData Then
                                            value = DisplayDualUnit(dataStr, PrimaryUnit, AlternateUnit, oSelectNode.Attributes.Item("PmUnitInternalName").Value, oSelectNode.Attributes.Item("AltUnitInternalName").Value, showUnit)
                                            If value <> "" Then
                                                oDisp += value
                                            End If
                                        Else
                                            oDisp += dataStr
                                        End If


                                        oDisp += oSelectNode.Attributes.Item("Suffix").Value

                                    End If

                                Next

                                ' The label is looked up by its InternalName on this block
                                ' reference. An absent label is created, while a present one
                                ' is rewritten in place.
                                If DisplayTextExist(OuterBlockReference.ObjectId, strText) = False Then
                                    If oDisp <> "" Then

                                        'add display prop text
                                        AddDisplayProperty(OuterBlockReference, oDisp, strText)

                                    End If
                                Else
                                    'KeepDisplay Text
                                    UpdateEntityDisplayText(tr, OuterBlockReference, strListName, strText, oDisp)
                                End If


                            End If
                        Next
                    End If

                    XDoc = Nothing
                End If

                If IsPortSymbol(OuterBlockReference) Then
                    Dim DataBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = OuterBlockReference.GetXDataForApplication("EnvelopeData")
                    If Not DataBuffer Is Nothing Then
                        SetAttibuteAlignment(tr, OuterBlockReference)
                    End If

                End If

                ' The commit comes only after every label is processed, so a symbol's labels
                ' are saved together or not at all.
                tr.Commit()

            Catch ex As Exception
                tr.Abort()
            Finally
                tr.Dispose()
            End Try
        End Using
    End Sub

    '////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////

    Private Sub AddDisplayProperty(ByVal oEntity As Entity, ByVal oValue As String, ByVal InternalName As String)
        ' Visibility comes from the display settings, looked up by InternalName in the list
        ' chosen by whether the entity is a port symbol.
        Dim Type As Boolean = CheckVisiblity(InternalName, IsPortSymbol(oEntity))

        AddPropText(oEntity, oValue, InternalName, Type)

    End Sub
    ''' <summary>
    ''' This overload is for callers that already know the visibility; it skips the
    ''' settings-file lookup.
    ''' </summary>
    Sub AddDisplayProperty(ByVal oEntity As Entity, ByVal oValue As String, ByVal InternalName As String, ByVal Visible As Boolean)
        AddPropText(oEntity, oValue, InternalName, Visible)
    End Sub
    Private Sub AddPropText(ByVal oEntity As Entity, ByVal oValue As String, ByVal InternalName As String, ByVal Visible As Boolean)
        ' Drawing settings are read once per instance and cached in the field.
        If ObjSettingsutility Is Nothing Then ObjSettingsutility = CUtility.ReadData(acDocument)
        Dim height As Double = ObjSettingsutility.DisplayTextSize
        ' The gap is 5 and is replaced by the smaller value below when the drawing unit is
        ' Imperial. The text height always comes from DisplayTextSize.
        Dim gap As Double = 5
        If ObjSettingsutility.DrawingUnit = Settings.EnumUnitType.Imperial Then
            gap = 0.19685039370078738
        End If
        Dim strType As String = GetComponentType(oEntity)
        Dim TypeId As Integer = GetApplicationTypeID(oEntity)
        ' The label is attached through the entity's ObjectId and keyed by InternalName, which
        ' is how the existence check and the update step find it later.
        AddDisplayPropertyTextEntity(oEntity.Id, InternalName, oValue, height, gap, Visible, False, False)


    End Sub

    ''' <summary>
    ''' Returns the CheckStatus of the first settings entry whose InternalName matches. The
    ''' settings file is read and deserialized again on every call. A true type searches
    ''' Properties(1) and a false one searches Properties(0). Any failure, such as a missing
    ''' file, bad XML or no match, returns False, so the label is added with Visible False.
    ''' </summary>
    Function CheckVisiblity(ByVal intrnlName As String, ByVal type As Boolean) As Boolean
        Dim oDisp As New CalvaTec.DisplaySettings
        If ObjCutility Is Nothing Then ObjCutility = New CUtility
        Try
            Dim xmlSerializer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(CalvaTec.DisplaySettings))
            Dim filePath As String = ObjCutility.DispSettingsFile
            Dim sReader As StreamReader = Nothing
            Try
                sReader = New StreamReader(filePath)
                oDisp = CType(xmlSerializer.Deserialize(sReader), CalvaTec.DisplaySettings)
            Finally
                If sReader IsNot Nothing Then sReader.Close()
            End Try

            If Not oDisp.Properties Is Nothing Then
                Dim PortProp As CalvaTec.oProperty()
                Dim CompProp As CalvaTec.oProperty()
                ' If Properties has fewer than two entries, the index error is swallowed. The
                ' list for that case stays Nothing, and the lookup falls through to False.
                Try
                    PortProp = oDisp.Properties(0).DisplayProperty
                    CompProp = oDisp.Properties(1).DisplayProperty
                Catch ex As Exception

                End Try
                ' Example: for a port symbol with intrnlName "Size", the first entry in
                ' Properties(1) whose InternalName is "Size" decides the result.
                If type Then
                    If Not IsNothing(CompProp) Then
                        For i As Integer = 0 To CompProp.Length - 1
                            If CompProp(i).InternalName = intrnlName Then
                                Return CompProp(i).CheckStatus
                            End If
                        Next
                    End If
                Else
                    If Not IsNothing(PortProp) Then
                        For i As Integer = 0 To PortProp.Length - 1
                            If PortProp(i).InternalName = intrnlName Then
                                Return PortProp(i).CheckStatus
                            End If
                        Next
                    End If
                End If

            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Does the same label rebuild as the overload above, but reads the property data from the
    ''' drawing into a Port, Envelope or Component object chosen by the entity's kind. Unlike
    ''' that overload it never creates labels; each configured label is only updated, and
    ''' envelopes are handled by UpdateEnvelopeDisplayText.
    ''' </summary>
    Sub UpdateAllDisplayPropertyValue(ByVal SymbolId As ObjectId)
        'first read exiting display proerty
        Dim oDspProp As New HyDrawSystem.DisplayProperties
        Dim mResultBuffer As ResultBuffer = Nothing
        Dim strProp As String = String.Empty
        Dim XDoc As XmlDocument
        Dim SymbolObj As Object = Nothing
        Dim EnvTagInfo As String = String.Empty
        'get the required values from model data or design data
        'obtain frame type and display properties from XData
        Using acDocument.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Dim tr As Autodesk.AutoCAD.DatabaseServices.Transaction = oTransactionManager.StartTransaction
            Try
                ' The symbol is opened as a general Entity here so that envelopes can be
                ' handled too; the BlockReference cast is deferred to the update step.
                Dim SymbolEntity As Entity = CType(tr.GetObject(SymbolId, OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.Entity)

                ' Port is tested before envelope, so an entity that passes both checks is
                ' treated as a port. EnvTagInfo records the envelope case for the update step.
                If IsPortSymbol(SymbolEntity) Then
                    SymbolObj = New HyDrawSystem.Port
                ElseIf IsEnvelope(SymbolEntity) Then
                    SymbolObj = New HyDrawSystem.Envelope
                    EnvTagInfo = "Envelope"
                Else
                    SymbolObj = New HyDrawSystem.Component
                End If
                ' Fills SymbolObj's data from the entity, so the values below are whatever is
                ' stored on the symbol rather than caller-supplied data.
                ReadData(SymbolEntity, SymbolObj)


                'read xrecord
                If SymbolEntity.ExtensionDictionary.IsNull Then

                    mResultBuffer = Nothing
                End If

                Dim xrecDict As DBDictionary = CType(tr.GetObject(SymbolEntity.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
                Dim xrecId1 As ObjectId
                Dim xRec1 As Xrecord
                Try
                    xrecId1 = xrecDict.GetAt(strDispProp)
                    xRec1 = CType(tr.GetObject(xrecId1, OpenMode.ForRead), Xrecord)
                    mResultBuffer = xRec1.Data
                Catch ex As Exception
                    mResultBuffer = Nothing
                End Try

                Dim oDisp As String = String.Empty
                strProp = GetStrFromBuffer(mResultBuffer)

                If strProp = String.Empty Then
                Else
                    XDoc = New XmlDocument
                    Dim oException As Exception

                    Try
                        XDoc.LoadXml(strProp)
                    Catch exit1 As Exception
                        oException = exit1
                    End Try
                    ' The XML layout and the per-property formatting rules below are the same
                    ' as in the overload that takes oCompData.
                    If XDoc.ChildNodes.Count > 0 Then
                        Dim oSelectNode As XmlNode = Nothing
                        For j As Integer = 0 To XDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                            Dim strText As String = XDoc.ChildNodes.Item(0).ChildNodes.Item(j).Attributes(strInternalName).Value
                            Dim strListName As String = XDoc.ChildNodes.Item(0).ChildNodes.Item(j).Attributes(strDisplayName).Value
                            If XDoc.ChildNodes.Item(0).ChildNodes.Item(j).Attributes(0).HasChildNodes = True Then
                                'LoopSubNodes for multiple selected text
                                oDisp = String.Empty
                                For k As Integer = 0 To XDoc.ChildNodes.Item(0).ChildNodes.Item(j).ChildNodes.Count - 1
                                    oSelectNode = XDoc.ChildNodes.Item(0).ChildNodes.Item(j).ChildNodes.Item(k)
                                    Dim strProp1 As String = oSelectNode.Attributes.Item(strInternalName).Value
                                    Dim dataStr As String = String.Empty

                                    Dim oType As HyDrawSystem.PropertySpec.EnumDataType

                                    If oSelectNode.Attributes.Item("IsDesignProperty").Value = True Then
                                        'obtain data type
                                        If SymbolObj.DesignData.PropertyExists(strProp1) = True Then
                                            dataStr = SymbolObj.DesignData.Item(strProp1).Value
                                            oType = SymbolObj.DesignData.Item(strProp1).Datatype
                                        End If
                                    Else
                                        ' Unlike in the other overload, the model-data read
                                        ' here is unguarded, so a failure aborts the whole
                                        ' update.
                                        If SymbolObj.ModelData.PropertyExists(strProp1) = True Then
                                            dataStr = SymbolObj.ModelData.Item(strProp1).Value
                                            oType = SymbolObj.ModelData.Item(strProp1).Datatype
                                        End If
                                    End If

                                    If dataStr <> "" Then
                                        oDisp += oSelectNode.Attributes.Item("Prefix").Value
                                        Dim showUnit As Boolean = oSelectNode.Attributes.Item("ShowUnit").Value
                                        Dim PrimaryUnit As String = String.Empty
                                        Dim AlternateUnit As String = String.Empty
                                        'Read display proprty if unit added then proceed to add display text for unit

                                        PrimaryUnit = oSelectNode.Attributes.Item("PrimaryUnit").Value
                                        AlternateUnit = oSelectNode.Attributes.Item("AlternateUnit").Value
                                        Dim value As String = ""
                                        If oType = HyDrawSystem.PropertySpec.EnumDataType.UnitData Then
                                            value = DisplayDualUnit(dataStr, PrimaryUnit, AlternateUnit, oSelectNode.Attributes.Item("PmUnitInternalName").Value, oSelectNode.Attributes.Item("AltUnitInternalName").Value, showUnit)
                                            If value <> "" Then
                                                oDisp += value
                                            End If
                                        Else
                                            oDisp += dataStr
                                        End If


                                        oDisp += oSelectNode.Attributes.Item("Suffix").Value

                                    End If

                                Next

                                ' Every label is updated whether or not its text is empty.
                                ' Non-envelope symbols are cast to BlockReference, so an
                                ' entity of any other type throws and aborts the transaction.
                                If EnvTagInfo = "Envelope" Then
                                    UpdateEnvelopeDisplayText(SymbolId, strText, oDisp)
                                Else
                                    UpdateEntityDisplayText(tr, CType(SymbolEntity, BlockReference), strListName, strText, oDisp)

                                End If

                            End If
                        Next
                    End If

                    XDoc = Nothing
                End If

                ' Ports that carry EnvelopeData XData get SetAttibuteAlignment after their
                ' label text changes, inside the same transaction, so it runs only when the
                ' rebuild succeeded.
                If IsPortSymbol(SymbolEntity) Then
                    Dim DataBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = SymbolEntity.GetXDataForApplication("EnvelopeData")
                    If Not DataBuffer Is Nothing Then
                        SetAttibuteAlignment(tr, CType(SymbolEntity, BlockReference))
                    End If


                End If

                ' The commit comes only after every label and the alignment step succeed, so
                ' any failure above leaves the drawing unchanged.
                tr.Commit()

            Catch ex As Exception
                tr.Abort()
            Finally
                tr.Dispose()
            End Try
        End Using
    End Sub
End Class
