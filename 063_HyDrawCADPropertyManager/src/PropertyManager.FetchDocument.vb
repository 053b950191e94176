Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry


Imports TalvaBex.DataLayer
Imports TalvaBex
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.VbStrConv
Imports HyDrawCAD_ObjectsManager
Imports Autodesk.AutoCAD.Colors
Imports ObvaRia.SymbolFunction
Imports HyDrawCAD_CommonFunction.CComputation
Imports HyDrawSystem
Imports ObvaRia


Imports HY_UnitConverter
Imports VestLocalization
Imports HyDrawCAD_CommonFunction.CCommand
Imports Autodesk.WindowsAPICodePack.Dialogs

Imports ObvaRia.CircuitFunction
Imports ObvaRia.CircuitBasic
Imports HyDraw.HyConst
Imports ObvaRia.Generator2D
Namespace Global.HyDrawCAD_PropertyManager

Partial Public Class PropertyManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Registered as the SelectDocuments command; UsePickSet lets a selection already made in the
    ''' drawing serve as the pick.
    ''' </summary>
    <CommandMethod("SelectDocuments", CommandFlags.UsePickSet)>
    Public Sub FetchDocument()

        ' Any exception in the flow is caught and its message shown before the command ends.
        Try

            oDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oSymbolProperty = New SymbolProperty(oDocument)

            ' The rest of the command runs only when exactly one object is returned, so zero or
            ' several picks end it quietly.
            Dim ids As ObjectIdCollection = HyDrawCAD_CommonFunction.CCommand.SelectSymbolsPortConnectionLinesWithActiveSelection(oDocument, False, True, True, True, False, "Select Symbol")

            If ids.Count = 1 Then

                'Get the component from document object
                Dim oComponent = New Object
                Dim oHydrwSystemTmp As HyDrawSystem.HyDSystem

                ' Uses the system object already held, if any; otherwise it looks one up by the
                ' document window's handle, so each drawing window maps to its own system.
                If oHydrwSystem Is Nothing Then
                    oHydrwSystemTmp = HyDrawObjectsManager.HyDSystemCol(oDocument.Window.Handle)
                Else
                    oHydrwSystemTmp = oHydrwSystem
                End If

                ' Looks the component up by the numeric value of the entity handle; Nothing means
                ' the system does not hold it yet, so it is read from the drawing below.
                oComponent = oHydrwSystemTmp.GetItembyID(ids(0).Handle.Value)

                oTransactionManager = oDocument.TransactionManager

                Dim acTrans As Transaction = oTransactionManager.StartTransaction
                Dim oEntity As Entity
                Try
                    ' Opened only for reading, and the transaction is disposed rather than committed,
                    ' because the entity is only inspected here.
                    oEntity = acTrans.GetObject(ids(0), OpenMode.ForRead)

                    ' Connector entities end the command at this point, after the transaction is
                    ' released.
                    If oSymbolProperty.IsHyDrawConnector(oEntity) Then
                        acTrans.Dispose()
                        Exit Sub
                    End If

                    If oComponent Is Nothing Then

                        ' Ports and other symbols need different object types before ReadData fills
                        ' them from the entity's stored data.
                        If oSymbolProperty.IsPortSymbol(oEntity) Then
                            oComponent = New Port
                        Else
                            oComponent = New Component
                        End If


                        oSymbolProperty.ReadData(ids(0), oComponent)

                    End If

                    acTrans.Dispose()
                Catch
                    acTrans.Dispose()
                    Throw
                End Try
                ' Set before the form is constructed, which is the same order SelectCavity needs,
                ' since its constructor reads this shared field.
                FLinkDocument.SetResourceManager(resManager)
                Dim oFLinkDocument As New FLinkDocument
                If oFLinkDocument.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim sPathName As String = oFLinkDocument.SelectedFileName
                    ' A blank or whitespace-only name means there is nothing to attach.
                    If sPathName.Trim <> String.Empty Then
                        ' Late-bound through Object, so this works for both Port and Component; a
                        ' missing collection is replaced by a new empty one.
                        Dim loc_oLinkedDocuments As LinkedDocuments = oComponent.LinkedData.LinkedDocuments
                        If loc_oLinkedDocuments Is Nothing Then loc_oLinkedDocuments = New LinkedDocuments
                        ocomponentdata = New ComponentData
                        ' Queries document records by path with an empty first filter; only the
                        ' first returned row is added, so extra matches are ignored and no match
                        ' adds nothing.
                        Dim loc_dt As DataTable = ocomponentdata.GetDocuments(String.Empty, sPathName)
                        If loc_dt IsNot Nothing Then
                            If loc_dt.Rows.Count > 0 Then
                                loc_oLinkedDocuments.Add(PopulateLinkedDoc(loc_dt.Rows(0)))
                            End If
                        End If
                        ' Written back even when nothing was added, in which case it reassigns the
                        ' same collection or a new empty one.
                        oComponent.LinkedData.LinkedDocuments = loc_oLinkedDocuments
                        oSymbolProperty.SavelinkedData(oEntity, oComponent.LinkedData)

                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub



End Class
End Namespace
