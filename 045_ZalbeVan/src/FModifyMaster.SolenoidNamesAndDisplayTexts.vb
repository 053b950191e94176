Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD_CommonFunction.MCommonFunction
Imports System.Runtime.InteropServices
Imports HyDrawCAD_Connections.MConnections
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports System.Windows.Forms

Partial Friend Class FModifyMaster
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Read Solenoid ID "

    ''' <summary>
    ''' Scans model space for DBText carrying xdata for the ShapeName application and returns the
    ''' ObjectId of the last such text, or a null ObjectId if none or if an AutoCAD exception aborts
    ''' the scan.
    ''' </summary>
    Function ReadSolenoidID(ByVal ShapeName As String, ByRef ID As String, ByRef Visible As Boolean, ByRef SolNameUS As String, ByRef SolNameEU As String) As ObjectId
        Dim acText As DBText
        Dim acObject As Entity
        Dim acObjectId As ObjectId
        Dim rb As ResultBuffer
        Dim TypedV As TypedValue
        Dim acTrans As Transaction
        Dim acBlkTbl As BlockTable
        Dim acBlkTblRec As BlockTableRecord
        ' ID and Visible are reset here, but SolNameUS and SolNameEU keep the caller's values
        ' unless string xdata is found.
        ID = String.Empty
        Visible = False

        acObjectId = New ObjectId
        Using acDocLock As DocumentLock = acDoc.LockDocument()
            acTrans = acDoc.Database.TransactionManager.StartTransaction
            ' The counter lives outside the loop, so across all matching texts only the first two
            ' string entries found fill SolNameUS and then SolNameEU; later ones are ignored.
            Dim xNumReadSolenoid As Integer = 0
            Try
                acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                For Each objId As ObjectId In acBlkTblRec
                    acObject = acTrans.GetObject(objId, OpenMode.ForRead)
                    If TypeOf acObject Is DBText Then
                        Dim acText1 As DBText = CType(acObject, DBText)
                        rb = acText1.GetXDataForApplication(ShapeName)
                        If Not rb Is Nothing Then
                            ' With several tagged texts, ID and the returned ObjectId end up from
                            ' the last one in model space order, while Visible takes the last
                            ' integer entry read.
                            ID = acText1.TextString
                            acObjectId = CType(acText1, DBObject).ObjectId
                            rb = acText1.GetXDataForApplication(ShapeName)
                            If Not rb Is Nothing Then
                                Dim rbArray As ResultBufferEnumerator = rb.GetEnumerator
                                While rbArray.MoveNext
                                    TypedV = rbArray.Current
                                    ' Type code 1071 is the 32-bit integer xdata entry; any
                                    ' non-zero value reads as visible.
                                    If TypedV.TypeCode = 1071 Then
                                        Visible = CBool(TypedV.Value)
                                    End If
                                    ' Type code 1000 is the string xdata entry; the first is taken
                                    ' as the US name and the second as the EU name.
                                    If TypedV.TypeCode = 1000 Then
                                        If xNumReadSolenoid = 0 Then
                                            SolNameUS = CStr(TypedV.Value)
                                            xNumReadSolenoid += 1
                                        ElseIf xNumReadSolenoid = 1 Then
                                            SolNameEU = CStr(TypedV.Value)
                                            xNumReadSolenoid += 1
                                        End If
                                    End If
                                End While
                            End If
                        End If
                    End If
                Next

                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using
        ReadSolenoidID = acObjectId
    End Function

    ''' <summary>
    ''' Fills row oInt of the solenoid grid from the DBText on the label layer of the current naming
    ''' style; if several texts sit on that layer, each one overwrites the same row, so the last in
    ''' model space order wins.
    ''' </summary>
    Private Sub ReadSolenoidName(ByVal oInt As Integer)
        Dim acTrans As Transaction
        Dim acBlkTbl As BlockTable
        Dim acBlkTblRec As BlockTableRecord
        Dim acObject As Entity
        Using acDocLock As DocumentLock = acDoc.LockDocument()
            acTrans = acDoc.Database.TransactionManager.StartTransaction
            Try
                acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                For Each acObjectId As ObjectId In acBlkTblRec
                    acObject = acTrans.GetObject(acObjectId, OpenMode.ForRead)
                    If TypeOf acObject Is DBText Then
                        Dim acText As DBText = CType(acObject, DBText)
                        If oHydSettings.SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.kus Then
                            If acText.Layer.ToString = "ISO_TEX_DES_US" Then
                                ' The shown value is the localized word for solenoid followed by
                                ' the label, e.g. "Solenoid A".
                                DataGridViewSolenoid.Rows(oInt).Cells(0).Value = resManager.GetString("Solenoid") & " " & acText.TextString
                                ' The tag joins the label and its other-style name with a pipe,
                                ' e.g. "A|B"; when no equivalent is near, the label repeats, e.g.
                                ' "A|A".
                                DataGridViewSolenoid.Rows(oInt).Cells(0).Tag = acText.TextString & "|" & GetEquivalentSolenoidName(acText)
                            End If
                        Else
                            If acText.Layer.ToString = "ISO_TEX_DES_EU" Then
                                DataGridViewSolenoid.Rows(oInt).Cells(0).Value = resManager.GetString("Solenoid") & " " & acText.TextString
                                DataGridViewSolenoid.Rows(oInt).Cells(0).Tag = acText.TextString & "|" & GetEquivalentSolenoidName(acText)
                            End If
                        End If
                    End If
                Next
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using
    End Sub

