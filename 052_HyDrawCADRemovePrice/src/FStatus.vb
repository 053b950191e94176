Imports ObvaRia
Imports HyDrawSystem
Imports HyDrawCAD_CommonFunction
Imports HyDrawCAD_ObjectsManager
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Confirmation dialog that does the whole purge inside its OK handler and then turns into a result
''' message whose one remaining button closes it.
''' </summary>
Friend Class FStatus

   ''' <summary>
   ''' Shared across all instances, so SetResourceManager must run before any FStatus is
   ''' constructed, because the constructor reads it at once.
   ''' </summary>
   Private Shared resManager As VestLocalization.ResManager

   <System.Diagnostics.DebuggerNonUserCode()> _
   Public Sub New()
      InitializeComponent()
      ' Runs after InitializeComponent so that the controls already exist when their texts are
      ' replaced from the resource file.
      resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
   End Sub

   ''' <summary>
   ''' RemovePriceInfo calls this right before it creates the dialog, and every later instance uses
   ''' the manager stored here.
   ''' </summary>
   Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)

      resManager = oResourceManager

   End Sub
  ''' <summary>
  ''' Clears the Price property and every Boolean-typed property in each symbol's model data and
  ''' accessories, all within one transaction. If the box is ticked, it also goes one level into
  ''' subsystem block definitions. It then clears drawing-wide accessories, commits, refreshes parts
  ''' lists and shows the result text.
  ''' </summary>
  Private Sub butOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butOk.Click

    ' The option is read right below, so hiding the box keeps it from being changed during the
    ' run.
    chkSubItems.Visible = False
    Dim bIncludeChild As Boolean = False
    If chkSubItems.Checked = True Then
      bIncludeChild = True
    Else
      bIncludeChild = False
    End If

    Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
    ' The DoEvents calls below process pending clicks, so leaving OK enabled would let the handler
    ' start again while it is still running.
    butOk.Enabled = False
    Dim oSymbolProperty As Obvaria.SymbolProperty = New Obvaria.SymbolProperty(oDoc)
    Label1.Text = resManager.GetString("UpdatingTheDrawing")

    PictureBox1.Visible = False

    ' Pumps pending paint messages so the new label text and the hidden picture appear before the
    ' long synchronous loop ties up the UI thread.
    System.Windows.Forms.Application.DoEvents()
    System.Windows.Forms.Application.DoEvents()
    System.Windows.Forms.Application.DoEvents()
    System.Windows.Forms.Application.DoEvents()

    ' The same ID collection is reused after the transaction to refresh the parts lists, so the
    ' edits and the refresh cover the same symbols.
    Dim SymbolIdColl As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection = CCommand.SelectAllSymbols(oDoc, True, True, True, True)
    Dim oTrans As Transaction = oDoc.Database.TransactionManager.StartTransaction
    ' The write lock covers every edit below and is released in the outer Finally before the
    ' transaction is disposed.
    Dim oDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = oDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
    Dim objModelProperties1 As Hydrawsystem.Properties
    Dim objAllAccessories As HyDrawSystem.Accessories
    Dim bCommitted As Boolean = False
    ' The inner Try aborts on any exception. Every symbol edited so far shares this one
    ' transaction, so all of those edits are rolled back together.
    Try
      Try
        Dim objInterface As Object

        For Each oID As Autodesk.AutoCAD.DatabaseServices.ObjectId In SymbolIdColl

          ' Opened for write because the Save calls below write the cleared values back onto this
          ' entity.
          Dim oObject As Entity = oTrans.GetObject(oID, OpenMode.ForWrite)

          ' The lookup key is the handle's numeric value written as a decimal string, so a handle
          ' whose value is 0x2A is looked up as "42".
          objInterface = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oID.Handle.Value.ToString)
          objModelProperties1 = New Properties
          If objInterface IsNot Nothing Then
            'We found the object in the system data, read data from it
            objModelProperties1 = objInterface.ModelData
          Else
            'No data in the system for this object, read from the drawing.
            'Used when there are multiple HyDraw products loaded in the same session and the symbol data is not read in the
            'Data Manager when loading the other product
            objModelProperties1 = oSymbolProperty.ReadModelProperties(oObject)
          End If

          ' A symbol with no model properties is not saved, and its entity is left as it was.
          If objModelProperties1.Count > 0 Then

            ' A property named Price is emptied, any other property with a Boolean datatype is
            ' emptied, and the rest are kept. For example, Price "120", a Boolean "True" and Size
            ' "DN50" become "", "" and "DN50".
            For i As Integer = 0 To objModelProperties1.PropertyCount - 1

              If objModelProperties1.Item(i).InternalName = "Price" Then
                objModelProperties1.Item(i).Value = String.Empty
              Else
                If objModelProperties1.Item(i).Datatype = PropertySpec.EnumDataType.Boolean Then
                  objModelProperties1.Item(i).Value = String.Empty
                End If

              End If

            Next

            ' Envelope entities are written through their own save path, and the same split is
            ' used for accessories below.
            If oSymbolProperty.IsEnvelope(oObject) = True Then
              oSymbolProperty.SaveEnvelopeModelProperties(oObject, objModelProperties1)
            Else
              oSymbolProperty.SaveModelProperties(oObject, objModelProperties1)
            End If

          End If

          ' Accessories come from the same source that was chosen for the model data: the system
          ' object if one was found, otherwise the drawing.
          If objInterface IsNot Nothing Then
            'We found the object in the system data, read data from it
            objAllAccessories = objInterface.Accessories
          Else
            'No data in the system for this object, read from the drawing.
            'Used when there are multiple HyDraw products loaded in the same session and the symbol data is not read in the
            'Data Manager when loading the other product
            objAllAccessories = oSymbolProperty.ReadAccessory(oObject)
          End If


          ' Each accessory's model data is cleared with the same Price-or-Boolean rule as the
          ' symbol's own properties.
          If objAllAccessories.Count > 0 Then

            For i As Integer = 0 To objAllAccessories.Count - 1
              For j As Integer = 0 To objAllAccessories.Item(i).ModelData.Count - 1
                If objAllAccessories.Item(i).ModelData(j).InternalName = "Price" Then
                  objAllAccessories.Item(i).ModelData(j).Value = String.Empty
                Else
                  If objAllAccessories.Item(i).ModelData(j).Datatype = PropertySpec.EnumDataType.Boolean Then
                    objAllAccessories.Item(i).ModelData(j).Value = String.Empty
                  End If
                End If

              Next

            Next

            If oSymbolProperty.IsEnvelope(oObject) = True Then
              oSymbolProperty.SaveEnvelopeAccessories(oObject, objAllAccessories)
            Else
              oSymbolProperty.SaveAccessories(oObject, objAllAccessories)
            End If

          End If

          ' Child items are visited only when the box was ticked and the entity passes
          ' IsValidSubSystem.
          If bIncludeChild = True Then
            If oSymbolProperty.IsValidSubSystem(oObject) = True Then
              ' This is an implicit conversion. If the entity is not a BlockReference it throws,
              ' and the inner Catch turns that into an abort.
              Dim oBlockRef As BlockReference = oObject
              ' Only entities directly inside the definition are visited, so children of a
              ' subsystem nested in another subsystem are not reached here.
              Dim oBT As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = oTrans.GetObject(oBlockRef.BlockTableRecord, OpenMode.ForRead)
              For Each oID1 As Autodesk.AutoCAD.DatabaseServices.ObjectId In oBT

                Dim oObject1 As Entity = oTrans.GetObject(oID1, OpenMode.ForWrite)

                ' Children live in the shared block definition, so the edits apply to every
                ' reference of it. If the same definition is visited twice, the values are already
                ' empty and clearing them again has no effect.
                If oSymbolProperty.IsValidSymbol(oObject1) = True Then
                  objInterface = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oObject1.Handle.Value.ToString)
                  objModelProperties1 = New Properties
                  If objInterface IsNot Nothing Then
                    'We found the object in the system data, read data from it
                    objModelProperties1 = objInterface.ModelData
                  Else
                    'No data in the system for this object, read from the drawing.
                    'Used when there are multiple HyDraw products loaded in the same session and the symbol data is not read in the
                    'Data Manager when loading the other product
                    objModelProperties1 = oSymbolProperty.ReadModelProperties(oObject1)
                  End If

                  If objModelProperties1.Count > 0 Then

                    For i As Integer = 0 To objModelProperties1.PropertyCount - 1

                      If objModelProperties1.Item(i).InternalName = "Price" Then
                        objModelProperties1.Item(i).Value = String.Empty
                      Else
                        If objModelProperties1.Item(i).Datatype = PropertySpec.EnumDataType.Boolean Then
                          objModelProperties1.Item(i).Value = String.Empty
                        End If

                      End If

                    Next

                    If oSymbolProperty.IsEnvelope(oObject1) = True Then
                      oSymbolProperty.SaveEnvelopeModelProperties(oObject1, objModelProperties1)
                    Else
                      oSymbolProperty.SaveModelProperties(oObject1, objModelProperties1)
                    End If

                  End If

                  If objInterface IsNot Nothing Then
                    'We found the object in the system data, read data from it
                    objAllAccessories = objInterface.Accessories
                  Else
                    'No data in the system for this object, read from the drawing.
                    'Used when there are multiple HyDraw products loaded in the same session and the symbol data is not read in the
                    'Data Manager when loading the other product
                    objAllAccessories = oSymbolProperty.ReadAccessory(oObject1)
                  End If


                  If objAllAccessories.Count > 0 Then

                    For i As Integer = 0 To objAllAccessories.Count - 1
                      For j As Integer = 0 To objAllAccessories.Item(i).ModelData.Count - 1
                        If objAllAccessories.Item(i).ModelData(j).InternalName = "Price" Then
                          objAllAccessories.Item(i).ModelData(j).Value = String.Empty
                        Else
                          If objAllAccessories.Item(i).ModelData(j).Datatype = PropertySpec.EnumDataType.Boolean Then
                            objAllAccessories.Item(i).ModelData(j).Value = String.Empty
                          End If
                        End If

                      Next

                    Next

                    If oSymbolProperty.IsEnvelope(oObject1) = True Then
                      oSymbolProperty.SaveEnvelopeAccessories(oObject1, objAllAccessories)
                    Else
                      oSymbolProperty.SaveAccessories(oObject1, objAllAccessories)
                    End If

                  End If

                ElseIf oSymbolProperty.IsEnvelope(oObject1) = True Then

                  ' Envelope entities that fail IsValidSymbol go through the same lookup, clearing
                  ' and save steps as valid child symbols.
                  objInterface = HyDrawCAD_ObjectsManager.HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oObject1.Handle.Value.ToString)
                  objModelProperties1 = New Properties
                  If objInterface IsNot Nothing Then
                    'We found the object in the system data, read data from it
                    objModelProperties1 = objInterface.ModelData
                  Else
                    'No data in the system for this object, read from the drawing.
                    'Used when there are multiple HyDraw products loaded in the same session and the symbol data is not read in the
                    'Data Manager when loading the other product
                    objModelProperties1 = oSymbolProperty.ReadModelProperties(oObject1)
                  End If

                  If objModelProperties1.Count > 0 Then

                    For i As Integer = 0 To objModelProperties1.PropertyCount - 1

                      If objModelProperties1.Item(i).InternalName = "Price" Then
                        objModelProperties1.Item(i).Value = String.Empty
                      Else
                        If objModelProperties1.Item(i).Datatype = PropertySpec.EnumDataType.Boolean Then
                          objModelProperties1.Item(i).Value = String.Empty
                        End If

                      End If

                    Next

                    If oSymbolProperty.IsEnvelope(oObject1) = True Then
                      oSymbolProperty.SaveEnvelopeModelProperties(oObject1, objModelProperties1)
                    Else
                      oSymbolProperty.SaveModelProperties(oObject1, objModelProperties1)
                    End If

                  End If

                  If objInterface IsNot Nothing Then
                    'We found the object in the system data, read data from it
                    objAllAccessories = objInterface.Accessories
                  Else
                    'No data in the system for this object, read from the drawing.
                    'Used when there are multiple HyDraw products loaded in the same session and the symbol data is not read in the
                    'Data Manager when loading the other product
                    objAllAccessories = oSymbolProperty.ReadAccessory(oObject1)
                  End If


                  If objAllAccessories.Count > 0 Then

                    For i As Integer = 0 To objAllAccessories.Count - 1
                      For j As Integer = 0 To objAllAccessories.Item(i).ModelData.Count - 1
                        If objAllAccessories.Item(i).ModelData(j).InternalName = "Price" Then
                          objAllAccessories.Item(i).ModelData(j).Value = String.Empty
                        Else
                          If objAllAccessories.Item(i).ModelData(j).Datatype = PropertySpec.EnumDataType.Boolean Then
                            objAllAccessories.Item(i).ModelData(j).Value = String.Empty
                          End If
                        End If

                      Next

                    Next

                    If oSymbolProperty.IsEnvelope(oObject1) = True Then
                      oSymbolProperty.SaveEnvelopeAccessories(oObject1, objAllAccessories)
                    Else
                      oSymbolProperty.SaveAccessories(oObject1, objAllAccessories)
                    End If

                  End If

                End If

              Next

            End If
          End If
        Next

        ' Once every symbol is done, drawing-wide accessories that belong to no symbol are read
        ' and cleared in the same transaction.
        objAllAccessories = oSymbolProperty.ReadSystemAccessory()

        If objAllAccessories.Count > 0 Then

          For i As Integer = 0 To objAllAccessories.Count - 1
            For j As Integer = 0 To objAllAccessories.Item(i).ModelData.Count - 1

              ' Called for each accessory property so the dialog keeps repainting during this
              ' loop.
              System.Windows.Forms.Application.DoEvents()
              System.Windows.Forms.Application.DoEvents()
              System.Windows.Forms.Application.DoEvents()
              System.Windows.Forms.Application.DoEvents()
              If objAllAccessories.Item(i).ModelData(j).InternalName = "Price" Then
                objAllAccessories.Item(i).ModelData(j).Value = String.Empty
              Else
                If objAllAccessories.Item(i).ModelData(j).Datatype = PropertySpec.EnumDataType.Boolean Then
                  objAllAccessories.Item(i).ModelData(j).Value = String.Empty
                End If
              End If

            Next

          Next

          oSymbolProperty.SaveSystemAccessory(objAllAccessories)

          ' Refreshes the manager's in-memory system accessories so that they match what was just
          ' saved.
          HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateSystsemAccessories()

        End If

        ' Reached only when every step above finished without an exception.
        oTrans.Commit()
        bCommitted = True
      Catch ex As Exception
        oTrans.Abort()
        Label1.Text = ex.Message
      End Try
    Finally
      oDocLock.Dispose()
      oTrans.Dispose()
    End Try
    ' Runs after the transaction is closed, using the same IDs, so the parts lists are built from
    ' the values just written.
    If bCommitted Then
      HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdatePartListTableforActiveSystem(SymbolIdColl, True)
    End If
    ' From here on the dialog is a message box: OK is hidden, and Cancel is relabeled OK and
    ' centered.
    butOk.Visible = False

    ' Enter now triggers the relabeled button, and its Cancel DialogResult closes the dialog.
    Me.AcceptButton = butCancel
    ' With a client width of 284 and a button width of 75 the result is 104.5, which the Integer
    ' Left property rounds to even as 104.
    butCancel.Left = (Me.ClientSize.Width - butCancel.Width) / 2
    butCancel.Text = resManager.GetString("OK")

    If bCommitted Then
      Label1.Text = resManager.GetString("PriceDataRemovedSuccessfully")
    End If
  End Sub

   Private Sub FStatus_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

      ' Runs on Shown, after the form's CenterScreen placement, so the utility adjusts the final
      ' position.
      Hydrawcad2024_utility.CUtility.GetFormLocationAsPerScreen(Me)

   End Sub
End Class
