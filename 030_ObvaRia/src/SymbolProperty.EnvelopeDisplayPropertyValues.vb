Imports System.Data.SqlClient
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TalvaBex
Imports HyDrawCAD2024_Utility.CUtility
Imports HyDraw_UnitConverter
Imports System.Drawing
Imports HyDrawSystem

Partial Public Class SymbolProperty

#Region " Add New Function at ver 4.0.0 "

    ''' <summary>
    ''' Shows one property as an attribute on a block reference: it updates the existing attribute
    ''' whose tag matches PropInternalName, or else appends a new one below the ITEM# attribute.
    ''' Every step runs in one transaction, so a failure anywhere leaves the drawing unchanged.
    ''' </summary>
    Public Sub AddOtherDisplayPropertyText(ByVal SymbolId As ObjectId, _
                                           ByVal PropDisplayName As String, _
                                           ByVal PropInternalName As String, _
                                           ByVal Text As String, _
                                           ByVal TextHeight As Double, _
                                           ByVal Visible As Boolean, _
                                           ByVal DistanceFromItemID As Double)

        ' The acDocument field must already hold the target document; the lock lets this run from
        ' a modeless form outside a command context.
        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Try

                    Dim acBlkRef As BlockReference = acTrans.GetObject(SymbolId, OpenMode.ForWrite)
                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkRef.BlockTableRecord, OpenMode.ForWrite)

                    Dim pt As New Point3d()
                    Dim AtrbId As ObjectId
                    Dim refAt As AttributeDefinition = Nothing

                    ' Each new attribute reference is cloned from a definition, so a definition is
                    ' added to the block's record when the helper reports none tagged ITEM#.
                    If Not AtrbDefinitionExist(refAt, strItemIDTag, acBlkTblRec, acTrans) Then
                        refAt = New AttributeDefinition()
                        refAt.Tag = PropInternalName
                        refAt.Visible = True
                        refAt.TextString = Text
                        refAt.Position = New Point3d(1, 1, 0)
                        ' Definition text lives in block space and is scaled with the reference;
                        ' e.g. TextHeight 2.5 at X scale 5 stores 0.5, which shows as 2.5.
                        refAt.Height = TextHeight / acBlkRef.ScaleFactors.X
                        refAt.Preset = True
                        refAt.Justify = AttachmentPoint.MiddleCenter
                        acBlkTblRec.AppendEntity(refAt)
                        acTrans.AddNewlyCreatedDBObject(refAt, True)
                    End If

                    Dim bTagExist As Boolean = False
                    ' The loop stops at the first tag match, and an ITEM# position is only
                    ' captured if that attribute comes before the match. If ITEM# is never seen,
                    ' pt stays at the origin.
                    For Each AtrbId In acBlkRef.AttributeCollection

                        Dim acAtRef As AttributeReference = acTrans.GetObject(AtrbId, OpenMode.ForWrite)

                        ' Tags are compared without regard to case, so "dn" and "DN" match the
                        ' same attribute.
                        If acAtRef.Tag.ToUpperInvariant = PropInternalName.ToUpperInvariant Then
                            ' Trim drops the joining space when the units string is empty; e.g.
                            ' "150" with units "mm" gives "150 mm", with no units just "150".
                            acAtRef.TextString = (Text & " " & GetUnitsString(PropDisplayName)).Trim
                            acAtRef.Height = TextHeight
                            acAtRef.Invisible = Not Visible
                            bTagExist = True
                            Exit For

                        End If

                        If acAtRef.Tag.ToUpperInvariant = strItemIDTag.ToUpperInvariant Then
                            ' An attribute reference is a DBText, so its Position is the ITEM#
                            ' text's insertion point in drawing coordinates.
                            Dim acText As DBText = acAtRef
                            pt = acText.Position
                        End If

                    Next AtrbId

                    ' Only reached when no attribute already had the tag.
                    If Not bTagExist Then
                        Dim ret As New AttributeReference()
                        ' Copies the definition through the block transform first; the properties
                        ' set afterwards override what was copied. The attribute must be in the
                        ' collection before its text and position are set.
                        ret.SetAttributeFromBlock(refAt, acBlkRef.BlockTransform)
                        acBlkRef.AttributeCollection.AppendAttribute(ret)
                        ret.TextString = (Text & " " & GetUnitsString(PropDisplayName)).Trim
                        ret.Height = TextHeight
                        ret.Invisible = Not Visible
                        ret.Justify = AttachmentPoint.BaseLeft
                        ' Places the label DistanceFromItemID below the ITEM# text with the same
                        ' X; e.g. ITEM# at (10, 20) and distance 3 gives (10, 17).
                        ret.Position = New Point3d(pt.X, pt.Y - DistanceFromItemID, 0)
                        ret.Tag = PropInternalName

                        ' New labels always go on the ISO_TEX_DES layer, whatever layer the block
                        ' is on.
                        Dim txtLayer As ObjectId = GetLayer(acDocument, acTrans, "ISO_TEX_DES")
                        ret.LayerId = txtLayer
                        ret.Rotation = 0
                        ' Registering the new attribute with the transaction is needed for it to
                        ' be committed along with the block.
                        acTrans.AddNewlyCreatedDBObject(ret, True)
                    End If
                    acTrans.Commit()

                Catch
                    ' Any error is swallowed and every change in this call is rolled back,
                    ' including a definition created above.
                    acTrans.Abort()
                End Try
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Refreshes one property's text on a symbol. Dual-unit values are formatted from the entity's
    ''' current units, and the text is routed to the updater that fits the entity type.
    ''' </summary>
    Public Sub ChangeDisplayPropertyValue(ByVal SymbolId As ObjectId, Propspec As PropertySpec)

        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Try

                    Dim acEnt As Entity = acTrans.GetObject(SymbolId, OpenMode.ForWrite)

                    Dim displayValue As String
                    ' Only Dual properties get unit formatting; any other type is shown exactly as
                    ' stored.
                    If Propspec.Datatype = PropertySpec.EnumDataType.Dual Then
                        Dim PmUnitIntName As String = String.Empty
                        Dim AltUnitIntName As String = String.Empty
                        Dim strPmUnit As String = String.Empty
                        Dim strAltUnit As String = String.Empty
                        ' Fills the four unit strings from the entity itself, so the formatted
                        ' value follows the units last set on that symbol.
                        GetPropertyCurrentUnits(acEnt, Propspec.InternalName, PmUnitIntName, strPmUnit, AltUnitIntName, strAltUnit)
                        displayValue = DisplayDualUnit(Propspec.Value, PmUnitIntName, strPmUnit, AltUnitIntName, strAltUnit, True)
                    Else
                        displayValue = Propspec.Value
                    End If

                    ' Ordinary symbols get their own text updated, outlines get their label
                    ' rebuilt, and connectors are left untouched.
                    If Not IsEnvelope(acEnt) Then
                        If Not IsHyDrawConnector(acEnt) Then
                            UpdateEntityDisplayText(acTrans, acEnt, Propspec.Name, Propspec.InternalName, displayValue)
                        End If
                    Else

                        ' While a reference is being edited in place, a separate update routine is
                        ' used for outlines.
                        If IsRefEditMode(acDocument) Then
                            UpdateEnvelopeDisplayTextNew(acEnt.ObjectId, Propspec.InternalName, displayValue)
                        Else
                            UpdateEnvelopeDisplayText(acEnt.ObjectId, Propspec.InternalName, displayValue)
                        End If
                    End If
                    acTrans.Commit()

                Catch ex As Exception
                    acTrans.Abort()
                    Throw
                End Try
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Rebuilds every label of an outline polyline from the XML stored under DisplayProperty. Each
    ''' label's text joins its properties as Prefix, value and Suffix, with values read from
    ''' oCompData's ModelData or DesignData.
    ''' </summary>
    Public Sub UpdateEnvelopeDisplayPropertyValue(ByVal oCompData As Object, ByVal SymbolId As ObjectId, Propspec As PropertySpec)

        Dim acDispProp As New HyDrawSystem.DisplayProperties

        Dim resBuf As ResultBuffer = Nothing
        Dim strDisplayValues As String = String.Empty

        Using acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
                Try

                    ' The object is cast to Polyline, so a non-polyline id throws and the whole
                    ' call is rolled back.
                    Dim acPoly As Polyline = acTrans.GetObject(SymbolId, OpenMode.ForWrite)
                    If acPoly.ExtensionDictionary.IsNull Then
                        resBuf = Nothing
                    End If

                    Dim extension As DBDictionary = acTrans.GetObject(acPoly.ExtensionDictionary, OpenMode.ForRead)
                    Dim ObjID As ObjectId
                    ' A missing DisplayProperty entry throws here; resBuf is then Nothing and no
                    ' label is changed.
                    Try
                        ObjID = extension.GetAt(strDispProp)

                        Dim xrec As Xrecord = DirectCast(acTrans.GetObject(ObjID, OpenMode.ForRead), Xrecord)
                        resBuf = xrec.Data
                    Catch
                        resBuf = Nothing
                    End Try

                    Dim strResult As String = String.Empty
                    strResult = GetStrFromBuffer(resBuf)

                    If strResult <> String.Empty Then
                        Dim XmlDoc As New Xml.XmlDocument

                        ' A parse error is swallowed, and the ChildNodes check below decides
                        ' whether anything is rebuilt.
                        Try
                            XmlDoc.LoadXml(strResult)
                        Catch ex As Exception

                        End Try

                        Dim xmlResDisplayPropertyNode As Xml.XmlNode = Nothing

                        If XmlDoc.ChildNodes.Count > 0 Then
                            ' Each child of the first node is one label; its own children are the
                            ' properties joined into that label's text.
                            For i As Integer = 0 To XmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
                                Dim InternalName As String = XmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(strInternalName).Value
                                Dim DisplayName As String = XmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(strDisplayName).Value

                                ' Only labels whose first attribute reports child nodes are
                                ' rebuilt; the others keep their current text.
                                If XmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(0).HasChildNodes Then
                                    ' Reset per label so each label's text holds only its own
                                    ' properties.
                                    strDisplayValues = String.Empty
                                    For k As Integer = 0 To XmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes.Count - 1
                                        xmlResDisplayPropertyNode = XmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).ChildNodes.Item(k)

                                        Dim PropIntName As String = xmlResDisplayPropertyNode.Attributes(strInternalName).Value
                                        Dim strValue As String = String.Empty

                                        Dim propDT As PropertySpec.EnumDataType
                                        ' IsDesignProperty picks the source collection. oCompData
                                        ' is late-bound, so it only needs ModelData and DesignData
                                        ' members with PropertyExists and Item.
                                        If CBool(xmlResDisplayPropertyNode.Attributes("IsDesignProperty").Value) = False Then
                                            If oCompData.ModelData.PropertyExists(PropIntName) = True Then
                                                strValue = CStr(oCompData.ModelData.Item(PropIntName).Value)
                                                propDT = CInt(oCompData.ModelData.Item(PropIntName).Datatype)
                                            End If
                                        Else
                                            If oCompData.DesignData.PropertyExists(PropIntName) = True Then
                                                strValue = CStr(oCompData.DesignData.Item(PropIntName).Value)
                                                propDT = CInt(oCompData.DesignData.Item(PropIntName).Datatype)
                                            End If
                                        End If

                                        ' A property that is missing or empty adds nothing, not
                                        ' even its Prefix or Suffix. E.g. Prefix "D=" with value
                                        ' "100" adds "D=100", while an empty value adds "".
                                        If strValue <> "" Then

                                            strDisplayValues &= xmlResDisplayPropertyNode.Attributes("Prefix").Value

                                            Dim blnShowUnit As Boolean = CBool(xmlResDisplayPropertyNode.Attributes("ShowUnit").Value)
                                            Dim strPrimaryUnit As String = String.Empty
                                            Dim strAlternateUnit As String = String.Empty
                                            Dim strPmUnitIntName As String = String.Empty
                                            Dim strAltUnitIntName As String = String.Empty

                                            ' Unit names are read only when ShowUnit is set;
                                            ' otherwise they stay empty.
                                            If blnShowUnit = True Then
                                                strPrimaryUnit = xmlResDisplayPropertyNode.Attributes("PrimaryUnit").Value
                                                strAlternateUnit = xmlResDisplayPropertyNode.Attributes("AlternateUnit").Value
                                                strPmUnitIntName = xmlResDisplayPropertyNode.Attributes("PmUnitInternalName").Value
                                                strAltUnitIntName = xmlResDisplayPropertyNode.Attributes("AltUnitInternalName").Value
                                            End If

                                            Dim resValue As String = ""
                                            ' With empty unit names, DisplayDualUnit returns the
                                            ' value unchanged, so a Dual value shown without units
                                            ' still appears as plain text.
                                            If propDT = PropertySpec.EnumDataType.Dual Then
                                                resValue = DisplayDualUnit(strValue, strPrimaryUnit, strAlternateUnit, strPmUnitIntName, strAltUnitIntName, blnShowUnit)

                                                If resValue <> "" Then
                                                    strDisplayValues &= resValue
                                                End If
                                            Else
                                                strDisplayValues &= strValue
                                            End If


                                            strDisplayValues &= xmlResDisplayPropertyNode.Attributes("Suffix").Value

                                        End If

                                    Next

                                    ' Called once per label, in XML order, with the label's
                                    ' InternalName as the key for which text to replace.
                                    If IsRefEditMode(acDocument) Then
                                        UpdateEnvelopeDisplayTextNew(SymbolId, InternalName, strDisplayValues)
                                    Else
                                        UpdateEnvelopeDisplayText(SymbolId, InternalName, strDisplayValues)
                                    End If
                                End If
                            Next
                        End If
                        XmlDoc = Nothing
                    End If

                    ' The transaction covers the reads; the text itself is written through the
                    ' update routines, which take only the outline's id.
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Formats a value with its primary unit and, when the document setting DisplayDualUnit is on,
    ''' a converted value in parentheses. E.g. "100", "mm", "in" with ShowUnit gives "100 mm (c
    ''' in)", where c is the converter's result; without ShowUnit it gives "100 (c)".
    ''' </summary>
    Private Function DisplayDualUnit(ByVal DisplayValue As String, _
                                     ByVal PrimaryUnit As String, _
                                     ByVal AlternateUnit As String, _
                                     ByVal PmUnitInternalNAme As String, _
                                     ByVal AltUnitInternalNAme As String, _
                                     ByVal ShowUnit As Boolean) As String


        ' An empty value always yields an empty string, whatever the units are.
        If DisplayValue <> String.Empty Then

            Dim resDis As String = String.Empty
            Dim unitConverter As New HyDraw_UnitConverter.HyDrawUnit

            ' The settings are read again on every call, so a change to the setting shows up on
            ' the next refresh.
            Dim acSetting As HyDrawCAD2024_Utility.Settings = HyDrawCAD2024_Utility.CUtility.ReadData(Me.acDocument)

            Try
                ' With no primary unit the value is returned unchanged, whatever ShowUnit and the
                ' setting say.
                If PrimaryUnit <> "" Then
                    If acSetting.DisplayDualUnit Then

                        If AlternateUnit Is String.Empty Then
                            If ShowUnit Then
                                resDis = DisplayValue & " " & PrimaryUnit
                            Else
                                resDis = DisplayValue
                            End If
                        Else
                            ' The conversion uses the internal unit names, while the text shows
                            ' the display names.
                            Dim convertValue As String = unitConverter.GetConvertedValue(DisplayValue, PmUnitInternalNAme, AltUnitInternalNAme)

                            ' An alternate unit made only of spaces is treated as absent, so only
                            ' the primary unit is shown.
                            If AlternateUnit.Trim <> "" Then
                                If ShowUnit Then
                                    resDis = DisplayValue & " " & PrimaryUnit & " (" & convertValue & " " & AlternateUnit.Trim & ")"
                                Else
                                    resDis = DisplayValue & " (" & convertValue & ")"
                                End If
                            Else
                                If ShowUnit Then
                                    resDis = DisplayValue & " " & PrimaryUnit
                                Else
                                    resDis = DisplayValue
                                End If
                            End If

                        End If
                    Else
                        ' With the setting off, no conversion is attempted and at most the primary
                        ' unit is appended.
                        If ShowUnit Then
                            resDis = DisplayValue & " " & PrimaryUnit
                        Else
                            resDis = DisplayValue
                        End If
                    End If
                Else
                    Return DisplayValue
                End If

            Catch ex As Exception
            End Try

            unitConverter = Nothing
            acSetting = Nothing

            ' If an exception was swallowed above, this returns whatever resDis held at that
            ' point; a failed conversion returns String.Empty.
            Return resDis
        Else
            Return String.Empty
        End If
    End Function

#End Region
End Class
