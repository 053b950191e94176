Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Microsoft.VisualBasic.ControlChars
Imports HyDrawCAD2024_Utility

Partial Friend Class FModifyMasterSubSys
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Collects the trimmed text of every attribute on a block reference whose tag contains
    ''' SOLENOID but not FUNCTION, ignoring case. Results are keyed SOLENOID1, SOLENOID2 and so on,
    ''' in attribute order. Any entity that is not a BlockReference yields an empty dictionary.
    ''' </summary>
    Public Function ReadSolenoidIDs(ByVal acDoc As Document, _
                                   ByVal oEntity As Entity) As Dictionary(Of String, String)

        ' Created before the transaction so the caller always gets a dictionary, possibly empty,
        ' even when an AutoCAD exception aborts the read.
        Dim SolenoidIDColl As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Using acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction

                Try
                    If TypeOf (oEntity) Is BlockReference Then
                        ' Attributes

                        Dim blkref As BlockReference = acTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead)

                        Dim objIdColl As AttributeCollection = blkref.AttributeCollection
                        Dim oID As ObjectId
                        For Each oID In objIdColl
                            Dim oAttRef As AttributeReference

                            oAttRef = acTrans.GetObject(oID, OpenMode.ForRead)

                            ' Example: tags "SOLENOID_A" and "Solenoid2" pass the test, while
                            ' "SOLENOID_FUNCTION" is rejected because of the FUNCTION test.
                            If (oAttRef.Tag.ToUpper.Contains("SOLENOID") And Not oAttRef.Tag.ToUpper.Contains("FUNCTION")) AndAlso Not SolenoidIDColl.ContainsValue(oAttRef.TextString.Trim) Then
                                ' The key number is the current count plus one, so the first
                                ' accepted attribute gets "SOLENOID1" and the third gets
                                ' "SOLENOID3".
                                SolenoidIDColl.Add("SOLENOID" & SolenoidIDColl.Count + 1, oAttRef.TextString.Trim)
                            End If
                        Next

                        ' Commit runs only for block references. For other entities the Using
                        ' block disposes the transaction uncommitted, which changes nothing
                        ' because only reads took place.
                        acTrans.Commit()
                    End If

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using

        Return SolenoidIDColl
    End Function

    ''' <summary>
    ''' Scans every DBText in model space for xdata registered under the ShapeName application. Each
    ''' hit sets ID to the text and remembers its ObjectId, so the last matching text in model-space
    ''' order wins. The first two 1000-code strings met across the whole scan become SolNameUS and
    ''' SolNameEU. If nothing matches, ID is empty, Visible is False, the name arguments keep the
    ''' caller's values and the result is the default ObjectId.
    ''' </summary>
    Public Function ReadSolenoidID(ByVal ShapeName As String, ByRef ID As String, ByRef Visible As Boolean, ByRef SolNameUS As String, _
                                  ByRef SolNameEU As String) As ObjectId
        Dim acEnt As Entity
        Dim acSolID As ObjectId

        ID = String.Empty
        Visible = False

        Using acDocLock As DocumentLock = acDoc.LockDocument
            Using acT As Transaction = acDoc.Database.TransactionManager.StartTransaction

                Try
                    Dim acBT As BlockTable

                    ' Declared outside the loop, so the US/EU assignment happens once per call and
                    ' not once per matching text.
                    Dim ShapeCounter As Integer = 0

                    acBT = acT.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    ' Open the Block table record Model space for read
                    Dim acBTR As BlockTableRecord
                    acBTR = acT.GetObject(acBT(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    Dim oResBuf As ResultBuffer
                    acBTR.GetEnumerator()

                    For Each acObjId As ObjectId In acBTR
                        acEnt = acT.GetObject(acObjId, OpenMode.ForRead)

                        If (TypeOf (acEnt) Is DBText) Then

                            Dim acTextSolID As DBText = acEnt
                            ' GetXDataForApplication returns Nothing when the text carries no
                            ' xdata for this application name, which is what filters the texts.
                            oResBuf = acTextSolID.GetXDataForApplication(ShapeName)
                            If (Not oResBuf Is Nothing) Then
                                ID = acTextSolID.TextString
                                acSolID = acTextSolID.ObjectId

                                ' (1071, TRUE) - visible
                                ' (1000, 'ISO_ACADTAG_DES_US') - english name
                                ' (1000, 'ISO_ACADTAG_DES_EU') - european name
                                oResBuf = acTextSolID.GetXDataForApplication(ShapeName)
                                If (Not (oResBuf Is Nothing)) Then
                                    Dim oTypedVal As TypedValue
                                    For Each oTypedVal In oResBuf
                                        ' Code 1071 is a 32-bit integer xdata item. CBool turns
                                        ' any nonzero value, for example 1, into True.
                                        If (oTypedVal.TypeCode = 1071) Then
                                            Visible = CBool(oTypedVal.Value)
                                        End If
                                        If oTypedVal.TypeCode = 1000 Then
                                            ' Example: xdata (1000,"Y1"), (1000,"1M1"), (1000,"X")
                                            ' gives SolNameUS "Y1" and SolNameEU "1M1", and "X" is
                                            ' ignored.
                                            If ShapeCounter = 0 Then
                                                SolNameUS = CStr(oTypedVal.Value)
                                                ShapeCounter = ShapeCounter + 1
                                            ElseIf ShapeCounter = 1 Then
                                                SolNameEU = CStr(oTypedVal.Value)
                                                ShapeCounter = ShapeCounter + 1
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next

                    acT.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acT.Abort()
                End Try
            End Using
        End Using

        ' Assigning to the function name sets the return value. It stays the default ObjectId when
        ' no text matched.
        ReadSolenoidID = acSolID
    End Function

    ''' <summary>
    ''' Fills the first cell of grid row oInt from DBText on the primary solenoid layer chosen by
    ''' the naming style. The cell value is the localized prefix plus the text, and the Tag is
    ''' "text|partner". Every matching text writes the same row, so the last one in model-space
    ''' order is what remains. Row oInt must already exist in the grid.
    ''' </summary>
    Private Sub ReadSolenoidName(ByVal oInt As Integer)

        Dim acEnt As Entity
        Using acDocLock As DocumentLock = acDoc.LockDocument
            Using acT As Transaction = acDoc.Database.TransactionManager.StartTransaction

                Try
                    Dim acBT As BlockTable

                    acBT = acT.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    ' Open the Block table record Model space for read
                    Dim acBTR As BlockTableRecord
                    acBTR = acT.GetObject(acBT(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    acBTR.GetEnumerator()

                    For Each acObjId As ObjectId In acBTR
                        acEnt = acT.GetObject(acObjId, OpenMode.ForRead)

                        If (TypeOf (acEnt) Is DBText) Then

                            Dim acTextSolID As DBText = acEnt

                            If oHydSettings.SolinoidNamingStyle = 0 Then

                              If acTextSolID.Layer.ToString = "ISO_TEX_DES_US" Then

                                    DataGridViewSolenoid.Rows(oInt).Cells(0).Value = resManager.GetString("Solenoid") & " " & acTextSolID.TextString
                                    ' Tag example: US text "Y1" with EU text "1M1" close enough
                                    ' gives "Y1|1M1". With no partner in range,
                                    ' GetEquivalentSolenoidName returns the text itself, giving
                                    ' "Y1|Y1".
                                    DataGridViewSolenoid.Rows(oInt).Cells(0).Tag = acTextSolID.TextString & "|" & GetEquivalentSolenoidName(acTextSolID)
                                End If

                            Else

                                If acTextSolID.Layer.ToString = "ISO_TEX_DES_EU" Then

                                    DataGridViewSolenoid.Rows(oInt).Cells(0).Value = resManager.GetString("Solenoid") & " " & acTextSolID.TextString
                                    ' Mirror of the US branch for any naming style other than 0,
                                    ' where the EU layer is primary.
                                    DataGridViewSolenoid.Rows(oInt).Cells(0).Tag = acTextSolID.TextString & "|" & GetEquivalentSolenoidName(acTextSolID)
                                End If

                            End If

                        End If

                    Next

                    acT.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acT.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Finds the partner label on the opposite layer: ISO_TEX_DES_EU when the style is 0, otherwise
    ''' ISO_TEX_DES_US. The partner must lie closer to ForSolShape's insertion point than
    ''' ForSolShape's size (the diagonal of its extents), and the first such text in model-space
    ''' order wins. This runs its own transaction while ReadSolenoidName's transaction is still
    ''' open. It falls back to ForSolShape's own text.
    ''' </summary>
    Private Function GetEquivalentSolenoidName(ByVal ForSolShape As DBText) As String

        Dim ToCheckX As Double = ForSolShape.Position.X
        Dim ToCheckY As Double = ForSolShape.Position.Y

        Dim TempX As Double
        Dim TempY As Double

        Dim Distance As Double
        ' The search radius equals the text's size, the diagonal of its extents, so a partner
        ' beside the label is accepted.
        Dim ToCheckDist As Double = ForSolShape.GeometricExtents.MinPoint.DistanceTo(ForSolShape.GeometricExtents.MaxPoint)

        Using oDocLock As DocumentLock = acDoc.LockDocument()
            Using acT As Transaction = acDoc.Database.TransactionManager.StartTransaction

                Try

                    Dim acBT As BlockTable
                    acBT = acT.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    ' Open the Block table record Model space for read
                    Dim acBTR As BlockTableRecord
                    acBTR = acT.GetObject(acBT(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    acBTR.GetEnumerator()

                    Dim acEnt As Entity

                    For Each acObjId As ObjectId In acBTR
                        acEnt = acT.GetObject(acObjId, OpenMode.ForRead)

                        ' The handle comparison keeps the text from matching itself. Both operands
                        ' of And are always evaluated.
                        If (TypeOf (acEnt) Is DBText) And Not acEnt.Handle.Equals(ForSolShape.Handle) Then
                            Dim SolDBText As DBText = acEnt

                            If oHydSettings.SolinoidNamingStyle = 0 Then

                                If SolDBText.Layer.ToString = "ISO_TEX_DES_EU" Then
                                    TempX = SolDBText.Position.X
                                    TempY = SolDBText.Position.Y

                                    ' Plain XY distance; Z is ignored. Example: ForSolShape at
                                    ' (0,0) and a candidate at (0.3,0.4) give 0.5, which is
                                    ' accepted when the text's extents measure 1.0 across because
                                    ' the test is strictly less than.
                                    Distance = Math.Abs(Math.Sqrt(((ToCheckX - TempX) * (ToCheckX - TempX)) + ((ToCheckY - TempY) * (ToCheckY - TempY))))

                                    If Distance < ToCheckDist Then
                                        GetEquivalentSolenoidName = SolDBText.TextString
                                        ' Leaving early disposes the uncommitted transaction. That
                                        ' discards nothing, since the method only reads.
                                        Exit Function
                                    End If
                                End If

                            Else

                                If SolDBText.Layer.ToString = "ISO_TEX_DES_US" Then
                                    TempX = SolDBText.Position.X
                                    TempY = SolDBText.Position.Y

                                    Distance = Math.Abs(Math.Sqrt(((ToCheckX - TempX) * (ToCheckX - TempX)) + ((ToCheckY - TempY) * (ToCheckY - TempY))))

                                    If (Distance < ToCheckDist) Then
                                        GetEquivalentSolenoidName = SolDBText.TextString
                                        Exit Function
                                    End If
                                End If

                            End If

                        End If

                    Next

                    acT.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acT.Abort()
                End Try
            End Using
        End Using
        ' Reached when no partner lies in range or after an AutoCAD exception. The caller then
        ' gets ForSolShape's own text.
        GetEquivalentSolenoidName = ForSolShape.TextString
    End Function

    ''' <summary>
    ''' The parameters are ordered x1, x2, y1, y2, with both X values first. Example: (0, 3, 0, 4)
    ''' returns 5.
    ''' </summary>
    Public Function DistanceFromPoint(ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double) As Double
        DistanceFromPoint = Math.Abs(Math.Sqrt(((x1 - x2) * (x1 - x2)) + ((y1 - y2) * (y1 - y2))))
    End Function

    ''' <summary>
    ''' Linear search over oDisplayPropTable that returns column 1 of the first row whose column 2
    ''' equals DisplayName. Returns an empty string when there is no match.
    ''' </summary>
    Private Function GetInternalName(ByVal DisplayName As String) As String
        Dim oRow As Integer
        For oRow = 0 To oDisplayPropTable.Rows.Count - 1 Step 1
            If oDisplayPropTable.Rows(oRow)(2) = DisplayName Then
                GetInternalName = oDisplayPropTable.Rows(oRow)(1)
                Exit Function
            End If
        Next
        GetInternalName = String.Empty
    End Function

    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAddProp.Click
        ' Every added text gets a fixed height of 2.5. DisplayTextSizeMM only affects spacing.
        Dim oTextHeight As Double = 2.5
        Dim oDisplayTextSize As Double = oHydsettings.DisplayTextSizeMM

        'Displayed text appears starting with 1.5 times the  displayed text height and then     each entry appears   one displayed text 
        'height lower (descending order) 
        Dim oDistanceFromItemID As Double = oDisplayTextSize * 1.5 + oDisplayTextSize * listProps.SelectedIndex

        Dim InternalPropName As String = GetInternalName(listProps.SelectedItem)
        ' The display name is wrapped in angle brackets, for example "Pressure" becomes
        ' "<Pressure>". AddDisplayTextShape then appends the units text.
        Dim oText As String = "<" & listProps.SelectedItem & ">"

        AddDisplayTextShape(CStr(listProps.SelectedItem), InternalPropName, oText, oTextHeight, True, oDistanceFromItemID)
        Dim oIndex As Integer = listProps.SelectedIndex
        ' Resetting the index to -1 and then back makes SelectedIndexChanged fire again with the
        ' item selected. GetChildShape then finds the new attribute and the Add button is
        ' disabled.
        listProps.SelectedIndex = -1
        listProps.SelectedIndex = oIndex
    End Sub

    ''' <summary>
    ''' Looks for a model-space attribute definition whose tag matches PropInternalName, ignoring
    ''' case, and marks it found. Otherwise it creates a new preset definition placed
    ''' DistanceFromItemID below the ITEM# definition. Text, height and visibility are built the
    ''' same way in both branches.
    ''' </summary>
    Public Sub AddDisplayTextShape(PropDisplayName As String, PropInternalName As String, oText As String, TextHeight As Double, _
                                   Visible As Boolean, DistanceFromItemID As Double)
        Using acGetSolenoidID As DocumentLock = acDoc.LockDocument
            Using acT As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Try
                    Dim oAttributeDefinition As AttributeDefinition
                    Dim oEntity As Entity
                    Dim oAttTagFound As Boolean
                    Dim oItemIDPos As Point3d

                    oAttributeDefinition = Nothing
                    oAttTagFound = False
                    oItemIDPos = Nothing

                    Dim acBT As BlockTable
                    acBT = acT.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

                    ' Open the Block table record Model space for write
                    Dim acBTR As BlockTableRecord
                    acBTR = acT.GetObject(acBT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    acBTR.GetEnumerator()

                    ' Check if attribute already exist
                    For Each oId As ObjectId In acBTR
                        oEntity = acT.GetObject(oId, OpenMode.ForRead)

                        If TypeOf oEntity Is AttributeDefinition Then
                            oAttributeDefinition = oEntity
                            ' The tag match ends the scan. ITEM# positions are therefore recorded
                            ' only from definitions met before the match.
                            If oAttributeDefinition.Tag.ToUpper = PropInternalName.ToUpper Then
                                oAttributeDefinition.UpgradeOpen()
                                oAttributeDefinition.TextString = (oText & " " & GetUnitsString(PropDisplayName)).Trim
                                oAttributeDefinition.Height = TextHeight
                                oAttributeDefinition.Invisible = Not Visible
                                oAttTagFound = True
                                Exit For
                            ElseIf oAttributeDefinition.Tag.ToUpper = "ITEM#".ToUpper Then
                                oItemIDPos = oAttributeDefinition.Position
                            End If
                        End If

                    Next

                    ' If no ITEM# definition was met, oItemIDPos keeps the default Point3d, so the
                    ' new text hangs below the origin.
                    If oAttTagFound = False Then
                        oAttributeDefinition = New AttributeDefinition
                        oAttributeDefinition.Tag = PropInternalName
                        oAttributeDefinition.Visible = True

                        oAttributeDefinition.TextString = (oText & " " & GetUnitsString(PropDisplayName)).Trim
                        ' Example: ITEM# at (100,50) with an offset of 8.75 gives (100,41.25,0). Z
                        ' is always forced to 0.
                        oAttributeDefinition.Position = New Point3d(oItemIDPos.X, oItemIDPos.Y - DistanceFromItemID, 0)
                        oAttributeDefinition.Height = TextHeight
                        oAttributeDefinition.LayerId = GetLayer(acDoc, acT, "ISO_TEX_DES")
                        ' A preset attribute takes its default value on block insertion without
                        ' prompting.
                        oAttributeDefinition.Preset = True
                        acBTR.AppendEntity(oAttributeDefinition)

                        ' Registering the object with the transaction after AppendEntity makes it
                        ' part of the commit. The color is assigned afterwards because the
                        ' object's Database property is only set once the object is in a database.
                        acT.AddNewlyCreatedDBObject(oAttributeDefinition, True)
                        oAttributeDefinition.Color = oAttributeDefinition.Database.Cecolor
                    End If

                    acT.Commit()

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    ' The abort rolls back any partial change before the message box shows the
                    ' AutoCAD error text.
                    acT.Abort()
                    MsgBox(ex.Message)
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Adds RotationAngle degrees to the first model-space attribute definition whose tag matches
    ''' PropertyName, ignoring case. The Finally block refreshes the screen and releases the lock
    ''' and transaction on every path, including after an exception.
    ''' </summary>
    Private Sub RotateDisplayText(ByVal RotationAngle As Double, ByVal PropertyName As String)
        Dim acT As Transaction
        acT = acDoc.Database.TransactionManager.StartTransaction()

        Dim LockPtElevAttSelect As DocumentLock = acDoc.LockDocument()

        Try
            Dim acEnt As Entity
            Dim oAttributeDefinition As AttributeDefinition
            Dim acBT As BlockTable
            acBT = acT.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

            ' Open the Block table record Model space for write
            Dim acBTR As BlockTableRecord
            acBTR = acT.GetObject(acBT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            acBTR.GetEnumerator()

            For Each acObjId As ObjectId In acBTR
                acEnt = acT.GetObject(acObjId, OpenMode.ForRead)

                If (TypeOf (acEnt) Is AttributeDefinition) Then
                    oAttributeDefinition = CType(acEnt, AttributeDefinition)

                    If oAttributeDefinition.Tag.ToUpper = PropertyName.ToUpper Then
                        oAttributeDefinition.UpgradeOpen()
                        ' Degrees are converted to radians before being added. Example: 90 adds
                        ' π/2, about 1.5708, to the current rotation.
                        oAttributeDefinition.Rotation = oAttributeDefinition.Rotation + (RotationAngle * (Math.PI / 180))
                        ' Recomputes the alignment point from the new rotation. It needs the
                        ' database for text-style data.
                        oAttributeDefinition.AdjustAlignment(acDoc.Database)

                        Exit For
                    End If

                End If

            Next

            acT.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acT.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            LockPtElevAttSelect.Dispose()
            acT.Dispose()
        End Try
    End Sub

    Private Sub BtnRotateLeft_Click(sender As Object, e As EventArgs) Handles BtnRotateLeft.Click
        If listProps.SelectedItem IsNot Nothing Then
            Dim InternalPropName As String = GetInternalName(listProps.SelectedItem)
            ' AutoCAD measures angles counterclockwise, so +90 turns the text a quarter turn to
            ' the left.
            RotateDisplayText(90, InternalPropName)
        End If
    End Sub

    Private Sub BtnRotateRight_Click(sender As Object, e As EventArgs) Handles BtnRotateRight.Click
        If listProps.SelectedItem IsNot Nothing Then
            Dim InternalPropName As String = GetInternalName(listProps.SelectedItem)
            ' A negative angle gives a clockwise quarter turn.
            RotateDisplayText(-90, InternalPropName)
        End If
    End Sub

    ''' <summary>
    ''' An existing attribute disables Add and enables rotate and delete. Otherwise only Add is
    ''' enabled, and the other buttons keep whatever state they already had.
    ''' </summary>
    Private Sub listProps_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listProps.SelectedIndexChanged
        If listProps.SelectedItem IsNot Nothing Then
            Dim InternalPropertyName As String = GetInternalName(listProps.SelectedItem)

            ' A true result means the property already has its attribute text in model space.
            If (GetChildShape(InternalPropertyName)) Then
                'Check if property has been added there shall be connected text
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
    ''' Returns True as soon as any model-space attribute definition has a tag equal to
    ''' InternalName, ignoring case. Returning from inside Try still runs Finally, which releases
    ''' the lock and the uncommitted transaction. Returns False when there is no match or after an
    ''' AutoCAD exception.
    ''' </summary>
    Private Function GetChildShape(ByVal InternalName As String) As Boolean
        Dim acT As Transaction
        acT = acDoc.Database.TransactionManager.StartTransaction()

        Dim LockPtElevAttSelect As DocumentLock = acDoc.LockDocument()

        Try
            Dim acEnt As Entity
            Dim oAttributeDefinition As AttributeDefinition
            Dim acBT As BlockTable
            acBT = acT.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)

            ' Open the Block table record Model space for write
            Dim acBTR As BlockTableRecord
            acBTR = acT.GetObject(acBT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            acBTR.GetEnumerator()

            For Each acObjId As ObjectId In acBTR
                acEnt = acT.GetObject(acObjId, OpenMode.ForRead)

                If (TypeOf (acEnt) Is AttributeDefinition) Then
                    oAttributeDefinition = CType(acEnt, AttributeDefinition)
                    If oAttributeDefinition.Tag.ToUpper = InternalName.ToUpper Then
                        Return True
                    End If
                End If
            Next

            acT.Commit()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            acT.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            LockPtElevAttSelect.Dispose()
            acT.Dispose()
        End Try

        ' Reached after a full scan with no match, or after the Catch.
        Return False
    End Function

End Class
