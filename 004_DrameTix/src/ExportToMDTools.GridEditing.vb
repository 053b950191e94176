Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports Microsoft.Win32
Imports VestLocalization
Imports System.Xml
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

    Private Const msgboxCaption As String = "Export to MDTools"

#Region "Components tab Designer Variables"
#End Region

#Region "Orifice tab Designer Variables"
#End Region

#Region "Ports tab Designer Variables"
#End Region

#Region "Manifold tab Designer Variables"

#End Region

#Region "Components Tab"

    ''' <summary>
    ''' Writes the edited cell's text as StampingText on every component whose ItemID equals the
    ''' row's column 0 value. The loop does not stop at the first match, so duplicate ItemIDs all
    ''' receive the text. Empty text shows a message and leaves the loop before anything is written.
    ''' </summary>
    Private Sub DataGridComponents_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridComponents.CellEndEdit

        Dim newEditText As String = DataGridComponents.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        Dim ItemID As String = DataGridComponents.Rows(e.RowIndex).Cells(0).Value
        For i As Integer = 0 To hydSysComp.Count - 1

            If (ItemID = hydSysComp.Item(i).Symbol.ItemID.Value) Then
                Try
                    ' The empty check sits inside the ItemID match, so the message appears only
                    ' when the row's item exists in the collection.
                    If newEditText = String.Empty Then
                        MsgBox(resManager.GetString("StampingTextCanNotBeNull"), MsgBoxStyle.OkOnly, msgboxCaption)
                        Exit For
                    End If
                    hydSysComp.Item(i).InternalProperties("StampingText").Value = newEditText
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgboxCaption)
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' Enables cavity assignment for any row. The output button is enabled only when the cavity
    ''' cell in column 2 holds non-whitespace text.
    ''' </summary>
    Private Sub DataGridComponents_RowEnter(Sender As Object, e As DataGridViewCellEventArgs) Handles DataGridComponents.RowEnter

        If DataGridComponents.CurrentRow Is Nothing Then
            Exit Sub
        End If

        AsgnCompCavityBtn.Enabled = True
        If DataGridComponents.Rows(e.RowIndex).Cells(2).Value.ToString().Trim() <> "" Then
            ComponentOutBtn.Enabled = True
        Else
            ComponentOutBtn.Enabled = False
        End If

    End Sub

#End Region

#Region "Port Tab"

    ''' <summary>
    ''' Same flow as the components grid: items are matched by the ItemID in column 0, every
    ''' matching port gets the text, and empty text is rejected with a message before any write.
    ''' </summary>
    Private Sub DataGridPorts_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridPorts.CellEndEdit

        Dim newEditText As String = DataGridPorts.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        Dim ItemID As String = DataGridPorts.Rows(e.RowIndex).Cells(0).Value
        For i As Integer = 0 To hydSysPort.Count - 1

            If (ItemID = hydSysPort.Item(i).Symbol.ItemID.Value) Then
                Try
                    If newEditText = String.Empty Then
                        MsgBox(resManager.GetString("StampingTextCanNotBeNull"), MsgBoxStyle.OkOnly, msgboxCaption)
                        Exit For
                    End If
                    hydSysPort.Item(i).InternalProperties("StampingText").Value = newEditText
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgboxCaption)
                End Try
            End If
        Next

    End Sub


    ''' <summary>
    ''' Port rows keep the cavity name in column 1 rather than column 2 as on the components grid,
    ''' so column 1 decides whether AssgnPortCompOutBtn is enabled.
    ''' </summary>
    Private Sub DataGridPorts_RowEnter(Sender As Object, e As DataGridViewCellEventArgs) Handles DataGridPorts.RowEnter

        If DataGridPorts.CurrentRow Is Nothing Then
            Exit Sub
        End If

        AsgnPortCavityBtn.Enabled = True
        If DataGridPorts.Rows(e.RowIndex).Cells(1).Value.ToString().Trim() <> "" Then
            AssgnPortCompOutBtn.Enabled = True
        Else
            AssgnPortCompOutBtn.Enabled = False
        End If

    End Sub

#End Region

#Region "Orifice Tab"

    ''' <summary>
    ''' Same flow as the other CellEndEdit handlers, except the empty-text check sits outside the
    ''' Try, so only the ShapeID split and the StampingText write are guarded.
    ''' </summary>
    Private Sub DataGridOrifice_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridOrifice.CellEndEdit

        Dim newEditText As String = DataGridOrifice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        Dim ItemID As String = DataGridOrifice.Rows(e.RowIndex).Cells(0).Value
        For i As Integer = 0 To hydSysOrifice.Count - 1

            If (ItemID = hydSysOrifice.Item(i).Symbol.ItemID.Value) Then

                If newEditText = String.Empty Then
                    MsgBox(resManager.GetString("StampingTextCanNotBeNull"), MsgBoxStyle.OkOnly, msgboxCaption)
                    Exit For
                End If

                Dim varList() As String
                Try
                    varList = hydSysOrifice.Item(i).Symbol.ShapeID.Split(New Char() {":"c})
                    hydSysOrifice.Item(i).InternalProperties("StampingText").Value = newEditText

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly, msgboxCaption)
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' The orifice grid has only the assign button; no output button depends on a cavity cell here.
    ''' </summary>
    Private Sub DataGridOrifice_RowEnter(Sender As Object, e As DataGridViewCellEventArgs) Handles DataGridOrifice.RowEnter

        If DataGridOrifice.CurrentRow Is Nothing Then
            Exit Sub
        End If

        AsgnCavOrificeBtn.Enabled = True

    End Sub

    ''' <summary>
    ''' Fills FaceConstraints only when it is blank, leaving a stored value untouched. 63 is the sum
    ''' of the six face bits (1+2+4+8+16+32), so subtracting the mounting face's bit leaves every
    ''' other face set. With mounting face Bottom this gives 63 - 4 = 59; if the combo text matches
    ''' no face, GetFaceIndex returns 0 and the value stays 63.
    ''' </summary>
    Private Function SetDefaultFaceConstraints(ByRef intProperty As HyDrawSystem.InternalProps) As Boolean

        If (intProperty("FaceConstraints").Value = String.Empty) Then
            Dim nIndex As Integer = GetFaceIndex(MountFaceComb.Text)
            intProperty("FaceConstraints").Value = 63 - nIndex
        End If

    End Function

    ''' <summary>
    ''' Linear, case-sensitive exact search. Returns True on the first match; when the loop ends
    ''' without one, including for an empty array, the function returns the Boolean default False.
    ''' </summary>
    Private Function CheckMultiplePortName(oArr As String(), PortaName As String) As Boolean

        For i As Integer = 0 To oArr.Length - 1

            If oArr(i) = PortaName Then
                Return True
            End If

        Next

    End Function

    ''' <summary>
    ''' Used when nothing is stored in the drawing. PopulatePageSheet reads children by position, so
    ''' the order must stay title block, wall thickness, mounting hole, face properties, and the
    ''' Face elements must stay in index order 1, 2, 4, 8, 16, 32. Mounting_Face 4 is Bottom in
    ''' GetFaceIndex, and face 4 is the one marked free of valves and ports.
    ''' </summary>
    Private Function GetDefaultManifoldProps() As String
        Dim defaultXml As String = "<Manifold Manifold_Material=""Aluminum"" Mounting_Face=""4"" Slenderness_Ratio= "

        ' The Slenderness_Ratio value is split across two concatenations. Whitespace around the
        ' equals sign is valid XML, so the joined string still parses.
        defaultXml += " ""25"" XDrill_Standard_To_Use=""SAE"" Blank_Sizes_To_Use=""My Custom Size"" Drill_Sizes_To_Use=""My Custom Size"" Design_Unit=""Inches""> "

        defaultXml += "<Title_Block_Info DWG_No=""QM"" Title=""DWGTitle"" Customer=""Customer"" DrawnBy=""QM"" CheckedBy=""QM"" ApprovedBy=""QM"" Projection_Type=""Third Angle""/> <Wall_Thickness Inside_Block=""0.188"" Block_Surface=""0.03""/> "
        defaultXml += "<Mounting_Hole is_Through=""False"" No_Of_Holes=""2"" CavityName=""BH""/> "
        defaultXml += "<Face_Properties> <Face Face_Index=""1"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> <Face Face_Index=""2"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> <Face Face_Index=""4"" Is_Free_Of_Valves=""True"" Is_Free_Of_Ports=""True""/> <Face Face_Index=""8"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> <Face Face_Index=""16"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> <Face Face_Index=""32"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> </Face_Properties></Manifold>"

        Return defaultXml
    End Function

    ''' <summary>
    ''' Merges the form's controls into the stored manifold XML, or the default XML, and saves it. A
    ''' non-numeric slenderness, wall thickness or clearance value returns early, so nothing is
    ''' saved, not even fields already changed in memory. Nodes are found by position rather than by
    ''' name, so this depends on the layout built in GetDefaultManifoldProps.
    ''' </summary>
    Private Sub PopulatePageSheet()
        Dim getMDProps As String = ReadManifoldProperties()
        ' An empty or whitespace-only stored string means no properties have been saved yet, so
        ' the defaults are used.
        If (getMDProps.Trim() = String.Empty) Then
            getMDProps = GetDefaultManifoldProps()
        End If
        Dim ppElement As XmlDocument = New XmlDocument()
        Try
            ppElement.LoadXml(getMDProps)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

        If ppElement.ChildNodes.Count > 0 Then
            Dim pr_k As XmlNode = ppElement.DocumentElement
            If (pr_k.Attributes.Count > 0) Then
                ' Stores the face bit rather than the name: Bottom becomes 4, and unrecognised
                ' text becomes 0.
                pr_k.Attributes.GetNamedItem("Mounting_Face").InnerXml = GetFaceIndex(MountFaceComb.Text)
                If Not IsNumeric(SlenderTxtBox.Text) Then
                    MsgBox(resManager.GetString("InvalidFormatForSlendernessRatioValuePleaseEnterANumericValue"), MsgBoxStyle.OkOnly, msgboxCaption)
                    Exit Sub
                End If
                pr_k.Attributes.GetNamedItem("Slenderness_Ratio").InnerXml = SlenderTxtBox.Text
                ' Combo texts go through ReplaceSpecialCharatersInXmlString because assigning
                ' InnerXml parses the text as markup. The numeric textboxes were already checked
                ' with IsNumeric.
                pr_k.Attributes.GetNamedItem("XDrill_Standard_To_Use").InnerXml = ReplaceSpecialCharatersInXmlString(XDrillComb.Text)
                pr_k.Attributes.GetNamedItem("Blank_Sizes_To_Use").InnerXml = ReplaceSpecialCharatersInXmlString(BlankSizeComb.Text)
                pr_k.Attributes.GetNamedItem("Drill_Sizes_To_Use").InnerXml = ReplaceSpecialCharatersInXmlString(DrillDiaComb.Text)
            End If

            ' The title block node is located but not changed, so its values stay as loaded.
            Dim pr_titleblock As XmlNode = pr_k.ChildNodes.Item(0)
            ' Child 1 holds wall thickness, child 2 the mounting hole and child 3 the face list,
            ' matching the default layout.
            Dim pr_wallT As XmlNode = pr_k.ChildNodes.Item(1)
            If (pr_wallT.Attributes.Count > 0) Then
                ' Both numeric checks run before either wall attribute is written.
                If Not IsNumeric(WallThickTxtBox.Text) Then
                    MsgBox(resManager.GetString("InvalidFormatForWallThicknessValuePleaseEnterANumericValue"), MsgBoxStyle.OkOnly, msgboxCaption)
                    Exit Sub
                End If
                If Not IsNumeric(ClearanceTxtBox.Text) Then
                    MsgBox(resManager.GetString("InvalidFormatForBlockSurfaceClearanceValuePleaseEnterANumericValue"), MsgBoxStyle.OkOnly, msgboxCaption)
                    Exit Sub
                End If
                pr_wallT.Attributes.GetNamedItem("Inside_Block").InnerXml = WallThickTxtBox.Text
                pr_wallT.Attributes.GetNamedItem("Block_Surface").InnerXml = ClearanceTxtBox.Text
            End If

            Dim pr_mountingHole As XmlNode = pr_k.ChildNodes.Item(2)
            If pr_mountingHole.Attributes.Count > 0 Then
                If thruRdBtn.Checked = True Then
                    pr_mountingHole.Attributes.GetNamedItem("is_Through").InnerXml = "1"
                Else
                    pr_mountingHole.Attributes.GetNamedItem("is_Through").InnerXml = "0"
                End If

                If NoneRdioBtn.Checked = True Then
                    pr_mountingHole.Attributes.GetNamedItem("No_Of_Holes").InnerXml = 0
                Else
                    pr_mountingHole.Attributes.GetNamedItem("No_Of_Holes").InnerXml = 2
                End If

                ' Stored XML may lack CavityName. Appending it first ensures the GetNamedItem
                ' calls below find a node.
                If (pr_mountingHole.Attributes.GetNamedItem("CavityName") Is Nothing) Then
                    Dim pAttribute1 As XmlAttribute = pr_mountingHole.OwnerDocument.CreateAttribute("CavityName")
                    pAttribute1.InnerXml = "BH"
                    pr_mountingHole.Attributes.Append(pAttribute1)
                End If

                ' In VB, Nothing compares equal to String.Empty, so an unset
                ' MountingHoleCavityName also falls back to BH.
                If (MountingHoleCavityName = String.Empty) Then
                    pr_mountingHole.Attributes.GetNamedItem("CavityName").InnerXml = "BH"
                Else
                    pr_mountingHole.Attributes.GetNamedItem("CavityName").InnerXml = MountingHoleCavityName
                End If
            End If

            ' Face child i is treated as face bit 2^i: 0 Top (1), 1 Front (2), 2 Bottom (4), 3
            ' Left (8), 4 Right (16), 5 Back (32). Each branch rewrites Face_Index to that fixed
            ' bit whatever the checkbox state, so the indices always follow this order.
            Dim pr_face_properties As XmlNode = pr_k.ChildNodes.Item(3)

            If pr_face_properties.ChildNodes.Count > 0 Then
                ' Valve and port flags for the same face are set independently, so a face can be
                ' free of valves while still allowing ports.
                If BckVChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(5).Attributes.GetNamedItem("Face_Index").InnerXml = 32
                    pr_face_properties.ChildNodes.Item(5).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(5).Attributes.GetNamedItem("Face_Index").InnerXml = 32
                    pr_face_properties.ChildNodes.Item(5).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "False"
                End If

                If BckPChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(5).Attributes.GetNamedItem("Face_Index").InnerXml = 32
                    pr_face_properties.ChildNodes.Item(5).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(5).Attributes.GetNamedItem("Face_Index").InnerXml = 32
                    pr_face_properties.ChildNodes.Item(5).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "False"
                End If

                If RightChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(4).Attributes.GetNamedItem("Face_Index").InnerXml = 16
                    pr_face_properties.ChildNodes.Item(4).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(4).Attributes.GetNamedItem("Face_Index").InnerXml = 16
                    pr_face_properties.ChildNodes.Item(4).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "False"
                End If

                If RghtPChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(4).Attributes.GetNamedItem("Face_Index").InnerXml = 16
                    pr_face_properties.ChildNodes.Item(4).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(4).Attributes.GetNamedItem("Face_Index").InnerXml = 16
                    pr_face_properties.ChildNodes.Item(4).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "False"
                End If

                If LftVChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(3).Attributes.GetNamedItem("Face_Index").InnerXml = 8
                    pr_face_properties.ChildNodes.Item(3).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(3).Attributes.GetNamedItem("Face_Index").InnerXml = 8
                    pr_face_properties.ChildNodes.Item(3).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "False"
                End If

                If LftPChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(3).Attributes.GetNamedItem("Face_Index").InnerXml = 8
                    pr_face_properties.ChildNodes.Item(3).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(3).Attributes.GetNamedItem("Face_Index").InnerXml = 8
                    pr_face_properties.ChildNodes.Item(3).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "False"
                End If

                If BtmVchk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(2).Attributes.GetNamedItem("Face_Index").InnerXml = 4
                    pr_face_properties.ChildNodes.Item(2).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(2).Attributes.GetNamedItem("Face_Index").InnerXml = 4
                    pr_face_properties.ChildNodes.Item(2).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "False"
                End If

                If BtmPChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(2).Attributes.GetNamedItem("Face_Index").InnerXml = 4
                    pr_face_properties.ChildNodes.Item(2).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(2).Attributes.GetNamedItem("Face_Index").InnerXml = 4
                    pr_face_properties.ChildNodes.Item(2).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "False"
                End If

                If FrontVChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(1).Attributes.GetNamedItem("Face_Index").InnerXml = 2
                    pr_face_properties.ChildNodes.Item(1).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(1).Attributes.GetNamedItem("Face_Index").InnerXml = 2
                    pr_face_properties.ChildNodes.Item(1).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "False"
                End If

                If FrntPChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(1).Attributes.GetNamedItem("Face_Index").InnerXml = 2
                    pr_face_properties.ChildNodes.Item(1).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(1).Attributes.GetNamedItem("Face_Index").InnerXml = 2
                    pr_face_properties.ChildNodes.Item(1).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "False"
                End If

                'Top
                If TopVChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(0).Attributes.GetNamedItem("Face_Index").InnerXml = 1
                    pr_face_properties.ChildNodes.Item(0).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(0).Attributes.GetNamedItem("Face_Index").InnerXml = 1
                    pr_face_properties.ChildNodes.Item(0).Attributes.GetNamedItem("Is_Free_Of_Valves").InnerXml = "False"
                End If

                If TopPChk.Checked = True Then
                    pr_face_properties.ChildNodes.Item(0).Attributes.GetNamedItem("Face_Index").InnerXml = 1
                    pr_face_properties.ChildNodes.Item(0).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "True"
                Else
                    pr_face_properties.ChildNodes.Item(0).Attributes.GetNamedItem("Face_Index").InnerXml = 1
                    pr_face_properties.ChildNodes.Item(0).Attributes.GetNamedItem("Is_Free_Of_Ports").InnerXml = "False"
                End If

            End If
        End If
        ' Reached only if no validation check returned early, so a saved string never carries a
        ' partly updated set of manifold fields.
        SaveManifoldProperies(ppElement.InnerXml)
    End Sub

    ''' <summary>
    ''' The &amp; is replaced first; doing it later would turn the &amp; of an inserted &amp;lt;
    ''' into &amp;amp;lt;. For example, A&amp;B&lt;C becomes A&amp;amp;B&amp;lt;C. Quotes and
    ''' apostrophes are escaped too so the text can sit inside an attribute.
    ''' </summary>
    Private Function ReplaceSpecialCharatersInXmlString(ByVal s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace("""", "&quot;")
        s = s.Replace("'", "&apos;")
        Return s
    End Function

#End Region

#Region "Design Parameters"

    ''' <summary>
    ''' Proceeds only when ValidateDesignParam returns an empty string. Otherwise that text, listing
    ''' what is missing, is shown after a localized heading and two line breaks. PopulatePageSheet
    ''' saves the manifold XML first, then PopulateManifoldProperties and
    ''' SaveQMDataToComponentPortAndOrificesymbol run in that order.
    ''' </summary>
    Private Sub SvParamBtn_Click(sender As System.Object, e As System.EventArgs)

        Dim strOutput As String = ValidateDesignParam()
        If strOutput <> String.Empty Then
            MsgBox(resManager.GetString("EnterTheFollowingProperties") + " " + System.Environment.NewLine + System.Environment.NewLine + strOutput, MsgBoxStyle.OkOnly, msgboxCaption)
        Else
            PopulatePageSheet()
            PopulateManifoldProperties()
            SaveQMDataToComponentPortAndOrificesymbol()
        End If

    End Sub

#End Region

#Region "Assign Cavity Name"

    ''' <summary>
    ''' Copies each component row's cavity text in column 2 into the CavityName model property of
    ''' the block whose handle is the component's ShapeID. Row i is read for item i, so the grid
    ''' must list components in collection order. All writes share one transaction, so an AutoCAD
    ''' exception aborts it and no block keeps a partial change.
    ''' </summary>
    Private Sub UpdateComponentCavityName()

        hydInsertSymb = New ObvaRia.SymbolProperty(acDoc)
        Dim tableEntity As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        ' The document stays locked for the whole loop so the database can be written from this
        ' control. The Finally block disposes the transaction before it releases the lock.
        Dim docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, "Edit Property", "Edit Property", False)
        Try
            Dim nvalue As String
            Dim hysymbprop As HyDrawSystem.PropertySpec

            For i As Integer = 0 To hydSysComp.Count() - 1

                ' Calling ToString on the cell value requires every row to hold a non-Nothing
                ' value in column 2.
                nvalue = DataGridComponents.Rows(i).Cells(2).Value.ToString()

                Dim blckRef As BlockReference = GetEntityFromHandle(tableEntity, hydSysComp.Item(i).Symbol.ShapeID)
                ' Upgraded to write only for the property update, and downgraded again before the
                ' next block within the same transaction.
                blckRef.UpgradeOpen()
                Dim attribProps As HyDrawSystem.Properties = hydInsertSymb.ReadModelProperties(blckRef)
                ' Reads the full property set, changes only CavityName, and writes that one
                ' property back.
                hysymbprop = attribProps("CavityName")
                hysymbprop.Value = nvalue
                hydInsertSymb.UpadateModelPropertyValue(blckRef, hysymbprop)
                blckRef.DowngradeOpen()
            Next
            ' Commit is reached only if every row succeeded.
            tableEntity.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tableEntity.Abort()
        Finally
            tableEntity.Dispose()
            docLock.Dispose()
        End Try

        ' Cleared after the lock is released; the next update creates a new helper for the
        ' document.
        hydInsertSymb = Nothing

    End Sub

    ''' <summary>
    ''' Same transaction and lock pattern as UpdateComponentCavityName. Here the cavity name comes
    ''' from column 1 of the ports grid, and the lock uses the parameterless LockDocument overload.
    ''' </summary>
    Private Sub UpdatePortCavityName()

        hydInsertSymb = New ObvaRia.SymbolProperty(acDoc)
        Dim tableEntity As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Dim docLock As DocumentLock = acDoc.LockDocument()
        Try
            Dim nvalue As String
            For i As Integer = 0 To hydSysPort.Count() - 1

                nvalue = DataGridPorts.Rows(i).Cells(1).Value.ToString()
                Dim hysymbprop As HyDrawSystem.PropertySpec
                Dim blckRef As BlockReference = GetEntityFromHandle(tableEntity, hydSysPort.Item(i).Symbol.ShapeID)
                blckRef.UpgradeOpen()
                Dim attribProps As HyDrawSystem.Properties = hydInsertSymb.ReadModelProperties(blckRef)
                hysymbprop = attribProps("CavityName")
                hysymbprop.Value = nvalue
                hydInsertSymb.UpadateModelPropertyValue(blckRef, hysymbprop)
                blckRef.DowngradeOpen()

            Next

            tableEntity.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tableEntity.Abort()
        Finally
            tableEntity.Dispose()
            docLock.Dispose()
        End Try

        hydInsertSymb = Nothing

    End Sub

    ''' <summary>
    ''' Same pattern for orifices, reading the cavity name from column 1 of the orifice grid with
    ''' one transaction for all rows.
    ''' </summary>
    Private Sub UpdateOrificeCavityName()

        hydInsertSymb = New ObvaRia.SymbolProperty(acDoc)
        Dim tableEntity As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Dim docLock As DocumentLock = acDoc.LockDocument()
        Try

            Dim nvalue As String

            Dim hysymbprop As New HyDrawSystem.PropertySpec
            For i As Integer = 0 To hydSysOrifice.Count() - 1

                nvalue = DataGridOrifice.Rows(i).Cells(1).Value.ToString()
                hysymbprop.InternalName = "CavityName"
                hysymbprop.Value = nvalue

                Dim blckRef As BlockReference = GetEntityFromHandle(tableEntity, hydSysOrifice.Item(i).Symbol.ShapeID)
                blckRef.UpgradeOpen()
                Dim attribProps As HyDrawSystem.Properties = hydInsertSymb.ReadModelProperties(blckRef)
                hysymbprop = attribProps("CavityName")
                hysymbprop.Value = nvalue
                hydInsertSymb.UpadateModelPropertyValue(blckRef, hysymbprop)
                blckRef.DowngradeOpen()
            Next
            tableEntity.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            tableEntity.Abort()
        Finally
            tableEntity.Dispose()
            docLock.Dispose()
        End Try

        hydInsertSymb = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Maps a localized face name to its bit value. Both sides are upper-cased, so matching ignores
    ''' case. Text that matches no face falls through and returns 0, the Integer default, which
    ''' SetDefaultFaceConstraints turns into 63.
    ''' </summary>
    Private Function GetFaceIndex(FaceName As String) As Integer

        Select Case FaceName.ToUpper
            Case resManager.GetString("Top").ToUpper()
                Return 1
            Case resManager.GetString("Bottom").ToUpper()
                Return 4
            Case resManager.GetString("Front").ToUpper()
                Return 2
            Case resManager.GetString("BackMDTools").ToUpper()
                Return 32
            Case resManager.GetString("LeftMDTools").ToUpper()
                Return 8
            Case resManager.GetString("RightMDTools").ToUpper()
                Return 16
        End Select
    End Function

    ''' <summary>
    ''' Inverse of GetFaceIndex. Any index that is not one of the six bits, including 0 or a
    ''' combination such as 3, falls back to Top.
    ''' </summary>
    Private Function GetFaceName(Index As Integer) As String

        Select Case Index
            Case 1 ''TOP
                Return resManager.GetString("Top")
            Case 4 ''BOTTOM
                Return resManager.GetString("Bottom")
            Case 2 ''FRONT
                Return resManager.GetString("Front")
            Case 32 ''BACK
                Return resManager.GetString("BackMDTools")
            Case 8 ''LEFT
                Return resManager.GetString("LeftMDTools")
            Case 16 ''RIGHT
                Return resManager.GetString("RightMDTools")
        End Select
        Return resManager.GetString("Top")
    End Function

    ''' <summary>
    ''' Same mapping as GetFaceName, but an unknown index yields the localized None text. For
    ''' example, 0 gives None here and Top in GetFaceName.
    ''' </summary>
    Private Function GetMountingFaceName(Index As Integer) As String

        Select Case Index
            Case 1 ''TOP
                Return resManager.GetString("Top")
            Case 4 ''BOTTOM
                Return resManager.GetString("Bottom")
            Case 2 ''FRONT
                Return resManager.GetString("Front")
            Case 32 ''BACK
                Return resManager.GetString("BackMDTools")
            Case 8 ''LEFT
                Return resManager.GetString("LeftMDTools")
            Case 16 ''RIGHT
                Return resManager.GetString("RightMDTools")
        End Select
        Return resManager.GetString("None")
    End Function

#Region "Data pattern grid"

    ''' <summary>
    ''' Appends the six names without clearing the list, so each call adds another set. The strings
    ''' are the ones GetFaceIndex compares against, so a chosen cell value converts back to a bit.
    ''' </summary>
    Private Sub PopulateDataGridPatternFace()

        DataGridPatternFace.Items.Add(resManager.GetString("Top"))
        DataGridPatternFace.Items.Add(resManager.GetString("Front"))
        DataGridPatternFace.Items.Add(resManager.GetString("Bottom"))
        DataGridPatternFace.Items.Add(resManager.GetString("BackMDTools"))
        DataGridPatternFace.Items.Add(resManager.GetString("LeftMDTools"))
        DataGridPatternFace.Items.Add(resManager.GetString("RightMDTools"))

    End Sub


#End Region
End Class
