Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawControls
Imports System.Windows.Forms
Imports System
Imports Autodesk.AutoCAD.ApplicationServices.Core


''' <summary>
''' Lists the title block's attributes in a two-column grid. It runs in this order: the constructor
''' fills the grid, then the user edits or imports values, then OK writes them back. In each row,
''' Cells(0).Value holds the display name, Cells(0).Tag holds the attribute tag, and Cells(1).Value
''' holds the text. Both the import and the write-back match rows through these cells.
''' </summary>
Public Class EditTitleBlock

    ''' <summary>
    ''' Set once in the constructor from the active document. Every transaction and lock in this
    ''' class goes through it.
    ''' </summary>
    Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document
    ''' <summary>
    ''' The default name is replaced in the constructor by the name from the drawing's settings.
    ''' ImportTitleBlockAttributesFromTextFile can replace it again with the block name read from a
    ''' file.
    ''' </summary>
    Private TitleBlock As String = "HyDraw Title Block"
    ''' <summary>
    ''' Used as the application name when the XML is written as extended data, and registered before
    ''' that write in UpdateProperty.
    ''' </summary>
    Private StrTitleBlock As String = "HyDrawTitleBlock"
    Private BorderBlock As String = "HyDraw Border"
    ''' <summary>
    ''' UpdateProperty checks this field. When it holds XML, the stored XML is edited in place. When
    ''' it is Nothing, the XML is rebuilt from the block's attributes.
    ''' </summary>
    Private xmlxData As String
    ''' <summary>
    ''' Holds the block reference that UpdateProperty opens and writes to. PopulateProperty sets it,
    ''' so it must run first.
    ''' </summary>
    Private TitleBlockObjId As ObjectId
    ''' <summary>
    ''' Shared across all instances of the dialog. It must be set through SetResourceManager before
    ''' any instance is built, because the constructor uses it straight away.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager
    Private dispSettings As DisplaySettings
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub
    Private CompPropList() As oProperty
    ''' <summary>
    ''' Positions the dialog on screen once it is first shown.
    ''' </summary>
    Private Sub FCopyCompProperty_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    Private Sub EditTitleBlock_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Opens each reference read-only in one transaction and appends its visible attributes to the
    ''' grid. With several IDs, the rows of all of them are appended, and TitleBlockObjId keeps the
    ''' last one. If an AutoCAD exception occurs, the transaction is aborted, but rows already added
    ''' stay in the grid.
    ''' </summary>
    Private Sub PopulateProperty(ByVal idArray() As ObjectId)
        Dim objId As ObjectId
        Dim acTrans As Transaction
        Dim blkRef As BlockReference
        acTrans = acDoc.Database.TransactionManager.StartTransaction
        Try
            For Each objId In idArray
                blkRef = acTrans.GetObject(objId, OpenMode.ForRead)
                TitleBlockObjId = blkRef.ObjectId
                DisplayProperties(acTrans, blkRef)
                blkRef.Dispose()
            Next
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Copies the property list of the first display-settings entry. Any exception, such as a
    ''' missing entry, is swallowed and CompPropList stays unchanged.
    ''' </summary>
    Private Sub PopulateDisplayList()
        Try
            CompPropList = dispSettings.Properties(0).DisplayProperty
        Catch
        End Try
    End Sub
    Dim BtnEnb As Boolean
    ''' <summary>
    ''' Expects a root element whose children each carry InternalName, DisplayName and Value
    ''' attributes. If the XML does not parse, the method returns without adding rows.
    ''' </summary>
    Private Sub PopulateData(ByVal oTrans As Transaction, ByVal StrProperty As String, ByVal oAttCollection As AttributeCollection)
        Dim indx As Integer
        Dim xmlProperty As New Xml.XmlDocument
        Dim xmlNode As Xml.XmlNode
        Try
            xmlProperty.LoadXml(StrProperty)
        Catch ex As System.Exception
            Exit Sub
        End Try
        If xmlProperty.ChildNodes.Item(0).ChildNodes.Count > 0 Then
            For indx = 0 To xmlProperty.ChildNodes.Item(0).ChildNodes.Count - 1
                Dim i As Integer
                Dim InternalName As String
                Dim Value As String
                ' A row is added only when IsVisible accepts the node's internal name. The value
                ' from the XML is then passed ByRef to CheckAttinDrawing, so the live attribute
                ' text wins. For example, an XML value of "Rev A" shows as "Rev B" if the
                ' drawing's attribute now reads "Rev B".
                xmlNode = xmlProperty.ChildNodes.Item(0).ChildNodes.Item(indx)
                If IsVisible(xmlNode.Attributes.GetNamedItem("InternalName").InnerText) = True Then
                    i = DGVTitleBlock.Rows.Add
                    DGVTitleBlock.Rows(i).Cells(0).Value = xmlNode.Attributes.GetNamedItem("DisplayName").InnerText
                    InternalName = xmlNode.Attributes.GetNamedItem("InternalName").InnerText
                    DGVTitleBlock.Rows(i).Cells(0).Tag = InternalName
                    Value = xmlNode.Attributes.GetNamedItem("Value").InnerText
                    CheckAttinDrawing(oTrans, oAttCollection, InternalName, Value)
                    DGVTitleBlock.Rows(i).Cells(1).Value = Value
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Compares tags case-insensitively and stops at the first visible match. oValue is left as
    ''' given when no visible attribute matches the internal name.
    ''' </summary>
    Private Sub CheckAttinDrawing(ByVal oTrans As Transaction, ByVal oAttCollection As AttributeCollection, ByVal oInternalName As String, ByRef oValue As String)
        Dim ArrtRef As AttributeReference
        For Each at_objektId As ObjectId In oAttCollection
            ArrtRef = oTrans.GetObject(at_objektId, OpenMode.ForRead)
            If IsVisible(ArrtRef.Tag) = True Then
                If oInternalName.ToUpperInvariant = ArrtRef.Tag.ToUpperInvariant Then
                    If ArrtRef.TextString <> oValue Then
                        oValue = ArrtRef.TextString
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds one row per attribute that IsVisible accepts. The label comes from GetPromptString,
    ''' using the block definition opened here. The tag is kept in the cell's Tag for matching
    ''' later.
    ''' </summary>
    Private Sub DisplayProperties(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)
        Dim oAttCollection As AttributeCollection = blkRef.AttributeCollection
        Dim btr As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
        Dim ArrtRef As AttributeReference
        Dim i As Integer
        For Each at_objektId As ObjectId In oAttCollection
            ArrtRef = acTrans.GetObject(at_objektId, OpenMode.ForRead)
            If IsVisible(ArrtRef.Tag) = True Then
                i = DGVTitleBlock.Rows.Add
                Dim StrPromString As String = GetPromptString(acTrans, btr, ArrtRef)
                DGVTitleBlock.Rows(i).Cells(0).Value = StrPromString
                DGVTitleBlock.Rows(i).Cells(1).Value = ArrtRef.TextString
                DGVTitleBlock.Rows(i).Cells(0).Tag = ArrtRef.Tag
            End If
        Next
        btr.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the grid back through UpdateProperty before closing. Cancel closes without writing
    ''' anything.
    ''' </summary>
    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        UpdateProperty()
        Me.Close()
    End Sub
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Locks the document, because the database is written from the dialog's event handlers and not
    ''' from a command. Commits only if no AutoCAD exception occurs.
    ''' </summary>
    Private Sub UpdateProperty()
        Using acDoc.LockDocument
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim objId As ObjectId
                Dim blkRef As BlockReference
                blkRef = acTrans.GetObject(TitleBlockObjId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
                ' There are two ways to keep the extended data in step with the grid: edit the
                ' existing XML, or rebuild it from the attributes.
                If Not xmlxData Is Nothing Then
                    Dim strPropertyName As String
                    Dim xmlProperty As New Xml.XmlDocument
                    Try
                        xmlProperty.LoadXml(xmlxData)
                    Catch ex As System.Exception
                        ' Exit Sub still runs the Finally and the Using block, so the transaction
                        ' is disposed without a commit and the lock is released.
                        Exit Sub
                    End Try
                    Dim InternalName As String
                    Dim xmlNode As Xml.XmlNode
                    Dim j As Integer
                    Dim i As Integer
                    ' For each row, finds the Property node whose DisplayName equals the row's
                    ' label and copies the grid value into it. It then writes the same value to
                    ' the attribute whose tag matches that node's InternalName, comparing
                    ' case-insensitively.
                    For i = 0 To DGVTitleBlock.Rows.Count - 1
                        strPropertyName = DGVTitleBlock.Rows(i).Cells(0).Value.ToString
                        If xmlProperty.ChildNodes.Item(0).ChildNodes.Count > 0 Then
                            For j = 0 To xmlProperty.ChildNodes.Item(0).ChildNodes.Count - 1
                                xmlNode = xmlProperty.ChildNodes.Item(0).ChildNodes.Item(j)
                                If strPropertyName = xmlNode.Attributes.GetNamedItem("DisplayName").InnerText Then
                                    InternalName = xmlNode.Attributes.GetNamedItem("InternalName").InnerText
                                    xmlProperty.ChildNodes.Item(0).ChildNodes.Item(j).Attributes.GetNamedItem("Value").InnerText = DGVTitleBlock.Rows(i).Cells(1).Value
                                    Exit For
                                End If
                            Next
                            blkRef.UpgradeOpen()
                            For Each objId In blkRef.AttributeCollection
                                Dim ArrtRef As AttributeReference
                                ArrtRef = acTrans.GetObject(objId, OpenMode.ForWrite)
                                If ArrtRef.Tag.ToUpperInvariant = InternalName.ToUpperInvariant Then
                                    ' An empty cell has no value object, so the attribute text is
                                    ' cleared.
                                    If Not IsNothing(DGVTitleBlock.Rows(i).Cells(1).Value) Then
                                        ArrtRef.TextString = DGVTitleBlock.Rows(i).Cells(1).Value.ToString
                                    Else
                                        ArrtRef.TextString = String.Empty
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                    Dim xDataBuffer As ResultBuffer = GetBufferFromString(xmlProperty.InnerXml, StrTitleBlock)
                    ' Setting XData needs the reference open for write. It is upgraded just for
                    ' this assignment unless the attribute loop already upgraded it.
                    If blkRef.IsWriteEnabled Then
                        blkRef.XData = xDataBuffer
                    Else
                        blkRef.UpgradeOpen()
                        blkRef.XData = xDataBuffer
                        blkRef.DowngradeOpen()
                    End If
                Else
                    ' Empty cells are first given an empty string so the write below stores blank
                    ' text. Each row is matched to an attribute by the tag saved in Cells(0).Tag.
                    For index As Integer = 0 To DGVTitleBlock.Rows.Count - 1
                        If DGVTitleBlock.Rows(index).Cells(1).Value Is Nothing Then
                            DGVTitleBlock.Rows(index).Cells(1).Value = ""
                        End If
                        For Each objId In blkRef.AttributeCollection
                            Dim ArrtRef As AttributeReference
                            ArrtRef = acTrans.GetObject(objId, OpenMode.ForWrite)
                            If ArrtRef.Tag.ToUpperInvariant = DGVTitleBlock.Rows(index).Cells(0).Tag Then
                                If Not IsNothing(DGVTitleBlock.Rows(index).Cells(1).Value) Then
                                    ArrtRef.TextString = DGVTitleBlock.Rows(index).Cells(1).Value.ToString
                                Else
                                    ArrtRef.TextString = String.Empty
                                End If
                                Exit For
                            End If
                        Next
                    Next
                    ' Rebuilds the XML from every attribute on the block, not just the visible
                    ' ones. For example, one attribute with tag TITLE, prompt Title and text Plan
                    ' gives <TitleProperties><Property InternalName = "TITLE" DisplayName =
                    ' "Title" Value = "Plan"></Property></TitleProperties>.
                    Dim StrProperty As String
                    Try
                        StrProperty = "<TitleProperties>"
                        For Each at_objektId As ObjectId In blkRef.AttributeCollection
                            Dim ArrtRef As AttributeReference
                            ArrtRef = acTrans.GetObject(at_objektId, OpenMode.ForRead)
                            Dim StrPromString As String = GetPromptString(acTrans, btr, ArrtRef)
                            Dim StrTag As String = ArrtRef.Tag
                            StrProperty = StrProperty & "<Property"
                            StrProperty = StrProperty & " InternalName = " & """" & System.Security.SecurityElement.Escape(StrTag) & """"
                            StrProperty = StrProperty & " DisplayName = " & """" & System.Security.SecurityElement.Escape(StrPromString) & """"
                            StrProperty = StrProperty & " Value = " & """" & System.Security.SecurityElement.Escape(ArrtRef.TextString) & """"
                            StrProperty = StrProperty & "></Property>"
                        Next
                        StrProperty = StrProperty & "</TitleProperties>"
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    End Try
                    ' The application name is registered before XData that uses it is assigned.
                    RegisterXDataApp(acDoc, acTrans, StrTitleBlock)
                    Dim xDataBuffer As ResultBuffer = GetBufferFromString(StrProperty, StrTitleBlock)
                    If blkRef.IsWriteEnabled Then
                        blkRef.XData = xDataBuffer
                    Else
                        blkRef.UpgradeOpen()
                        blkRef.XData = xDataBuffer
                        blkRef.DowngradeOpen()
                    End If
                End If
                acTrans.Commit()
                ' Redraws so the new attribute text shows at once.
                acDoc.Editor.UpdateScreen()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
            Finally
                acTrans.Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' LoadEditTitleBlock tells the caller whether a title block was found and the dialog is worth
    ''' showing. The block name comes from the drawing's settings. IsTitleBlockAvailable returns
    ''' Nothing when no reference exists, and then only a message is shown.
    ''' </summary>
    Public Sub New(ByRef LoadEditTitleBlock As Boolean)
        InitializeComponent()
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
        Dim oPaperSettings As HyDrawCAD2024_Utility.Settings.EnumDrawingLengthUnit = oSettings.DrawingUnit
        TitleBlock = oSettings.TitleBlockName
        BorderBlock = oSettings.TitleBoderName
        Dim BorderBlockIdArray() As ObjectId = IsTitleBlockAvailable(TitleBlock)
        If Not BorderBlockIdArray Is Nothing Then
            PopulateProperty(BorderBlockIdArray)
            ' OK stays disabled until a cell edit or an import changes something.
            CmdOk.Enabled = False
            LoadEditTitleBlock = True
        Else
            MsgBox(resManager.GetString("ThereIsNoBlockReferenceWithName") & " " & "'" & TitleBlock & "'" & " " & resManager.GetString("InTheDrawing") & vbNewLine & resManager.GetString("IfYouAreUsingADifferentBlockForTheTitleBlockThenUpdateTheNameInHyDrawOptions"), MsgBoxStyle.OkOnly, Me.Text)
            LoadEditTitleBlock = False
        End If
    End Sub

    ''' <summary>
    ''' Starting an edit in any cell counts as a change and enables OK.
    ''' </summary>
    Private Sub DGVTitleBlock_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles DGVTitleBlock.CellBeginEdit
        CmdOk.Enabled = True
    End Sub
    ''' <summary>
    ''' Arrays are declared with upper bound Rows.Count, so they hold one extra slot. Slot 0 holds
    ''' the BLOCKNAME entry, and row i goes to slot i + 1. For example, three rows give four
    ''' entries, indices 0 to 3. Rows are written by tag, not display name.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExport.Click
        If DGVTitleBlock Is Nothing = False Then
            If DGVTitleBlock.Rows.Count > 0 Then
                Dim attNames(DGVTitleBlock.Rows.Count) As String
                Dim attValues(DGVTitleBlock.Rows.Count) As String
                attNames(0) = "BLOCKNAME"
                attValues(0) = TitleBlock
                For i As Integer = 0 To DGVTitleBlock.Rows.Count - 1
                    attNames(i + 1) = DGVTitleBlock.Rows(i).Cells(0).Tag
                    attValues(i + 1) = DGVTitleBlock.Rows(i).Cells(1).Value
                Next
                ExportAttributesToTextFile(attNames, attValues)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ImportAttributesFromTextFile fills the object IDs and a tag-to-value dictionary. Rows are
    ''' matched by their saved tag, and rows missing from the file keep their values. OK is enabled
    ''' whenever the import reports success, even if nothing matched.
    ''' </summary>
    Private Sub BtnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImport.Click
        Dim acObjectIds As ObjectId()
        Dim attDict As New Dictionary(Of String, String)
        If ImportAttributesFromTextFile(acObjectIds, attDict) Then
            ' check if titleblok/sheet is available in target file
            If Not acObjectIds Is Nothing Then
                If Not DGVTitleBlock Is Nothing Then
                    If DGVTitleBlock.Rows.Count > 0 Then
                        For i As Integer = 0 To DGVTitleBlock.Rows.Count - 1
                            If attDict.ContainsKey(DGVTitleBlock.Rows(i).Cells(0).Tag) Then
                                DGVTitleBlock.Rows(i).Cells(1).Value = attDict.Item(DGVTitleBlock.Rows(i).Cells(0).Tag)
                            End If
                        Next
                    End If
                End If
            End If
            CmdOk.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Reads the first non-empty line that contains "Block Name" as tab-separated column names, and
    ''' the line after it as the values. For example, the lines "Block Name&lt;TAB&gt;Title" and
    ''' "Sheet&lt;TAB&gt;Plan" give {Block Name: Sheet, Title: Plan}.
    ''' </summary>
    Public Sub ImportTitleBlockAttributesFromTextFile(ByVal tempFileName As String)

        Dim tempString As String() = System.IO.File.ReadAllLines(tempFileName)
        Dim tempLine As String = String.Empty
        Dim attributeNames As String()
        Dim attributeValues As String()
        Dim acObjectIds As ObjectId()
        Dim attributeDict As New Dictionary(Of String, String)
        For i As Integer = 0 To tempString.Length - 1
            tempLine = tempString(i)
            If tempLine <> String.Empty Then
                If tempLine.Contains("Block Name") Then
                    attributeNames = tempLine.Split(vbTab)
                    If i + 1 < tempString.Length Then tempLine = tempString(i + 1) Else tempLine = String.Empty
                    attributeValues = tempLine.Split(vbTab)
                    For j As Integer = 0 To attributeNames.Length - 1
                        ' A column name that repeats keeps its first value. The "BLOCK NAME"
                        ' column, matched case-insensitively, replaces TitleBlock and looks that
                        ' block up in the drawing.
                        If Not attributeDict.ContainsKey(attributeNames(j)) Then
                            attributeDict.Add(attributeNames(j), If(j < attributeValues.Length, attributeValues(j), String.Empty))
                            If attributeNames(j).ToUpperInvariant = "BLOCK NAME" Then
                                TitleBlock = If(j < attributeValues.Length, attributeValues(j), String.Empty)
                                acObjectIds = IsTitleBlockAvailable(TitleBlock)
                            End If
                        End If
                    Next
                    If Not acObjectIds Is Nothing Then
                        If Not DGVTitleBlock Is Nothing Then
                            If DGVTitleBlock.Rows.Count > 0 Then
                                For rowIndex As Integer = 0 To DGVTitleBlock.Rows.Count - 1
                                    ' Unlike BtnImport_Click, this method matches rows by their
                                    ' displayed label in Cells(0).Value, not by tag.
                                    If attributeDict.ContainsKey(DGVTitleBlock.Rows(rowIndex).Cells(0).Value) Then
                                        DGVTitleBlock.Rows(rowIndex).Cells(1).Value = attributeDict.Item(DGVTitleBlock.Rows(rowIndex).Cells(0).Value)
                                    End If
                                Next
                            End If
                        End If
                        CmdOk.Enabled = True
                    Else
                        MsgBox(resManager.GetString("ThereIsNoHydrawTitleBlockInTheDrawing"), MsgBoxStyle.OkOnly, Me.Text)
                    End If
                    ' Only the first header line and the line after it are processed.
                    Exit For
                End If
            End If
        Next
    End Sub
End Class
