#Region "Imports"
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime


Imports HyDrawSystem
Imports VelviNex
Imports HyDrawCAD2024_Utility
Imports ObvaRia


#End Region


Partial Public Class ManifoldInterface

    ''' <summary>
    ''' Builds one accessory entry per item in oAccessories, in collection order, and adds it to
    ''' valveproperty. Each model field is read in its own Try, so a NullReferenceException on one
    ''' key leaves only that property unset and the rest are still filled.
    ''' </summary>
    Private Sub AddAccesories(ByVal oAccessories As Accessories, ByRef valveproperty As PrideLia.Cavity.ValveProperty)

        For Each oAccessory As HyDrawSystem.Accessory In oAccessories

            Dim Accesory As New PrideLia.Cavity.Accessory()
            ' The accessory is identified by its own ItemID, not by the ID of the component that
            ' owns it.
            Accesory.AccessoryID = oAccessory.ItemID.Value
            Dim oModelData As New PrideLia.Cavity.ModelData()
            Try
                oModelData.ModelCode = oAccessory.ModelData.Item("ModelCode").Value
            Catch ex As NullReferenceException
            End Try
            Try
                oModelData.PartNumber = oAccessory.ModelData.Item("PartNumber").Value
            Catch ex As NullReferenceException
            End Try
            Try
                oModelData.Manufacturer = oAccessory.ModelData.Item("Manufacturer").Value
            Catch ex As NullReferenceException
            End Try
            Try
                oModelData.Description = oAccessory.ModelData.Item("Description").Value
            Catch ex As NullReferenceException
            End Try
            Try
                ' Free1 carries BaseModel and Free2 carries the accessory's ComponentType. On the
                ' valve property below, Free2 holds the symbol's type group instead.
                oModelData.Free1 = oAccessory.ModelData.Item("BaseModel").Value
            Catch ex As NullReferenceException
            End Try
            Try
                oModelData.Free2 = oAccessory.ComponentType
            Catch ex As NullReferenceException
            End Try
            Try
                ' GPM and LPM are both filled from the same RatedFlow entry, and BAR and PSI below
                ' from the same RatedPressure entry; in an inch drawing LPM and BAR are converted.
                oModelData.MaximumFlowGPM = oAccessory.ModelData.Item("RatedFlow").Value
            Catch ex As NullReferenceException
            End Try
            Try
                If drgSettig.DrawingUnit = Settings.EnumUnitType.Inches AndAlso IsNumeric(oAccessory.ModelData.Item("RatedFlow").Value) Then
                    oModelData.MaximumFlowLPM = CDbl(oAccessory.ModelData.Item("RatedFlow").Value) * 3.785411784
                Else
                    oModelData.MaximumFlowLPM = oAccessory.ModelData.Item("RatedFlow").Value
                End If
            Catch ex As NullReferenceException
            End Try
            Try
                If drgSettig.DrawingUnit = Settings.EnumUnitType.Inches AndAlso IsNumeric(oAccessory.ModelData.Item("RatedPressure").Value) Then
                    oModelData.MaximumPressureBAR = CDbl(oAccessory.ModelData.Item("RatedPressure").Value) / 14.5037738
                Else
                    oModelData.MaximumPressureBAR = oAccessory.ModelData.Item("RatedPressure").Value
                End If
            Catch ex As NullReferenceException
            End Try
            Try
                oModelData.MaximumPressurePSI = oAccessory.ModelData.Item("RatedPressure").Value
            Catch ex As NullReferenceException
            End Try
            Try
                oModelData.Price = oAccessory.ModelData.Item("Price").Value
            Catch ex As NullReferenceException
            End Try
            Try
                oModelData.SealKit = oAccessory.ModelData.Item("SealKit").Value
            Catch ex As NullReferenceException
            End Try
            Try
                oModelData.TighteningTorqueSteel = oAccessory.ModelData.Item("InstallationTorqueSteel").Value
            Catch ex As NullReferenceException
            End Try
            Try
                oModelData.TighteningTorqueAluminum = oAccessory.ModelData.Item("InstallationTorqueAluminum").Value
            Catch ex As NullReferenceException
            End Try
            Try
                ' Unlike the other fields, CoilTorque catches every exception, so any failure
                ' while reading or assigning it leaves it unset.
                oModelData.CoilTorque = oAccessory.ModelData.Item("CoilTorque").Value
            Catch ex As System.Exception
            End Try

            Try
                oModelData.Label = oAccessory.ModelData.Item("Label").Value
            Catch ex As NullReferenceException
            End Try

            ' Two new collections are made per accessory so each accessory's documents and CAD
            ' files stay separate. ReadLinkedData fills both from the accessory's LinkedData.
            Dim oLinkedData As LinkedData
            Dim fCollection As New Microsoft.VisualBasic.Collection
            Dim fCADFileList As New Microsoft.VisualBasic.Collection

            oLinkedData = oAccessory.LinkedData
            ReadLinkedData(oLinkedData, fCollection, fCADFileList)
            oModelData.LinkedDocs = fCollection
            oModelData.LinkedCADFiles = fCADFileList

            ' The model data is attached before the accessory is added, so the valve property
            ' receives a complete entry.
            Accesory.ModelData = oModelData
            valveproperty.AddAccessory(Accesory)
        Next

    End Sub
    ''' <summary>
    ''' Builds a cavity for one component, following the same steps as the per-component body of
    ''' addComponentCavity but without child cavities or net names. Non-footprint cavities are added
    ''' to ObjManifold here. Footprint cavities are only returned, with type DH. If any step outside
    ''' the inner Try blocks throws, the transaction is aborted and Nothing is returned.
    ''' </summary>
    Private Function ReadCavityData(ByVal oComp As Component) As PrideLia.Cavity
        ReadCavityData = Nothing
        ' Start a transaction
        Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
            Try
                Dim strComponentShape As String
                Dim strSubType As String

                Dim newCavity As New PrideLia.Cavity

                ' IsSinkable is cleared only for solenoid valves. For other types it keeps the
                ' Cavity default.
                If IsSolenoidValve(oComp.ComponentType) Then newCavity.IsSinkable = False
                ' Example: AssemblyID "A1" and ItemID "3" give "A1-3" with the Dash separator and
                ' "A1.3" otherwise. A blank or all-space AssemblyID gives just "3", and so does
                ' DisplayAssemblyID being off.
                If drgSettig.DisplayAssemblyID Then
                    If oComp.Symbol.AssemblyID.Value.Trim <> "" Then
                        If drgSettig.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                            newCavity.ComponentID = oComp.Symbol.AssemblyID.Value & "-" & oComp.Symbol.ItemID.Value
                        Else
                            newCavity.ComponentID = oComp.Symbol.AssemblyID.Value & "." & oComp.Symbol.ItemID.Value
                        End If
                    Else
                        newCavity.ComponentID = oComp.Symbol.ItemID.Value
                    End If
                Else
                    newCavity.ComponentID = oComp.Symbol.ItemID.Value
                End If
                ' CavityName, IsFootPrint and IsOrifice have no inner Try. A failure here,
                ' including CBool rejecting a value, reaches the outer Catch, and the whole cavity
                ' is lost.
                newCavity.CavityName = oComp.ModelData.Item("CavityName").Value
                ' A fresh GUID is made on every call, so reading the same component twice gives
                ' two distinct cavity IDs. FootPrintID is set equal to the cavity's own ID.
                newCavity.CavityID = System.Guid.NewGuid.ToString
                newCavity.FootPrintID = newCavity.CavityID
                newCavity.IsFootPrint = CBool(oComp.InternalProperties.Item("IsFootPrint").Value)
                newCavity.IsOrifice = CBool(oComp.InternalProperties.Item("IsOrifice").Value)
                Dim newValveProperty As New PrideLia.Cavity.ValveProperty

                Try
                    newValveProperty.ModelCode = oComp.ModelData.Item("ModelCode").Value
                Catch ex As NullReferenceException
                End Try
                Try
                    newValveProperty.PartNumber = oComp.ModelData.Item("PartNumber").Value
                Catch ex As NullReferenceException
                End Try
                Try
                    newValveProperty.Description = oComp.ModelData.Item("Description").Value
                Catch ex As NullReferenceException
                End Try

                Try
                    newValveProperty.Manufacturer = oComp.ModelData.Item("Manufacturer").Value
                Catch ex As NullReferenceException
                End Try
                Try
                    newValveProperty.Price = oComp.ModelData.Item("Price").Value
                Catch ex As NullReferenceException
                End Try
                Try
                    ' Only the GPM flow and PSI pressure are filled on the valve property. The
                    ' accessories fill both units.
                    newValveProperty.MaximumFlowGPM = oComp.ModelData.Item("RatedFlow").Value
                Catch ex As NullReferenceException
                End Try

                Try
                    newValveProperty.MaximumPressurePSI = oComp.ModelData.Item("RatedPressure").Value
                Catch ex As NullReferenceException
                End Try

                Try
                    newValveProperty.Free1 = oComp.ModelData.Item("BaseModel").Value
                Catch ex As NullReferenceException
                End Try

                Try
                    newValveProperty.SealKit = oComp.ModelData.Item("SealKit").Value
                Catch ex As NullReferenceException
                End Try
                Try
                    newValveProperty.TighteningTorqueSteel = oComp.ModelData.Item("InstallationTorqueSteel").Value
                Catch ex As NullReferenceException
                End Try

                Try
                    newValveProperty.TighteningTorqueAluminum = oComp.ModelData.Item("InstallationTorqueAluminum").Value
                Catch ex As NullReferenceException
                End Try
                Try
                    newValveProperty.CoilTorque = oComp.ModelData.Item("CoilTorque").Value
                Catch ex As System.Exception

                End Try

                ' When Label cannot be read, the symbol's ItemID is used as the label instead.
                Try
                    newValveProperty.Label = oComp.ModelData.Item("Label").Value
                Catch ex As NullReferenceException
                    newValveProperty.Label = oComp.Symbol.ItemID.Value
                End Try

                ' ShapeID is kept in Free15 and is also the handle used below to find the symbol's
                ' entity in the drawing database.
                strComponentShape = oComp.Symbol.ShapeID
                Try
                    newValveProperty.Free15 = strComponentShape
                Catch ex As NullReferenceException

                End Try

                ' The entity opened from this handle is the single source for the type group,
                ' accessories, orifice disc and linked data below. A failure to resolve or open it
                ' aborts the whole cavity.
                Dim ObjId As ObjectId = acDoc.Database.GetObjectId(False, New Handle(strComponentShape), 0)
                Dim oBlockRef As Entity = DirectCast(acTrans.GetObject(ObjId, OpenMode.ForRead), Entity)
                strSubType = HyDrawInsertSymb.GetComponentTypeGroup(oBlockRef)

                Try
                    newValveProperty.Free2 = strSubType
                Catch ex As NullReferenceException

                End Try

                ' Accessories are read once and passed both to ReadOrificeDisc and to
                ' AddAccesories, so both work from the same list.
                Dim oAccessories As Accessories = HyDrawInsertSymb.ReadAccessory(oBlockRef)

                'find orifice disc
                Dim orificeDisc As String = ReadOrificeDisc(acTrans, oBlockRef, oAccessories)
                ' A non-blank disc name is appended with "&". For example, "A1-3" with disc "D2"
                ' becomes "A1-3&D2". A disc name made only of spaces is ignored.
                If Not orificeDisc.Trim = "" Then newCavity.ComponentID &= "&" & orificeDisc

                AddAccesories(oAccessories, newValveProperty)
                Dim oLinkedData As LinkedData
                Dim fCollection As New Microsoft.VisualBasic.Collection
                Dim fCADFileList As New Microsoft.VisualBasic.Collection

                ' These linked documents belong to the symbol itself and are stored on the valve
                ' property. The accessories got their own lists in AddAccesories.
                oLinkedData = HyDrawInsertSymb.ReadLinkedData(oBlockRef)
                ReadLinkedData(oLinkedData, fCollection, fCADFileList)

                newValveProperty.LinkedDocs = fCollection
                newValveProperty.LinkedCADFiles = fCADFileList


                ' All valve data is attached before the type is chosen and the cavity is
                ' registered.
                newCavity.ComponentProperties = newValveProperty
                ' A footprint becomes type "DH" and is not added to the manifold here. Any other
                ' component becomes "CV" with port application "CV" and is added.
                If newCavity.IsFootPrint Then
                    newCavity.CavityType = "DH"
                Else
                    newCavity.CavityType = "CV"
                    newCavity.PortApplicationName = "CV"
                    ObjManifold.AddCavity(newCavity)

                End If
                acTrans.Commit()
                ' The result is set only after Commit succeeds, so callers see either a finished
                ' cavity or Nothing.
                ReadCavityData = newCavity
                Exit Try

            Catch ex As System.Exception
                ' The result stays Nothing from the first line of the function.
                acTrans.Abort()
            End Try
        End Using
    End Function
    ''' <summary>
    ''' For every component in hydSysComp, builds a cavity the same way as ReadCavityData and adds
    ''' it to ObjManifold. Footprints also get child cavities, and other components get net names,
    ''' both from oConnectionConfig. One transaction covers the whole loop, so a single failing
    ''' component aborts it and returns False. Cavities already passed to AddCavity earlier in the
    ''' loop are not removed by this method.
    ''' </summary>
    Private Function addComponentCavity(ByVal oConnectionConfig As ConnectionConfig) As Boolean
        addComponentCavity = False
        ' Start a transaction
        Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
            Try
                Dim strComponentShape As String
                Dim strSubType As String
                ' ManifoldLists is replaced on every call, so it reflects only this run. After a
                ' failure it holds the entities of the components processed before the error.
                ManifoldLists = New ObjectIdCollection

                ' An empty component collection commits at once and returns True with an empty
                ' ManifoldLists.
                For j As Integer = 0 To hydSysComp.Count - 1
                    Dim oComp As HyDrawSystem.Component = hydSysComp(j)
                    Dim newCavity As New PrideLia.Cavity

                    If IsSolenoidValve(oComp.ComponentType) Then newCavity.IsSinkable = False
                    If drgSettig.DisplayAssemblyID Then
                        If oComp.Symbol.AssemblyID.Value.Trim <> "" Then
                            If drgSettig.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                                newCavity.ComponentID = oComp.Symbol.AssemblyID.Value & "-" & oComp.Symbol.ItemID.Value
                            Else
                                newCavity.ComponentID = oComp.Symbol.AssemblyID.Value & "." & oComp.Symbol.ItemID.Value
                            End If
                        Else
                            newCavity.ComponentID = oComp.Symbol.ItemID.Value
                        End If
                    Else
                        newCavity.ComponentID = oComp.Symbol.ItemID.Value
                    End If
                    ' As in ReadCavityData, these reads have no inner Try. One component missing
                    ' them fails the entire run.
                    newCavity.CavityName = oComp.ModelData.Item("CavityName").Value
                    newCavity.CavityID = System.Guid.NewGuid.ToString
                    newCavity.FootPrintID = newCavity.CavityID
                    newCavity.IsFootPrint = CBool(oComp.InternalProperties.Item("IsFootPrint").Value)
                    newCavity.IsOrifice = CBool(oComp.InternalProperties.Item("IsOrifice").Value)
                    Dim newValveProperty As New PrideLia.Cavity.ValveProperty

                    Try
                        newValveProperty.ModelCode = oComp.ModelData.Item("ModelCode").Value
                    Catch ex As NullReferenceException
                    End Try
                    Try
                        newValveProperty.PartNumber = oComp.ModelData.Item("PartNumber").Value
                    Catch ex As NullReferenceException
                    End Try
                    Try
                        newValveProperty.Description = oComp.ModelData.Item("Description").Value
                    Catch ex As NullReferenceException
                    End Try

                    Try
                        newValveProperty.Manufacturer = oComp.ModelData.Item("Manufacturer").Value
                    Catch ex As NullReferenceException
                    End Try
                    Try
                        newValveProperty.Price = oComp.ModelData.Item("Price").Value
                    Catch ex As NullReferenceException
                    End Try
                    Try
                        newValveProperty.MaximumFlowGPM = oComp.ModelData.Item("RatedFlow").Value
                    Catch ex As NullReferenceException
                    End Try

                    Try
                        newValveProperty.MaximumPressurePSI = oComp.ModelData.Item("RatedPressure").Value
                    Catch ex As NullReferenceException
                    End Try

                    Try
                        newValveProperty.Free1 = oComp.ModelData.Item("BaseModel").Value
                    Catch ex As NullReferenceException
                    End Try

                    Try
                        newValveProperty.SealKit = oComp.ModelData.Item("SealKit").Value
                    Catch ex As NullReferenceException
                    End Try
                    Try
                        newValveProperty.TighteningTorqueSteel = oComp.ModelData.Item("InstallationTorqueSteel").Value
                    Catch ex As NullReferenceException
                    End Try

                    Try
                        newValveProperty.TighteningTorqueAluminum = oComp.ModelData.Item("InstallationTorqueAluminum").Value
                    Catch ex As NullReferenceException
                    End Try
                    Try
                        newValveProperty.CoilTorque = oComp.ModelData.Item("CoilTorque").Value
                    Catch ex As System.Exception

                    End Try


                    Try
                        newValveProperty.Label = oComp.ModelData.Item("Label").Value
                    Catch ex As NullReferenceException
                        newValveProperty.Label = oComp.Symbol.ItemID.Value
                    End Try

                    strComponentShape = oComp.Symbol.ShapeID
                    Try
                        newValveProperty.Free15 = strComponentShape
                    Catch ex As NullReferenceException

                    End Try
                    ' The symbol's handle is resolved inside the shared transaction. The entity is
                    ' opened read-only, since it is only inspected.
                    Dim ObjId As ObjectId = acDoc.Database.GetObjectId(False, New Handle(strComponentShape), 0)
                    Dim oBlockRef As Entity = DirectCast(acTrans.GetObject(ObjId, OpenMode.ForRead), Entity)
                    strSubType = HyDrawInsertSymb.GetComponentTypeGroup(oBlockRef)

                    Try
                        newValveProperty.Free2 = strSubType
                    Catch ex As NullReferenceException

                    End Try

                    Dim oAccessories As Accessories = HyDrawInsertSymb.ReadAccessory(oBlockRef)

                    'find orifice disc
                    Dim orificeDisc As String = ReadOrificeDisc(acTrans, oBlockRef, oAccessories)
                    ' Example: ComponentID "A1.3" with orifice disc "D2" becomes "A1.3&D2".
                    If Not orificeDisc.Trim = "" Then newCavity.ComponentID &= "&" & orificeDisc

                    AddAccesories(oAccessories, newValveProperty)
                    Dim oLinkedData As LinkedData
                    Dim fCollection As New Microsoft.VisualBasic.Collection
                    Dim fCADFileList As New Microsoft.VisualBasic.Collection

                    oLinkedData = HyDrawInsertSymb.ReadLinkedData(oBlockRef)
                    ReadLinkedData(oLinkedData, fCollection, fCADFileList)

                    newValveProperty.LinkedDocs = fCollection
                    newValveProperty.LinkedCADFiles = fCADFileList


                    newCavity.ComponentProperties = newValveProperty
                    If newCavity.IsFootPrint Then
                        ' Child cavities are attached before the parent is added to the manifold.
                        ' The "DH" type is assigned after AddCavity in this branch.
                        addChildCavities(oBlockRef, oComp.InternalProperties, newCavity, oConnectionConfig)
                        ObjManifold.AddCavity(newCavity)
                        newCavity.CavityType = "DH"
                    Else
                        newCavity.CavityType = "CV"
                        ' Net names are set before the cavity is added, so the manifold receives
                        ' the cavity with its connections already filled.
                        SetNetName(oBlockRef, oComp.InternalProperties, newCavity, oConnectionConfig)
                        newCavity.PortApplicationName = "CV"
                        ObjManifold.AddCavity(newCavity)

                    End If

                    ' Only the local reference is cleared. The cavity handed to ObjManifold is
                    ' still referenced there.
                    newCavity = Nothing

                    ' The ObjectId is added only after the cavity is registered. On success, index
                    ' j of ManifoldLists corresponds to component j.
                    ManifoldLists.Add(ObjId)
                Next

                ' Commit runs once, after every component succeeded. The function then returns
                ' True and skips the Catch.
                acTrans.Commit()
                addComponentCavity = True
                Exit Function

            Catch ex As System.Exception
                ' Aborting ends the transaction, and the function returns False from its first
                ' line.
                acTrans.Abort()
            End Try
        End Using
    End Function

End Class
