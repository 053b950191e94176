Imports System.Math

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Runtime


Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Windows

Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports HyCo = ZalviNex.Connections

Imports HyIS = ObvaRia.MInsertSymbol
Imports HyCF = ZalviNex.CommonFunction.MCommon
Imports HySet = ZalviNex.Settings
Imports HySys = HyDrawSystem
Imports HyWS = ZalviNex.ObjectsManager.HyWorkingStorage
Imports HyPID = ZalviNex.DataInterface.MPlantInterface
Imports HyDB = ZalviNex.ObjectsManager.HyDatabase

'2016.07 added for enhance symbol name and related display property
Partial Public Class SymbolProperty

    'Define XData

    ''' <summary>
    ''' oCompData is late-bound, so the DesignData and ModelData members and their
    ''' PropertyExists, Item, Value and Datatype members are resolved only at run time.
    ''' </summary>
    Public Sub UpdateDisplayPropertyValue(oCompData As Object, SymbolId As ObjectId, PropInternalName As String)

        Dim oDispProp As New HySys.DisplayProperties

        Dim strResultBuffer As String

        Dim oResBuf As ResultBuffer = Nothing

        strResultBuffer = String.Empty

        ' The document lock is held for the whole read, compose and write sequence and is
        ' released when the Using block ends, after the transaction has been disposed.
        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Dim oTransaction As Transaction = oTransactionManager.StartTransaction()

            Try

                ' The block is opened for write because it is later passed to
                ' UpdateEntityDisplayText together with this transaction.
                Dim oSymbol As BlockReference = DirectCast(oTransaction.GetObject(SymbolId, OpenMode.ForWrite), BlockReference)

                'Get the propertylist

                If oSymbol.ExtensionDictionary.IsNull Then

                    oResBuf = Nothing

                    oTransaction.Commit()

                    Exit Sub

                End If

                Dim DictDisProps As DBDictionary = DirectCast(oTransaction.GetObject(oSymbol.ExtensionDictionary, OpenMode.ForRead), DBDictionary)

                Try

                    ' A missing DisplayProperty entry raises an exception in GetAt, which is
                    ' caught here so the buffer is left as Nothing.
                    Dim objIdDispProp As ObjectId = DictDisProps.GetAt(strDispProp)

                    Dim oRecord As Xrecord = DirectCast(oTransaction.GetObject(objIdDispProp, OpenMode.ForRead), Xrecord)

                    oResBuf = oRecord.Data

                Catch ex As System.Exception

                    oResBuf = Nothing

                End Try

                Dim strResult As String = String.Empty

                ' The record's data is turned into a single string, which is expected to hold
                ' the XML of the display settings.
                strResultBuffer = MInsertSymbol.GetStrFromBuffer(oResBuf)

                If strResultBuffer <> String.Empty Then

                    Dim xmlDisProps As New Xml.XmlDocument

                    Try

                        ' Malformed XML is ignored here, which leaves the document without
                        ' child nodes, so the block below is skipped and the transaction still
                        ' commits.
                        xmlDisProps.LoadXml(strResultBuffer)

                    Catch ex As System.Exception
                    End Try

                    If xmlDisProps.ChildNodes.Count > 0 Then

                        Dim itemNode As Xml.XmlNode = Nothing

                        ' Each child of the root element describes one displayed property and
                        ' carries InternalName and DisplayName attributes.
                        For i = 0 To xmlDisProps.ChildNodes.Item(0).ChildNodes.Count - 1

                            Dim strPropInternalName As String = xmlDisProps.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(strInternalName).Value

                            Dim strPropDisplayName As String = xmlDisProps.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(strDisplayName).Value

                            ' Only the matching entry is rebuilt; if several entries share the
                            ' name, each one is composed and written in turn.
                            If strPropInternalName = PropInternalName Then

                                ' Composition runs only when the entry's first attribute has
                                ' child nodes; otherwise the entry is left untouched.
                                If xmlDisProps.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(0).HasChildNodes Then

                                    strResult = String.Empty

                                    For j = 0 To xmlDisProps.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes.Count - 1

                                        itemNode = xmlDisProps.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes.Item(j)

                                        Dim strValPropInternalName As String = itemNode.Attributes(strInternalName).Value

                                        Dim strValuePropValue As String = String.Empty
                                        Dim strValDataType As HySys.PropertySpec.EnumDataType

                                        ' The attribute text is converted to Boolean; text
                                        ' that cannot be converted throws, and the outer
                                        ' handler then aborts the whole transaction.
                                        If CType(itemNode.Attributes.ItemOf("IsDesignProperty").Value, Boolean) Then

                                            Dim oValueProp As Object

                                            If oCompData.DesignData.PropertyExists(strValPropInternalName) = True Then

                                                oValueProp = oCompData.DesignData.Item(strValPropInternalName)
                                                strValuePropValue = oValueProp.Value
                                                strValDataType = CType(oCompData.DesignData.Item(strValPropInternalName).Datatype, HySys.PropertySpec.EnumDataType)
                                            End If
                                        Else

                                            Dim oValueProp As Object

                                            If oCompData.ModelData.PropertyExists(strValPropInternalName) = True Then

                                                oValueProp = oCompData.ModelData.Item(strValPropInternalName)
                                                strValuePropValue = oValueProp.Value
                                                strValDataType = CType(oCompData.ModelData.Item(strValPropInternalName).Datatype, HySys.PropertySpec.EnumDataType)
                                            End If
                                        End If

                                        ' Items whose property is absent or empty add nothing,
                                        ' not even their prefix or suffix.
                                        If strValuePropValue <> "" Or strValuePropValue = "0" Then

                                            ' Worked example: with Prefix "L=", value "1500", a
                                            ' non-unit data type and Suffix " mm", this item
                                            ' adds "L=1500 mm" to the result.
                                            strResult = strResult + itemNode.Attributes("Prefix").Value

                                            Dim cShowPropertyUnit As Boolean = CType(itemNode.Attributes.ItemOf("ShowUnit").Value, Boolean)

                                            Dim cStrPrimaryUnit As String = String.Empty

                                            Dim cStrAlternateUnit As String = String.Empty

                                            cStrPrimaryUnit = itemNode.Attributes("PrimaryUnit").Value

                                            cStrAlternateUnit = itemNode.Attributes("AlternateUnit").Value

                                            Dim strDisplayDualUnit As String = ""

                                            ' Values with unit data go through DisplayDualUnit
                                            ' with the primary and alternate units and the
                                            ' ShowUnit flag, while other types are appended as
                                            ' raw text.
                                            If strValDataType = HySys.PropertySpec.EnumDataType.UnitData Then

                                                strDisplayDualUnit = DisplayDualUnit(strValuePropValue, cStrPrimaryUnit, cStrAlternateUnit, itemNode.Attributes("PmUnitInternalName").Value, itemNode.Attributes("AltUnitInternalName").Value, cShowPropertyUnit)

                                                ' If DisplayDualUnit returns empty text, the item
                                                ' still contributes its prefix and suffix.
                                                If strDisplayDualUnit <> "" Then

                                                    strResult = strResult + strDisplayDualUnit

                                                End If

                                            Else

                                                strResult = strResult + strValuePropValue

                                            End If

                                            strResult = strResult + itemNode.Attributes("Suffix").Value

                                        End If

                                    Next
                                    ' Called once per matching entry with the concatenation of
                                    ' all its items, which may be empty.
                                    UpdateEntityDisplayText(oTransaction, oSymbol, strPropDisplayName, strPropInternalName, strResult)
                                End If

                            End If


                        Next

                    End If

                    xmlDisProps = Nothing

                End If

                ' All changes are committed together, so the text update takes effect only if
                ' no step above threw.
                oTransaction.Commit()

            Catch ex As System.Exception

                ' Any failure discards every change made in this transaction, including
                ' partial text updates.
                oTransaction.Abort()

            Finally

                ' Disposal runs on both the success and the failure path, before the document
                ' lock is released.
                oTransaction.Dispose()

            End Try

        End Using

    End Sub

End Class