#End Region

#Region "Get Equivalent Solenoid Name"

    ''' <summary>
    ''' Finds the text on the opposite naming layer lying nearest enough to ForSolShape and returns
    ''' its string, or ForSolShape's own string when no such text exists.
    ''' </summary>
    Private Function GetEquivalentSolenoidName(ForSolShape As DBText) As String
        GetEquivalentSolenoidName = String.Empty
        Dim acTrans As Transaction
        Dim acBlkTbl As BlockTable
        Dim acBlkTblRec As BlockTableRecord
        Dim acObject As Entity
        Dim ItmX As Double = ForSolShape.Position.X
        Dim ItmY As Double = ForSolShape.Position.Y

        Dim ChildX As Double
        Dim ChildY As Double
        ' The label's size (the diagonal of its extents) is used as the search radius around its
        ' insertion point.
        Dim SolMaxWidth As Double = ForSolShape.GeometricExtents.MinPoint.DistanceTo(ForSolShape.GeometricExtents.MaxPoint)

        Using acDocLock As DocumentLock = acDoc.LockDocument()
            acTrans = acDoc.Database.TransactionManager.StartTransaction
            Try
                acBlkTbl = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                For Each acObjectId As ObjectId In acBlkTblRec
                    acObject = acTrans.GetObject(acObjectId, OpenMode.ForRead)
                    ' The handle check keeps the label from matching itself.
                    If TypeOf acObject Is DBText And Not acObject.Handle.Equals(ForSolShape.Handle) Then
                        Dim acText As DBText = CType(acObject, DBText)
                        If oHydSettings.SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.kus Then
                            ' In US style the label sits on the US layer, so its counterpart is
                            ' searched on the EU layer; the Else branch does the reverse.
                            If acText.Layer.ToString = "ISO_TEX_DES_EU" Then
                                ChildX = acText.Position.X
                                ChildY = acText.Position.Y
                                ' Straight-line distance must be strictly below the radius: a
                                ' label at (10,20) whose extents measure 1.0 across and a
                                ' candidate at (10.6,20.8) give sqrt(0.36+0.64) = 1.0, which does
                                ' not match.
                                If Math.Abs(Math.Sqrt((ItmX - ChildX) * (ItmX - ChildX) + (ItmY - ChildY) * (ItmY - ChildY))) < SolMaxWidth Then
                                    Return acText.TextString
                                End If
                            End If
                        Else
                            If acText.Layer.ToString = "ISO_TEX_DES_US" Then
                                ChildX = acText.Position.X
                                ChildY = acText.Position.Y
                                If Math.Abs(Math.Sqrt((ItmX - ChildX) * (ItmX - ChildX) + (ItmY - ChildY) * (ItmY - ChildY))) < SolMaxWidth Then
                                    Return acText.TextString()
                                End If
                            End If
                        End If
                    End If
                Next
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
            End Try
        End Using
        ' Fallback when no counterpart lies within the radius or the scan throws.
        Return ForSolShape.TextString
    End Function

