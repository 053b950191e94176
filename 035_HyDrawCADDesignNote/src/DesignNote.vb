Imports System.Drawing
Imports System.Xml.Linq
Imports System.Windows.Forms
Imports VestLocalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility
Namespace Global.HyDrawCAD_DesignNote

''' <summary>
''' Adds design notes to symbol blocks: one path tags a port block's ITEM# attribute definition with
''' extended data that points back to that block, and another reads a note from a double-clicked
''' block and reopens it for editing. The two customization commands change the menu customization
''' file so that double-clicking a block runs the OpenDesignnote command. The class keeps the active
''' document in a field and listens for its editor going idle, so it can store a single pickfirst
''' selection in the shared ImpliedSelection module. OpenAndEditDesignNote later clears that shared
''' value.
''' </summary>
Public Class DesignNote
    Const SymbolPortBlockName As String = "PORT"
    Const SymbolPortNameTag As String = "PORT_NAME"
    Dim oResManager As ResManager

    ''' <summary>
    ''' Starts as the document that is active when the object is built, and is set again in the
    ''' constructor and on every idle event, so the later calls use whichever document is active at
    ''' that moment.
    ''' </summary>
    Private WithEvents oDocument As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    Shared _dblClickRegistered As Boolean = False
    <CommandMethod("HyDrawDesignNotes")>
    Public Sub CreateDesignNote()
        Dim utility As New HyDrawCAD2024_Utility.CUtility
        Dim oSetting As HyDrawCAD2024_Utility.Settings

        oSetting = CUtility.ReadData(oDocument)
        Dim SymbolPosition As String = "LEFT"

        Dim ExcludedAttName As String = String.Empty

        Dim oSelection As PromptSelectionResult = oDocument.Editor.GetSelection()
        If oSelection.Status = PromptStatus.OK Then CreateDesignNote(New ObjectIdCollection(oSelection.Value.GetObjectIds()))
    End Sub

    ''' <summary>
    ''' Takes a collection of port block IDs and tags each one through CreateDesignNoteSymbol, so
    ''' each block gets its own transaction and one failure does not stop the rest.
    ''' </summary>
    Public Sub CreateDesignNote(ByVal SymbolIDColl As ObjectIdCollection)
        Dim utility As New HyDrawCAD2024_Utility.CUtility
        Dim oSetting As HyDrawCAD2024_Utility.Settings

        oSetting = CUtility.ReadData(oDocument)
        Dim SymbolPosition As String = "LEFT"

        Dim ExcludedAttName As String = String.Empty

        For Each SymbolID As ObjectId In SymbolIDColl
            CreateDesignNoteSymbol(SymbolID)
        Next

    End Sub

    ''' <summary>
    ''' Finds the first binary chunk of the block's HyDrawDesignNotes extended data, reads the
    ''' symbol handle stored in its XML, and opens that symbol. It then shows the note editor and
    ''' saves the note back to the symbol. If the block has no such extended data, only the cleanup
    ''' at the end runs.
    ''' </summary>
    Public Sub OpenAndEditDesignNote(ByVal ent As BlockReference)
        Dim sXML As String
        Dim oSymbolproperty As New ObvaRia.SymbolProperty(oDocument)
        ' Places the editor in screen coordinates, 5 pixels below the mouse cursor.
        Dim Position As Point = New Point(Control.MousePosition.X, Control.MousePosition.Y + 5)
        Dim xData As ResultBuffer = ent.GetXDataForApplication("HyDrawDesignNotes")
        If Not xData Is Nothing Then
            Dim acEnt As Entity = Nothing
            Dim v As TypedValue
            For Each v In xData
                Try
                    Dim bufSizes As Integer
                    ' Code 1004 is the extended-data binary chunk, which holds the note's XML as
                    ' bytes.
                    If v.TypeCode = 1004 Then
                        Dim oBytes As Byte() = v.Value
                        Dim str As String
                        str = ByteArrayToStr(oBytes)

                        Dim xDoc As XDocument
                        xDoc = XDocument.Parse(str)

                        ' The first SymbolID element holds the symbol's handle as a decimal
                        ' number, for example "12345", which becomes Handle(12345). A missing
                        ' element or text that is not a number throws, and the outer Catch then
                        ' moves on to the next value.
                        Dim strSymbolID As String = xDoc.Descendants("SymbolID")(0).Value
                        ' The first argument False means no ID is created if the handle is not in
                        ' the drawing.
                        Dim objId As ObjectId = oDocument.Database.GetObjectId(False, New Handle(CLng(strSymbolID)), bufSizes)
                        'Open each object requested
                        Using trans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
                            Try
                                ' If the open fails, acEnt stays Nothing and is still passed to
                                ' ReadDesignNote below.
                                acEnt = trans.GetObject(objId, OpenMode.ForRead)
                                trans.Commit()
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                trans.Abort()
                            End Try
                        End Using

                        sXML = oSymbolproperty.ReadDesignNote(acEnt)
                        If Not sXML.Trim Is String.Empty Then
                            HyDrawCAD_PropertyManager.EditDesignNote.SetResourceManager(oResManager)
                            Dim oEditDesignNote As New HyDrawCAD_PropertyManager.EditDesignNote
                            oEditDesignNote.EditNote(sXML, oDocument, Position)
                            ' Writes sXML back to the same symbol after the editor returns.
                            oSymbolproperty.SaveDesignNote(acEnt.ObjectId, sXML)
                            oEditDesignNote = Nothing
                        End If
                        oSymbolproperty = Nothing
                        ' Only the first binary chunk that gets this far is used, whether or not
                        ' it held a note.
                        Exit For
                    End If
                Catch ex As System.Exception

                End Try
            Next
        End If
        oSymbolproperty = Nothing
        ' Disposes the block reference the caller passed in, so the caller must not use it after
        ' this call.
        CType(ent, IDisposable).Dispose()
        ' Clears the pickfirst object stored by the idle handler, so a later double-click does not
        ' reuse it.
        ImpliedSelectedObjIDs = Nothing

    End Sub

    ''' <summary>
    ''' The command of the block double-click macro: reads the pickfirst block as the idle handler
    ''' does (or keeps the one it stored) and opens its note for editing.
    ''' </summary>
    <CommandMethod("OpenDesignnote", CommandFlags.UsePickSet)>
    Public Sub OpenDesignnote()
        onEnteringQuiescentState(oDocument, EventArgs.Empty)
        If ImpliedSelectedObjIDs.IsNull Then Return
        Using trans As Transaction = oDocument.Database.TransactionManager.StartTransaction()
            OpenAndEditDesignNote(CType(trans.GetObject(ImpliedSelectedObjIDs, OpenMode.ForRead), BlockReference))
            trans.Commit()
        End Using
    End Sub

    <CommandMethod("ChangeMacroCUI")>
    Public Shared Sub ChangeMacroCUI()
        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oEditor As Editor = oDoc.Editor
        Dim CuixPath As String

        ' MENUNAME gives the main customization file's path without its extension, so ".cuix" is
        ' appended.
        CuixPath = DirectCast(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("MENUNAME"), String)
        CuixPath += ".cuix"

        Dim oCustomization As New Autodesk.AutoCAD.Customization.CustomizationSection(CuixPath)
        Dim dbC As Autodesk.AutoCAD.Customization.DoubleClickAction = Nothing

        ' Only the first double-click action named "Block" is changed. If there is none, the file
        ' is left as it is.
        For Each dc As Autodesk.AutoCAD.Customization.DoubleClickAction In oCustomization.MenuGroup.DoubleClickActions
            If dc.Name.Equals("Block") Then
                dbC = dc
                Exit For
            End If
        Next
        If Not dbC Is Nothing Then
            ' The DIESEL macro runs the Properties command when BLOCKEDITLOCK is above zero, and
            ' runs OpenDesignnote otherwise. Each branch starts with ^C^C to cancel any running
            ' command.
            dbC.DoubleClickCmd.MenuMacroReference.macro.Command = "$M=$(if,$(and,$(>,$(getvar,blockeditlock),0)),^C^C_properties,^C^C_OpenDesignnote)"
            If oCustomization.IsModified Then
                oCustomization.Save()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Decodes the bytes as UTF-8. An empty array gives an empty string.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim oEncoding As New System.Text.UTF8Encoding
        ByteArrayToStr = oEncoding.GetString(dBytes)
    End Function

    ''' <summary>
    ''' Returns Nothing only when AutoCAD raises a runtime error while opening the object. Other
    ''' exceptions pass up to the caller.
    ''' </summary>
    Private Function GetEntityFromHandle(ByVal SymbolID As ObjectId) As Entity

        Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim oDB As Database = oDoc.Database
        Using trans As Transaction = oDB.TransactionManager.StartTransaction()
            Try
                Dim oEntity As Entity = CType(trans.GetObject(SymbolID, OpenMode.ForRead), Entity)
                trans.Commit()
                Return oEntity
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                trans.Abort()
            End Try
        End Using

        Return Nothing

    End Function

    ''' <summary>
    ''' Adds the port block's handle as extended data on the ITEM# attribute definition of the
    ''' block's definition, not on the reference. Any exception is swallowed, and the uncommitted
    ''' transaction is rolled back when the Using block disposes it.
    ''' </summary>
    Private Sub CreateDesignNoteSymbol(ByVal PortBlockObjID As ObjectId)
        Dim PortNumTag As String = "ITEM#"
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

        Using trans As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim PortBlockRef As BlockReference = CType(trans.GetObject(PortBlockObjID, OpenMode.ForRead), BlockReference)
                Dim blkDef As BlockTableRecord = CType(trans.GetObject(PortBlockRef.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)
                Dim regAppTbl As RegAppTable
                Dim atrbDef As AttributeDefinition = Nothing
                Dim oResultBuff As New ResultBuffer
                ' On success this sets atrbDef to the matching definition, which is still open for
                ' read.
                If AtrbDefinitionExist(atrbDef, PortNumTag, blkDef, trans) Then
                    regAppTbl = CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
                    ' The application name must be registered in the drawing before extended data
                    ' that uses it can be attached.
                    If Not regAppTbl.Has("HyDrawDesignNotesIcons") Then
                        Dim addRegAppTblRec As New RegAppTableRecord()
                        addRegAppTblRec.Name = "HyDrawDesignNotesIcons"
                        regAppTbl.Add(addRegAppTblRec)
                        trans.AddNewlyCreatedDBObject(addRegAppTblRec, True)
                    End If

                    oResultBuff.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "HyDrawDesignNotesIcons"))
                    oResultBuff.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, PortBlockRef.Handle.Value.ToString()))
                    ' AtrbDefinitionExist opened the definition for read, so it must be upgraded
                    ' before XData is written.
                    atrbDef.UpgradeOpen()
                    atrbDef.XData = oResultBuff
                End If

                trans.Commit()
            Catch ex As System.Exception
            End Try

        End Using
    End Sub

    <CommandMethod("RegisterDCA")>
    Public Shared Sub RegisterDoubleClickActionMethod()
        Dim cuiFilename As String
        cuiFilename = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("MENUNAME") + ".cuix"
        Dim cs As New Autodesk.AutoCAD.Customization.CustomizationSection(cuiFilename)
        Dim n As Integer = 0
        Dim dcaOld As Autodesk.AutoCAD.Customization.DoubleClickAction = Nothing
        Try
            ' Walks from the end so that removing an item does not shift the indexes still to be
            ' checked.
            For i As Integer = (cs.MenuGroup.DoubleClickActions.Count - 1) To 0 Step -1
                If cs.MenuGroup.DoubleClickActions.Item(i).Name.Equals("DesignNoteClick") Or
                    cs.MenuGroup.DoubleClickActions.Item(i).Name.Equals("DesignNoteClick1") Then
                    cs.MenuGroup.DoubleClickActions.Remove(i)
                End If
            Next
        Catch
        End Try

        n = 0
        Dim cmo As Autodesk.AutoCAD.Customization.MacroGroup = Nothing
        Try
            For i As Integer = (cs.MenuGroup.MacroGroups.Count - 1) To 0 Step -1
                ' Removes groups under any of the three older names, so that running the command
                ' again leaves only the group created below.
                If cs.MenuGroup.MacroGroups.Item(i).Name.Equals("DesignNoteGroup") Or
                    cs.MenuGroup.MacroGroups.Item(i).Name.Equals("DesignNoteGroup1") Or
                    cs.MenuGroup.MacroGroups.Item(i).Name.Equals("DesignNoteGrroup1") Then
                    cs.MenuGroup.MacroGroups.Remove(i)
                End If
            Next
        Catch
        End Try
        If cmo Is Nothing Then
            ' The index -1 argument is passed when creating the new action, which targets block
            ' references (BLOCKREF) in the main menu group.
            Dim dca As New Autodesk.AutoCAD.Customization.DoubleClickAction(cs.MenuGroup, "DesignNoteClick1", -1)
            dca.Description = "Design Note Customization"
            dca.ElementID = "EID_OpenDesignnote1"
            dca.DxfName = "BLOCKREF"
            Dim dcc As New Autodesk.AutoCAD.Customization.DoubleClickCmd(dca)
            Dim mm As Autodesk.AutoCAD.Customization.MenuMacro

            Dim oMacroGroup As New Autodesk.AutoCAD.Customization.MacroGroup("DesignNoteGroup1", cs.MenuGroup)

            ' The trailing space in the macro acts as Enter, and ^C^C cancels any active command
            ' first.
            mm = oMacroGroup.CreateMenuMacro("Design note", "^C^C_OpenDesignnote ", "ID_OpenDesignnote")
            ' Links the double-click command to the macro through the macro's element ID.
            dcc.MacroID = mm.ElementID
            dca.DoubleClickCmd = dcc

            If cs.IsModified Then cs.Save()
        End If
    End Sub

    ''' <summary>
    ''' Walks every entity in the block definition and compares tags without regard to case, so
    ''' "item#" matches "ITEM#". The first match sets atrbDef and returns True. If nothing matches,
    ''' atrbDef ends as Nothing, even though it briefly held other attribute definitions during the
    ''' search.
    ''' </summary>
    Function AtrbDefinitionExist(ByRef atrbDef As AttributeDefinition,
                                 ByVal TagName As String, ByVal blkDef As BlockTableRecord,
                                 ByVal acTrans As Transaction) As Boolean
        Dim blkEnum As BlockTableRecordEnumerator = blkDef.GetEnumerator()

        While blkEnum.MoveNext()
            Dim dbObj As DBObject = acTrans.GetObject(blkEnum.Current, OpenMode.ForRead)

            If TypeOf (dbObj) Is AttributeDefinition Then
                atrbDef = CType(dbObj, AttributeDefinition)
                If atrbDef.Tag.ToUpperInvariant() = TagName.ToUpperInvariant() Then
                    Return True
                End If
            End If
        End While
        atrbDef = Nothing
        Return False
    End Function

    Public Sub New()
        Try
            oResManager = New ResManager

            ' The handler is attached only when a document is open. It is attached to that
            ' document's editor alone.
            If Not (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing) Then
                oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                AddHandler oDocument.Editor.EnteringQuiescentState, AddressOf onEnteringQuiescentState
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    Private Sub onEnteringQuiescentState(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The user may have switched drawings, so the active document is read again on every
            ' idle event.
            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim selectset As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = oDocument.Editor.SelectImplied()
            If selectset.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                Dim sset As Autodesk.AutoCAD.EditorInput.SelectionSet = selectset.Value
                Try
                    ' Only a selection of exactly one object is recorded. Selecting several
                    ' objects leaves the previous value in place.
                    If sset.Count = 1 Then
                        ImpliedSelectedObjIDs = sset(0).ObjectId
                    End If
                Catch
                End Try
            End If
        Catch
        End Try
    End Sub

End Class

''' <summary>
''' Shared state: the idle handler writes the pickfirst object here, and OpenAndEditDesignNote
''' resets it.
''' </summary>
Public Module ImpliedSelection
    Public ImpliedSelectedObjIDs As ObjectId
    Public oPosition As Point3d
End Module
End Namespace
