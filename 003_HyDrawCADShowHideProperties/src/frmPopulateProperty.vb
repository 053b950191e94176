' Builds a ticked list of display properties from the selected entities and, on OK, applies each
' row's tick back to the entities that carry that property. The constructor reads every entity
' once in a single transaction, choosing a reader by entity kind, and records each item's internal
' names in ItemProperties. btnOK_Click later matches the list rows against that dictionary.
' SetResourceManager must be called before construction, because the constructor reads the dialog
' title from the shared resource manager.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawSystem
Imports HyDrawCAD_Connections
Imports ObvaRia

''' <summary>
''' The show/hide dialog that ShowProproperty opens: it lists the display properties of the selected
''' symbols, ports, envelopes and connection lines once each, ticked when shown, and on OK shows the
''' ticked ones and hides the others on every selected item that has them.
''' </summary>
Public Class frmPopulateProperty
    Inherits System.Windows.Forms.Form

    Private Shared resManager As VestLocalization.ResManager
    Private ReadOnly objPropSymbol As SymbolProperty
    Private ReadOnly objPropConnection As ConnectionProperties
    ''' <summary>The internal names of the display properties of each selected item.</summary>
    Private ReadOnly ItemProperties As New Dictionary(Of ObjectId, List(Of String))
    ''' <summary>
    ''' Items are DisplayPropertySpec objects shown by their DispalyName property, and CheckOnClick
    ''' toggles a tick with a single click.
    ''' </summary>
    Friend WithEvents listProperties As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .DisplayMember = "DispalyName"}
    ''' <summary>
    ''' Its DialogResult closes a modal dialog with OK once the Click handler below has run.
    ''' </summary>
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Shared Sub SetResourceManager(ByVal oResManager As VestLocalization.ResManager)
        resManager = oResManager
    End Sub

    Public Sub New(ByVal SymbolsObjIDCol As ObjectIdCollection, ByVal oPropSymbol As SymbolProperty, ByVal oPropConnection As ConnectionProperties)
        objPropSymbol = oPropSymbol
        objPropConnection = oPropConnection
        Text = resManager.GetString("ShowHideProperties")
        Controls.Add(listProperties)
        Controls.Add(btnOK)
        AcceptButton = btnOK
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            For Each oId As ObjectId In SymbolsObjIDCol
                Dim ent As Entity = acTrans.GetObject(oId, OpenMode.ForRead)
                Dim HyDrawObject As Object = Nothing
                If TypeOf ent Is BlockReference Then
                    ' A block reference is read as a Port when its component type is PORT in any
                    ' case, and as a Component otherwise.
                    HyDrawObject = If(objPropSymbol.GetComponentType(ent).ToUpperInvariant = "PORT", New Port, New Component)
                    objPropSymbol.ReadData(ent, HyDrawObject)
                ElseIf TypeOf ent Is Polyline AndAlso objPropSymbol.IsEnvelope(ent) Then
                    HyDrawObject = New Envelope
                    objPropSymbol.ReadData(ent, HyDrawObject)
                ElseIf TypeOf ent Is Polyline Then
                    HyDrawObject = New Connection
                    objPropConnection.ReadData(ent, HyDrawObject)
                End If
                ' Entities of any other kind get no ItemProperties entry and add no rows.
                If HyDrawObject Is Nothing Then Continue For
                ItemProperties(oId) = New List(Of String)
                For Each oSpec As DisplayPropertySpec In HyDrawObject.Symbol.DisplayProperties
                    ' AccessoryID is neither listed nor recorded, so OK never changes it.
                    If oSpec.InternalName = "AccessoryID" Then Continue For
                    ItemProperties(oId).Add(oSpec.InternalName)
                    ' FindStringExact ignores case, so one row serves every spec with that display
                    ' name; the first such spec supplies the row. A row ends up ticked if any item
                    ' shows the property.
                    Dim index As Integer = listProperties.FindStringExact(oSpec.DispalyName)
                    If index < 0 Then index = listProperties.Items.Add(oSpec)
                    If oSpec.Visible Then listProperties.SetItemChecked(index, True)
                Next
            Next
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>Shows the ticked properties and hides the others on each item that has them.</summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' Each row's state is applied to every item whose recorded names include that row's
        ' internal name.
        For i = 0 To listProperties.Items.Count - 1
            Dim InternalName As String = listProperties.Items(i).InternalName
            Dim Visible As Boolean = listProperties.GetItemChecked(i)
            For Each oItem In ItemProperties
                If Not oItem.Value.Contains(InternalName) Then Continue For
                Dim ent As Entity
                ' The entity is opened again for each row, only to choose the branch below by its
                ' kind.
                Using acTrans As Transaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                    ent = acTrans.GetObject(oItem.Key, OpenMode.ForRead)
                End Using
                ' Only a block reference being shown that has no text yet goes through
                ' AddDisplayProperties; every other case toggles existing text.
                If TypeOf ent Is BlockReference AndAlso Visible AndAlso Not objPropSymbol.DisplayTextExist(oItem.Key, InternalName) Then
                    ' A property never shown has no text yet: it is added as the property manager adds it.
                    Dim oSettings As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
                    ' The 5 is divided by 25.4 in inch drawings, giving about 0.197, and is passed
                    ' as 5 otherwise.
                    objPropSymbol.AddDisplayProperties(oItem.Key, InternalName, objPropSymbol.GetApplicationTypeID(ent), objPropSymbol.GetComponentType(ent), oSettings.DisplayTextSize,
                        If(oSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.Inch, 5 / 25.4, 5), True, String.Empty, False, False, False, oSettings)
                ElseIf TypeOf ent Is BlockReference Then
                    objPropSymbol.ShowHideDisplayText(oItem.Key, InternalName, Visible)
                ElseIf objPropSymbol.IsEnvelope(ent) Then
                    objPropSymbol.ShowHideEnvelopeDisplayText(oItem.Key, InternalName, Visible)
                Else
                    ' Any other entity is a connection line, and it is passed as the entity itself
                    ' rather than its id.
                    objPropConnection.ShowHideDisplayText(ent, InternalName, Visible)
                End If
            Next
        Next
    End Sub
End Class