#End Region

#Region "Distance from point"

    ''' <summary>
    ''' Euclidean distance between (x1,y1) and (x2,y2); note the arguments pair the x values first,
    ''' then the y values.
    ''' </summary>
    Function DistanceFromPoint(ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double) As Double
        Return Math.Abs(Math.Sqrt((x1 - x2) * (x1 - x2) + (y1 - y2) * (y1 - y2)))
    End Function

#End Region

#Region "Get internal name of property"

    ''' <summary>
    ''' Returns the internal tag from the first row whose display name equals DisplayName, or an
    ''' empty string when none matches.
    ''' </summary>
    Private Function GetInternalName(ByVal DisplayName As String) As String
        For i As Integer = 0 To oDisplayPropTable.Rows.Count - 1
            If oDisplayPropTable.Rows(i)(2) = DisplayName Then
                Return oDisplayPropTable.Rows(i)(1)
            End If
        Next
        Return String.Empty
    End Function

#End Region

#Region "Add Display Text "

    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAddProp.Click
        ' Fixed attribute height; the configured text size only sets the vertical spacing below.
        Dim TextHeight As Double = 2.5
        Dim TextHeightInSampleUnit As Double = oHydSettings.DisplayTextSizeMM
        ' Each property drops one text size per list position below the ITEM# attribute: with size
        ' 5 and index 2 the offset is 7.5 + 10 = 17.5.
        Dim distanceFromItemID As Double = TextHeightInSampleUnit * 1.5 + (TextHeightInSampleUnit * listProps.SelectedIndex)  ''(5mm text height + 2.5mm gap)
        Dim InternalName As String = GetInternalName(listProps.SelectedItem)
        Dim oText As String = "<" & listProps.SelectedItem & ">"
        AddDisplayTextShape(listProps.SelectedItem, InternalName, oText, TextHeight, True, distanceFromItemID)

        ' Clearing and restoring the selection raises SelectedIndexChanged again, so the buttons
        ' reflect the attribute just added and Add becomes disabled.
        Dim Index As Integer = listProps.SelectedIndex
        listProps.SelectedIndex = -1
        listProps.SelectedIndex = Index
    End Sub

    ''' <summary>
    ''' Updates the attribute definition whose tag matches PropInternalName, or creates one placed
    ''' DistanceFromItemID below the ITEM# attribute; AutoCAD errors abort the transaction and are
    ''' shown in a message box.
    ''' </summary>
    Sub AddDisplayTextShape(ByVal PropDisplayName As String, ByVal PropInternalName As String, ByVal oText As String, ByVal TextHeight As Double, ByVal Visible As Boolean, ByVal DistanceFromItemID As Double)
        Using acDocLock As DocumentLock = acDoc.LockDocument
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                Dim acAttDef As AttributeDefinition = Nothing
                Dim ExistingPropFound As Boolean = False
                Dim itemIDPosition As Point3d
                Dim acEnt As Entity
                Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                ' Tags compare case-insensitively, and the loop stops at the first match.
                For Each objId As ObjectId In acBlkTblRec
                    acEnt = acTrans.GetObject(objId, OpenMode.ForRead)
                    If TypeOf acEnt Is AttributeDefinition Then
                        acAttDef = CType(acEnt, AttributeDefinition)
                        If acAttDef.Tag.ToUpper = PropInternalName.ToUpper Then
                            'Means prop found , just rotate
                            acAttDef.UpgradeOpen()
                            acAttDef.TextString = (oText & " " & GetUnitsString(PropDisplayName)).Trim
                            acAttDef.Height = TextHeight
                            acAttDef.Invisible = Not Visible
                            ExistingPropFound = True
                            Exit For
                        ElseIf acAttDef.Tag.ToUpper = "ITEM#".ToUpper Then
                            itemIDPosition = acAttDef.Position
                        End If
                    End If
                Next
                If Not ExistingPropFound Then
                    'Create new one if not found
                    acAttDef = New AttributeDefinition
                    acAttDef.Tag = PropInternalName
                    acAttDef.Visible = True
                    ' Text is the bracketed display name followed by its unit string, trimmed so
                    ' an empty unit leaves no trailing space.
                    acAttDef.TextString = (oText & " " & GetUnitsString(PropDisplayName)).Trim
                    acAttDef.Position = New Point3d(itemIDPosition.X, itemIDPosition.Y - DistanceFromItemID, 0)
                    acAttDef.Height = TextHeight
                    ' New definitions always go on the ISO_TEX_DES layer, whatever the naming
                    ' style.
                    acAttDef.LayerId = GetLayer(acDoc, acTrans, "ISO_TEX_DES")
                    acAttDef.Preset = True
                    acBlkTblRec.AppendEntity(acAttDef)
                    acTrans.AddNewlyCreatedDBObject(acAttDef, True)
                    ' Color is set only after the entity is added, because Database is needed to
                    ' read the current drawing color.
                    acAttDef.Color = acAttDef.Database.Cecolor
                End If
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
                MsgBox(ex.Message)
            Finally
                acTrans.Dispose()
            End Try
        End Using
    End Sub


#End Region

#Region "Rotate display text"

    ''' <summary>
    ''' Rotates the first attribute definition whose tag matches PropertyName by RotationAngle
    ''' degrees and refreshes the screen whether or not it succeeds.
    ''' </summary>
    Private Sub RotateDisplayText(ByVal RotationAngle As Double, ByVal PropertyName As String)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Dim acDocLock As DocumentLock = acDoc.LockDocument
        Dim acEnt As Entity
        Dim acAttDef As AttributeDefinition
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            For Each objId As ObjectId In acBlkTblRec
                acEnt = acTrans.GetObject(objId, OpenMode.ForRead)
                If TypeOf acEnt Is AttributeDefinition Then
                    acAttDef = CType(acEnt, AttributeDefinition)
                    If acAttDef.Tag.ToUpper = PropertyName.ToUpper Then
                        acAttDef.UpgradeOpen()
                        ' Degrees are converted to radians and added to the current rotation, so
                        ' 90 adds pi/2 and repeated clicks accumulate.
                        acAttDef.Rotation += (RotationAngle * (Math.PI / 180))
                        ' Recomputes the alignment point so the text is redrawn in its new
                        ' orientation.
                        acAttDef.AdjustAlignment(acDoc.Database)
                        Exit For
                    End If
                End If
            Next
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    Private Sub BtnRotateLeft_Click(sender As Object, e As EventArgs) Handles BtnRotateLeft.Click
        If listProps.SelectedItem Is Nothing Then
        Else
            Dim InternalName As String = GetInternalName(listProps.SelectedItem)
            ' Positive angles turn counterclockwise, so Left adds 90 degrees and Right subtracts
            ' 90.
            RotateDisplayText(90, InternalName)
        End If
    End Sub

    Private Sub BtnRotateRight_Click(sender As Object, e As EventArgs) Handles BtnRotateRight.Click
        If listProps.SelectedItem Is Nothing Then
        Else
            Dim InternalName As String = GetInternalName(listProps.SelectedItem)
            RotateDisplayText(-90, InternalName)
        End If
    End Sub

#End Region

#Region "List prop selected index changed"

    ''' <summary>
    ''' Enables the controls to match whether the selected property already has an attribute in the
    ''' drawing; when it has none, only Add is enabled and the other buttons keep their state.
    ''' </summary>
    Private Sub listProps_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listProps.SelectedIndexChanged
        If listProps.SelectedItem Is Nothing Then
        Else
            Dim InternalName As String = GetInternalName(listProps.SelectedItem)
            If GetChildShape(InternalName) Then
                BtnAddProp.Enabled = False
                BtnRotateRight.Enabled = True
                BtnRotateLeft.Enabled = True
                butDeleteProp.Enabled = True
            Else
                BtnAddProp.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as an attribute definition with the given tag, compared
    ''' case-insensitively, is found in model space, and otherwise False, including after an AutoCAD
    ''' exception.
    ''' </summary>
    Private Function GetChildShape(ByVal InternalName As String) As Boolean
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
        Dim acDocLock As DocumentLock = acDoc.LockDocument
        Try
            Dim acEnt As Entity
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            For Each objId As ObjectId In acBlkTblRec
                acEnt = acTrans.GetObject(objId, OpenMode.ForRead)
                If TypeOf acEnt Is AttributeDefinition Then
                    Dim acAttDef As AttributeDefinition = CType(acEnt, AttributeDefinition)
                    If acAttDef.Tag.ToUpper = InternalName.ToUpper Then
                        Return True
                    End If
                End If
            Next
            acTrans.Commit()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            acDocLock.Dispose()
            acTrans.Dispose()
        End Try
        Return False
    End Function

