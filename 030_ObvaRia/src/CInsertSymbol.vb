Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports System.IO
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports VestLocalization
Imports System.Text
Imports TalvaBex
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports HyDrawSystem
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.GraphicsSystem
Imports System.Reflection.Emit
<ProgId("CInsertSymbol_NET.CInsertSymbol")>
Partial Public Class CInsertSymbol

    ''' <summary>
    ''' Binds a native entry point with no arguments through a Declare statement, so managed code
    ''' can call it directly; the method shown here never calls it.
    ''' </summary>
    Declare Sub acedPostCommandPrompt Lib "hydraw.exe" ()

    Public Event PromptedForEntity As PromptEntityResultEventHandler

    ''' <summary>
    ''' Helper objects are created fresh for each inserted reference in InsertSymbolWithSource and
    ''' disposed at the end of that insertion.
    ''' </summary>
    Private oHyDrawData As HyDrawGenData
    Private oCompData As ComponentData
    Private oPortData As ExternalPortData
    ''' <summary>
    ''' Insertion code in this document opens its own transaction from the active database's manager
    ''' rather than using this field.
    ''' </summary>
    Private oTransactionManager As Autodesk.AutoCAD.DatabaseServices.TransactionManager

    Private mvarDrawingName As String
    Private mvarDrawingFolderPath As String
    Private mvarComponentType As String
    Private mvarDataLibrary As String
    Private mvarInsertedBlockName As String
    Private mvarAccessCode As String
    Private mvarShowComponentDataDialog As Boolean
    Private mvarSymbolType As String
    Private mvarModelCode As String
    Private mvarPartNumber As String
    Private mvarDescription As String
    Private mvarMaufacturer As String
    Private mvarCavityName As String
    ''' <summary>
    ''' The X, Y and Z scale properties are never read by InsertSymbolWithSource, which sizes the
    ''' symbol only through ScaleFactor.
    ''' </summary>
    Private mvarScaleX As Double
    Private mvarScaleY As Double
    Private mvarScaleZ As Double
    Private mvarSymbolWidth As Double
    Private mvarSymbolHeight As Double
    ''' <summary>
    ''' The insertion point fields are only used when AskInsertionPoint is False; the interactive
    ''' path takes its point from the preview instead.
    ''' </summary>
    Private mvarInsertPointX As Double
    Private mvarInsertPointY As Double
    Private mvarInsertPointZ As Double
    ''' <summary>
    ''' Uniform scale applied to the inserted symbol: 1 for same-unit drawings, about 0.039370 to
    ''' bring a millimetre symbol into an inch drawing, or 25.4 for the reverse subsystem case.
    ''' </summary>
    Private ScaleFactor As Double
    Private mvarCalculateBoundingBox As Boolean
    Private mvarIsInsertCancelled As Boolean
    'declare localization
    Private oResManager As VestLocalization.ResManager
    Private StrMsgInsert As String
    Private FlagInsert As Boolean

    Private ObjCutility As CUtility
    Private ObjSettingsutility As Settings
    Private ObjhyDrawUnits As HyDrawUnits
    Private Caption As String
    Private displayPropCol As DisplayProperties

    ''' <summary>
    ''' Attribute tag used for the item number text.
    ''' </summary>
    Private Const ItemIDTag As String = "ITEM#"

    ''' <summary>
    ''' Maps each attribute tag to the position it had right after being copied from its definition.
    ''' It is rebuilt for every insertion, and when tags repeat only the first position is kept.
    ''' </summary>
    Private AttribOldLocation As Dictionary(Of String, Point3d)

    ''' <summary>
    ''' Per tag, records whether the freshly created attribute sits inside the block reference
    ''' according to AttrefPosIn; the first entry wins for duplicate tags.
    ''' </summary>
    Private IsInsideDict As Dictionary(Of String, Boolean)

    Private oSymbolProperty As SymbolProperty

    Public Property IsInsertCancelled() As Boolean
        Get
            Return mvarIsInsertCancelled
        End Get
        Set(ByVal value As Boolean)
            mvarIsInsertCancelled = value
        End Set
    End Property

    ''' <summary>
    ''' InsertSymbolWithSource places the reference at Z 0 whatever this holds.
    ''' </summary>
    Public Property InsertPointZ() As Double
        Get
            Return mvarInsertPointZ
        End Get
        Set(ByVal value As Double)
            mvarInsertPointZ = value
        End Set
    End Property

    Public Property InsertPointY() As Double
        Get
            Return mvarInsertPointY
        End Get
        Set(ByVal value As Double)
            mvarInsertPointY = value
        End Set
    End Property

    Public Property InsertPointX() As Double
        Get
            Return mvarInsertPointX
        End Get
        Set(ByVal value As Double)
            mvarInsertPointX = value
        End Set
    End Property

    Public Property CalculateBoundingBox() As Boolean
        Get
            Return mvarCalculateBoundingBox
        End Get
        Set(ByVal value As Boolean)
            mvarCalculateBoundingBox = value
        End Set
    End Property

    Public Property ScaleZ() As Double
        Get
            Return mvarScaleZ
        End Get
        Set(ByVal value As Double)
            mvarScaleZ = value
        End Set
    End Property

    Public Property ScaleY() As Double
        Get
            Return mvarScaleY
        End Get
        Set(ByVal value As Double)
            mvarScaleY = value
        End Set
    End Property

    Public Property ScaleX() As Double
        Get
            Return mvarScaleX
        End Get
        Set(ByVal value As Double)
            mvarScaleX = value
        End Set
    End Property

    Public Property CavityName() As String
        Get
            Return mvarCavityName
        End Get
        Set(ByVal value As String)
            mvarCavityName = value
        End Set
    End Property

    Public Property Maufacturer() As String
        Get
            Return mvarMaufacturer
        End Get
        Set(ByVal value As String)
            mvarMaufacturer = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal value As String)
            mvarDescription = value
        End Set
    End Property

    Public Property PartNumber() As String
        Get
            Return mvarPartNumber
        End Get
        Set(ByVal value As String)
            mvarPartNumber = value
        End Set
    End Property

    Public Property ModelCode() As String
        Get
            Return mvarModelCode
        End Get
        Set(ByVal value As String)
            mvarModelCode = value
        End Set
    End Property

    Public Property ItemID() As String
        Get
            Return mvrItemID
        End Get
        Set(ByVal value As String)
            mvrItemID = value
        End Set
    End Property

    Public Property AssemblyID() As String
        Get
            Return mvrAssemblyID
        End Get
        Set(ByVal value As String)
            mvrAssemblyID = value
        End Set
    End Property

    Public Property SymbolType() As String
        Get
            Return mvarSymbolType
        End Get
        Set(ByVal value As String)
            mvarSymbolType = value
        End Set
    End Property

    Public Property IsSubSystem() As Boolean
        Get
            Return mvarIsSubSystem
        End Get
        Set(ByVal value As Boolean)
            mvarIsSubSystem = value
        End Set
    End Property

    Public Property ShowComponentDataDialog() As Boolean
        Get
            Return mvarShowComponentDataDialog
        End Get
        Set(ByVal value As Boolean)
            mvarShowComponentDataDialog = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: the value is stored but nothing shown reads it back.
    ''' </summary>
    Public WriteOnly Property AccessCode() As String
        Set(ByVal value As String)
            mvarAccessCode = value
        End Set
    End Property

    Public Property InsertedBlockName() As String
        Get
            Return mvarInsertedBlockName
        End Get
        Set(ByVal value As String)
            mvarInsertedBlockName = value
        End Set
    End Property

    Public Property DataLibrary() As String
        Get
            Return mvarDataLibrary
        End Get
        Set(ByVal value As String)
            mvarDataLibrary = value
        End Set
    End Property

    Public Property ComponentType() As String
        Get
            Return mvarComponentType
        End Get
        Set(ByVal value As String)
            mvarComponentType = value
        End Set
    End Property

    Public Property DrawingFolderPath() As String
        Get
            Return mvarDrawingFolderPath
        End Get
        Set(ByVal value As String)
            mvarDrawingFolderPath = value
        End Set
    End Property

    Public Property AskInsertionPoint() As Boolean
        Get
            Return mvarAskInsertionPoint
        End Get
        Set(ByVal value As Boolean)
            mvarAskInsertionPoint = value
        End Set
    End Property

    Public Property DrawingName() As String
        Get
            Return mvarDrawingName
        End Get
        Set(ByVal value As String)
            mvarDrawingName = value
        End Set
    End Property

    Public Property IsInsertAfterBuildSymbol() As Boolean
        Get
            Return mvarInsertAfterBuildSymbol
        End Get
        Set(ByVal value As Boolean)
            mvarInsertAfterBuildSymbol = value
        End Set

    End Property

    ''' <summary>
    ''' Convenience overload for callers that do not need the new reference's id; the id is filled
    ''' into a local and discarded.
    ''' </summary>
    Public Function InsertSymbol(ByRef strMsg As String, Optional ByVal isFPT As Boolean = False) As Boolean
        Dim SymbolID As ObjectId
        Return InsertSymbolIntoDrawing(SymbolID, strMsg, isFPT)
    End Function

    Public Function InsertSymbol(ByRef SymbolID As ObjectId, ByRef strMsg As String, Optional ByVal isFPT As Boolean = False) As Boolean
        Return InsertSymbolIntoDrawing(SymbolID, strMsg, isFPT)
    End Function

    Public Function InsertExplodedSymbol(ByRef SymbolID As ObjectId, ByRef strMsg As String, Optional ByVal IsSymbol As Boolean = False) As Boolean
        Return InsertExplodedSymbolIntoDrawing(SymbolID, strMsg, IsSymbol)
    End Function

    ''' <summary>
    ''' Replacement-aware overload: the flag and optional id of the symbol being replaced are passed
    ''' straight through to InsertSymbolIntoDrawing.
    ''' </summary>
    Public Function InsertSymbol(ByRef SymbolID As ObjectId, ByRef strMsg As String, ByVal isCheckReplace As Boolean, Optional ReplaceSymbolObjId As ObjectId = Nothing) As Boolean
        Return InsertSymbolIntoDrawing(SymbolID, strMsg, isCheckReplace, ReplaceSymbolObjId)
    End Function

    ''' <summary>
    ''' An ObjectId as the third argument selects the conversion path instead of the normal
    ''' insertion.
    ''' </summary>
    Public Function InsertSymbol(ByRef SymbolID As ObjectId, ByRef strMsg As String, ByVal id As ObjectId) As Boolean
        Return InsertSymbolIntoDrawingforConvert(SymbolID, strMsg, id)
    End Function

    Public Function InsertSymbol(ByRef SymbolID As ObjectId, ByRef strMsg As String, ByVal SymbolSource As Settings.ESymbolSource, Optional ByRef ManufacturerName As String = "") As Boolean
        Return InsertSymbolWithSource(SymbolID, strMsg, SymbolSource, ManufacturerName)
    End Function

    ''' <summary>
    ''' Copies the symbol drawing into the current database as a new block definition, places one
    ''' reference of it, then builds attributes, properties, item numbers and connections inside a
    ''' single transaction. The result is False on any failed input check, with strMsg set. After
    ''' the checks it is True, even when placement is abandoned, so callers should test SymbolID as
    ''' well.
    ''' </summary>
    Private Function InsertSymbolWithSource(ByRef SymbolID As ObjectId, ByRef strMsg As String, ByVal SymbolSource As Settings.ESymbolSource, Optional ByRef ManufacturerName As String = "") As Boolean

        Dim ed As Editor = oDocument.Editor
        ' Trim turns Nothing into an empty string, so unset and blank library, drawing name and
        ' folder are all rejected the same way. Each check leaves the function result at its
        ' default False.
        If Trim(mvarDataLibrary) = "" Then
            strMsg = oResManager.GetString("DataLibraryNameNotBeEmpty")
            Exit Function
        End If
        If Trim(mvarDrawingName) = "" Then
            strMsg = oResManager.GetString("DrawingNameNotBeEmpty")
            Exit Function
        End If
        If Trim(mvarDrawingFolderPath) = "" Then
            strMsg = oResManager.GetString("DrawingFolderNotExist")
            Exit Function
        End If

        mvarDrawingFolderPath = ObjCutility.UnqualifyPath(mvarDrawingFolderPath)

        Dim strDrawingPath As String
        ' The folder and file name are joined with a backslash, so DrawingName must carry the file
        ' extension itself.
        strDrawingPath = mvarDrawingFolderPath & "\" & mvarDrawingName

        If ObjCutility.IsFileExist(strDrawingPath) = False Then
            strMsg = oResManager.GetString("DrawingFileNotExistOrUsingDemoVersion") '"Drawing file does not exist or using demo version!."
            Exit Function
        End If

        With ObjSettingsutility
            ' True only for drawing unit 1, the unit the code later treats as inches. It tells the
            ' fallback item-number text whether to scale.
            Dim InsertUnitsScaleFactor As Boolean = False

            Select Case .DrawingUnit
                Case 1
                    InsertUnitsScaleFactor = True
            End Select

            ' Ordinary symbols are decided here. Subsystems wait until the symbol file's own unit
            ' is known after it is read. Example: drawing unit 1 gives Round(1/25.4, 6) = 0.03937.
            ScaleFactor = 1
            If Not IsSubSystem Then
                If .DrawingUnit = Settings.EnumUnitType.kImperial Then
                    ScaleFactor = System.Math.Round((1 / 25.4), 6)
                End If
            End If

            Dim oDb As Database = oDocument.Database
            Dim blkID As ObjectId
            Dim DwgUnit As Settings.EnumUnitType


            Dim _LockDoc2 As DocumentLock
            ' The document is locked for the whole insert so the database writes below are allowed
            ' even when the call does not come from a running command.
            _LockDoc2 = oDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            Using _LockDoc2

                Using Trans As Transaction = oDb.TransactionManager.StartTransaction()
                    ' A new GUID per call gives every insertion its own block definition name, so
                    ' repeated inserts of the same file never share or overwrite a definition.
                    mvarInsertedBlockName = Guid.NewGuid.ToString()
                    'Open block table for reading
                    Dim blkTbl As BlockTable
                    blkTbl = Trans.GetObject(oDb.BlockTableId, OpenMode.ForRead)
                    Dim objIdColl As ObjectIdCollection = New ObjectIdCollection()

                    ' The symbol file is read into a side database that is disposed at End Using.
                    ' Its units must therefore be read before the block is disposed, as the order
                    ' here does.
                    Using PartDb As Database = New Database(False, True)
                        PartDb.ReadDwgFile(strDrawingPath, System.IO.FileShare.Read, True, Nothing)
                        ' Inserting with an empty name copies the whole symbol drawing into this
                        ' database as a new block definition and returns its id; the GUID name is
                        ' applied later through the reference.
                        blkID = oDb.Insert(String.Empty, PartDb, True)
                        DwgUnit = ReadSymbolDrawingUnit(PartDb)
                    End Using


                    ' Subsystem example: an inch drawing (unit 1) with a symbol in unit 0 scales
                    ' by 0.03937; a non-inch drawing with an inch symbol scales by 25.4; matching
                    ' units keep 1.
                    If IsSubSystem Then

                        If .DrawingUnit = Settings.EnumUnitType.kImperial Then
                            If DwgUnit = 0 Then
                                ScaleFactor = System.Math.Round((1 / 25.4), 6)
                            End If
                        Else
                            If DwgUnit = 1 Then
                                ScaleFactor = 25.4
                            End If
                        End If

                    End If

                    ' Open the Block table record Model space for write
                    Dim blkTblRec As BlockTableRecord
                    ' Model space is opened for write even if erased or on a locked layer, because
                    ' the new reference is appended to it.
                    blkTblRec = Trans.GetObject(blkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite, True, True)

                    Dim AskForPoint As Boolean = False
                    Dim InsertionPoint As Point3d
                    Dim IsInsertion As Boolean = False
                    If AskInsertionPoint Then

                        ' The preview is given the GUID name and the scale so the user sees the
                        ' symbol at its final size while picking the point, rotation and flips.
                        Dim oSymbolHandle As SymbolPreview
                        oSymbolHandle = New SymbolPreview(mvarInsertedBlockName, ScaleFactor, False, False, IsSubSystem, False)

                        If ComponentType.ToUpperInvariant() = "PORT" Then
                            oSymbolHandle.IsPortSymnol = True
                        End If
                        ' A False result means placement did not finish. IsInsertion then blocks
                        ' creation of the reference, but the copied block definition stays and the
                        ' transaction still commits.
                        If oSymbolHandle.DoGetPoint(blkID) = False Then
                            IsInsertion = True
                        End If

                        InsertionPoint = oSymbolHandle.InSertionPoint
                        angleR = oSymbolHandle.GetAngle()
                        flipVert = oSymbolHandle.GetFlipVertical()
                        ' The horizontal flip comes back as a number, and any nonzero value counts
                        ' as flipped.
                        flipHorz = (oSymbolHandle.GetFlipHorrizontal() <> 0.0)


                        oSymbolHandle = Nothing
                    Else
                        ' Non-interactive placement always uses Z 0 and leaves the rotation and
                        ' flip fields unchanged.
                        InsertionPoint = New Point3d(InsertPointX, InsertPointY, 0)
                    End If
                    If IsInsertion = False Then

                        ' Create a block reference and set its properties
                        Dim blkRef As BlockReference = New BlockReference(InsertionPoint, blkID)
                        ' The reference must be in model space and registered with the transaction
                        ' before its block record and attributes are edited below.
                        Dim BlkRefID As ObjectId = blkTblRec.AppendEntity(blkRef)

                        Trans.AddNewlyCreatedDBObject(blkRef, True)

                        ' Scale is set before attributes are created, because each attribute
                        ' copies blkRef.BlockTransform; scaling afterwards would leave the
                        ' attribute text at the unscaled size and position.
                        If IsSubSystem Then
                            ScaleSubSystemEntites(blkRef, Trans, ScaleFactor)
                        Else
                            blkRef.ScaleFactors = New Scale3d(ScaleFactor)
                        End If

                        Dim objBlkTblRec As BlockTableRecord
                        objBlkTblRec = Trans.GetObject(blkRef.BlockTableRecord, OpenMode.ForWrite)
                        ' Renames the anonymous definition that Insert created to the GUID name
                        ' stored in InsertedBlockName.
                        objBlkTblRec.Name = mvarInsertedBlockName

                        AttribOldLocation = New Dictionary(Of String, Point3d)
                        IsInsideDict = New Dictionary(Of String, Boolean)

                        AttDefAdded = False

                        ' Every attribute definition in the symbol becomes an attribute reference
                        ' on the new block. The definition itself is also made visible, which
                        ' changes the stored block and not just this reference.
                        For Each id As ObjectId In objBlkTblRec
                            'If the entity's attribute definition will be an attribute reference, then..
                            Dim entDef As Entity
                            entDef = Trans.GetObject(id, OpenMode.ForRead)
                            If TypeOf (entDef) Is AttributeDefinition Then
                                AttDefAdded = True

                                Dim attDef As AttributeDefinition
                                attDef = CType(entDef, AttributeDefinition)
                                attDef.UpgradeOpen()
                                attDef.Visible = True

                                Dim AttRef As AttributeReference
                                AttRef = New AttributeReference()
                                ' Position, rotation and height of the attribute are transformed
                                ' by the block's current transform, so they already reflect the
                                ' insertion point and scale chosen above.
                                AttRef.SetAttributeFromBlock(attDef, blkRef.BlockTransform)

                                If AttrefPosIn(blkRef, AttRef.Position) Then

                                    If (Not IsInsideDict.ContainsKey(AttRef.Tag)) Then
                                        IsInsideDict.Add(AttRef.Tag, True)
                                    End If
                                Else
                                    If (Not IsInsideDict.ContainsKey(AttRef.Tag)) Then

                                        IsInsideDict.Add(AttRef.Tag, False)
                                    End If
                                End If

                                If (Not AttribOldLocation.ContainsKey(AttRef.Tag)) Then
                                    AttribOldLocation.Add(AttRef.Tag, AttRef.Position)
                                End If

                                Dim attRefID As ObjectId
                                attRefID = blkRef.AttributeCollection.AppendAttribute(AttRef)
                                Trans.AddNewlyCreatedDBObject(AttRef, True)
                            End If
                        Next


                        ' Symbols with no attribute definitions get a placeholder "?" item-number
                        ' text, provided model space itself has none either. The text is sized
                        ' from ItemIDTextSize and scaled only for inch drawings.
                        If AttDefAdded = False Then
                            If blkTblRec.HasAttributeDefinitions = False Then
                                Dim ItemIDTextSize As Double = .ItemIDTextSize
                                AddItemIDTextForExistingSubSystem(blkRef, "?", ItemIDTextSize, InsertUnitsScaleFactor)
                            End If
                        End If
                        'Add properties

                        oHyDrawData = New HyDrawGenData
                        oCompData = New ComponentData

                        ' Port components are recognised by type name without regard to case.
                        ' ComponentType must not be Nothing here, or ToUpperInvariant fails.
                        If ComponentType.ToUpperInvariant() = "PORT" Then
                            oPortData = New ExternalPortData
                        End If

                        Dim oDispProp As HyDrawSystem.Properties = Nothing
                        Dim oProperty As New SymbolProperty(oDocument)
                        ' The family id is looked up from SymbolType and used for every property
                        ' call below, so SymbolType must be set before insertion.
                        Dim familyID As Integer = oHyDrawData.GetApplicationID(SymbolType)
                        AddProperties(strMsg, blkRef, Nothing, oDispProp, oProperty, familyID, SymbolSource, ManufacturerName)

                        Dim IsPort As Boolean = False
                        If ComponentType.ToUpperInvariant <> "PORT" Then
                            ' Solenoid details are added only for non-port components. AskForPoint
                            ' is always False at this call.
                            AddSolenoidInformation(blkRef, IsPort, flipHorz, AskForPoint, angleR, False)
                        End If

                        '-----------program to add default DPs start
                        Dim IsPortItem As Boolean = False
                        Dim DisplayFontSize As Double = .DisplayTextSize
                        ' Item-number height is 2.5 times the display text size, so 2.0 gives 5.0.
                        ' Ports with an item id replace it with ItemIDTextSize.
                        Dim ItemIdTextHeight As Double = (DisplayFontSize * 1.5) + DisplayFontSize

                        Dim DtDtatable As DataTable = Nothing
                        Dim xoffset As Double = 5
                        If ComponentType.ToUpperInvariant = "PORT" Then
                            IsPortItem = True
                            ' Ports take their display property list from port data; other
                            ' components take theirs from the component type and family. Column 1
                            ' of each row holds the property name.
                            DtDtatable = oPortData.GetDisplayProperties
                        Else
                            IsPortItem = False
                            DtDtatable = oCompData.GetComponentDisplayProperties(ComponentType, familyID)
                        End If

                        If Not DtDtatable Is Nothing Then
                            Dim countProp As Integer = 0
                            For i As Integer = 0 To DtDtatable.Rows.Count - 1
                                Dim attVisibility As Boolean
                                ' Visible properties are always added. Hidden ones are added only
                                ' when the block already has an attribute of that name, so new
                                ' hidden text is never created.
                                attVisibility = CheckVisiblity(DtDtatable.Rows(i).Item(1), IsPortItem)
                                If attVisibility = True Then
                                    ' The first added property gets a 6.75 offset and later ones
                                    ' get 5, counting only properties actually added. In an inch
                                    ' drawing these become 6.75 × 0.03937 ≈ 0.2657 and 5 × 0.03937
                                    ' ≈ 0.1969.
                                    If countProp = 0 Then
                                        xoffset = 6.75
                                    Else
                                        xoffset = 5
                                    End If
                                    If .DrawingUnit = Settings.EnumUnitType.kImperial Then
                                        xoffset = xoffset * 0.03937007874015748 ' convert from mm to inch
                                    End If

                                    oProperty.AddDisplayProperties(blkRef.ObjectId, DtDtatable.Rows(i).Item(1), _
                                                                   familyID, _
                                                                   ComponentType, _
                                                                   DisplayFontSize, _
                                                                   xoffset, _
                                                                   attVisibility, _
                                                                   "", False, _
                                                                   IsPort, False, Nothing)
                                    countProp += 1

                                Else
                                    If (CheckIfAttributeReferenceExist(Trans, blkRef, DtDtatable.Rows(i).Item(1)) = True) Then
                                        If countProp = 0 Then
                                            xoffset = 6.75
                                        Else
                                            xoffset = 5
                                        End If
                                        If .DrawingUnit = Settings.EnumUnitType.kImperial Then
                                            xoffset = xoffset * 0.03937007874015748 ' convert from mm to inch
                                        End If

                                        oProperty.AddDisplayProperties(blkRef.ObjectId, DtDtatable.Rows(i).Item(1), _
                                                                       familyID, _
                                                                       ComponentType, _
                                                                       DisplayFontSize, _
                                                                       xoffset, _
                                                                       attVisibility, _
                                                                       "", False, _
                                                                       IsPort, False, Nothing)
                                        countProp += 1
                                    End If
                                End If

                            Next
                            ' All display properties collected above are stored on the reference
                            ' together, with 1 as the last argument. This runs only when a
                            ' property table was returned.
                            oProperty.SaveDisplayProperties(blkRef, SymbolType, familyID, ComponentType, 1)

                        End If


                        ' Ports are neither rotated, flipped, numbered nor checked for connections
                        ' here; they only get their item id text resized and written, and only
                        ' when ItemID is non-empty.
                        If IsPortItem = True Then
                            If mvrItemID <> String.Empty Then
                                ItemIDTextHeight = .ItemIDTextSize

                                oProperty.ChangeItemIDTextHeight(blkRef.ObjectId, ItemIDTextHeight)

                                oProperty.UpadateItemID(blkRef, mvrItemID)
                            End If

                        Else
                            ' Anonymous-source symbols skip flipping and rotation, so they keep
                            ' the orientation in which they were inserted.
                            If Not (SymbolSource = Settings.ESymbolSource.Anonymous) Then
                                CAD2021FlipRotate(flipHorz, flipVert, angleR, Trans, blkRef, BlkRefID)
                            End If


                            ' With automatic numbering off, the local routines number the symbol
                            ' and its accessories from the settings. With it on, the objects
                            ' manager assigns the number and exceptions are handled afterwards,
                            ' but never for anonymous-source symbols.
                            If .AutomaticNumbering = False Then
                                AssignItemID(blkRef, oProperty, ObjSettingsutility)
                                AssignAccessoryItemID(Trans, blkRef, ObjSettingsutility, oProperty)
                            Else
                                If Not (SymbolSource = Settings.ESymbolSource.Anonymous) Then
                                    HyDrawCAD_ObjectsManager.HyDrawObjectsManager.AssignItemID(blkRef.ObjectId, "", "")
                                    AssignItemIDForExceptionFromObjectManager(Trans, blkRef)
                                End If

                            End If

                            Dim savesymbolID() As ObjectId
                            Dim savePortID As ObjectIdCollection = New ObjectIdCollection()
                            ' Finds symbols and ports that the new symbol touches. Connections are
                            ' updated only when both a symbol list and at least one port were
                            ' returned.
                            CCommand.IsSymbolPortConnected(blkRef.ObjectId, savesymbolID, savePortID)
                            If Not (savesymbolID Is Nothing) Then
                                If savePortID.Count > 0 Then
                                    CCommand.UpdateConnectionNearSymbol(oDocument, blkRef.ObjectId, savesymbolID, savePortID, Nothing)
                                End If
                            End If
                        End If


                        ' Child item-number text inside a subsystem is resized to the configured
                        ' item id size.
                        If IsSubSystem Then
                            oProperty.ChangeItemIDTextHeightChild(Trans, blkRef, .ItemIDTextSize)
                        End If

                        ' Exactly one solenoid designation layer is switched on to match the
                        ' naming style; EU shows the EU layer and hides the US one, and every
                        ' other style does the reverse.
                        If .SolinoidNamingStyle = Settings.EnumSolenoidNamingStyle.kEurope Then
                            ChangeSolinoidLayer("ISO_TEX_DES_EU", True)
                            ChangeSolinoidLayer("ISO_TEX_DES_US", False)
                        Else
                            ChangeSolinoidLayer("ISO_TEX_DES_EU", False)
                            ChangeSolinoidLayer("ISO_TEX_DES_US", True)
                        End If
                        ' The new reference id is handed back only on this path. When placement
                        ' was abandoned, SymbolID keeps whatever the caller passed in.
                        SymbolID = blkRef.ObjectId
                        If Not oCompData Is Nothing Then
                            oCompData.Dispose()
                        End If

                        If Not oHyDrawData Is Nothing Then
                            oHyDrawData.Dispose()
                        End If

                        ' Only the port data is cleared after disposal; the next port insertion
                        ' creates a new instance.
                        If Not oPortData Is Nothing Then
                            oPortData.Dispose()
                            oPortData = Nothing

                        End If
                    End If
                    ' Commit runs whether or not a reference was placed, so the renamed or
                    ' anonymous block definition copied by Insert always stays in the drawing.
                    Trans.Commit()
                End Using
            End Using
        End With

        InsertSymbolWithSource = True

    End Function
End Class
