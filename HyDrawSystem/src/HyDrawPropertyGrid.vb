' Shows one item or a whole hydraulic system in a property grid, with tab lists of accessories,
' linked CAD files and linked documents beneath it. Setting SelectedObject or SelectedObjects
' wraps each value in an ItemView, which supplies one SpecRow per PropertySpec. Each setter then
' refills the lists from the first selected object. Edits go through SpecRow.SetValue, which
' writes the PropertySpec and forwards the change to HyDSystem: through NotifyValueChanged when
' the spec has an Owner, otherwise to the system most recently passed to any grid. The buttons and
' list actions only raise events that carry the current list selection, so the host does the
' actual work.
Imports System.ComponentModel

''' <summary>
''' The property pane that the property manager (063) hosts twice, for the selected object and for
''' the whole system: a property grid with one row per property of the item (symbol, model and
''' design properties), a tool strip (save to library, design note, plugged port) and the item's
''' accessories, linked CAD files and linked documents, each list with its add and delete buttons.
''' The buttons only raise events; the host does the work. A value edited in the grid is set on its
''' PropertySpec and reported to the system last shown in a grid (HyDSystem.Notify...), whose
''' events write the change back to the drawing.
''' </summary>
Public Class HyDrawPropertyGrid
    Inherits UserControl

    Public Event ModelDataSaveButtonClick As EventHandler
    Public Event NoteButtonClick As EventHandler
    ''' <summary>
    ''' Carries the Checked state of the Plugged tool button, which toggles on each click.
    ''' </summary>
    Public Event PluggedPortClick(ByVal checkedstatus As Boolean)
    Public Event PropGridEnter(ByVal sender As Object, ByVal e As GridItem)
    ''' <summary>
    ''' Raised whenever the grid selection changes, including keyboard moves, not only on mouse
    ''' clicks; the GridItem is the newly selected row.
    ''' </summary>
    Public Event PropGridMouseClick(ByVal sender As Object, ByVal e As GridItem)
    Public Event SelectedGridItemChanged As SelectedGridItemChangedEventHandler
    Public Event AccessoryFetchButtonClick As EventHandler
    ''' <summary>
    ''' SelectedItem is the selected entry of the accessory list, or Nothing when no entry is
    ''' selected; the other delete and save events pass their own list's selection the same way.
    ''' </summary>
    Public Event AccessoryDeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)
    Public Event CADFilesFetchButtonClick As EventHandler
    Public Event CADFilesDeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)
    Public Event DocumentFetchButtonClick As EventHandler
    Public Event DocumentDeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)
    Public Event SystemAccessoryFetchButtonClick As EventHandler
    Public Event SystemAccessoryNewFetchButtonClick As EventHandler
    Public Event SystemAccessorySaveButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)
    Public Event SystemAccessoryDeleteButtonClick(ByVal sender As Object, ByVal e As EventArgs, ByVal SelectedItem As Object)

    ''' <summary>The system last shown in any grid; edits of its items are reported to it.</summary>
    Private Shared oLastSystem As HyDSystem

    Private ReadOnly oSplit As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
    Private ReadOnly oTools As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden}
    Private ReadOnly btnSave As New ToolStripButton("Save")
    Private ReadOnly btnNote As New ToolStripButton("Note")
    Private ReadOnly btnPlugged As New ToolStripButton("Plugged") With {.CheckOnClick = True}
    Private ReadOnly oGrid As New PropertyGrid With {.Dock = DockStyle.Fill, .ToolbarVisible = False}
    Private ReadOnly oTabs As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly tabAccessories As New TabPage("Accessories")
    Private ReadOnly lstAccessories As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "NameID"}
    Private ReadOnly lstCADFiles As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "FileName"}
    Private ReadOnly lstDocuments As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "FileName"}
    Private ReadOnly oToolTip As New ToolTip
    Private ReadOnly oAddButtons As New List(Of Button)
    Private ReadOnly oDeleteButtons As New List(Of Button)
    Private btnNewAccessory As Button
    Private btnSaveAccessory As Button
    ''' <summary>
    ''' oSelected drives ShowLists and the accessory actions. When several objects are shown, it
    ''' holds the first of them.
    ''' </summary>
    Private oSelected As Object
    Private oSelectedObjects As Object()

    Public Property ModelFetchButtonVisible As Boolean = True
    Public Property EnvelopeGridVisible As Boolean = True
    Public Property IncludeinPartListVisible As Boolean = True
    Public Property CompleteCartrigeInfoVisible As Boolean
    Public Property SymbolLibraryPathString As String = String.Empty

    Public Sub New()
        oTools.Items.AddRange(New ToolStripItem() {btnSave, btnNote, btnPlugged})
        AddHandler btnSave.Click, Sub(s, e) RaiseEvent ModelDataSaveButtonClick(Me, e)
        AddHandler btnNote.Click, Sub(s, e) RaiseEvent NoteButtonClick(Me, e)
        ' Reads Checked from the button itself rather than the event args, so handlers get the
        ' state as it is after the click.
        AddHandler btnPlugged.Click, Sub(s, e) RaiseEvent PluggedPortClick(btnPlugged.Checked)
        AddHandler oGrid.Enter, Sub(s, e) RaiseEvent PropGridEnter(Me, oGrid.SelectedGridItem)
        ' Forwards the grid's own event and also raises PropGridMouseClick with the new row.
        ' Editproperties relies on this to react to a picked property.
        AddHandler oGrid.SelectedGridItemChanged,
            Sub(s, e)
                RaiseEvent SelectedGridItemChanged(Me, e)
                RaiseEvent PropGridMouseClick(Me, e.NewSelection)
            End Sub
        ' After any edit, the three lists are rebuilt from the selected object so they show its
        ' current collections.
        AddHandler oGrid.PropertyValueChanged, Sub(s, e) ShowLists()

        tabAccessories.Controls.Add(lstAccessories)
        ' The accessory page is built first and with the extra New and Save buttons. Its add and
        ' delete handlers choose between system and item events at click time.
        tabAccessories.Controls.Add(ListButtons(lstAccessories, AddressOf AccessoryAdd, AddressOf AccessoryDelete, True))
        oTabs.TabPages.Add(tabAccessories)
        oTabs.TabPages.Add(ListPage("CAD Files", lstCADFiles, Sub(s, e) RaiseEvent CADFilesFetchButtonClick(Me, e),
                                    Sub(s, e) RaiseEvent CADFilesDeleteButtonClick(Me, e, lstCADFiles.SelectedItem)))
        oTabs.TabPages.Add(ListPage("Documents", lstDocuments, Sub(s, e) RaiseEvent DocumentFetchButtonClick(Me, e),
                                    Sub(s, e) RaiseEvent DocumentDeleteButtonClick(Me, e, lstDocuments.SelectedItem)))

        oSplit.Panel1.Controls.Add(oGrid)
        oSplit.Panel2.Controls.Add(oTabs)
        Controls.Add(oSplit)
        Controls.Add(oTools)
    End Sub

    ''' <summary>The item shown (a component, port, connection, envelope or the system).</summary>
    Public Property SelectedObject As Object
        Get
            Return oSelected
        End Get
        Set(value As Object)
            oSelected = value
            oSelectedObjects = Nothing
            ' View also records a HyDSystem as the shared last system, so showing a system here
            ' redirects later symbol edits in every grid.
            oGrid.SelectedObject = View(value)
            ShowLists()
        End Set
    End Property

    ''' <summary>Several items shown together; the grid lists the properties they share.</summary>
    Public Property SelectedObjects As Object()
        Get
            Return oSelectedObjects
        End Get
        Set(value As Object())
            oSelectedObjects = value
            ' An empty or Nothing array leaves no object for the lists. Otherwise the lists follow
            ' only the first object, for example its accessories, even when three items are
            ' selected.
            oSelected = If(value Is Nothing OrElse value.Length = 0, Nothing, value(0))
            ' Nothing becomes an empty array, so the grid is cleared rather than given a null.
            oGrid.SelectedObjects = If(value Is Nothing, New Object() {}, value.Select(Function(o) View(o)).ToArray())
            ShowLists()
        End Set
    End Property

    Public Property AcessoryGridVisible As Boolean
        Get
            Return oTabs.TabPages.Contains(tabAccessories)
        End Get
        Set(value As Boolean)
            ' This guard stops a second insertion of the same page; when the page is shown again
            ' it goes back to position 0, ahead of CAD Files and Documents.
            If value = AcessoryGridVisible Then Return
            If value Then oTabs.TabPages.Insert(0, tabAccessories) Else oTabs.TabPages.Remove(tabAccessories)
        End Set
    End Property

    Public Property ModelSaveButtonVisible As Boolean
        Get
            Return btnSave.Visible
        End Get
        Set(value As Boolean)
            btnSave.Visible = value
        End Set
    End Property

    Public Property ModelSaveButtonEnabled As Boolean
        Get
            Return btnSave.Enabled
        End Get
        Set(value As Boolean)
            btnSave.Enabled = value
        End Set
    End Property

    ''' <summary>Height of the property grid above the lists.</summary>
    Public Sub SetSpliterDistance(ByVal distance As Integer)
        ' Distances of zero or less, or not below the current height, are ignored and the split
        ' stays where it was.
        If distance > 0 AndAlso distance < oSplit.Height Then oSplit.SplitterDistance = distance
    End Sub

    ''' <summary>
    ''' Tool tips in the host's order: 1 save to library, 2 design note, 3 add new, 4 delete the
    ''' selected item (the others name buttons this pane does not show).
    ''' </summary>
    Public Sub SetToolTips(ByVal toolTips As String())
        ' At least five entries are required and entry 0 is never read. With four or fewer
        ' entries, nothing changes, not even the save and note tips.
        If toolTips Is Nothing OrElse toolTips.Length < 5 Then Return
        btnSave.ToolTipText = toolTips(1)
        btnNote.ToolTipText = toolTips(2)
        ' Each Add button registered by ListButtons gets the same tip, one per tab; the Delete
        ' buttons are handled likewise below.
        For Each oButton As Button In oAddButtons
            oToolTip.SetToolTip(oButton, toolTips(3))
        Next
        For Each oButton As Button In oDeleteButtons
            oToolTip.SetToolTip(oButton, toolTips(4))
        Next
    End Sub

    ''' <summary>Selects the grid row of the item whose item ID is given (the system grid lists its items by item ID).</summary>
    Public Sub HighLightItem(ByVal itemID As String)
        ' With no row selected there is no way into the grid tree, so nothing is highlighted.
        Dim oRoot As GridItem = oGrid.SelectedGridItem
        If oRoot Is Nothing Then Return
        ' The search climbs to the root so it covers every category, not only the branch of the
        ' current row.
        While oRoot.Parent IsNot Nothing
            oRoot = oRoot.Parent
        End While
        Dim oFound As GridItem = FindItem(oRoot, itemID)
        If oFound IsNot Nothing Then oFound.Select()
    End Sub

    ''' <summary>
    ''' Depth-first search that returns the first property row whose label matches exactly. Category
    ''' rows are walked into but never matched, so with a repeated item ID the earliest row wins.
    ''' </summary>
    Private Shared Function FindItem(ByVal oItem As GridItem, ByVal label As String) As GridItem
        If oItem.GridItemType = GridItemType.Property AndAlso oItem.Label = label Then Return oItem
        For Each oChild As GridItem In oItem.GridItems
            Dim oFound As GridItem = FindItem(oChild, label)
            If oFound IsNot Nothing Then Return oFound
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A HyDSystem becomes an ItemView with no item, a ComponentBase becomes an ItemView of that
    ''' item, and any other value is shown as it is.
    ''' </summary>
    Private Function View(ByVal value As Object) As Object
        Dim oSystem As HyDSystem = TryCast(value, HyDSystem)
        If oSystem IsNot Nothing Then
            oLastSystem = oSystem
            Return New ItemView(oSystem, Nothing)
        End If
        Dim oItem As ComponentBase = TryCast(value, ComponentBase)
        If oItem IsNot Nothing Then Return New ItemView(Nothing, oItem)
        Return value
    End Function

    Private Sub ShowLists()
        ' A system supplies its system accessories, a component its own, and anything else gives
        ' Nothing, which Fill turns into an empty list.
        Dim oAccessories As Accessories = If(TypeOf oSelected Is HyDSystem, DirectCast(oSelected, HyDSystem).Accessories,
                                             If(TypeOf oSelected Is ComponentBase, DirectCast(oSelected, ComponentBase).Accessories, Nothing))
        Fill(lstAccessories, oAccessories)
        ' Only components have linked data, so for a system both file lists end up empty.
        Dim oLinked As LinkedData = If(TypeOf oSelected Is ComponentBase, DirectCast(oSelected, ComponentBase).LinkedData, Nothing)
        Fill(lstCADFiles, If(oLinked Is Nothing, Nothing, oLinked.LinkedGeometries))
        Fill(lstDocuments, If(oLinked Is Nothing, Nothing, oLinked.LinkedDocuments))
    End Sub

    Private Shared Sub Fill(ByVal oList As ListBox, ByVal oItems As IEnumerable)
        ' The list is cleared before the Nothing check, so a missing collection never leaves stale
        ' entries behind.
        oList.Items.Clear()
        If oItems Is Nothing Then Return
        For Each oItem As Object In oItems
            oList.Items.Add(oItem)
        Next
    End Sub

    Private Sub AccessoryAdd(ByVal sender As Object, ByVal e As EventArgs)
        ' The event is chosen from the type of the current selection, so one Add button serves
        ' both system and item accessories.
        If TypeOf oSelected Is HyDSystem Then RaiseEvent SystemAccessoryFetchButtonClick(Me, e) Else RaiseEvent AccessoryFetchButtonClick(Me, e)
    End Sub

    Private Sub AccessoryDelete(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf oSelected Is HyDSystem Then
            RaiseEvent SystemAccessoryDeleteButtonClick(Me, e, lstAccessories.SelectedItem)
        Else
            RaiseEvent AccessoryDeleteButtonClick(Me, e, lstAccessories.SelectedItem)
        End If
    End Sub

    Private Function ListPage(ByVal title As String, ByVal oList As ListBox, ByVal onAdd As EventHandler, ByVal onDelete As EventHandler) As TabPage
        Dim oPage As New TabPage(title)
        oPage.Controls.Add(oList)
        oPage.Controls.Add(ListButtons(oList, onAdd, onDelete, False))
        Return oPage
    End Function

    ''' <summary>Add and delete buttons under a list; the accessory list also gets New and Save for system accessories.</summary>
    Private Function ListButtons(ByVal oList As ListBox, ByVal onAdd As EventHandler, ByVal onDelete As EventHandler, ByVal withSystemButtons As Boolean) As FlowLayoutPanel
        Dim oPanel As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        Dim btnAdd As New Button With {.Text = "Add", .AutoSize = True}
        Dim btnDelete As New Button With {.Text = "Delete", .AutoSize = True}
        AddHandler btnAdd.Click, onAdd
        AddHandler btnDelete.Click, onDelete
        ' The button is kept so SetToolTips can reach it later. SetToolTips only covers buttons
        ' already created here in the constructor.
        oAddButtons.Add(btnAdd)
        oDeleteButtons.Add(btnDelete)
        oPanel.Controls.Add(btnAdd)
        oPanel.Controls.Add(btnDelete)
        If withSystemButtons Then
            btnNewAccessory = New Button With {.Text = "New", .AutoSize = True}
            btnSaveAccessory = New Button With {.Text = "Save", .AutoSize = True}
            ' New and Save raise nothing unless a system is selected; for an item they do nothing.
            AddHandler btnNewAccessory.Click, Sub(s, e) If TypeOf oSelected Is HyDSystem Then RaiseEvent SystemAccessoryNewFetchButtonClick(Me, e)
            AddHandler btnSaveAccessory.Click, Sub(s, e) If TypeOf oSelected Is HyDSystem Then RaiseEvent SystemAccessorySaveButtonClick(Me, e, lstAccessories.SelectedItem)
            oPanel.Controls.Add(btnNewAccessory)
            oPanel.Controls.Add(btnSaveAccessory)
        End If
        Return oPanel
    End Function

    ''' <summary>
    ''' What the grid shows for an item: its symbol properties, then its visible model and design
    ''' properties; for the system, one read-only row per item (labelled by item ID) and the
    ''' system's own model and design properties.
    ''' </summary>
    Private Class ItemView
        Inherits CustomTypeDescriptor

        Private ReadOnly oRows As New PropertyDescriptorCollection(Nothing)

        ''' <summary>
        ''' oSystem is read only when oItem is Nothing; View always passes exactly one of the two.
        ''' </summary>
        Public Sub New(ByVal oSystem As HyDSystem, ByVal oItem As ComponentBase)
            If oItem IsNot Nothing Then
                ' The six symbol specs are always added, whatever their Visible flag. Only model
                ' and design specs are filtered in AddSpecs.
                For Each oSpec As PropertySpec In {oItem.Symbol.ItemID, oItem.Symbol.AssemblyID, oItem.Symbol.SymbolType,
                                                   oItem.Symbol.PhysicalConnection, oItem.Symbol.BalloonType, oItem.Symbol.FerruleID}
                    oRows.Add(New SpecRow(oSpec, "Symbol", oItem))
                Next
                AddSpecs(oItem.ModelData, "Model Data", oItem)
                AddSpecs(oItem.DesignData, "Design Data", oItem)
            Else
                ' Items are walked in the order components, ports, connections, envelopes. An item
                ' with a Nothing or empty ItemID gets no row.
                For Each oEntry As ComponentBase In oSystem.Components.Cast(Of ComponentBase)().Concat(oSystem.Ports).Concat(oSystem.Connections).Concat(oSystem.Envelopes)
                    Dim label As String = If(oEntry.Symbol.ItemID.Value, String.Empty).ToString()
                    ' These rows are read-only and carry no item, so SpecRow.SetValue can never
                    ' notify a system through them.
                    If label <> String.Empty Then oRows.Add(New SpecRow(New PropertySpec(label, label, oEntry.ComponentType) With {.CanWrite = False}, "Items", Nothing))
                Next
                AddSpecs(oSystem.ModelData, "Model Data", Nothing)
                AddSpecs(oSystem.DesignData, "Design Data", Nothing)
            End If
        End Sub

        Private Sub AddSpecs(ByVal oProps As Properties, ByVal category As String, ByVal oItem As ComponentBase)
            For Each oSpec As PropertySpec In oProps
                If oSpec.Visible Then oRows.Add(New SpecRow(oSpec, category, oItem))
            Next
        End Sub

        Public Overrides Function GetProperties() As PropertyDescriptorCollection
            ' The attribute filters passed in are ignored, so the grid always gets every row built
            ' in the constructor.
            Return oRows
        End Function

        Public Overrides Function GetProperties(ByVal attributes As Attribute()) As PropertyDescriptorCollection
            Return oRows
        End Function

        Public Overrides Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object
            Return Me
        End Function
    End Class

    ''' <summary>One grid row: a PropertySpec shown by its display name, edited as text.</summary>
    Private Class SpecRow
        Inherits PropertyDescriptor

        Private ReadOnly oSpec As PropertySpec
        Private ReadOnly oItem As ComponentBase

        Public Sub New(ByVal spec As PropertySpec, ByVal category As String, ByVal item As ComponentBase)
            ' The descriptor Name is the InternalName, which handlers such as Editproperties use
            ' to find the spec again. The shown label is Name, or InternalName when Name is empty.
            MyBase.New(spec.InternalName, {New CategoryAttribute(category), New DisplayNameAttribute(If(spec.Name = String.Empty, spec.InternalName, spec.Name))})
            oSpec = spec
            oItem = item
        End Sub

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return GetType(ItemView)
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return Not oSpec.CanWrite
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                ' Every row is typed as String, so the grid edits values as text and SetValue
                ' receives the edited string.
                Return GetType(String)
            End Get
        End Property

        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            ' Returning False makes the grid show every value in normal weight, never bold as
            ' changed from a default.
            Return False
        End Function

        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' A Nothing value shows as an empty string; any other value shows through ToString.
            Return If(oSpec.Value, String.Empty).ToString()
        End Function

        ''' <summary>Sets the value; a model or design property reports it to its item's system itself (here when the system has read
        ''' the item again since it was shown), the symbol's own ones are reported here to the system that holds its entity.</summary>
        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            Dim oldValue As Object = oSpec.Value
            oSpec.Value = value
            ' When the spec has an Owner and the value changed, ReadAgain True flips the identity
            ' test in NotifyValueChanged. The systems reached are those whose entity with this
            ' ShapeID now maps to a different ComponentBase than oItem.
            If oSpec.Owner IsNot Nothing AndAlso oItem IsNot Nothing AndAlso Not String.Equals(oldValue, oSpec.Value) Then HyDSystem.NotifyValueChanged(oItem, oSpec, oldValue, True)
            ' A spec without an Owner, such as a symbol property, is reported only when the last
            ' shown system still holds an item for this ShapeID. A row with no item, such as a
            ' system row, never reports.
            If oSpec.Owner Is Nothing AndAlso oItem IsNot Nothing AndAlso oLastSystem IsNot Nothing AndAlso oLastSystem.GetItembyID(oItem.Symbol.ShapeID) IsNot Nothing Then
                oLastSystem.NotifyObjectPropertyChanged(oItem, oSpec, oldValue)
            End If
        End Sub
    End Class

End Class
