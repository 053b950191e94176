Imports VestLocalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Internal
Imports TalvaBex


Public Class FDisplayFormat_Library


#Region "Declarations"
    ''' <summary>
    ''' Component type whose display properties are listed; GetApplicationAndComponentType sets it
    ''' from the ribbon, and LoadDisplayProperty reads it to choose the data source.
    ''' </summary>
    Public CompType As String
    Public oApplication As String
    ''' <summary>
    ''' Passed to GetComponentDisplayProperties. DisplayPropertyLoaded sets it to 1, 2 or 3 from the
    ''' application name, and it keeps its earlier value when that name matches none of the three.
    ''' </summary>
    Public AppID As Integer = 1
    Public oHydSettings As HyDrawCAD2024_Utility.Settings

    Private dataComponent As TalvaBex.ComponentData

    ''' <summary>
    ''' Single shared form handed out by GetInstance and cleared in FormClosed, so at most one
    ''' dialog is referenced at a time.
    ''' </summary>
    Friend Shared myInstance As FDisplayFormat_Library

    Private CompInSettings As String = My.Settings.ComponentType
    Private ItemInSettings As Integer = My.Settings.ItemType

    ''' <summary>
    ''' Filled by LoadDisplayProperty. Column 1 holds the internal property name and column 2 the
    ''' display name. DisplayPropertyLoaded must run before the form loads, because the Load handler
    ''' reads this table.
    ''' </summary>
    Private oDisplayPropTable As DataTable = Nothing

    ''' <summary>
    ''' Shared by every instance; SetResource replaces it for all of them at once.
    ''' </summary>
    Private Shared ResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' Together with CompFromLibrary, this is the key GetInstance compares to decide whether the
    ''' existing form can be reused.
    ''' </summary>
    Private ItmtypeFromLib As ItemCheckedEnum = ItemCheckedEnum.None
    Private CompFromLibrary As String

    ''' <summary>
    ''' Drawing that was active when the form was built. AddDisplay_Click acts only while this same
    ''' drawing is still active.
    ''' </summary>
    Private WithEvents acDoc As Document

    ''' <summary>
    ''' Set when the active drawing's file name matches the name stored in the drawing's AddEditType
    ''' record.
    ''' </summary>
    Private IsOpenForEdit As Boolean = False

#End Region

#Region "Form and Controls Events"

    'Form_Modified_Load event- to Initialize the form.
    Private Sub Modified_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Fills the list from oDisplayPropTable, which DisplayPropertyLoaded must already have
        ' loaded.
        PopulateDataGird()

    End Sub

#End Region

