Imports HyDrawSystem
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager

    ''' <summary>
    ''' Lets the user pick the connection line's size from the library's Size table; the size is
    ''' kept in the line's model data and shown again in the grid.
    ''' </summary>
    Private Sub ConnectionLineSizeForm(ByVal oConnection As Connection)
        Dim oDialog As New SelectFromMasterList("Size")
        If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(oDialog) <> DialogResult.OK OrElse oDialog.SelectedItem = String.Empty Then Return
        Dim oSpec As New PropertySpec("Size", "Size", oDialog.SelectedItem)
        oConnection.ModelData.AddProperty(oSpec)
        Dim oConnectionProperties As New HyDrawCAD_Connections.ConnectionProperties(oDocument)
        Dim oLineID As ObjectId = oConnectionProperties.ConvertHandleToObjectID(oConnection.Symbol.ShapeID)
        oConnectionProperties.UpdateDisplayPropertyValue(oConnection, oLineID, oSpec)
        HyDrawPropertyGrid.SelectedObject = oConnection
    End Sub

    ''' <summary>A linked document from a library row: file name, description, folder (common path joined with the file path) and whether it is external.</summary>
    Private Function PopulateLinkedDoc(ByVal LinkedDocDataRow As DataRow) As LinkedDocument
        Dim oLinkedDoc As New LinkedDocument
        Dim FilePath As String = LinkedDocDataRow(3).ToString()
        Dim CommonPath As String = LinkedDocDataRow(4).ToString()
        Dim IsExternal As Boolean = CBool(LinkedDocDataRow(5))
        Dim strSeparator As String = If(IsExternal, "/", "\")
        oLinkedDoc.FileName = LinkedDocDataRow(1).ToString()
        oLinkedDoc.Description = LinkedDocDataRow(2).ToString()
        oLinkedDoc.FolderPath = CommonPath & If(FilePath.StartsWith(strSeparator), "", strSeparator) & FilePath
        Return oLinkedDoc
    End Function

End Class

End Namespace