#End Region

#Region "Delete Solenoid shape and Function name"

    ''' <summary>
    ''' Erases every attribute definition whose tag matches the selected property; unlike rotation,
    ''' the loop keeps going, so duplicate tags are all removed.
    ''' </summary>
    Private Sub butDeleteProp_Click(sender As Object, e As EventArgs) Handles butDeleteProp.Click
        If listProps.SelectedItem Is Nothing Then

        Else
            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Dim acDocLock As DocumentLock = acDoc.LockDocument
            Try
                Dim acEnt As Entity
                Dim InternalName As String = GetInternalName(listProps.SelectedItem)
                Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                For Each objId As ObjectId In acBlkTblRec
                    acEnt = acTrans.GetObject(objId, OpenMode.ForRead)
                    If TypeOf acEnt Is AttributeDefinition Then
                        Dim acAttDef As AttributeDefinition = CType(acEnt, AttributeDefinition)
                        If acAttDef.Tag.ToUpper = InternalName.ToUpper Then
                            acAttDef.UpgradeOpen()
                            'Erase attribute definition
                            acAttDef.Erase()
                        End If
                    End If
                Next
                acTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                acTrans.Abort()
            Finally
                acDoc.Editor.UpdateScreen()
                acDocLock.Dispose()
                acTrans.Dispose()
            End Try
        End If
    End Sub

