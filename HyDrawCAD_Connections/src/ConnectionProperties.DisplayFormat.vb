Imports Autodesk.AutoCAD.DatabaseServices

Namespace Global.HyDrawCAD_Connections

    ''' <summary>
    ''' The display-format members 062 (refresh/update properties) and 070 (add display format) call
    ''' on connection lines, over the line's "DisplayProperty" Xrecord (DisplayProperty elements with
    ''' InternalName and DisplayName, linked properties as child elements) and its display texts.
    ''' </summary>
    Partial Public Class ConnectionProperties

        Private Function ReadDisplayXml(ByVal acTrans As Transaction, ByVal oLine As Entity) As XDocument
            Return If(ReadPropertiesXml(acTrans, oLine, strDispProp), New XDocument(New XElement("DisplayProperties")))
        End Function

        ''' <summary>The internal names linked under the line's display properties (second attribute of each child), keyed by name.</summary>
        Public Function GetDisplayPropLinkedProps(ByVal oEntity As Object) As Microsoft.VisualBasic.Collection
            Dim oLinkedProps As New Microsoft.VisualBasic.Collection
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
                For Each oLinked As XElement In ReadDisplayXml(acTrans, oEntity).Root.Elements().Elements()
                    Dim strName As String = CStr(oLinked.Attributes().ElementAtOrDefault(1))
                    If strName IsNot Nothing AndAlso Not oLinkedProps.Contains(strName) Then oLinkedProps.Add(strName, strName)
                Next
            End Using
            Return oLinkedProps
        End Function

        ''' <summary>
        ''' Merges the library's display properties (column 1 internal name, column 2 display name)
        ''' into the line's: addNew adds those it lacks, UpdateDefinition takes the library's display
        ''' name, deleteUnused drops the ones the library no longer lists with their texts.
        ''' </summary>
        Public Sub RefreshDisplayProperty(ByVal oLineID As ObjectId, ByVal DispPropsFromLibrary As DataTable, ByVal addNew As Boolean, ByVal UpdateDefinition As Boolean, ByVal deleteUnused As Boolean)
            Dim Unused As New List(Of String)
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Dim oLine As Entity = acTrans.GetObject(oLineID, OpenMode.ForWrite)
                Dim oDoc As XDocument = ReadDisplayXml(acTrans, oLine)
                Dim oLibrary As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each oRow As DataRow In DispPropsFromLibrary.Rows
                    oLibrary(CStr(oRow.Item(1))) = CStr(oRow.Item(2))
                Next
                For Each oNode As XElement In oDoc.Root.Elements().ToList()
                    Dim strName As String = CStr(oNode.Attributes().First())
                    If oLibrary.ContainsKey(strName) Then
                        If UpdateDefinition Then oNode.Attributes().ElementAt(1).Value = oLibrary(strName)
                        oLibrary.Remove(strName)
                    ElseIf deleteUnused Then
                        oNode.Remove()
                        Unused.Add(strName)
                    End If
                Next
                If addNew Then
                    For Each oNew As KeyValuePair(Of String, String) In oLibrary
                        oDoc.Root.Add(New XElement("DisplayProperty", New XAttribute("InternalName", oNew.Key), New XAttribute("DisplayName", oNew.Value)))
                    Next
                End If
                WriteXrecord(acTrans, oLine, strDispProp, BufferFromXml(oDoc, ConXdataAppName))
                For Each strName As String In Unused
                    Dim oTexts As Dictionary(Of String, String) = GetDisplayTextHandles(oLine)
                    If Not oTexts.ContainsKey(strName) Then Continue For
                    Dim oTextId As ObjectId = ConvertHandleToObjectID(oTexts(strName))
                    If Not oTextId.IsNull AndAlso Not oTextId.IsErased Then acTrans.GetObject(oTextId, OpenMode.ForWrite).Erase()
                    ChangeDisplayTextHandles(oLine, Sub(x) x.SetAttributeValue(strName, Nothing))
                Next
                acTrans.Commit()
            End Using
        End Sub

        ''' <summary>Writes each display property's value from the connection's data (internal, model, design) into its text.</summary>
        Public Sub UpdateAllDisplayPropertyValue(ByVal oConnection As Object, ByVal oLineID As ObjectId)
            Dim Names As List(Of String)
            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartOpenCloseTransaction()
                Names = ReadDisplayXml(acTrans, acTrans.GetObject(oLineID, OpenMode.ForRead)).Root.Elements().Select(Function(x) CStr(x.Attributes().First())).ToList()
            End Using
            For Each strName As String In Names
                For Each oProps As HyDrawSystem.Properties In {oConnection.InternalProperties, oConnection.ModelData, oConnection.DesignData}
                    If oProps.PropertyExists(strName) Then UpdateDisplayText(oLineID, strName, oProps.Item(strName).Value)
                Next
            Next
        End Sub

        ''' <summary>Shows the spec's value as a display text of the line, in the caller's transaction.</summary>
        Public Sub AddOtherDisplayText(ByVal acTrans As Transaction, ByVal oLine As Polyline, ByVal oSpec As HyDrawSystem.PropertySpec)
            If Not oLine.IsWriteEnabled Then oLine.UpgradeOpen()
            Dim oText As MText = GetOrCreateText(acTrans, oLine, oSpec.InternalName)
            oText.Contents = If(oSpec.Value, String.Empty)
            oText.Visible = oSpec.Visible
        End Sub

        ''' <summary>Fills the connection's internal, model and design data from the line, in the caller's transaction.</summary>
        Public Sub ReadConnectionModelProperties(ByVal acTrans As Transaction, ByVal oEntity As Entity, ByVal oConnection As HyDrawSystem.Connection)
            Dim oDoc As XDocument = ReadPropertiesXml(acTrans, oEntity, ConXdataAppName)
            ReadSection(oDoc, "InternalProperties", oConnection.InternalProperties)
            ReadSection(oDoc, "ModelData", oConnection.ModelData)
            ReadSection(oDoc, "DesignData", oConnection.DesignData)
        End Sub
    End Class
End Namespace
