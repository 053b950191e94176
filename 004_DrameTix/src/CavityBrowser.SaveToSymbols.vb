Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD.Common.Functions

Imports HyDrawCAD.Common
Imports HyDrawCAD.NETModelData.ModelData
Imports VestLocalization
Imports Vest.BackendDB.Utility
Imports IxmeMex.AutocadCommon
Imports Vest.Utility.UtilityFunctions
Imports HyDrawSystem
Imports VESTCOMMON
Imports IxmeMex


Partial Public Class CavityBrowser
    Inherits System.Windows.Forms.UserControl

    Dim mvarUpdateEnabled As Boolean = True

    Dim SelectedCavity As New PrideLia.Cavity


    Dim UpdateReuiredforNewCavityHI As Boolean = False
    Dim SchematicDataPopulated As Boolean = False
    Dim IsCavityBrowserHI As Boolean = True
    Dim SkipUpdate As Boolean = False
    Dim BrowserLoaded As Boolean = False
    Dim StoredManifoldxml As String = String.Empty

    Dim MountingHole As New PrideLia.Manifold.MountingHole

    Dim UseSQlParam As New VESTMDToolsSqlSetting
    Dim UseMDToolsSQLDB As Boolean = False
    Dim LineWeightDict As New Dictionary(Of ObjectId, LineWeight)

    Private Sub UpdateFaceInHyDrawComponent(ByVal oCav As PrideLia.Cavity)
        For i As Integer = 0 To hydSysComp.Count - 1
            If oCav.CavityID = hydSysComp(i).ModelData("CavityGUID").Value Then
                hydSysComp(i).InternalProperties("FaceConstraints").Value = oCav.FacePreference
                Exit For
            End If
        Next

        For i As Integer = 0 To hydSysPort.Count - 1
            If oCav.CavityID = hydSysPort(i).ModelData("CavityGUID").Value Then
                hydSysPort(i).InternalProperties("FaceConstraints").Value = oCav.FacePreference
                Exit For
            End If
        Next
        For i As Integer = 0 To hydSysOrifice.Count - 1
            If oCav.CavityID = hydSysOrifice(i).ModelData("CavityGUID").Value Then
                hydSysOrifice(i).InternalProperties("FaceConstraints").Value = oCav.FacePreference
                Exit For
            End If
        Next
    End Sub
    Private Sub UpdateStampInHyDrawComponent(ByVal oCav As PrideLia.Cavity, ByVal stampingtext As String)

        For i As Integer = 0 To hydSysComp.Count - 1
            If oCav.CavityID = hydSysComp(i).ModelData("CavityGUID").Value Then
                hydSysComp(i).InternalProperties("StampingText").Value = stampingtext
                Exit For
            End If
        Next

        For i As Integer = 0 To hydSysPort.Count - 1
            If oCav.CavityID = hydSysPort(i).ModelData("CavityGUID").Value Then
                hydSysPort(i).InternalProperties("StampingText").Value = stampingtext
                Exit For
            End If
        Next
        For i As Integer = 0 To hydSysOrifice.Count - 1
            If oCav.CavityID = hydSysOrifice(i).ModelData("CavityGUID").Value Then
                hydSysOrifice(i).InternalProperties("StampingText").Value = stampingtext
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Handles edits in the single-row cavity grid: column 2 holds the preferred face and column 1
    ''' the stamping name. Only row 0 is read, and the cavity being edited is looked up in the
    ''' manifold model by the key stored in the PreferaedFace column's Tag, so that Tag must be set
    ''' to the shown cavity before any edit can land.
    ''' </summary>
    Private Sub DGVCavityInfo_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGVCavityInfo.CellValueChanged

        If e.ColumnIndex = 2 And DGVCavityInfo.Rows.Count > 0 Then
            'Face prefernce changed
            Dim SelectedItemIndx As Integer = GetNewPreferredFacesIndex(DGVCavityInfo.Rows(0).Cells(2).Value)
            ' The combo text is turned into a face index by GetNewPreferredFacesIndex. The same
            ' index is stored on the cavity and then copied into the FaceConstraints of its linked
            ' component, port and orifice.
            Dim SelectedCav As PrideLia.Cavity = objManifoldHI.GetCavity(PreferaedFace.Tag)
            SelectedCav.FacePreference = SelectedItemIndx
            UpdateFaceInHyDrawComponent(SelectedCav)


            ' For a footprint cavity, every cavity in the manifold with the same FootPrintID gets
            ' the same face index, including the selected one. Only the manifold model is changed
            ' for these siblings; the component, port and orifice FaceConstraints are updated for
            ' the selected cavity alone.
            If SelectedCav.IsFootPrint Then
                For Cav As Integer = 0 To objManifoldHI.NumberOfCavities - 1
                    Dim objCav As PrideLia.Cavity = objManifoldHI.GetCavity(Cav)
                    ' GetCavity can return Nothing for an index, so such slots are skipped.
                    If objCav IsNot Nothing Then
                        If SelectedCav.FootPrintID = objCav.FootPrintID Then
                            objManifoldHI.GetCavity(Cav).FacePreference = SelectedItemIndx
                        End If
                    End If

                Next
            End If
        ElseIf e.ColumnIndex = 1 And DGVCavityInfo.Rows.Count > 0 Then

            Dim newName As String
            newName = DGVCavityInfo.Rows(0).Cells(1).Value
            ' The cell's Tag holds the last committed name and serves as the old name. It is
            ' overwritten with the new name so the next rename compares against this one.
            Dim oldName As String = DGVCavityInfo.Rows(0).Cells(1).Tag

            DGVCavityInfo.Rows(0).Cells(1).Tag = newName
            DGVCavityInfo.Rows(0).Cells(1).Value = newName


            Dim SelCav As PrideLia.Cavity = objManifoldHI.GetCavity(PreferaedFace.Tag)
            UpdateStampInHyDrawComponent(SelCav, newName)
            Dim edimstr As PrideLia.EmbossText

            ' Microsoft.VisualBasic.Collection is 1-based, hence the loop from 1 to Count. The
            ' match ignores case, so an old name "p1" renames embossed text "P1". Only the first
            ' matching text is renamed. If the cell had no Tag yet, oldName is Nothing and no
            ' embossed text changes.
            For i As Integer = 1 To EmbossTextCollHI.Count
                edimstr = EmbossTextCollHI(i)
                If oldName IsNot Nothing Then
                    If edimstr.Text IsNot Nothing Then
                        If edimstr.Text.ToString.ToUpperInvariant = oldName.ToUpperInvariant Then
                            edimstr.Text = newName
                            EmbossTextCollHI.Item(i).Text = newName
                            Exit For
                        End If
                    End If
                End If
            Next

        End If


    End Sub

    ''' <summary>
    ''' Control captions are localized from resources. The active document is captured once here, so
    ''' later saves write to this document even if another drawing becomes active.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)

        ' Add any initialization after the InitializeComponent() call.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        oDocsManager = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager


    End Sub

    ''' <summary>
    ''' PopulatePageSheet runs before the symbol properties are written to extended data.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        PopulatePageSheet()
        SaveQMDataToComponentPortAndOrificesymbol()
    End Sub

    ''' <summary>
    ''' Writes the properties of every component, port and orifice symbol in one transaction. A
    ''' document lock is taken because the database is changed from a panel event rather than a
    ''' command. AddQMXdataToSymbol swallows its own exceptions, so one failing symbol does not stop
    ''' the others or prevent the commit.
    ''' </summary>
    Private Sub SaveQMDataToComponentPortAndOrificesymbol()

        Dim acDocLock As DocumentLock = acDoc.LockDocument()
        Using myT As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                For i As Integer = 0 To hydSysComp.Count - 1
                    AddQMXdataToSymbol(myT, hydSysComp.Item(i))
                Next

                For i As Integer = 0 To hydSysPort.Count - 1
                    AddQMXdataToSymbol(myT, hydSysPort.Item(i))
                Next

                For i As Integer = 0 To hydSysOrifice.Count - 1
                    AddQMXdataToSymbol(myT, hydSysOrifice.Item(i))
                Next
                myT.Commit()
            Catch ex As Exception
                ' A failure outside the per-symbol calls, such as one of the three collections
                ' being Nothing, rolls back every change made so far.
                myT.Abort()
            End Try

        End Using
        acDocLock.Dispose()
    End Sub

    ''' <summary>
    '''Gets the handle string as input and converts it into AutoCAD Entity
    ''' </summary>
    Private Function GetEntityFromHandle(ByVal oTrans As Transaction, ByVal EntityHandleValue As String) As BlockReference
        ' Turns a handle string into the block reference it names, opened read-only in the
        ' caller's transaction. It returns Nothing if the object cannot be opened or is not a
        ' BlockReference. A string that CLng cannot convert throws before the Try and reaches the
        ' caller.
        Dim HandleVal As Long
        Dim blk As BlockReference


        HandleVal = CLng(EntityHandleValue)
        Dim OutObjID As Integer

        ' With False, GetObjectId does not create an id when the handle is missing from the
        ' database.
        Dim EntID As ObjectId = acDoc.Database.GetObjectId(False, New Handle(HandleVal), OutObjID)

        Try
            blk = oTrans.GetObject(EntID, OpenMode.ForRead)
            Return blk
        Catch ex As System.Exception
        Finally

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The item is late-bound through Object, so a component, port or orifice works as long as it
    ''' exposes Symbol, ModelData and InternalProperties. A missing required property, an unresolved
    ''' symbol or any other error abandons this item silently, and the item keeps its old extended
    ''' data.
    ''' </summary>
    Private Sub AddQMXdataToSymbol(ByVal acTrans As Transaction, ByVal HydrawCompOrPort As Object)
        Try
            Dim Symbol As BlockReference = GetEntityFromHandle(acTrans, HydrawCompOrPort.Symbol.ShapeID)
            Dim oRegAppTable As RegAppTable

            Dim oraAppTableRecord As RegAppTableRecord

            ' The application name must be registered in the RegApp table before extended data
            ' under that name can be attached. The table is opened for write in case the name has
            ' to be added.
            oRegAppTable = CType(acTrans.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForWrite), RegAppTable)

            If Not oRegAppTable.Has(QMsymbolDataAppName) Then
                oraAppTableRecord = New RegAppTableRecord
                oraAppTableRecord.Name = QMsymbolDataAppName
                oRegAppTable.Add(oraAppTableRecord)
                acTrans.AddNewlyCreatedDBObject(oraAppTableRecord, True)
            End If

            Dim newdoc As XDocument = New XDocument
            Dim Root As XElement = New XElement(QMsymbolDataAppName)
            Dim newelem As XElement
            ' Six elements are always written. The constraint and port-diameter elements are added
            ' only when the item has those properties.
            newelem = New XElement("QMCavityName", HydrawCompOrPort.ModelData.Item("CavityName").Value)
            Root.Add(newelem)
            newelem = New XElement("FaceConstraints", HydrawCompOrPort.InternalProperties.Item("FaceConstraints").Value)
            Root.Add(newelem)
            newelem = New XElement("StampingText", HydrawCompOrPort.InternalProperties.Item("StampingText").Value)
            Root.Add(newelem)
            newelem = New XElement("TypeOfCompOutline", HydrawCompOrPort.InternalProperties.Item("TypeOfCompOutline").Value)
            Root.Add(newelem)
            newelem = New XElement("CompOutline", HydrawCompOrPort.InternalProperties.Item("ComponentOutline").Value)
            Root.Add(newelem)
            newelem = New XElement("FPEnvelopeAngle", HydrawCompOrPort.InternalProperties.Item("FPEnvelopeAngle").Value)
            Root.Add(newelem)

            ' If the face preference is not one single face, the edge and cavity constraints are
            ' cleared on the model object itself, not just in the output. The cleared values are
            ' then the ones written below. For example, a value of 12 (faces 4 and 8) clears them,
            ' while 8 keeps them.
            Dim FaceConstraint As Integer = HydrawCompOrPort.InternalProperties.Item("FaceConstraints").Value
            If IsConstrainedToSingleFace(FaceConstraint) = False Then
                If HydrawCompOrPort.InternalProperties.PropertyExists("Constraint_W_Edge1") = True Then
                    HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge1").Value = String.Empty
                End If
                If HydrawCompOrPort.InternalProperties.PropertyExists("Constraint_W_Edge2") = True Then
                    HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge2").Value = String.Empty
                End If
                If HydrawCompOrPort.InternalProperties.PropertyExists("Constraint_W_Cavity_ID1") = True Then
                    HydrawCompOrPort.InternalProperties.Item("Constraint_W_Cavity_ID1").Value = String.Empty
                End If
            End If
            If HydrawCompOrPort.InternalProperties.PropertyExists("Constraint_W_Edge1") = True Then
                newelem = New XElement("Constraint_W_Edge1", HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge1").Value)
                Root.Add(newelem)
            End If

            If HydrawCompOrPort.InternalProperties.PropertyExists("Constraint_W_Edge2") = True Then
                newelem = New XElement("Constraint_W_Edge2", HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge2").Value)
                Root.Add(newelem)
            End If


            If HydrawCompOrPort.InternalProperties.PropertyExists("Constraint_W_Cavity_ID1") = True Then
                newelem = New XElement("Constraint_W_Cavity_ID1", HydrawCompOrPort.InternalProperties.Item("Constraint_W_Cavity_ID1").Value)
                Root.Add(newelem)
            End If

            If HydrawCompOrPort.InternalProperties.PropertyExists("UseMaxPortDia") = True Then
                newelem = New XElement("UseMaxPortDia", HydrawCompOrPort.InternalProperties.Item("UseMaxPortDia").Value)
                Root.Add(newelem)
            End If


            newdoc.Add(Root)

            Dim DataString As String
            DataString = newdoc.ToString
            ' The XML text and the application name are passed to GetBufferFromString to build the
            ' ResultBuffer.
            Dim rb As ResultBuffer = GetBufferFromString(DataString, QMsymbolDataAppName)

            ' The symbol was opened for read, so it is upgraded for the XData assignment and then
            ' downgraded again. Assigning XData with this application name replaces only this
            ' application's earlier data on the symbol.
            Symbol.UpgradeOpen()
            Symbol.XData = rb
            Symbol.DowngradeOpen()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns True only for 1, 2, 4, 8, 16 or 32, the six single powers of two used as face
    ''' indices in GetDefaultManifoldProps. A combined value such as 3, or 0, returns False.
    ''' </summary>
    Private Function IsConstrainedToSingleFace(ByVal FPIndex As Integer) As Boolean
        If FPIndex = 1 Then
            Return True
        ElseIf FPIndex = 2 Then
            Return True
        ElseIf FPIndex = 4 Then
            Return True
        ElseIf FPIndex = 8 Then
            Return True
        ElseIf FPIndex = 16 Then
            Return True
        ElseIf FPIndex = 32 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds a fixed default Manifold XML element: material, units and standards, title-block
    ''' text, wall thicknesses and a mounting-hole entry. It also lists the six faces by index 1 to
    ''' 32, where only face 4, which is also the Mounting_Face, is marked free of valves and ports.
    ''' </summary>
    Private Function GetDefaultManifoldProps() As String

        Dim DefFaceData As String
        DefFaceData = "<Manifold Manifold_Material=""Aluminum"" Mounting_Face=""4"" ManifoldPressure=""0"" Slenderness_Ratio= "
        DefFaceData = DefFaceData + " ""25"" XDrill_Standard_To_Use=""SAE"" Blank_Sizes_To_Use=""My Custom Size"" Drill_Sizes_To_Use=""My Custom Size"" Design_Unit=""Inches""> "
        DefFaceData = DefFaceData + "<Title_Block_Info DWG_No=""QM"" Title=""DWGTitle"" Customer=""Customer"" DrawnBy=""QM"" CheckedBy=""QM"" ApprovedBy=""QM"" Projection_Type=""Third Angle""/> <Wall_Thickness Inside_Block=""0.188"" Block_Surface=""0.03""/> "
        DefFaceData = DefFaceData + "<Mounting_Hole is_Through=""False"" No_Of_Holes=""2"" CavityName=""BH""/> "
        DefFaceData = DefFaceData + "<Face_Properties> <Face Face_Index=""1"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> <Face Face_Index=""2"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> <Face Face_Index=""4"" Is_Free_Of_Valves=""True"" Is_Free_Of_Ports=""True""/> <Face Face_Index=""8"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> <Face Face_Index=""16"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> <Face Face_Index=""32"" Is_Free_Of_Valves=""False"" Is_Free_Of_Ports=""False""/> </Face_Properties></Manifold>"
        Return DefFaceData
    End Function


End Class