#End Region

#Region "Mouse Enter Event"

    Private Sub FModifyMaster_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        ' Taking focus on mouse entry lets the form take keyboard input without an extra click
        ' while it floats over the drawing.
        If Not Focused Then
            Focus()
        End If
    End Sub

#End Region

#Region "FModifyMaster Show"

    Private Sub FModifyMaster_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Screen placement is left to CUtility once the form is first shown.
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
#End Region

#Region "Document Begin close"

    Private Sub acDoc_BeginDocumentClose(sender As Object, e As DocumentBeginCloseEventArgs) Handles acDoc.BeginDocumentClose
        ' Closing the form here ensures no handler runs against a document that is going away.
        Me.Close()
    End Sub

#End Region

#Region "Delete Solenoid Selected from Data gridview"

    ''' <summary>
    ''' Removes the selected solenoid's name and function entries and then its grid row; nothing
    ''' happens when no row is selected.
    ''' </summary>
    Private Sub butDeleteSol_Click(sender As Object, e As EventArgs) Handles butDeleteSol.Click
        If DataGridViewSolenoid.SelectedRows.Count > 0 Then
            ' Column 1 holds an S-prefixed number: "S3" becomes "3", converted to the integer 3,
            ' so the keys become "Solenoid3ID" and "Solenoid3Function".
            Dim SmNo As Integer = CStr(DataGridViewSolenoid.SelectedRows(0).Cells(1).Value).Replace("S", "")
            Dim SolNameID = "Solenoid" & SmNo & "ID"
            Dim SolNamefunc = "Solenoid" & SmNo & "Function"
            Try
                DeleteSolenoidNameAndFunction(SolNameID, SolNamefunc)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
                Exit Sub
            End Try
            ' The row is removed only after DeleteSolenoidNameAndFunction returns, so an exception
            ' there leaves the grid unchanged.
            DataGridViewSolenoid.Rows.RemoveAt(DataGridViewSolenoid.SelectedRows(0).Index)
        End If
    End Sub

#End Region

End Class
