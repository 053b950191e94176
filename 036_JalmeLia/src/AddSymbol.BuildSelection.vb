Imports System.Text
Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices

Imports ObvaRia
Partial Public Class AddSymbol
    Inherits System.Windows.Forms.Form

    Public Sub AddValidSubsystem(ByVal IsBuildMode As Boolean)
        oActiveDocument = Application.DocumentManager.MdiActiveDocument

        Dim oApplicationType As String = ""
        Dim AcadEntity As ObjectId
        Dim bIsValidSubsystem As Boolean = False

        If IsBuildMode = False Then
            ' Marks the document in its UserData the first time so the flag is added once and a
            ' second Add on the same key is avoided.
            If oActiveDocument.UserData.ContainsKey("PrevDoc") = False Then
                oActiveDocument.UserData.Add("PrevDoc", True)
            End If
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()

            Dim oPromptSelectionOptions As New PromptSelectionOptions()
            oPromptSelectionOptions.MessageForAdding = resManager.GetString("SelectSymbolToAdd") 'Select Symbol to add
            oPromptSelectionOptions.AllowDuplicates = False
            oPromptSelectionOptions.SingleOnly = False

            Dim sSLResult As PromptSelectionResult = oActiveDocument.Editor.GetSelection(oPromptSelectionOptions)
            ' Any status other than OK, such as a cancelled prompt, ends the method before
            ' validation.
            If sSLResult.Status = PromptStatus.OK Then
                SelectedEntities = sSLResult.Value.GetObjectIds()
                ' Re-selects the picked ids so they stay highlighted, then refreshes the view.
                oActiveDocument.Editor.SetImpliedSelection(SelectedEntities)
                oActiveDocument.Editor.UpdateScreen()
                oActiveDocument.Editor.Regen()
            Else
                Exit Sub
            End If
        Else
            ' Build mode takes the whole drawing instead of prompting, and also receives the
            ' application type through the ByRef argument.
            If Not SelectAllEntitesForBuild(oApplicationType) Then Exit Sub
        End If

        AcadEntity = New ObjectId
        If SelectedEntities IsNot Nothing Then
            For Each id As ObjectId In SelectedEntities
                ' The last valid id wins, so with several valid subsystems AcadEntity is the final
                ' one in selection order.
                If oSymbolProperty.IsValidSubSystem(id) Then
                    AcadEntity = id
                    bIsValidSubsystem = True
                    ValidSymbolCount += 1
                End If
            Next
        End If

        ' More than one valid subsystem counts as invalid, so only a single unambiguous subsystem
        ' is added directly.
        If ValidSymbolCount > 1 Then
            bIsValidSubsystem = False
        End If

        If IsBuildMode = False Then

            If bIsValidSubsystem = True Then
                Dim ApplicationType As String
                ApplicationType = oSymbolProperty.GetApplicationType(oActiveDocument, AcadEntity)
                ComponentType = oSymbolProperty.GetComponentType(AcadEntity)

                AddSubSystem(False, True, ApplicationType, AcadEntity)
            Else
                ' With no single valid subsystem, the form is shown for the user to continue
                ' manually.
                Application.ShowModelessDialog(Me)
            End If
        Else
            AddSubSystem(True, False, oApplicationType, Nothing)
        End If

    End Sub

    Private Function SelectAllEntitesForBuild(ByRef ApplicationType As String) As Boolean
        oActiveDocument = Application.DocumentManager.MdiActiveDocument
        Dim ids() As ObjectId = Nothing
        Try
            ' Clears any implied selection first. A failure here aborts the build with False.
            oActiveDocument.Editor.SetImpliedSelection(ids)
        Catch e As System.Exception
            Return False
        End Try

        Dim optss As New PromptSelectionOptions()
        optss.MessageForAdding = resManager.GetString("SelectSymbolToAdd") 'Select Symbol to add
        optss.AllowDuplicates = False
        optss.SingleOnly = False
        Dim rs As PromptSelectionResult = oActiveDocument.Editor.SelectAll()

        ' Runs before the select-all status is checked, so the types are looked up even when the
        ' drawing turns out to be empty.
        GetApplicationAndComponentType(ApplicationType, ComponentType, resManager)

        If rs.Status = PromptStatus.OK Then
            SelectedEntities = rs.Value.GetObjectIds()
            oActiveDocument.Editor.SetImpliedSelection(SelectedEntities)
            oActiveDocument.Editor.UpdateScreen()
            oActiveDocument.Editor.Regen()
        Else
            ' SelectAll fails on a drawing with no entities, which is reported to the user as a
            ' build error.
            MsgBox(resManager.GetString("NoEntitiesArePresentInTheDrawing"), MsgBoxStyle.Exclamation, resManager.GetString("BuildSymbol"))
            Return False
        End If

        Return True

    End Function

    Public Sub AddToLibrary(ByVal oLibraryType As String)
        ' Matching is case-insensitive, and any other library type does nothing.
        If oLibraryType.ToUpperInvariant.Equals("COMPONENT") Then
            AddValidSymbol(True)
        ElseIf oLibraryType.ToUpperInvariant.Equals("SUBSYSTEM") Then
            AddValidSubsystem(True)
        ElseIf oLibraryType.ToUpperInvariant.Equals("PORT") Then
            AddPort(True)
        End If
    End Sub


    Private Function GetBasePointFromBlockRef(ByVal objid As ObjectId) As Point3d
        Dim tempPoint As Point3d = New Point3d()
        Using ts As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                ' If the id is not a block reference the cast throws, the transaction is aborted
                ' and the origin (0,0,0) is returned.
                Dim blockRef As BlockReference = DirectCast(ts.GetObject(objid, OpenMode.ForRead), BlockReference)
                tempPoint = blockRef.Position
                ts.Commit()
            Catch ex As System.Exception
                ts.Abort()
            End Try
        End Using

        Return tempPoint
    End Function

    Private Function RouteToNearestGrid(ByVal tempPoint As Point3d) As Point3d

        Dim gridSpacing As Point2d = New Point2d(2, 2)

        ' Point2d is a structure, so Nothing compares as (0,0).
        If gridSpacing.Equals(Nothing) Then Return tempPoint
        Dim GridSpacingWidth As Double = gridSpacing.X
        Dim GridSpacingHeight As Double = gridSpacing.Y

        ' A coordinate within 0.01 of a grid line on either side counts as on the grid. Only when
        ' both X and Y pass is the point returned unchanged, keeping its Z.
        If ((Math.Abs(tempPoint.X Mod GridSpacingWidth) < 0.01) Or (Math.Abs(tempPoint.X Mod GridSpacingWidth) >= GridSpacingWidth - 0.01)) And
           ((Math.Abs(tempPoint.Y Mod GridSpacingHeight) < 0.01) Or (Math.Abs(tempPoint.Y Mod GridSpacingHeight) >= GridSpacingHeight - 0.01)) Then

            Return tempPoint
        Else
            ' Rounding to 3 decimals before Ceiling and Floor keeps tiny float noise from pushing
            ' a value into the next cell. The snapped point always has Z = 0.
            Dim listGridPnts As New Point3dCollection  '' 4 nearest points to oPoint
            listGridPnts.Add(New Point3d(Math.Ceiling(Math.Round(tempPoint.X, 3) / GridSpacingWidth) * GridSpacingWidth, Math.Ceiling(Math.Round(tempPoint.Y, 3) / GridSpacingHeight) * GridSpacingHeight, 0))
            listGridPnts.Add(New Point3d(Math.Ceiling(Math.Round(tempPoint.X, 3) / GridSpacingWidth) * GridSpacingWidth, Math.Floor(Math.Round(tempPoint.Y, 3) / GridSpacingHeight) * GridSpacingHeight, 0))

            listGridPnts.Add(New Point3d(Math.Floor(Math.Round(tempPoint.X, 3) / GridSpacingWidth) * GridSpacingWidth, Math.Ceiling(Math.Round(tempPoint.Y, 3) / GridSpacingHeight) * GridSpacingHeight, 0))
            listGridPnts.Add(New Point3d(Math.Floor(Math.Round(tempPoint.X, 3) / GridSpacingWidth) * GridSpacingWidth, Math.Floor(Math.Round(tempPoint.Y, 3) / GridSpacingHeight) * GridSpacingHeight, 0))

            Dim resultPnt As Point3d
            Dim minDist As Double = 1000
            ' Picks the closest of the four cell corners. For (3.3, 5.1) the corners are (4,6),
            ' (4,4), (2,6) and (2,4), at distances of about 1.14, 1.30, 1.58 and 1.70, so (4,6) is
            ' returned. The corners are at most one cell diagonal away, so the 1000 start value is
            ' always beaten.
            For Each testPnt As Point3d In listGridPnts
                If testPnt.DistanceTo(tempPoint) < minDist Then
                    minDist = testPnt.DistanceTo(tempPoint)
                    resultPnt = testPnt
                End If
            Next

            Return resultPnt
        End If

    End Function

    Private Function CheckOnlyBalloonsSelected(ByVal oDoc As Document, ByVal selectedEntities() As ObjectId, ByVal isBuildSymbol As Boolean) As Boolean

        Dim balloonCount As Integer = 0
        Dim TotalEntityCount As Integer = 0
        Dim MessageTag As String = "AddSymbol"
        If isBuildSymbol = True Then
            MessageTag = "BuildSymbol"
        End If
        Using Txn As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Try
                For Each selectedEntityId As ObjectId In selectedEntities
                    ' TryCast skips non-entity objects, which are neither counted nor treated as
                    ' balloons.
                    Dim ent As Entity = TryCast(Txn.GetObject(selectedEntityId, OpenMode.ForRead), Entity)

                    If ent IsNot Nothing Then
                        TotalEntityCount += 1

                        ' An entity counts as a balloon when it carries XData registered under the
                        ' HyDrawBalloon application name.
                        Dim balloonData As ResultBuffer = ent.GetXDataForApplication("HyDrawBalloon")
                        If balloonData IsNot Nothing Then
                            balloonCount += 1
                        End If
                    End If

                Next
                Txn.Commit()
            Catch ex As System.Exception
                ' On an error part way through, the counts gathered so far are still used below.
                Txn.Abort()
            End Try
        End Using

        ' An empty selection, or one with no entities, returns False, so only an all-balloon
        ' selection is rejected.
        If TotalEntityCount > 0 Then
            If balloonCount = TotalEntityCount Then
                oDoc.Editor.WriteMessage(resManager.GetString("InvalidSelection") & vbCrLf)
                Return True
            End If
        End If

        Return False

    End Function

    Private Function CheckOnlyTextEntitesPresent(ByVal oDoc As Document, ByVal objidcol As ObjectIdCollection, ByVal isBuildSymbol As Boolean) As Boolean
        Dim Txn As Transaction = oActiveDocument.Database.TransactionManager.StartTransaction
        Dim countEnt_Text As Integer = 0
        Dim MessageTag As String = "AddSymbol"
        If isBuildSymbol = True Then
            MessageTag = "BuildSymbol"
        End If

        Dim viewportIDs As New ObjectIdCollection
        Using Txn
            Try
                Dim entID As ObjectId
                Dim ent As Entity

                ' Counts single-line text, multiline text, attribute definitions and attribute
                ' references as text.
                For Each entID In objidcol
                    ent = Txn.GetObject(entID, OpenMode.ForRead)
                    If TypeOf ent Is DBText Or TypeOf ent Is AttributeDefinition Or TypeOf ent Is AttributeReference Or TypeOf ent Is MText Then
                        countEnt_Text = countEnt_Text + 1
                    End If
                    ' Viewport entities
                    If TypeOf ent Is Viewport Then
                        viewportIDs.Add(entID)
                    End If
                Next
                Try
                    For Each id As ObjectId In viewportIDs
                        ' Viewports are removed from the caller's collection itself, so the caller
                        ' sees the reduced set after this returns.
                        objidcol.Remove(id)
                    Next
                Catch ex As System.Exception
                End Try
                viewportIDs.Clear()
                Txn.Commit()
            Catch ex As System.Exception
                Txn.Abort()
            End Try
        End Using

        ' Compares the text count with what is left after viewport removal. For example, 2 texts
        ' plus 1 viewport leave a count of 2, which equals the text count, so the selection is
        ' rejected. An empty collection also gives 0 = 0 and is rejected.
        If countEnt_Text = objidcol.Count Then
            MsgBox(resManager.GetString("OnlyTextEntitiesCantBeAddedAsASymbolPleaseAddSomeMoreEntities"), MsgBoxStyle.ApplicationModal, resManager.GetString(MessageTag))
            Return True
        End If

        Return False
    End Function

    Private Sub SavePreviousSettings(ByVal isSubsystem As Boolean)

        ' Subsystems and symbols keep separate setting keys, so each mode restores its own last
        ' choices. Save writes them to the user settings store.
        If isSubsystem Then
            My.Settings.ConvertToSubsystem = ChkConvert.Checked
            My.Settings.InsertionPointSubsystem = ChkInsertionPoint.Checked
            My.Settings.SubsystemType = ComponentType
            My.Settings.Save()
        Else
            My.Settings.InsertionPointSymbol = ChkInsertionPoint.Checked
            My.Settings.ConvertToSymbol = ChkConvert.Checked
            My.Settings.ComponentType = ComponentType
            My.Settings.Save()
        End If


    End Sub

    ''' <summary>
    ''' Appends one line to the Library Explorer's log file in the temporary folder, creating the
    ''' file if it is absent.
    ''' </summary>
    Public Sub writeLog(ByVal msg As String)
        Using sWriter As New System.IO.StreamWriter(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "LibraryExplorer.txt"), True)
            sWriter.WriteLine(msg)
        End Using
    End Sub


End Class
