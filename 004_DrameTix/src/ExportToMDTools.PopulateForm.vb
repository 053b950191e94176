Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.ServiceModel
Imports HyDrawCAD.CommonFunctions.ErrorLogger
Imports HyDrawCAD.CommonFunctions
Imports System.Windows.Forms
Imports HyDrawCAD.Exceptions.HyDrawCADExceptions
Imports VestLocalization
Imports System.Linq
Imports VelviNex.Manifold

Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

#Region "variables declaration"

#End Region

#Region "Controls"

#End Region

#Region "Form Load"

    ''' <summary>
    ''' Returns False only when reading the cavity library throws an AutoCAD runtime exception,
    ''' after showing a message; every other path returns True. Only
    ''' Autodesk.AutoCAD.Runtime.Exception is caught in its Try blocks, so other exception types
    ''' reach the caller.
    ''' </summary>
    Private Function PopulateForm() As Boolean
        'This function populates the form with values in the project
        WallThickTxtBox.Text = (Manifold.MCAllwInnerBlockThick)
        ClearanceTxtBox.Text = (Manifold.MCAllwSurfaceThick)
        SlenderTxtBox.Text = Manifold.SlendernessRatio
        ' An empty MountingFace leaves the combo box text as it was; otherwise the text is
        ' converted with CInt and mapped to a display name by GetMountingFaceName.
        If Manifold.MountingFace <> String.Empty Then
            Try

                MountFaceComb.Text = GetMountingFaceName(CInt(Manifold.MountingFace))

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        End If

        'Populate the block description combo box with library items from the mdtools library
        Try

            ' GetMaterialList fills this array through its argument, and the same variable is then
            ' reused for the cavity library names.
            Dim aLibraries() As String = Nothing
            If MDToolsMode Then

                Dim oMaterialLib As GarsaVan.MaterialLibrary = Nothing
                Try
                    ' The library opens a connection that the Finally block closes whether or not
                    ' the read succeeds, so each library is opened and closed within this method.
                    oMaterialLib = New GarsaVan.MaterialLibrary(MDToolsLibraryPath, Manifold.LengthUnit)
                    oMaterialLib.GetMaterialList(aLibraries)
                    Dim iCounter As Integer
                    For iCounter = 0 To aLibraries.Length - 1
                        BlankSizeComb.Items.Add(aLibraries(iCounter))
                    Next

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Finally
                    If oMaterialLib IsNot Nothing Then
                        oMaterialLib.CloseConn()
                        oMaterialLib = Nothing
                    End If
                End Try

                ' "{None}" is appended after any loaded materials and then selected. It is added
                ' even when reading the material list failed, because that exception is caught and
                ' ignored above.
                BlankSizeComb.Items.Add("{None}")
                BlankSizeComb.Text = "{None}"
            End If

            ' Resets the array to a single empty slot before GetLibraries replaces it with its
            ' result.
            aLibraries = New String(0) {}

            If MDToolsMode Then

                Dim oDrillLibrary As GarsaVan.CavityLibrary = Nothing
                Try
                    oDrillLibrary = New GarsaVan.CavityLibrary(MDToolsLibraryPath, Manifold.LengthUnit)

                    Dim Subtype As Integer = 1
                    Dim isShared As Boolean = False
                    Dim Generic As Boolean = False
                    ' Fixed arguments: not generic, subtype 1, not shared, and category "CV".
                    aLibraries = oDrillLibrary.GetLibraries(Generic, Subtype, isShared, "CV")
                    Dim iCounter As Integer
                    For iCounter = 0 To aLibraries.Length - 1
                        XDrillComb.Items.Add(aLibraries(iCounter))
                    Next
                    ' The first name is selected only when more than one library is returned; with
                    ' exactly one, it is added to the list but the combo text stays unchanged.
                    If aLibraries.Length > 1 Then XDrillComb.Text = aLibraries(0)

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' Unlike the material read, a failure here stops population early: the message
                    ' is shown and False is returned, while the Finally block still closes the
                    ' connection before the method exits.
                    MsgBox(resManager.GetString("UnableToReadDesignParametersFromMdtoolsLibraryPleaseCheckTheSpecifiedLibraryPath"), MsgBoxStyle.OkOnly, resManager.GetString("DesignParameters"))
                    Return False
                Finally
                    If oDrillLibrary IsNot Nothing Then
                        oDrillLibrary.CloseConn()
                        oDrillLibrary = Nothing
                    End If
                End Try
            End If

            If MDToolsMode Then
                DrillDiaComb.Items.Add(resManager.GetString("Custom"))
                DrillDiaComb.Text = resManager.GetString("Custom")
            End If

            aLibraries = Nothing
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try

        ' Button visibility follows MDToolsMode and is set on every call, so repopulating after a
        ' mode change updates it.
        If MDToolsMode Then
            BtnAssignMountingHoleCavity.Visible = True
        Else
            BtnAssignMountingHoleCavity.Visible = False
        End If
        ' Zero holes selects None; one or more selects through or threaded from IsThrough. A
        ' negative count matches neither branch and leaves all three radio buttons as they were.
        If MountingHole.NoOfHoles = 0 Then
            NoneRdioBtn.Checked = True
        ElseIf MountingHole.NoOfHoles >= 1 Then
            If MountingHole.IsThrough = True Then
                thruRdBtn.Checked = True
            Else
                ThrdedRdBtn.Checked = True
            End If
        End If
        ' Each check box mirrors one manifold flag: the first six are the valve-free faces, the
        ' next six the port-free faces.
        BckVChk.Checked = Manifold.IsBackFreeOfValves
        BtmVchk.Checked = Manifold.IsBottomFreeOfValves
        FrontVChk.Checked = Manifold.IsFrontFreeOfValves
        LftVChk.Checked = Manifold.IsLeftFreeOfValves
        RightChk.Checked = Manifold.IsRightFreeOfValves
        TopVChk.Checked = Manifold.IsTopFreeOfValves
        BckPChk.Checked = Manifold.IsBackFreeOfPorts
        BtmPChk.Checked = Manifold.IsBottomFreeOfPorts
        FrntPChk.Checked = Manifold.IsFrontFreeOfPorts
        LftPChk.Checked = Manifold.IsLeftFreeOfPorts
        RghtPChk.Checked = Manifold.IsRightFreeOfPorts
        TopPChk.Checked = Manifold.IsTopFreeOfPorts


        ' Tab 0 hides the free-valves group and tab 1 hides the free-ports group; any other index
        ' hides neither. Nothing here makes a group visible again, so a group hidden by an earlier
        ' call stays hidden.
        If (TabControl1.SelectedIndex = 0) Then
            FreValvesGrp.Visible = False
        Else
            If (TabControl1.SelectedIndex = 1) Then
                FreePortGrp.Visible = False
            End If
        End If
        Return True
    End Function

