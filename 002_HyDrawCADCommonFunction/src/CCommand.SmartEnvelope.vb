Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports TalvaBex
Imports HyDrawCAD_ObjectsManager.HyDrawObjectsManager
Imports HyDrawCAD_PropertyManager.HyDrawPropertyManager
Imports HyDrawCAD_Connections
Imports System.ComponentModel
Imports System.Text
Imports System.Xml
Imports HyDrawCAD2024_Utility
Imports ObvaRia
Imports HyDrawSystem

Imports VestLocalization.ResourceLoader
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand
    ''' <summary>
    ''' Runs in three stages. First it prompts and reads settings outside any transaction. Then one
    ''' transaction styles and adds the envelope polyline, stores its properties and updates
    ''' crossing connections. Finally a second transaction copies display text and erases the
    ''' connections collected in ErasedConn; it runs even when the first was aborted.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("Env")> _
    Public Sub DrawSmartEnvelope()

        Dim ed As Editor = acDoc.Editor
        '' prompt for base point
        Dim bp_opts As New PromptPointOptions(vbLf & GetResManagerObject().GetString("SpecifyFirstCornerPoint"))
        Dim bp_res As PromptPointResult = ed.GetPoint(bp_opts)
        If bp_res.Status <> PromptStatus.OK Then Exit Sub
        ' The picked point goes through TransformPointUCStoWCS before it seeds the jig as the
        ' first corner.
        Dim dBasePoint As Point3d = TransformPointUCStoWCS(bp_res.Value)

        ''check the settings file
        If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = CUtility.ReadData(acDoc)
        Dim EnvelopeLineType As String = ObjsettingsUtility.EnvelopeLineType
        Dim EnvelopeLineTypeScale As Double = CDbl(ObjsettingsUtility.EnvelopeLineTypeScale)
        Dim EnvelopeLineColor As Integer = ObjsettingsUtility.EnvelopeLineColor
        Dim EnvelopeLineLayer As String = ObjsettingsUtility.EnvelopeLineLayer
        ' A blank layer name falls back to layer "0", which every drawing has, so GetLayer always
        ' receives a name.
        If EnvelopeLineLayer.Trim = String.Empty Then EnvelopeLineLayer = "0"
        Dim EnvelopeLineWeight As LineWeight
        ' A stored color of 0 gives a color with ColorMethod.None. Any other integer is split by
        ' GetRGB, with component index 1, 2 and 3, into red, green and blue bytes, and the
        ' envelope gets that true color.
        If EnvelopeLineColor = 0 Then
            acEnvColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 0)
        Else
            Dim nIndex As Short = 1
            Dim R As Byte = CByte(GetRGB(EnvelopeLineColor, nIndex))
            nIndex = 2
            Dim G As Byte = CByte(GetRGB(EnvelopeLineColor, nIndex))
            nIndex = 3
            Dim B As Byte = CByte(GetRGB(EnvelopeLineColor, nIndex))
            acEnvColor = Autodesk.AutoCAD.Colors.Color.FromRgb(R, G, B)
        End If

        EnvelopeLineWeight = SelectLineWeight(ObjsettingsUtility.EnvelopeLineWeight)
        ' The jig starts from the first corner, and its Envelope is the polyline that gets styled
        ' and added below.
        Dim jig As New CEnvelopeJig(dBasePoint)

        ' Only Cancel ends the command here; any other status goes on to use jig.Envelope.
        If jig.Run = PromptStatus.Cancel Then
            jig = Nothing
            Exit Sub
        End If
        ' Created before anything can add to it, so the erase loop in the second transaction
        ' always has a list to walk.
        ErasedConn = New List(Of Polyline)
        ' Runs and commits its own transaction first, so the EnvLineType text style is in the
        ' drawing whether or not the envelope transaction below succeeds.
        AddAttributeLayer(acDoc)
        Dim OHyDrawData As HyDrawGenData
        Dim OHyDrawConnectionProp As HyDrawCAD_Connections.ConnectionProperties
        Dim OHyDrawConnectionData As ConnectionLineData
        Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            ' The lock is held for the whole envelope transaction, so every write below happens
            ' under it, including the writes of the nested transactions.
            Using acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                OHyDrawData = New HyDrawGenData
                OHyDrawConnectionProp = New HyDrawCAD_Connections.ConnectionProperties(acDoc)
                OHyDrawConnectionData = New ConnectionLineData
                Try
                    Dim blkTbl As BlockTable
                    blkTbl = tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForWrite)

                    Dim blkTblRcrd As BlockTableRecord
                    blkTblRcrd = tr.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    'Load linetype
                    LoadLinetype(acDoc, EnvelopeLineType, tr)

                    'Get Layer ID
                    Dim OLayerID As ObjectId = GetLayer(acDoc, tr, EnvelopeLineLayer)

                    ' get a polyline handle from custom jig
                    Dim polyline As Polyline = CType(jig.Envelope, Polyline)

                    ' set the color/truecolor of the polyline
                    polyline.Color = acEnvColor
                    ' set the linetype of the polyline                             
                    Try
                        ' LoadLinetype runs first so the name can resolve. If it still cannot be
                        ' set, the exception is swallowed and the polyline keeps its default
                        ' linetype, while the scale, layer and lineweight below still apply.
                        polyline.Linetype = EnvelopeLineType
                    Catch ex As System.Exception

                    End Try
                    polyline.LinetypeScale = EnvelopeLineTypeScale
                    polyline.LayerId = OLayerID
                    polyline.LineWeight = EnvelopeLineWeight

                    ' Called while the polyline is not yet in the database, so whatever it
                    ' attaches goes into the drawing together with the entity.
                    AddXdataToEnvelope(acDoc, tr, polyline)

                    'Add Polyline to modelspace.
                    blkTblRcrd.AppendEntity(polyline)

                    ' From here on the polyline has a valid ObjectId. AddEnvelopeProperties needs
                    ' it for the Item ID and SelectSymbol needs it for the selection, so both
                    ' calls must stay after this line.
                    tr.AddNewlyCreatedDBObject(polyline, True)

                    'Add properties to envelope
                    AddEnvelopeProperties(polyline, OHyDrawData)

                    'split the connections and add the envelope balloons for the connections
                    UpdateConnectionOnEnvelope(polyline, OHyDrawConnectionData, OHyDrawConnectionProp)

                    ' Display the grip on the envelope 
                    SelectSymbol(polyline.ObjectId)

                    'commit the current transaction
                    tr.Commit()

                Catch ex As System.Exception
                    ' Any failure shows the message and aborts. This also discards everything the
                    ' nested transactions committed into this one, so no half-built envelope,
                    ' balloon or xrecord remains.
                    MsgBox(ex.Message)
                    tr.Abort()
                    ErasedConn.Clear()
                End Try
            End Using
        End Using
        ' Opened only after the envelope transaction has ended, so it sees the committed envelope
        ' and connections.
        Using oConnCopyTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                ' Receives the completed-connection collection together with the data and property
                ' helpers created for the first transaction.
                CopyDispText(oConnCompletedCollection, oConnCopyTrans, OHyDrawData, OHyDrawConnectionProp, OHyDrawConnectionData)
                For Each oConn As Polyline In ErasedConn
                    ' Each connection is reopened by ObjectId for write in this transaction,
                    ' because the list holds Polyline objects that were not opened here.
                    Dim olEd As Polyline = DirectCast(oConnCopyTrans.GetObject(oConn.ObjectId, OpenMode.ForWrite), Polyline)
                    olEd.Erase()
                Next
                For Each obj As ObjectId In oConnCompletedCollection
                    CType(oConnCopyTrans.GetObject(obj, OpenMode.ForWrite, True), Entity).RecordGraphicsModified(True)
                Next
                ' Emptied before commit so the field carries nothing from this run into the next
                ' use of the command.
                oConnCompletedCollection.Clear()
                oConnCopyTrans.Commit()
            Catch ex As System.Exception
                MsgBox(ex.Message)
                oConnCopyTrans.Abort()
            End Try
        End Using
        ' Dropped so the list exists only for the duration of one command run.
        ErasedConn = Nothing
    End Sub

    ''' <summary>
    ''' Only makes sure a text style named EnvLineType, using the ISOCPEUR font, exists. Any failure
    ''' is swallowed and the transaction aborted, so the command continues without the style.
    ''' </summary>
    Private Sub AddAttributeLayer(ByVal acDoc As Document)
        Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim acLyrTbl As LayerTable
                acLyrTbl = tr.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
                ' The text style table is opened for read and upgraded only when the style must be
                ' added, so an existing style is left as it is.
                Dim acTextTbl As TextStyleTable = CType(tr.GetObject(acDoc.Database.TextStyleTableId, OpenMode.ForRead), TextStyleTable)
                'if the text style is missing, create it
                If acTextTbl.Has("EnvLineType") = False Then
                    Dim acTextStyleTblRec As New TextStyleTableRecord
                    acTextStyleTblRec.Name = "EnvLineType"
                    ' The FontDescriptor arguments are typeface, bold, italic, character set and
                    ' pitch-and-family.
                    acTextStyleTblRec.Font = New Autodesk.AutoCAD.GraphicsInterface.FontDescriptor("ISOCPEUR", False, False, 0, 0)
                    acTextTbl.UpgradeOpen()
                    acTextTbl.Add(acTextStyleTblRec)
                    tr.AddNewlyCreatedDBObject(acTextStyleTblRec, True)
                End If
                tr.Commit()
            Catch ex As System.Exception
                tr.Abort()
            End Try
        End Using
    End Sub


    ''' <summary>
    ''' Shared, so it cannot reach the acDoc field and uses the active document instead. It puts the
    ''' single id into the implied selection, refreshes the screen and then shows its property
    ''' display. A null id does nothing.
    ''' </summary>
    Private Shared Sub SelectSymbol(ByVal SymbolID As ObjectId)
        If SymbolID.IsNull = False Then
            Dim acIds(0) As ObjectId
            acIds(0) = SymbolID
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.SetImpliedSelection(acIds)
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen()
            ShowSymbolProperty(SymbolID)
        End If
    End Sub

    ''' <summary>
    ''' Builds the envelope's XML property record and stores it as chunks in an xrecord, then adds
    ''' the Item ID text with its balloon and one text per display property. It works in its own
    ''' transaction nested in the caller's, so its commit only lasts if the caller commits, and any
    ''' exception aborts it and is rethrown to the caller. It always returns False, so the result
    ''' says nothing about success.
    ''' </summary>
    Private Function AddEnvelopeProperties(ByVal oEntity As Entity, ByVal OHyDrawData As HyDrawGenData) As Boolean

        Dim XDataPropOutBuffer(0) As Short
        Dim XDataValueOutBuffer(0) As Object
        Dim nSortKey As Integer = 0

        Dim OComponentData As New ComponentData

        Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                ''settings file
                If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = CUtility.ReadData(acDoc)

                Dim AppName As String = ObjsettingsUtility.Application()
                ' OHyDrawData is passed by value, so an instance created here is seen only inside
                ' this method.
                If OHyDrawData Is Nothing Then OHyDrawData = New HyDrawGenData()
                ' This ID, taken from the settings' application name, keys every component lookup
                ' below and in GenerateXMLforEnvelope.
                Dim OAppId As Integer = OHyDrawData.GetApplicationID(AppName)

                'get the xml string
                Dim oResultBuffer_Input As New ResultBuffer, XMLString As String
                XMLString = GenerateXMLforEnvelope(oEntity, OComponentData, OAppId)
                ' The record data starts with the application name and the XML bytes follow as
                ' binary chunks. The whole buffer then goes into an xrecord in the extension
                ' dictionary, not onto the entity's own xdata.
                oResultBuffer_Input.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), EnvelopeXdataAppName))

                'read data from string to xdata
                Dim utf8 As New UTF8Encoding
                Dim ByteData() As Byte
                Dim databytes(126) As Byte
                Dim nIndex As Integer = 0
                ByteData = utf8.GetBytes(XMLString)
                ' The XML is split into binary chunks of at most 127 bytes. The loop bound rounds
                ' (Length - 1) / 127 to an integer, so it can allow one pass too many, and the
                ' inner nIndex check makes such a pass write nothing. For 300 bytes the bound is
                ' CInt(2.35) = 2, and the passes write bytes 0-126, 127-253 and the last 46. For
                ' 254 bytes the third pass writes nothing. Empty XML gives one pass that writes
                ' nothing, leaving only the application name.
                For nCount As Integer = 0 To CInt((ByteData.Length - 1) / 127)
                    '  write 127 characters in each iteration
                    If nIndex < ByteData.Length - (127) Then
                        Array.Copy(ByteData, nIndex, databytes, 0, 127)
                        oResultBuffer_Input.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, databytes))
                        nIndex = nIndex + 127
                    Else   'write remaining characters
                        If nIndex < ByteData.Length Then
                            Dim NoOfChar As Integer = ByteData.Length - nIndex
                            ' The buffer is redimensioned to the exact remainder, so the last
                            ' chunk carries no trailing bytes.
                            ReDim databytes(NoOfChar - 1)
                            Array.Copy(ByteData, nIndex, databytes, 0, NoOfChar)
                            oResultBuffer_Input.Add(New TypedValue(DxfCode.ExtendedDataBinaryChunk, databytes))
                            nIndex = nIndex + 127
                        End If
                    End If
                Next

                'add the XData to the entity
                AddXRecordToSmrtEnvelope(tr, CType(oEntity, Polyline), oResultBuffer_Input)

                'get the display text size
                Dim DbTextSize As Double
                ' The general display text size follows the drawing unit; the Item ID text uses
                ' its own ItemIDTextSize instead.
                If ObjsettingsUtility.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Imperial Then
                    DbTextSize = CDbl(ObjsettingsUtility.DisplayTextSizeIN)
                Else
                    DbTextSize = CDbl(ObjsettingsUtility.DisplayTextSizeMM)
                End If

                'Add Envelope name with Item ID
                Dim oPropertySpec As New PropertySpec("ItemID", "Item ID")
                ' The component type is the first column of the first row for group Envelope, or
                ' the literal Envelope when there is no row. If that type has no ID (0), it is
                ' renamed Miscellaneous, but the ID stays 0 and is still used for the display
                ' property lookup. GenerateXMLforEnvelope repeats these steps, so both store the
                ' same CompType.
                Dim dtEnvelope As DataTable = OComponentData.GetComponentTypeFromComponentGroup("Envelope", OAppId)
                Dim CompType As String
                If dtEnvelope.Rows.Count > 0 Then
                    CompType = CStr(dtEnvelope.Rows(0).Item(0))
                Else
                    CompType = "Envelope"
                End If
                Dim CompTypeID As Integer = OComponentData.GetCompTypeIDFromCompType(CompType, OAppId) 'this was written to show description as in pdms
                If CompTypeID = 0 Then
                    CompType = "Miscellaneous"
                End If
                dtEnvelope = Nothing
                ' The displayed Item ID comes from this call, which is separate from the CUtility
                ' call that writes the ItemID value into the XML.
                oPropertySpec.Value = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.GetNewItemID(oEntity.ObjectId, True, "", "", ObjsettingsUtility, oSymbolProperty)
                oPropertySpec.Visible = True
                ' The returned handle string of the new text is recorded on the polyline under the
                ' property's InternalName, pairing each display text with its property.
                Dim strHandle As String = oSymbolProperty.AddEnvelopeOtherDisplayText(tr, CType(oEntity, Polyline), oPropertySpec, CDbl(ObjsettingsUtility.ItemIDTextSize))
                oSymbolProperty.AddEnvelopeDisplayTextHandle(CType(oEntity, Polyline), oPropertySpec.InternalName, strHandle)
                'Draw Balloon around the Item ID
                oSymbolProperty.DrawEnvelopeBalloon(tr, CType(oEntity, Polyline), ObjsettingsUtility.BalloonType)

                ' Only the Custom naming style records the ID just used, through
                ' CUtility.SaveLastItemIDUsed.
                If ObjsettingsUtility.NamingStyle = Settings.EnumNamingStyle.kCustomStyle Then
                    'save last item id used name incase naming style is "Custom"
                    CUtility.SaveLastItemIDUsed(oPropertySpec.Value, acDoc)
                End If

                Dim oComponentDisplayProperties As DataTable = Nothing
                ' Column 1 of each row becomes the PropertySpec's first argument, read back as
                ' InternalName, and column 2 becomes its second. Each gets a text at the general
                ' display size. Display properties are saved only when this table is not Nothing.
                oComponentDisplayProperties = OComponentData.GetComponentDisplayProperties(CompTypeID)
                If Not oComponentDisplayProperties Is Nothing Then
                    For nPropIndex As Integer = 0 To oComponentDisplayProperties.Rows.Count - 1
                        oPropertySpec = New PropertySpec(CStr(oComponentDisplayProperties.Rows(nPropIndex).Item(1)), _
                                                CStr(oComponentDisplayProperties.Rows(nPropIndex).Item(2)))
                        strHandle = oSymbolProperty.AddEnvelopeOtherDisplayText(tr, CType(oEntity, Polyline), oPropertySpec, DbTextSize)
                        oSymbolProperty.AddEnvelopeDisplayTextHandle(CType(oEntity, Polyline), oPropertySpec.InternalName, strHandle)
                    Next
                    'save display properties as xdata
                    oSymbolProperty.SaveDisplayProperties(oEntity, AppName, OAppId, CompType, 1)
                End If
                tr.Commit()
            Catch ex As System.Exception
                tr.Abort()
                OComponentData.Dispose()
                Throw
            End Try
        End Using
        ' Disposed after the transaction on the commit path; the Catch above disposes it before
        ' rethrowing.
        If OComponentData Is Nothing = False Then
            OComponentData.Dispose()
            OComponentData = Nothing
        End If
        ' Never returns anything but False.
        Return False
    End Function

    ''' <summary>
    ''' Stores BufferIn in an xrecord keyed EnvelopeXdataAppName in the polyline's extension
    ''' dictionary. It creates the dictionary if needed and replaces the data of an existing record.
    ''' Errors other than a missing record are passed on to the caller by the outer Try.
    ''' </summary>
    Private Sub AddXRecordToSmrtEnvelope(ByVal acTrans As Transaction, ByVal acLine As Polyline, ByVal BufferIn As ResultBuffer)
        Try
            'Step 1 Add the extension dictionary
            If acLine.ExtensionDictionary.IsNull Then
                ' CreateExtensionDictionary needs write access, so the polyline is upgraded for
                ' the call and downgraded again afterwards.
                acLine.UpgradeOpen()
                acLine.CreateExtensionDictionary()
                acLine.DowngradeOpen()
            End If

            Dim oExtDic As DBDictionary = CType(acTrans.GetObject(acLine.ExtensionDictionary, OpenMode.ForRead), DBDictionary)

            'step 2 Add the new xrecord
            Dim envxRec As Xrecord
            Try
                ' GetAt throws when the key is absent, and that is how control reaches the Catch
                ' that creates a new record. Any other failure in this block also leads there.
                Dim oID As ObjectId = oExtDic.GetAt(EnvelopeXdataAppName)
                'Open the xrecord for write.
                envxRec = CType(acTrans.GetObject(oID, OpenMode.ForRead), Xrecord)
                envxRec.UpgradeOpen()
                'Set Xrecord.Data
                envxRec.Data = BufferIn
                ' An existing record has its whole data replaced rather than added to, so a
                ' polyline keeps a single record under this key.
                envxRec.DowngradeOpen()

            Catch
                envxRec = New Xrecord
                envxRec.Data = BufferIn
                oExtDic.UpgradeOpen()
                'Add the new Xrecord to the dictionary
                oExtDic.SetAt(EnvelopeXdataAppName, envxRec)
                oExtDic.DowngradeOpen()
                ' The new record is handed to the transaction after SetAt has put it into the
                ' dictionary.
                acTrans.AddNewlyCreatedDBObject(envxRec, True)
            End Try
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the envelope's component record as one XML string with its sections in fixed order:
    ''' InternalProperties, ModelData from the insert-symbol properties, DesignData, then the
    ''' accessories markup. Display names and values taken from property data go through
    ''' ReplaceSpecialCharatersInXmlString, while the fixed literals are written as they stand.
    ''' </summary>
    Private Function GenerateXMLforEnvelope(ByVal oEntity As Entity, ByVal DataIntCompData As ComponentData, _
                                    ByVal AppID As Integer) As String
        If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = CUtility.ReadData(acDoc)
        Dim PropSpec As PropertySpec
        Dim ObjSettingsData As Settings = ObjsettingsUtility
        Dim ItemID As String = String.Empty
        Dim ComponentCode As String = String.Empty
        Dim ComponentGroup As String = "Envelope"
        'get symbol name and group
        Dim dtEnvelope As DataTable = DataIntCompData.GetComponentTypeFromComponentGroup("Envelope", AppID)
        'Get component type and group ID 
        Dim CompType As String
        If dtEnvelope.Rows.Count > 0 Then
            CompType = CStr(dtEnvelope.Rows(0).Item(0))
        Else
            CompType = "Envelope"
        End If
        ' Same lookup as in AddEnvelopeProperties: Miscellaneous replaces the type only when the
        ' type has no ID.
        Dim CompTypeID As Integer = DataIntCompData.GetCompTypeIDFromCompType(CompType, AppID) 'this was written to show description as in pdms
        If CompTypeID = 0 Then
            CompType = "Miscellaneous"
        End If
        dtEnvelope = Nothing
        'Get Properties 
        Dim InsertSymbolProperties As Properties = DataIntCompData.GetPropertiesInsertSymbol(CompType, AppID, CType(ObjSettingsData.DrawingUnit, HyDrawSystem.Utilities.EnumUnitType), "")
        ' Both property sets are looked up with the final CompType and the settings' drawing unit.
        Dim DesignProperties As Properties = DataIntCompData.GetComponentDesignProperties(CompType, CStr(AppID), ObjSettingsData.DrawingUnit)
        Dim MaterialCode As String = String.Empty

        Try
            If InsertSymbolProperties.PropertyCount > 0 Then MaterialCode = InsertSymbolProperties("ModelCode").Value
        Catch exx As System.Exception
            MaterialCode = String.Empty
        End Try

        ' Every Property element carries InternalName, DisplayName, Value, SortKey and DataType
        ' attributes. The internal properties leave SortKey and DataType empty.
        Dim EntityXML As String = "<Component>"
        EntityXML = EntityXML & "<InternalProperties>"
        EntityXML = EntityXML & "<Property"
        EntityXML = EntityXML & " InternalName = " & Chr(34) & "SymbolName" & Chr(34)
        EntityXML = EntityXML & " DisplayName = " & Chr(34) & "Symbol Name" & Chr(34)
        EntityXML = EntityXML & " Value = " & Chr(34) & "Envelope" & Chr(34)
        EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & "></Property>"

        EntityXML = EntityXML & "<Property"
        EntityXML = EntityXML & " InternalName = " & Chr(34) & "ComponentType" & Chr(34)
        EntityXML = EntityXML & " DisplayName = " & Chr(34) & "Component Type" & Chr(34)
        EntityXML = EntityXML & " Value = " & Chr(34) & CompType & Chr(34)
        EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & "></Property>"

        EntityXML = EntityXML & "<Property"
        EntityXML = EntityXML & " InternalName = " & Chr(34) & "ComponentGroup" & Chr(34)
        EntityXML = EntityXML & " DisplayName = " & Chr(34) & "Component Group" & Chr(34)
        EntityXML = EntityXML & " Value = " & Chr(34) & ComponentGroup & Chr(34)
        EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & "></Property>"

        ' ComponentCode is looked up and written only when the naming style is not ItemCode and
        ' grouping by component code is on. The ItemID value below uses the same condition.
        If ObjSettingsData.NamingStyle <> Settings.EnumNamingStyle.ItemCode Then
            If ObjSettingsData.GroupByComponentCode Then
                ComponentCode = CStr(DataIntCompData.GetComponentCodeFromComponentType(CompType))

                EntityXML = EntityXML & "<Property"
                EntityXML = EntityXML & " InternalName = " & Chr(34) & "ComponentCode" & Chr(34)
                EntityXML = EntityXML & " DisplayName = " & Chr(34) & "Component Code" & Chr(34)
                EntityXML = EntityXML & " Value = " & Chr(34) & ReplaceSpecialCharatersInXmlString(ComponentCode) & Chr(34)
                EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
                EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
                EntityXML = EntityXML & "></Property>"
            End If
        End If
        EntityXML = EntityXML & "<Property"
        EntityXML = EntityXML & " InternalName = " & Chr(34) & "AddinSourceID" & Chr(34)
        EntityXML = EntityXML & " DisplayName = " & Chr(34) & "AddinSourceID" & Chr(34)
        EntityXML = EntityXML & " Value = " & Chr(34) & "00" & Chr(34)
        EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & "></Property>"

        EntityXML = EntityXML & "<Property"
        EntityXML = EntityXML & " InternalName = " & Chr(34) & "AppVersion" & Chr(34)
        EntityXML = EntityXML & " DisplayName = " & Chr(34) & "Application Version" & Chr(34)
        EntityXML = EntityXML & " Value = " & Chr(34) & "01" & Chr(34)
        EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & "></Property>"

        EntityXML = EntityXML & "<Property"
        EntityXML = EntityXML & " InternalName = " & Chr(34) & "IncludedinPartsList" & Chr(34)
        EntityXML = EntityXML & " DisplayName = " & Chr(34) & "IncludedinPartsList" & Chr(34)
        EntityXML = EntityXML & " Value = " & Chr(34) & "True" & Chr(34)
        EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & "></Property>"

        EntityXML = EntityXML & "<Property"
        EntityXML = EntityXML & " InternalName = " & Chr(34) & "IncludedAccessoriesinPartsList" & Chr(34)
        EntityXML = EntityXML & " DisplayName = " & Chr(34) & "IncludedAccessoriesinPartsList" & Chr(34)
        EntityXML = EntityXML & " Value = " & Chr(34) & "True" & Chr(34)
        EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & "></Property>"

        EntityXML = EntityXML & "<Property"
        EntityXML = EntityXML & " InternalName = " & Chr(34) & "ItemID" & Chr(34)
        EntityXML = EntityXML & " DisplayName = " & Chr(34) & "Item ID" & Chr(34)
        If ObjSettingsData.NamingStyle <> Settings.EnumNamingStyle.ItemCode And ObjSettingsData.GroupByComponentCode Then
            ' In the grouped case the ID is the component code followed by what
            ' GetNewItemIDComponentCode returns for that type and code. Otherwise it is
            ' CUtility.GetNewItemID alone.
            EntityXML = EntityXML & " Value = " & Chr(34) & ComponentCode & CUtility.GetNewItemIDComponentCode(acDoc, CompType, ComponentCode) & Chr(34)
        Else
            EntityXML = EntityXML & " Value = " & Chr(34) & CUtility.GetNewItemID(acDoc) & Chr(34)
        End If
        EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & "></Property>"

        EntityXML = EntityXML & "<Property"
        EntityXML = EntityXML & " InternalName = " & Chr(34) & "AssemblyID" & Chr(34)
        ' Only this display name is localized through the resource manager; the others are fixed
        ' English text. AssemblyID starts empty.
        EntityXML = EntityXML & " DisplayName = " & Chr(34) & GetResManagerObject().GetString("AssemblyID") & Chr(34)
        EntityXML = EntityXML & " Value = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " SortKey = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & " DataType = " & Chr(34) & String.Empty & Chr(34)
        EntityXML = EntityXML & "></Property>"
        EntityXML = EntityXML & "</InternalProperties>"

        'Add Model Data to XML
        Dim primaryUnit As String = String.Empty
        Dim altUnit As String = String.Empty
        EntityXML = EntityXML & "<ModelData>"
        ' primaryUnit and altUnit are reused across properties, but GetUnitForInsertSymbol assigns
        ' its ByRef argument on every path, so each attribute holds the current property's unit.
        ' Each PrimaryUnit or AlternateUnit line must come before the matching internal-name line,
        ' because that call is what fills the variable.
        For nProperty As Integer = 0 To InsertSymbolProperties.PropertyCount - 1
            PropSpec = InsertSymbolProperties.Item(nProperty)
            EntityXML = EntityXML & "<Property"
            EntityXML = EntityXML & " InternalName = " & Chr(34) & PropSpec.InternalName & Chr(34)
            EntityXML = EntityXML & " DisplayName = " & Chr(34) & ReplaceSpecialCharatersInXmlString(PropSpec.Name) & Chr(34)
            ' A blank Description is replaced by the component type, so a Description property
            ' never ends up empty in the model data.
            If PropSpec.Value.Trim = String.Empty And PropSpec.InternalName = "Description" Then
                EntityXML = EntityXML & " Value = " & Chr(34) & CompType & Chr(34)
            Else
                EntityXML = EntityXML & " Value = " & Chr(34) & ReplaceSpecialCharatersInXmlString(PropSpec.Value) & Chr(34)
            End If
            EntityXML = EntityXML & " SortKey = " & Chr(34) & PropSpec.SortKey & Chr(34)
            ' DataType is stored as the enum's integer value, and DisplayInDrawing below gets the
            ' Boolean written as text.
            EntityXML = EntityXML & " DataType = " & Chr(34) & CInt(PropSpec.Datatype) & Chr(34)
            EntityXML = EntityXML & " UnitCategory = " & Chr(34) & PropSpec.UnitCategory & Chr(34)
            EntityXML = EntityXML & " PrimaryUnit = " & Chr(34) & GetUnitForInsertSymbol(PropSpec.UnitCategory, primaryUnit, True) & Chr(34)
            EntityXML = EntityXML & " PmUnitInternalName = " & Chr(34) & primaryUnit & Chr(34)
            EntityXML = EntityXML & " AlternateUnit = " & Chr(34) & GetUnitForInsertSymbol(PropSpec.UnitCategory, altUnit, False) & Chr(34)
            EntityXML = EntityXML & " AltUnitInternalName = " & Chr(34) & altUnit & Chr(34)
            EntityXML = EntityXML & " DisplayInDrawing = " & Chr(34) & PropSpec.Displayable & Chr(34)
            EntityXML = EntityXML & "></Property>"
            PropSpec = Nothing
        Next
        EntityXML = EntityXML & "</ModelData>"

        'Add Design Data to XML
        EntityXML = EntityXML & "<DesignData>"
        If DesignProperties Is Nothing = False Then
            ' Design properties use the same attribute layout as the model data but have no
            ' Description fallback.
            For nProperty As Integer = 0 To DesignProperties.PropertyCount - 1
                PropSpec = DesignProperties.Item(nProperty)
                EntityXML = EntityXML & "<Property"
                EntityXML = EntityXML & " InternalName = " & Chr(34) & PropSpec.InternalName & Chr(34)
                EntityXML = EntityXML & " DisplayName = " & Chr(34) & ReplaceSpecialCharatersInXmlString(PropSpec.Name) & Chr(34)
                EntityXML = EntityXML & " Value = " & Chr(34) & ReplaceSpecialCharatersInXmlString(PropSpec.Value) & Chr(34)
                EntityXML = EntityXML & " SortKey = " & Chr(34) & PropSpec.SortKey & Chr(34)
                EntityXML = EntityXML & " DataType = " & Chr(34) & CInt(PropSpec.Datatype) & Chr(34)
                EntityXML = EntityXML & " UnitCategory = " & Chr(34) & PropSpec.UnitCategory & Chr(34)
                EntityXML = EntityXML & " PrimaryUnit = " & Chr(34) & GetUnitForInsertSymbol(PropSpec.UnitCategory, primaryUnit, True) & Chr(34)
                EntityXML = EntityXML & " PmUnitInternalName = " & Chr(34) & primaryUnit & Chr(34)
                EntityXML = EntityXML & " AlternateUnit = " & Chr(34) & GetUnitForInsertSymbol(PropSpec.UnitCategory, altUnit, False) & Chr(34)
                EntityXML = EntityXML & " AltUnitInternalName = " & Chr(34) & altUnit & Chr(34)
                EntityXML = EntityXML & " DisplayInDrawing = " & Chr(34) & PropSpec.Displayable & Chr(34)
                EntityXML = EntityXML & "></Property>"
                PropSpec = Nothing
            Next
        End If
        EntityXML = EntityXML & "</DesignData>"
        ' The accessories markup is appended after DesignData and before the closing Component
        ' tag.
        EntityXML = EntityXML & GetEnvAccessoriesString(DataIntCompData)
        EntityXML = EntityXML & "</Component>"

        Return EntityXML

    End Function
    ''' <summary>
    ''' Returns the display name of the primary or alternate unit for a unit category, and puts that
    ''' unit's internal name into InternalName. Imperial drawings use the category's imperial units;
    ''' all others use the metric ones. A category of 0 or less, or one that is not found, gives
    ''' empty strings for both.
    ''' </summary>
    Public Function GetUnitForInsertSymbol(ByVal CategoryID As Integer, ByRef InternalName As String, ByVal IsPrimaryUnit As Boolean) As String
        If CategoryID > 0 Then
            ' Created here on first need and then kept in the field for later calls.
            If ObjHyDrawUnits Is Nothing Then ObjHyDrawUnits = New HyDrawUnits(acDoc, False)
            With ObjHyDrawUnits
                Dim UnitCategory As HyDrawUnits.UnitCategory = .Categories.UnitCategory(CategoryID)
                If UnitCategory Is Nothing = False Then
                    If ObjsettingsUtility Is Nothing Then ObjsettingsUtility = CUtility.ReadData(acDoc)
                    With ObjsettingsUtility
                        Dim primaryUnit As String
                        Dim altUnit As String
                        Dim primaryUnitDispName As String = String.Empty
                        Dim altUnitDispName As String = String.Empty
                        If .DrawingUnit = Settings.EnumUnitType.Imperial Then
                            primaryUnit = UnitCategory.PrimaryUnitImperial
                            altUnit = UnitCategory.AlternateUnitImperial
                        Else
                            primaryUnit = UnitCategory.PrimaryUnitMetric
                            altUnit = UnitCategory.AlternateUnitMetric
                        End If

                        ' If a display-name lookup throws, the display names stay empty, but the
                        ' internal names are still returned. A failure on the primary lookup also
                        ' skips the alternate one.
                        Try
                            primaryUnitDispName = UnitCategory.UnitByInternalName(primaryUnit).DisplayName
                            altUnitDispName = UnitCategory.UnitByInternalName(altUnit).DisplayName
                        Catch ex As System.Exception
                        End Try

                        If IsPrimaryUnit = True Then
                            InternalName = primaryUnit
                            Return primaryUnitDispName
                        Else
                            InternalName = altUnit
                            Return altUnitDispName
                        End If

                    End With
                End If
            End With
        End If
        InternalName = String.Empty
        Return String.Empty
    End Function

End Class
End Namespace
