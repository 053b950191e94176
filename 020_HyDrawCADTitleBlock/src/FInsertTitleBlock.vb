Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.IO
Imports System.Text
Imports HyDrawCAD2024_Utility
Imports System.Xml
Imports System.Collections.Generic
Imports System.ComponentModel
Imports VestLocalization

''' <summary>
''' Dialog state lives in instance fields that the event handlers fill in order. Load reads the
''' drawing settings into TitleBlock, BorderBlock, TitleFolder, oSize and oUnitstr. Checking a unit
''' radio button fills the grid, and entering a grid row sets TitleSize. OK then uses all of these
''' to find and insert the template. resManager is Shared, so SetResourceManager must run before the
''' constructor, which uses it.
''' </summary>
Public Class FInsertTitleBlock
    ''' <summary>
    ''' Sheet size code from the first cell of the current grid row, such as "A1" or "C". It stays
    ''' Nothing until a cell is entered, and in the OK check VB treats Nothing as equal to "".
    ''' </summary>
    Dim TitleSize As String
    Dim oDocument As Autodesk.AutoCAD.ApplicationServices.Document
    ''' <summary>
    ''' These are default block names. Load overwrites them from the drawing settings, and
    ''' DeleteTitleBlockFromDrawing overwrites them again with the exact name found on an erased
    ''' reference.
    ''' </summary>
    Dim TitleBlock As String = "HyDraw Title Block"
    Dim BorderBlock As String = "HyDraw Border"
    ''' <summary>
    ''' Registered application name under which AddXdataToBlock stores the title properties as
    ''' xdata.
    ''' </summary>
    Dim StrTitleBlock As String = "HyDrawTitleBlock"
    Dim StrTitlePath As String
    Private TitleFileName As String
    Private InsertFailed As Boolean
    ''' <summary>
    ''' Size-to-file list for the current unit, in the form "size@file;size@file", which
    ''' GetTitleFileName searches.
    ''' </summary>
    Dim oSize As String
    Dim TitleFolder As String
    Private Shared resManager As ResManager
    ''' <summary>
    ''' Unit label, "Inch" or "mm", set in Load. RepositionTitleBlock checks it to pick the inset
    ''' distance.
    ''' </summary>
    Dim oUnitstr As String = "Inch"
    ''' <summary>
    ''' XML from an earlier title block. When it is set, AddXdataToBlock takes attribute values from
    ''' it instead of from the block's own text.
    ''' </summary>
    Dim existingTitlePro As String
    ''' <summary>
    ''' Maps attribute tag to text. Get_TitleBlock_Data fills it from a reference about to be
    ''' erased, and Set_Titleblock_Data reads it back. Each capture replaces the whole dictionary.
    ''' </summary>
    Dim Prev_Titleblk_data As Dictionary(Of Object, Object)

    ''' <summary>
    ''' Must be called before the form is constructed, because New, Load and the OK handler all read
    ''' the Shared resManager without a null check.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' The button's DialogResult is Cancel, and closing here leaves the drawing untouched.
    ''' </summary>
    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Load resolves the block names, template folder and unit. Setting a radio button's Checked to
    ''' True raises its CheckedChanged, which fills the grid. Disabling the other button keeps the
    ''' grid from being filled a second time for the other unit.
    ''' </summary>
    Private Sub FInsertTitleBlock_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Height is a 96-DPI value of 243 scaled to the screen. At 120 DPI it becomes 303.75
        ' before conversion to the integer Height.
        Me.Height = ChangeDimValueAccordingToDPI(243, Me)
        oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim mSetting As Settings
        Dim oUnit As Settings.EnumDrawingLengthUnit
        mSetting = CUtility.ReadData(oDocument)
        oUnit = mSetting.DrawingUnit
        Dim oCUtil As New CUtility
        ' Empty names fall back to the defaults and are written into mSetting. However, mSetting
        ' is saved only when the template path is also empty, so otherwise these defaults stay in
        ' memory.
        If String.IsNullOrWhiteSpace(mSetting.TitleBlockName) Then
            TitleBlock = "HyDraw Title Block"
            mSetting.TitleBlockName = "HyDraw Title Block"
        Else
            TitleBlock = mSetting.TitleBlockName
        End If
        If String.IsNullOrWhiteSpace(mSetting.TitleBoderName) Then
            BorderBlock = "HyDraw Border"
            mSetting.TitleBoderName = "HyDraw Border"
        Else
            BorderBlock = mSetting.TitleBoderName
        End If
        If String.IsNullOrWhiteSpace(mSetting.TitleBlockPath) Then
            ' The default folder is built under the user's LocalApplicationData from the utility's
            ' company, product and OEM version names. The language folder enu is switched to ita
            ' when the UI culture is it-IT.
            Dim TempFolder As String = "\" & oCUtil.ComName & "\" & oCUtil.ProductName & "\" & oCUtil.OEMVersion & "\enu\Template"
            If resManager.GetCurrentCulture().Name = "it-IT" Then
                TempFolder = TempFolder.Replace("enu", "ita")
            End If
            TempFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & TempFolder
            TitleFolder = TempFolder
            mSetting.TitleBlockPath = TempFolder
            ' Saving here means the next Load finds a path and takes the Else branch.
            CUtility.SaveData(mSetting, oDocument)
        Else
            TitleFolder = mSetting.TitleBlockPath
        End If
        oCUtil = Nothing
        ' Feet_Inches drawings use the inch size list with lettered sheets. Every other unit is
        ' treated as metric and uses the mm size list.
        If oUnit = Settings.EnumDrawingLengthUnit.Feet_Inches Then
            RadImperial.Checked = True
            RadMetric.Enabled = False
            oUnitstr = "Inch"
            oSize = mSetting.TitleInchSize
        Else
            RadMetric.Checked = True
            RadImperial.Enabled = False
            oUnitstr = "mm"
            oSize = mSetting.TitleMMSize
        End If
        mSetting = Nothing
    End Sub
    ''' <summary>
    ''' Scales a pixel value by the control's horizontal DPI relative to 96, so with DpiX 144 a
    ''' value of 243 becomes 364.5. A Nothing control returns the value unchanged. Any failure while
    ''' creating the Graphics returns 0 from the initial assignment.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(Value As Double, ByVal oControl As System.Windows.Forms.Control) As Double
        ChangeDimValueAccordingToDPI = 0
        Try
            If oControl IsNot Nothing Then
                Dim g As Graphics = oControl.CreateGraphics()
                Dim dpiFactor As Double = (g.DpiX / 96)
                ChangeDimValueAccordingToDPI = Value * dpiFactor
                g.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception

        End Try
    End Function
    Private Function GetTitleFileName(ByVal Size As String)

        If oSize IsNot Nothing Then
            If Not oSize.Trim() = "" Then
                Dim arrData() As String = oSize.Split(";")
                If arrData.Length > 0 Then
                    For i As Integer = 0 To arrData.Length - 1

                        Dim arrItem() As String = arrData(i).Split("@")
                        If arrItem(1) <> "" Then
                            If Size = arrItem(0) Then
                                Return arrItem(1)
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return String.Empty
    End Function
    ''' <summary>
    ''' OK runs in a fixed order: check that a size was picked, resolve its file, refuse a template
    ''' that is the open drawing, insert, tag the new layers, then refresh and zoom. Every message
    ''' exits early, so the form closes only after an insertion and the user can pick again.
    ''' </summary>
    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        If TitleSize = "" Then
            MsgBox(resManager.GetString("SelectTitleBlockSize"), , Me.Text)
            Exit Sub
        End If
        ' GetTitleFileName declares no return type, so its Object result is converted with CStr.
        TitleFileName = CStr(GetTitleFileName(TitleSize))
        If TitleFileName.Trim() = "" Then
            MsgBox(resManager.GetString("TitleBlockIsNotAssignedFor") & " " & TitleSize & " size.", , Me.Text)
            Exit Sub
        End If
        Dim oPref = Application.Preferences
        Dim sTemplatePath As String
        sTemplatePath = oPref.Files.TemplateDwgPath
        oPref = Nothing
        Dim TemplateFilePath As String = TitleFolder & "\" & TitleFileName
        ' And does not short-circuit, so both conditions are always evaluated. The path test is a
        ' plain string match against the path built from TitleFolder.
        If (oDocument.IsNamedDrawing And oDocument.Database.OriginalFileName = TemplateFilePath) Then
            ' a template should not be opened while it is being inserted
            MsgBox(resManager.GetString("TemplateIsAlreadyInUse") & resManager.GetString("PleaseCloseTheTemplateFile"))
            Exit Sub
        End If
        If File.Exists(TemplateFilePath) Then
            InsertTitleBlockToDrawingNew(TemplateFilePath)
            If InsertFailed Then Exit Sub
            ' This runs after insertion because it tags layers named after TitleSize, which arrive
            ' with the cloned template entities.
            UpdateTemplateLayerXData()
            oDocument.Editor.UpdateScreen()
            ' The zoom is queued as command text, so it runs after this handler returns rather
            ' than immediately.
            oDocument.SendStringToExecute("_Zoom" & vbCr & "_E" & vbCr, True, False, False)
        Else
            MsgBox(TemplateFilePath & " " & resManager.GetString("NotFound") & ".", , Me.Text)
            Exit Sub
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds a string stored as xdata. All group 1004 binary chunks are appended in order into
    ''' one array, which is then decoded as UTF-8. Other group codes, such as the 1001 application
    ''' name, are ignored. A Nothing buffer, or one with no binary chunks, yields an empty string.
    ''' This reverses the chunking done in AddXdataToBlock.
    ''' </summary>
    Friend Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        If myResBuffer Is Nothing Then Return String.Empty
        Dim IsFirst As Integer = 1
        Dim dbytes(), bytes() As Byte
        Dim intStart As Integer, intLength As Integer
        Dim strTemp As String = String.Empty
        For Each itm As TypedValue In myResBuffer
            Try
                If itm.TypeCode = 1004 Then
                    dbytes = DirectCast(itm.Value, Byte())
                    ' The first chunk starts at 0, and later ones start at the current end of
                    ' bytes, which ReDim Preserve grows to fit. For example, chunks of 127 and 46
                    ' bytes start at 0 and 127 and give a final length of 173.
                    If IsFirst = 1 Then
                        intStart = 0
                        IsFirst = 2
                    Else
                        intStart = bytes.Length
                        IsFirst += 1
                    End If
                    intLength = intStart + dbytes.Length - 1
                    ReDim Preserve bytes(intLength)
                    dbytes.CopyTo(bytes, intStart)
                End If
            Catch ex As Exception

            End Try
        Next
        If Not IsNothing(bytes) Then
            strTemp = ByteArrayToStr(bytes)
        End If
        Return strTemp
    End Function
    Private Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim BToStr As System.Text.UTF8Encoding = New System.Text.UTF8Encoding
        Return BToStr.GetString(dBytes)
    End Function

    ''' <summary>
    ''' Returns the prompt of the attribute definition whose tag matches attRef's tag, ignoring
    ''' case, by scanning btr's entities. When the block has no definitions or none match, the tag
    ''' itself is returned, so DisplayName is never left empty.
    ''' </summary>
    Private Function GetPromptString(ByVal acTrans As Transaction, ByVal btr As BlockTableRecord, ByVal attRef As AttributeReference)
        If btr.HasAttributeDefinitions = True Then

            For Each objID As ObjectId In btr

                Dim dbObj As Entity = acTrans.GetObject(objID, OpenMode.ForRead)

                If TypeOf dbObj Is AttributeDefinition Then

                    Dim attDef As AttributeDefinition = dbObj

                    If attDef.Tag.ToUpperInvariant = attRef.Tag.ToUpperInvariant Then
                        Return attDef.Prompt
                    End If

                End If

            Next

        End If

        Return attRef.Tag
    End Function
    ''' <summary>
    ''' Writes the title block's attribute data onto BlkRef as xdata. The data is an XML string with
    ''' one Property element per attribute, holding the upper-case tag, the prompt and the value. It
    ''' is split into binary chunks after the application name. BlkRef must be open for write. Any
    ''' failure shows its message and leaves the xdata unset.
    ''' </summary>
    Private Sub AddXdataToBlock(ByVal acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal BlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference)
        Try
            Dim acRegAppTbl As RegAppTable
            ' Xdata can only use an application name already in the RegAppTable, so the name is
            ' added once if missing. The table is then downgraded back to read.
            acRegAppTbl = acTrans.GetObject(oDocument.Database.RegAppTableId, OpenMode.ForWrite)
            If acRegAppTbl.Has(StrTitleBlock) = False Then
                Dim acRegAppTblRec As New RegAppTableRecord
                acRegAppTblRec.Name = StrTitleBlock
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            acRegAppTbl.DowngradeOpen()
            Dim oXmlDoc As XmlDocument
            ' Malformed XML leaves oXmlDoc as Nothing, so the block's own values are used as if
            ' there were no earlier data.
            If existingTitlePro IsNot Nothing Then
                Try
                    oXmlDoc = New XmlDocument
                    oXmlDoc.LoadXml(existingTitlePro)
                Catch ex As Exception
                End Try
            End If

            Dim acBlkTableRec As BlockTableRecord
            acBlkTableRec = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForRead)
            Dim titlePropertiesString As String
            Try
                titlePropertiesString = "<TitleProperties>"
                Dim attRefID, attRefID1 As ObjectId
                Dim attRef As AttributeReference
                For Each attRefID In BlkRef.AttributeCollection
                    attRef = acTrans.GetObject(attRefID, OpenMode.ForRead)
                    Dim Promptstr As String = GetPromptString(acTrans, acBlkTableRec, attRef)

                    titlePropertiesString &= "<Property"
                    titlePropertiesString &= " InternalName = " & Chr(34) & System.Security.SecurityElement.Escape(attRef.Tag.ToUpperInvariant) & Chr(34)
                    titlePropertiesString &= " DisplayName = " & Chr(34) & System.Security.SecurityElement.Escape(Promptstr) & Chr(34)
                    ' Without earlier XML, the attribute's text is recorded as it stands and the
                    ' attribute is not changed. A regen runs first when the attribute holds
                    ' fields.
                    If oXmlDoc Is Nothing Then
                        If attRef.HasFields Then
                            oDocument.Editor.Regen()
                        End If

                        titlePropertiesString &= " Value = " & Chr(34) & System.Security.SecurityElement.Escape(attRef.TextString) & Chr(34)
                    Else
                        ' With earlier XML, the stored value for this tag replaces the attribute's
                        ' text, with three exceptions. Field attributes keep their text. Tags
                        ' containing SIZE keep the current text through GetexistingValue. A tag
                        ' missing from the XML keeps its text.
                        Dim oNewTitle As String = GetexistingValue(oXmlDoc, attRef.Tag.ToUpperInvariant, attRef.TextString)
                        ' Opened for write because the branches below may assign TextString.
                        attRef.UpgradeOpen()
                        If attRef.HasFields Then
                            oDocument.Editor.Regen()
                            titlePropertiesString &= " Value = " & Chr(34) & System.Security.SecurityElement.Escape(attRef.TextString) & Chr(34)
                        Else
                            If oNewTitle Is Nothing Then

                                titlePropertiesString &= " Value = " & Chr(34) & System.Security.SecurityElement.Escape(attRef.TextString) & Chr(34)
                                attRef.TextString = attRef.TextString
                            Else
                                titlePropertiesString &= " Value = " & Chr(34) & System.Security.SecurityElement.Escape(oNewTitle) & Chr(34)
                                attRef.TextString = oNewTitle
                            End If

                        End If
                    End If

                    titlePropertiesString &= "></Property>"
                Next

                titlePropertiesString &= "</TitleProperties>"


            Catch ex As Exception

            End Try

            ' Group 1001 names the application, and every chunk that follows uses group 1004
            ' binary data.
            Dim TitleBlockXData As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
            TitleBlockXData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, StrTitleBlock))

            Dim ByteStr As UTF8Encoding = New System.Text.UTF8Encoding
            Dim ibuf() As Byte = New Byte(126) {}
            Dim iStart As Integer = 0
            Dim Barray() As Byte = ByteStr.GetBytes(titlePropertiesString)
            ' The loop bound is CInt of (length - 1) / 127, which rounds, so the loop can make one
            ' pass that matches neither branch and adds nothing. For example, 300 bytes give
            ' passes 0 to 2, which copy 127, 127 and then the last 46 bytes.
            For l As Integer = 0 To CInt((Barray.Length - 1) / 127)

                ' A full 127-byte chunk is taken only while more than 127 bytes remain. The final
                ' chunk, even one of exactly 127 bytes, goes through the ElseIf with a buffer
                ' sized to the remainder. For example, 254 bytes split as 127 plus 127 from the
                ' ElseIf.
                If iStart < Barray.Length - 127 Then
                    Array.Copy(Barray, iStart, ibuf, 0, 127)
                    TitleBlockXData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, ibuf))
                    iStart += 127
                ElseIf iStart < Barray.Length Then
                    Dim count As Integer = Barray.Length - iStart
                    ReDim ibuf(count - 1)
                    Array.Copy(Barray, iStart, ibuf, 0, count)
                    TitleBlockXData.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1004, ibuf))
                    iStart += 127
                End If

            Next


            BlkRef.XData = TitleBlockXData
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Finds the Property element whose InternalName exactly equals InternalName, among the
    ''' children of the document's first node, and returns its Value. The caller passes an
    ''' upper-case tag. The first node is expected to be the TitleProperties root. For names
    ''' containing SIZE, the passed Value wins when given. For example, "TITLE" with stored "Plan"
    ''' returns "Plan", while "SHEETSIZE" with Value "A1" returns "A1". No match returns Nothing.
    ''' </summary>
    Private Function GetexistingValue(ByVal oXML As XmlDocument, ByVal InternalName As String, Optional ByVal Value As String = Nothing) As String
        If oXML.ChildNodes.Item(0).ChildNodes.Count > 0 Then
            Dim acNode As XmlNode
            For i As Integer = 0 To oXML.ChildNodes.Item(0).ChildNodes.Count - 1
                acNode = oXML.ChildNodes.Item(0).ChildNodes.Item(i)
                If InternalName = acNode.Attributes.GetNamedItem("InternalName").InnerText Then
                    If acNode.Attributes.GetNamedItem("InternalName").InnerText.Contains("SIZE") Then
                        If Value Is Nothing Then
                            Return acNode.Attributes.GetNamedItem("Value").InnerText
                        Else
                            Return Value.ToString()
                        End If
                    Else
                        Return acNode.Attributes.GetNamedItem("Value").InnerText
                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Captures every attribute of blk as tag to text in a new dictionary, keeping the tag's case.
    ''' Duplicate tags make Add throw, and the exception goes to the caller's Catch, which then
    ''' discards that caller's transaction.
    ''' </summary>
    Private Sub Get_TitleBlock_Data(acTrans As Transaction, blk As BlockReference)
        Prev_Titleblk_data = New Dictionary(Of Object, Object)
        For Each attRefID As ObjectId In blk.AttributeCollection
            Dim attRef As AttributeReference = acTrans.GetObject(attRefID, OpenMode.ForRead)
            Prev_Titleblk_data.Add(attRef.Tag, attRef.TextString)
        Next
    End Sub
    ''' <summary>
    ''' Removes any existing title block and border references from model space, then erases their
    ''' block definitions. All of this runs in one transaction under a document lock. Any exception
    ''' aborts the transaction, so nothing is erased unless the whole sequence succeeds.
    ''' </summary>
    Private Sub DeleteTitleBlockFromDrawing()
        Using acLckDoc As DocumentLock = oDocument.LockDocument()
            Using trans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                Try
                    Dim acBlkTbl As BlockTable = trans.GetObject(oDocument.Database.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRcd As BlockTableRecord = trans.GetObject(acBlkTbl(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), OpenMode.ForRead)
                    Dim bIter As BlockTableRecordEnumerator = acBlkTblRcd.GetEnumerator()
                    Prev_Titleblk_data = New Dictionary(Of Object, Object)
                    While bIter.MoveNext
                        Dim acEnt As Entity = trans.GetObject(bIter.Current, OpenMode.ForRead)
                        If TypeOf (acEnt) Is BlockReference Then
                            Dim acBlkRef As BlockReference = DirectCast(acEnt, BlockReference)
                            ' Matches the configured title block name or "title block", ignoring
                            ' case, and saves the attribute text before erasing. TitleBlock is set
                            ' to the exact name found so the definition lookup below uses it. With
                            ' several references, the last one captured is kept.
                            If acBlkRef.Name.ToLowerInvariant = TitleBlock.ToLowerInvariant Or acBlkRef.Name.ToLowerInvariant = "title block" Then
                                ''' Save Title BLock Data 
                                Get_TitleBlock_Data(trans, acBlkRef)
                                TitleBlock = acBlkRef.Name
                                acBlkRef.UpgradeOpen()
                                acBlkRef.Erase()

                            ElseIf acBlkRef.Name.ToLowerInvariant = BorderBlock.ToLowerInvariant Or acBlkRef.Name.ToLowerInvariant = "border" Then
                                ' Borders match the configured name or "border", ignoring case.
                                ' Their attribute text is not captured.
                                BorderBlock = acBlkRef.Name
                                acBlkRef.UpgradeOpen()
                                acBlkRef.Erase()
                            End If
                        End If
                    End While
                    ' Definitions are erased only after their model-space references. A definition
                    ' named "HyDraw Title", the name InsertTitleBlockToDrawing inserts under, is
                    ' removed as well.
                    If acBlkTbl.Has(BorderBlock) Then
                        Dim acBlkTblRcd1 As BlockTableRecord = trans.GetObject(acBlkTbl(BorderBlock), OpenMode.ForWrite)
                        acBlkTblRcd1.Erase()
                    End If
                    If acBlkTbl.Has(TitleBlock) Then
                        Dim acBlkTblRcd1 As BlockTableRecord = trans.GetObject(acBlkTbl(TitleBlock), OpenMode.ForWrite)
                        acBlkTblRcd1.Erase()
                    End If
                    ' Incase User has "HyDraw Title" BLock then Delete
                    If acBlkTbl.Has("HyDraw Title") Then
                        Dim acBlkTblRcd1 As BlockTableRecord = trans.GetObject(acBlkTbl("HyDraw Title"), OpenMode.ForWrite)
                        acBlkTblRcd1.Erase()
                    End If
                    trans.Commit()
                Catch ex As Exception
                    trans.Abort()
                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Copies captured text onto the attributes of blkEntity when it is a reference of TitleBlock.
    ''' Tag lookup uses the dictionary's default comparer, so case must match. Prev_Titleblk_data
    ''' must not be Nothing whenever a block reference is passed, because And evaluates its Count
    ''' even when the name differs.
    ''' </summary>
    Private Sub Set_Titleblock_Data(trans As Transaction, blkEntity As Entity)
        If TypeOf (blkEntity) Is BlockReference Then
            Dim acBlkRef As BlockReference = DirectCast(blkEntity, BlockReference)
            If acBlkRef.Name.ToLowerInvariant = TitleBlock.ToLowerInvariant And Prev_Titleblk_data.Count > 0 Then
                For Each attRefId As ObjectId In acBlkRef.AttributeCollection
                    Dim AttRef As AttributeReference = trans.GetObject(attRefId, OpenMode.ForWrite)
                    If Prev_Titleblk_data.ContainsKey(AttRef.Tag) Then
                        ' Tags containing the localized Size text or the English "size" are left
                        ' alone, so the new template's sheet size stays.
                        If Not AttRef.Tag.ToLowerInvariant.Contains(resManager.GetString("Size").ToLowerInvariant) Then
                            If Not AttRef.Tag.ToLowerInvariant.Contains("size") Then
                                DirectCast(AttRef, DBText).TextString = CStr(Prev_Titleblk_data.Item(AttRef.Tag))
                            End If
                        End If
                    End If
                Next

            End If
        End If
    End Sub
    ''' <summary>
    ''' Inserts the whole template drawing as a block named "HyDraw Title", then clones every
    ''' template model-space entity into the drawing. Set_Titleblock_Data runs on each template
    ''' entity first, so Prev_Titleblk_data must already be filled, for example by
    ''' DeleteTitleBlockFromDrawing. The lock is released in Finally, and any read or clone error
    ''' reaches the caller.
    ''' </summary>
    Private Sub InsertTitleBlockToDrawing(ByVal TitleBlockTemplatePath As String)
        Dim InsertedBlockId As ObjectId
        Dim sDb As Database
        sDb = oDocument.Database
        If Not File.Exists(TitleBlockTemplatePath) Then
            MsgBox(resManager.GetString("TemplateDoesnotExistInTheLibrary"), , Me.Text)
            Exit Sub
        End If

        Dim oColl As New ObjectIdCollection
        Dim oDocLck As DocumentLock = oDocument.LockDocument
        Try
            ' The template is read into a separate database with no document, opened with
            ' FileShare.Read.
            Using acDb As New Database(False, True)
                acDb.ReadDwgFile(TitleBlockTemplatePath, System.IO.FileShare.Read, True, "")

                Try
                    ' A failing Insert is ignored, and the model-space clone below still runs.
                    InsertedBlockId = oDocument.Database.Insert("HyDraw Title", acDb, True)
                Catch ex As Exception

                End Try
                Using acTrans As Transaction = acDb.TransactionManager.StartTransaction()
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(acDb.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRcd As BlockTableRecord = acTrans.GetObject(acBlkTbl(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), OpenMode.ForRead)
                    Dim bIter As BlockTableRecordEnumerator = acBlkTblRcd.GetEnumerator()
                    While bIter.MoveNext
                        Dim acEnt As Entity = acTrans.GetObject(bIter.Current, OpenMode.ForRead)

                        oColl.Add(acEnt.ObjectId)
                        Set_Titleblock_Data(acTrans, acEnt)
                    End While
                    acTrans.Commit()
                    ' Cloning starts only after the template transaction commits, so the attribute
                    ' text written by Set_Titleblock_Data is what gets cloned.
                    Dim idMap As IdMapping = New IdMapping()
                    Using acTrans1 As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                        Dim acBlkTbl1 As BlockTable = acTrans1.GetObject(oDocument.Database.BlockTableId, OpenMode.ForRead)
                        Dim acBlkTblRcd1 As BlockTableRecord = acTrans1.GetObject(acBlkTbl1(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        oDocument.Database.WblockCloneObjects(oColl, acBlkTblRcd1.ObjectId, idMap, DuplicateRecordCloning.Replace, False)
                        acTrans1.Commit()
                    End Using
                End Using
            End Using

        Finally
            oDocLck.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Used by OK. For each template model-space block reference whose name exists in the drawing,
    ''' this erases the drawing's model-space references of that exact name. For the title block,
    ''' their attribute text is first written onto the template's reference. Everything in template
    ''' model space is then cloned with Replace. Exceptions show their message, and the outer
    ''' transaction then discards every change made to the drawing.
    ''' </summary>
    Private Sub InsertTitleBlockToDrawingNew(ByVal TitleBlockTemplatePath As String)
        InsertFailed = False
        Try
            ' The active document is read again here instead of relying on the one stored at Load.
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

            If Not File.Exists(TitleBlockTemplatePath) Then
                MsgBox(resManager.GetString("TemplateDoesnotExistInTheLibrary"), , Me.Text)
                Exit Sub
            End If

            Dim oColl As New ObjectIdCollection
            Using acLckDoc As DocumentLock = oDocument.LockDocument()
                Using acOuterTrans As Transaction = oDocument.TransactionManager.StartTransaction()
                Using acDb As New Database(False, True)
                    acDb.ReadDwgFile(TitleBlockTemplatePath, System.IO.FileShare.Read, True, "")

                    Using acTrans As Transaction = acDb.TransactionManager.StartTransaction()
                        Dim acBlkTbl As BlockTable = acTrans.GetObject(acDb.BlockTableId, OpenMode.ForRead)
                        Dim acBlkTblRcd As BlockTableRecord = acTrans.GetObject(acBlkTbl(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), OpenMode.ForRead)
                        Dim bIter As BlockTableRecordEnumerator = acBlkTblRcd.GetEnumerator()
                        While bIter.MoveNext
                            Dim acEnt As Entity = acTrans.GetObject(bIter.Current, OpenMode.ForRead)

                            ' Every entity is collected, not only block references, so loose
                            ' template geometry is cloned too.
                            oColl.Add(acEnt.ObjectId)

                            If TypeOf (acEnt) Is BlockReference Then
                                Dim acBlkRef As BlockReference = DirectCast(acEnt, BlockReference)
                                ' Each template block reference gets its own transaction on the
                                ' drawing's database, so its erasures are committed before the
                                ' next reference is handled.
                                Using acDWgTrans As Transaction = oDocument.TransactionManager.StartTransaction
                                    Dim acDwBlkTbl As BlockTable = acDWgTrans.GetObject(oDocument.Database.BlockTableId, OpenMode.ForRead)
                                    Dim acDwBlkTblRcd As BlockTableRecord = acDWgTrans.GetObject(acDwBlkTbl(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), OpenMode.ForRead)
                                    If acDwBlkTbl.Has(acBlkRef.Name) Then
                                        Dim acDBwBlkRefItr As BlockTableRecordEnumerator = acDwBlkTblRcd.GetEnumerator()
                                        While acDBwBlkRefItr.MoveNext
                                            Dim acDwEnt As Entity = acDWgTrans.GetObject(acDBwBlkRefItr.Current, OpenMode.ForRead)
                                            If TypeOf acDwEnt Is BlockReference Then
                                                Dim oDwgBlkRef As BlockReference = DirectCast(acDwEnt, BlockReference)
                                                ' This name match is case-sensitive, while the title
                                                ' block test below ignores case. Each matching
                                                ' reference is erased so that only the template's
                                                ' copy remains.
                                                If oDwgBlkRef.Name = acBlkRef.Name Then
                                                    If oDwgBlkRef.Name.ToLowerInvariant = TitleBlock.ToLowerInvariant Then
                                                        Get_TitleBlock_Data(acDWgTrans, oDwgBlkRef)
                                                        Set_Titleblock_Data(acTrans, acBlkRef)
                                                    End If
                                                    oDwgBlkRef.UpgradeOpen()
                                                    oDwgBlkRef.Erase()
                                                End If
                                            End If
                                        End While
                                    End If
                                    acDWgTrans.Commit()
                                End Using
                            End If
                        End While

                        acTrans.Commit()
                        ' Replace lets the template's block definitions overwrite same-named
                        ' definitions already in the drawing.
                        Dim idMap As IdMapping = New IdMapping()
                        Using acTrans1 As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                            Dim acBlkTbl1 As BlockTable = acTrans1.GetObject(oDocument.Database.BlockTableId, OpenMode.ForRead)
                            Dim acBlkTblRcd1 As BlockTableRecord = acTrans1.GetObject(acBlkTbl1(Autodesk.AutoCAD.DatabaseServices.BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                            oDocument.Database.WblockCloneObjects(oColl, acBlkTblRcd1.ObjectId, idMap, DuplicateRecordCloning.Replace, False)
                            acTrans1.Commit()
                        End Using
                    End Using
                End Using
                acOuterTrans.Commit()
                End Using
            End Using
        Catch ex As Exception
            InsertFailed = True
            MsgBox(ex.Message, , Me.Text)
        End Try


    End Sub
    ''' <summary>
    ''' For each source id, finds its clone through acIdMap and renames the clone's block
    ''' definition. A name containing "border" becomes BorderBlock. A name equal to the settings'
    ''' TitleBlockName, ignoring case, is reset to that exact casing. The settings are read again
    ''' for every entity.
    ''' </summary>
    Private Sub UpdateBorderAndTitleBlockName(acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, EntitiesIDColl As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection, acIdMap As Autodesk.AutoCAD.DatabaseServices.IdMapping)
        For Each acObjId As ObjectId In EntitiesIDColl
            Dim idPair As IdPair = acIdMap.Item(acObjId)

            Dim acEnt As Entity = acTrans.GetObject(idPair.Value, OpenMode.ForWrite)
            If TypeOf (acEnt) Is BlockReference Then
                Dim acBlkRef As BlockReference = DirectCast(acEnt, BlockReference)
                Dim acBlkTblRcd As BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForWrite)
                Dim mSetting As Settings
                oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                mSetting = CUtility.ReadData(oDocument)
                Dim TitleBlockName As String = mSetting.TitleBlockName
                Dim OldTitleBlockName As String = mSetting.TitleBoderName
                If acBlkTblRcd.Name.ToLower.Contains("border") Then
                    acBlkTblRcd.Name = BorderBlock
                ElseIf acBlkTblRcd.Name.ToLowerInvariant = TitleBlockName.ToLowerInvariant Then
                    acBlkTblRcd.Name = TitleBlockName
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Prepares cloned entities. Each source id is mapped to its clone, and block references get
    ''' attribute references built from their definitions' attribute definitions. Every clone is
    ''' then moved by the vector from DrawingBasePoint to the origin. The 1.0 scaling leaves the
    ''' size unchanged. For example, a base point of (10, 5, 0) moves each clone by (-10, -5, 0).
    ''' </summary>
    Private Sub UpdateEntityMaping(ByVal oDocTrans As Transaction, ByVal EntitiesIDColl As ObjectIdCollection, ByVal acIdMap As IdMapping, ByVal DrawingBasePoint As Point3d)
        Dim sourceEnt As Entity
        Dim pairDb As IdPair
        Dim sourceEntId As ObjectId
        Dim MoveMatrix As Matrix3d = Matrix3d.Displacement(DrawingBasePoint.GetVectorTo(Point3d.Origin))
        Dim ScaleMatrix As Matrix3d = Matrix3d.Scaling(1.0, Point3d.Origin)
        For Each sourceEntId In EntitiesIDColl
            pairDb = acIdMap(sourceEntId)
            sourceEnt = oDocTrans.GetObject(pairDb.Value, OpenMode.ForWrite)
            If TypeOf sourceEnt Is BlockReference Then
                Dim blk As BlockReference = DirectCast(sourceEnt, BlockReference)
                Dim acBlkTblRcd As BlockTableRecord = oDocTrans.GetObject(blk.BlockTableRecord, OpenMode.ForWrite)
                For Each objId As ObjectId In acBlkTblRcd
                    Dim acEnt As Entity = oDocTrans.GetObject(objId, OpenMode.ForRead)
                    If TypeOf acEnt Is AttributeDefinition Then
                        Dim acAttDef As AttributeDefinition = DirectCast(acEnt, AttributeDefinition)
                        ' Create a new AttributeReference
                        Dim acAttRef As New AttributeReference
                        ' Set the properties of the AttributeReference according
                        ' to the AttributeDefinition
                        acAttRef.SetAttributeFromBlock(acAttDef, blk.BlockTransform)
                        ' The reference was opened for write above so its attribute collection can
                        ' take the new attribute, which is then registered with the transaction.
                        Dim newAtt As ObjectId = blk.AttributeCollection.AppendAttribute(acAttRef)
                        oDocTrans.AddNewlyCreatedDBObject(acAttRef, True)
                    End If
                Next
            End If
            sourceEnt.TransformBy(MoveMatrix)
            sourceEnt.TransformBy(ScaleMatrix)
            sourceEnt.DowngradeOpen()
            sourceEnt.Dispose()
        Next
    End Sub
    ''' <summary>
    ''' Stores each matching layer's color index, lineweight and linetype id as group 1000 values
    ''' under "HyDrawLayerData". A layer matches when its name is "Template " or "Layout " followed
    ''' by TitleSize, so size "A1" gives "Template A1" and "Layout A1". The application name is not
    ''' added to the RegAppTable here. Any exception aborts every layer's change.
    ''' </summary>
    Public Sub UpdateTemplateLayerXData()
        Dim sDb As Database
        sDb = oDocument.Database
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction
            Try
                Dim acLyrTbl As LayerTable
                acLyrTbl = acTrans.GetObject(sDb.LayerTableId, OpenMode.ForRead)
                Dim oCount As Integer = 0
                For Each acObjId As ObjectId In acLyrTbl
                    Dim acLyrTblRcd As LayerTableRecord = acTrans.GetObject(acObjId, OpenMode.ForWrite)
                    If acLyrTblRcd.Name = "Template " & TitleSize Or acLyrTblRcd.Name = "Layout " & TitleSize Then
                        Dim XdataBuffer As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
                        XdataBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, "HyDrawLayerData"))
                        XdataBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, acLyrTblRcd.Color.ColorIndex.ToString))
                        XdataBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, acLyrTblRcd.LineWeight.ToString))
                        XdataBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, acLyrTblRcd.LinetypeObjectId.Handle.ToString))
                        acLyrTblRcd.XData = XdataBuffer

                    End If
                Next
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try

        End Using
    End Sub
    ''' <summary>
    ''' Selects every reference of TitleBlock in the drawing and rebuilds its xdata through
    ''' AddXdataToBlock, all inside one transaction. When nothing is found, the transaction commits
    ''' with no change.
    ''' </summary>
    Private Sub UpdateTitleBLock()
        Using acTrans As Transaction = oDocument.Database.TransactionManager.StartTransaction
            Try
                Dim selTypedValue(0) As TypedValue
                ' Block name filters use wildcard matching, so the name is treated as a pattern.
                selTypedValue.SetValue(New TypedValue(DxfCode.BlockName, TitleBlock), 0)
                'Create the selection filter object
                Dim selFil As SelectionFilter = New SelectionFilter(selTypedValue)
                Dim selRes As PromptSelectionResult = oDocument.Editor.SelectAll(selFil)
                Dim SSet As SelectionSet = selRes.Value
                Dim objIds() As ObjectId
                If selRes.Status = PromptStatus.OK Then
                    SSet = selRes.Value
                    If SSet IsNot Nothing Then
                        objIds = SSet.GetObjectIds()
                        For Each acObjId As ObjectId In objIds
                            ' Opened for write because AddXdataToBlock assigns XData and may
                            ' change attribute text.
                            Dim acBlkRef As BlockReference = acTrans.GetObject(acObjId, OpenMode.ForWrite)
                            AddXdataToBlock(acTrans, acBlkRef)
                        Next
                    End If
                End If
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Moves TitleRef so its insertion point sits inset from a border's lower-right corner: the
    ''' border's maximum x minus the distance, its minimum y plus the distance, and z set to 0. The
    ''' distance is 18, or 0.7086614173228347 when oUnitstr is Inch. For example, extents from (0,
    ''' 0) to (841, 594) give (823, 18, 0). With several borders, the last one wins.
    ''' </summary>
    Private Sub RepositionTitleBlock(acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, TitleRef As BlockReference)

        Dim DistanceToPutTitleBlock As Double = 18

        If oUnitstr.ToUpperInvariant = "INCH" Then
            DistanceToPutTitleBlock = 0.7086614173228347
        End If

        Dim objIds() As ObjectId
        Dim selTypedValue(0) As TypedValue
        selTypedValue.SetValue(New TypedValue(DxfCode.BlockName, BorderBlock), 0)
        'Create the selection filter object
        Dim selFil As SelectionFilter = New SelectionFilter(selTypedValue)
        Dim selRes As PromptSelectionResult = oDocument.Editor.SelectAll(selFil)
        Dim SSet As SelectionSet = selRes.Value
        If selRes.Status = PromptStatus.OK Then
            SSet = selRes.Value
            If SSet IsNot Nothing Then
                objIds = SSet.GetObjectIds()

                For Each acObjId As ObjectId In objIds

                    Dim Border As BlockReference = acTrans.GetObject(acObjId, OpenMode.ForRead)

                    Dim enext As Extents3d = Border.GeometryExtentsBestFit()
                    Dim InsertPoint As New Point3d(enext.MaxPoint.X - DistanceToPutTitleBlock, enext.MinPoint.Y + DistanceToPutTitleBlock, 0)
                    TitleRef.TransformBy(Matrix3d.Displacement(TitleRef.Position.GetVectorTo(InsertPoint)))

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds the Size and Name columns and the fixed sheet rows for the unit: A0 to A4 for MM, A to
    ''' E otherwise. It then fills the Name column from that unit's size list in the settings.
    ''' Nothing is cleared first; Load's disabling of the other radio button keeps this to one call.
    ''' </summary>
    Private Sub PopulateBlockSize(ByVal Unit As Settings.EnumDrawingLengthUnit)
        cmbBlockSize.Items.Clear()
        Dim mSetting As Settings = CUtility.ReadData(oDocument)
        If Unit = Settings.EnumDrawingLengthUnit.MM Then
            dgvSheetSizes.Columns.Add("Size", "Size")
            dgvSheetSizes.Columns.Add("Name", "Name")
            dgvSheetSizes.Columns.Item(0).Width = 50
            dgvSheetSizes.Rows.Add(New String() {"A0", ""})
            dgvSheetSizes.Rows.Add(New String() {"A1", ""})
            dgvSheetSizes.Rows.Add(New String() {"A2", ""})
            dgvSheetSizes.Rows.Add(New String() {"A3", ""})
            dgvSheetSizes.Rows.Add(New String() {"A4", ""})
            GetValueFromString(mSetting.TitleMMSize)
        Else
            dgvSheetSizes.Columns.Add("Size", "Size")
            dgvSheetSizes.Columns.Add("Name", "Name")
            dgvSheetSizes.Columns.Item(0).Width = 50
            dgvSheetSizes.Rows.Add(New String() {"A", ""})
            dgvSheetSizes.Rows.Add(New String() {"B", ""})
            dgvSheetSizes.Rows.Add(New String() {"C", ""})
            dgvSheetSizes.Rows.Add(New String() {"D", ""})
            dgvSheetSizes.Rows.Add(New String() {"E", ""})
            GetValueFromString(mSetting.TitleInchSize)
        End If
    End Sub

    Private Sub GetValueFromString(ByVal str As String)
        If str IsNot Nothing Then
            If str.Length > 0 Then
                Dim arrData() As String = str.Split(";")
                If arrData.Length > 0 Then
                    For i As Integer = 0 To arrData.Length - 1
                        Dim arrItem() As String = arrData(i).Split("@")
                        If arrItem(1) <> "" Then
                            If dgvSheetSizes.Rows.Count > 0 Then
                                For j As Integer = 0 To dgvSheetSizes.Rows.Count - 1
                                    If dgvSheetSizes.Rows(j).Cells(0).Value = arrItem(0) Then
                                        dgvSheetSizes.Rows(j).Cells(1).Value = arrItem(1)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the button being checked refills the grid. The event raised when a button is cleared
    ''' does nothing.
    ''' </summary>
    Private Sub RadImperial_CheckedChanged(sender As Object, e As EventArgs) Handles RadImperial.CheckedChanged
        If RadImperial.Checked = True Then
            PopulateBlockSize(Settings.EnumDrawingLengthUnit.Feet_Inches)
        End If
    End Sub

    Private Sub RadMetric_CheckedChanged(sender As Object, e As EventArgs) Handles RadMetric.CheckedChanged
        If RadMetric.Checked = True Then
            PopulateBlockSize(Settings.EnumDrawingLengthUnit.MM)
        End If
    End Sub

    ''' <summary>
    ''' The shared resManager must already be set, because it relabels the controls right after
    ''' InitializeComponent creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

    ''' <summary>
    ''' Positioning is done once the form is shown rather than during Load.
    ''' </summary>
    Private Sub FInsertTitleBlock_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Entering any cell of a row records that row's size code, since the grid selects whole rows.
    ''' Under Mono the first row is entered while it is added, before its values are set, so an
    ''' empty size is taken until another row is entered.
    ''' </summary>
    Private Sub dgvSheetSizes_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvSheetSizes.CellEnter
        TitleSize = Convert.ToString(dgvSheetSizes.CurrentRow.Cells(0).Value)
    End Sub
End Class
