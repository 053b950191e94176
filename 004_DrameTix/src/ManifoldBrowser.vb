Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Collections.Generic
Imports VelviNex
Imports VESTDataInterFace
Imports System.Xml
Imports System.Drawing
Imports System.Windows.Forms
Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

#Region "private void PopulatePageSheet()"
    ''' <summary>
    ''' Builds the manifold property XML from the panel's controls and saves it. If the stored
    ''' properties are blank it starts from the defaults. A parse failure returns without saving,
    ''' so the stored properties are kept as they are.
    ''' </summary>
    Private Sub PopulatePageSheet()
        Dim cavityPropBagXml As String = ReadManifoldProperties()
        If cavityPropBagXml.Trim = String.Empty Then
            cavityPropBagXml = GetDefaultManifoldProps()
        End If
        Dim test As New XmlDocument
        Try
            test.LoadXml(cavityPropBagXml)
        Catch ex As Exception
            Return
        End Try
        ' The document element is treated as the root. Its attributes are overwritten in
        ' place, so any attribute the code does not touch keeps its stored value.
        If test.ChildNodes.Count > 0 Then
            Dim root As XmlNode = test.DocumentElement
            If root.Attributes.Count > 0 Then
                root.Attributes.GetNamedItem("Manifold_Material").InnerXml = PublicFunctions.ReplaceSpecialCharatersInXmlString(BlankSizeComb.Text)
                root.Attributes.GetNamedItem("Blank_Sizes_To_Use").InnerXml = PublicFunctions.ReplaceSpecialCharatersInXmlString(BlankSizeComb.Text)
                ' GetNamedItem returns Nothing when ManifoldPressure is absent, so this Try also
                ' absorbs a property bag that lacks that attribute.
                Try
                    root.Attributes.GetNamedItem("ManifoldPressure").InnerXml = TxtManifoldPressure.Text
                Catch ex As System.Exception
                End Try
            End If

            Dim nBH As XmlNode = root.SelectSingleNode("Mounting_Hole")
            Dim CavityName As String = ""
            If nBH.Attributes.Count > 0 Then
                ' The radio buttons map to codes: through gives "1", threaded gives "2", and
                ' anything else, including None, gives "0".
                If thruRdBtn.Checked Then
                    nBH.Attributes.GetNamedItem("is_Through").InnerXml = "1"
                ElseIf ThrdedRdBtn.Checked Then
                    nBH.Attributes.GetNamedItem("is_Through").InnerXml = "2"
                Else
                    nBH.Attributes.GetNamedItem("is_Through").InnerXml = "0"
                End If
                ' The hole count is either 0 or 2. For example, any choice other than None writes
                ' 2.
                If NoneRdioBtn.Checked Then
                    nBH.Attributes.GetNamedItem("No_Of_Holes").InnerXml = 0
                Else
                    nBH.Attributes.GetNamedItem("No_Of_Holes").InnerXml = 2
                End If

                ' CavityName is added with a "BH" value when the stored XML lacks it, so the
                ' assignment below always finds the attribute.
                If nBH.Attributes.GetNamedItem("CavityName") Is Nothing Then
                    Dim attr_Name As XmlAttribute = nBH.OwnerDocument.CreateAttribute("CavityName")
                    attr_Name.InnerXml = "BH"
                    nBH.Attributes.Append(attr_Name)
                End If

                ' The field starts as Nothing, and in Visual Basic Nothing equals String.Empty.
                ' Until a name is assigned, "BH" is written.
                If MountingHoleCavityName = String.Empty Then
                    nBH.Attributes.GetNamedItem("CavityName").InnerXml = "BH"
                Else
                    nBH.Attributes.GetNamedItem("CavityName").InnerXml = MountingHoleCavityName
                End If

            End If
        End If

        SaveManifoldProperies(test.InnerXml)
    End Sub
#End Region


    Private Sub DGVCavityInfo_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DGVCavityInfo.CellMouseClick
        ' Only column 2 reacts, and RowIndex -1 (the header row) is excluded.
        If e.ColumnIndex = 2 And e.RowIndex <> -1 Then
            Me.oselectedRowIndex = e.RowIndex
            Me.oSelectedColumnIndex = e.ColumnIndex
            Dim rowheight As Integer = DGVCavityInfo.Rows(e.RowIndex).Height
            Dim dgvcelerect As Rectangle
            ' The cell rectangle is relative to the grid. Adding the grid's Left and Top moves it
            ' into this control's coordinates, and adding one row height drops the list box just
            ' below the clicked cell.
            dgvcelerect = DGVCavityInfo.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
            dgvcelerect.X = dgvcelerect.X + DGVCavityInfo.Left
            dgvcelerect.Y = dgvcelerect.Y + (DGVCavityInfo.Top + rowheight)
            oFaceListBox.Location = New Point(dgvcelerect.X, dgvcelerect.Y)
            oFaceListBox.BringToFront()
            ' Each cell's Tag holds its own open/closed state. A cell with no Tag yet compares
            ' unequal to "TRUE", so the first click opens the list.
            If DGVCavityInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag = "TRUE" Then
                oFaceListBox.Visible = False
                DGVCavityInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag = "FALSE"
            Else
                oFaceListBox.Visible = True
                DGVCavityInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag = "TRUE"

                oFaceListBox.MultiColumn = True
                Me.UpdateFaceSelectText()
                ' Once the list is opened, the cell's value is reset to the first item of the
                ' PreferaedFace column.
                DGVCavityInfo.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = PreferaedFace.Items(0)
            End If

        Else

        End If
    End Sub
    Private Sub oFaceListBox_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles oFaceListBox.ItemCheck

        ' Item 0 excludes all the others. Checking it clears items 1 onward, and checking any
        ' other item clears item 0. The nested ItemCheck events raised by SetItemChecked carry
        ' NewValue Unchecked and so change nothing more.
        If e.Index = 0 Then
            If e.NewValue = System.Windows.Forms.CheckState.Checked Then
                For i As Int32 = 1 To oFaceListBox.Items.Count - 1
                    oFaceListBox.SetItemChecked(i, False)
                Next
            End If
        Else
            If e.NewValue = System.Windows.Forms.CheckState.Checked Then
                oFaceListBox.SetItemChecked(0, False)
            End If
        End If
    End Sub

    Private Sub oFaceListBox_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles oFaceListBox.SelectedIndexChanged
        Me.UpdateFaceSelectText()
        ' This writes to the cell stored by the last column-2 click, not to the current grid
        ' selection.
        DGVCavityInfo.Rows(oselectedRowIndex).Cells(oSelectedColumnIndex).Value = PreferaedFace.Items(0)
    End Sub

    Private Sub CavityBrowser_Leave(sender As Object, e As System.EventArgs) Handles Me.Leave
        Try
            ' Errors from reading or setting the system variable are swallowed. Line weights are
            ' turned off and the highlight is removed only when LWDISPLAY is currently 1.
            If Core.Application.GetSystemVariable("LWDISPLAY") = 1 Then
                Core.Application.SetSystemVariable("LWDISPLAY", 0)
                UnHighLightAllNet()
            End If
        Catch

        End Try
    End Sub

    Private Sub DGVCavityInfo_ColumnWidthChanged(sender As Object, e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DGVCavityInfo.ColumnWidthChanged
        ' This keeps the face list the same width as the PreferaedFace column whenever any grid
        ' column is resized.
        Me.oFaceListBox.Width = Me.PreferaedFace.Width
    End Sub

    Private Sub CavityBrowser_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Try
            ' Unlike the Leave handler, this only resets LWDISPLAY and does not call
            ' UnHighLightAllNet.
            If Core.Application.GetSystemVariable("LWDISPLAY") = 1 Then
                Core.Application.SetSystemVariable("LWDISPLAY", 0)
            End If
        Catch
        End Try
    End Sub


#Region "Private Class MyCavity"
    ''' <summary>
    ''' Wraps a Cavity so that converting it to a string, as list controls do, yields the cavity's
    ''' name.
    ''' </summary>
    Private Class MyCavity

        Private objXD As PrideLia.Cavity

        Public Property Cavity() As PrideLia.Cavity
            Get
                Return Me.objXD
            End Get
            Set(ByVal value As PrideLia.Cavity)
                Me.objXD = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return Cavity.CavityName
        End Function
    End Class

#End Region

#Region "acDoc.CommandWillStart"
    ''' <summary>
    ''' This runs before every command of acDoc, whatever the handler's name says. Inactive
    ''' documents and a Nothing document are ignored.
    ''' </summary>
    Private Sub acDoc_CloseWillStart(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs) Handles acDoc.CommandWillStart

        Try
            If acDoc Is Nothing Then
                Return
            End If

            If Not acDoc.IsActive Then
                Return
            End If

            ' This is a substring test. A command matches when its upper-cased global name appears
            ' anywhere in the pipe-separated text.
            If "_SAVEAS|_QSAVE|CLOSE".Contains(e.GlobalCommandName.ToUpperInvariant) Then
                UnHighLightAllNet()
                Dim treeViewer As TreeView = ManifoldBrowserHI
                If treeViewer.Nodes.Count > 0 Then
                    If treeViewer.SelectedNode IsNot Nothing Then
                        treeViewer.SelectedNode = Nothing
                    End If
                End If
            End If

        Catch ex As System.Exception

        End Try


    End Sub
#End Region

    'Others:

End Class

Public Class NodeSorter
    Inherits System.Collections.Generic.Comparer(Of TreeNode)
#Region "Public Overrides"
    ''' <summary>
    ''' Only pairs of root nodes whose text both starts with "NET" are ordered. Every other pair
    ''' returns 0 and counts as equal.
    ''' </summary>
    Public Overrides Function Compare(ByVal x As System.Windows.Forms.TreeNode, ByVal y As System.Windows.Forms.TreeNode) As Integer

        Dim result As Integer

        If x.Parent Is Nothing And y.Parent Is Nothing Then   ' This is a root node
            If x.Text.StartsWith("NET") And y.Text.StartsWith("NET") Then
                ' Shorter names sort first, so net numbers order numerically. For example, "NET2"
                ' against "NET10" gives 4 - 5 = -1. Names of equal length fall back to an ordinary
                ' string comparison.
                If Not x.Text.Length = y.Text.Length Then
                    result = x.Text.Length - y.Text.Length
                Else
                    result = String.Compare(x.Text, y.Text)
                End If
            Else

            End If
        Else    'This one is not a root node

        End If

        Return result

    End Function
#End Region
End Class
#Region "Structure Net Conn Info"
''' <summary>
''' As a structure, NetInfo is copied by value. Assigning it or passing it ByVal duplicates all four
''' fields.
''' </summary>
Structure NetInfo
    Public PortID As String
    Public Flow As Double
    Public ConnType As String
    Public NetName As String
End Structure
#End Region
