Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCad
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Colors
Imports HyDrawCAD2024_Utility
Imports System.Drawing

''' <summary>
''' Holds state shared across the add-in. oDocument must be assigned before calling GetUnit or
''' GetUnitForInsertSymbol with missing arguments, or RegisterXData.
''' </summary>
Module MInsertSymbol

    Public oDocument As Document

    Public Const CDrawingTempFolder As String = "DrawingTempFolder"
    Public Const strXDataAppName As String = "VESTHyDraw"
    Public Const EnvXdataAppName As String = "VESTHyDrawEnv"
    Public Const strItemIDTag As String = "ITEM#"
    Public Const Sol1ID As String = "Solenoid1ID"
    Public Const Sol2ID As String = "Solenoid2ID"
    Public Const Sol1Function As String = "Solenoid1Function"
    Public Const Sol2Function As String = "Solenoid2Function"
    ''' <summary>
    ''' Returns the prefix for design properties when IsDesignProperty is True, and the general
    ''' prefix otherwise.
    ''' </summary>
    Function PropertyNamePrefixString(ByVal IsDesignProperty As Boolean) As String
        Dim Str As String
        If (IsDesignProperty) Then
            Str = "Prop.HydrawDesignProp_"
        Else
            Str = "Prop.Hydraw_"
        End If
        Return Str
    End Function

    ''' <summary>
    ''' Returns the display name of the primary or alternate unit for a category, chosen by the
    ''' drawing's unit system. CategoryID of 0 or less returns an empty string. Missing units or
    ''' settings objects are built from oDocument.
    ''' </summary>
    Public Function GetUnit(ByVal CategoryID As Integer, ByVal IsPrimaryUnit As Boolean, ByVal ObjSettingsutility As Settings, ByVal oHyDrawUnits As HyDrawUnits, Optional ByVal oDataInterface As TalvaBex.HyDrawGenData = Nothing) As String

        If CategoryID > 0 Then

            If IsNothing(oDataInterface) Then oDataInterface = New TalvaBex.HyDrawGenData

            If IsNothing(oHyDrawUnits) Then
                oHyDrawUnits = New HyDrawUnits(oDocument, False)
            End If

            Dim oUnitCategory As HyDrawUnits.UnitCategory
            oUnitCategory = oHyDrawUnits.Categories.UnitCategory(CategoryID)
            If IsNothing(oUnitCategory) Then Return String.Empty

            If IsNothing(ObjSettingsutility) Then
                ObjSettingsutility = CUtility.ReadData(oDocument)
            End If

            With ObjSettingsutility

                Dim strPrimaryUnit As String
                Dim strAlternateUnit As String

                Dim Pri_Unit As String = String.Empty
                Dim Alt_Unit As String = String.Empty

                ' A DrawingUnit of 1 selects the imperial pair. Any other value selects the
                ' metric pair.
                If (.DrawingUnit = Settings.EnumUnitType.kImperial) Then ' Imperial

                    strPrimaryUnit = oUnitCategory.PrimaryUnitImperial

                    strAlternateUnit = oUnitCategory.AlternateUnitImperial
                Else

                    strPrimaryUnit = oUnitCategory.PrimaryUnitMetric

                    strAlternateUnit = oUnitCategory.AlternateUnitMetric

                End If

                Dim _converter As New HyDraw_UnitConverter.HyDrawUnit

                ' Lookup errors are swallowed. If the primary lookup throws, both names stay
                ' empty. If only the alternate throws, the primary name is kept.
                Try
                    Pri_Unit = oUnitCategory.UnitByInternalName(strPrimaryUnit).DisplayName
                    Alt_Unit = oUnitCategory.UnitByInternalName(strAlternateUnit).DisplayName

                Catch
                End Try
                _converter = Nothing

                If IsPrimaryUnit Then
                    Return Pri_Unit
                Else
                    Return Alt_Unit
                End If

            End With
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Works like GetUnit but also returns the unit's internal name through InternalName.
    ''' oUtilitySetting is read without a null check, so the caller must supply it. When
    ''' CategoryID is 0 or less, or the category is not found, both outputs are empty.
    ''' </summary>
    Public Function GetUnitForInsertSymbol(ByVal CategoryID As Integer, ByRef InternalName As String, ByVal IsPrimaryUnit As Boolean, ByVal oUtilitySetting As Settings, ByVal oHyDrawUnits As HyDrawUnits) As String
        If CategoryID > 0 Then

            If IsNothing(oHyDrawUnits) Then
                oHyDrawUnits = New HyDrawUnits(oDocument, False)
            End If

            Dim oUnitCategory As HyDrawUnits.UnitCategory
            oUnitCategory = oHyDrawUnits.Categories.UnitCategory(CategoryID)

            If Not IsNothing(oUnitCategory) Then

                Dim Pri_Unit As String = String.Empty
                Dim Alt_Unit As String = String.Empty
                Dim strPrimaryUnit As String
                Dim strAlternateUnit As String

                If (oUtilitySetting.DrawingUnit = Settings.EnumUnitType.kImperial) Then ' Imperial

                    strPrimaryUnit = oUnitCategory.PrimaryUnitImperial

                    strAlternateUnit = oUnitCategory.AlternateUnitImperial
                Else

                    strPrimaryUnit = oUnitCategory.PrimaryUnitMetric

                    strAlternateUnit = oUnitCategory.AlternateUnitMetric

                End If
                Try
                    Pri_Unit = oUnitCategory.UnitByInternalName(strPrimaryUnit).DisplayName

                    ' An empty alternate internal name skips the lookup, so Alt_Unit stays
                    ' empty.
                    If strAlternateUnit <> "" Then
                        Alt_Unit = oUnitCategory.UnitByInternalName(strAlternateUnit).DisplayName
                    End If

                Catch
                End Try

                If IsPrimaryUnit Then
                    ' InternalName is set even when the display-name lookup failed. The caller
                    ' can therefore get a non-empty internal name together with an empty
                    ' display name.
                    InternalName = strPrimaryUnit
                    Return Pri_Unit
                Else
                    InternalName = strAlternateUnit
                    Return Alt_Unit
                End If
            End If

        End If

        InternalName = String.Empty
        Return String.Empty
    End Function

    ''' <summary>
    ''' Joins the payloads of all 1004 (binary chunk) values in buffer order and decodes the
    ''' result as UTF-8. Values with other type codes are ignored. For example, chunks of 3 and
    ''' 2 bytes produce a 5-byte array, with the second chunk copied at offset 3.
    ''' </summary>
    Public Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String

        Dim myStr As String = String.Empty

        If myResBuffer Is Nothing Then
            GetStrFromBuffer = String.Empty
        Else

            Dim tempByte() As Byte
            Dim mBytes() As Byte
            Dim smPos As Integer
            Dim bufWrite As Integer = 1
            Dim endPos As Integer

            For Each tVal As TypedValue In myResBuffer
                Try
                    If tVal.TypeCode = 1004 Then

                        tempByte = tVal.Value

                        ' bufWrite only marks the first chunk. That chunk starts at offset 0
                        ' because mBytes is not yet allocated and has no Length.
                        If bufWrite = 1 Then ' first write
                            smPos = 0
                            bufWrite = 2
                        Else
                            smPos = mBytes.Length
                            bufWrite += 1
                        End If

                        endPos = smPos + tempByte.Length - 1
                        ' Grows the array to endPos + 1 elements while keeping the bytes
                        ' already copied.
                        ReDim Preserve mBytes(endPos)
                        tempByte.CopyTo(mBytes, smPos)

                    End If
                Catch ex As Exception

                End Try
            Next

            ' When the buffer contains no 1004 values, mBytes stays Nothing and an empty
            ' string is returned.
            If Not IsNothing(mBytes) Then

                myStr = ByteArrayToStr(mBytes)

            End If

            Return myStr

        End If

    End Function

    ''' <summary>
    ''' Uses the default UTF8Encoding, which replaces invalid byte sequences with the
    ''' replacement character instead of throwing.
    ''' </summary>
    Public Function ByteArrayToStr(ByVal dBytes() As Byte) As String
        Dim UTF8 As New System.Text.UTF8Encoding()
        Dim retval As String = UTF8.GetString(dBytes)
        UTF8 = Nothing
        Return retval
    End Function

    ''' <summary>
    ''' Wraps the text in double quotes without escaping quotes inside it, so ab becomes "ab".
    ''' </summary>
    Public Function AddDoubleQuote(ByVal Text As String) As String
        Return """" & Text & """"
    End Function


    ''' <summary>
    ''' Returns the id of the named layer and creates the layer if it is absent. The table is
    ''' opened for read and upgraded to write only when a record is added. Existing layers keep
    ''' their colour.
    ''' </summary>
    Public Function GetLayer(ByVal acDoc As Document, ByVal acTrans As Transaction, ByVal LayerName As String) As ObjectId

        Dim acLyrTbl As LayerTable
        acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

        If acLyrTbl.Has(LayerName) = False Then
            Dim acLyrTblRec As LayerTableRecord

            ' Create a new layer table record 
            acLyrTblRec = New LayerTableRecord
            ' Assign the layer a name 
            acLyrTblRec.Name = LayerName

            ' Only these two names get a colour on creation, cyan and yellow. Any other new
            ' layer keeps the default colour of a new LayerTableRecord.
            If LayerName = "ISO_TEX_POS" Then
                acLyrTblRec.Color = Autodesk.AutoCAD.Colors.Color.FromRgb(0, 255, 255)
            ElseIf LayerName = "ISO_TEX_DES" Then
                acLyrTblRec.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Yellow)
            End If

            ' Upgrade the Layer table for write 
            acLyrTbl.UpgradeOpen()

            ' Append the new layer table record and add to the transaction 
            Dim objID As ObjectId = acLyrTbl.Add(acLyrTblRec)
            acTrans.AddNewlyCreatedDBObject(acLyrTblRec, True)

            Return objID

        Else
            Return acLyrTbl.Item(LayerName)
        End If

    End Function

    ''' <summary>
    ''' Scans the block definition for the first attribute definition whose tag matches TagName
    ''' ignoring case, using invariant upper-casing. On a match, atrbDef holds that definition
    ''' opened for read in acTrans. Otherwise atrbDef is set to Nothing and the function returns
    ''' False.
    ''' </summary>
    Public Function AtrbDefinitionExist(ByRef atrbDef As AttributeDefinition, ByVal TagName As String, ByVal blkDef As BlockTableRecord, ByVal acTrans As Transaction) As Boolean


        Dim entEnum As BlockTableRecordEnumerator = blkDef.GetEnumerator()
        While entEnum.MoveNext

            Dim acEnt As DBObject = acTrans.GetObject(entEnum.Current, OpenMode.ForRead)

            If TypeOf (acEnt) Is AttributeDefinition Then
                atrbDef = acEnt

                If (atrbDef.Tag.ToUpperInvariant() = TagName.ToUpperInvariant()) Then
                    Return True
                End If

            End If
        End While

        atrbDef = Nothing
        Return False

    End Function

    ''' <summary>
    ''' Applies the same centre-restoring displacement as
    ''' AfterChangingRotationDegreeRelocateAttToOriginalPosition. Exceptions from TransformBy
    ''' are swallowed, for example when attref is not open for write, and the attribute is then
    ''' left where it is.
    ''' </summary>
    Public Function GetLocationAfterResetUsedINRotate(ByVal ExtentsBefore As Extents3d, ByVal ExtentsAfter As Extents3d, ByVal attref As AttributeReference) As Point3d
        Dim MovingPoint As Point3d

        Dim ptBefore As Point3d = ExtentsBefore.MinPoint
        Dim ptAfter As Point3d = ExtentsBefore.MaxPoint

        Dim pt1 As Point3d = New Point3d(ptBefore.X + ((ptAfter.X - ptBefore.X) / 2), ptBefore.Y + ((ptAfter.Y - ptBefore.Y) / 2), 0)

        ptBefore = ExtentsAfter.MinPoint
        ptAfter = ExtentsAfter.MaxPoint

        Dim pt2 As Point3d = New Point3d(ptBefore.X + ((ptAfter.X - ptBefore.X) / 2), ptBefore.Y + ((ptAfter.Y - ptBefore.Y) / 2), 0)


        Try

            attref.TransformBy(Matrix3d.Displacement(pt2.GetVectorTo(pt1)))

        Catch ex As Exception

        End Try


        Return ((MovingPoint))

    End Function

    ''' <summary>
    ''' DBText overload with the same centre-to-centre displacement. Any exception leaves dtext
    ''' unmoved.
    ''' </summary>
    Public Function GetLocationAfterResetUsedINRotate(ByVal ExtentsBefore As Extents3d, ByVal ExtentsAfter As Extents3d, ByVal dtext As DBText) As Point3d
        Dim MovingPoint As Point3d

        Dim ptBefore As Point3d = ExtentsBefore.MinPoint
        Dim ptAfter As Point3d = ExtentsBefore.MaxPoint

        Dim pt1 As Point3d = New Point3d(ptBefore.X + ((ptAfter.X - ptBefore.X) / 2), ptBefore.Y + ((ptAfter.Y - ptBefore.Y) / 2), 0)

        ptBefore = ExtentsAfter.MinPoint
        ptAfter = ExtentsAfter.MaxPoint

        Dim pt2 As Point3d = New Point3d(ptBefore.X + ((ptAfter.X - ptBefore.X) / 2), ptBefore.Y + ((ptAfter.Y - ptBefore.Y) / 2), 0)

        Try

            dtext.TransformBy(Matrix3d.Displacement(pt2.GetVectorTo(pt1)))

        Catch ex As Exception

        End Try


        Return ((MovingPoint))

    End Function

End Module
