Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports VestLocalization
Imports HyDrawCAD2024_Utility
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Namespace Global.HyDrawCAD_CommonFunction

Public Class MiscMethods

#Region "Common Functions"

    Private oResManager As New ResManager
    ''' <summary>Shows the command prompt again after a dialog or message (the editor's PostCommandPrompt).</summary>
    Public Shared Sub acedPostCommandPrompt()
        Dim oDoc As Document = acApp.DocumentManager.MdiActiveDocument
        If oDoc IsNot Nothing Then oDoc.Editor.PostCommandPrompt()
    End Sub

    Public Shared Function AttributeBounds(attribute As AttributeReference) As Extents3d
        Dim attBox As Extents3d
        ' Returns the box the attribute text occupies, found one of three ways. Non-empty
        ' single-line text uses its own geometric extents. A multiline attribute uses the
        ' extents of its MText, or returns the default Extents3d when there is no MText. Any
        ' other case, an empty single-line attribute, gets a placeholder box built from its
        ' position and height.
        If attribute.TextString <> "" And attribute.IsMTextAttribute = False Then
            attBox = attribute.GeometricExtents()
        Else
            If attribute.IsMTextAttribute Then
                Dim obj As MText = attribute.MTextAttribute
                If obj Is Nothing Then
                    Return Nothing
                End If
                attBox = obj.GeometricExtents
            Else
                ' Placeholder width is twice the height, rounded by CInt to the nearest
                ' integer with ties to even. For example, height 2.5 at position (10,20) gives
                ' width 5 and the box (10,20)-(15,22.5), while height 1.25 gives width 2.
                Dim textWidth As Integer = CInt(attribute.Height * 2)
                Dim maxPoint As New Geometry.Point3d(attribute.Position.X + textWidth, attribute.Position.Y + attribute.Height, 0)
                Dim minPoint As New Geometry.Point3d(attribute.Position.X, attribute.Position.Y, 0)
                attBox = New Extents3d(minPoint, maxPoint)
            End If
        End If
        Return attBox
    End Function

    ''' <summary>
    ''' Loads the linetype only when the table does not already have it, trying the first .lin
    ''' file and falling back to the second. Any error, including a failure of the fallback, is
    ''' caught here, so afterwards the caller cannot tell whether the linetype exists.
    ''' </summary>
    Public Shared Sub LoadLinetype(acDoc As Document, ByVal sLineTypName As String, acTrans As Transaction)
        Try
            Dim acLineTypeTbl As LinetypeTable
            acLineTypeTbl = DirectCast(acTrans.GetObject(acDoc.Database.LinetypeTableId, OpenMode.ForRead), LinetypeTable)

            If Not acLineTypeTbl.Has(sLineTypName) Then
                Try
                    acDoc.Database.LoadLineTypeFile(sLineTypName.ToUpperInvariant, "HyDrawiso.lin")
                Catch
                    acDoc.Database.LoadLineTypeFile(sLineTypName.ToUpperInvariant, "HyDraw.lin")
                End Try


            End If
        Catch ex As Exception
            sLineTypName = "Continuous"
        End Try
    End Sub

    ''' <summary>
    ''' Returns the registered application name of the first such entry in the entity's xdata.
    ''' Without xdata it falls back to text content or tag by exact runtime type. The exact-type
    ''' test matters because AttributeReference derives from DBText: an attribute reaches its
    ''' own branch and returns its Tag, not its TextString. Any other type, or xdata with no
    ''' application name, yields Nothing.
    ''' </summary>
    Public Shared Function GetSolTagValueFromXData(ByVal entity As Entity) As String
        Dim xDataTypes As ResultBuffer = entity.XData
        If xDataTypes IsNot Nothing Then
            Dim xdataEnum As ResultBufferEnumerator = xDataTypes.GetEnumerator()
            While xdataEnum.MoveNext()
                Dim typedVal As TypedValue = xdataEnum.Current
                If typedVal.TypeCode = DxfCode.ExtendedDataRegAppName Then
                    Return typedVal.Value.ToString
                End If
            End While
        Else
            If (entity.GetType() Is GetType(DBText)) Then
                Dim dbTextEnt As DBText = CType(entity, DBText)
                Return dbTextEnt.TextString

            ElseIf (entity.GetType() Is GetType(MText)) Then
                Dim mtextbox As MText = CType(entity, MText)
                Return mtextbox.Text
            ElseIf (entity.GetType() Is GetType(AttributeReference)) Then
                Dim attref As AttributeReference = CType(entity, AttributeReference)
                Return attref.Tag
            ElseIf (entity.GetType() Is GetType(AttributeDefinition)) Then
                Dim attdef As AttributeDefinition = CType(entity, AttributeDefinition)
                Return attdef.Tag
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds a model-space DBText (colour index 2) carrying xdata under a per-solenoid
    ''' application name, so the label can later be found by that name. ExistingOrNewPosition is
    ''' ByRef because it can be moved for a following function label. The outer Catch swallows
    ''' every error, so the caller gets no signal of failure.
    ''' </summary>
    Public Shared Sub AddNewSolenoidID(ByVal acDoc As Document, ByVal PropValue As String, ByVal show As Boolean,
                                       ByRef ExistingOrNewPosition As Geometry.Point3d, ByRef resManager As ResManager,
                                       ByRef DrawingSettings As Settings,
                                       Optional ByVal alsoAddFunc As Boolean = False,
                                       Optional ByVal entireTag As Boolean = False,
                                       Optional ByVal textString As String = "")
        Dim sRegAppName As String
        Try
            ' With entireTag False the name is built from the property, for example PropValue
            ' "A" gives "SolenoidAID" and the text shows "A". With entireTag True, PropValue
            ' is used verbatim as the name and textString becomes the label.
            If entireTag = False Then
                sRegAppName = String.Concat("Solenoid", PropValue, "ID")
            ElseIf entireTag = True Then
                sRegAppName = PropValue
            End If


            Using acDoc.LockDocument
                Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction

                Try
                    Dim acBlkTbl As BlockTable
                    Dim acTblEnt As DBText = Nothing
                    acBlkTbl = DirectCast(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim acBlkTblRec As BlockTableRecord = DirectCast(acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                    acTblEnt = New DBText()
                    acTblEnt.SetDatabaseDefaults()
                    acTblEnt.Height = DrawingSettings.DisplaySolenoidTextSize
                    acTblEnt.Rotation = 0

                    If True = entireTag Then
                        acTblEnt.TextString = textString
                    Else
                        acTblEnt.TextString = PropValue
                    End If
                    acTblEnt.ColorIndex = 2
                    acTblEnt.Position = ExistingOrNewPosition
                    Dim xdata As ResultBuffer
                    Dim acRegAppTbl As RegAppTable

                    ' The xdata layout is the application name, two fixed strings, then the
                    ' show flag as a 32-bit integer. The flag is only stored here; the text's
                    ' Visible property is not set from it.
                    Dim resultBuff As ResultBuffer = New ResultBuffer
                    resultBuff.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, sRegAppName))
                    resultBuff.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "a"))
                    resultBuff.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "b"))
                    resultBuff.Add(New TypedValue(DxfCode.ExtendedDataInteger32, Convert.ToInt32(show)))
                    xdata = resultBuff

                    ' The application name has to exist in the RegAppTable before xdata that
                    ' uses it is assigned, since AutoCAD refuses xdata under an unregistered
                    ' name. The name is therefore added inside this transaction first.
                    acRegAppTbl = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

                    If Not acRegAppTbl.Has(sRegAppName) Then
                        Dim pTableRcd As RegAppTableRecord = New RegAppTableRecord
                        pTableRcd.Name = sRegAppName
                        acRegAppTbl.Add(pTableRcd)
                        acTrans.AddNewlyCreatedDBObject(pTableRcd, True)
                    End If

                    acTblEnt.XData = xdata
                    ' The layer and text style are resolved by name through CommonFunction
                    ' helpers, and the style is only reassigned when the default style
                    ' differs.
                    Dim idLayer As ObjectId = CommonFunction.GetLayer(acDoc, acTrans, "ISO_TEX_DES")
                    acTblEnt.LayerId = idLayer
                    If acTblEnt.TextStyleName <> "ISO_TEX_POS" Then
                        acTblEnt.TextStyleId = CommonFunction.GetTextStyle(acDoc, acTrans, "ISO_TEX_POS")
                    End If
                    ' When a function label will follow, the ByRef position is rewritten for
                    ' it. X stays the same and Y becomes the top of this text minus 8 in
                    ' millimetre drawings, or minus 8/25.4 (about 0.315) otherwise, which is 8
                    ' mm either way. For example, a text top at Y=50 in mm gives Y=42.
                    If alsoAddFunc = True Then
                        If DrawingSettings.DrawingUnit = Settings.EnumUnitType.MM Then
                            ExistingOrNewPosition = New Geometry.Point3d(ExistingOrNewPosition.X, acTblEnt.GeometricExtents.MaxPoint.Y - 8, 0D)
                        Else
                            ExistingOrNewPosition = New Geometry.Point3d(ExistingOrNewPosition.X, acTblEnt.GeometricExtents.MaxPoint.Y - (8 / 25.4), 0D)
                        End If

                    End If
                    acBlkTblRec.AppendEntity(acTblEnt)
                    acTrans.AddNewlyCreatedDBObject(acTblEnt, True)
                    acBlkTblRec.DowngradeOpen()
                    acBlkTblRec.Dispose()
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                Finally
                    acDoc.Editor.UpdateScreen()
                    acTrans.Dispose()
                End Try
            End Using

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adds the solenoid function label the same way as the ID label, but the position is ByVal
    ''' and not reported back. Here the text's Visible follows show. There is no outer Catch, so
    ''' failures in focusing or locking reach the caller.
    ''' </summary>
    Public Shared Sub AddNewSolenoidFunction(ByVal acDoc As Document,
                                                  ByVal PropValue As String,
                                             ByVal show As Boolean,
                                             ByVal ExistingOrNewPosition As Geometry.Point3d,
                                             ByRef resManager As ResManager,
                                             ByRef DrawingSettings As Settings,
                                             Optional ByVal entireTag As Boolean = False)
        acDoc.Window.Focus()
        Dim sRegAppName As String

        Using acDoc.LockDocument
            ' The suffix test ignores case, but the cut keeps the original casing. For
            ' example, "AFunction" or "Afunction" becomes "A", and the name becomes
            ' "SolenoidAFunction".
            If entireTag = False Then
                If PropValue.ToLowerInvariant.EndsWith("function") Then
                    PropValue = PropValue.Substring(0, PropValue.Length - "function".Length)
                End If
                sRegAppName = String.Concat("Solenoid", PropValue, "Function")
            ElseIf entireTag = True Then
                sRegAppName = PropValue
            End If
            ' Angle brackets are stripped from the application name only; the xdata string and
            ' the label still use PropValue as it is.
            sRegAppName = Regex.Replace(sRegAppName, "<|>", String.Empty)

            Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction

            Try
                Dim acBlkTbl As BlockTable
                Dim acTblEnt As DBText = Nothing
                acBlkTbl = DirectCast(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim acBlkTblRec As BlockTableRecord = DirectCast(acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                acTblEnt = New DBText()
                acTblEnt.SetDatabaseDefaults()

                acTblEnt.Position = ExistingOrNewPosition
                acTblEnt.Height = DrawingSettings.DisplaySolenoidTextSize
                acTblEnt.Rotation = 0
                Dim xdata As ResultBuffer
                Dim acRegAppTbl As RegAppTable

                ' PropValue is written into the xdata here, before the entireTag branch below
                ' lowercases it, so the stored string keeps its original case.
                Dim resultBuff As ResultBuffer = New ResultBuffer
                resultBuff.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, sRegAppName))
                resultBuff.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, PropValue))
                xdata = resultBuff

                If entireTag = False Then
                    acTblEnt.TextString = String.Concat(PropValue, "Function")
                ElseIf entireTag = True Then
                    ' For a whole tag the label is lowercased and "solenoid" is shortened to
                    ' "S". For example, "SolenoidAFunction" becomes "Safunction".
                    PropValue = PropValue.ToLowerInvariant()
                    PropValue = PropValue.Replace("solenoid", "S")
                    acTblEnt.TextString = PropValue.Replace("solenoid", "S")
                End If
                acTblEnt.ColorIndex = 2
                acTblEnt.Visible = show

                Dim idLayer As ObjectId = CommonFunction.GetLayer(acDoc, acTrans, "ISO_TEX_DES")
                acTblEnt.LayerId = idLayer
                If acTblEnt.TextStyleName <> "ISO_TEX_POS" Then
                    acTblEnt.TextStyleId = CommonFunction.GetTextStyle(acDoc, acTrans, "ISO_TEX_POS")
                End If

                acRegAppTbl = acDoc.Database.RegAppTableId.GetObject(OpenMode.ForWrite)

                If Not acRegAppTbl.Has(sRegAppName) Then
                    Dim pTableRcd As RegAppTableRecord = New RegAppTableRecord
                    pTableRcd.Name = sRegAppName
                    acRegAppTbl.Add(pTableRcd)
                    acTrans.AddNewlyCreatedDBObject(pTableRcd, True)
                End If

                acTblEnt.XData = xdata
                acBlkTblRec.AppendEntity(acTblEnt)
                acTrans.AddNewlyCreatedDBObject(acTblEnt, True)
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            Finally
                acDoc.Editor.UpdateScreen()
                acTrans.Dispose()
            End Try
        End Using
    End Sub


#End Region

End Class
End Namespace
