Imports VestLocalization
Imports System.Drawing.Drawing2D
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors

Partial Public Class LayerSettings
    Private Layers As List(Of String) = New List(Of String) From {
        "Drain", "ISO_LIN_ASS", "ISO_LIN_CON", "ISO_LIN_DRA", "ISO_LIN_FLU",
            "ISO_LIN_HAT", "ISO_LIN_PRE", "ISO_LIN_RES", "ISO_LIN_UNI",
            "ISO_LIN_WOR", "ISO_TEX_DES", "ISO_TEX_DES_EU", "ISO_TEX_DES_US",
            "ISO_TEX_IDE", "ISO_TEX_POS", "Line1", "Line2", "Line3", "Line4",
            "Line5", "Pilot", "PORT_SYM", "Pressure"
    }
    ''' <summary>
    ''' Appends the layer's colour index and, when IncludeWeight is set, its line weight to the
    ''' caller's buffer, both as string entries (group code 1000). ReadLayerColorFromLayerXData
    ''' takes the entry at index 1 of the layer's HyDrawLayerData xdata as the colour, so the colour
    ''' entry is added ahead of the weight. Names are matched exactly and case-sensitively. Ten ISO
    ''' layers get fixed values. For example, ISO_TEX_DES with IncludeWeight set adds "50" and then
    ''' "LineWeight025".
    ''' </summary>
    Public Sub LoadISOLayersinXData(LayerTblRec As LayerTableRecord, ByRef myResBuffer As ResultBuffer, IncludeWeight As Boolean)

        ' If an exception is raised part-way, the entries already appended stay in the buffer and
        ' the caller is not told.
        Try

            ' This is only a starting value: every named branch below reassigns it, and the Else
            ' branch does not use it.
            Dim ncolor As Color = color.FromColorIndex(ColorMethod.Foreground, 30)
            If LayerTblRec.Name.Equals("ISO_LIN_ASS") Then
                ncolor = color.FromRgb(255, 0, 255)


                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    ' The weight is stored as the enum member's name, such as "LineWeight020", not
                    ' as its number, so any reader has to parse it back by name.
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight020.ToString))
                End If
            ElseIf LayerTblRec.Name.Equals("ISO_LIN_FLU") Then
                ncolor = color.FromColorIndex(ColorMethod.Foreground, 70)


                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight020.ToString))
                End If
            ElseIf LayerTblRec.Name.Equals("ISO_LIN_HAT") Then
                ncolor = color.FromColorIndex(ColorMethod.Foreground, 9)

                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight020.ToString))
                End If
            ElseIf LayerTblRec.Name.Equals("ISO_LIN_UNI") Then
                ncolor = color.FromColorIndex(ColorMethod.Foreground, 50)


                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight020.ToString))
                End If
            ElseIf LayerTblRec.Name.Equals("ISO_TEX_DES") Then
                ncolor = color.FromColorIndex(ColorMethod.Foreground, 50)


                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight025.ToString))
                End If
            ElseIf LayerTblRec.Name.Equals("ISO_TEX_DES_EU") Then
                ncolor = color.FromColorIndex(ColorMethod.Foreground, 50)


                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight025.ToString))
                End If
            ElseIf LayerTblRec.Name.Equals("ISO_TEX_DES_US") Then
                ncolor = color.FromColorIndex(ColorMethod.Foreground, 50)


                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight025.ToString))
                End If
            ElseIf LayerTblRec.Name.Equals("ISO_TEX_IDE") Then
                ncolor = color.FromColorIndex(ColorMethod.Foreground, 70)


                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight025.ToString))
                End If
            ElseIf LayerTblRec.Name.Equals("ISO_TEX_POS") Then
                ncolor = color.FromRgb(0, 255, 255)


                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight025.ToString))
                End If
            ElseIf LayerTblRec.Name.Equals("ISO_LIN_CON") Then

                ncolor = color.FromColorIndex(ColorMethod.Foreground, 30)


                myResBuffer.Add(New TypedValue(1000, ncolor.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LineWeight.LineWeight025.ToString))
                End If
            Else
                ' Any layer outside the fixed list records the colour and line weight it has now;
                ' the weight is again written as an enum name, for example "ByLayer" or
                ' "LineWeight035".
                myResBuffer.Add(New TypedValue(1000, LayerTblRec.Color.ColorIndex.ToString))
                If IncludeWeight Then
                    myResBuffer.Add(New TypedValue(1000, LayerTblRec.LineWeight.ToString))
                End If


            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Gathers the ten fixed ISO layers plus every layer used by an entity in this symbol's block
    ''' definition. It then drops PORT_SYM and the layers assigned to connection line types. Each
    ''' remaining layer that exists in the drawing gets colour index 7 with ColorMethod.None. All
    ''' edits share one transaction, so any exception aborts it and leaves every layer colour
    ''' unchanged.
    ''' </summary>
    Public Sub ChangeSymbolToNonColorForInsert(acDoc As Document, SymbolID As ObjectId)
        ' This runs before the transaction opens and before any layer colour is overwritten.
        UpdateLayerXData(acDoc, True)
        Dim connectionconfig As New ConnectionConfig
        Dim connections As New ConnectionConfig.Connections
        Dim Layerlistusedinsymbol As New List(Of String) From {"ISO_LIN_ASS", "ISO_LIN_CON", "ISO_LIN_FLU", "ISO_LIN_HAT",
                                                            "ISO_LIN_UNI", "ISO_TEX_DES", "ISO_TEX_DES_EU", "ISO_TEX_DES_US",
                                                            "ISO_TEX_IDE", "ISO_TEX_POS"}
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            Dim found As Boolean
            Dim symbolBR As BlockReference = acTrans.GetObject(SymbolID, OpenMode.ForRead)
            GetLayersUsedInBlockReference(acDoc, acTrans, symbolBR, Layerlistusedinsymbol)
            ' List.Remove drops only the first match. That is enough here because names are added
            ' only when absent, so no name occurs twice.
            Layerlistusedinsymbol.Remove("PORT_SYM")

            ' This replaces the Connections instance created above; when ConnectionLines is
            ' Nothing, no connection layer is excluded.
            connections = connectionconfig.ConnectionLines
            If connections IsNot Nothing Then
                For Each connectionType In connections.ConnectionTypes
                    If Layerlistusedinsymbol.Contains(connectionType.Layer) Then
                        Layerlistusedinsymbol.Remove(connectionType.Layer)
                    End If
                Next
            End If
            Dim LayerTbl As LayerTable = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
            ' need to loop through all layer entities that are not system layers
            Dim LayerTblRec As LayerTableRecord
            ' Names in the list that have no layer in this drawing are never matched; only
            ' existing records are considered.
            For Each lyrid As ObjectId In LayerTbl
                LayerTblRec = acTrans.GetObject(lyrid, OpenMode.ForRead)

                If Layerlistusedinsymbol.Contains(LayerTblRec.Name) Then
                    ' Only layers that will be recoloured are switched to write; all others stay
                    ' open for read.
                    LayerTblRec.UpgradeOpen()
                    LayerTblRec.Color = color.FromColorIndex(ColorMethod.None, 7)
                End If

            Next

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Adds to LayerList the layer of each top-level entity in the reference's block definition,
    ''' skipping names already present. Layers of entities inside nested block references are not
    ''' collected. An object that fails to open or cast to Entity is skipped on its own without
    ''' stopping the loop. The list is changed in place, and the return value is always False.
    ''' </summary>
    Private Function GetLayersUsedInBlockReference(doc As Document, acTrans As Transaction, Blkref As BlockReference, ByRef LayerList As List(Of String))

        Dim BlockOwnerID As BlockTableRecord = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)

        For Each ObjID As ObjectId In BlockOwnerID
            Try
                Dim MyEntity As Entity
                MyEntity = acTrans.GetObject(ObjID, OpenMode.ForRead)
                If Not LayerList.Contains(MyEntity.Layer) Then
                    LayerList.Add(MyEntity.Layer)
                End If

            Catch ex As System.Exception
            End Try
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns True as soon as any layer carries xdata registered under HyDrawLayerData, without
    ''' reading its contents. Returns False when no layer has it, or when an exception occurs before
    ''' a match.
    ''' </summary>
    Public Function CheckIfLayerSettingsXDataExist(acDoc As Document) As Boolean
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim result As Boolean = False
        Try
            Dim Layertbl As LayerTable = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

            For Each LayerID As ObjectId In Layertbl

                Dim myResBuffer As ResultBuffer
                myResBuffer = CType(acTrans.GetObject(LayerID, OpenMode.ForRead), DBObject).GetXDataForApplication("HyDrawLayerData")
                If myResBuffer IsNot Nothing Then

                    result = True
                    Exit For

                End If
            Next
            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()

        End Try
        Return result
    End Function
    ''' <summary>
    ''' Erases the HyDrawLayerSettings Xrecord kept in the extension dictionary of the named objects
    ''' dictionary, and removes its entry there. The two lookups below are outside the Try, so a
    ''' named objects dictionary without an extension dictionary raises to the caller. A missing
    ''' Xrecord only makes GetAt throw inside the Try, and then nothing changes.
    ''' </summary>
    Private Sub DeletePreviousLayerExtensionData(acTrans As OpenCloseTransaction, acDoc As Document)

        Dim LayerSettingXrecordname = "HyDrawLayerSettings"
        Dim NOD As DBObject = acTrans.GetObject(acDoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
        Dim XrecordDictionary As DBDictionary = acTrans.GetObject(NOD.ExtensionDictionary, OpenMode.ForRead)
        Dim myResBuffer As New ResultBuffer
        Dim Xrecordobjid As ObjectId
        Try
            Xrecordobjid = XrecordDictionary.GetAt(LayerSettingXrecordname)
            Dim checkrec As Xrecord = acTrans.GetObject(Xrecordobjid, OpenMode.ForRead)
            checkrec.UpgradeOpen()
            checkrec.Erase()
            checkrec.Dispose()
            XrecordDictionary.UpgradeOpen()
            ' Removing by ObjectId takes the erased record's entry out of the dictionary, and the
            ' downgrade leaves the dictionary open for read, as it was obtained.
            XrecordDictionary.Remove(Xrecordobjid)
            XrecordDictionary.DowngradeOpen()

        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Finds the layer by exact, case-sensitive name with a linear scan and returns the string at
    ''' index 1 of its HyDrawLayerData xdata; index 0 is the application name entry that
    ''' GetXDataForApplication puts first. Returns an empty string when the layer is absent or has
    ''' no such xdata. There is no Try here, so xdata holding only the application name makes index
    ''' 1 throw to the caller.
    ''' </summary>
    Public Function ReadLayerColorFromLayerXData(acDoc As Document, acTrans As Transaction, LayerName As String) As String
        Dim result As String
        Dim TextStyleReplaced As String = String.Empty

        Dim Layertbl As LayerTable = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

        For Each LayerID As ObjectId In Layertbl


            Dim LayerTblRec As LayerTableRecord = acTrans.GetObject(LayerID, OpenMode.ForRead)

            If LayerTblRec.Name = LayerName Then
                Dim myResBuffer As ResultBuffer
                Dim value As String
                myResBuffer = LayerTblRec.GetXDataForApplication("HyDrawLayerData")
                If myResBuffer IsNot Nothing Then
                    value = myResBuffer.AsArray()(1).Value.ToString

                    Return value
                End If

            End If


        Next

        Return TextStyleReplaced
    End Function
    ''' <summary>
    ''' Works like ChangeSymbolToNonColorForInsert, but gathers layers from the definitions of every
    ''' block reference SelectAll finds, so all symbols in the drawing lose their colour in one
    ''' transaction.
    ''' </summary>
    Public Sub ChangeSymbolToNonColor(acDoc As Document)
        UpdateLayerXData(acDoc, True)
        Dim connectionconfig As New ConnectionConfig
        Dim connections As New ConnectionConfig.Connections
        Dim Layerlistusedinsymbol As New List(Of String) From {"ISO_LIN_ASS", "ISO_LIN_CON", "ISO_LIN_FLU", "ISO_LIN_HAT",
                                                            "ISO_LIN_UNI", "ISO_TEX_DES", "ISO_TEX_DES_EU", "ISO_TEX_DES_US",
                                                            "ISO_TEX_IDE", "ISO_TEX_POS"}
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try

            GetLayersUsedInBlockReference(acDoc, acTrans, Layerlistusedinsymbol)
            Layerlistusedinsymbol.Remove("PORT_SYM")

            connections = connectionconfig.ConnectionLines
            If connections IsNot Nothing Then
                For Each connectionType In connections.ConnectionTypes
                    If Layerlistusedinsymbol.Contains(connectionType.Layer) Then
                        Layerlistusedinsymbol.Remove(connectionType.Layer)
                    End If
                Next
            End If
            Dim LayerTbl As LayerTable = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
            ' need to loop through all layer entities that are not system layers
            Dim LayerTblRec As LayerTableRecord
            For Each lyrid As ObjectId In LayerTbl
                LayerTblRec = acTrans.GetObject(lyrid, OpenMode.ForRead)

                If Layerlistusedinsymbol.Contains(LayerTblRec.Name) Then
                    LayerTblRec.UpgradeOpen()
                    LayerTblRec.Color = color.FromColorIndex(ColorMethod.None, 7)
                End If

            Next

            acTrans.Commit()
        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Selects every INSERT through the editor and adds the layers of each referenced definition's
    ''' top-level entities to LayerList. A definition is scanned once per reference: three inserts
    ''' of one block scan it three times, but each layer name still enters the list only once
    ''' because of the Contains test. When the selection status is not OK, for example when there
    ''' are no references, the list is left unchanged. Always returns False.
    ''' </summary>
    Private Function GetLayersUsedInBlockReference(doc As Document, acTrans As Transaction, ByRef LayerList As List(Of String))
        Dim acDatabase As Database = doc.Database
        Dim eds As Editor = doc.Editor

        ' selection set only for blockreference INSERT symbols.


        Dim sfType(0) As TypedValue
        ' Group code 0 (DxfCode.Start) filters on entity type, so only block references are
        ' selected.
        sfType.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
        Dim acSelFtr As SelectionFilter = New SelectionFilter(sfType)
        Dim esPrompt As PromptSelectionResult
        esPrompt = eds.SelectAll(acSelFtr)
        If esPrompt.Status = PromptStatus.OK Then

            Dim acSSet As SelectionSet = esPrompt.Value
            Dim acSSObjs() As ObjectId = acSSet.GetObjectIds()
            For Each ObjID As ObjectId In acSSObjs
                Dim symbolBR As BlockReference = acTrans.GetObject(ObjID, OpenMode.ForRead)
                Dim BlockOwnerID As BlockTableRecord = acTrans.GetObject(symbolBR.BlockTableRecord, OpenMode.ForWrite)

                For Each Entid As ObjectId In BlockOwnerID
                    Try
                        Dim MyEntity As Entity
                        MyEntity = acTrans.GetObject(Entid, OpenMode.ForRead)
                        If Not LayerList.Contains(MyEntity.Layer) Then
                            LayerList.Add(MyEntity.Layer)
                        End If

                    Catch ex As System.Exception
                    End Try
                Next

            Next

        End If

        Return False
    End Function
    ''' <summary>
    ''' Restores layer colours from stored xdata. For each layer, the text from
    ''' ReadLayerColorFromLayerXData is parsed as a 16-bit colour index, so "50" becomes index 50
    ''' with ColorMethod.None. Layers without HyDrawLayerData keep their current colour. Each read
    ''' rescans the whole layer table, so n layers cost about n squared record opens.
    ''' </summary>
    Public Sub ChangeSymbolTOColor(acDoc As Document)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Try
            Dim Layertbl As LayerTable = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
            Dim LayerTblRec As LayerTableRecord
            Dim connectionNumber As String
            Dim _ColorIndex As Short
            Dim TextstyleName As String = String.Empty

            For Each LayerID As ObjectId In Layertbl
                ' Every layer is opened for write, even when it has no stored colour;
                ' DowngradeOpen below returns it to read.
                LayerTblRec = acTrans.GetObject(LayerID, OpenMode.ForWrite)


                connectionNumber = ReadLayerColorFromLayerXData(acDoc, acTrans, LayerTblRec.Name)
                ' An empty result means this layer has no stored colour, so its colour is left as
                ' it is.
                If connectionNumber <> "" Then
                    ' A non-numeric or out-of-range stored value throws here. That aborts the
                    ' transaction, undoing the layers already recoloured in this loop.
                    _ColorIndex = Convert.ToInt16(connectionNumber)

                    LayerTblRec.Color = color.FromColorIndex(ColorMethod.None, _ColorIndex)
                End If
                LayerTblRec.DowngradeOpen()

            Next

            acTrans.Commit()

        Catch ex As System.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Looks up the Xrecord named XRecordName in the extension dictionary of the named objects
    ''' dictionary and returns its decoded text. Returns an empty string when there is no extension
    ''' dictionary, when the record is missing, or when any step throws.
    ''' </summary>
    Private Function ReadLayerSettingsXMLOldDrawing(acTrans As OpenCloseTransaction, Doc As Document, XRecordName As String) As String
        Dim _xmlstring As String = String.Empty
        Dim dbobjId As ObjectId
        Dim dict As DBDictionary
        Dim xrec As Xrecord
        Dim buffer As ResultBuffer
        Try
            'Find the Extension Dictionary if it exists, using the Named Object Dictionary
            dbobjId = CType(acTrans.GetObject(Doc.Database.NamedObjectsDictionaryId, OpenMode.ForRead), DBDictionary).ExtensionDictionary
            If dbobjId.IsNull = False Then
                dict = acTrans.GetObject(dbobjId, OpenMode.ForRead)
                _xmlstring = ReadLayerSettingsDictionary(acTrans, dict, XRecordName)
            End If
        Catch ex As Exception
        End Try
        Return _xmlstring
    End Function
    Private Function ReadLayerSettingsDictionary(acTrans As OpenCloseTransaction, DictionaryIn As DBDictionary, XRecordName As String) As String
        Dim _xmlstring As String = String.Empty
        Dim entId As ObjectId
        Dim rec As Xrecord
        Dim buffer As ResultBuffer

        Try
            ' GetAt throws when the key is absent, and the cast fails when the entry is not an
            ' Xrecord; both cases end in the Catch and yield an empty string.
            buffer = CType(acTrans.GetObject(DictionaryIn.GetAt(XRecordName), OpenMode.ForRead), Xrecord).Data
            _xmlstring = GetStrFromBufferLayerSettings(buffer)
        Catch ex As Exception
        End Try
        Return _xmlstring
    End Function
    Private Function GetStrFromBufferLayerSettings(myResBuffer As ResultBuffer) As String
        'All this function does is process the result buffer and give us back the string inside as well as undo the odd
        'group code mapping that is required by the Xrecord object. 
        Dim myByteArray() As Byte
        Dim resultByteArray() As Byte
        Dim tempByteArray() As Byte
        Dim startIndex As Integer
        Dim i As Integer = 1
        Dim lastIndex As Integer
        Dim xmlstring As String = String.Empty

        Dim foundheader As Boolean

        ' Only binary chunks (group 310) that follow a 102 "{" marker are collected, in buffer
        ' order, and a 102 "}" ends the scan. Without an opening marker nothing is collected, and
        ' the result is empty.
        For Each item As TypedValue In myResBuffer
            If item.TypeCode = 102 Then
                Select Case item.Value

                    Case "{"
                        foundheader = True
                    Case "}"
                        Exit For
                End Select
            End If

            If foundheader And item.TypeCode = 310 Then
                myByteArray = item.Value
                ' i only tells the first chunk from the rest. For example, chunks of 127 and 50
                ' bytes fill ranges 0..126 and then 127..176, so resultByteArray grows to 177
                ' bytes.
                If i = 1 Then
                    startIndex = 0
                    i = 2
                Else
                    startIndex = resultByteArray.Length
                    i += 1
                End If
                lastIndex = startIndex + myByteArray.Length - 1
                ReDim Preserve resultByteArray(lastIndex)
                myByteArray.CopyTo(resultByteArray, startIndex)
            End If

        Next

        ' resultByteArray is still Nothing when no chunk was found, so the conversion is skipped
        ' and the empty string is returned.
        If Not IsNothing(resultByteArray) Then
            xmlstring = CUtility.ByteArrayToStr(resultByteArray)
        End If
        Try
            ' When the text does not open with an XML declaration but does start with three '?'
            ' characters, those three are dropped; any other start is returned unchanged.
            If Not xmlstring.StartsWith("<?") Then


                If xmlstring.StartsWith("???") Then
                    xmlstring = xmlstring.Remove(0, 3)
                End If

            End If
        Catch ex As Exception

        End Try

        Return xmlstring
    End Function

End Class
