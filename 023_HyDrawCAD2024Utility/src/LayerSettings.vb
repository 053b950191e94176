Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors

Partial Public Class LayerSettings
    Private Const LayerDataAppName As String = "HyDrawLayerData"

    ''' <summary>
    ''' Gives each layer without HyDrawLayerData XData its colour and line weight, the fixed ISO
    ''' values for the HyDraw layers (LoadISOLayersinXData), for ChangeSymbolTOColor to restore.
    ''' </summary>
    Public Sub GenerateLayerXData(acDoc As Document)
        WriteLayerXData(acDoc, False)
    End Sub

    ''' <summary>
    ''' While the symbols are shown in colour, records each layer's present colour and line weight,
    ''' so that a user's layer changes are what ChangeSymbolTOColor restores. A layer that the
    ''' non-colour style has set (ColorMethod.None) keeps what it holds.
    ''' </summary>
    Public Sub UpdateLayerXData(acDoc As Document, IsColor As Boolean)
        If IsColor Then WriteLayerXData(acDoc, True)
    End Sub

    Private Sub WriteLayerXData(acDoc As Document, UseCurrent As Boolean)
        Using acLock As DocumentLock = acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim acRegAppTbl As RegAppTable = acTrans.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForRead)
                If Not acRegAppTbl.Has(LayerDataAppName) Then
                    acRegAppTbl.UpgradeOpen()
                    Dim acRegApp As New RegAppTableRecord With {.Name = LayerDataAppName}
                    acRegAppTbl.Add(acRegApp)
                    acTrans.AddNewlyCreatedDBObject(acRegApp, True)
                End If
                Dim Layertbl As LayerTable = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
                For Each LayerID As ObjectId In Layertbl
                    Dim LayerTblRec As LayerTableRecord = acTrans.GetObject(LayerID, OpenMode.ForWrite)
                    Dim HasData As Boolean = LayerTblRec.GetXDataForApplication(LayerDataAppName) IsNot Nothing
                    Dim myResBuffer As New ResultBuffer(New TypedValue(1001, LayerDataAppName))
                    If UseCurrent AndAlso Not (HasData AndAlso LayerTblRec.Color.ColorMethod = ColorMethod.None) Then
                        myResBuffer.Add(New TypedValue(1000, LayerTblRec.Color.ColorIndex.ToString))
                        myResBuffer.Add(New TypedValue(1000, LayerTblRec.LineWeight.ToString))
                        LayerTblRec.XData = myResBuffer
                    ElseIf Not UseCurrent AndAlso Not HasData Then
                        LoadISOLayersinXData(LayerTblRec, myResBuffer, True)
                        LayerTblRec.XData = myResBuffer
                    End If
                Next
                acTrans.Commit()
            End Using
        End Using
    End Sub
End Class