#Region "Custom Methods"


    ''' <summary>
    ''' Callers run this before showing the form. It returns False, after telling the user why, when
    ''' the chosen type has no display properties, so the empty dialog is never shown.
    ''' </summary>
    Public Function DisplayPropertyLoaded() As Boolean
        Dim ac As DataTable
        Try
            ' Keeps only the last path segment, e.g. "C:\lib\PUMP.dwg" gives "PUMP.dwg". The
            ' comparison below is case-sensitive.
            Dim oActiveDoc As String() = Application.DocumentManager.MdiActiveDocument.Name.Split("\".ToCharArray())
            ' GetFileName returns an empty string when the record is missing, and the drawing name
            ' is then compared against ".dwg" alone.
            If oActiveDoc(oActiveDoc.Length - 1).Equals(GetFileName & ".dwg") Then
                IsOpenForEdit = True
            Else
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try


        ac = Nothing


        If dataComponent IsNot Nothing Then
            dataComponent.Dispose()
        End If
        dataComponent = New TalvaBex.ComponentData()

        GetApplicationAndComponentType()
        ' The comparison ignores case, so "hydraulic" and "HYDRAULIC" both give 1.
        If oApplication.ToUpperInvariant() = "Hydraulic".ToUpperInvariant() Then
            AppID = 1
        ElseIf oApplication.ToUpperInvariant() = "Pneumatic".ToUpperInvariant() Then
            AppID = 2
        ElseIf oApplication.ToUpperInvariant() = "Electrical".ToUpperInvariant() Then
            AppID = 3
        End If

        ' Must follow the two steps above, because it reads both CompType and AppID.
        LoadDisplayProperty()


        If oDisplayPropTable Is Nothing OrElse oDisplayPropTable.Rows.Count = 0 Then
            ' Only the wording differs: subsystems and components get separate localized messages,
            ' each followed by CompType.
            If ItmtypeFromLib = ItemCheckedEnum.SubSystems Then
                MsgBox(ResManager.GetString("NoDisplayFormatFoundForSubsystemType") & " " & CompType, , ResManager.GetString("AddNewDisplayFormat"))
            Else
                MsgBox(ResManager.GetString("NoDisplayFormatFoundForComponentType") & " " & CompType, , ResManager.GetString("AddNewDisplayFormat"))
            End If

            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Reads the application and component-type combo boxes of the ribbon panel "ID_Type". Only
    ''' AutoCAD runtime exceptions are caught, and they leave both fields unchanged.
    ''' </summary>
    Public Sub GetApplicationAndComponentType()
        Try
            Dim RibbonControl As Autodesk.Windows.RibbonControl = Autodesk.Windows.ComponentManager.Ribbon
            Dim AdskTab As Autodesk.Windows.RibbonTab

            ' The culture name decides which tab ID is searched: one for "en-US" and the other for
            ' every other culture.
            If ResManager.GetCurrentCulture.ToString = "en-US" Then
                AdskTab = RibbonControl.FindTab("HYDRAWCAD.RBNU_240_62CB5")
            Else
                AdskTab = RibbonControl.FindTab("HYDRAWCAD.RBNU_240_7B877")
            End If

            Dim RibbonPanel As Autodesk.Windows.RibbonPanel

            RibbonPanel = AdskTab.FindPanel("ID_Type")
            Dim comboApp As Autodesk.Windows.RibbonCombo
            Dim comboCompType As Autodesk.Windows.RibbonCombo
            comboApp = CType(RibbonPanel.FindItem("ID_Application"), Autodesk.Windows.RibbonCombo)
            comboCompType = CType(RibbonPanel.FindItem("ID_ComponentType"), Autodesk.Windows.RibbonCombo)
            oApplication = comboApp.Current.Text
            ' When the panel is hidden, the type falls back to "PORT", which LoadDisplayProperty
            ' serves from the external port data instead of component data.
            If RibbonPanel.IsVisible Then
                CompType = comboCompType.Current.text
            Else
                CompType = "PORT"
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns the fourth value (index 3) of the drawing's AddEditType record, or an empty string
    ''' when the drawing has no such record.
    ''' </summary>
    Public Function GetLibraryModeInEdit() As String
        Try
            Dim ReturnValue As String = ""
            Dim buffer As ResultBuffer = ReadDocumentXData(Application.DocumentManager.MdiActiveDocument, "AddEditType")
            If buffer IsNot Nothing Then
                ReturnValue = buffer.AsArray()(3).Value
            End If
            Return ReturnValue
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns the first value with type code 1000 in the AddEditType record. For a record holding
    ''' (70, 1), (1000, "PUMP"), the result is "PUMP"; with no record or no such value, it is empty.
    ''' </summary>
    Public Function GetFileName() As String
        Try
            Dim filename As String = String.Empty
            Dim Resultbuffer As ResultBuffer = ReadDocumentXData(Application.DocumentManager.MdiActiveDocument, "AddEditType")
            If Resultbuffer IsNot Nothing Then
                For Each TypedValue As TypedValue In Resultbuffer
                    If TypedValue.TypeCode = 1000 Then
                        filename = TypedValue.Value
                        Return filename
                    End If
                Next
            End If
            Return filename
        Catch ex As System.Exception

        End Try
    End Function

    ''' <summary>
    ''' The record lives in the extension dictionary of the named objects dictionary. The result is
    ''' Nothing when that dictionary is absent, the entry is missing, or any exception occurs, in
    ''' which case the transaction is aborted.
    ''' </summary>
    Private Shared Function ReadDocumentXData(Doc As Document, XRecordName As String) As ResultBuffer
        Dim ReturnValue As ResultBuffer = Nothing
        Using acTrans As Transaction = Doc.TransactionManager.StartTransaction
            Try
                ' Open the Named Objects Dictionary for read
                Dim NOD As DBDictionary = Doc.Database.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead)

                Dim DOC_XTD_ID As ObjectId
                DOC_XTD_ID = NOD.ExtensionDictionary()
                If Not DOC_XTD_ID.IsNull Then
                    Dim dctObj As DBDictionary
                    dctObj = DOC_XTD_ID.GetObject(OpenMode.ForRead)
                    ReturnValue = ReadDictionary(acTrans, dctObj, XRecordName)
                End If

                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
                Return Nothing
            End Try
        End Using
        Return ReturnValue
    End Function

    ''' <summary>
    ''' GetAt throws when no entry has this name, and the conversion to Xrecord throws for any other
    ''' object type. Both cases are caught, so the caller gets Nothing.
    ''' </summary>
    Private Shared Function ReadDictionary(acTrans As Transaction, DictionaryIn As DBDictionary, XRecordName As String) As ResultBuffer
        Dim ReturnValue As ResultBuffer = Nothing
        Try
            Dim dbobj As DBObject = DictionaryIn.GetAt(XRecordName).GetObject(OpenMode.ForRead)
            Dim KeyRec As Xrecord = dbobj
            ReturnValue = KeyRec.Data
        Catch ex As System.Exception

        End Try
        Return ReturnValue
    End Function

    Private Function LoadApplicationType() As Integer
    End Function

    Public Shared Sub SetResource(oresmanager As VestLocalization.ResManager)
        ResManager = oresmanager
    End Sub

    ''' <summary>
    ''' Reuses the shared form only when both the item type and the component type match. For
    ''' example, two calls with "VALVE" return the same form, and a later call with "PUMP" builds a
    ''' new one and stores it in myInstance.
    ''' </summary>
    Friend Shared Function GetInstance(ByVal comTyp As String, ByVal ItemType As ItemCheckedEnum) As FDisplayFormat_Library
        If myInstance Is Nothing Then
            myInstance = New FDisplayFormat_Library(comTyp, ItemType)
            Return myInstance
        Else

            If (myInstance.ItmtypeFromLib = ItemType) And (myInstance.CompFromLibrary = comTyp) Then
                Return myInstance
            Else
                myInstance.Close()
                myInstance = New FDisplayFormat_Library(comTyp, ItemType)
                Return myInstance
            End If

        End If
    End Function

    Public Sub New(ByVal compTyp As String, ByVal ItemType As ItemCheckedEnum)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ItmtypeFromLib = ItemType
        CompFromLibrary = compTyp
        acDoc = Application.DocumentManager.MdiActiveDocument
        ' Loaded here once, and read again on every Add so that the current text size is used.
        oHydSettings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
        ResManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub


    ''' <summary>
    ''' "PORT" is matched without regard to case. An empty CompType leaves oDisplayPropTable as it
    ''' was.
    ''' </summary>
    Private Sub LoadDisplayProperty()

        If CompType <> "" Then

            Try

                If CompType.ToUpperInvariant() = "PORT" Then
                    Dim dataPort As New TalvaBex.ExternalPortData()
                    oDisplayPropTable = dataPort.GetDisplayProperties()
                    dataPort.Dispose()
                    dataPort = Nothing
                Else
                    Dim objCompData As New TalvaBex.ComponentData()
                    oDisplayPropTable = objCompData.GetComponentDisplayProperties(CompType, AppID)
                    objCompData.Dispose()
                    objCompData = Nothing
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Adds the display names from column 2 in table order, skipping duplicates, so two rows with
    ''' the same display name give a single list entry.
    ''' </summary>
    Private Sub PopulateDataGird()
        For ind As Integer = 0 To oDisplayPropTable.Rows.Count - 1 Step 1
            If Not DisplayFormatList.Items.Contains(oDisplayPropTable.Rows(ind)(2)) Then
                DisplayFormatList.Items.Add(oDisplayPropTable.Rows(ind)(2))
            End If

        Next

    End Sub

    ''' <summary>
    ''' Compares localized strings. When none of the three names matches, the Integer default of 0
    ''' is returned.
    ''' </summary>
    Private Function GetAppID(ByVal AppType As String) As Integer
        Dim AppId As Integer
        If ResManager.GetString("Hydraulic") = ResManager.GetString(AppType) Then
            AppId = 1
        ElseIf ResManager.GetString("Pneumatic") = ResManager.GetString(AppType) Then
            AppId = 2
        ElseIf ResManager.GetString("Electrical") = ResManager.GetString(AppType) Then
            AppId = 3
        End If
        Return AppId
    End Function

    Private Sub AddDisplay_Click(sender As Object, e As EventArgs) Handles AddDisplay.Click

        ' Refuses to draw into another drawing: the insertion is allowed only while the captured
        ' document is still the active one.
        If Not acDoc Is Nothing Then
            If Application.DocumentManager.MdiActiveDocument <> acDoc Then Return
        Else
            Return
        End If

        If Application.DocumentManager.MdiActiveDocument Is Nothing Then Return
        If acDoc Is Nothing Then Return

        oHydSettings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)

        Dim target_text_size As Double = oHydSettings.DisplayTextSize


        ' The Add button stays disabled until an item is selected, so SelectedItem is set here.
        Dim oInternalName As String = GetInternalName(DisplayFormatList.SelectedItem)
        ' The visible text is the display name in angle brackets. AddDisplayTextShape then appends
        ' the units: "Pressure {bar}" becomes "<Pressure {bar}> bar".
        Dim oText As String = "<" & DisplayFormatList.SelectedItem & ">"


        AddDisplayTextShape(DisplayFormatList.SelectedItem, oInternalName, oText, target_text_size, True)

        ' Clearing and restoring the index raises SelectedIndexChanged twice. The handler ignores
        ' the cleared state and enables Add again on the restored one.
        Dim oindex As Integer = DisplayFormatList.SelectedIndex
        DisplayFormatList.SelectedIndex = -1
        DisplayFormatList.SelectedIndex = oindex

        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Linear search for the first row whose display name (column 2) matches. It returns that row's
    ''' internal name (column 1), or an empty string when nothing matches.
    ''' </summary>
    Private Function GetInternalName(ByVal DisplayName As String) As String
        For ind As Integer = 0 To oDisplayPropTable.Rows.Count - 1 Step 1

            If oDisplayPropTable.Rows(ind)(2) = DisplayName Then
                Return oDisplayPropTable.Rows(ind)(1)
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Hides the form while the user picks a point and answers the rotation prompt, then writes one
    ''' attribute definition into model space. The form is shown again in Finally on every path,
    ''' including cancel.
    ''' </summary>
    Public Sub AddDisplayTextShape(ByVal PropDisplayName As String, ByVal PropInternalName As String, ByVal oText As String, ByVal TextHeight As Double, ByVal Visible As Boolean)

        acDoc.Window.Focus()
        ' The form runs outside a command, so the drawing must be locked before its database is
        ' changed.
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Try
            Me.Hide()

            Dim acDocEditor As Editor = acDoc.Editor
            Dim acPPo As PromptPointOptions = New PromptPointOptions(vbLf & ResManager.GetString("SpecifyInsertionPoint"))

            Dim acPPr As PromptPointResult = Application.DocumentManager.MdiActiveDocument.Editor.GetPoint(acPPo)

            Dim ocellcenterPoint As Point3d
            ' Only OK and Cancel are handled. Any other status goes on with the default Point3d,
            ' the origin.
            If acPPr.Status = PromptStatus.OK Then
                ocellcenterPoint = acPPr.Value
                Autodesk.AutoCAD.Internal.Utils.PostCommandPrompt()
            End If
            If acPPr.Status = PromptStatus.Cancel Then
                Return
            End If
            ' Degrees: 90 for left, -90 for right, 0 otherwise.
            Dim RotationAngle As Double = RotateProp(acDocEditor)
            If Double.IsNaN(RotationAngle) Then
                Return
            End If

            Dim acBlkTbl As BlockTable
            acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

            ' Open the Block table record Model space for write
            Dim acBlkTblRec As BlockTableRecord

            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim AttDefisCreated As Boolean = False
            Dim DefWithProposedTag As AttributeDefinition = Nothing
            ' Looks for an existing definition tagged "ITEM#". When one is found,
            ' DefWithProposedTag holds it and the second branch copies its properties; otherwise a
            ' fresh definition is built here.
            If Not AtrbDefinitionExist(DefWithProposedTag, "ITEM#", acBlkTblRec, acTrans) Then
                DefWithProposedTag = New AttributeDefinition()

                ' Stored in radians, so 90 degrees becomes π/2. The XData call converts it back to
                ' 90.
                DefWithProposedTag.Rotation = (RotationAngle * Math.PI / 180)

                ' The handle value, converted to text, becomes the registered application name
                ' under which the rotation in degrees is stored.
                updatedisplayPropertyXdata((180 / Math.PI) * DefWithProposedTag.Rotation, acTrans, DefWithProposedTag, DefWithProposedTag.Handle.Value)


                DefWithProposedTag.Tag = PropInternalName.ToUpper()
                DefWithProposedTag.Visible = True

                DefWithProposedTag.TextString = (oText & " " & GetUnitsString(PropDisplayName)).Trim()

                DefWithProposedTag.Justify = AttachmentPoint.BaseLeft
                DefWithProposedTag.Position = ocellcenterPoint


                DefWithProposedTag.Height = TextHeight

                DefWithProposedTag.LayerId = Me.GetLayer(acDoc, acTrans, "ISO_TEX_DES")

                ' A preset attribute takes its default value on block insertion, without
                ' prompting.
                DefWithProposedTag.Preset = True
                DefWithProposedTag.TextStyleId = PriorityTextStyle()
                acBlkTblRec.AppendEntity(DefWithProposedTag)
                acTrans.AddNewlyCreatedDBObject(DefWithProposedTag, True)
                ' Set after appending, because the entity's Database property is available only
                ' once it belongs to a database.
                DefWithProposedTag.Color = DefWithProposedTag.Database.Cecolor

                AttDefisCreated = True
            End If
            ' Reached only when an "ITEM#" definition exists. The new definition starts as a copy
            ' of it and is then given its own tag, prompt, text, rotation and placement.
            If AttDefisCreated = False Then
                Dim AttributeDefinition As New AttributeDefinition()

                AttributeDefinition.CopyFrom(DefWithProposedTag)

                AttributeDefinition.Rotation = RotationAngle * Math.PI / 180

                updatedisplayPropertyXdata((180 / Math.PI) * AttributeDefinition.Rotation, acTrans, AttributeDefinition, AttributeDefinition.Handle.Value)

                AttributeDefinition.Tag = PropInternalName.ToUpper()

                AttributeDefinition.Prompt = PropInternalName.ToUpper()

                AttributeDefinition.Visible = True
                AttributeDefinition.TextString = (oText & " " & GetUnitsString(PropDisplayName)).Trim()

                ' Anything this applies is overridden by the properties set after it:
                ' justification, position, height, layer, colour and style.
                AttributeDefinition.SetDatabaseDefaults()
                AttributeDefinition.Justify = AttachmentPoint.BaseLeft

                AttributeDefinition.Prompt = PropInternalName.ToUpper()

                AttributeDefinition.Position = ocellcenterPoint
                AttributeDefinition.Preset = True
                AttributeDefinition.Height = TextHeight

                AttributeDefinition.LayerId = Me.GetLayer(acDoc, acTrans, "ISO_TEX_DES")
                ' DefWithProposedTag is the existing definition here, so the drawing's current
                ' colour is read through its database.
                AttributeDefinition.Color = DefWithProposedTag.Database.Cecolor

                AttributeDefinition.TextStyleId = PriorityTextStyle()

                acBlkTblRec.AppendEntity(AttributeDefinition)
                acTrans.AddNewlyCreatedDBObject(AttributeDefinition, True)
            End If

            ' Committing is what keeps the new definition. Without the commit, disposing the
            ' transaction in Finally rolls it back.
            acBlkTblRec.DowngradeOpen()
            acTrans.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are handled here. Either way, Finally disposes the
            ' transaction, which discards uncommitted changes.
            acTrans.Abort()
        Finally
            ' Releases the lock and refreshes the screen, then re-shows the form that was hidden
            ' for the point pick.
            acDocLock.Dispose()
            acDoc.Editor.UpdateScreen()
            acTrans.Dispose()
            If Not Me.Visible Then
                MyBase.Show()
            End If
        End Try

        ' Restores the command line prompt after the point and keyword prompts.
        Autodesk.AutoCAD.Internal.Utils.PostCommandPrompt()

    End Sub

    ''' <summary>
    ''' Returns the first of ISO_TEX_DEC, ISO_TEX_POS and STANDARD that exists, using its own
    ''' transaction and lock nested inside the caller's. If none exists, ObjectId.Null is returned.
    ''' </summary>
    Function PriorityTextStyle() As ObjectId
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim tr As Transaction = db.TransactionManager.StartTransaction()
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            Dim tst As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForRead)

            '
            ' Return the first of the preferred text styles present in the Text Style Table.
            '
            Dim preferredTextStyles() As String = {"ISO_TEX_DEC", "ISO_TEX_POS", "STANDARD"}
            For Each preferredTextStyle As String In preferredTextStyles
                If tst.Has(preferredTextStyle) Then
                    ' Returning here skips Commit. Finally disposes the transaction, which loses
                    ' nothing because the table was only read.
                    Return tst.Item(preferredTextStyle)
                End If
            Next

            ' Commit the transaction if everything worked out
            tr.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' If there was an error, set the text style to Standard
            Dim ts As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForRead)

            ' Falls back to STANDARD when reading the table throws an AutoCAD runtime exception.
            Dim textStyleToUse As ObjectId = ts.Item("STANDARD")

            ' Abort the transaction, otherwise changes made before the exception are committed
            tr.Abort()

            Return textStyleToUse
        Finally
            ' Dispose the transaction, which will roll back any open transactions
            tr.Dispose()
            acDocLock.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Scans every entity in the block record and compares tags without regard to case. On a match
    ''' it returns True with atrbDef set to that definition; otherwise atrbDef ends as Nothing.
    ''' </summary>
    Public Function AtrbDefinitionExist(ByRef atrbDef As AttributeDefinition, ByVal TagName As String, ByVal blkDef As BlockTableRecord, ByVal acTrans As Transaction) As Boolean
        For Each id As ObjectId In blkDef
            Dim dbObj As DBObject
            dbObj = acTrans.GetObject(id, OpenMode.ForRead)
            Dim attdef As AttributeDefinition = TryCast(dbObj, AttributeDefinition)
            If attdef IsNot Nothing Then
                atrbDef = attdef
                If attdef.Tag.ToUpperInvariant() = TagName.ToUpperInvariant() Then
                    Return True
                End If
            End If
        Next
        atrbDef = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Writes an application name (code 1001) and a real number (code 1040) holding the angle in
    ''' degrees. The name must be registered first, or the drawing rejects the XData.
    ''' </summary>
    Private Sub updatedisplayPropertyXdata(ByVal RotationAngleINDegree As Double, ByVal actrans As Transaction, ByVal Attdef As AttributeDefinition, ByVal PropertyName As String)


        Dim oResbuffer As New ResultBuffer
        oResbuffer.Add(New TypedValue(1001, PropertyName))
        oResbuffer.Add(New TypedValue(1040, RotationAngleINDegree))

        RegisterXData(actrans, oResbuffer)

        Attdef.XData = oResbuffer

    End Sub

    Private Sub RegisterXData(ByVal acTrans As Transaction, ByVal oResbuffer As ResultBuffer)
        Dim pTable As RegAppTable = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)
        ' The application name is taken from the first value of the buffer. A record is added only
        ' when the name is missing, so repeated names are registered once.
        If pTable.Has(oResbuffer.AsArray()(0).Value) = False Then
            Dim pTableRecord As New RegAppTableRecord
            pTableRecord.Name = oResbuffer.AsArray()(0).Value
            pTable.Add(pTableRecord)
            acTrans.AddNewlyCreatedDBObject(pTableRecord, True)
        End If
    End Sub


    ''' <summary>
    ''' Asks Yes or No, with No as the default. After Yes, a second prompt offers Left (90) or Right
    ''' (-90). No, or any unmatched answer, returns the Double default of 0.
    ''' </summary>
    Public Function RotateProp(ByVal ed As Editor) As Double
        Dim pro_akey As New PromptKeywordOptions(ResManager.GetString("RotateProperty"))
        pro_akey.Keywords.Add(ResManager.GetString("Yes"))
        pro_akey.Keywords.Add(ResManager.GetString("No"))
        pro_akey.Keywords.Default = ResManager.GetString("No")

        Dim prp_akey As PromptResult = ed.GetKeywords(pro_akey)
        If prp_akey.Status <> PromptStatus.OK Then
            Return Double.NaN
        End If

        If prp_akey.StringResult.Trim().ToUpperInvariant() = ResManager.GetString("Yes").ToUpperInvariant() Then
            'Direction
            Dim dir As New PromptKeywordOptions("")
            dir.Keywords.Add(ResManager.GetString("Left"))
            dir.Keywords.Add(ResManager.GetString("Right"))

            Dim dir_pre As PromptResult = ed.GetKeywords(dir)

            If dir_pre.StringResult.ToUpperInvariant() = ResManager.GetString("Left").ToUpperInvariant() Then
                Return 90.0
            End If
            If dir_pre.StringResult.ToUpperInvariant() = ResManager.GetString("Right").ToUpperInvariant() Then
                Return -90.0
            End If
        End If

    End Function

    ''' <summary>
    ''' Takes the text after the first "{" and removes closing braces, so "Flow {l/min}" gives
    ''' "l/min". A name without "{" gives an empty string.
    ''' </summary>
    Public Function GetUnitsString(ByVal DisplayName As String) As String
        If DisplayName.Contains("{") Then
            Dim tokens As String() = DisplayName.Split("{")
            Return tokens(1).Replace("}", String.Empty)

        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the layer when it already exists. Otherwise it creates the layer, upgrading the
    ''' table to write only in that case: ISO_TEX_POS gets RGB 0,255,255, ISO_TEX_DES gets yellow,
    ''' and any other name keeps the default colour.
    ''' </summary>
    Public Function GetLayer(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal LayerName As String) As ObjectId
        Dim acLyrTbl As LayerTable
        acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
        Dim LayerId As ObjectId
        If acLyrTbl.Has(LayerName) = False Then
            Dim acLyrTblRec As New LayerTableRecord()
            acLyrTblRec.Name = LayerName
            If LayerName = "ISO_TEX_POS" Then
                acLyrTblRec.Color = Autodesk.AutoCAD.Colors.Color.FromRgb(0, 255, 255)
            ElseIf LayerName = "ISO_TEX_DES" Then
                acLyrTblRec.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Yellow)
            End If
            acLyrTbl.UpgradeOpen()
            LayerId = acLyrTbl.Add(acLyrTblRec)
            acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)
            Return LayerId
        Else
            Return acLyrTbl(LayerName)
        End If


    End Function

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DisplayFormatList.SelectedIndexChanged
        If DisplayFormatList.SelectedItem Is Nothing Then Return
        ' Once an item is selected, Add stays enabled; nothing here disables it again.
        AddDisplay.Enabled = True
    End Sub

    Private Sub FDisplayFormat_Library_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Clearing the shared reference makes the next GetInstance call build a new form.
        If myInstance Is Me Then
            myInstance = Nothing
        End If
        If dataComponent IsNot Nothing Then
            dataComponent.Dispose()
            dataComponent = Nothing
        End If
        Me.Finalize()
        Autodesk.AutoCAD.Internal.Utils.PostCommandPrompt()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Scales by horizontal DPI over 96. At 144 DPI the factor is 1.5, so 10 becomes 15. A Nothing
    ''' control returns the value unchanged.
    ''' </summary>
    Public Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As Control) As Double
        Try
            If oControl IsNot Nothing Then
                Dim g As System.Drawing.Graphics = oControl.CreateGraphics()
                Dim sx As Double = g.DpiX / 96
                Dim ChangedValue As Double = Value * sx
                g.Dispose()
                Return ChangedValue
            Else
                Return Value
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Function

    Private Sub FDisplayFormat_Library_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Positions the form against the current screen once it is first displayed.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
#End Region
End Class
