Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Drawing.Imaging

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_Utility.CUtility
Imports VestLocalization.ResManager

Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports ObvaRia.SymbolProperty
Partial Friend Class FAddSymbol
	
	''' <summary>
	''' Captured once in the constructor, so every method that uses this field acts on the drawing
	''' that was active when the form was built, even if the user switches drawings later.
	''' </summary>
	Dim acDoc As Document
	''' <summary>
	''' Created on first use in UpdateHandlesInSelfXdata, not in the constructor.
	''' </summary>
	Dim oSymbolProperty As ObvaRia.SymbolProperty
	Dim oUtility As HyDrawCAD2024_Utility.CUtility
	
	Dim BasePoint As Point3d
	
	Dim mvrDrawingName As String
	Dim SubSystem As Boolean
    ''' <summary>
    ''' Object ids of the entities that UpdateHandlesInSelfXdata stamps with xdata; it must be
    ''' filled before that method runs.
    ''' </summary>
    Dim SeletedEntities() As ObjectId
    Dim acSSPrompt As PromptSelectionResult
	''' <summary>
	''' Shared by all instances, so SetResourceManager must be called before the first New; the
	''' constructor reads this field at once and would fail on Nothing.
	''' </summary>
	Shared oResManager As VestLocalization.ResManager
	Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
		oResManager = oResourceManager
	End Sub
	''' <summary>
	''' Load, SelectedIndexChanged and OK click are wired here with AddHandler, while Cancel uses a
	''' Handles clause; removing these lines silently disconnects those events.
	''' </summary>
	Public Sub New(ByVal DrawingName As String, ByVal IsSubSystems As Boolean)
		
		InitializeComponent()
		mvrDrawingName = DrawingName
        acDoc = DocumentManager.MdiActiveDocument
        oUtility = New HyDrawCAD2024_Utility.CUtility()
        SubSystem = IsSubSystems
        ' Must run after InitializeComponent, because it receives the populated Controls
        ' collection and the designer's caption.
        oResManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        AddHandler Me.Load, AddressOf FAddSymbol_Load
        AddHandler ComboSymbolType.SelectedIndexChanged, AddressOf ComboSymbolType_SelectedIndexChanged
        AddHandler cmdOk.Click, AddressOf cmdOk_Click
	End Sub

    ''' <summary>
    ''' Writes child-component xdata onto every selected entity that is either a valid symbol or a
    ''' connector, inside one transaction, so a failure on any entity aborts the changes made to all
    ''' of them.
    ''' </summary>
    Private Sub UpdateHandlesInSelfXdata()

        If oSymbolProperty Is Nothing Then
            oSymbolProperty = New ObvaRia.SymbolProperty(acDoc)
        End If


        ' The document lock is taken before the transaction starts and is released after it is
        ' disposed, which is the order AutoCAD needs for writes from a modeless context.
        Using acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim i As Integer
                For i = 0 To SeletedEntities.Length - 1

                    ' Valid symbols and connectors get the same treatment; entities that are
                    ' neither are opened and then left untouched.
                    If oSymbolProperty.IsValidSymbol(SeletedEntities(i)) Then

                        Dim acEnt As Entity
                        acEnt = CType(acTrans.GetObject(SeletedEntities(i),
                                                                                           OpenMode.ForRead),
                                                                                           Autodesk.AutoCAD.DatabaseServices.Entity)
                        ' The entity is opened for read and upgraded only for the write, then
                        ' downgraded, so it never stays write-open while the loop moves on.
                        acEnt.UpgradeOpen()
                        oSymbolProperty.AddXDataToChildComponent(acEnt)
                        acEnt.DowngradeOpen()


                    Else

                        Dim oEnt = CType(acTrans.GetObject(SeletedEntities(i),
                                                                                           OpenMode.ForRead),
                                                                                           Autodesk.AutoCAD.DatabaseServices.Entity)

                        If oSymbolProperty.IsHyDrawConnector(oEnt) Then
                            oEnt.UpgradeOpen()
                            oSymbolProperty.AddXDataToChildComponent(oEnt)
                            oEnt.DowngradeOpen()

                        End If


                    End If
                Next i

                ' Commit happens only after the whole loop; any exception, including one from an
                ' empty or unset id array, falls to Abort and nothing is kept.
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using
    End Sub
	
	''' <summary>
	''' Holds the component type as a string and starts empty.
	''' </summary>
	Dim ExistingCompType As String = String.Empty
	
	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	''' <summary>
	''' Index 0 is X and index 1 is Y; GetBoundingBox fills these and GetTextLocationForSol reads
	''' them, so the box must be computed first.
	''' </summary>
	Dim minBoundryExt(1) As Double
	Dim maxBoundryExt(1) As Double
	
    ''' <summary>
    ''' Keyed "SolenoidNID" or "SolenoidNFunction", with the attribute text as the value; filled by
    ''' ReadSolenoidIDForComponent and never cleared here.
    ''' </summary>
    Dim SolDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
    ''' <summary>
    ''' Keyed by the attribute text, not the tag, so a later solenoid ID with the same text replaces
    ''' the earlier position, while two function attributes with the same text would make Add throw.
    ''' </summary>
    Dim PositionDictionary As Dictionary(Of String, Point3d) = New Dictionary(Of String, Point3d)
    ''' <summary>
    ''' Uses the same keys as SolDictionary; each value is "H|V", for example "RIGHT|TOP", which
    ''' GetTextLocationForSol parses later.
    ''' </summary>
    Dim SolAlignmentDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
	
	''' <summary>
	''' Sorts the block's attributes into solenoid IDs and solenoid functions, recording each one's
	''' text, position and side of the block. Because Dictionary.Add throws on a repeated key,
	''' calling this twice without clearing the fields fails on the second call.
	''' </summary>
	Private Sub ReadSolenoidIDForComponent(ByVal acTrans As Transaction, ByVal blkRef As BlockReference)
		Dim IDText As String = String.Empty
		Dim SolCount As Integer = 0
		Dim SolFuncCount As Integer = 0
		Dim v_alignment, h_alignment As String
		
		Dim oAttColl As AttributeCollection = blkRef.AttributeCollection
		For Each objID As ObjectId In oAttColl
			' The alignment is reset for each attribute, so a value left over from the previous
			' attribute never carries into the next.
			h_alignment = "LEFT"
			v_alignment = "BOTTOM"
			Dim oAttRef As AttributeReference = acTrans.GetObject(objID, OpenMode.ForRead)
            ' Matching is case-insensitive and by substring, and any tag containing FUNCTION goes
            ' to the function branch even if it also contains SOLENOID.
            If oAttRef.Tag.ToUpper().Contains("SOLENOID") And Not oAttRef.Tag.ToUpper().Contains("FUNCTION") Then
				IDText = oAttRef.TextString
				SolCount = SolCount + 1
				
				' The ID counter is incremented first, so the first ID tag is stored as
				' "Solenoid1ID", the second as "Solenoid2ID", and so on.
				SolDictionary.Add("Solenoid" & SolCount & "ID", oAttRef.TextString)
				PositionDictionary(oAttRef.TextString) = oAttRef.Position
                GetTextAlignmentPosition(acTrans, blkRef, oAttRef, v_alignment, h_alignment, IDText)
				SolAlignmentDictionary.Add("Solenoid" & SolCount & "ID", h_alignment & "|" & v_alignment)
            ElseIf oAttRef.Tag.ToUpper().Contains("FUNCTION") Then
                ' The key uses the counter before it is incremented, while the placeholder uses
                ' counter + 1, so the first function is keyed "Solenoid0Function" and gets the
                ' placeholder "<Solenoid1Function>".
                Dim attTag As String = "Solenoid" & SolFuncCount & "Function"
                ' An empty function text is replaced by the placeholder, so PositionDictionary and
                ' the alignment measurement always have non-empty text to work with.
                If oAttRef.TextString Is Nothing Or oAttRef.TextString = String.Empty Then
                    IDText = "<Solenoid" & SolFuncCount + 1 & "Function>"
                Else
                    IDText = oAttRef.TextString
				End If
				SolFuncCount = SolFuncCount + 1
				
                SolDictionary.Add(attTag, IDText)
                PositionDictionary.Add(IDText, oAttRef.Position)
                GetTextAlignmentPosition(acTrans, blkRef, oAttRef, v_alignment, h_alignment, IDText)
                SolAlignmentDictionary.Add(attTag, h_alignment & "|" & v_alignment)
			End If
			
		Next
		
	End Sub
	
	''' <summary>
	''' Decides which quadrant of the parent block the text sits in by comparing the centre of the
	''' text's extents with the centre of the block's extents. For example, block X 0..20 gives a
	''' centre of 10, and text centred at 12 gives RIGHT.
	''' </summary>
	Private Sub GetTextAlignmentPosition(ByVal acTrans As Transaction, ByVal ParentShape As BlockReference, ByVal SolShape As DBText, ByRef Vertical As String, ByRef Horizontal As String, ByVal IDText As String)
		Dim xpt As Double = (ParentShape.GeometricExtents.MaxPoint.X + ParentShape.GeometricExtents.MinPoint.X) / 2
        Dim ypt As Double = (ParentShape.GeometricExtents.MaxPoint.Y + ParentShape.GeometricExtents.MinPoint.Y) / 2
        Dim mtxtx, mtxty As Double
        ' Empty text has no extents to measure, so the placeholder is written in temporarily,
        ' measured, and then blanked again. This needs acTrans to be active and lets the object be
        ' write-opened.
        If SolShape.TextString Is Nothing Or SolShape.TextString = String.Empty Then
            SolShape.UpgradeOpen()
            SolShape.TextString = IDText
            mtxtx = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
            mtxty = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2
            SolShape.TextString = String.Empty
            SolShape.DowngradeOpen()
		Else
            mtxtx = (SolShape.GeometricExtents.MaxPoint.X + SolShape.GeometricExtents.MinPoint.X) / 2
            mtxty = (SolShape.GeometricExtents.MaxPoint.Y + SolShape.GeometricExtents.MinPoint.Y) / 2
		End If
		
        ' Ties go to LEFT and BOTTOM because the comparison uses <=.
        If mtxtx <= xpt Then
            Horizontal = "LEFT"
        Else
            Horizontal = "RIGHT"
        End If
        If mtxty <= ypt Then
            Vertical = "BOTTOM"
        Else
            Vertical = "TOP"
        End If
	End Sub
	
	''' <summary>
	''' Takes the application name from the first TypedValue of the buffer, so the buffer must start
	''' with a 1001 app-name entry; an empty buffer throws before any lock is taken.
	''' </summary>
	Public Sub AddXData(ByVal acDocument As Document, ByVal EntityID As ObjectId, ByVal BufferIn As ResultBuffer)
		Dim appName As String
		
		appName = BufferIn.AsArray()(0).Value
		' The app name is registered in its own committed transaction before the xdata is
		' assigned, because AutoCAD rejects xdata that names an unregistered application.
		AddXDataApp(acDocument, appName)
		Dim docLock1 As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
		
		Try
            Dim acBlkRef As Entity = acTrans.GetObject(EntityID, OpenMode.ForWrite)
			
			' Assigning XData replaces the entity's xdata for the applications present in the
			' buffer; any exception aborts the transaction and is passed on to the caller.
			acBlkRef.XData = BufferIn
			
			acTrans.Commit()
		Catch ex As Exception
			acTrans.Abort()
			Throw
		Finally
			acTrans.Dispose()
			docLock1.Dispose()
		End Try
	End Sub
	
	''' <summary>
	''' Adds AppName to the RegApp table only when it is missing, so calling this repeatedly with
	''' the same name is harmless.
	''' </summary>
	Public Sub AddXDataApp(ByVal acDocument As Document, ByVal AppName As String)
		Dim docLock1 As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
		Dim trans1 As Transaction = acDocument.Database.TransactionManager.StartTransaction
		Try
			Dim passRegAppTbl As RegAppTable = CType(acDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
			If Not passRegAppTbl.Has(AppName) Then
				Dim passRegAppTblRec As New RegAppTableRecord()
				passRegAppTblRec.Name = AppName
				passRegAppTbl.Add(passRegAppTblRec)
				trans1.AddNewlyCreatedDBObject(passRegAppTblRec, True)
			End If
			trans1.Commit()
		Catch ex As Exception
			trans1.Abort()
		Finally
			trans1.Dispose()
			docLock1.Dispose()
		End Try
	End Sub
	
	''' <summary>
	''' Prepares an already open drawing for a preview and captures it. The drawing is changed in
	''' this order: port label heights, the description-text layer turned off, colours neutralised,
	''' then attribute definitions and solenoid texts erased. The size of the picture comes from the
	''' extents of what remains visible.
	''' </summary>
	Friend Sub SaveImage(ByVal acTempDoc As Document, ByVal GifFilepath As String)
		Dim Width As UInteger
		Dim Height As UInteger
        Dim MinPoint(1) As Double
        Dim MaxPoint(1) As Double
        ChangePortName(acTempDoc)
        ChangeSolinoidLayer(acTempDoc)
        MModifySymbol.ChangeSymbolToNonColor(acTempDoc)
		
		Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
		' Here the transaction is started before the lock is taken, which is the reverse of the
		' order in UpdateHandlesInSelfXdata.
		Dim docLock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
		Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
		Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
		
		Dim MarkEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
		Try
			Dim Newbound As Boolean = True
			With MarkEnumerator
				While .MoveNext
					
					Dim acEntity As Entity = CType(acTrans.GetObject(.Current, OpenMode.ForRead), Entity)
					' AttributeDefinition derives from DBText, so it must be tested first or
					' attribute definitions would fall into the solenoid-text branch.
					If TypeOf acEntity Is AttributeDefinition Then
						acEntity.UpgradeOpen()
						acEntity.Erase()
					ElseIf TypeOf acEntity Is DBText Then
						' Only DBText that carries solenoid ID or function xdata is erased; other
						' plain text is neither erased nor counted in the extents.
						If IsSolenoidTextEntity(acEntity) Then
							acEntity.UpgradeOpen()
							acEntity.Erase()
						End If
					ElseIf acEntity.Visible = True Then
						Dim OuterVpExtents As Extents3d = acEntity.GeometricExtents
						
						' The first visible entity seeds the box and later entities only widen it.
						' If nothing visible is found, all bounds stay 0 and the size clamps below
						' give 116 x 40.
						If Newbound = True Then
							MinPoint(0) = OuterVpExtents.MinPoint.X
							MinPoint(1) = OuterVpExtents.MinPoint.Y
							MaxPoint(0) = OuterVpExtents.MaxPoint.X
							MaxPoint(1) = OuterVpExtents.MaxPoint.Y
							Newbound = False
						Else
							If OuterVpExtents.MinPoint.X <= MinPoint(0) Then
								MinPoint(0) = OuterVpExtents.MinPoint.X
							End If
							If OuterVpExtents.MinPoint.Y <= MinPoint(1) Then
								MinPoint(1) = OuterVpExtents.MinPoint.Y
							End If
							If OuterVpExtents.MaxPoint.X >= MaxPoint(0) Then
								MaxPoint(0) = OuterVpExtents.MaxPoint.X
							End If
							If OuterVpExtents.MaxPoint.Y >= MaxPoint(1) Then
								MaxPoint(1) = OuterVpExtents.MaxPoint.Y
							End If
						End If
					End If
				End While
			End With
			
			acTrans.Commit()
		Catch ex As System.Exception
			acTrans.Abort()
		Finally
			docLock.Dispose()
			acTrans.Dispose()
		End Try
		' Regen after the commit so that the erasures and layer changes show in the view that gets
		' captured.
		acTempDoc.Editor.Regen()
		'set drawing region
		Width = (Math.Abs(MaxPoint(0) - MinPoint(0)))
		Height = (Math.Abs(MaxPoint(1) - MinPoint(1)))
		
		' Worked example: extents of 50 x 20 give 195 x 78, which lies within the limits and is
		' kept as it is.
		Width = Width * 3.9
		Height = Height * 3.9
		
		' Height is multiplied by 256/Width before Width is capped. For example, 390 x 78 becomes
		' 78*256/390 ≈ 51.2, rounded to 51, giving 256 x 51. Widths below 116 are raised to 116
		' and heights below 40 to 40.
		If Width > 256 Then
			Height = Height * 256 / Width
			Width = 256
		ElseIf Width < 116 Then 
			Width = 116
		End If
		If Height < 40 Then 
			Height = 40
		End If
		
		Dim oldColor As UInteger
		Try
			' The model background is switched to white for the capture; if the preference cannot
			' be read or set, the error is ignored and the capture still runs.
			oldColor = Application.Preferences.Display.GraphicsWinModelBackgrndColor
			Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(ColorTranslator.ToOle(Color.White))
		Catch
		End Try
		
		Dim oldHQGEOM As Object
		oldHQGEOM = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("HQGEOM")
		' HQGEOM is changed only when it is 1, but it is always written back afterwards with its
		' saved value.
		If oldHQGEOM = 1 Then
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", 0)
		End If
		' change this value to 0 before capture image to improve quallity
		Dim oldLINESMOOTHING As Object
		oldLINESMOOTHING = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)
		' The rendering settings above must be in place before this call and are restored right
		' after it, so the user's display settings change only for the duration of the capture.
		MModifySymbol.CaptureImage(acTempDoc, GifFilepath, (Width), (Height))
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", oldLINESMOOTHING)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", oldHQGEOM)
		
		Try
			Application.Preferences.Display.GraphicsWinModelBackgrndColor = oldColor
		Catch
		End Try
	End Sub
	
	''' <summary>
	''' Sets the height of every PORT_NAME attribute to 2 on model-space blocks named PORT, matching
	''' the name case-insensitively, in the form's own drawing. Any failure, including one when
	''' taking the lock, is swallowed.
	''' </summary>
	Private Sub ChangePortName()
		Try
			
			Dim docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
			Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
			
			Try
				Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable
				acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
				
				Dim acBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
				acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
				Dim BlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
				Dim objentity As DBObject
				With BlkTblRecEnum
					While .MoveNext
						objentity = acTrans.GetObject(.Current, OpenMode.ForRead)
						If TypeOf objentity Is BlockReference Then
							Dim blkRef As BlockReference = CType(objentity, BlockReference)
							
							If blkRef.Name.ToUpper = "PORT" Then
								
								Dim oAttColl As AttributeCollection = blkRef.AttributeCollection
								For intCount As Integer = 0 To oAttColl.Count - 1
									Dim acAttRef As AttributeReference = acTrans.GetObject(oAttColl(intCount), OpenMode.ForRead)
									If acAttRef.Tag = "PORT_NAME" Then
										acAttRef.UpgradeOpen()
										acAttRef.Height = 2
									End If
									
									
								Next
							End If
							
							
						End If
					End While
				End With
				acTrans.Commit()
			Catch ex As System.Exception
				acTrans.Abort()
			Finally
				docLock.Dispose()
				acTrans.Dispose()
			End Try
		Catch ex As System.Exception 
			
		End Try
		
	End Sub
	
	''' <summary>
	''' Switches the named layer on or off, and creates it yellow with a 0.25 mm lineweight when it
	''' does not exist. The name match is exact and case-sensitive.
	''' </summary>
	Private Sub ChangeSolinoidLayer(ByVal LayerName As String, ByVal IsVisible As Boolean)
		Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
		Dim docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
		
		Try
			Dim layerDef As LayerTableRecord
			Dim layerTable As LayerTable
			layerTable = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
			Dim found As Boolean = False
			For Each id As ObjectId In layerTable
				layerDef = acTrans.GetObject(id, OpenMode.ForRead)
				If layerDef.Name = LayerName Then
					found = True
					layerDef.UpgradeOpen()
					' IsOff is the inverse of IsVisible, so passing True turns the layer on.
					layerDef.IsOff = Not IsVisible
					Exit For
				End If
			Next
			
			
			If Not found Then
				' The layer table is opened for read and upgraded only when a new record has to be
				' added.
				layerTable.UpgradeOpen()
                layerDef = New LayerTableRecord()
                layerDef.Name = LayerName
                layerDef.Color = Autodesk.AutoCAD.Colors.Color.FromColor(Color.Yellow)
				layerDef.LineWeight = LineWeight.LineWeight025
				layerDef.IsOff = Not IsVisible
				layerTable.Add(layerDef)
				acTrans.AddNewlyCreatedDBObject(layerDef, True)
			End If
			acTrans.Commit()
		Catch ex As Exception
			acTrans.Abort()
		Finally
			acTrans.Dispose()
			docLock.Dispose()
		End Try
	End Sub
	
	''' <summary>
	''' Returns True when any registered application in the xdata has a name containing "ID" or
	''' "Function" and the entity really holds xdata for that application. The match is a
	''' case-sensitive substring, so an application named "Solenoid1ID" counts.
	''' </summary>
	Private Function IsSolenoidTextEntity(ByVal blkEntity As DBText) As Boolean
        If Not blkEntity.XData Is Nothing Then
            For Each oTypeValue As TypedValue In blkEntity.XData

                ' Code 1001 marks an application name within xdata; the values that follow belong
                ' to that application.
                If CInt(oTypeValue.TypeCode) = 1001 Then

                    If oTypeValue.Value.ToString().Contains("ID") AndAlso Not blkEntity.GetXDataForApplication(oTypeValue.Value.ToString()) Is Nothing Then
                        Return True
                    ElseIf oTypeValue.Value.ToString().Contains("Function") AndAlso Not blkEntity.GetXDataForApplication(oTypeValue.Value.ToString()) Is Nothing Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
	End Function
	
	''' <summary>
	''' Turns off the description-text layers before the capture; when both layers exist, both of
	''' them are turned off.
	''' </summary>
	Private Sub ChangeSolinoidLayer(ByVal acTempDoc As Document)
		Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
		Dim docLock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
		
		Try
			Dim layerTable As LayerTable = acTrans.GetObject(acTempDoc.Database.LayerTableId, OpenMode.ForRead)
			Dim layerDef As LayerTableRecord
			For Each id As ObjectId In layerTable
				layerDef = acTrans.GetObject(id, OpenMode.ForRead)
				If layerDef.Name = "ISO_TEX_DES_EU" Or layerDef.Name = "ISO_TEX_DES_US" Then
                    layerDef.UpgradeOpen()
                    layerDef.IsOff = True
                End If
			Next
			
			acTrans.Commit()
		Catch ex As Exception
			acTrans.Abort()
		Finally
			acTrans.Dispose()
			docLock.Dispose()
		End Try
	End Sub
	
	''' <summary>
	''' This counterpart has no Exit For, so it turns both description layers back on when both
	''' exist.
	''' </summary>
	Private Sub ChangeSolinoidLayerOn(ByVal acTempDoc As Document)
		Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
		Dim docLock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
		
		Try
			Dim layerTable As LayerTable = acTrans.GetObject(acTempDoc.Database.LayerTableId, OpenMode.ForRead)
			Dim layerDef As LayerTableRecord
			For Each id As ObjectId In layerTable
				layerDef = acTrans.GetObject(id, OpenMode.ForRead)
				If layerDef.Name = "ISO_TEX_DES_EU" Or layerDef.Name = "ISO_TEX_DES_US" Then
                    layerDef.UpgradeOpen()
                    layerDef.IsOff = False
                End If
			Next
			
			acTrans.Commit()
		Catch ex As Exception
			acTrans.Abort()
		Finally
			acTrans.Dispose()
			docLock.Dispose()
		End Try
	End Sub
	
	''' <summary>
	''' Same port-label change as the parameterless ChangePortName, but on the given drawing, with
	''' the lock taken before the transaction; here a failure aborts without an outer Catch.
	''' </summary>
	Private Sub ChangePortName(ByVal acTemp As Document)
		Dim docLock As DocumentLock = acTemp.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
		Dim acTrans As Transaction = acTemp.Database.TransactionManager.StartTransaction()
		Try
            Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable
			acBlkTbl = acTrans.GetObject(acTemp.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
			acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
			Dim BlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
			With BlkTblRecEnum
				While .MoveNext
					
					Dim acEntity As DBObject = acTrans.GetObject(.Current, OpenMode.ForRead)
					If TypeOf acEntity Is BlockReference Then
						Dim blkRef As BlockReference = CType(acEntity, BlockReference)
						
						If blkRef.Name.ToUpper = "PORT" Then
							
							Dim oAttColl As AttributeCollection = blkRef.AttributeCollection
							For intCount As Integer = 0 To oAttColl.Count - 1
								Dim acAttRef As AttributeReference = acTrans.GetObject(oAttColl(intCount), OpenMode.ForRead)
								If acAttRef.Tag = "PORT_NAME" Then
									acAttRef.UpgradeOpen()
									acAttRef.Height = 2
								End If
								
								
							Next
						End If
						
						
					End If
				End While
			End With
			acTrans.Commit()
		Catch ex As System.Exception
			acTrans.Abort()
		Finally
			docLock.Dispose()
			acTrans.Dispose()
		End Try
	End Sub
	
	''' <summary>
	''' Erases every attribute definition in the block definition behind BlkRef, so every reference
	''' to that definition is affected. It uses the caller's transaction, which has to be committed
	''' for the erasures to persist.
	''' </summary>
	Private Sub DeleteDisplayText(ByVal acTrans As Transaction, ByRef BlkRef As BlockReference)
        Dim BlkTableRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = acTrans.GetObject(BlkRef.BlockTableRecord, OpenMode.ForWrite)
		Dim enumBlkTableRec As BlockTableRecordEnumerator
		enumBlkTableRec = BlkTableRec.GetEnumerator
		
		While enumBlkTableRec.MoveNext
			Dim acEntity As DBObject = acTrans.GetObject(enumBlkTableRec.Current, OpenMode.ForWrite)
            If TypeOf acEntity Is AttributeDefinition Then
                acEntity.Erase()
            End If
		End While
	End Sub
	
	''' <summary>
	''' Opens the DWG file, erases attribute definitions, measures the visible extents and computes
	''' the same preview size as the other overload. Unlike that overload, it neutralises colours
	''' after measuring and does not erase solenoid text.
	''' </summary>
	Private Sub SaveImage(ByVal GifFilepath As String, ByVal DWgFile As String)
		Dim Width, Height As UInteger
        Dim acTempDoc As Document
        acTempDoc = MModifySymbol.acDocMgr.Open(DWgFile)
		Dim MinPoint(1) As Double
		Dim MaxPoint(1) As Double
		
		Dim acTrans As Transaction = acTempDoc.Database.TransactionManager.StartTransaction()
		Dim docLock As DocumentLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
		Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
		Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
		
		Dim MarkEnumerator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
		Try
			Dim Newbound As Boolean = True
			With MarkEnumerator
				While .MoveNext
					
					Dim acEntity As Entity = CType(acTrans.GetObject(.Current, OpenMode.ForRead), Entity)
					If TypeOf acEntity Is AttributeDefinition Then
						acEntity.UpgradeOpen()
						acEntity.Erase()
					ElseIf acEntity.Visible = True Then
						Dim OuterVpExtents As Extents3d = acEntity.GeometricExtents
						
						If Newbound = True Then
							MinPoint(0) = OuterVpExtents.MinPoint.X
							MinPoint(1) = OuterVpExtents.MinPoint.Y
							MaxPoint(0) = OuterVpExtents.MaxPoint.X
							MaxPoint(1) = OuterVpExtents.MaxPoint.Y
							Newbound = False
						Else
							If OuterVpExtents.MinPoint.X <= MinPoint(0) Then
								MinPoint(0) = OuterVpExtents.MinPoint.X
							End If
							If OuterVpExtents.MinPoint.Y <= MinPoint(1) Then
								MinPoint(1) = OuterVpExtents.MinPoint.Y
							End If
							If OuterVpExtents.MaxPoint.X >= MaxPoint(0) Then
								MaxPoint(0) = OuterVpExtents.MaxPoint.X
							End If
							If OuterVpExtents.MaxPoint.Y >= MaxPoint(1) Then
								MaxPoint(1) = OuterVpExtents.MaxPoint.Y
							End If
						End If
					End If
				End While
			End With
			
			acTrans.Commit()
		Catch ex As System.Exception
			acTrans.Abort()
		Finally
			docLock.Dispose()
			acTrans.Dispose()
		End Try
		MModifySymbol.ChangeSymbolToNonColor(acTempDoc)
		'set drawing region
		Width = (Math.Abs(MaxPoint(0) - MinPoint(0)))
		Height = (Math.Abs(MaxPoint(1) - MinPoint(1)))
		
		Width = Width * 3.9
		Height = Height * 3.9
		
		If Width > 256 Then
			' Uses the same size rules as the other SaveImage; see the worked numbers there.
			Height = Height * 256 / Width
			Width = 256
		ElseIf Width < 116 Then 
			Width = 116
		End If
		If Height < 40 Then 
			Height = 40
		End If
		
		Dim oldColor As UInteger
		Try
			oldColor = Application.Preferences.Display.GraphicsWinModelBackgrndColor
			Application.Preferences.Display.GraphicsWinModelBackgrndColor = Convert.ToUInt32(ColorTranslator.ToOle(Color.White))
		Catch
		End Try
		
		Dim oldHQGEOM As Object
		oldHQGEOM = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("HQGEOM")
		If oldHQGEOM = 1 Then
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", 0)
		End If
		' change this value to 0 before capture image to improve quallity
		Dim oldLINESMOOTHING As Object
		oldLINESMOOTHING = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)
		MModifySymbol.CaptureImage(acTempDoc, GifFilepath, (Width), (Height))
        ' LINESMOOTHING and HQGEOM are set back to their saved values right after the capture.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", oldLINESMOOTHING)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", oldHQGEOM)
		
		Try
			Application.Preferences.Display.GraphicsWinModelBackgrndColor = oldColor
		Catch
		End Try
		' CloseAndDiscard drops every change made here, so the erased attribute definitions never
		' reach the file on disk.
		acTempDoc.CloseAndDiscard()
	End Sub
	
	''' <summary>
	''' Brings in the ItemID drawing from the symbol library as a block, renames that block to
	''' "ItemID", inserts it at Point and explodes it into model space. Only the exploded entities
	''' remain; the reference is erased, while the block definition stays in the drawing.
	''' </summary>
	Private Function InsertItemID(ByVal acTrans As Transaction, ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal Point As Point3d) As Boolean
		Dim ItemFilePath As String = (New HyDrawCAD2024_Utility.CUtility).SymbolLibraryPath & "\Miscellaneous Symbols\dwg\ItemID.dwg"
		' A missing library file shows a localized message and returns False before anything is
		' changed.
		If Not File.Exists(ItemFilePath) Then
			MsgBox(oResManager.GetString("ItemIDNotExistInLibrary"), MsgBoxStyle.OkOnly, Text)
			Return False
		End If
		Try
			
			Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
			Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
			Dim ItemBlkID As New ObjectId
			' The side database is opened without a document and disposed at the end of the Using
			' block; Insert copies its contents into the target database.
			Using acDb As New Autodesk.AutoCAD.DatabaseServices.Database(False, True)
                acDb.ReadDwgFile(ItemFilePath, FileShare.Read, True, "")
				ItemBlkID = acDoc.Database.Insert(String.Empty, acDb, True)
				
				'change the block name to "ItemID"
				Dim acBlkDef As BlockTableRecord = acTrans.GetObject(ItemBlkID, OpenMode.ForWrite)
				acBlkDef.Name = "ItemID"
				acBlkDef.Dispose()
			End Using
			
			Dim acBlkRef As New BlockReference(Point, ItemBlkID)
			acBlkTblRec.AppendEntity(acBlkRef)
			acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
			' ExplodeToOwnerSpace adds the pieces to model space, and only after that is the
			' temporary reference erased.
			acBlkRef.ExplodeToOwnerSpace()
			
			acBlkRef.Erase()
			acBlkTblRec.DowngradeOpen()
			' Changes become permanent only when the caller commits acTrans; any exception here is
			' swallowed and the function returns False.
			Return True
		Catch ex As Exception
			
		End Try
		Return False
	End Function
	
	''' <summary>
	''' Returns True only when every step completes; any exception is swallowed and the function
	''' returns False, with the caller's transaction left for the caller to commit or abort.
	''' </summary>
	Private Function InsertSolenoid(ByVal acTrans As Transaction, ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal Propvalue As String, ByVal oTag As String) As Boolean
		Try
			Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
			Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
			Dim ItemBlkID As New ObjectId
			
			Dim Adef As New AttributeDefinition With {.Tag = oTag}
			Adef.Visible = True
			Adef.TextString = Propvalue
			Adef.Position = New Point3d
			Adef.Height = 5
			Adef.Preset = False
			
			Dim acBlkDef As New BlockTableRecord()
			acBlkDef.Name = "*U"
			acBlkTbl.UpgradeOpen()
			ItemBlkID = acBlkTbl.Add(acBlkDef)
			acTrans.AddNewlyCreatedDBObject(acBlkDef, True)
			acBlkDef.AppendEntity(Adef)
			acTrans.AddNewlyCreatedDBObject(Adef, True)
			
			Dim acBlkRef As New BlockReference(New Point3d, ItemBlkID)
			acBlkTblRec.AppendEntity(acBlkRef)
			acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
			acBlkRef.ExplodeToOwnerSpace()
			acBlkRef.Erase()
			acBlkTblRec.DowngradeOpen()
			
			
			Return True
		Catch ex As Exception
			
		End Try
		Return False
	End Function
	
	''' <summary>
	''' Fills the minBoundryExt and maxBoundryExt fields with the union of the extents of visible
	''' model-space entities. If the drawing has no visible entity, the fields keep their previous
	''' values.
	''' </summary>
	Private Sub GetBoundingBox(ByVal acDoc As Document)
		Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
		Dim docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
		Try
			Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
			
            Dim acEntity As Entity
			Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
			Dim BlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
			Dim Newbound As Boolean = True
			With BlkTblRecEnum
				
				While .MoveNext
					acEntity = acTrans.GetObject(.Current, OpenMode.ForRead)
					
					If acEntity.Visible = True Then
						Dim OuterVpExtents As Extents3d = acEntity.GeometricExtents
						
						If Newbound = True Then
							minBoundryExt(0) = OuterVpExtents.MinPoint.X
							minBoundryExt(1) = OuterVpExtents.MinPoint.Y
							maxBoundryExt(0) = OuterVpExtents.MaxPoint.X
							maxBoundryExt(1) = OuterVpExtents.MaxPoint.Y
							Newbound = False
						Else
							If OuterVpExtents.MinPoint.X <= minBoundryExt(0) Then
								minBoundryExt(0) = OuterVpExtents.MinPoint.X
							End If
							If OuterVpExtents.MinPoint.Y <= minBoundryExt(1) Then
								minBoundryExt(1) = OuterVpExtents.MinPoint.Y
							End If
							If OuterVpExtents.MaxPoint.X >= maxBoundryExt(0) Then
								maxBoundryExt(0) = OuterVpExtents.MaxPoint.X
							End If
							If OuterVpExtents.MaxPoint.Y >= maxBoundryExt(1) Then
								maxBoundryExt(1) = OuterVpExtents.MaxPoint.Y
							End If
						End If
					End If
				End While
			End With
			acTrans.Commit()
		Catch ex As System.Exception
			acTrans.Abort()
		Finally
			docLock.Dispose()
			acTrans.Dispose()
		End Try
	End Sub
	
	''' <summary>
	''' Adds a new text in colour index 2 with height 2.5 at the given point, tagged with xdata
	''' under the application name oTag. IsSolenoidTextEntity later recognises that xdata when oTag
	''' contains "ID" or "Function", so SaveImage erases these texts before the capture.
	''' </summary>
	Private Function AddOrUpdateSolenoidID(ByVal acTempDoc As Document, ByVal oTag As String, ByVal Propvalue As String, ByVal show As Boolean, ByVal PosS1S2F1F2 As Point3d)
        Dim docLock As DocumentLock
        Dim acTrans As Transaction
        Dim oText As DBText = Nothing
        Dim RBuffer As ResultBuffer
		Dim oTextHeight As Double = 2.5
        Try
            docLock = acTempDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            acTrans = acTempDoc.Database.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord
			
            Try
                oText = New DBText
                oText.SetDatabaseDefaults()
                oText.Height = oTextHeight
                oText.Rotation = 0
                oText.TextString = Propvalue
                oText.ColorIndex = 2
                oText.Position = PosS1S2F1F2
                RBuffer = New ResultBuffer()
                RBuffer.Add(New TypedValue(1001, oTag))
                RBuffer.Add(New TypedValue(1000, "a"))
                RBuffer.Add(New TypedValue(1000, "b"))
                ' The show flag is stored under code 1071, which follows the two placeholder
                ' strings in the xdata.
                RBuffer.Add(New TypedValue(1071, show))
                acBlkTbl = acTrans.GetObject(acTempDoc.Database.BlockTableId, OpenMode.ForRead)
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim BlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator
                Dim passRegAppTbl As RegAppTable = CType(acTempDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
                ' The app name is registered in the same transaction, before the xdata is
                ' assigned, so the assignment is accepted.
                If Not passRegAppTbl.Has(oTag) Then
                    Dim passRegAppTblRec As New RegAppTableRecord
                    passRegAppTblRec.Name = oTag
                    passRegAppTbl.Add(passRegAppTblRec)
                    acTrans.AddNewlyCreatedDBObject(passRegAppTblRec, True)
                End If
                oText.XData = RBuffer
                acBlkTblRec.AppendEntity(oText)
                acTrans.AddNewlyCreatedDBObject(oText, True)
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            Finally
                ' The screen is refreshed in Finally, so it runs whether the insert committed or
                ' aborted.
                acTempDoc.Editor.UpdateScreen()
                acTrans.Dispose()
            End Try
        Catch ex As Exception
        Finally
            ' The lock is disposed in the outer Finally, so it is released even if starting the
            ' transaction fails.
            If docLock IsNot Nothing Then
                docLock.Dispose()
            End If

        End Try
	End Function

    ''' <summary>
    ''' Turns an "H|V" string from SolAlignmentDictionary into a corner of the bounding box. For
    ''' example, "RIGHT|TOP" with a box of (0,0)-(40,30) gives (40,30).
    ''' </summary>
    Private Sub GetTextLocationForSol(ByVal TextAlignmentPosition As String, ByRef xpt As Double, ByRef ypt As Double)
		
		' Nothing or a blank string defaults to the bottom-left corner.
		If TextAlignmentPosition Is Nothing Then
			TextAlignmentPosition = "LEFT|BOTTOM"
        ElseIf TextAlignmentPosition.Trim = String.Empty Then
			TextAlignmentPosition = "LEFT|BOTTOM"
		End If
		
		' When neither keyword is present for an axis, xpt or ypt keeps the value the caller
		' passed in, because the parameters are ByRef.
		If TextAlignmentPosition.Contains("LEFT") Then
			xpt = minBoundryExt(0)
        ElseIf TextAlignmentPosition.Contains("RIGHT") Then
			xpt = maxBoundryExt(0)
		End If
		
		If TextAlignmentPosition.Contains("TOP") Then
			ypt = maxBoundryExt(1)
        ElseIf TextAlignmentPosition.Contains("BOTTOM") Then
			ypt = minBoundryExt(1)
		End If
	End Sub

    ''' <summary>
    ''' The form is repositioned on Shown, after it is first displayed, rather than on Load.
    ''' </summary>
    Private Sub FAddSymbol_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
