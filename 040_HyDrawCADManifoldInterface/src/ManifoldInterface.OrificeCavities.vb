Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Math
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD2024_Utility
Imports VestLocalization


Imports HyDrawCAD_ManifoldInterface.clsConstants
Imports Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline
Imports Exception = System.Exception
Imports Autodesk.AutoCAD.GraphicsInterface
Imports HyDrawCAD_Connections
Imports HyDrawCAD_NetList

Imports VelviNex
Imports ObvaRia
Imports HyDrawSystem

Partial Public Class ManifoldInterface

	' Combine all properties of cartridge cover into cartridge insert
	Private Function MergeProps(ByVal InsertProp As Cavity.ValveProperty, ByVal CoverProp As Cavity.ValveProperty) As Cavity.ValveProperty
           '# All properties except Ports properties are combined and separated with  | -> e.g. Insert code 20 with no accessories
           '# BOM code 1233, Cover Code 33 with a P Accessories -> Merge Code: 1233|33-P, Part Number A|B, etc...
           '# Ports properties are duplicate in CSV file. E.g. IN A , OUT B, PP AB

           ' 1. Merging the normal properties. By separating | symbol
           InsertProp.Description = InsertProp.Description & "|" & CoverProp.Description
           ' Each text field becomes "insert|cover". For example, Description "Relief Insert" and
           ' "Cover" gives "Relief Insert|Cover". An empty cover value still leaves a trailing
           ' "|".
           InsertProp.ModelCode = InsertProp.ModelCode & "|" & CoverProp.ModelCode
           InsertProp.PartNumber = InsertProp.PartNumber & "|" & CoverProp.PartNumber


           '####### Merge Linked Files, 13991031
           Dim TempDocs As Cavity.Documents
           ' The merged list is built as fresh entries copying FileName, FolderPath and
           ' Description. Insert entries come first, then cover entries, so the insert's files
           ' keep their order at the head of the list.
           Dim TempInsertCADfile As New Microsoft.VisualBasic.Collection
           ' Insert CAD Files
           For Each value In InsertProp.LinkedCADFiles
               TempDocs = New Cavity.Documents
               TempDocs.FileName = value.FileName
               TempDocs.FolderPath = value.FolderPath
               TempDocs.Description = value.Description
               TempInsertCADfile.Add(TempDocs)
           Next
           ' Cover CAD Files
           For Each value In CoverProp.LinkedCADFiles
               TempDocs = New Cavity.Documents
               TempDocs.FileName = value.FileName
               TempDocs.FolderPath = value.FolderPath
               TempDocs.Description = value.Description
               TempInsertCADfile.Add(TempDocs)
           Next

           ' Insert Symbols
           Dim TempInsertSymb As New Microsoft.VisualBasic.Collection
           ' insert objects
           For Each value In InsertProp.LinkedDocs
               TempDocs = New Cavity.Documents
               TempDocs.FileName = value.FileName
               TempDocs.FolderPath = value.FolderPath
               TempDocs.Description = value.Description
               TempInsertSymb.Add(TempDocs)
           Next
           ' cover objects
           For Each value In CoverProp.LinkedDocs
               TempDocs = New Cavity.Documents
               TempDocs.FileName = value.FileName
               TempDocs.FolderPath = value.FolderPath
               TempDocs.Description = value.Description
               TempInsertSymb.Add(TempDocs)
           Next
           ' The merged lists replace the insert's linked file lists only after both sources have
           ' been read. The returned property therefore carries the insert's and the cover's
           ' files together.
           InsertProp.LinkedCADFiles = TempInsertCADfile
           InsertProp.LinkedDocs = TempInsertSymb
           '####### End Merge Linked Files, 13991031

           Return InsertProp
       End Function

       '####### Merge Linked Files, 13991031
       Private Function IsSlipInInsertSymbol(ComponentTypeGroup As String) As Boolean
           ' Case-sensitive. Any group containing "Insert", such as "SlipinCartridgeInsert",
           ' returns True. A Nothing group fails the equality test and then throws on Contains.
           If ComponentTypeGroup = "SlipinCartridgeInsert" Or ComponentTypeGroup.Contains("Insert") Then Return True
           Return False
       End Function

       '####### Merge Linked Files, 13991031
       Private Function IsSlipInCoverSymbol(ComponentTypeGroup As String) As Boolean
           ' Same rule as the insert test: any group containing "Cover", case-sensitive, counts
           ' as a slip-in cover.
           If ComponentTypeGroup = "SlipinCartridgeCover" Or ComponentTypeGroup.Contains("Cover") Then Return True
           Return False
       End Function


       ''' <summary>
       ''' Builds one cavity of type "CV" for every item in hydSysOrifice and adds it to
       ''' ObjManifold. It sets model data, accessories, linked files and net name from the
       ''' component and from the symbol entity that its ShapeID handle points to.
       ''' </summary>
       Private Sub addOrificeCavity(ByVal oConnectionConfig As ConnectionConfig)
           ' This script is derived from read cavities script. The best way to read cavities is using this function

           '*** Reread the total cavities without DBClick
           Dim acTrans As Transaction
           ' A single transaction is used to open every symbol entity read-only. It is committed
           ' after the loop, or aborted if anything throws. Cavities already added to ObjManifold
           ' before a failure stay there.
           acTrans = acDoc.TransactionManager.StartTransaction()

           Dim CavityCount As Integer

           ' Never changed later, so every GetObjectId call below gets zero as its identifier
           ' argument.
           CavityCount = 0

           Dim ValveModelNumber As String

           Dim nObjId As ObjectId
           Dim newEntity As Entity

           Try
               '*** 2018-0426 Write orifices here
               For index As Integer = 0 To hydSysOrifice.Count - 1
                   Dim NewOrifice As New PrideLia.Cavity
                   NewOrifice.IsFootPrint = hydSysOrifice(index).InternalProperties("IsFootPrint").Value
                   NewOrifice.IsOrifice = hydSysOrifice(index).InternalProperties("IsOrifice").Value

                   NewOrifice.CavityName = hydSysOrifice(index).ModelData("CavityName").Value
                   ' Each run creates a new GUID, so cavity IDs are not stable between runs. The
                   ' footprint ID is tied to the same value.
                   NewOrifice.CavityID = Guid.NewGuid.ToString
                   NewOrifice.FootPrintID = NewOrifice.CavityID
                   If drgSettig.DisplayAssemblyID _
                       Then
                       ' The test trims the assembly ID, but the untrimmed value is what gets
                       ' joined. AssemblyID "A1" with ItemID "5" gives "A1-5" for the dash
                       ' setting and "A1.5" otherwise. A blank or whitespace AssemblyID gives
                       ' just "5".
                       If hydSysOrifice(index).Symbol.AssemblyID.Value.Trim <> "" _
                           Then
                           If drgSettig.ItemIDSeparator = Settings.EnumItemIDSeparator.kDash Then ' Carakter dash
                               NewOrifice.ComponentID = hydSysOrifice(index).Symbol.AssemblyID.Value & "-" & hydSysOrifice(index).Symbol.ItemID.Value
                           Else
                               NewOrifice.ComponentID = hydSysOrifice(index).Symbol.AssemblyID.Value & "." & hydSysOrifice(index).Symbol.ItemID.Value
                           End If
                       Else
                           NewOrifice.ComponentID = hydSysOrifice(index).Symbol.ItemID.Value
                       End If
                   Else
                       NewOrifice.ComponentID = hydSysOrifice(index).Symbol.ItemID.Value
                   End If

                   Dim ObjOrificeProp As New PrideLia.Cavity.ValveProperty
                   ' Each model data field is read in its own Try block. A NullReferenceException
                   ' from a lookup leaves only that field at its default and does not stop the
                   ' other fields or the loop. Any other exception type still reaches the outer
                   ' handler.
                   Try
                       ObjOrificeProp.ModelCode = hydSysOrifice(index).ModelData("ModelCode").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   Try
                       ObjOrificeProp.PartNumber = hydSysOrifice(index).ModelData("PartNumber").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   Try
                       ObjOrificeProp.Description = hydSysOrifice(index).ModelData("Description").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   Try
                       ObjOrificeProp.Manufacturer = hydSysOrifice(index).ModelData("Manufacturer").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   Try
                       ObjOrificeProp.Price = hydSysOrifice(index).ModelData("Price").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   Try
                       ObjOrificeProp.MaximumFlowGPM = hydSysOrifice(index).ModelData("RatedFlow").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   Try
                       ObjOrificeProp.MaximumPressurePSI = hydSysOrifice(index).ModelData("RatedPressure").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   Try
                       ObjOrificeProp.Free1 = hydSysOrifice(index).ModelData("BaseModel").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   '(13991114)
                   Try
                       ObjOrificeProp.SealKit = hydSysOrifice(index).ModelData("SealKit").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   '(13991122)
                   Try
                       ObjOrificeProp.TighteningTorqueSteel = hydSysOrifice(index).ModelData("InstallationTorqueSteel").Value
                   Catch ex As System.NullReferenceException

                   End Try
                   Try
                       ObjOrificeProp.TighteningTorqueAluminum = hydSysOrifice(index).ModelData("InstallationTorqueAluminum").Value
                   Catch ex As System.NullReferenceException

                   End Try

                   ' Unlike the fields above, this read catches every exception, so any failure
                   ' to read the coil torque is ignored.
                   Try
                       ObjOrificeProp.CoilTorque = hydSysOrifice(index).ModelData("CoilTorque").Value
                   Catch ex As Exception

                   End Try

                   ' If reading the Label throws a NullReferenceException, the symbol's item ID
                   ' is used as the label instead.
                   Try
                       ObjOrificeProp.Label = hydSysOrifice(index).ModelData("Label").Value
                   Catch ex As System.NullReferenceException
                       ObjOrificeProp.Label = hydSysOrifice(index).Symbol.ItemID.Value
                   End Try

                   ' The symbol's ShapeID is kept as text in Free15 and also converted to the
                   ' handle of the symbol entity.
                   ValveModelNumber = hydSysOrifice(index).Symbol.ShapeID


                   Try
                       ObjOrificeProp.Free15 = ValveModelNumber
                   Catch ex As System.NullReferenceException

                   End Try

                   ' CLng reads the ShapeID as a decimal number. Text that cannot convert throws,
                   ' ending the loop through the outer Catch. The false argument means a handle
                   ' that is not found is not created.
                   nObjId = acDoc.Database.GetObjectId(False, New Handle(CLng(ValveModelNumber)), CavityCount)
                   newEntity = acTrans.GetObject(nObjId, OpenMode.ForRead)


                   '******************************************************************
                   Dim ComponentTypeGroup As String
                   ' The component type group from the entity is stored in Free2. This is the
                   ' value that IsSlipInInsertSymbol and IsSlipInCoverSymbol test.
                   ComponentTypeGroup = HyDrawInsertSymb.GetComponentTypeGroup(newEntity)

                   Try
                       ObjOrificeProp.Free2 = ComponentTypeGroup
                   Catch ex As System.NullReferenceException

                   End Try

                   ' Reading all accessories
                   Dim oAccessories As HyDrawSystem.Accessories
                   ' Every accessory attached to the symbol entity becomes a Cavity.Accessory,
                   ' with its own model data and linked files, appended to the orifice's
                   ' property.
                   oAccessories = HyDrawInsertSymb.ReadAccessory(newEntity)

                   For Each Accessory As HyDrawSystem.Accessory In oAccessories

                       Dim NewAccessory As PrideLia.Cavity.Accessory
                       ' The accessory is identified by its item ID. Its model fields below are
                       ' filled with the same per-field NullReferenceException tolerance as the
                       ' orifice fields.
                       NewAccessory.AccessoryID = Accessory.ItemID.Value

                       Dim AccessoryModelData As PrideLia.Cavity.ModelData
                       AccessoryModelData = New PrideLia.Cavity.ModelData

                       Try
                           AccessoryModelData.ModelCode = Accessory.ModelData("ModelCode").Value
                       Catch ex As System.NullReferenceException

                       End Try

                       Try
                           AccessoryModelData.PartNumber = Accessory.ModelData("PartNumber").Value

                       Catch ex As System.NullReferenceException

                       End Try

                       Try
                           AccessoryModelData.Manufacturer = Accessory.ModelData("Manufacturer").Value

                       Catch ex As System.NullReferenceException

                       End Try
                       Try
                           AccessoryModelData.Description = Accessory.ModelData("Description").Value

                       Catch ex As System.NullReferenceException

                       End Try

                       Try
                           AccessoryModelData.Free1 = Accessory.ModelData("BaseModel").Value

                       Catch ex As System.NullReferenceException

                       End Try

                       Try
                           AccessoryModelData.Free2 = Accessory.ComponentType

                       Catch ex As System.NullReferenceException

                       End Try


                       Try
                           ' The single RatedFlow value is written to both the GPM and the LPM
                           ' field, with no unit conversion.
                           AccessoryModelData.MaximumFlowGPM = Accessory.ModelData("RatedFlow").Value

                       Catch ex As System.NullReferenceException

                       End Try

                       Try
                           AccessoryModelData.MaximumFlowLPM = Accessory.ModelData("RatedFlow").Value

                       Catch ex As System.NullReferenceException

                       End Try


                       Try
                           ' The single RatedPressure value is likewise written to both the BAR
                           ' and the PSI field, as read.
                           AccessoryModelData.MaximumPressureBAR = Accessory.ModelData("RatedPressure").Value

                       Catch ex As System.NullReferenceException

                       End Try
                       Try
                           AccessoryModelData.MaximumPressurePSI = Accessory.ModelData("RatedPressure").Value

                       Catch ex As System.NullReferenceException

                       End Try


                       Try
                           AccessoryModelData.Price = Accessory.ModelData("Price").Value

                       Catch ex As System.NullReferenceException

                       End Try
                       Try
                           AccessoryModelData.SealKit = Accessory.ModelData("SealKit").Value

                       Catch ex As System.NullReferenceException

                       End Try

                       Try
                           AccessoryModelData.TighteningTorqueSteel = Accessory.ModelData("InstallationTorqueSteel").Value

                       Catch ex As System.NullReferenceException

                       End Try
                       Try
                           AccessoryModelData.TighteningTorqueAluminum = Accessory.ModelData("InstallationTorqueAluminum").Value

                       Catch ex As System.NullReferenceException

                       End Try

                       ' This read catches any exception, so a missing or failing coil torque
                       ' lookup leaves the field as it was.
                       Try
                           AccessoryModelData.CoilTorque = Accessory.ModelData("CoilTorque").Value
                       Catch ex As Exception

                       End Try


                       Try
                           AccessoryModelData.Label = Accessory.ModelData("Label").Value
                       Catch ex As System.NullReferenceException

                       End Try

                       ' Reading linked Data
                       Dim TempLinkedData As LinkedData
                       TempLinkedData = Accessory.LinkedData
                       Dim TempLinkedDoc As Collection
                       TempLinkedDoc = New Collection
                       Dim TempLinkedAutoCADfile As Collection
                       TempLinkedAutoCADfile = New Collection
                       ' ReadLinkedData gets the accessory's linked data and two new, empty
                       ' collections. Whatever it leaves in them becomes the accessory's
                       ' LinkedDocs and LinkedCADFiles.
                       ReadLinkedData(TempLinkedData, TempLinkedDoc, TempLinkedAutoCADfile)
                       AccessoryModelData.LinkedDocs = TempLinkedDoc
                       AccessoryModelData.LinkedCADFiles = TempLinkedAutoCADfile


                       NewAccessory.ModelData = AccessoryModelData

                       ' The accessory is added only after its model data is complete, so each
                       ' entry carries its linked files.
                       ObjOrificeProp.AddAccessory(NewAccessory)


                   Next

                   '################## Reading linked files #####################
                   Dim HydLinkedData As LinkedData
                   ' The same two-collection pattern is used for the orifice symbol itself. Its
                   ' linked files go on the orifice property, separate from those of its
                   ' accessories.
                   HydLinkedData = HyDrawInsertSymb.ReadLinkedData(newEntity)
                   Dim LinkedDoc As Collection
                   LinkedDoc = New Collection
                   Dim LinkedAutoCADfile As Collection
                   LinkedAutoCADfile = New Collection

                   ReadLinkedData(HydLinkedData, LinkedDoc, LinkedAutoCADfile)
                   ObjOrificeProp.LinkedDocs = LinkedDoc
                   ObjOrificeProp.LinkedCADFiles = LinkedAutoCADfile
                   ' ComponentProperties is assigned only after all model data, accessories and
                   ' linked files are on ObjOrificeProp.
                   NewOrifice.ComponentProperties = ObjOrificeProp
                   '############ End Reading linked files



                   NewOrifice.CavityType = "CV"


                   ' Set the NetID for orifice cavity
                   SetNetName(newEntity, hydSysOrifice(index).InternalProperties, NewOrifice, oConnectionConfig)
                   NewOrifice.PortApplicationName = "CV"
                   ' Cavities are added in the same order as hydSysOrifice.
                   ObjManifold.AddCavity(NewOrifice)
                   NewOrifice = Nothing
               Next

               ' Committing only ends the read-only transaction, since nothing in the loop writes
               ' to the database.
               acTrans.Commit()
           Catch ex As Exception
               acTrans.Abort()
               MsgBox(ex.Message, vbOKOnly, msgBoxCaption)
           Finally
               acTrans.Dispose()
           End Try
       End Sub

       ''' <summary>
       ''' Case-insensitive substring test in the culture from oResManager. For example, "Sol.
       ''' Operated Directional Valve" or "Proportional Relief Valve" returns True, while "Check
       ''' Valve" returns False. A Nothing ComponentType throws.
       ''' </summary>
       Public Function IsSolenoidValve(ByVal ComponentType As String) As Boolean
           If ComponentType.ToLower(oResManager.GetEnCurrentCulture) _
               .Contains("Sol. Operated".ToLower(oResManager.GetEnCurrentCulture)) Then
               Return True
           ElseIf ComponentType.ToLower(oResManager.GetEnCurrentCulture) _
               .Contains("Proportional".ToLower(oResManager.GetEnCurrentCulture)) Then
               Return True
           End If
           Return False
       End Function
   End Class
