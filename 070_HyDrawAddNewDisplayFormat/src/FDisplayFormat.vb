Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports System.Data.SqlClient
Imports Autodesk.AutoCAD.Runtime
Imports System.Text
Imports System.Xml
Imports HyDrawSystem.Utilities
Imports VestLocalization

''' <summary>
''' Runs a modal dialog over the selected schematic entities in which the drafter names a display
''' format and picks up to three model properties that all of them share. On load,
''' GetCommonProperties reads each entity's model properties into SymbolPropDict and intersects them
''' into ComProperties, which the property pickers list. On Add, GetSymbolText runs first for each
''' qualifying entity: it returns the text to draw and, as a side effect, fills xmlStr.
''' SaveDisplayProperties then appends that xmlStr to the entity's DisplayProperty Xrecord, so the
''' two calls must stay paired and in that order. Xrecord text is stored as UTF-8, split into
''' 127-byte binary chunks by GetBufferFromString and joined again by GetStrFromBuffer.
''' </summary>
Public Class FDisplayFormat
    ''' <summary>
    ''' Active document captured in Load; every transaction, settings read and unit lookup in this
    ''' form goes through it, so it is null until the Load event has run.
    ''' </summary>
    Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document
    ''' <summary>
    ''' Key of the extension-dictionary Xrecord that holds the display-format XML, also written as
    ''' the application name at the head of that Xrecord's buffer.
    ''' </summary>
    Private Const strDispProp As String = "DisplayProperty"
    Public Const strItemIDTag As String = "ITEM#"
    Private Const strDisplayText As String = "DisplayText"
    Private Const strRootElement As String = "HyDrawConnection"
    ''' <summary>
    ''' Section name passed when a property value is read out of the entity's XRecord text.
    ''' </summary>
    Private Const strModelData As String = "ModelData"
    ''' <summary>
    ''' Entities chosen before the dialog opened; both GetCommonProperties and BtnAdd_Click iterate
    ''' over it.
    ''' </summary>
    Dim SymbolIdCol As ObjectIdCollection
    Dim oSymbolProperty As ObvaRia.SymbolProperty
    Dim oConnectionProperty As HyDrawCAD_Connections.ConnectionProperties
    ''' <summary>
    ''' Converter used for dual-unit text; it is created at the end of Load, so GetSymbolText must
    ''' not run before Load completes.
    ''' </summary>
    Private mvardataHyDraw As TalvaBex.HyDrawGenData
    ''' <summary>
    ''' Properties shared by every selected entity, built by GetCommonProperties and handed to the
    ''' property picker dialogs.
    ''' </summary>
    Dim ComProperties As New HyDrawSystem.Properties
    ''' <summary>
    ''' XML of the DisplayProperty element for the entity last passed to GetSymbolText;
    ''' SaveDisplayProperties reads it, so it is valid only between those two calls for the same
    ''' entity.
    ''' </summary>
    Dim xmlStr As String
    Dim DisplayProp As DataTable = Nothing
    ''' <summary>
    ''' Shared localization source; it must be set through SetResource before any instance is
    ''' constructed, because the constructor uses it to translate the controls.
    ''' </summary>
    Shared resManager As VestLocalization.ResManager
    Dim oTransactionManager As Autodesk.AutoCAD.DatabaseServices.TransactionManager

    Public Shared Sub SetResource(ByVal oresmanager As VestLocalization.ResManager)
        resManager = oresmanager
    End Sub

    ''' <summary>
    ''' Stores the selection and translates the control captions and the title; the selection is
    ''' first read later, in Load.
    ''' </summary>
    Public Sub New(ByVal SymbolIds As ObjectIdCollection)
        InitializeComponent()
        Me.SymbolIdCol = SymbolIds
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub
    ''' <summary>
    ''' AutoCAD command that selects symbols, ports, envelopes and connection lines, taking the
    ''' active selection into account, and opens the dialog only when at least one entity was
    ''' picked.
    ''' </summary>
    <CommandMethod("AddDisplayFormat1")>
    Public Shared Sub AddNewDisplayFormat1()
        ' Without an active drawing there is nothing to select or write to.
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then
            Return
        End If
        Dim SymbolIds As New ObjectIdCollection()
        SymbolIds = HyDrawCAD_CommonFunction.CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, True, True, True, True, True, "")
        ' A null selection result ends the command without a dialog.
        If (SymbolIds Is Nothing) Then
            Return
        End If
        If SymbolIds.Count > 0 Then
            SetResource(New VestLocalization.ResManager)
            Dim oDialog As New FDisplayFormat(SymbolIds)
            ' ShowModalDialog hosts the form modally inside AutoCAD; all drawing changes happen in
            ' the Add handler before the form closes.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oDialog)
            oDialog = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Order matters here: acDoc must be set before the two helpers that take it are built, and
    ''' SymbolPropDict must exist before GetCommonProperties fills it and ComProperties.
    ''' </summary>
    Private Sub FDisplayProperty_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oSymbolProperty = New ObvaRia.SymbolProperty(acDoc)
        oConnectionProperty = New HyDrawCAD_Connections.ConnectionProperties(acDoc)
        SymbolPropDict = New Dictionary(Of ObjectId, HyDrawSystem.Properties)
        GetCommonProperties()
        mvardataHyDraw = New TalvaBex.HyDrawGenData

    End Sub
    ''' <summary>
    ''' Unpicked property boxes have a null Tag. Because VB copies ByRef property arguments back
    ''' after the call, the three Tag properties themselves become empty strings, so the later
    ''' concatenation and the category lookup receive text.
    ''' </summary>
    Private Sub InitializeTags(ByRef Tag1 As Object, ByRef Tag2 As Object, ByRef Tag3 As Object)
        If Tag1 Is Nothing Then Tag1 = ""
        If Tag2 Is Nothing Then Tag2 = ""
        If Tag3 Is Nothing Then Tag3 = ""
    End Sub
    ''' <summary>
    ''' Returns the drawn text for one entity and rebuilds xmlStr for the same format. Properties
    ''' are nested: property 2 is read only when property 1 is set, and property 3 only when
    ''' property 2 is set. Each piece is prefix, value, optional unit, suffix, and prefix and suffix
    ''' are dropped when the entity has no value. Example: value 12, prefix "L=", suffix ";", unit
    ''' shown with primary name "in" and no alternate name gives "L=12 in;". IsConnection selects
    ''' connection-line data instead of symbol or port data.
    ''' </summary>
    Public Function GetSymbolText(ByVal IsConnection As Boolean, ByVal oEntity As Entity) As String
        Dim strSymbolText As String = String.Empty
        Dim strUnitConvStr As String = String.Empty
        Dim strUnitConvpm As String = String.Empty
        Dim strUnitpm As String = String.Empty
        Dim strUnitConvStralt As String = String.Empty
        Dim strUnitConvpmalt As String = String.Empty
        Dim strUnitalt As String = String.Empty

        Dim ComponentType As String = String.Empty
        Dim oSetting As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
        xmlStr = String.Empty

        Dim oSettings1 As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
        ' Decides which branch runs below; the unit names themselves come from GetUnit, which
        ' reads the same drawing setting.
        Dim oDrawingUnit As HyDrawSystem.Utilities.EnumUnitType = oSettings1.DrawingUnit
        Dim ResBuf As ResultBuffer
        ' The entity's XRecord text is decoded once here and reused for every property value
        ' lookup below.
        ResBuf = oSymbolProperty.GetXRecordData(oEntity)
        Dim strXdata As String = GetStrFromBuffer(ResBuf)

        ' BtnAdd_Click refuses an empty name, so the opening tag is written in practice;
        ' InternalName comes from the Tag that BtnAdd_Click sets, for example "FlowRate" for "flow
        ' rate".
        If Not (TxtDisplayName.Text = "") Then
            xmlStr &= "<DisplayProperty"
            xmlStr &= " InternalName = """ & ReplaceSpecialCharatersInXmlString(CStr(TxtDisplayName.Tag)) & """"
            xmlStr &= " DisplayName = """ & ReplaceSpecialCharatersInXmlString(TxtDisplayName.Text) & """"
            ' Concatenating a Boolean yields the text "True".
            xmlStr &= " Visible = """ & True & """"
            xmlStr &= ">"
        End If

        Dim strPrimaryName As String = String.Empty
        Dim strAlternateName As String = String.Empty

        If Not IsConnection Then
            ' Only symbols carry a ComponentType; for connections it stays empty and is not
            ' consulted.
            ComponentType = oSymbolProperty.GetPropertyStoredInXData(oEntity, "ComponentType", False)
        End If

        Dim otherdata As Object

        ' otherdata is late bound: ports, other components and connection lines each use their own
        ' data class for unit categories. It lives only for this call and is disposed at the end.
        If Not IsConnection Then
            If ComponentType.ToUpperInvariant = "PORT" Then
                otherdata = New TalvaBex.ExternalPortData
            Else
                otherdata = New TalvaBex.ComponentData
            End If
        Else
            otherdata = New TalvaBex.ConnectionLineData
        End If

        InitializeTags(TxtProp1.Tag, TxtProp2.Tag, TxtProp3.Tag)

        ' Fetches the unit categories of all three chosen properties in one table keyed by
        ' InternalName.
        Dim DisplayProp As DataTable = otherdata.GetUnitCategorywithInternalNameForDisplayFormat(TxtProp1.Tag, TxtProp2.Tag, TxtProp3.Tag)
        If Not TxtProp1.Text = "" Then

            ' Empty when the entity has no value for the property. In that case the prefix, value,
            ' unit and suffix are all left out of the text, but the Property element is still
            ' written.
            Dim value As String = oSymbolProperty.GetPropertyValueFromInternalName(strXdata, CStr(TxtProp1.Tag), strModelData)
            xmlStr &= "<Property"
            xmlStr &= " DisplayName = """ & ReplaceSpecialCharatersInXmlString(TxtProp1.Text) & """"
            xmlStr &= " InternalName = """ & TxtProp1.Tag & """"
            If TxtProp1Prefix.Text = "" Then
                xmlStr &= " Prefix = """""
                strSymbolText &= String.Empty
            Else
                xmlStr &= " Prefix = """ & ReplaceSpecialCharatersInXmlString(TxtProp1Prefix.Text) & """"
                If Not value = "" Then
                    strSymbolText &= TxtProp1Prefix.Text & String.Empty
                End If
            End If
            ' A property missing from the table falls back to a direct lookup by internal name; a
            ' CategoryID of 0 or less makes GetUnit return empty unit names.
            Dim selRowppp As DataRow() = DisplayProp.Select("InternalName='" & TxtProp1.Tag & "'")
            Dim CategoryID As Integer
            If selRowppp.Length > 0 Then
                CategoryID = CInt(selRowppp(0)("UnitCategory"))
            Else
                CategoryID = CInt(otherdata.GetPropertyUnitCategoryID(TxtProp1.Tag))
            End If
            ' GetUnit also passes back the unit internal names through strUnitpm and strUnitalt,
            ' and these go into the XML next to the display names.
            strPrimaryName = GetUnit(CategoryID, strUnitpm, True)
            strAlternateName = GetUnit(CategoryID, strUnitalt, False)

            ' Both drawing-unit branches build the same text, because the unit system was already
            ' applied in GetUnit. With dual units on and an alternate name present, the converted
            ' value is appended, e.g. "12 in (X mm)" where X is what GetConvertedValue returns; an
            ' empty conversion leaves just "12 in".
            If ChkProp1UnitDisplay.Checked Then
                If oDrawingUnit = EnumUnitType.English Then
                    If Not value = "" Then
                        strSymbolText &= value & " " & strPrimaryName


                        If oSetting.DisplayDualUnit And Not strAlternateName = "" Then
                            strUnitConvStr = mvardataHyDraw.GetConvertedValue(value, strPrimaryName, strAlternateName)
                            If Not strUnitConvStr = "" Then
                                strSymbolText &= " (" & strUnitConvStr & " " & strAlternateName & ")"
                            End If
                        End If
                    End If
                Else
                    If Not value = "" Then
                        strSymbolText &= value & " " & strPrimaryName


                        If oSetting.DisplayDualUnit And Not strAlternateName = "" Then
                            strUnitConvStr = mvardataHyDraw.GetConvertedValue(value, strPrimaryName, strAlternateName)
                            If Not strUnitConvStr = "" Then
                                strSymbolText &= " (" & strUnitConvStr & " " & strAlternateName & ")"
                            End If
                        End If
                    End If
                End If
            Else
                ' With unit display off, only the raw value is appended, and no unit name appears
                ' even when a category exists.
                If Not value = "" Then
                    strSymbolText &= value
                End If
            End If
            ' The unit attributes are written whether or not the unit is shown, so the stored
            ' format always keeps the category and both unit names.
            xmlStr &= " ShowUnit = """ & ChkProp1UnitDisplay.Checked & """"
            xmlStr &= " UnitCategory = """ & CategoryID & """"
            xmlStr &= " PrimaryUnit = """ & strPrimaryName & """"
            xmlStr &= " PmUnitInternalName = """ & strUnitpm & """"
            xmlStr &= " AlternateUnit = """ & strAlternateName & """"
            xmlStr &= " AltUnitInternalName = """ & strUnitalt & """"
            xmlStr &= " IsDesignProperty = """ & False & """"
            ' The suffix is stored in the XML even when the value is empty, but it is added to the
            ' text only when a value is present.
            If Not TxtProp1Suffix.Text = "" Then
                xmlStr &= " Suffix = """ & ReplaceSpecialCharatersInXmlString(TxtProp1Suffix.Text) & """"

                If Not value = "" Then
                    strSymbolText &= TxtProp1Suffix.Text
                End If
            Else
                xmlStr &= " Suffix = """""
            End If
            xmlStr &= "></Property>"

            ' Property 2 is evaluated only inside property 1's block. It reuses value, CategoryID
            ' and the unit variables, and each of them is overwritten before use.
            If Not TxtProp2.Text = "" Then
                value = oSymbolProperty.GetPropertyValueFromInternalName(strXdata, CStr(TxtProp2.Tag), strModelData)
                xmlStr &= "<Property"
                xmlStr &= " DisplayName = """ & ReplaceSpecialCharatersInXmlString(TxtProp2.Text) & """"
                xmlStr &= " InternalName = """ & TxtProp2.Tag & """"
                If TxtProp2Prefix.Text = "" Then
                    xmlStr &= " Prefix = """""
                    strSymbolText &= String.Empty
                Else
                    xmlStr &= " Prefix = """ & ReplaceSpecialCharatersInXmlString(TxtProp2Prefix.Text) & """"
                    If Not value = "" Then
                        strSymbolText &= TxtProp2Prefix.Text & String.Empty
                    End If
                End If


                ' Same category fallback as for property 1.
                selRowppp = DisplayProp.Select("InternalName='" & TxtProp2.Tag & "'")
                If selRowppp.Length > 0 Then
                    CategoryID = CInt(selRowppp(0)("UnitCategory"))
                Else
                    CategoryID = CInt(otherdata.GetPropertyUnitCategoryID(TxtProp2.Tag))
                End If
                strPrimaryName = GetUnit(CategoryID, strUnitpm, True)
                strAlternateName = GetUnit(CategoryID, strUnitalt, False)
                If ChkProp2UnitDisplay.Checked Then
                    If oDrawingUnit = EnumUnitType.English Then
                        If Not value = "" Then
                            strSymbolText &= value & " " & strPrimaryName


                            If oSetting.DisplayDualUnit And Not strAlternateName = "" Then
                                strUnitConvStr = mvardataHyDraw.GetConvertedValue(value, strPrimaryName, strAlternateName)
                                If Not strUnitConvStr = "" Then
                                    strSymbolText &= " (" & strUnitConvStr & " " & strAlternateName & ")"
                                End If
                            End If
                        End If
                    Else
                        If Not value = "" Then
                            strSymbolText &= value & " " & strPrimaryName


                            If oSetting.DisplayDualUnit And Not strAlternateName = "" Then
                                strUnitConvStr = mvardataHyDraw.GetConvertedValue(value, strPrimaryName, strAlternateName)
                                If Not strUnitConvStr = "" Then
                                    strSymbolText &= " (" & strUnitConvStr & " " & strAlternateName & ")"
                                End If
                            End If
                        End If
                    End If
                Else
                    If Not value = "" Then
                        strSymbolText &= value
                    End If
                End If

                xmlStr &= " ShowUnit = """ & ChkProp2UnitDisplay.Checked & """"
                xmlStr &= " UnitCategory = """ & CategoryID & """"
                xmlStr &= " PrimaryUnit = """ & strPrimaryName & """"
                xmlStr &= " PmUnitInternalName = """ & strUnitpm & """"
                xmlStr &= " AlternateUnit = """ & strAlternateName & """"
                xmlStr &= " AltUnitInternalName = """ & strUnitalt & """"
                xmlStr &= " IsDesignProperty = """ & False & """"
                If Not TxtProp2Suffix.Text = "" Then
                    xmlStr &= " Suffix = """ & ReplaceSpecialCharatersInXmlString(TxtProp2Suffix.Text) & """"
                    If Not value = "" Then
                        strSymbolText &= TxtProp2Suffix.Text
                    End If
                Else
                    xmlStr &= " Suffix = """""
                End If
                xmlStr &= "></Property>"

                ' Property 3 sits inside property 2's block, so a property 3 still filled after
                ' property 2 was cleared is neither drawn nor stored.
                If Not TxtProp3.Text = "" Then

                    value = oSymbolProperty.GetPropertyValueFromInternalName(strXdata, CStr(TxtProp3.Tag), strModelData)
                    xmlStr &= "<Property"
                    xmlStr &= " DisplayName = """ & ReplaceSpecialCharatersInXmlString(TxtProp3.Text) & """"
                    xmlStr &= " InternalName = """ & TxtProp3.Tag & """"
                    If TxtProp3Prefix.Text = "" Then
                        xmlStr &= " Prefix = """""
                        strSymbolText &= String.Empty
                    Else
                        xmlStr &= " Prefix = """ & ReplaceSpecialCharatersInXmlString(TxtProp3Prefix.Text) & """"
                        If Not value = "" Then
                            strSymbolText &= TxtProp3Prefix.Text & String.Empty
                        End If
                    End If

                    selRowppp = DisplayProp.Select("InternalName='" & TxtProp3.Tag & "'")
                    If selRowppp.Length > 0 Then
                        CategoryID = CInt(selRowppp(0)("UnitCategory"))
                    Else
                        CategoryID = CInt(otherdata.GetPropertyUnitCategoryID(TxtProp3.Tag))
                    End If
                    strPrimaryName = GetUnit(CategoryID, strUnitpm, True)
                    strAlternateName = GetUnit(CategoryID, strUnitalt, False)
                    If ChkProp3UnitDisplay.Checked Then
                        If oDrawingUnit = EnumUnitType.English Then
                            If Not value = "" Then
                                strSymbolText &= value & " " & strPrimaryName


                                If oSetting.DisplayDualUnit And Not strAlternateName = "" Then
                                    strUnitConvStr = mvardataHyDraw.GetConvertedValue(value, strPrimaryName, strAlternateName)
                                    If Not strUnitConvStr = "" Then
                                        strSymbolText &= " (" & strUnitConvStr & " " & strAlternateName & ")"
                                    End If
                                End If
                            End If
                        Else
                            If Not value = "" Then
                                strSymbolText &= value & " " & strPrimaryName


                                If oSetting.DisplayDualUnit And Not strAlternateName = "" Then
                                    strUnitConvStr = mvardataHyDraw.GetConvertedValue(value, strPrimaryName, strAlternateName)
                                    If Not strUnitConvStr = "" Then
                                        strSymbolText &= " (" & strUnitConvStr & " " & strAlternateName & ")"
                                    End If
                                End If
                            End If
                        End If
                    Else
                        If Not value = "" Then
                            strSymbolText &= value
                        End If
                    End If
                    xmlStr &= " ShowUnit = """ & ChkProp3UnitDisplay.Checked & """"
                    xmlStr &= " UnitCategory = """ & CategoryID & """"
                    xmlStr &= " PrimaryUnit = """ & strPrimaryName & """"
                    xmlStr &= " PmUnitInternalName = """ & strUnitpm & """"
                    xmlStr &= " AlternateUnit = """ & strAlternateName & """"
                    xmlStr &= " AltUnitInternalName = """ & strUnitalt & """"
                    xmlStr &= " IsDesignProperty = """ & False & """"
                    If Not TxtProp3Suffix.Text = "" Then
                        xmlStr &= " Suffix = """ & ReplaceSpecialCharatersInXmlString(TxtProp3Suffix.Text) & """"
                        If Not value = "" Then
                            strSymbolText &= TxtProp3Suffix.Text
                        End If
                    Else
                        xmlStr &= " Suffix = """""
                    End If
                    xmlStr &= "></Property>"
                End If

            End If
        End If


        ' Closes the element opened above; xmlStr now holds one complete DisplayProperty with up
        ' to three Property children, ready for SaveDisplayProperties.
        xmlStr &= "</DisplayProperty>"

        otherdata.Dispose()
        otherdata = Nothing

        Return strSymbolText
    End Function

    ''' <summary>
    ''' Finds the display name and internal name of the primary unit (IsPrimaryUnit True) or
    ''' alternate unit of a category, using the drawing's unit system: English picks the imperial
    ''' pair and anything else the metric pair. The internal name is passed back through
    ''' oInternalname, and the display name is returned trimmed. A category of 0 or less, or one
    ''' whose ID is not positive, yields empty names. A failed lookup in the Try leaves both display
    ''' names empty, because the alternate is not tried once the primary fails.
    ''' </summary>
    Public Function GetUnit(ByVal CategoryID As Integer, ByRef oInternalname As String, ByVal IsPrimaryUnit As Boolean) As String
        Dim sUnit As String = String.Empty
        Dim sUnitInternalName As String = String.Empty


        If CategoryID > 0 Then

            Dim oHyDrawUnits As New HyDrawCAD2024_Utility.HyDrawUnits(acDoc, False)
            Dim oCategory As HyDrawCAD2024_Utility.HyDrawUnits.UnitCategory = oHyDrawUnits.Categories.UnitCategory(CategoryID)
            Dim oSetting As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)

            Dim sPrimaryUnit As String = String.Empty
            Dim sAlternateUnit As String = String.Empty
            Dim sPrimaryUnitName As String = String.Empty
            Dim sAlternateUnitName As String = String.Empty

            If oCategory.ID > 0 Then

                If oSetting.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.English Then
                    sPrimaryUnit = oCategory.PrimaryUnitImperial
                    sAlternateUnit = oCategory.AlternateUnitImperial
                Else
                    sPrimaryUnit = oCategory.PrimaryUnitMetric
                    sAlternateUnit = oCategory.AlternateUnitMetric
                End If

                Try
                    sPrimaryUnitName = oCategory.UnitByInternalName(sPrimaryUnit).DisplayName
                    sAlternateUnitName = oCategory.UnitByInternalName(sAlternateUnit).DisplayName
                Catch
                End Try

            End If

            If IsPrimaryUnit Then
                oInternalname = sPrimaryUnit
                Return sPrimaryUnitName.Trim()
            Else
                oInternalname = sAlternateUnit
                Return sAlternateUnitName.Trim()
            End If

        Else
            oInternalname = String.Empty
            Return String.Empty
        End If

    End Function
    ''' <summary>
    ''' Checks the form, then handles each selected entity that has at least one chosen property. It
    ''' builds the text with GetSymbolText, adds a text entity, saves the XML with
    ''' SaveDisplayProperties and registers the format on the in-memory object. All drawing changes
    ''' share one transaction, committed after the loop, and an AutoCAD exception aborts it. Once
    ''' the checks pass, the form closes in every case.
    ''' </summary>
    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then
            Exit Sub
        End If
        Dim OSetting As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
        ' The height for the new display texts comes from the drawing settings.
        Dim dDisplayHeight As Double = OSetting.DisplayTextSize
        Dim dLineLength As Double = dDisplayHeight * 1.5 + dDisplayHeight
        ' Start offset of 5 drawing units in metric drawings; English drawings get 5/25.4, about
        ' 0.197, which is the same length in inches.
        Dim dStartDist As Double = 5
        If OSetting.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.English Then
            dStartDist = 5 / 25.4
        End If

        ' A name and property 1 are required; both checks return before any transaction starts and
        ' leave the dialog open.
        If TxtDisplayName.Text = "" Then
            MsgBox(resManager.GetString("EnterDisplayFormatName"), , resManager.GetString("AddNewDisplayFormat"))
            Exit Sub
        End If

        If TxtProp1.Text = String.Empty Then
            MsgBox(resManager.GetString("SelectAPropertyToDisplay"), , resManager.GetString("AddNewDisplayFormat"))
            Exit Sub
        End If

        Dim oEntity As Entity
        Dim SymbolId As ObjectId
        ' Transactions that SaveDisplayProperties starts while this one is open are nested in it,
        ' so an abort here also discards the XML saved for earlier entities.
        Dim oTransaction As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Using oTransaction
            Try
                For Each SymbolId In SymbolIdCol
                    ' Entities that have none of the chosen properties are skipped without a
                    ' message.
                    If IsModelPropertyAvailable(SymbolId) Then
                        oEntity = oTransaction.GetObject(SymbolId, OpenMode.ForRead)
                        ' The internal name is the display name in proper case with spaces
                        ' removed, e.g. "flow rate" becomes "FlowRate". It is stored in the Tag so
                        ' that GetSymbolText writes it as InternalName, and it is used to detect
                        ' an existing format with the same name.
                        Dim InternalNAme As String = StrConv(TxtDisplayName.Text, VbStrConv.ProperCase)
                        InternalNAme = InternalNAme.Replace(" ", "")
                        TxtDisplayName.Tag = InternalNAme
                        ' Block references are treated as symbols; polylines are envelopes or,
                        ' failing that, connection lines, and each kind has its own text placement
                        ' call.
                        If TypeOf oEntity Is BlockReference Then
                            ' A symbol that already has display text under this internal name is
                            ' left unchanged.
                            If Not oSymbolProperty.DisplayTextExist(SymbolId, InternalNAme) Then
                                Dim DP As New HyDrawSystem.DisplayProperties
                                DP = oSymbolProperty.ReadDisplayProperties(oEntity)
                                ' GetSymbolText must run before SaveDisplayProperties, because it
                                ' refreshes xmlStr for this entity.
                                Dim strStoredDisplayText As String = GetSymbolText(False, oEntity)
                                oSymbolProperty.AddDisplayPropertyTextEntity(SymbolId, InternalNAme, strStoredDisplayText, dDisplayHeight, dStartDist, True, False, False)
                                SaveDisplayProperties(oEntity, SymbolId)
                                ' The in-memory object is looked up by the handle's numeric value
                                ' as a decimal string; when it is not registered, only the drawing
                                ' is updated.
                                Dim ovbabc As Object = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oEntity.Handle.Value.ToString())
                                If Not ovbabc Is Nothing Then
                                    ovbabc.Symbol.DisplayProperties.Add(InternalNAme, TxtDisplayName.Text, 1)
                                End If
                            End If
                        ElseIf TypeOf oEntity Is Polyline Then
                            If oSymbolProperty.IsEnvelope(oEntity) Then
                                ' Envelopes use their own existence check and keep the new text's
                                ' handle on the polyline under the internal name.
                                If Not oSymbolProperty.EnvelopeDisplayTextExist(SymbolId, InternalNAme) Then
                                    Dim strStoredDisplayText As String = GetSymbolText(False, oEntity)
                                    Dim oPropertySpec As New HyDrawSystem.PropertySpec
                                    oPropertySpec.Value = strStoredDisplayText
                                    oPropertySpec.InternalName = InternalNAme
                                    oPropertySpec.Name = TxtDisplayName.Text
                                    oPropertySpec.Visible = True
                                    Dim newTextHandle As String = oSymbolProperty.AddEnvelopeOtherDisplayText(oTransaction, CType(oEntity, Polyline), oPropertySpec, dDisplayHeight)
                                    oSymbolProperty.AddEnvelopeDisplayTextHandle(CType(oEntity, Polyline), oPropertySpec.InternalName, newTextHandle)
                                    SaveDisplayProperties(oEntity, SymbolId)
                                    Dim oEnvelope As HyDrawSystem.Envelope = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oEntity.Handle.Value.ToString())
                                    If Not oEnvelope Is Nothing Then
                                        oEnvelope.Symbol.DisplayProperties.Add(InternalNAme, TxtDisplayName.Text, 1)
                                    End If
                                End If
                            Else
                                ' Connection lines read their values as connections, and the text
                                ' is added through the connection helper within the same
                                ' transaction.
                                Dim strStoredDisplayText As String = GetSymbolText(True, oEntity)

                                Dim oPropertySpec As New HyDrawSystem.PropertySpec
                                oPropertySpec.Value = strStoredDisplayText
                                oPropertySpec.InternalName = InternalNAme
                                oPropertySpec.Name = TxtDisplayName.Text
                                oPropertySpec.Visible = True
                                oConnectionProperty.AddOtherDisplayText(oTransaction, CType(oEntity, Polyline), oPropertySpec)

                                SaveDisplayProperties(oEntity, SymbolId)
                                Dim oConnection As HyDrawSystem.Connection = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oEntity.Handle.Value.ToString())
                                If Not oConnection Is Nothing Then
                                    oConnection.Symbol.DisplayProperties.Add(InternalNAme, TxtDisplayName.Text, 1)
                                End If
                            End If
                        End If
                    End If
                Next
                ' Commits the texts added here together with the nested saves made by
                ' SaveDisplayProperties.
                oTransaction.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                oTransaction.Abort()
            End Try
        End Using
        Me.Close()
    End Sub
    ''' <summary>
    ''' Model properties per selected entity, filled by GetCommonProperties at load and read by
    ''' IsModelPropertyAvailable.
    ''' </summary>
    Dim SymbolPropDict As Dictionary(Of ObjectId, HyDrawSystem.Properties)
    ''' <summary>
    ''' True when the entity's cached properties contain at least one chosen property, matched by
    ''' the internal name held in each Tag. An entity missing from the cache, or any exception,
    ''' gives False.
    ''' </summary>
    Private Function IsModelPropertyAvailable(ByVal ObjID As ObjectId) As Boolean
        Dim IsModelPropAvail As Boolean = False
        Try
            If SymbolPropDict.ContainsKey(ObjID) Then
                Dim oProperties As HyDrawSystem.Properties
                oProperties = SymbolPropDict.Item(ObjID)
                If Not TxtProp1.Text = "" Then
                    If oProperties.PropertyExists(TxtProp1.Tag.ToString) Then
                        IsModelPropAvail = True
                    End If
                End If
                If Not TxtProp2.Text = "" Then
                    If oProperties.PropertyExists(TxtProp2.Tag.ToString) Then
                        IsModelPropAvail = True
                    End If
                End If
                If Not TxtProp3.Text = "" Then
                    If oProperties.PropertyExists(TxtProp3.Tag.ToString) Then
                        IsModelPropAvail = True
                    End If
                End If
            End If
        Catch ex As System.Exception

        End Try
        Return IsModelPropAvail
    End Function
    ''' <summary>
    ''' Opens the picker over the common properties together with the current three picks. On OK the
    ''' text is set first, which fires TxtProp1_TextChanged and enables the unit box. The checks
    ''' after that disable the box again unless the property is numeric and its unit category is not
    ''' 0. A property not found in ComProperties counts as having a unit category.
    ''' </summary>
    Private Sub BtnSelProp1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelProp1.Click
        Dim IsProp2Avail As Boolean
        SelectPropertyToDisplay.SetResourceManager(resManager)
        Dim SelProp As New SelectPropertyToDisplay(ComProperties, True, TxtProp1.Text, TxtProp2.Text, TxtProp3.Text)
        IsProp2Avail = True
        If SelProp.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtProp1.Text = SelProp.SelcectedName
            TxtProp1.Tag = SelProp.SelcectedInternalName
            For i As Integer = 0 To ComProperties.Count - 1
                If ComProperties.Item(i).InternalName.Trim = SelProp.SelcectedInternalName.Trim Then
                    If ComProperties.Item(i).UnitCategory = 0 Then
                        IsProp2Avail = False
                    End If
                    Exit For
                End If
            Next
            If SelProp.SelcectedPropDataType = HyDrawSystem.PropertySpec.EnumDataType.Number Then
                If IsProp2Avail = True Then
                    ChkProp1UnitDisplay.Enabled = True
                Else
                    ChkProp1UnitDisplay.Enabled = False
                End If
            Else
                ChkProp1UnitDisplay.Enabled = False
            End If
        End If
        SelProp = Nothing
    End Sub

    ''' <summary>
    ''' Works like property 1, except that choosing the localized None entry clears the box. Through
    ''' TxtProp2_TextChanged, that disables property 2's controls and the property 3 button. The Tag
    ''' keeps its last value, but GetSymbolText and IsModelPropertyAvailable skip it because the
    ''' text is empty.
    ''' </summary>
    Private Sub BtnSelProp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelProp2.Click
        Dim IsProp2Avail As Boolean
        SelectPropertyToDisplay.SetResourceManager(resManager)
        Dim SelProp As New SelectPropertyToDisplay(ComProperties, False, TxtProp2.Text, TxtProp1.Text, TxtProp3.Text)
        IsProp2Avail = True
        If SelProp.ShowDialog = Windows.Forms.DialogResult.OK Then
            If SelProp.SelcectedName = resManager.GetString("None") Then
                TxtProp2.Text = String.Empty
            Else
                TxtProp2.Text = SelProp.SelcectedName
                TxtProp2.Tag = SelProp.SelcectedInternalName
                For i As Integer = 0 To ComProperties.Count - 1
                    If ComProperties.Item(i).InternalName.Trim = SelProp.SelcectedInternalName.Trim Then
                        If ComProperties.Item(i).UnitCategory = 0 Then
                            IsProp2Avail = False
                        End If
                        Exit For
                    End If
                Next

                If SelProp.SelcectedPropDataType = HyDrawSystem.PropertySpec.EnumDataType.Number Then
                    If IsProp2Avail = True Then
                        ChkProp2UnitDisplay.Enabled = True
                    Else
                        ChkProp2UnitDisplay.Enabled = False
                    End If
                Else
                    ChkProp2UnitDisplay.Enabled = False
                End If
            End If
        End If
        SelProp = Nothing
    End Sub

    ''' <summary>
    ''' Works like property 2 with the branches in the other order: any pick other than None fills
    ''' property 3, and None clears it.
    ''' </summary>
    Private Sub BtnSelProp3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelProp3.Click
        Dim IsProp2Avail As Boolean
        SelectPropertyToDisplay.SetResourceManager(resManager)
        Dim SelProp As New SelectPropertyToDisplay(ComProperties, False, TxtProp3.Text, TxtProp1.Text, TxtProp2.Text)
        IsProp2Avail = True
        If SelProp.ShowDialog = Windows.Forms.DialogResult.OK Then
            If Not SelProp.SelcectedName = resManager.GetString("None") Then
                TxtProp3.Text = SelProp.SelcectedName
                TxtProp3.Tag = SelProp.SelcectedInternalName
                For i As Integer = 0 To ComProperties.Count - 1
                    If ComProperties.Item(i).InternalName.Trim = SelProp.SelcectedInternalName.Trim Then
                        If ComProperties.Item(i).UnitCategory = 0 Then
                            IsProp2Avail = False
                        End If
                        Exit For
                    End If
                Next

                If SelProp.SelcectedPropDataType = HyDrawSystem.PropertySpec.EnumDataType.Number Then
                    If IsProp2Avail = True Then
                        ChkProp3UnitDisplay.Enabled = True
                    Else
                        ChkProp3UnitDisplay.Enabled = False
                    End If
                Else
                    ChkProp3UnitDisplay.Enabled = False
                End If
            Else
                TxtProp3.Text = String.Empty
            End If
        End If
        SelProp = Nothing
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Emptying property 1 clears its prefix and suffix and unchecks its unit box, so no stale
    ''' values reach the XML, and it disables the property 2 button. Filling it enables those
    ''' controls and allows property 2 to be picked.
    ''' </summary>
    Private Sub TxtProp1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtProp1.TextChanged
        If TxtProp1.Text = String.Empty Then
            lblP1prefix.Enabled = False
            lblP1suffix.Enabled = False
            TxtProp1Prefix.Enabled = False
            TxtProp1Suffix.Enabled = False
            TxtProp1Prefix.Text = String.Empty
            TxtProp1Suffix.Text = String.Empty
            BtnSelProp2.Enabled = False
            ChkProp1UnitDisplay.Enabled = False
            ChkProp1UnitDisplay.Checked = False
        Else
            BtnSelProp2.Enabled = True
            lblP1prefix.Enabled = True
            lblP1suffix.Enabled = True
            TxtProp1Prefix.Enabled = True
            TxtProp1Suffix.Enabled = True
            ChkProp1UnitDisplay.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same chain one step further: property 2 controls whether the property 3 button is enabled.
    ''' </summary>
    Private Sub TxtProp2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtProp2.TextChanged
        If TxtProp2.Text = String.Empty Then
            lblP2prefix.Enabled = False
            lblP2suffix.Enabled = False
            TxtProp2Prefix.Enabled = False
            TxtProp2Suffix.Enabled = False
            TxtProp2Prefix.Text = String.Empty
            TxtProp2Suffix.Text = String.Empty
            BtnSelProp3.Enabled = False
            ChkProp2UnitDisplay.Enabled = False
            ChkProp2UnitDisplay.Checked = False
        Else
            BtnSelProp3.Enabled = True
            lblP2prefix.Enabled = True
            lblP2suffix.Enabled = True
            TxtProp2Prefix.Enabled = True
            TxtProp2Suffix.Enabled = True
            ChkProp2UnitDisplay.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Last link in the chain, so only property 3's own controls change.
    ''' </summary>
    Private Sub TxtProp3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtProp3.TextChanged
        If TxtProp3.Text = String.Empty Then
            lblP3prefix.Enabled = False
            lblP3suffix.Enabled = False
            TxtProp3Prefix.Enabled = False
            TxtProp3Suffix.Enabled = False
            TxtProp3Prefix.Text = String.Empty
            TxtProp3Suffix.Text = String.Empty
            ChkProp3UnitDisplay.Enabled = False
            ChkProp3UnitDisplay.Checked = False
        Else
            lblP3prefix.Enabled = True
            lblP3suffix.Enabled = True
            TxtProp3Prefix.Enabled = True
            TxtProp3Suffix.Enabled = True
            ChkProp3UnitDisplay.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Appends xmlStr, built by the latest GetSymbolText call, to the DisplayProperty Xrecord in
    ''' the entity's extension dictionary. It holds a document lock and uses its own transaction for
    ''' each entity. The stored form is a DisplayProperties root with one DisplayProperty child per
    ''' format. Only block references and polylines are handled.
    ''' </summary>
    Public Sub SaveDisplayProperties(ByRef oEntity As Entity, ByVal SymbolId As ObjectId)
        Dim oXmlDoc As New XmlDocument
        Dim oDP As New HyDrawSystem.DisplayProperties
        Dim ResBuff As ResultBuffer = Nothing
        Dim sDisplayPropertiesXRecord As String = String.Empty
        ' The lock is held for the whole read, modify and write of the Xrecord.
        Using acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Dim docIDObj As ObjectId
            Dim docDictionaryObj As DBDictionary = Nothing
            Dim oTransaction As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Using oTransaction
                Try
                    If TypeOf oEntity Is BlockReference Then
                        Dim oSymbol As BlockReference = oTransaction.GetObject(SymbolId, OpenMode.ForWrite)
                        If oSymbol.ExtensionDictionary.IsNull Then
                            ResBuff = Nothing
                        End If
                        docDictionaryObj = oTransaction.GetObject(oSymbol.ExtensionDictionary, OpenMode.ForRead)
                    ElseIf TypeOf oEntity Is Polyline Then
                        Dim oPolyline As Polyline = oTransaction.GetObject(SymbolId, OpenMode.ForWrite)
                        If oPolyline.ExtensionDictionary.IsNull Then
                            ResBuff = Nothing
                        End If
                        docDictionaryObj = oTransaction.GetObject(oPolyline.ExtensionDictionary, OpenMode.ForRead)
                    End If

                    ' A missing DisplayProperty entry makes GetAt throw; the catch turns that into
                    ' a null buffer, and a new document is then started below.
                    Try
                        docIDObj = docDictionaryObj.GetAt(strDispProp)
                        Dim docXrec As Xrecord = oTransaction.GetObject(docIDObj, OpenMode.ForRead)
                        ResBuff = docXrec.Data
                    Catch
                        ResBuff = Nothing
                    End Try
                    Dim strXMLDoc As String = String.Empty

                    ' Existing text is parsed, and the new element is appended under the
                    ' document's first child node, which is the DisplayProperties root.
                    If Not ResBuff Is Nothing Then
                        sDisplayPropertiesXRecord = GetStrFromBuffer(ResBuff)
                        If Not sDisplayPropertiesXRecord = String.Empty Then
                            Try
                                oXmlDoc.LoadXml(sDisplayPropertiesXRecord)
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            End Try

                            Dim localxmldocfragment As XmlDocumentFragment
                            localxmldocfragment = oXmlDoc.CreateDocumentFragment()
                            localxmldocfragment.InnerXml = xmlStr
                            oXmlDoc.ChildNodes.Item(0).AppendChild(localxmldocfragment)
                            strXMLDoc = oXmlDoc.InnerXml
                        End If
                    Else
                        ' With no existing record, a new root wraps the single element, e.g.
                        ' <DisplayProperties><DisplayProperty
                        ' ...>...</DisplayProperty></DisplayProperties>.
                        strXMLDoc &= "<" & "DisplayProperties" & ">"
                        strXMLDoc &= xmlStr
                        strXMLDoc &= "</" & "DisplayProperties" & ">"
                    End If

                    ' The whole document is encoded again, so the Xrecord always holds the full
                    ' list of formats, not just the new one.
                    ResBuff = GetBufferFromString(strXMLDoc, strDispProp)
                    ' Replaces the data of an existing Xrecord. If the key is absent, GetAt
                    ' throws, and the catch creates the Xrecord, adds it to the dictionary and
                    ' registers it with the transaction.
                    Try
                        docIDObj = docDictionaryObj.GetAt(strDispProp)
                        Dim docXrec As Xrecord = oTransaction.GetObject(docIDObj, OpenMode.ForRead)
                        docXrec.UpgradeOpen()
                        docXrec.Data = ResBuff
                        docXrec.DowngradeOpen()
                    Catch
                        Dim docXrec As Xrecord = New Xrecord()
                        docXrec.Data = ResBuff
                        docDictionaryObj.UpgradeOpen()
                        docDictionaryObj.SetAt(strDispProp, docXrec)
                        docDictionaryObj.DowngradeOpen()
                        oTransaction.AddNewlyCreatedDBObject(docXrec, True)
                    End Try
                    oTransaction.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    oTransaction.Abort()
                End Try
            End Using
        End Using

    End Sub
    ''' <summary>
    ''' Escapes the five XML special characters for use in attribute values. The ampersand goes
    ''' first so that entities made by the later replacements are not escaped again: "a&lt;b"
    ''' becomes "a&amp;lt;b", not "a&amp;amp;lt;b".
    ''' </summary>
    Private Function ReplaceSpecialCharatersInXmlString(ByVal s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace(Chr(34), "&quot;")
        s = s.Replace("'", "&apos;")
        Return s
    End Function
    ''' <summary>
    ''' Encodes text as UTF-8 and packs it into a buffer that starts with the application name (code
    ''' 1001), followed by binary chunks (code 1004) of at most 127 bytes. Example: 300 bytes gives
    ''' CInt(299/127) = 2, so there are three passes, taking 127 bytes, 127 bytes, then the
    ''' remaining 46. An empty string yields only the application-name entry.
    ''' </summary>
    Friend Shared Function GetBufferFromString(ByVal Str As String, ByVal AppName As String) As ResultBuffer
        Dim rb As New ResultBuffer
        rb.Add(New TypedValue(1001, AppName))
        Dim oMyEncoder As New System.Text.UTF8Encoding()
        Dim bArraySrc(126) As Byte
        Dim iStrPos As Integer = 0
        Dim sLine As Byte()

        sLine = oMyEncoder.GetBytes(Str)
        For i As Integer = 0 To CInt((sLine.Length - 1) / 127) ' Lenght restriction of 127 bytes
            ' Full chunks are copied while more than 127 bytes remain after iStrPos; the last pass
            ' copies the remainder into an array of exactly its size.
            If iStrPos < sLine.Length - 127 Then
                Array.Copy(sLine, iStrPos, bArraySrc, 0, 127)
                rb.Add(New TypedValue(1004, bArraySrc))
                iStrPos += 127
            Else
                If iStrPos < sLine.Length Then
                    Dim iLen As Integer = sLine.Length - iStrPos
                    Dim bArray(iLen - 1) As Byte
                    Array.Copy(sLine, iStrPos, bArray, 0, iLen)
                    rb.Add(New TypedValue(1004, bArray))
                    iStrPos += 127
                End If
            End If
        Next
        Return rb
    End Function

    ''' <summary>
    ''' Decodes UTF-8 bytes, the reverse of the encoding in GetBufferFromString.
    ''' </summary>
    Public Shared Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim Encoder As New System.Text.UTF8Encoding()
        Return Encoder.GetString(dBytes)
    End Function

    ''' <summary>
    ''' Rebuilds the text from a buffer by joining every binary (1004) entry in order and decoding
    ''' the result as UTF-8; the application name and all other entries are skipped. Example: chunks
    ''' of 127 and 46 bytes make ba2 127 bytes long, then 173. A null buffer, or one with no binary
    ''' entries, returns an empty string.
    ''' </summary>
    Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
        If myResBuffer Is Nothing Then
            Return String.Empty
        End If

        Dim ba1() As Byte
        Dim ba2() As Byte
        Dim iCount As Integer = 1
        Dim iStartPos As Integer
        Dim iEndPos As Integer
        Dim strText As String = String.Empty


        For Each r As TypedValue In myResBuffer
            Try
                If (r.TypeCode = 1004) Then
                    ba1 = CType(r.Value, Byte())

                    ' The first chunk starts at 0, and each later one starts at the current end of
                    ' ba2, which ReDim Preserve then grows to fit.
                    If iCount = 1 Then
                        iStartPos = 0
                        iCount = 2
                    Else
                        iStartPos = ba2.Length
                        iCount += 1
                    End If
                    iEndPos = iStartPos + ba1.Length - 1
                    ReDim Preserve ba2(iEndPos)
                    ba1.CopyTo(ba2, iStartPos)
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        Next
        If Not IsNothing(ba2) Then
            strText = ByteArrayToStr(ba2)
        End If

        Return strText
    End Function
    ''' <summary>
    ''' Reads the model properties of every selected entity: symbols and envelopes through the
    ''' symbol helper, connection lines through a temporary Connection. Each set is cached in
    ''' SymbolPropDict, and ComProperties becomes their intersection: the first set seeds it and
    ''' each later set removes what it lacks. Example: {L, D, P} followed by {L, P} leaves {L, P}.
    ''' </summary>
    Private Function GetCommonProperties() As Object
        Dim SymbolId As ObjectId
        Dim oEntity As Entity
        Dim oProperties As HyDrawSystem.Properties
        Dim bIsFirstEntity As Boolean = True
        Dim oTransaction As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Using oTransaction
            Try
                For Each SymbolId In SymbolIdCol
                    oEntity = oTransaction.GetObject(SymbolId, OpenMode.ForRead)
                    oProperties = New HyDrawSystem.Properties
                    If TypeOf oEntity Is BlockReference Then
                        oProperties = oSymbolProperty.ReadModelProperties(oEntity)
                        SymbolPropDict.Add(SymbolId, oProperties)
                    ElseIf TypeOf oEntity Is Polyline Then
                        If oSymbolProperty.IsEnvelope(oEntity) Then
                            oProperties = oSymbolProperty.ReadModelProperties(oEntity)
                            SymbolPropDict.Add(SymbolId, oProperties)
                        Else
                            Dim oConnection As New HyDrawSystem.Connection
                            oConnectionProperty.ReadConnectionModelProperties(oTransaction, oEntity, oConnection)
                            oProperties = oConnection.ModelData
                            SymbolPropDict.Add(SymbolId, oProperties)
                            oConnection = Nothing
                        End If
                    End If
                    If bIsFirstEntity Then
                        bIsFirstEntity = False
                        For Each oitem As HyDrawSystem.PropertySpec In oProperties
                            ComProperties.AddProperty(oitem)
                        Next
                    Else
                        ' Walking backwards keeps the indexes of items not yet visited valid while
                        ' items are removed.
                        For i As Integer = ComProperties.PropertyCount - 1 To 0 Step -1
                            If oProperties.PropertyExists(ComProperties.Item(i).InternalName) = False Then
                                ComProperties.RemoveProperty(ComProperties.Item(i).InternalName)
                            End If
                        Next
                    End If
                Next
                oTransaction.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                oTransaction.Abort()
            End Try
        End Using
        ' Returns the same ComProperties field that the property pickers use.
        Return ComProperties
    End Function

    ''' <summary>
    ''' Runs after the form is first displayed; the utility positions it relative to the screen.
    ''' </summary>
    Private Sub FDisplayFormat_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(CType(Me, Form))
    End Sub
End Class
