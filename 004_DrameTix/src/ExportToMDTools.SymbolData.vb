Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml
Imports Autodesk.Windows
Imports HyDrawCAD.BaseObjects
Imports HyDrawCAD.Common
Imports HyDrawCAD.CommonFunction
Imports HyDrawCAD.CommonFunction.FileImportExport
Imports HyDrawCAD.ExceptionManager
Imports HyDrawCAD.Networking
Imports HyDrawCAD.Windows
Imports HyDrawSystem
Imports VelviNex

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime


Partial Public Class ExportToMDTools
    Inherits System.Windows.Forms.UserControl

#Region " Declaration "
#End Region

#Region " Property & consts "
    Private Const QMsymbolDataAppName As String = "QMProperties"
#End Region


    ''' <summary>
    ''' Counts the PORT block references placed directly in the symbol's block definition and stores
    ''' that count as NoOfPorts, unless the cavity itself is a port, in which case it stores 1. It
    ''' then parses the XML held in the reference's XData under QMsymbolDataAppName and copies ten
    ''' elements into the symbol's InternalProperties. The argument is late-bound, so it must expose
    ''' Symbol.ShapeID and InternalProperties with every key written below.
    ''' </summary>
    Private Sub SetQMDataFromSymbol(HydrawCompOrPort As Object)
        Dim oTrans As Transaction
        Dim oBTRec As BlockTableRecord
        Dim oBlkRef As BlockReference
        Dim oResBuf As ResultBuffer
        ' The Using block disposes the transaction on every exit path. It is never committed,
        ' which suits a method that only opens database objects for read and writes to
        ' InternalProperties rather than to the drawing.
        oTrans = acDoc.Database.TransactionManager.StartTransaction()
        Using oTrans
            Try
                oBlkRef = GetEntityFromHandle(oTrans, HydrawCompOrPort.Symbol.ShapeID)
                If oBlkRef Is Nothing Then Exit Sub
                oBTRec = oTrans.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForRead)
                ' Only the block definition's own entities are enumerated, not the contents of
                ' nested blocks. A definition holding three PORT references and a nested block
                ' that itself holds two more gives crPort = 3.
                Dim enumContents As BlockTableRecordEnumerator = oBTRec.GetEnumerator
                Dim crPort As Integer = 0
                While enumContents.MoveNext
                    Dim oChildEntities As DBObject = oTrans.GetObject(enumContents.Current, OpenMode.ForRead)
                    If TypeOf oChildEntities Is BlockReference Then
                        Dim eCurBlckRef = CType(oChildEntities, BlockReference)
                        ' The name is upper-cased before the comparison, so nested blocks named
                        ' "Port" or "port" are counted too.
                        If eCurBlckRef.Name.ToUpper = SymbolPortBlockName Then
                            crPort = crPort + 1
                        End If
                    End If
                End While
                ' Unlike the block-name test, this comparison is case-sensitive. It gives a port
                ' cavity 1 whatever crPort holds.
                If HydrawCompOrPort.InternalProperties.Item("CavityType").Value = SymbolPortBlockName Then
                    HydrawCompOrPort.InternalProperties.Item("NoOfPorts").Value = 1
                Else
                    HydrawCompOrPort.InternalProperties.Item("NoOfPorts").Value = crPort
                End If
                ' The XData is read from the block reference, so each inserted symbol can carry
                ' its own values.
                oResBuf = oBlkRef.GetXDataForApplication(QMsymbolDataAppName)
                If Not oResBuf Is Nothing Then
                    Dim xDataString As String = GetStrFromBuffer(oResBuf)
                    If xDataString.Trim <> String.Empty Then
                        Dim Vdoc As New XmlDocument
                        ' LoadXml throws XmlException on text that isn't well-formed XML, and
                        ' neither Catch in this method handles that type, so it passes to the
                        ' caller.
                        Vdoc.LoadXml(xDataString)
                        If Vdoc.ChildNodes.Count > 0 Then
                            Dim DocElement As XmlNode = Vdoc.ChildNodes.Item(0)
                            If DocElement.ChildNodes.Count > 0 Then
                                ' Each tag is looked up anywhere in the document, and the first
                                ' match is used. When a tag is absent, that property keeps its
                                ' current value and copying continues with the next tag.
                                Try

                                    HydrawCompOrPort.InternalProperties.Item("QMCavityName").Value = GetElementTextOrDefault(Vdoc, "QMCavityName", HydrawCompOrPort.InternalProperties.Item("QMCavityName").Value)
                                    HydrawCompOrPort.InternalProperties.Item("FaceConstraints").Value = GetElementTextOrDefault(Vdoc, "FaceConstraints", HydrawCompOrPort.InternalProperties.Item("FaceConstraints").Value)
                                    HydrawCompOrPort.InternalProperties.Item("StampingText").Value = GetElementTextOrDefault(Vdoc, "StampingText", HydrawCompOrPort.InternalProperties.Item("StampingText").Value)
                                    HydrawCompOrPort.InternalProperties.Item("TypeOfCompOutline").Value = GetElementTextOrDefault(Vdoc, "TypeOfCompOutline", HydrawCompOrPort.InternalProperties.Item("TypeOfCompOutline").Value)
                                    ' The XML element is named CompOutline but is stored under the
                                    ' ComponentOutline property key.
                                    HydrawCompOrPort.InternalProperties.Item("ComponentOutline").Value = GetElementTextOrDefault(Vdoc, "CompOutline", HydrawCompOrPort.InternalProperties.Item("ComponentOutline").Value)
                                    HydrawCompOrPort.InternalProperties.Item("FPEnvelopeAngle").Value = GetElementTextOrDefault(Vdoc, "FPEnvelopeAngle", HydrawCompOrPort.InternalProperties.Item("FPEnvelopeAngle").Value)

                                    HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge1").Value = GetElementTextOrDefault(Vdoc, "Constraint_W_Edge1", HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge1").Value)
                                    HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge2").Value = GetElementTextOrDefault(Vdoc, "Constraint_W_Edge2", HydrawCompOrPort.InternalProperties.Item("Constraint_W_Edge2").Value)
                                    HydrawCompOrPort.InternalProperties.Item("Constraint_W_Cavity_ID1").Value = GetElementTextOrDefault(Vdoc, "Constraint_W_Cavity_ID1", HydrawCompOrPort.InternalProperties.Item("Constraint_W_Cavity_ID1").Value)
                                    HydrawCompOrPort.InternalProperties.Item("UseMaxPortDia").Value = GetElementTextOrDefault(Vdoc, "UseMaxPortDia", HydrawCompOrPort.InternalProperties.Item("UseMaxPortDia").Value)

                                Catch ex As System.NullReferenceException
                                End Try
                            End If
                        End If
                    End If
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' Only AutoCAD runtime exceptions reach here. The transaction is aborted, and the
                ' properties already written stay as they are.
                oTrans.Abort()
            End Try
        End Using
    End Sub

    Private Function GetElementTextOrDefault(Vdoc As XmlDocument, tagName As String, defaultValue As Object) As Object
        Dim oNode As XmlNode = Vdoc.GetElementsByTagName(tagName).Item(0)
        If oNode Is Nothing Then Return defaultValue
        Return oNode.InnerText
    End Function

    ''' <summary>
    ''' Returns the text of the first element named oPropName in the XML stored in blkRef's XData
    ''' under QMsymbolDataAppName. It returns String.Empty when there is no XData, the string is
    ''' blank, the root has no children or the element is missing. blkRef must already be open,
    ''' since the transaction started here is used only to abort it.
    ''' </summary>
    Private Function ReadUserPropValue(blkRef As BlockReference, oPropName As String) As String
        Dim oTrans As Transaction
        oTrans = acDoc.Database.TransactionManager.StartTransaction()
        Using oTrans
            Try
                Dim oResBuf As ResultBuffer
                oResBuf = blkRef.GetXDataForApplication(QMsymbolDataAppName)
                If Not oResBuf Is Nothing Then
                    Dim xDataString As String = GetStrFromBuffer(oResBuf)
                    If xDataString.Trim <> String.Empty Then
                        Dim Vdoc As New XmlDocument
                        Vdoc.LoadXml(xDataString)
                        If Vdoc.ChildNodes.Count > 0 Then
                            Dim DocElement As XmlNode = Vdoc.ChildNodes.Item(0)
                            If DocElement.ChildNodes.Count > 0 Then
                                Try
                                    ' Returning from inside the Using block still disposes the
                                    ' transaction.
                                    Return Vdoc.GetElementsByTagName(oPropName).Item(0).InnerText
                                Catch ex As System.NullReferenceException
                                End Try
                            End If
                        End If
                    End If
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                oTrans.Abort()
            End Try
        End Using
        Return String.Empty
    End Function

    ''' <summary>
    ''' Turns a handle string into an ObjectId and opens that object for read in the caller's
    ''' transaction, returning Nothing when AutoCAD raises an exception while opening it. The caller
    ''' owns the transaction, and the result is valid only while that transaction is open.
    ''' </summary>
    Private Function GetEntityFromHandle(oTrans As Transaction, EntityHandleValue As String) As BlockReference
        Dim lCritical As Integer
        Dim oBTrec As BlockTableRecord
        Dim oObjID As ObjectId

        ' CLng reads the handle string as a number, and a non-numeric string throws before the
        ' Try. Passing False asks GetObjectId not to create an ID when the handle is not found.
        oObjID = acDoc.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(CLng(EntityHandleValue)), lCritical)
        Try
            Return oTrans.GetObject(oObjID, OpenMode.ForRead)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Finally

        End Try
        ' Reached only when GetObject raised an AutoCAD runtime exception.
        Return Nothing
    End Function

    ''' <summary>
    ''' Setting Handled suppresses the listed characters, which include the characters Windows
    ''' forbids in file names plus several punctuation marks. Every other key, including Backspace,
    ''' passes through unchanged.
    ''' </summary>
    Private Sub DWGnoTxtBox_KeyPress(sender As Object, e As KeyPressEventArgs)
        If e.KeyChar = "/" Or e.KeyChar = "\" Or e.KeyChar = ":" Or e.KeyChar = "*" Or e.KeyChar = "?" Or e.KeyChar = """" _
                Or e.KeyChar = "<" Or e.KeyChar = ">" Or e.KeyChar = "|" Or e.KeyChar = "!" Or e.KeyChar = "@" Or e.KeyChar = "$" Or _
                e.KeyChar = "%" Or e.KeyChar = "^" Or e.KeyChar = "&" Or e.KeyChar = "`" Or e.KeyChar = "~" Or e.KeyChar = ";" _
                Or e.KeyChar = "#" Then
            e.Handled = True
        End If
    End Sub

#Region "CROSS PILOT DATA"

    ''' <summary>
    ''' Creates one CrossPilotConnection for each pair of non-footprint components linked through
    ''' XPilotPairItemID and adds it to Manifold. Each member of a pair is recorded in
    ''' PilotCollection so the partner does not start a second connection. Both cavities of a pair
    ''' end with the higher of their two FacePreference values. The function always returns True,
    ''' because lookup failures become zero values instead of errors.
    ''' </summary>
    Private Function AddCrossPilotData() As Boolean
        ' Supplies fallback centre distance and angle hole diameter values, looked up by cavity
        ' name, when a component leaves its own values empty.
        Dim ObjcrossPilotConfig As New CrossPilotConfig

        ' Keys are item IDs. Collection.Add raises ArgumentException if a key is already present,
        ' for example when two different components name the same partner.
        Dim PilotCollection As New Collection
        Dim pilotPortNo As String
        Dim connectingPortNo As String

        ' The last index is never a starting point: with 5 components, indices 0 to 3 are
        ' examined, and index 4 joins a pair only as a partner.
        For iComp As Integer = 0 To hydSysComp.Count - 2
            If Not PilotCollection.Contains(hydSysComp(iComp).Symbol.ItemID.Value) Then
                ' Only an IsFootPrint value of "FALSE" (in any letter case) is processed; any
                ' other value skips the component.
                If hydSysComp(iComp).InternalProperties.Item("IsFootPrint").Value.ToUpper = "FALSE" Then
                    If hydSysComp(iComp).InternalProperties.PropertyExists("XPilotPairItemID") Then
                        Dim currentPilotID As String = hydSysComp(iComp).Symbol.ItemID.Value
                        Dim PairItemID As String = hydSysComp(iComp).InternalProperties.Item("XPilotPairItemID").Value

                        ' An empty string in any of these three properties means the value falls
                        ' back to the config table or to the connection's default.
                        Dim centerDistance As String = hydSysComp(iComp).InternalProperties.Item("CenterDistance").Value
                        Dim AngleHoleDia As String = hydSysComp(iComp).InternalProperties.Item("AngleHoleDia").Value
                        Dim AlignCavity As String = hydSysComp(iComp).InternalProperties.Item("AlignCavity").Value

                        Dim objCrossPilotConnection As New CrossPilotConnection
                        objCrossPilotConnection.Cavity1ID = Manifold.GetCavityByComponentID(currentPilotID).CavityID
                        objCrossPilotConnection.Cavity2ID = Manifold.GetCavityByComponentID(PairItemID).CavityID
                        If centerDistance <> String.Empty Then
                            objCrossPilotConnection.CenterToCenterDistance = centerDistance
                        Else
                            ' The unit is chosen by case-insensitive comparison of LengthUnit with
                            ' "INCH", and anything else takes the metric value. An empty config
                            ' value or any exception during the lookup sets the distance to 0.
                            Try
                                If Manifold.LengthUnit.ToUpper = "INCH" Then
                                    If ObjcrossPilotConfig.CrossPilotConfigData(Manifold.GetCavityByComponentID(currentPilotID).CavityName).CenterToCenterDistanceImperial = "" Then
                                        objCrossPilotConnection.CenterToCenterDistance = 0
                                    Else
                                        objCrossPilotConnection.CenterToCenterDistance = ObjcrossPilotConfig.CrossPilotConfigData(Manifold.GetCavityByComponentID(currentPilotID).CavityName).CenterToCenterDistanceImperial
                                    End If
                                Else
                                    If ObjcrossPilotConfig.CrossPilotConfigData(Manifold.GetCavityByComponentID(currentPilotID).CavityName).CenterToCenterDistanceMetric = "" Then
                                        objCrossPilotConnection.CenterToCenterDistance = 0
                                    Else
                                        objCrossPilotConnection.CenterToCenterDistance = ObjcrossPilotConfig.CrossPilotConfigData(Manifold.GetCavityByComponentID(currentPilotID).CavityName).CenterToCenterDistanceMetric
                                    End If
                                End If
                            Catch ex As System.Exception
                                objCrossPilotConnection.CenterToCenterDistance = 0
                            End Try

                        End If
                        If AngleHoleDia <> String.Empty Then
                            objCrossPilotConnection.AngleHoleDia = AngleHoleDia
                        Else
                            Try
                                If Manifold.LengthUnit.ToUpper = "INCH" Then
                                    ' The imperial value is tested against 0 and the metric value
                                    ' against an empty string. Either test leads to 0, the same
                                    ' result as the Catch.
                                    If ObjcrossPilotConfig.CrossPilotConfigData(Manifold.GetCavityByComponentID(currentPilotID).CavityName).AngleHoleDiaImperial = 0 Then
                                        objCrossPilotConnection.AngleHoleDia = 0
                                    Else
                                        objCrossPilotConnection.AngleHoleDia = ObjcrossPilotConfig.CrossPilotConfigData(Manifold.GetCavityByComponentID(currentPilotID).CavityName).AngleHoleDiaImperial
                                    End If
                                Else
                                    If ObjcrossPilotConfig.CrossPilotConfigData(Manifold.GetCavityByComponentID(currentPilotID).CavityName).AngleHoleDiaMetric = "" Then
                                        objCrossPilotConnection.AngleHoleDia = 0
                                    Else
                                        objCrossPilotConnection.AngleHoleDia = ObjcrossPilotConfig.CrossPilotConfigData(Manifold.GetCavityByComponentID(currentPilotID).CavityName).AngleHoleDiaMetric
                                    End If
                                End If
                            Catch ex As System.Exception
                                objCrossPilotConnection.AngleHoleDia = 0
                            End Try

                        End If

                        ' When AlignCavity is empty, AlignCavities keeps whatever value a new
                        ' CrossPilotConnection starts with.
                        If AlignCavity <> String.Empty Then
                            objCrossPilotConnection.AlignCavities = AlignCavity
                        End If

                        ' Both port numbers come from the starting component only; the partner's
                        ' own port properties are not read.
                        objCrossPilotConnection.PilotPort = hydSysComp(iComp).InternalProperties.Item("PilotPortNumber").Value
                        objCrossPilotConnection.ConnectingPort = hydSysComp(iComp).InternalProperties.Item("ConnectingPortNumber").Value
                        Manifold.AddCrossPilotConnection(objCrossPilotConnection)
                        objCrossPilotConnection = Nothing
                        ' Adding the partner as well stops the loop from building a second,
                        ' mirrored connection when it reaches the partner's index.
                        PilotCollection.Add(currentPilotID, currentPilotID)
                        PilotCollection.Add(PairItemID, PairItemID)
                        ' The larger preference is copied onto the other cavity. With current 2
                        ' and partner 5, current becomes 5. With values that are equal, or with
                        ' current higher, the partner takes current's value.
                        If Manifold.GetCavityByComponentID(PairItemID).FacePreference > Manifold.GetCavityByComponentID(currentPilotID).FacePreference Then
                            Manifold.GetCavityByComponentID(currentPilotID).FacePreference = Manifold.GetCavityByComponentID(PairItemID).FacePreference
                        Else
                            Manifold.GetCavityByComponentID(PairItemID).FacePreference = Manifold.GetCavityByComponentID(currentPilotID).FacePreference
                        End If
                    End If
                End If
            End If
        Next
        Return True
    End Function

#End Region

End Class
