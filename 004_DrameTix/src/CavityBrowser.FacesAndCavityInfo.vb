#Region "Import"
Imports System.Drawing
Imports System.Windows.Forms

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices

Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

Imports utility = HyDrawCAD2024_Utility.CUtility
Imports cmg = HyDrawCAD_Common.ClsCommon
Imports hm = HyDrawCAD_NetList.HyDrawMain

Imports VelviNex
Imports IxmeMex
Imports VestLocalization
Imports TalvaBex.HyDrawGenData
#End Region

Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

#Region " Class Member Declarations "

    ''' <summary>
    ''' Tests whether the face named FaceName has its bit set in the mask FPIndex, expected in
    ''' 0..63. It peels the bits off from the lowest (Top) and then from the highest down (Back,
    ''' Right, Left, Bottom, Front), and returns as soon as the checked face matches FaceName.
    ''' Example: 37 is odd, so Top is set and 36 remains; 36 ≥ 32 sets Back and leaves 4; 4 is below
    ''' 16 and 8, then 4 ≥ 4 sets Bottom. So 37 means Top, Back and Bottom.
    ''' </summary>
    Private Function IsPreferedFace(ByVal FPIndex As Integer, ByVal FaceName As String) As Boolean
        ' An odd mask means the Top bit (1) is set.
        Dim fFlag As Integer = FPIndex Mod 2
        Dim blnValue As Boolean
        If fFlag = 0 Then
            If FaceName.ToUpperInvariant() = resManager.GetString("Top").ToUpperInvariant Then
                blnValue = False
                Return blnValue
            End If
        Else
            ' Clears the Top bit so that the threshold tests below see only the higher bits.
            FPIndex = FPIndex - 1
            If FaceName.ToUpperInvariant() = resManager.GetString("Top").ToUpperInvariant Then
                blnValue = True
                Return blnValue
            End If
        End If

        ' Each step subtracts its bit only when the remainder reaches it, so the tests must stay
        ' in this descending order of 32, 16, 8, 4, 2 for the decomposition to be correct.
        If (FPIndex - 32 >= 0) Then
            If FaceName.ToUpperInvariant() = resManager.GetString("BackMDTools").ToUpperInvariant Then
                blnValue = True
                Return blnValue
            Else
                FPIndex = FPIndex - 32
            End If
        Else
            If FaceName.ToUpperInvariant() = resManager.GetString("BackMDTools").ToUpperInvariant Then
                blnValue = False
                Return blnValue
            End If
        End If

        If FPIndex - 16 >= 0 Then
            If FaceName.ToUpperInvariant() = resManager.GetString("RightMDTools").ToUpperInvariant Then
                blnValue = True
                Return blnValue
            Else
                FPIndex = FPIndex - 16
            End If
        Else
            If FaceName.ToUpperInvariant() = resManager.GetString("RightMDTools").ToUpperInvariant Then
                blnValue = False
                Return blnValue
            End If
        End If

        If FPIndex - 8 >= 0 Then
            If FaceName.ToUpperInvariant() = resManager.GetString("LeftMDTools").ToUpperInvariant Then
                blnValue = True
                Return blnValue
            Else
                FPIndex = FPIndex - 8
            End If
        Else
            If FaceName.ToUpperInvariant() = resManager.GetString("LeftMDTools").ToUpperInvariant Then
                blnValue = False
                Return blnValue
            End If
        End If

        If FPIndex - 4 >= 0 Then
            If FaceName.ToUpperInvariant() = resManager.GetString("Bottom").ToUpperInvariant Then
                blnValue = True
                Return blnValue
            Else
                FPIndex = FPIndex - 4
            End If
        Else
            If FaceName.ToUpperInvariant() = resManager.GetString("Bottom").ToUpperInvariant Then
                blnValue = False
                Return blnValue
            End If
        End If

        ' Front is the last bit tested; when it is clear, the function returns False whether or
        ' not the face matched.
        If FPIndex - 2 >= 0 Then
            If FaceName.ToUpperInvariant() = resManager.GetString("Front").ToUpperInvariant Then
                blnValue = True
                Return blnValue
            Else
                FPIndex = FPIndex - 2
            End If
        Else
            If FaceName.ToUpperInvariant() = resManager.GetString("Front").ToUpperInvariant Then
                blnValue = False
                Return blnValue
            Else
                Return blnValue
            End If
        End If
        ' Reached only when FaceName matches none of the six localized names, which gives False.
        Return blnValue
    End Function

    ''' <summary>
    ''' Builds the display text for a face mask by asking IsPreferedFace about each face in the
    ''' fixed order Top, Bottom, Front, Back, Left, Right and joining the hits with commas and no
    ''' spaces. Example: 37 gives "Top,Bottom,Back" in localized form.
    ''' </summary>
    Private Function GetNewFaceName(ByVal Index As Integer) As String
        Dim strValue As String = String.Empty
        Dim fFlag As Integer = Index Mod 2

        ' A mask with no faces (0) and one with all six faces (1+2+4+8+16+32 = 63) both display as
        ' All.
        If (Index = 63) Or (Index = 0) Then
            Return resManager.GetString("All")
        End If

        If IsPreferedFace(Index, resManager.GetString("Top")) Then
            strValue = strValue & resManager.GetString("Top")
        End If

        If IsPreferedFace(Index, resManager.GetString("Bottom")) Then
            ' A comma is placed only between names, never before the first one.
            If strValue.Trim = "" Then
                strValue = strValue & resManager.GetString("Bottom")
            Else
                strValue = strValue & "," & resManager.GetString("Bottom")
            End If
        End If

        If IsPreferedFace(Index, resManager.GetString("Front")) Then
            If strValue.Trim = "" Then
                strValue = strValue & resManager.GetString("Front")
            Else
                strValue = strValue & "," & resManager.GetString("Front")
            End If
        End If

        If IsPreferedFace(Index, resManager.GetString("BackMDTools")) Then
            If strValue.Trim = "" Then
                strValue = strValue & resManager.GetString("BackMDTools")
            Else
                strValue = strValue & "," & resManager.GetString("BackMDTools")
            End If
        End If

        If IsPreferedFace(Index, resManager.GetString("LeftMDTools")) Then
            If strValue.Trim = "" Then
                strValue = strValue & resManager.GetString("LeftMDTools")
            Else
                strValue = strValue & "," & resManager.GetString("LeftMDTools")
            End If
        End If

        If IsPreferedFace(Index, resManager.GetString("RightMDTools")) Then
            If strValue.Trim = "" Then
                strValue = strValue & resManager.GetString("RightMDTools")
            Else
                strValue = strValue & "," & resManager.GetString("RightMDTools")
            End If
        End If

        Return strValue
    End Function

    ''' <summary>
    ''' Maps a single-bit mask to one localized face name; any combined value, 0 or 63 falls through
    ''' to Top.
    ''' </summary>
    Private Function GetFaceName(ByVal Index As Integer) As String
        Select Case Index
            Case 1
                Return resManager.GetString("Top")
            Case 4
                Return resManager.GetString("Bottom")
            Case 2
                Return resManager.GetString("Front")
            Case 32
                Return resManager.GetString("BackMDTools")
            Case 8
                Return resManager.GetString("LeftMDTools")
            Case 16
                Return resManager.GetString("RightMDTools")
        End Select
        Return resManager.GetString("Top")
    End Function

    ''' <summary>
    ''' Checks the list items whose text matches, ignoring case, one of the comma-separated names in
    ''' strFace; names with no matching item are skipped. Each name checks at most its first
    ''' matching item. Items that are already checked stay checked, so call UnCheckedListboxItem
    ''' first.
    ''' </summary>
    Private Sub CheckedListboxItem(ByVal strFace As String)
        Dim mvarFaces() As String = strFace.Split(",")
        If mvarFaces.Length > 0 Then
            For index As Integer = 0 To mvarFaces.Length - 1
                For i As Integer = 0 To oFaceListBox.Items.Count - 1
                    ' Tokens are not trimmed, so "Top, Bottom" would not match Bottom;
                    ' GetNewFaceName joins names without spaces, which keeps the two in step.
                    If mvarFaces(index).ToUpperInvariant = oFaceListBox.Items(i).ToString.ToUpperInvariant Then
                        oFaceListBox.SetItemChecked(i, True)
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears every check so that faces of an earlier cavity do not remain checked.
    ''' </summary>
    Private Sub UnCheckedListboxItem()
        For index As Integer = 0 To oFaceListBox.Items.Count - 1
            oFaceListBox.SetItemChecked(index, False)
        Next
    End Sub

    ''' <summary>
    ''' Does nothing when oCavity is Nothing. Otherwise it rebuilds the cavity grid as one row of
    ''' name, stamping text and preferred-face text. It syncs the hidden face list to that text and
    ''' appends the cavity's own linked CAD files to DGVCADFiles.
    ''' </summary>
    Private Sub PopulateCavityInfo(ByVal oCavity As Cavity, ByVal tmpNode As String)
        If oCavity IsNot Nothing Then
            DGVCavityInfo.Rows.Clear()
            ' The preferred-face column carries the caller's tmpNode in its Tag.
            PreferaedFace.Tag = tmpNode
            Dim vRow As Integer = DGVCavityInfo.Rows.Add()
            DGVCavityInfo.Rows(vRow).Cells(0).Value = oCavity.CavityName
            ',PreferaedFace,attached stamping
            DGVCavityInfo.Rows(vRow).Cells(1).Value = GetAttachedStampingAsTextHI(oCavity)
            ' A copy of the shown stamping text is kept in the cell's Tag.
            DGVCavityInfo.Rows(vRow).Cells(1).Tag = DGVCavityInfo.Rows(vRow).Cells(1).Value
            Dim intFace As Integer = GetFacePreferancefromQM(oCavity)
            Dim strFace As String = GetNewFaceName(intFace)
            ' The combo column gets exactly one item, the current face text, so the cell value
            ' below is always one of its items; a combo cell whose value is not in its items
            ' raises a DataGridView data error.
            PreferaedFace.Items.Clear()
            PreferaedFace.Items.Add(strFace)
            DGVCavityInfo.Rows(vRow).Cells(2).Value = PreferaedFace.Items(0)
            ' Order matters: clear all checks, then check the faces for this cavity.
            UnCheckedListboxItem()
            oFaceListBox.Visible = False
            CheckedListboxItem(strFace)
            Dim LinkCAD As New Collection()
            Dim Accessories As New Collection()
            ' One array is reused for every row; Rows.Add copies its values into new cells, so
            ' overwriting it afterwards does not change rows already added.
            Dim strDocument(1) As Object
            ' This fill neither clears DGVCADFiles nor adds accessory files;
            ' PopulateLinkedCADFiles does both.
            If oCavity.ComponentProperties.LinkedCADFiles IsNot Nothing Then
                For Each objDocument As Cavity.Documents In oCavity.ComponentProperties.LinkedCADFiles
                    strDocument(0) = objDocument.FileName
                    strDocument(1) = objDocument.Description
                    DGVCADFiles.Rows.Add(strDocument)
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Finds the first net whose name matches SelectedNetName ignoring case and shows its flow, a
    ''' fixed type text and its pressure in the net group, which it enables and titles. When no net
    ''' matches, the group is left as it was.
    ''' </summary>
    Private Sub PopulateNetInfoFromHS(ByVal SelectedNetName As String)
        Dim strTYPE As String = "Pressure"
        Dim objNet As New Net
        Dim objHyDrawGenData As TalvaBex.HyDrawGenData = Nothing
        ' Net indexes are 1-based and run up to NumberOfNets inclusive.
        For index As Integer = 1 To objManifoldHI.NumberOfNets
            ' Any exception for one net is swallowed and the loop moves to the next index. A
            ' failure partway through a match can leave the group partly updated.
            Try
                If objManifoldHI.GetNet(index).NetName.ToUpperInvariant = SelectedNetName.ToUpperInvariant Then
                    Me.GroupCavInfoHI.Enabled = True
                    GroupCavInfoHI.Text = SelectedNetName
                    GroupCavInfoHI.Refresh()
                    objNet = objManifoldHI.GetNet(index)
                    Me.CmbNetInfoFlow.Text = objNet.Flow
                    ' ProperCase leaves "Pressure" unchanged, so the type box always shows
                    ' Pressure.
                    Me.CmbNetInfoType.Text = StrConv(strTYPE, VbStrConv.ProperCase)
                    Dim strUnit As String = "psi"
                    Me.TxtNetInfoMaxPressure.Text = objNet.Pressure

                    Dim strCurrentUnit As String
                    Dim objHyDrawUnits As New HyDrawCAD2024_Utility.HyDrawUnits(acDoc)
                    Dim objSettings As HyDrawCAD2024_Utility.Settings = utility.ReadData(acDoc)
                    ' DrawingUnit 1 selects the imperial primary pressure unit; any other value
                    ' selects the metric one. The label shows that unit's display name, not the
                    ' text stored with the net.
                    If objSettings.DrawingUnit = HyDrawCAD2024_Utility.Settings.EnumUnitType.kImperial Then
                        strCurrentUnit = objHyDrawUnits.Categories.UnitByInternalName("Pressure").PrimaryUnitImperial
                    Else
                        strCurrentUnit = objHyDrawUnits.Categories.UnitByInternalName("Pressure").PrimaryUnitMetric
                    End If
                    objHyDrawGenData = New TalvaBex.HyDrawGenData
                    Dim DisplayUnit As String = objHyDrawGenData.GetUnitDisplayName(strCurrentUnit)
                    lblHWNetPressureUnit.Text = DisplayUnit
                    ' The data-interface object is disposed as soon as the display name has been
                    ' read.
                    objHyDrawGenData.Dispose()
                    objHyDrawGenData = Nothing
                    ' Stops at the first match, so duplicate net names after it are never shown.
                    Exit For

                End If
            Catch ex As Exception
                If objHyDrawGenData IsNot Nothing Then
                    objHyDrawGenData.Dispose()
                    objHyDrawGenData = Nothing
                End If
            End Try
        Next
        objNet = Nothing
    End Sub
    ''' <summary>
    ''' Has no declared return type, so it returns Object.
    ''' </summary>
    Private Function SplitPreesurevalueAndUnit(ByVal Pressure As String, ByVal CurrentUnit As String)
        ' CChar keeps only the first character of CurrentUnit, so the value is split on that
        ' character. For "3000psi" with "psi" it splits on "p" and the first piece is "3000".
        Dim mPressure() = Pressure.Split(CChar(CurrentUnit))
        Return mPressure(0).Replace(";", "")
    End Function

    ''' <summary>
    ''' Rebuilds DGVCADFiles from the cavity's own linked files and then each accessory's model
    ''' files, one row per file as file name and description. Nothing happens when oCavity is
    ''' Nothing.
    ''' </summary>
    Private Sub PopulateLinkedCADFiles(ByVal oCavity As Cavity)
        If oCavity IsNot Nothing Then
            ' Clearing first means repeated calls replace the list instead of appending to it.
            DGVCADFiles.Rows.Clear()
            Dim LinkCAD As New Collection()
            Dim Accessories As New Collection()
            Dim strDocument(1) As Object
            If oCavity.ComponentProperties.LinkedCADFiles IsNot Nothing Then
                For Each objDocument As Cavity.Documents In oCavity.ComponentProperties.LinkedCADFiles
                    strDocument(0) = objDocument.FileName
                    strDocument(1) = objDocument.Description
                    DGVCADFiles.Rows.Add(strDocument)
                Next
            End If
            ' Accessory files follow the cavity's own files, in the order of the accessories
            ' collection.
            If oCavity.ComponentProperties.Accessories IsNot Nothing Then
                For Each objAccessories As Cavity.Accessory In oCavity.ComponentProperties.Accessories
                    For Each objDocument As Cavity.Documents In objAccessories.ModelData.LinkedCADFiles
                        strDocument(0) = objDocument.FileName
                        strDocument(1) = objDocument.Description
                        DGVCADFiles.Rows.Add(strDocument)
                    Next
                Next
            End If
        End If


    End Sub


    ''' <summary>
    ''' Rebuilds the port grid, one row per port as name, flow, connection type and net name. A
    ''' footprint cavity with ShowForAllFPCavity set also lists every other cavity that shares its
    ''' FootPrintID. Other cavities are filled by type: Port and DH show port 1, and CV shows ports
    ''' 1 and 2 or its connected ports out of 1 to 6. Any other type leaves the grid empty.
    ''' </summary>
    Private Sub PopulateNetInfoHI(ByVal oCavity As Cavity, ByVal ShowForAllFPCavity As Boolean)
        If oCavity IsNot Nothing Then
            dataGridNetInfoHI.Rows.Clear()
            Dim strPORT(3) As Object
            ' And evaluates both sides; a footprint cavity with the flag off falls through to the
            ' type branches below.
            If oCavity.IsFootPrint And ShowForAllFPCavity = True Then
                AddPortInfoForFPCavityHI(oCavity, dataGridNetInfoHI)
                For index As Integer = 1 To objManifoldHI.NumberOfCavities
                    Dim objAllCavity As Cavity = objManifoldHI.GetCavity(index)
                    ' The selected cavity was already added above, so excluding its CavityID keeps
                    ' it from appearing twice.
                    If objAllCavity.FootPrintID = oCavity.FootPrintID And objAllCavity.CavityID <> oCavity.CavityID Then
                        AddPortInfoForFPCavityHI(objAllCavity, dataGridNetInfoHI)
                    End If
                    objAllCavity = Nothing
                Next
            ElseIf oCavity.CavityType.ToLowerInvariant() = "Port".ToLowerInvariant Or oCavity.CavityType.ToLowerInvariant() = "DH".ToLowerInvariant() Then
                strPORT(0) = 1
                ' A flow of exactly 0.0 shows as a blank cell; IIf evaluates both branches, so
                ' GetPortFlow is called twice.
                strPORT(1) = IIf(oCavity.GetPortFlow(1) = 0.0, "", oCavity.GetPortFlow(1))
                strPORT(2) = IIf(oCavity.GetPortConnectionType(1) Is Nothing, "", Trim(oCavity.GetPortConnectionType(1)))
                strPORT(3) = oCavity.GetPortNetName(1)
                dataGridNetInfoHI.Rows.Add(strPORT)
            ElseIf oCavity.CavityType.ToLowerInvariant() = "CV".ToLowerInvariant() Then
                ' A ComponentID that contains "&" always gets ports 1 and 2, even when a net name
                ' is blank.
                If oCavity.ComponentID.Contains("&") Then
                    For pIndex As Integer = 1 To 2
                        strPORT(0) = oCavity.GetPortDisplayName(pIndex)
                        strPORT(1) = IIf(oCavity.GetPortFlow(pIndex) = 0.0, "", oCavity.GetPortFlow(pIndex))
                        strPORT(2) = IIf(oCavity.GetPortConnectionType(pIndex) Is Nothing, "", Trim(oCavity.GetPortConnectionType(pIndex)))
                        strPORT(3) = oCavity.GetPortNetName(pIndex)
                        dataGridNetInfoHI.Rows.Add(strPORT)
                    Next
                Else
                    ' Otherwise up to six ports are scanned, and only those with a non-blank net
                    ' name get a row.
                    For pIndex As Integer = 1 To 6
                        Dim strNET As String = oCavity.GetPortNetName(pIndex)
                        If strNET.Trim <> "" Then
                            strPORT(0) = oCavity.GetPortDisplayName(pIndex)
                            strPORT(1) = IIf(oCavity.GetPortFlow(pIndex) = 0.0, "", oCavity.GetPortFlow(pIndex))
                            strPORT(2) = IIf(oCavity.GetPortConnectionType(pIndex) Is Nothing, "", Trim(oCavity.GetPortConnectionType(pIndex)))
                            strPORT(3) = oCavity.GetPortNetName(pIndex)
                            dataGridNetInfoHI.Rows.Add(strPORT)
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends a footprint cavity's port rows to targetDataGrid without clearing it, so the rows of
    ''' several cavities build up in one grid. Types other than Port, DH and CV add nothing.
    ''' </summary>
    Private Sub AddPortInfoForFPCavityHI(ByVal oCavity As Cavity, ByRef targetDataGrid As DataGridView)
        Dim strPORT(3) As Object
        If oCavity.CavityType.ToLowerInvariant() = "Port".ToLowerInvariant Or oCavity.CavityType.ToLowerInvariant() = "DH".ToLowerInvariant() Then
            ' Unlike PopulateNetInfoHI, the port is shown by its display name here, so rows from
            ' different cavities can be told apart.
            strPORT(0) = oCavity.Port1DisplayName
            strPORT(1) = IIf(oCavity.GetPortFlow(1) = 0.0, "", oCavity.GetPortFlow(1))
            strPORT(2) = IIf(oCavity.GetPortConnectionType(1) Is Nothing, "", Trim(oCavity.GetPortConnectionType(1)))
            strPORT(3) = oCavity.GetPortNetName(1)
            targetDataGrid.Rows.Add(strPORT)
        ElseIf oCavity.CavityType.ToLowerInvariant() = "CV".ToLowerInvariant() Then
            ' CV cavities here always add ports 1 and 2, with no check on "&" and no scan of six
            ' ports.
            For pIndex As Integer = 1 To 2
                strPORT(0) = oCavity.GetPortDisplayName(pIndex)
                strPORT(1) = IIf(oCavity.GetPortFlow(pIndex) = 0.0, "", oCavity.GetPortFlow(pIndex))
                strPORT(2) = IIf(oCavity.GetPortConnectionType(pIndex) Is Nothing, "", Trim(oCavity.GetPortConnectionType(pIndex)))
                strPORT(3) = oCavity.GetPortNetName(pIndex)
                targetDataGrid.Rows.Add(strPORT)
            Next
        End If
        strPORT = Nothing
    End Sub

    ''' <summary>
    ''' Turns a single-bit mask into an upper-cased localized face name.
    ''' </summary>
    Private Function PreferredFacesHI(ByVal intFaces As Integer) As String
        Dim strValue As String
        If intFaces = 32 Then
            strValue = resManager.GetString("BackMDTools").ToUpperInvariant ' "BACK"
        ElseIf intFaces = 16 Then
            strValue = resManager.GetString("RightMDTools").ToUpperInvariant ' "RIGHT"
        ElseIf intFaces = 8 Then
            strValue = resManager.GetString("LeftMDTools").ToUpperInvariant ' "LEFT"
        ElseIf intFaces = 4 Then
            strValue = resManager.GetString("Bottom").ToUpperInvariant ' "BOTTOM"
        ElseIf intFaces = 2 Then
            strValue = resManager.GetString("Front").ToUpperInvariant ' "FRONT"
        ElseIf intFaces = 1 Then
            strValue = resManager.GetString("Top").ToUpperInvariant ' "TOP"
        Else
            ' Combined masks, 0 and 63 all give the upper-cased All text.
            strValue = resManager.GetString("All").ToUpperInvariant ' "ALL"
        End If
        Return strValue
    End Function

    ''' <summary>
    ''' Reverse of PreferredFacesHI for one face name, ignoring case. The starting value of 2 is
    ''' always overwritten.
    ''' </summary>
    Private Function GetPreferredFacesIndex(ByVal Faces As String) As Integer
        Dim intValue As Integer = 2
        If Faces.ToUpperInvariant = resManager.GetString("BackMDTools").ToUpperInvariant Then
            intValue = 32
        ElseIf Faces.ToUpperInvariant = resManager.GetString("RightMDTools").ToUpperInvariant Then
            intValue = 16
        ElseIf Faces.ToUpperInvariant = resManager.GetString("LeftMDTools").ToUpperInvariant Then
            intValue = 8
        ElseIf Faces.ToUpperInvariant = resManager.GetString("Bottom").ToUpperInvariant Then
            intValue = 4
        ElseIf Faces.ToUpperInvariant = resManager.GetString("Front").ToUpperInvariant Then
            intValue = 2
        ElseIf Faces.ToUpperInvariant = resManager.GetString("Top").ToUpperInvariant Then
            intValue = 1
        Else
            ' A name that is none of the six faces, including All, maps to the full mask 63.
            intValue = 63
        End If
        Return intValue
    End Function

    ''' <summary>
    ''' Turns comma-separated face names back into a mask by adding each name's bit, so it reverses
    ''' GetNewFaceName. Example: "Top,Bottom,Back" gives 1+4+32 = 37.
    ''' </summary>
    Private Function GetNewPreferredFacesIndex(ByVal Faces As String) As Integer
        Dim intValue As Integer = 0
        ' Split always returns at least one element, so the loop branch handles every input, an
        ' empty string included.
        Dim strFace() As String = Faces.Split(",")

        If strFace.Length > 0 Then
            For findex As Integer = 0 To strFace.Length - 1
                If strFace(findex).ToUpperInvariant = resManager.GetString("BackMDTools").ToUpperInvariant Then
                    intValue += 32
                ElseIf strFace(findex).ToUpperInvariant = resManager.GetString("RightMDTools").ToUpperInvariant Then
                    intValue += 16
                ElseIf strFace(findex).ToUpperInvariant = resManager.GetString("LeftMDTools").ToUpperInvariant Then
                    intValue += 8
                ElseIf strFace(findex).ToUpperInvariant = resManager.GetString("Bottom").ToUpperInvariant Then
                    intValue += 4
                ElseIf strFace(findex).ToUpperInvariant = resManager.GetString("Front").ToUpperInvariant Then
                    intValue += 2
                ElseIf strFace(findex).ToUpperInvariant = resManager.GetString("Top").ToUpperInvariant Then
                    intValue += 1
                Else
                    ' An unknown token adds 63, so "All" alone gives 63. A duplicate adds its bit
                    ' twice: "Top,Top" gives 2, which is Front, and "Top,All" gives 64, which is
                    ' outside 0..63.
                    intValue += 63
                End If
            Next
        Else
            If Faces.ToUpperInvariant = resManager.GetString("BackMDTools").ToUpperInvariant Then
                intValue = 32
            ElseIf Faces.ToUpperInvariant = resManager.GetString("RightMDTools").ToUpperInvariant Then
                intValue = 16
            ElseIf Faces.ToUpperInvariant = resManager.GetString("LeftMDTools").ToUpperInvariant Then
                intValue = 8
            ElseIf Faces.ToUpperInvariant = resManager.GetString("Bottom").ToUpperInvariant Then
                intValue = 4
            ElseIf Faces.ToUpperInvariant = resManager.GetString("Front").ToUpperInvariant Then
                intValue = 2
            ElseIf Faces.ToUpperInvariant = resManager.GetString("Top").ToUpperInvariant Then
                intValue = 1
            Else
                intValue = 63
            End If
        End If

        Return intValue
    End Function

    ''' <summary>
    ''' Looks up the cavity's stamping by its lower-cased CavityID and returns Nothing when there is
    ''' none. The collection throws on a missing key, and that exception is swallowed here.
    ''' </summary>
    Private Function GetAttachedStampingObjHI(ByVal oCavity As Cavity) As EmbossText
        Dim oETModel As EmbossText = Nothing
        If oCavity.IsFootPrint Then
            Try
                ' For footprint cavities the same key is looked up again when the first lookup
                ' finds nothing.
                oETModel = EmbossTextCollHI.Item(oCavity.CavityID.ToLowerInvariant())
            Catch ex As Exception
            End Try
            If oETModel Is Nothing Then
                Try
                    oETModel = EmbossTextCollHI.Item(oCavity.CavityID.ToLowerInvariant())
                Catch ex As Exception
                End Try
            End If
        Else
            Try
                oETModel = EmbossTextCollHI.Item(oCavity.CavityID.ToLowerInvariant())
            Catch ex As Exception
            End Try
            Return oETModel
        End If
        Return oETModel
    End Function

    ''' <summary>
    ''' Gives the stamping text for the cavity grid.
    ''' </summary>
    Private Function GetAttachedStampingAsTextHI(ByVal oCavity As Cavity) As String
        Dim oStamping As EmbossText = Me.GetAttachedStampingObjHI(oCavity)
        If oStamping Is Nothing Then
            ' With no stamping attached, the cavity's ComponentID is shown instead.
            Return oCavity.ComponentID
        End If
        Return oStamping.Text
    End Function
#End Region

    ''' <summary>
    ''' Runs before a tree node is selected; any exception is ignored so that selection goes ahead.
    ''' </summary>
    Private Sub ManifoldBrowserHI_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles ManifoldBrowserHI.BeforeSelect
        Try
            If IsCavityBrowserHI = False Then
                ' Setting the selected image to the normal image keeps the node's icon unchanged
                ' when it is highlighted.
                e.Node.SelectedImageKey = e.Node.ImageKey
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
