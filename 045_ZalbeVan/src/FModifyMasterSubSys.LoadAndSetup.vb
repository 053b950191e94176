Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports System.IO
Imports System.Data.OleDb
Imports System.Text
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Publishing

Partial Friend Class FModifyMasterSubSys
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends one grid row for a port; the ID cell is the one-based row index at insertion, so the
    ''' first row added gets 1. The name cells keep the loaded text in Tag while Value can be
    ''' edited, and the row Tag stores the numeric handle of the port block reference so the row can
    ''' be matched back to the entity.
    ''' </summary>
    Private Sub addNewPortToList(ByVal PortName As String, ByVal OtherName As String, ByVal PortblkRef As BlockReference)

        Dim i As Integer = DataGridViewPorts.Rows.Add()
        Me.DataGridViewPorts.Rows(i).Cells(0).Value = i + 1

        Me.DataGridViewPorts.Rows(i).Cells(1).Value = PortName
        Me.DataGridViewPorts.Rows(i).Cells(1).Tag = PortName
        Me.DataGridViewPorts.Rows(i).Cells(2).Value = OtherName
        Me.DataGridViewPorts.Rows(i).Cells(2).Tag = OtherName

        Me.DataGridViewPorts.Rows(i).Cells(6).ToolTipText = resManager.GetString("DeletePort")

        Me.DataGridViewPorts.Rows(i).Tag = PortblkRef.Handle.Value
    End Sub

    Private Sub FModifyMasterSubSys_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ReleasesMemory()
    End Sub

    ''' <summary>
    ''' Both branches close the opened drawing the same way: with no command running it is discarded
    ''' at once; otherwise two Ctrl+C cancels and a _Close command are queued on the document. Any
    ''' error is swallowed, and myInstance is cleared in every case.
    ''' </summary>
    Private Sub FModifyMasterSubSys_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Try

            If ClosedFrmGUI = True Then

                If acDoc IsNot Nothing Then
                    If acDoc.CommandInProgress = "" Then
                        acDoc.CloseAndDiscard()

                    Else
                        acDoc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                        acDoc.SendStringToExecute("_Close ", True, False, False)
                    End If
                End If

            Else
                If acDoc IsNot Nothing Then
                    If acDoc.CommandInProgress = "" Then
                        acDoc.CloseAndDiscard()

                    Else
                        acDoc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                        acDoc.SendStringToExecute("_Close ", True, False, False)
                    End If
                End If

            End If
        Catch
        End Try
        myInstance = Nothing
    End Sub

    ''' <summary>
    ''' Only asks the question and records the answer in the two ESC flags; the key is always passed
    ''' on to the base handler, whichever button is chosen.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean

        If msg.WParam.ToInt32() = &H1B Then 'ESC CODE

            Dim iResult As Short
            iResult = MsgBox(resManager.GetString("AreYouSureYouWantToClose"), MsgBoxStyle.OkCancel, msgboxCap)
            If iResult = MsgBoxResult.Ok Then
                PressedESC = True
                PressedESCANDCancel = False

            Else
                PressedESC = False
                PressedESCANDCancel = True
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function


    ''' <summary>
    ''' Scales a 96-DPI layout value by the form's horizontal DPI, so 262 at 144 DPI becomes 393;
    ''' with no form the value is returned unchanged. If an exception is thrown, the function
    ''' returns 0, the default of its Double result.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(Value As Double, CurrentForm As System.Windows.Forms.Form) As Double
        Dim sc As Double

        Try
            If CurrentForm IsNot Nothing Then

                Dim g As Graphics = CurrentForm.CreateGraphics
                sc = g.DpiX / 96.0F

                ChangeDimValueAccordingToDPI = Value * sc
                g.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If

        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Sizes the form from the saved expanded setting, opens the symbol drawing named by
    ''' mvrDwgPath, applies the solenoid naming style, then fills, sorts and prepares the port grid;
    ''' only AutoCAD runtime exceptions are caught here.
    ''' </summary>
    Private Sub FModifyMasterSubSys_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' The scaled Double is converted implicitly to the Integer these properties take.
        SplitContainer1.SplitterDistance = ChangeDimValueAccordingToDPI(262, Me)
        listProps.Height = ChangeDimValueAccordingToDPI(96, Me)

        ' Expanded shows the second panel at a width of 493; collapsed hides it at 270, both
        ' scaled for DPI.
        If My.Settings.Expanded = True Then
            butMax.Text = "<<"
            SplitContainer1.Panel2Collapsed = False
            Me.Width = ChangeDimValueAccordingToDPI(493, Me)

        Else
            butMax.Text = ">>"
            SplitContainer1.Panel2Collapsed = True
            Me.Width = ChangeDimValueAccordingToDPI(270, Me)
        End If

        msgboxCap = resManager.GetString("EditMasterSubSystem")

        ' acDoc first points at the active document only to read its window; it is replaced by the
        ' symbol drawing once that is opened below.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oWindow = acDoc.Window
        ' The second assignment overrides the first, so the form always starts in Normal state.
        Me.WindowState = oWindow.WindowState
        Me.WindowState = FormWindowState.Normal

        Try
            ' Settings are read from the document active before the symbol drawing is opened.
            oHydSettings = HyDrawCAD2024_Utility.CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)

            ' Turns off Windows Forms cross-thread checks for every control in the process.
            Control.CheckForIllegalCrossThreadCalls = False

            If File.Exists(mvrDwgPath) = False Then
                MsgBox(resManager.GetString("DrawingFileNotExistOrUsingEvalVersion"),, msgboxCap)
                acDoc = Nothing
                Me.Close()
                Exit Sub
            End If

	 
			Try


				acDocMgr = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager

				' Opening the drawing reassigns acDoc, and a zoom to extents is queued for it. If
				' Open throws, acDoc is cleared and the form closes without loading.
				acDoc = acDocMgr.Open(mvrDwgPath)
				acDoc.SendStringToExecute("_Zoom" & vbCr & "_E" & vbCr, True, False, False)

			Catch exp As Autodesk.AutoCAD.Runtime.Exception
				MsgBox(resManager.GetString("UnableToOpenDrawing"),, msgboxCap)
				acDoc = Nothing
				Me.Close()
				Exit Sub
			End Try

            ' Style 1 turns the EU solenoid label layer on and the US one off; any other value
            ' does the reverse.
            If oHydSettings.SolinoidNamingStyle = 1 Then
                ChangeSolinoidLayer("ISO_TEX_DES_EU", True)
                ChangeSolinoidLayer("ISO_TEX_DES_US", False)
            Else
                ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
                ChangeSolinoidLayer("ISO_TEX_DES_US", True)
            End If

            Readports(Application)

            If DataGridViewPorts.Rows.Count = 0 Then
                DataGridViewPorts.Enabled = False
            End If

            ' Sorting happens after every row is added, so the ID numbers reflect load order, not
            ' the sorted order.
            DataGridViewPorts.Sort(DataGridViewPorts.Columns("NewName"), ListSortDirection.Ascending)
            ' PageLoad becomes True only after the grid is filled and sorted, and before control
            ' state and display properties are set.
            PageLoad = True

            SetControlState()

            LocadDisplayProperty()

            DataGridViewPorts.ClearSelection()

        Catch exp As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(exp.Message)
        End Try

         
    End Sub

    ''' <summary>
    ''' Fills the port type column's choices with localized text; existing items are cleared first,
    ''' so repeated calls do not duplicate them.
    ''' </summary>
    Private Sub AddPortTypeDGV()

		With Me.PortType
			.Items.Clear()

            .Items.Add(resManager.GetString("Internal"))
            .Items.Add(resManager.GetString("External"))

		End With
	End Sub

    Private Sub AddApplicationTypeDGV()

        With Me.ApplicationType
            .Items.Clear()
            .Items.Add(resManager.GetString("Hydraulic"))
            .Items.Add(resManager.GetString("Pneumatic"))
            .Items.Add(resManager.GetString("Electrical"))
        End With
    End Sub

    ''' <summary>
    ''' Unlike the other two columns, these connection types are fixed English literals rather than
    ''' resource strings.
    ''' </summary>
    Private Sub AddConnectionTypeDGV()

        With Me.ConnectionType
            .Items.Clear()
            .Items.Add("Pressure")
            .Items.Add("Tank")
            .Items.Add("Pilot")
            .Items.Add("Drain")
            .Items.Add("Suction")
        End With

    End Sub
    ''' <summary>
    ''' Switches a layer on or off by exact, case-sensitive name inside a locked transaction. If no
    ''' layer has that name, one is created in yellow with a 0.25 mm lineweight and the requested
    ''' on/off state. Passing IsVisible False sets IsOff True. Any exception aborts the transaction,
    ''' so no partial change is kept.
    ''' </summary>
    Private Sub ChangeSolinoidLayer(LayerName As String, IsVisible As Boolean)

        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

        Dim acDocLock As DocumentLock = acDoc.LockDocument()
            Try

                Dim FoundLayerTrue As Boolean = False

                Dim acLyrTbl As LayerTable = acTrans.GetObject(acDoc.Database.LayerTableId,
                                                               OpenMode.ForRead)

                Dim acLyrTblRec As LayerTableRecord

                For Each LayID As ObjectId In acLyrTbl

                    acLyrTblRec = acTrans.GetObject(LayID,
                                         OpenMode.ForRead)

                    If acLyrTblRec.Name = LayerName Then
                        FoundLayerTrue = True
                        acLyrTblRec.UpgradeOpen()
                        acLyrTblRec.IsOff = Not IsVisible

                        ' Layer names are unique in a drawing, so the scan stops at the first
                        ' match.
                        Exit For

                    End If

                Next

                If FoundLayerTrue = False Then

                    acLyrTbl.UpgradeOpen()
                    acLyrTblRec = New LayerTableRecord

                    acLyrTblRec.Name = LayerName
                    acLyrTblRec.Color = Color.FromColor(System.Drawing.Color.Yellow)
                    acLyrTblRec.LineWeight = LineWeight.LineWeight025
                    acLyrTblRec.IsOff = Not IsVisible

                    acLyrTbl.Add(acLyrTblRec)
                    acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)

                End If

                acTrans.Commit()

            Catch ex As Exception

                acTrans.Abort()

            Finally
                acTrans.Dispose()
                acDocLock.Dispose()

            End Try



    End Sub

    ''' <summary>
    ''' Reopens the symbol drawing, sets port label heights and hides both solenoid layers. In model
    ''' space it erases attribute definitions and solenoid texts and takes the combined extents of
    ''' the remaining visible entities. It then renders an image sized from those extents under
    ''' temporary display settings and finally discards the drawing without saving.
    ''' </summary>
    Private Sub SaveImage()

        acDoc = acDocMgr.Open(MModifySymbol.mvrDwgPath)
        ChangePortName()
        ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
        ChangeSolinoidLayer("ISO_TEX_DES_US", False)

        Dim MinPointCoor(1) As Double
        Dim MaxPointCoor(1) As Double
        Dim acTrans As Transaction
        ' True until the first measured entity supplies the starting extents; later entities only
        ' widen them.
        Dim bFlag As Boolean = True

        acTrans = acDoc.Database.TransactionManager.StartTransaction()

        Dim acDocLock As DocumentLock = acDoc.LockDocument
            Try
                Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable

                acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                For Each objID As ObjectId In acBlkTblRec
                    Dim acEnt As Entity
                    acEnt = acTrans.GetObject(objID, OpenMode.ForRead)

                    ' AttributeDefinition derives from DBText, so it has to be tested before the
                    ' DBText branch, or attribute definitions would be handled as plain text.
                    If TypeOf acEnt Is AttributeDefinition Then

                        acEnt.UpgradeOpen()

                        acEnt.Erase()

                    ElseIf (TypeOf acEnt Is DBText) Then

						If IsSolenoidTextEntity(acEnt) = True Then
							acEnt.UpgradeOpen()
							acEnt.Erase()


						End If

					Else
						If acEnt.Visible = True Then

							Dim acExt As Extents3d = acEnt.GeometricExtents

							If bFlag = True Then
								MinPointCoor(0) = acExt.MinPoint.X
								MinPointCoor(1) = acExt.MinPoint.Y
								MaxPointCoor(0) = acExt.MaxPoint.X
								MaxPointCoor(1) = acExt.MaxPoint.Y
								bFlag = False

							Else

								If acExt.MinPoint.X <= MinPointCoor(0) Then
									MinPointCoor(0) = acExt.MinPoint.X
								End If

								If acExt.MinPoint.Y <= MinPointCoor(1) Then
									MinPointCoor(1) = acExt.MinPoint.Y
								End If

								If acExt.MaxPoint.X >= MaxPointCoor(0) Then
									MaxPointCoor(0) = acExt.MaxPoint.X
								End If

								If acExt.MaxPoint.Y >= MaxPointCoor(1) Then
									MaxPointCoor(1) = acExt.MaxPoint.Y
								End If
							End If
                        End If

                    End If

                Next

                acTrans.Commit()

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            Finally
                acDocLock.Dispose()
                acTrans.Dispose()
            End Try

		' Runs after the transaction is disposed, so it works on the already erased and measured
		' drawing, and a regen then refreshes the display.
		MModifySymbol.ChangeSymbolToNonColor(acDoc)

		acDoc.Editor.Regen()

		'To maintain the image dimension based on CSV block size.
		Dim ImageWidth As UInteger = Math.Abs((MaxPointCoor(0) - MinPointCoor(0)))
		Dim ImageHeight As UInteger = Math.Abs((MaxPointCoor(1) - MinPointCoor(1)))

		' The extents are rounded to whole units, scaled by 3.9 and clamped. For example, 50 by 20
		' gives 195 by 78, which is kept as is. For 100 by 40 the result is 390 by 156; the width
		' is capped at 256 and the height becomes 156*256/390, about 102. For 20 by 5 the result
		' is 78 by 20, which is raised to 116 by 40. With no visible entities both extents are 0,
		' which also gives 116 by 40.
		ImageWidth = ImageWidth * 3.9
		ImageHeight = ImageHeight * 3.9

		If ImageWidth > 256 Then
			ImageHeight = (ImageHeight * 256) / ImageWidth
			ImageWidth = 256
		Else
			If ImageWidth < 116 Then
				ImageWidth = 116
			End If
		End If

        If ImageHeight < 40 Then
            ImageHeight = 40
        End If

        Dim mvrBackGround As UInteger

        ' Keeps the user's model background color and switches it to white for the render; a
        ' failure at either step is ignored, and the restore below is guarded the same way.
        Try
            mvrBackGround = CType(Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor(), UInteger)
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor() = Convert.ToUInt32(ColorTranslator.ToOle(System.Drawing.Color.White))
        Catch
        End Try

        Dim lHqgem As Object
		' HQGEOM is switched off only when it is 1, while LINESMOOTHING is always set to 0; both
		' saved values are written back after CreateImage.
		lHqgem = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("HQGEOM")

		If lHqgem = 1 Then
			Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", 0)
		End If

		Dim ll As Object

		ll = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LINESMOOTHING")

        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", 0)


        CreateImage(acDoc, mvrrGIFPath, ImageWidth, ImageHeight)


        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LINESMOOTHING", ll)

        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("HQGEOM", lHqgem)
        Try
            Autodesk.AutoCAD.ApplicationServices.Application.Preferences.Display.GraphicsWinModelBackgrndColor() = mvrBackGround
        Catch

        End Try

        ' Closing without saving means the erasures, heights and layer changes made here are not
        ' written to the file by this method.
        acDoc.CloseAndDiscard()

    End Sub

    ''' <summary>
    ''' Walks the entity's XData looking for registered application names (group code 1001). It
    ''' returns True when a name contains "ID" or "Function", matched case-sensitively, and that
    ''' application has XData on the entity. An entity without XData returns False.
    ''' </summary>
    Private Function IsSolenoidTextEntity(ByVal blkEntity As DBText) As Boolean

        If blkEntity.XData IsNot Nothing Then

            For Each tpValue As TypedValue In blkEntity.XData

                If tpValue.TypeCode = 1001 Then

                    If tpValue.Value.ToString().Contains("ID") AndAlso blkEntity.GetXDataForApplication(tpValue.Value.ToString()) IsNot Nothing Then
                        Return True
                    End If

                    If tpValue.Value.ToString().Contains("Function") AndAlso blkEntity.GetXDataForApplication(tpValue.Value.ToString()) IsNot Nothing Then
                        Return True
                    End If

                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Sets the PORT_NAME attribute height to 2 on every block reference in model space whose name
    ''' is PORT, in any letter case. Nested blocks are not searched. An AutoCAD exception aborts the
    ''' transaction, leaving the heights unchanged.
    ''' </summary>
    Private Sub ChangePortName()
        Try
            Dim acDocLock As DocumentLock = acDoc.LockDocument()
                Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()

                Try
                    Dim acBlkTbl As Autodesk.AutoCAD.DatabaseServices.BlockTable

                    acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    Dim acBlkTblRec As BlockTableRecord

                    acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                                    OpenMode.ForRead)
                    For Each objID As ObjectId In acBlkTblRec

                        Dim acDBObj As DBObject

                        acDBObj = acTrans.GetObject(objID, OpenMode.ForRead)

                        If TypeOf acDBObj Is BlockReference Then

                            Dim acBlkRef As BlockReference
                            acBlkRef = acDBObj
                            If acBlkRef.Name.ToUpper = "PORT" Then

                                Dim acAttCol As Autodesk.AutoCAD.DatabaseServices.AttributeCollection

                                acAttCol = acBlkRef.AttributeCollection

                                For iCount As Integer = 0 To acAttCol.Count - 1
                                    Dim acAttRef As AttributeReference
                                    acAttRef = acTrans.GetObject(acAttCol(iCount),
                                                                 OpenMode.ForRead)

                                    If acAttRef.Tag = "PORT_NAME" Then
                                        acAttRef.UpgradeOpen()

                                        acAttRef.Height = 2
                                    End If
                                Next

                            End If
                        End If

                    Next

                    acTrans.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                Finally
                    acDocLock.Dispose()
                    acTrans.Dispose()
                End Try

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub

End Class
