Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD_Connections
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Imports HyDraw_UnitConverter
Namespace Global.HyDrawCAD_CommonFunction

Partial Public Class CCommand

    ''' <summary>
    ''' Function determine unit to display in drop down for HyDraw ComponentData properties in HyDraw general property(palette) and Envelope property(HyDraw 3D Dialog)
    ''' </summary>
    ''' <param name="CategoryID"></param>
    ''' <param name="IsPrimaryUnit"></param>
    ''' <returns></returns>
    Public Function GetUnit(ByVal CategoryID As Integer, ByVal IsPrimaryUnit As Boolean) As String
        ' A CategoryID of zero or less has no unit category, so the function returns an empty
        ' string without touching the catalog or settings.
        If CategoryID > 0 Then
            Dim PrimaryUnit As String, AlternateUnit As String, oHydrawUnitCat As New HyDrawUnits.UnitCategory
            If ObjHyDrawUnits Is Nothing Then
                ObjHyDrawUnits = New HyDrawUnits(acDoc, False)
            End If
            oHydrawUnitCat = ObjHyDrawUnits.Categories.UnitCategory(CategoryID)
            If ObjsettingsUtility Is Nothing Then
                ObjsettingsUtility = CUtility.ReadData(acDoc)
            End If
            Dim oSettings As Settings = ObjsettingsUtility
            Dim m_PrimaryUnit As String = String.Empty
            Dim m_AlternateUnit As String = String.Empty
            ' DrawingUnit 1 picks the imperial pair and any other value picks metric. For example,
            ' with DrawingUnit 1 and IsPrimaryUnit True, the result is the display name of the
            ' category's PrimaryUnitImperial.
            If oSettings.DrawingUnit = Settings.EnumUnitType.kImperial Then
                PrimaryUnit = oHydrawUnitCat.PrimaryUnitImperial : AlternateUnit = oHydrawUnitCat.AlternateUnitImperial
            Else
                PrimaryUnit = oHydrawUnitCat.PrimaryUnitMetric : AlternateUnit = oHydrawUnitCat.AlternateUnitMetric
            End If
            Dim oUnitConverter As New HyDrawUnit
            ' Both units are converted to display names even though only one is returned, so the
            ' branch below just chooses between the finished strings.
            m_PrimaryUnit = oUnitConverter.GetUnitDisplayName(PrimaryUnit)
            m_AlternateUnit = oUnitConverter.GetUnitDisplayName(AlternateUnit)
            oUnitConverter = Nothing
            If IsPrimaryUnit Then
                Return m_PrimaryUnit
            Else
                Return m_AlternateUnit
            End If
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Get Accessories property (Name and Value) as XML string
    ''' </summary>
    ''' <param name="oCompData"></param>
    ''' <returns></returns>
    Public Function GetEnvAccessoriesString(ByVal oCompData As ComponentData) As String

        Dim sResults As String = String.Empty
        ' The XML is built by walking this Accessories collection; oCompData is used only to look
        ' up each accessory's component code.
        Dim oAccessories As New Accessories

        ' A missing ComponentData is replaced by a new one, so GetComponentCodeFromComponentType
        ' can always be called below.
        If oCompData Is Nothing Then
            oCompData = New ComponentData
        End If

        ' Builds one Accessory element per accessory with its ModelData properties and optional
        ' LinkedData. Text fields go through ReplaceSpecialCharatersInXmlString so quotes and
        ' angle brackets cannot break the attribute values.
        sResults = "<Accessories>"
        For Each oAccessory As Accessory In oAccessories
            sResults += "<Accessory" & " Comptype = " & """" & _
                                    ReplaceSpecialCharatersInXmlString(oAccessory.ComponentType) & """"
            sResults += " Application = " & """" & oAccessory.Application & """"
            sResults += " ItemID = " & """" & oAccessory.ItemID.Value & """"
            sResults += " ComponentCode = " & """" & _
                            ReplaceSpecialCharatersInXmlString(CStr(oCompData.GetComponentCodeFromComponentType(oAccessory.ComponentType))) & """"
            sResults += ">"
            sResults += "<ModelData>"
            ' With an empty ModelData, n is -1 and the loop runs zero times, which leaves an empty
            ' ModelData element.
            Dim n As Integer = oAccessory.ModelData.Count - 1
            For j As Integer = 0 To n
                sResults += "<Property"
                sResults += " InternalName = " & """" & _
                                    ReplaceSpecialCharatersInXmlString(oAccessory.ModelData(j).InternalName) & """"
                sResults += " DisplayName = " & """" & _
                                    ReplaceSpecialCharatersInXmlString(oAccessory.ModelData(j).Name) & """"
                ' The Value attribute is left out when the value is Nothing, because the escaping
                ' routine calls Replace on its argument and would throw on Nothing.
                If Not oAccessory.ModelData(j).Value Is Nothing Then
                    sResults += " Value = " & """" & _
                                        ReplaceSpecialCharatersInXmlString(oAccessory.ModelData(j).Value) & """"
                End If

                sResults += " DisplayInDrawing = " & """" & oAccessory.ModelData(j).Displayable & """"
                sResults += " SortKey = " & """" & oAccessory.ModelData(j).SortKey & """"
                sResults += " DataType = " & """" & oAccessory.ModelData(j).Datatype & """"
                sResults += "></Property>"
            Next j
            sResults += "</ModelData>"
            ' The LinkedData element is written only when the accessory has linked data; otherwise
            ' the Accessory element holds only ModelData.
            If Not oAccessory.LinkedData Is Nothing Then
                sResults += GetEnvLinkedDataXML(oAccessory.LinkedData)
            End If
            sResults += "</Accessory>"

        Next
        sResults += "</Accessories>"
        Return sResults
    End Function
    ''' <summary>
    ''' Writes documents and geometries in two fixed wrapper elements, both using LinkedDocument
    ''' children with FolderPath, FileName and Description attributes.
    ''' </summary>
    Private Function GetEnvLinkedDataXML(ByVal DocsLinkedToModel As LinkedData) As String
        Dim sResults As String = "<LinkedData>"

        ' Both wrapper elements are always written, even when their list is Nothing, so the output
        ' always has the same shape of LinkedDocuments then LinkedGeometries.
        sResults += "<LinkedDocuments>"
        If DocsLinkedToModel.LinkedDocuments Is Nothing = False Then
            For Each oLinkedDoc As LinkedDocument In DocsLinkedToModel.LinkedDocuments
                sResults += "<LinkedDocument" & " FolderPath = " & """" & _
                                    ReplaceSpecialCharatersInXmlString(oLinkedDoc.FolderPath) & """"
                sResults += " FileName = " & """" & _
                                    ReplaceSpecialCharatersInXmlString(oLinkedDoc.FileName) & """"
                sResults += " Description = " & """" & _
                                    ReplaceSpecialCharatersInXmlString(oLinkedDoc.Description) & """"
                sResults += "></LinkedDocument>"
            Next
        End If
        sResults += "</LinkedDocuments>"

        sResults += "<LinkedGeometries>"
        If DocsLinkedToModel.LinkedGeometries Is Nothing = False Then
            For Each oLinkedModel As LinkedDocument In DocsLinkedToModel.LinkedGeometries
                sResults += "<LinkedDocument" & " FolderPath = " & """" & _
                                    ReplaceSpecialCharatersInXmlString(oLinkedModel.FolderPath) & """"
                sResults += " FileName = " & """" & _
                                    ReplaceSpecialCharatersInXmlString(oLinkedModel.FileName) & """"
                sResults += " Description = " & """" & _
                                    ReplaceSpecialCharatersInXmlString(oLinkedModel.Description) & """"
                sResults += "></LinkedDocument>"
            Next
        End If
        sResults += "</LinkedGeometries>"

        sResults += "</LinkedData>"
        Return sResults

    End Function
    ''' <summary>
    ''' Escapes the five XML special characters for use inside a double-quoted attribute. The
    ''' ampersand must be replaced first; otherwise the entities added by later steps would be
    ''' escaped again, so "&lt;" would end up as "&amp;amp;lt;" instead of "&amp;lt;".
    ''' </summary>
    Private Function ReplaceSpecialCharatersInXmlString(ByVal s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace("""", "&quot;")
        s = s.Replace("'", "&apos;")
        Return s
    End Function

    ''' <summary>
    ''' To Copy and Move a connection
    ''' </summary>
    ''' <param name="sourceId"></param>
    ''' <remarks></remarks>
    Sub CopyMove(sourceId As ObjectId)
        Dim db As Database = acDoc.Database
        Dim ed As Editor = acDoc.Editor
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            'examine Objects
            Dim btr As BlockTableRecord =
                        tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
            Dim acEnt As Entity = tr.GetObject(sourceId, OpenMode.ForRead)
            'create a new Object.ObjectId collection and add the object to move
            Dim ids As ObjectIdCollection = New ObjectIdCollection()
            ids.Add(sourceId)
            'make a dublicate of the Objects
            Dim mapping As IdMapping = New IdMapping()
            ' Clones the entity into the current space, which is model or paper space, whichever
            ' is active. With deferTranslation False the references are translated right away, so
            ' mapping already holds the clone's id when it is looked up below.
            db.DeepCloneObjects(ids, db.CurrentSpaceId, mapping, False)

            ' The IdMapping pairs each source id with its clone, so indexing it with sourceId
            ' gives the new copy.
            Dim cloneEntity As Autodesk.AutoCAD.DatabaseServices.Entity = tr.GetObject(mapping(sourceId).Value, OpenMode.ForRead)
            ' The clone is opened for read and then upgraded, because setting its color needs
            ' write access inside the same transaction.
            cloneEntity.UpgradeOpen()
            ' AutoCAD Color Index 2 (yellow) marks the copy so it stands out from the original.
            cloneEntity.ColorIndex = 2
            ' Without Commit, disposing the transaction at End Using aborts it and the color
            ' change is rolled back.
            tr.Commit()
        End Using
    End Sub


    ''' <summary>
    ''' Update all connection points on Envelops . Replace the connector on envelope if the connetors in different Type
    ''' </summary>
    ''' <param name="EnvelopeLine"></param>
    ''' <param name="oHydrwData"></param>
    ''' <remarks></remarks>
    Sub UpdateConnectionOnEnvelope(ByVal EnvelopeLine As Polyline, ByVal oHydrwData As ConnectionLineData, ByVal oConProp As ConnectionProperties)
        ' Each call starts with an empty completed-connection collection, so nothing from an
        ' earlier envelope update carries over.
        oConnCompletedCollection = New ObjectIdCollection
        ' Missing arguments are replaced with defaults; ConnectionProperties is built from the
        ' current document.
        If oHydrwData Is Nothing Then
            oHydrwData = New ConnectionLineData
        End If
        If oConProp Is Nothing Then
            oConProp = New ConnectionProperties(acDoc)
        End If

        If ObjsettingsUtility Is Nothing Then
            ObjsettingsUtility = CUtility.ReadData(acDoc)
        End If

        Dim oSettings As Settings = ObjsettingsUtility
        'Select all Hydraw Connections and make connection
        Dim oConnLinesColl As ObjectIdCollection = SelectAllHyDrawConnectionLinesForEnv(acDoc, EnvelopeLine)
        ' The update runs only when at least one connection line was found for this envelope
        ' outline; otherwise the envelope is left unchanged.
        If oConnLinesColl.Count > 0 Then

            UpdateAllConectionInEnvelope(oConnLinesColl, EnvelopeLine, oConProp, oHydrwData, oSettings)
        End If

        ' oHydrwData is disposed here even when the caller passed it in, so callers must not use
        ' their ConnectionLineData after this call.
        oHydrwData.Dispose()
    End Sub

End Class
End Namespace
