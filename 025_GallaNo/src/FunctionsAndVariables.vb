Imports System.Runtime.InteropServices
Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Reflection


''' <summary>
''' Gathers hydraulic symbol block references from the active drawing, either all those carrying
''' VESTHyDraw xdata or the ones the user picks, and passes each through
''' IsValidSymbolAndIncludedInPartsList. Every check opens the entity read-only in its own short
''' transaction and leaves the classification to the SymbolProperty instance passed in, so callers
''' must supply one. ReadSymbolAccessories uses the same transaction pattern to read a symbol's
''' accessory data. Exceptions inside these transactions are caught and returned as a negative or
''' empty result rather than thrown.
''' </summary>
Module FunctionsAndVariables
    Dim oResManager As VestLocalization.ResManager

    Friend Const SelectedBackColor As Integer = 6936057

    ''' <summary>
    ''' Scans the whole drawing without prompting; the filter keeps only block references whose
    ''' xdata is registered to VESTHyDraw.
    ''' </summary>
    Friend Function SelectAllSymbols(ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal oSymbolProperty As ObvaRia.SymbolProperty) As ObjectIdCollection
        Dim oTypeValues(1) As TypedValue
        oTypeValues.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
        oTypeValues.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 1)
        Dim oSelectionFilter As New SelectionFilter(oTypeValues)

        Dim PromptSelectionResult = acDoc.Editor.SelectAll(oSelectionFilter)
        Dim IdCollection As New ObjectIdCollection
        ' Any status other than OK, for example when nothing matches the filter, returns an empty
        ' collection rather than Nothing.
        If PromptSelectionResult.Status = PromptStatus.OK Then
            Dim ObjectIdArray() As ObjectId = PromptSelectionResult.Value.GetObjectIds()
            For Each SymbolId In ObjectIdArray
                ' Each id is checked in a separate transaction, so one transaction is opened per
                ' candidate symbol.
                If IsValidSymbolAndIncludedInPartsList(oSymbolProperty, SymbolId, acDoc) Then IdCollection.Add(SymbolId)
            Next

        End If

        Return IdCollection
    End Function

    ''' <summary>
    ''' Prompts the user; True means the selection completed, even if every picked object was then
    ''' rejected and the collection is empty.
    ''' </summary>
    Friend Function SelectSymbols(ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef ObjIdCollection As ObjectIdCollection, ByVal oSymbolProperty As ObvaRia.SymbolProperty) As Boolean
        Dim oResManager As New VestLocalization.ResManager

        Dim oTypeValues(3) As TypedValue
        oTypeValues.SetValue(New TypedValue(DxfCode.Operator, "<OR"), 0)
        oTypeValues.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDraw"), 1)
        oTypeValues.SetValue(New TypedValue(DxfCode.ExtendedDataRegAppName, "VESTHyDrawEnv"), 2)
        oTypeValues.SetValue(New TypedValue(DxfCode.Operator, "OR>"), 3)
        Dim oSelectionFilter As New SelectionFilter(oTypeValues)
        Dim oSelectionOption As New PromptSelectionOptions
        oSelectionOption.MessageForAdding = oResManager.GetString("SelectSymbols")
        ' Picking the same object twice adds it only once.
        oSelectionOption.AllowDuplicates = False

        Dim PromptSelectionResult = acDoc.Editor.GetSelection(oSelectionOption, oSelectionFilter)
        If PromptSelectionResult.Status = PromptStatus.OK Then
            Dim ObjectIdArray() As ObjectId = PromptSelectionResult.Value.GetObjectIds()
            ' The caller's collection is replaced only on success; on cancel or error it keeps
            ' whatever it held before.
            ObjIdCollection = New ObjectIdCollection
            For Each SymbolId In ObjectIdArray
                If IsValidSymbolAndIncludedInPartsList(oSymbolProperty, SymbolId, acDoc) Then ObjIdCollection.Add(SymbolId)
            Next
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Port symbols pass outright, non-component symbols pass only when they belong to a valid
    ''' subsystem, and other valid symbols or envelopes pass when flagged for the parts list;
    ''' anything else returns False.
    ''' </summary>
    Public Function IsValidSymbolAndIncludedInPartsList(ByVal oSymbolProperty As ObvaRia.SymbolProperty, ByVal SymbolId As ObjectId, ByVal acDoc As Document) As Boolean
        Dim IsValidSymbol As Boolean = False
        Using oTransaction As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim acEnt As Entity = oTransaction.GetObject(SymbolId, OpenMode.ForRead)
                If oSymbolProperty.IsValidSymbol(acEnt) Then
                    If oSymbolProperty.IsPortSymbol(acEnt) Then
                        IsValidSymbol = True
                    ElseIf oSymbolProperty.IsNoneComponentSymbol(acEnt) Then
                        If oSymbolProperty.IsValidSubSystem(acEnt) Then IsValidSymbol = True Else IsValidSymbol = False
                    Else
                        IsValidSymbol = oSymbolProperty.IsIncludedinPartList(acEnt)
                    End If
                ElseIf oSymbolProperty.IsEnvelope(acEnt) Then
                    IsValidSymbol = oSymbolProperty.IsIncludedinPartList(acEnt)
                End If
                oTransaction.Commit()

            Catch ex As Exception
                ' Any exception while opening or classifying the entity ends up here, so the
                ' method returns False instead of throwing.
                oTransaction.Abort()
            End Try
        End Using
        Return IsValidSymbol
    End Function

    ''' <summary>
    ''' Returns Nothing when the entity cannot be opened or reading its accessories throws.
    ''' </summary>
    Friend Function ReadSymbolAccessories(ByVal oSymbolProperty As ObvaRia.SymbolProperty, ByVal SymbolId As ObjectId, ByVal acDoc As Document) As HyDrawSystem.Accessories
        Dim oAccessories As HyDrawSystem.Accessories = Nothing
        Using oTransaction As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            Try
                Dim acEnt As Entity = oTransaction.GetObject(SymbolId, OpenMode.ForRead)
                oAccessories = oSymbolProperty.ReadAccessory(acEnt)
                oTransaction.Commit()

            Catch ex As Exception
                oTransaction.Abort()
            End Try
        End Using
        Return oAccessories
    End Function


End Module
