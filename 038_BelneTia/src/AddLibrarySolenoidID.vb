Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Adds a solenoid ID to the library symbol drawn in the active drawing: an attribute definition
''' "Solenoid&lt;n&gt;ID" in model space, n one past the solenoid IDs the symbol already holds, with
''' the ID as its default text. Symbols made from the drawing carry it as the attribute that SI
''' and ReadSolenoidID read.
''' </summary>
Public Class AddLibrarySolenoidID
    Public Sub AddSolenoidID(ByVal SolenoidID As String)
        Dim acDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Using acDoc.LockDocument()
            Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim acModel As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim Tags As New List(Of String)
                For Each oId As ObjectId In acModel
                    Dim oAttDef As AttributeDefinition = TryCast(acTrans.GetObject(oId, OpenMode.ForRead), AttributeDefinition)
                    If oAttDef IsNot Nothing Then Tags.Add(oAttDef.Tag)
                Next
                Dim SolIndex As Integer = 1
                While Tags.Contains("Solenoid" & SolIndex & "ID")
                    SolIndex += 1
                End While
                Dim attDef As New AttributeDefinition()
                attDef.SetDatabaseDefaults(acDoc.Database)
                attDef.Tag = "Solenoid" & SolIndex & "ID"
                attDef.Prompt = attDef.Tag
                attDef.TextString = SolenoidID
                attDef.Preset = True
                acModel.AppendEntity(attDef)
                acTrans.AddNewlyCreatedDBObject(attDef, True)
                acTrans.Commit()
            End Using
        End Using
    End Sub
End Class