#End Region

#Region "Helper functions"
    ''' <summary>
    ''' True only for an exact, case-sensitive match; "slipincartridgeinsert" returns False.
    ''' </summary>
    Private Function isSlipInInsertSymbol(ByVal ComponentType As String) As Boolean
        If ComponentType = "SlipinCartridgeInsert" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' True only for an exact, case-sensitive match with the cover type name.
    ''' </summary>
    Private Function isSlipInCoverSymbol(ByVal ComponentType As String) As Boolean
        If ComponentType = "SlipinCartridgeCover" Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Adds the cavity name, base model, cavity ID and manufacturer to ModelData, sets the symbol's
    ''' shape and item ID, and adds the remaining values to InternalProperties. A new PropertySpec
    ''' is created before each entry, so every added property is a separate object.
    ''' </summary>
    Private Sub PopulatePortDataInHydPort(ByRef cavity As PrideLia.Cavity, ByRef oHydPort As HyDrawSystem.Port)
        Dim oProperty As New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "CavityName"
        oProperty.Name = "CavityName"
        oProperty.Displayable = False
        oProperty.Value = cavity.CavityName
        oHydPort.ModelData.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "BaseModel"
        oProperty.Name = "BaseModel"
        oProperty.Displayable = False
        oProperty.Value = cavity.ComponentProperties.Free1
        oHydPort.ModelData.AddProperty(oProperty)
        ' The symbol shape comes from Free15 of the cavity's component properties, while BaseModel
        ' above comes from Free1.
        oHydPort.Symbol.ShapeID = cavity.ComponentProperties.Free15

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "CavityGUID"
        oProperty.Name = "CavityGUID"
        oProperty.Displayable = False
        oProperty.Value = cavity.CavityID

        oHydPort.ModelData.AddProperty(oProperty)
        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "Manufacturer"
        oProperty.Name = "Manufacturer"
        oProperty.Displayable = False
        oProperty.Value = cavity.ComponentProperties.Manufacturer
        oHydPort.ModelData.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "ItemID"
        oProperty.Name = "ItemID"
        oProperty.Displayable = False
        oProperty.Value = cavity.ComponentID
        ' ItemID is assigned to the symbol itself rather than added to either property collection.
        oHydPort.Symbol.ItemID = oProperty

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "ComponentType"
        oProperty.Name = "ComponentType"
        oProperty.Displayable = False
        oProperty.Value = cavity.ComponentProperties.Free2
        oHydPort.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "QMCavityName"
        oProperty.Name = "QMCavityName"
        oProperty.Displayable = False
        ' QMCavityName is always written empty here.
        oProperty.Value = String.Empty
        oHydPort.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "CavityType"
        oProperty.Name = "CavityType"
        oProperty.Displayable = False
        oProperty.Value = cavity.CavityType
        oHydPort.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "NoOfPorts"
        oProperty.Name = "NoOfPorts"
        oProperty.Displayable = False
        oProperty.Value = cavity.NumberOfPorts
        oHydPort.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "NoOfWorkingPorts"
        oProperty.Name = "NoOfWorkingPorts"
        oProperty.Displayable = False
        ' Computed by GetNoOfWorkingPorts; for a "DH" cavity this counts across its whole
        ' footprint, not just this cavity.
        oProperty.Value = GetNoOfWorkingPorts(cavity)
        oHydPort.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "ComponentOutline"
        oProperty.Name = "Component Outline"
        oProperty.Displayable = False
        oProperty.Value = cavity.EnvelopDimensions
        oHydPort.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "StampingText"
        oProperty.Name = "Stamping Text"
        oProperty.Displayable = False
        ' Emboss texts are indexed from 1, and the first text whose AttachedCavityID matches the
        ' cavity ID ignoring case is used; for example, cavity ID "ab12" matches an emboss text
        ' attached to "AB12". When emboss texts exist but none matches, Value is not set here.
        ' With no emboss texts at all, the component ID is used instead.
        If (Manifold.NumberOfEmbossText > 0) Then
            Dim a As Integer
            For a = 1 To Manifold.NumberOfEmbossText
                Dim str As String = cavity.CavityID
                If (str.ToUpper() = Manifold.GetEmbossText(a).AttachedCavityID.ToUpper) Then
                    oProperty.Value = Manifold.GetEmbossText(a).Text
                    Exit For
                End If
            Next
        Else
            oProperty.Value = cavity.ComponentID
        End If
        oHydPort.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "FPEnvelopeAngle"
        oProperty.Name = "FPEnvelopeAngle"
        oProperty.Displayable = True
        ' FPEnvelopeAngle and TypeOfCompOutline are written as displayable, unlike the other
        ' properties, and start at 0 and empty.
        oProperty.Value = 0 'Default Value
        oHydPort.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "TypeOfCompOutline"
        oProperty.Name = "TypeOfCompOutline"
        oProperty.Displayable = True
        oProperty.Value = String.Empty 'Default Value
        oHydPort.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "FaceConstraints"
        oProperty.Name = "Face Constraints"
        oProperty.Displayable = False
        oProperty.Value = String.Empty 'Default Value
        oHydPort.InternalProperties.AddProperty(oProperty)


    End Sub

    ''' <summary>
    ''' Writes the same properties to a component that PopulatePortDataInHydPort writes to a port,
    ''' with QMCavityName added before ComponentType and the symbol shape set after it.
    ''' </summary>
    Private Sub PopulateComponentDataInHydComponent(ByRef cavity As PrideLia.Cavity, ByRef oHydComponent As HyDrawSystem.Component)
        Dim oProperty As New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "CavityName"
        oProperty.Name = "CavityName"
        oProperty.Displayable = False
        oProperty.Value = cavity.CavityName
        oHydComponent.ModelData.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "BaseModel"
        oProperty.Name = "BaseModel"
        oProperty.Displayable = False
        oProperty.Value = cavity.ComponentProperties.Free1
        oHydComponent.ModelData.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "CavityGUID"
        oProperty.Name = "CavityGUID"
        oProperty.Displayable = False
        oProperty.Value = cavity.CavityID
        oHydComponent.ModelData.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "Manufacturer"
        oProperty.Name = "Manufacturer"
        oProperty.Displayable = False
        oProperty.Value = cavity.ComponentProperties.Manufacturer
        oHydComponent.ModelData.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "ItemID"
        oProperty.Name = "ItemID"
        oProperty.Displayable = False
        oProperty.Value = cavity.ComponentID
        oHydComponent.Symbol.ItemID = oProperty

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "QMCavityName"
        oProperty.Name = "QMCavityName"
        oProperty.Displayable = False
        oProperty.Value = String.Empty
        oHydComponent.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "ComponentType"
        oProperty.Name = "ComponentType"
        oProperty.Displayable = False
        oProperty.Value = cavity.ComponentProperties.Free2
        oHydComponent.InternalProperties.AddProperty(oProperty)
        oHydComponent.Symbol.ShapeID = cavity.ComponentProperties.Free15

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "CavityType"
        oProperty.Name = "CavityType"
        oProperty.Displayable = False
        oProperty.Value = cavity.CavityType
        oHydComponent.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "NoOfPorts"
        oProperty.Name = "NoOfPorts"
        oProperty.Displayable = False
        oProperty.Value = cavity.NumberOfPorts
        oHydComponent.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "NoOfWorkingPorts"
        oProperty.Name = "NoOfWorkingPorts"
        oProperty.Displayable = False
        oProperty.Value = GetNoOfWorkingPorts(cavity)
        oHydComponent.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "ComponentOutline"
        oProperty.Name = "Component Outline"
        oProperty.Displayable = False
        oProperty.Value = cavity.EnvelopDimensions
        oHydComponent.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "StampingText"
        oProperty.Name = "Stamping Text"
        oProperty.Displayable = False
        ' Uses the same rule as the port version: first emboss text whose attached cavity ID
        ' matches ignoring case, otherwise the component ID when the manifold has no emboss texts.
        If (Manifold.NumberOfEmbossText <> 0) Then
            Dim a As Integer
            For a = 1 To Manifold.NumberOfEmbossText
                Dim str As String = cavity.CavityID
                If (str.ToUpper() = Manifold.GetEmbossText(a).AttachedCavityID.ToUpper) Then
                    oProperty.Value = Manifold.GetEmbossText(a).Text
                    Exit For
                End If
            Next
        Else
            oProperty.Value = cavity.ComponentID
        End If
        oHydComponent.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "FPEnvelopeAngle"
        oProperty.Name = "FPEnvelopeAngle"
        oProperty.Displayable = True
        oProperty.Value = 0 'Default Value
        oHydComponent.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "TypeOfCompOutline"
        oProperty.Name = "TypeOfCompOutline"
        oProperty.Displayable = True
        oProperty.Value = String.Empty 'Default Value
        oHydComponent.InternalProperties.AddProperty(oProperty)

        oProperty = New HyDrawSystem.PropertySpec()
        oProperty.InternalName = "FaceConstraints"
        oProperty.Name = "Face Constraints"
        oProperty.Displayable = False
        oProperty.Value = String.Empty 'Default Value
        oHydComponent.InternalProperties.AddProperty(oProperty)

    End Sub

    ''' <summary>
    ''' Counts footprint cavities whose type is exactly "DH"; the comparison here is case-sensitive,
    ''' whereas GetNoOfWorkingPorts upper-cases the type first.
    ''' </summary>
    Private Function GetNoOfDHinFootprint(ByVal FootprintID As String) As Integer
        Dim iNoOfDHInFootPrint As Integer = 0
        Try
            Dim fpCavities As Collection = Manifold.GetFootPrint(FootprintID)
            ' The footprint collection is read from index 1 to Count, the Visual Basic Collection
            ' convention.
            For i As Integer = 1 To fpCavities.Count
                Dim currentCavity As PrideLia.Cavity
                currentCavity = CType(fpCavities.Item(i), PrideLia.Cavity)
                If (currentCavity.CavityType = "DH") Then
                    iNoOfDHInFootPrint += 1
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Any partial count is discarded, so an AutoCAD runtime exception while reading the
            ' footprint yields 0.
            iNoOfDHInFootPrint = 0
        End Try
        Return iNoOfDHInFootPrint
    End Function

    ''' <summary>
    ''' For a cavity of type "DH", every "DH" cavity in its footprint adds at most one, by port 1;
    ''' any other cavity checks its ports 1 to 6. Example: net names "P", "", "  ", "T" and two
    ''' missing ones give 2, since Trim turns whitespace into an empty string.
    ''' </summary>
    Private Function GetNoOfWorkingPorts(ByVal Cavity As PrideLia.Cavity) As Integer
        Dim NoOfWorkingPorts As Integer = 0

        'Get the number of ports that have net name mapped and then them to highlight working ports
        'Check to see if the net name is filled and ignore blank properties
        Try
            ' The type is upper-cased, so "dh" and "Dh" also take the footprint path.
            If (Cavity.CavityType.ToUpper = "DH") Then
                Dim Footprint As Collection = CType(Manifold.GetFootPrint(Cavity.FootPrintID), Collection)
                For Item As Integer = 1 To Footprint.Count
                    Dim currentDriverHole As PrideLia.Cavity
                    currentDriverHole = CType(Footprint.Item(Item), PrideLia.Cavity)
                    ' Cavities of other types in the same footprint are not counted.
                    If (currentDriverHole.CavityType.ToUpper() = "DH") Then
                        'This will avoid manual Addition of Ports
                        Try
                            ' A missing net name makes ToString throw NullReferenceException,
                            ' which the surrounding Catch swallows, so that cavity adds nothing
                            ' and the loop continues.
                            If (Not IsDBNull(currentDriverHole.GetPortNetName(1)) Or currentDriverHole.GetPortNetName(1) IsNot Nothing) Then

                                If Trim(currentDriverHole.GetPortNetName(1).ToString()) <> String.Empty Then
                                    NoOfWorkingPorts += 1
                                End If

                            End If
                        Catch ex As System.NullReferenceException
                        End Try

                    End If
                Next
            Else

                ' Always checks exactly six ports, 1 through 6, whatever NumberOfPorts says,
                ' because the exit test runs after the increment.
                Dim i As Integer = 1
                Do
                    Try
                        ' As in the footprint branch, a missing name is skipped through the caught
                        ' NullReferenceException, and only a name that is not blank after trimming
                        ' counts.
                        If (Not IsDBNull(Cavity.GetPortNetName(i)) Or Cavity.GetPortNetName(i) IsNot Nothing) Then

                            If Trim(Cavity.GetPortNetName(i).ToString()) <> String.Empty Then
                                NoOfWorkingPorts += 1
                            End If

                        End If
                    Catch ex As System.NullReferenceException
                    End Try

                    i += 1
                Loop Until i > 6
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Any count reached before the exception is discarded and 0 is returned.
            NoOfWorkingPorts = 0
        End Try

        Return NoOfWorkingPorts
    End Function

#End Region

End Class
