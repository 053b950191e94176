Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports HyDrawCAD.CmnDBStructures
Imports VestLocalization
Imports HyDrawCAD.CommonFunctions
Imports HyDrawCAD.Utility
Imports HyDrawCAD.Connections
''' <summary>
'''  SymbolPreview.vb Preview class
''' </summary>
Public Class SymbolPreview
    Inherits DrawJig
    ''' <summary>
    ''' Block name passed to the constructor and stored here.
    ''' </summary>
    Dim SymbolName As String
    ''' <summary>
    ''' Uniform scale for the preview reference built in WorldDraw. DoGetPoint also writes it into
    ''' the database's Userr1, and Transformation uses it. It stays 1 only if the constructor is
    ''' never given another value.
    ''' </summary>
    Dim SymbolScale As Double = 1
    ''' <summary>
    ''' Last location accepted by Sampler. It starts as the default origin, and Sampler compares
    ''' each new sample with it to decide whether the preview needs redrawing. After DoGetPoint
    ''' returns True, it holds the picked point.
    ''' </summary>
    Dim InsertPoint As Point3d
    ''' <summary>
    ''' Block definition set by DoGetPoint before dragging starts. WorldDraw builds every preview
    ''' frame from it, so the jig must be run through DoGetPoint rather than being passed straight
    ''' to Editor.Drag.
    ''' </summary>
    Dim blkTableObjID As ObjectId = ObjectId.Null
    Dim oResManager As ResManager
    ''' <summary>
    ''' When True, Sampler neither offers nor handles the Rotate and Flip keywords, so a port symbol
    ''' can only be placed.
    ''' </summary>
    Dim IsPort As Boolean = False

    ''' <summary>
    ''' Angle in radians, set only by Sampler's Rotate branch. It holds +π/2 for Left, −π/2 for
    ''' Right, or 0 when neither keyword came back. WorldDraw applies it and GetAngle exposes it.
    ''' </summary>
    Dim RotationAngle As Double = 0
    Dim FlipVertical As Boolean = False
    Dim FlipHorz As Boolean = False
    Dim RotateLeft As Boolean = False
    Dim RotateRight As Boolean = False
    ''' <summary>
    ''' Set by the first rotate or flip choice. After that, Sampler stops adding Rotate and Flip for
    ''' non-orifice symbols, so at most one orientation choice is made per placement.
    ''' </summary>
    Dim FlipOrRotateDone As Boolean = False
    ''' <summary>
    ''' Base point for the Transformation scaling. It is fixed in the constructor and does not
    ''' follow the cursor.
    ''' </summary>
    Dim mBase As Point3d

    ''' <summary>
    ''' These three are set only by the constructor. They decide which keywords Sampler offers, and
    ''' whether WorldDraw and flipSymbol handle the symbol as a subsystem.
    ''' </summary>
    Dim IsOrifice As Boolean = False
    Dim IsExplodedSubSys As Boolean = False
    Dim IsSubSys As Boolean = False
    ''' <summary>
    ''' Latch for FlipPumpSymbol. WorldDraw flips the symbol on every redraw, so without it the pump
    ''' Rotation value would swap back and forth from frame to frame.
    ''' </summary>
    Dim IsPumpSymRotated As Boolean = False
    ''' <summary>
    ''' Latch for RotateSubsystem, so Polyline2d entities are rotated only on its first call. Texts
    ''' are still counter-rotated on every call.
    ''' </summary>
    Dim SubSysBallonRotated As Boolean = False
    ''' <summary>
    ''' When True, DoGetPoint asks for confirmation before accepting a cancel of the drag.
    ''' </summary>
    Dim IsInsertAfterBuild As Boolean = False
    ''' <summary>
    ''' Must be set before DoGetPoint, because Sampler reads IsPort on every sample.
    ''' </summary>
    Public WriteOnly Property IsPortSymnol
        Set(value)
            IsPort = value
        End Set
    End Property
    ''' <summary>
    ''' Meaningful once DoGetPoint has returned True; before that it is the last sampled location or
    ''' the origin.
    ''' </summary>
    Public ReadOnly Property InSertionPoint() As Point3d
        Get
            InSertionPoint = InsertPoint
        End Get
    End Property

    Public ReadOnly Property GetAngle As Double
        Get
            GetAngle = RotationAngle
        End Get
    End Property

    Public ReadOnly Property GetFlipVertical As Boolean
        Get
            GetFlipVertical = FlipVertical
        End Get
    End Property
    ''' <summary>
    ''' Returns the Boolean flag as a Double; Visual Basic converts True to -1 and False to 0.
    ''' </summary>
    Public ReadOnly Property GetFlipHorrizontal As Double
        Get
            GetFlipHorrizontal = FlipHorz
        End Get
    End Property

    ''' <summary>
    ''' Read from the active document's editor on every access, so it reflects the UCS current at
    ''' that moment and needs an active document.
    ''' </summary>
    Public ReadOnly Property UCS As Matrix3d
        Get
            UCS = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem
        End Get
    End Property

    ''' <summary>
    ''' Uniform scaling by SymbolScale about mBase. For example, with scale 2 a point 3 units from
    ''' mBase ends up 6 units from it.
    ''' </summary>
    Public ReadOnly Property Transformation As Matrix3d
        Get
            Transformation = Matrix3d.Scaling(SymbolScale, mBase)
        End Get
    End Property

    ''' <summary>
    '''  Preview class to get the Preview block insert point
    ''' </summary>
    ''' <param name="BlockName"></param>
    ''' <param name="previewScale"></param>
    ''' <param name="IsOrificeSymbol"></param>
    ''' <param name="Isexploded"></param>
    ''' <param name="IsSubsystem"></param>
    ''' <param name="InsertAfterBuild"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal BlockName As String, ByVal previewScale As Double, Optional ByVal IsOrificeSymbol As Boolean = False, Optional ByVal Isexploded As Boolean = False, Optional ByVal IsSubSystem As Boolean = False, Optional ByVal InsertAfterBuild As Boolean = False)
        SymbolName = BlockName
        SymbolScale = previewScale
        ' Source of the localized keyword strings. Sampler and DoGetPoint both compare user input
        ' against these values uppercased, so both must use the same resource keys.
        oResManager = New ResManager
        ' InsertPoint still holds the default origin here, so mBase becomes the current UCS origin
        ' expressed in world coordinates.
        mBase = InsertPoint.TransformBy(UCS)
        IsOrifice = IsOrificeSymbol
        IsExplodedSubSys = Isexploded
        IsSubSys = IsSubSystem
        IsInsertAfterBuild = InsertAfterBuild
    End Sub

    ''' <summary>
    '''  Block preview jig class GET Position
    ''' </summary>
    ''' <param name="ObjID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DoGetPoint(ByVal ObjID As ObjectId) As Boolean
        Try
            Dim rtn As Integer = 0
            ' Stored before the first Drag call, because WorldDraw builds its preview reference
            ' from this id.
            blkTableObjID = ObjID
            ' Side effect on the owning database: its Userr1 value is set to the preview scale and
            ' stays set after the jig ends.
            blkTableObjID.Database.Userr1 = SymbolScale 'to get the block preview scale
            Dim Editor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim res As PromptResult = Nothing
            Do
                ' Drag runs the jig, calling Sampler and WorldDraw repeatedly until the user picks
                ' a point, enters a keyword, presses Enter or presses Esc.
                If res Is Nothing OrElse res.Status <> PromptStatus.Cancel Then res = Editor.Drag(Me)
                If IsInsertAfterBuild Then
                    If res.Status = PromptStatus.Cancel Then
                        ' After Esc: choosing OK in the box keeps the Cancel result, so the loop
                        ' exits and False is returned. Choosing Cancel starts one more drag, and
                        ' that drag's result replaces res.
                        rtn = MessageBox.Show("Are you sure you want to cancel the command?" + vbCrLf + vbCrLf + _
                                              "Click OK to continue cancellation of the command." + vbCrLf + _
                                              "Click Cancel to continue the command.", "Build Symbol", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
                        If rtn = vbCancel Then
                            res = Editor.Drag(Me)
                        End If
                    End If
                End If
                ' OK means a point was picked, and Sampler has already stored it in InsertPoint.
                ' Enter (None) or Esc (Cancel) leaves the loop and ends in False.
                If res.Status = PromptStatus.OK Then
                    Return True
                ElseIf res.Status = PromptStatus.None Then
                    Exit Do
                ElseIf res.Status = PromptStatus.Cancel Then
                    Exit Do
                End If
                ' A Rotate or Flip keyword result lands here. Sampler has already applied the
                ' choice, so dragging restarts so the user can keep placing the symbol with its
                ' new orientation. This repeats while each new drag returns one of those keywords
                ' again.
                While (res IsNot Nothing AndAlso res.StringResult.ToUpperInvariant() = _
                       oResManager.GetString("Rotate").ToUpperInvariant() _
                        Or res.StringResult.ToUpperInvariant() = oResManager.GetString("Flip").ToUpperInvariant()) '"ROTATE" 

                    res = Nothing
                    res = Editor.Drag(Me)
                    If res.Status = PromptStatus.OK Then
                        Return True
                    ElseIf res.Status = PromptStatus.None Then
                        Exit While
                    ElseIf res.Status = PromptStatus.Cancel Then
                        Exit While
                    End If
                End While
            Loop While res.Status = PromptStatus.Cancel AndAlso IsInsertAfterBuild
        Catch
        End Try
        ' Reached on Enter, Esc, any other keyword result, or any exception swallowed by the empty
        ' Catch. The caller gets False, meaning no placement.
        Return False
    End Function
    Public Function GetStringFromUser() As String
        Dim Editor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        ' The Double entered is returned through an implicit conversion to String. When no value
        ' was entered, an empty string is returned.
        Dim opts As New PromptDoubleOptions(vbLf & "Enter Angle: ")

        Dim dblres As PromptDoubleResult
        dblres = Editor.GetDouble(opts)
        If dblres.Status <> PromptStatus.OK Then Return String.Empty
        Return dblres.Value
    End Function

    ''' <summary>
    '''  Overriden method to get the insert point of the item
    ''' </summary>
    ''' <param name="prompts"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        ' Angle in degrees. It keeps 0 unless Left or Right is chosen, and that 0 is what
        ' RotationAngle then receives.
        Dim Angle As Double
        Dim jo As New JigPromptPointOptions()
        ' Accept3dCoordinates allows a typed Z value. NullResponseAccepted lets Enter end the drag
        ' with PromptStatus.None, which DoGetPoint treats as leaving without placement.
        jo.UserInputControls = (UserInputControls.Accept3dCoordinates Or _
                              UserInputControls.NullResponseAccepted)

        ' Keyword rules: orifice symbols always get Flip only, with no custom message. Other
        ' symbols get Rotate and Flip, with Rotate as the default, unless they are an exploded
        ' subsystem, already rotated or flipped, or a port.
        If IsOrifice = False Then
            jo.Message = oResManager.GetString("SpecifyInsertionPoint")
            If IsExplodedSubSys = False Then
                If FlipOrRotateDone = False Then
                    If IsPort = False Then
                        jo.Keywords.Add(oResManager.GetString("Rotate")) 'ROTATE
                        jo.Keywords.Add(oResManager.GetString("Flip")) 'FLIP
                        jo.Keywords.Default = oResManager.GetString("Rotate") ' ROTATE
                    End If
                End If
            End If
        Else
            jo.Keywords.Add(oResManager.GetString("Flip"))
        End If
        Dim pr As PromptPointResult
        Try
            ' When the user types a keyword, the status is Keyword and StringResult holds it; the
            ' point is not a cursor pick.
            pr = prompts.AcquirePoint(jo)
            If IsPort = False Then
                If pr.Status = PromptStatus.Keyword Then
                    If pr.StringResult.Trim.ToUpperInvariant() = _
                        oResManager.GetString("Rotate").ToUpperInvariant() Then
                        ' A nested keyword prompt inside the running jig. Left is added first and
                        ' marked as the default.
                        Dim Editor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim Opt As New PromptKeywordOptions("")
                        Dim KeyWord As PromptResult
                        Opt.Keywords.Add(oResManager.GetString("Left")) 'LEFT
                        Opt.Keywords.Add(oResManager.GetString("Right")) 'RIGHT

                        Opt.Keywords.Default = oResManager.GetString("Left") 'LEFT
                        KeyWord = Editor.GetKeywords(Opt)
                        If KeyWord.StringResult.ToUpperInvariant() = _
                            oResManager.GetString("Left").ToUpperInvariant() Then ''LEFT
                            Angle = 90.0
                            RotateLeft = True
                            FlipOrRotateDone = True
                        End If

                        If KeyWord.StringResult.ToUpperInvariant() = _
                            oResManager.GetString("Right").ToUpperInvariant() Then 'RIGHT
                            Angle = -1 * 90.0
                            RotateRight = True
                            FlipOrRotateDone = True
                        End If

                        ' Degrees to radians. Left gives 90 × 0.0174533 ≈ 1.5708 (π/2), and Right
                        ' gives −π/2. Any other answer leaves Angle at 0, so RotationAngle becomes
                        ' 0.
                        RotationAngle = 0.017453292519943295 * Angle
                    End If
                    ' Flip only sets flags; WorldDraw does the mirroring. Because orifices keep
                    ' the Flip keyword, a second flip can set the other flag as well. WorldDraw
                    ' then mirrors horizontally, since FlipHorz is tested first.
                    If pr.StringResult.ToUpperInvariant() = _
                        oResManager.GetString("Flip").ToUpperInvariant() Then
                        Dim Editor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim Opt As New PromptKeywordOptions("")
                        Dim KeyWord As PromptResult
                        Opt.Keywords.Add(oResManager.GetString("Horizontal")) 'HORIZONTAL
                        Opt.Keywords.Add(oResManager.GetString("Vertical")) 'VERTICAL
                        Opt.Keywords.Default = oResManager.GetString("Horizontal") 'HORIZONTAL
                        KeyWord = Editor.GetKeywords(Opt)

                        If KeyWord.StringResult.ToUpperInvariant() = _
                            oResManager.GetString("Vertical").ToUpperInvariant() Then 'VERTICAL
                            FlipVertical = True
                            FlipOrRotateDone = True
                        End If

                        If KeyWord.StringResult.ToUpperInvariant() = _
                            oResManager.GetString("Horizontal").ToUpperInvariant() Then 'HORIZONTAL
                            FlipHorz = True
                            FlipOrRotateDone = True
                        End If
                    End If
                End If
            End If

            ' A sample at the same location returns NoChange, so the preview is not redrawn. A
            ' non-OK result at a different location still overwrites InsertPoint and then falls
            ' through to Cancel.
            Dim loc As Point3d = pr.Value
            If loc = InsertPoint Then
                Return SamplerStatus.NoChange
            Else
                InsertPoint = loc
                If pr.Status = PromptStatus.OK Then
                    Return SamplerStatus.OK
                End If
            End If
        Catch ex As System.Exception
            ' Any exception raised while sampling, including from the nested keyword prompts, is
            ' reported as NoChange, so the last preview stays on screen.
            Return SamplerStatus.NoChange 'When user pressed enter at angle then exit the command
        End Try
        ' Reached when the location changed but the status is not OK, for example a keyword or
        ' Enter; Cancel stops sampling.
        Return SamplerStatus.Cancel
    End Function

    ''' <summary>
    ''' Draws the block preview
    ''' </summary>
    ''' <param name="draw"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function WorldDraw(ByVal draw As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
        ' One transaction per redraw: it is committed after drawing, or aborted if anything
        ' throws. WorldDraw still returns True, so a failed frame simply draws nothing.
        Dim TransactionManager As Transaction = MInsertSymbol.oDocument.Database.TransactionManager.StartTransaction()
        Using TransactionManager
            Dim blkRef As BlockReference = Nothing
            Try
                ' A fresh in-memory reference is built every frame and is never added to the
                ' database. Its own rotation and mirroring therefore start over each time. The
                ' label edits made by the helpers go into the block definition instead, which is
                ' why they set absolute values that are the same on every frame.
                blkRef = New BlockReference(InsertPoint, blkTableObjID)
                blkRef.ScaleFactors = New Scale3d(SymbolScale)
                Dim StartPoint As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
                Dim EndPoint As Point3d = blkRef.GeometryExtentsBestFit().MinPoint

                ' Hides matching text in the block definition before the frame is drawn, using its
                ' own transaction.
                RemoveSolenoidFromPreview(blkRef)
                If RotateLeft Or RotateRight Then
                    Dim MCS As Point3d = blkRef.Position
                    ' Rotates about the reference's insertion point around world Z, so the symbol
                    ' turns in place at the cursor. Left (+π/2) turns it counterclockwise.
                    Dim blkUcs As Matrix3d = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), MCS)
                    blkRef.TransformBy(blkUcs)
                    ' For subsystems only the reference itself is turned. RotateSymbol's
                    ' counter-rotation of nested PORT labels runs only for other symbols.
                    If IsSubSys Then
                    Else
                        RotateSymbol(blkRef, RotationAngle)
                    End If

                End If

                If FlipHorz Or FlipVertical Then
                    Dim BasePoint As Point3d
                    BasePoint = blkRef.Position
                    Dim startLinePoint As Point3d
                    Dim EndLinePoint As Point3d
                    Dim mirrorLine As Line3d
                    Dim ext As Extents3d
                    Dim mirrorM As New Matrix3d()
                    ' The mirror line passes through the middle of the already rotated extents.
                    ' Example with extents (0,0)–(10,4): a horizontal flip mirrors about x=5, from
                    ' (5,4) to (5,0). A vertical flip mirrors about y=2, from (0,2) to (10,2). Z
                    ' is fixed at 0.
                    StartPoint = blkRef.GeometricExtents.MaxPoint
                    EndPoint = blkRef.GeometricExtents.MinPoint

                    If FlipHorz Then
                        startLinePoint = New Point3d(EndPoint.X + (StartPoint.X - EndPoint.X) / 2, StartPoint.Y, 0.0)
                        EndLinePoint = New Point3d(EndPoint.X + (StartPoint.X - EndPoint.X) / 2, EndPoint.Y, 0.0)
                    Else
                        startLinePoint = New Point3d(EndPoint.X, EndPoint.Y + (StartPoint.Y - EndPoint.Y) / 2, 0.0)
                        EndLinePoint = New Point3d(StartPoint.X, EndPoint.Y + (StartPoint.Y - EndPoint.Y) / 2, 0.0)
                    End If
                    mirrorLine = New Line3d(startLinePoint, EndLinePoint)
                    blkRef.TransformBy(Matrix3d.Mirroring(mirrorLine))
                    If IsSubSys Then
                        Dim btr As BlockTableRecord = TransactionManager.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
                        For Each blkId As ObjectId In btr
                            Dim ent As Entity = TransactionManager.GetObject(blkId, OpenMode.ForWrite)
                            If TypeOf ent Is BlockReference Then
                                Dim blkRef1 As BlockReference = ent
                                flipSymbol(blkRef1, FlipHorz)
                            ElseIf TypeOf ent Is DBText Then
                                Dim txt As DBText = ent
                                If txt.TextString.Trim() <> "" And txt.TextString.Trim <> "?" Then
                                    ext = txt.GeometricExtents
                                    If FlipHorz Then
                                        txt.IsMirroredInX = True
                                    Else
                                        txt.IsMirroredInY = True
                                    End If
                                    MInsertSymbol.GetLocationAfterResetUsedINRotate(ext, txt.GeometricExtents, txt)
                                End If
                            End If ' TypeOf ent Is BlockReference
                        Next blkId
                    Else
                        ' For ordinary symbols, flipSymbol adjusts the labels of nested PORT and
                        ' anonymous references inside the definition.
                        flipSymbol(blkRef, FlipHorz)
                    End If
                    ' Mirroring about a center line also moves the insertion point. Resetting it
                    ' moves the whole mirrored symbol back under the cursor. Example: base (2,0)
                    ' mirrored about x=5 becomes (8,0), and is set back to (2,0).
                    blkRef.Position = BasePoint 'need to preserve the after mirror Base point in the preview block

                End If
                ' The reference is disposed right after drawing because it was never added to the
                ' database.
                draw.Geometry.Draw(blkRef)
                blkRef.Dispose()
                TransactionManager.Commit()
            Catch ex As System.Exception
                If blkRef IsNot Nothing AndAlso Not blkRef.IsDisposed Then blkRef.Dispose()
                TransactionManager.Abort()
            End Try
        End Using
        Return True
    End Function

    ''' <summary>
    '''  Remove the Solenoid Twisted Annotation comeup in the LSAL preview block
    ''' </summary>
    ''' <param name="br"></param>
    ''' <remarks></remarks>
    Public Sub RemoveSolenoidFromPreview(ByVal br As BlockReference)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Separate transaction with a document lock, because this routine writes to the block
        ' definition while the jig is running.
        Dim tr As Transaction = doc.Database.TransactionManager.StartTransaction()
        Using doclock As DocumentLock = doc.LockDocument()
            Using tr
                Try
                    Dim btr As BlockTableRecord = tr.GetObject(br.BlockTableRecord, OpenMode.ForRead)
                    For Each objid As ObjectId In btr
                        Dim ent As Entity = tr.GetObject(objid, OpenMode.ForRead)

                        If TypeOf ent Is DBText Then ' to check the EQPM not intersect with other object
                            Dim txt As DBText = ent
                            Using res As ResultBuffer = txt.XData
                            If res IsNot Nothing Then
                                For Each restype As TypedValue In res
                                    If restype.TypeCode = 1001 Then
                                        ' In Visual Basic, And binds tighter than Or. The test is
                                        ' therefore (SOLENOID and ID) or FUNCTION. "SOLENOID1ID"
                                        ' and "XFUNCTION" match; "SOLENOID" alone does not.
                                        If restype.Value.ToString().ToUpperInvariant().Contains("SOLENOID") And restype.Value.ToString().ToUpperInvariant().Contains("ID") Or restype.Value.ToString().ToUpperInvariant().Contains("FUNCTION") Then
                                            txt.UpgradeOpen()
                                            ' The text is hidden in the block definition, and the
                                            ' commit makes this last, so other references to the
                                            ' same definition show it hidden too.
                                            txt.Visible = False
                                            txt.DowngradeOpen()
                                            txt.Dispose()
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            End Using
                        End If
                    Next
                    tr.Commit()
                Catch ex As System.Exception
                    tr.Abort()
                End Try
            End Using
        End Using
    End Sub

    Private Sub FlipPumpSymbol(ByVal EntityObj As Entity, ByVal FlipHorizontal As Boolean)
        Dim xForm As Matrix3d = New Matrix3d()
        If (FlipHorizontal) Then
            xForm = Matrix3d.Mirroring(New Line3d(New Point3d(), New Point3d(0, 1, 0)))
        Else
            xForm = Matrix3d.Mirroring(New Line3d(New Point3d(), New Point3d(1, 0, 0)))
        End If
        ' Only dynamic references whose name starts with "*U" or "RotationArrow" are changed.
        ' Their Rotation property is swapped between "LH (CCW)" and "RH (CW)", because a mirror
        ' image turns the opposite way. Any other value is left as it is.
        If (TypeOf EntityObj Is BlockReference) Then
            Dim ent As BlockReference = EntityObj
            If (ent.IsDynamicBlock And (ent.Name.StartsWith("*U") Or ent.Name.StartsWith("RotationArrow"))) Then
                If Not IsPumpSymRotated Then
                    Dim pc As DynamicBlockReferencePropertyCollection = ent.DynamicBlockReferencePropertyCollection
                    For Each prp As DynamicBlockReferenceProperty In pc
                        If prp.PropertyName.Equals("Rotation") Then
                            If prp.Value = "LH (CCW)" Then
                                prp.Value = "RH (CW)"
                            ElseIf prp.Value = "RH (CW)" Then
                                prp.Value = "LH (CCW)"
                            End If
                        End If
                    Next
                    IsPumpSymRotated = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fixes labels after a mirror. Ordinary symbols: each nested reference in the definition is
    ''' processed. PORT references get non-empty attributes mirrored and re-centred; "*U" references
    ''' get every attribute mirrored without re-centring; each nested reference then goes through
    ''' FlipPumpSymbol. Subsystems: only the passed reference's own attributes are handled.
    ''' </summary>
    Public Sub flipSymbol(ByVal blkRef As BlockReference, ByVal FlipHorizontal As Boolean)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim tr As Transaction = doc.Database.TransactionManager.StartTransaction()
        Using tr
            Using doclock As DocumentLock = doc.LockDocument
                Try
                    If Not IsSubSys Then
                        Dim bltrecObject As BlockTableRecord = tr.GetObject(blkRef.BlockTableRecord, OpenMode.ForWrite)
                        Dim ent1 As BlockTableRecordEnumerator = bltrecObject.GetEnumerator
                        Dim PumpSymRotatedBefore As Boolean = IsPumpSymRotated
                        While ent1.MoveNext
                            Dim ent As Entity = tr.GetObject(ent1.Current, OpenMode.ForWrite)
                            Dim IsFlipOfFunctionPerformed As Boolean = False

                            If TypeOf ent Is BlockReference Then
                                Dim blkRef1 As BlockReference = ent
                                Dim BlkRefName As String = ""
                                ' A dynamic reference's Name is that of its anonymous definition,
                                ' so the dynamic definition's name is used to recognize "PORT".
                                If blkRef1.IsDynamicBlock Then
                                    Dim dynblkTblRecord = tr.GetObject(blkRef1.DynamicBlockTableRecord, OpenMode.ForRead)
                                    BlkRefName = CType(dynblkTblRecord, BlockTableRecord).Name
                                Else
                                    BlkRefName = blkRef1.Name

                                End If


                                If (BlkRefName.ToUpperInvariant() = "PORT") Then
                                    Dim vecFixedAttIDs As New Collection
                                    ' Get each attref who has fixed location and check status
                                    Dim AttributeCollection As AttributeCollection = blkRef1.AttributeCollection
                                    For Each attId As ObjectId In AttributeCollection
                                        Dim attRef As AttributeReference
                                        attRef = tr.GetObject(attId, OpenMode.ForWrite)
                                        If attRef.TextString.Trim <> String.Empty Then
                                            Dim ext2d As Extents3d = attRef.GeometricExtents
                                            If FlipHorizontal Then
                                                attRef.IsMirroredInX = True
                                            Else
                                                attRef.IsMirroredInY = True
                                            End If
                                            ' Measured before and after the mirror flag so
                                            ' GetLocationAfterReset keeps the label's box center
                                            ' where it was.
                                            attRef.Position = GetLocationAfterReset(attRef.Position, ext2d, attRef.GeometricExtents)
                                        End If
                                    Next

                                End If
                                If (blkRef1.Name.ToUpperInvariant().StartsWith("*U")) Then
                                    IsFlipOfFunctionPerformed = True
                                    Dim vecFixedAttIDs As New Collection
                                    ' Get each attref who has fixed location and check status
                                    Dim AttributeCollection As AttributeCollection = blkRef1.AttributeCollection
                                    For Each attId As ObjectId In AttributeCollection
                                        Dim attRef As AttributeReference
                                        attRef = tr.GetObject(attId, OpenMode.ForWrite)
                                        If FlipHorizontal Then
                                            attRef.IsMirroredInX = True
                                        Else
                                            attRef.IsMirroredInY = True
                                        End If

                                    Next

                                End If
                                IsPumpSymRotated = PumpSymRotatedBefore
                                FlipPumpSymbol(blkRef1, FlipHorizontal)
                            ElseIf TypeOf ent Is MText Then
                                ' MText entities are skipped, and DBText also gets no change here.
                                Continue While
                            ElseIf TypeOf ent Is DBText Then
                            End If
                        End While
                    Else
                        Dim AttributeCollection As AttributeCollection = blkRef.AttributeCollection
                        For Each attId As ObjectId In AttributeCollection
                            Dim attRef As AttributeReference
                            attRef = tr.GetObject(attId, OpenMode.ForWrite)
                            If attRef.TextString.Trim <> String.Empty Then
                                Dim ext2d As Extents3d = attRef.GeometricExtents
                                If FlipHorizontal Then
                                    attRef.IsMirroredInX = True
                                Else
                                    attRef.IsMirroredInY = True
                                End If

                                If attRef.IsMTextAttribute Then

                                    attRef.UpdateMTextAttribute()

                                    attRef.AdjustAlignment(doc.Database)

                                End If
                                MInsertSymbol.GetLocationAfterResetUsedINRotate(ext2d, attRef.GeometricExtents, attRef)

                            End If
                        Next

                    End If
                    ' Any exception aborts and discards every label change made in this call.
                    tr.Commit()
                Catch ex As System.Exception
                    tr.Abort()
                End Try
            End Using
        End Using

    End Sub


    ''' <summary>
    ''' Sets every attribute of nested PORT references to minus the symbol's angle. After WorldDraw
    ''' turns the outer reference by +angle, the labels end up at 0 and stay horizontal. Example:
    ''' Left gives −π/2 + π/2 = 0. Because the value is assigned rather than added, calling this on
    ''' every frame does not accumulate.
    ''' </summary>
    Public Sub RotateSymbol(ByVal blkRef As BlockReference, ByVal oRotationAngle As Double)

        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        ' An open-close transaction is enough here; its commit stores the new attribute rotations
        ' in the definition.
        Using tr As Transaction = doc.Database.TransactionManager.StartOpenCloseTransaction
            Try
                Dim PtMax As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
                Dim PtMin As Point3d = blkRef.GeometryExtentsBestFit().MinPoint
                Dim centerPt As Point3d = New Point3d(PtMin.X + (PtMax.X - PtMin.X) / 2, PtMin.Y + (PtMax.Y - PtMin.Y) / 2, 0)

                Dim BlkTableRecord As BlockTableRecord = tr.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
                Dim RotationMatrix As Matrix3d = Matrix3d.Rotation(oRotationAngle, New Vector3d(0, 0, 1), Point3d.Origin)
                Dim ObjIds As BlockTableRecordEnumerator = BlkTableRecord.GetEnumerator
                While ObjIds.MoveNext
                    Dim Entityobj As Entity = tr.GetObject(ObjIds.Current, OpenMode.ForWrite)
                    If (TypeOf Entityobj Is BlockReference) Then
                        Dim blkRef1 As BlockReference = Entityobj
                        Dim BlkRefName As String = ""
                        If blkRef1.IsDynamicBlock Then
                            Dim dynblkTblRecord = tr.GetObject(blkRef1.DynamicBlockTableRecord, OpenMode.ForRead)
                            BlkRefName = CType(dynblkTblRecord, BlockTableRecord).Name
                        Else
                            BlkRefName = blkRef1.Name

                        End If
                        If (BlkRefName.ToUpperInvariant() = "PORT") Then
                            ' Get each attref who has fixed location and check status
                            Dim AttributeCollection As AttributeCollection = blkRef1.AttributeCollection
                            For Each attId As ObjectId In AttributeCollection
                                Dim attRef As AttributeReference
                                attRef = tr.GetObject(attId, OpenMode.ForWrite)
                                ' Empty and non-empty attributes receive the same rotation.
                                If attRef.TextString.Trim <> String.Empty Then
                                    attRef.Rotation = -1 * oRotationAngle
                                Else
                                    attRef.Rotation = -1 * oRotationAngle
                                End If
                            Next

                        End If
                    ElseIf (TypeOf Entityobj Is AttributeDefinition) Then

                    End If
                End While

                tr.Commit()
            Catch ex As System.Exception
                tr.Abort()
            End Try
        End Using

    End Sub


    ''' <summary>
    ''' Turns the parts of a subsystem definition. Nested references go through RotateSymbol.
    ''' Non-empty MText and DBText get −angle so they read upright, attribute definitions are reset
    ''' to 0, and Polyline2d outlines rotate about their own box center.
    ''' </summary>
    Public Sub RotateSubsystem(ByVal blkRef As BlockReference, ByVal oRotationAngle As Double)

        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        Using tr As Transaction = doc.Database.TransactionManager.StartOpenCloseTransaction
            Try
                Dim RotationMatrix As Matrix3d = Matrix3d.Rotation(oRotationAngle, New Vector3d(0, 0, 1), Point3d.Origin)
                Dim BlkTableRecord As BlockTableRecord

                BlkTableRecord = tr.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)

                ' If the definition already has direct, non-erased references, it is copied with
                ' Wblock and Insert, and blkRef is pointed at the copy. The later edits then
                ' change only the copy and not the other inserts.
                If BlkTableRecord.GetBlockReferenceIds(True, False).Count > 0 Then
                    Dim oTempDatabase As Database = MInsertSymbol.oDocument.Database.Wblock(BlkTableRecord.ObjectId)
                    Dim id As ObjectId = MInsertSymbol.oDocument.Database.Insert(String.Empty, oTempDatabase, True)

                    blkRef.BlockTableRecord = id
                    BlkTableRecord = tr.GetObject(id, OpenMode.ForWrite)
                    ' A new GUID string gives the copied definition a name that cannot clash with
                    ' an existing block.
                    BlkTableRecord.Name = Guid.NewGuid().ToString()

                    oTempDatabase.Dispose()
                End If

                Dim ObjIds As BlockTableRecordEnumerator = BlkTableRecord.GetEnumerator
                While ObjIds.MoveNext
                    Dim Entityobj As Entity = tr.GetObject(ObjIds.Current, OpenMode.ForWrite)

                    If (TypeOf Entityobj Is BlockReference) Then
                        RotateSymbol(Entityobj, oRotationAngle)
                    ElseIf TypeOf Entityobj Is MText Then
                        Dim Mtxt As MText = Entityobj
                        If Mtxt.Text.Trim <> String.Empty Then
                            Try
                                Mtxt.Rotation = -1 * oRotationAngle
                            Catch ex As System.Exception

                            End Try
                        End If
                    ElseIf TypeOf Entityobj Is AttributeDefinition Then
                        Dim mAtt As AttributeDefinition = Entityobj
                        mAtt.Rotation = 0
                    ElseIf TypeOf Entityobj Is DBText Then
                        Dim txt As DBText = Entityobj
                        If txt.TextString.Trim <> String.Empty Then
                            txt.Rotation = -1 * oRotationAngle
                        End If
                    ElseIf TypeOf Entityobj Is Polyline2d Then
                        If Not SubSysBallonRotated Then
                            Dim ext3d As Extents3d = Entityobj.GeometricExtents
                            Dim mrotationM As Matrix3d = Matrix3d.Rotation(oRotationAngle, New Vector3d(0, 0, 1), GetCenterPointOfBoundingBox(ext3d))
                            Entityobj.TransformBy(mrotationM)
                        End If
                    End If
                End While
                SubSysBallonRotated = True
                tr.Commit()
            Catch ex As System.Exception
                tr.Abort()
            End Try
        End Using

    End Sub

    Public Function GetCenterPointOfBoundingBox(ByVal gextents As Extents3d) As Point3d
        Dim PtMin As Point3d = gextents.MinPoint
        Dim PtMax As Point3d = gextents.MaxPoint
        ' Center of the box in X and Y, with Z forced to 0. Example: min (2,4,1) and max (6,10,3)
        ' give (4,7,0).
        GetCenterPointOfBoundingBox = New Point3d(PtMin.X + (PtMax.X - PtMin.X) / 2, PtMin.Y + (PtMax.Y - PtMin.Y) / 2, 0)
    End Function

    ''' <summary>
    ''' Rotates a symbol's definition contents about the definition origin, which is the reference's
    ''' base point. Text and attributes are counter-rotated and re-centred so they stay readable.
    ''' The outer reference's solenoid attributes are then moved around the symbol's center while
    ''' keeping their own angle.
    ''' </summary>
    Public Sub RotateSymbol_W(ByVal blkRef As BlockReference, ByVal RotationAngle As Double)
        Dim doc As Document
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' No Catch here: an exception ends the Using, and disposing the uncommitted transaction
        ' discards the edits.
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction
            Dim BlkTableRecord As BlockTableRecord = tr.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            Dim PtMax As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
            Dim PtMin As Point3d = blkRef.GeometryExtentsBestFit().MinPoint
            Dim centerPt As Point3d = New Point3d(PtMin.X + (PtMax.X - PtMin.X) / 2, PtMin.Y + (PtMax.Y - PtMin.Y) / 2, 0)

            ' Copies the definition only when more than one reference uses it. The copy is renamed
            ' to a GUID and retargeted, as in RotateSubsystem.
            If BlkTableRecord.GetBlockReferenceIds(True, False).Count > 1 Then
                Dim oTempDatabase As Database = doc.Database.Wblock(BlkTableRecord.ObjectId)
                Dim id As ObjectId = doc.Database.Insert(String.Empty, oTempDatabase, True)

                blkRef.BlockTableRecord = id
                BlkTableRecord = tr.GetObject(id, OpenMode.ForWrite)
                BlkTableRecord.Name = Guid.NewGuid().ToString()
                oTempDatabase.Dispose()
            End If
            If BlkTableRecord.IsWriteEnabled = False Then BlkTableRecord.UpgradeOpen()
            RotationAngle = RotationAngle
            Dim RotationMatrix As Matrix3d = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), Point3d.Origin)

            Dim ObjIds As BlockTableRecordEnumerator = BlkTableRecord.GetEnumerator
            While ObjIds.MoveNext
                Dim Entityobj As Entity = tr.GetObject(ObjIds.Current, OpenMode.ForWrite)
                If TypeOf Entityobj Is AttributeReference Then
                    Dim itemAttRef As AttributeReference = Entityobj
                    ' Attribute references tagged ITEM# are left untouched: neither rotated nor
                    ' counter-rotated.
                    If itemAttRef.Tag.ToUpperInvariant() <> "ITEM#" Then
                        itemAttRef.TransformBy(RotationMatrix)
                        If itemAttRef.TextString.Trim <> String.Empty Then
                            Dim ext2d As Extents3d = itemAttRef.GeometricExtents
                            ' Subtracting the angle undoes the matrix rotation of the text
                            ' direction. Example: a label at 0 is turned by π/2 to π/2, then set
                            ' back to 0, and re-centred where the rotated box center was.
                            itemAttRef.Rotation -= RotationAngle
                            itemAttRef.Position = GetLocationAfterReset(itemAttRef.Position, ext2d, itemAttRef.GeometricExtents)
                        End If
                    End If
                Else
                    ' Every entity other than an attribute reference is rotated about the
                    ' definition origin.
                    Entityobj.TransformBy(RotationMatrix)
                    If (TypeOf Entityobj Is BlockReference) Then
                        Dim blkRef1 As BlockReference = Entityobj
                        Dim vecFixedAttIDs As New Collection
                        ' Get each attref who has fixed location and check status
                        Dim AttributeCollection As AttributeCollection = blkRef1.AttributeCollection
                        For Each attId As ObjectId In AttributeCollection
                            Dim attRef As AttributeReference
                            attRef = tr.GetObject(attId, OpenMode.ForWrite)
                            If attRef.TextString.Trim <> String.Empty Then
                                Dim ext2d As Extents3d = attRef.GeometricExtents
                                attRef.Rotation -= RotationAngle
                                attRef.Position = GetLocationAfterReset(attRef.Position, ext2d, attRef.GeometricExtents)
                            End If
                        Next
                    ElseIf TypeOf Entityobj Is MText Then
                        Dim MText As MText = Entityobj
                        If MText.Text.Trim <> String.Empty Then
                            Try
                                Dim ext2d As Extents3d = MText.GeometricExtents
                                MText.Rotation -= RotationAngle
                                MText.Location = GetLocationAfterReset(MText.Location, ext2d, MText.GeometricExtents)
                            Catch ex As System.Exception

                            End Try

                        End If
                    ElseIf (TypeOf Entityobj Is DBText) Then
                        Dim txt As DBText = Entityobj
                        If txt.TextString.Trim <> String.Empty Then
                            Try
                                Dim ext2d As Extents3d = txt.GeometricExtents
                                txt.Rotation -= RotationAngle
                                txt.Position = GetLocationAfterReset(txt.Position, ext2d, txt.GeometricExtents)

                            Catch ex As System.Exception

                            End Try
                        End If

                    End If
                End If

            End While

            Dim Ucs As Matrix3d = doc.Editor.CurrentUserCoordinateSystem
            Dim CsUcs As CoordinateSystem3d = Ucs.CoordinateSystem3d
            Dim attrColl As AttributeCollection = blkRef.AttributeCollection
            For Each itatr As ObjectId In attrColl
                Dim AttRef As AttributeReference = CType(tr.GetObject(itatr, OpenMode.ForWrite), AttributeReference)
                If AttRef.Tag.Trim = "Solenoid1ID" Or AttRef.Tag.Trim = "Solenoid2ID" Or _
                    AttRef.Tag.Trim = "Solenoid1Function" Or AttRef.Tag.Trim = "Solenoid2Function" Then

                    If AttRef.TextString <> "" Then
                        Dim angle As Double = AttRef.Rotation
                        ' Each solenoid tag with text is swung about the center of the reference's
                        ' pre-rotation extents, around the current UCS Z axis. Its saved angle is
                        ' then restored so the text stays level, and it is re-centred. Tags are
                        ' compared after trimming and are case-sensitive.
                        AttRef.TransformBy(Matrix3d.Rotation(RotationAngle, CsUcs.Zaxis, centerPt))
                        Dim ext2d As Extents3d = AttRef.GeometricExtents
                        AttRef.Rotation = angle
                        AttRef.Position = GetLocationAfterReset(AttRef.Position, ext2d, AttRef.GeometricExtents)
                    End If
                End If
            Next

            ' Re-points the reference at the definition that was edited, which matters when a copy
            ' was made above.
            blkRef.BlockTableRecord = BlkTableRecord.ObjectId
            BlkTableRecord.Dispose()

            PtMax = blkRef.GeometryExtentsBestFit().MaxPoint
            PtMin = blkRef.GeometryExtentsBestFit().MinPoint

            Dim ExtBefore As Extents3d = New Extents3d(centerPt, centerPt)
            blkRef.Position = GetLocationAfterReset(blkRef.Position, ExtBefore, blkRef.GeometricExtents)

            tr.Commit()

        End Using
    End Sub

    ''' <summary>
    ''' Moves a location by the vector from the after-change box center to the before-change center.
    ''' An entity whose box shifted when its rotation or mirror flag changed thus keeps its visual
    ''' center. Example: before (0,0)–(4,2) has center (2,1); after (3,0)–(7,2) has center (5,1);
    ''' location (3,0) becomes (0,0). Both centers have Z 0, so Z is never changed.
    ''' </summary>
    Private Function GetLocationAfterReset(ByVal LocationPoint As Point3d, ByVal ExtentsBefore As Extents3d, ByVal ExtentsAfter As Extents3d) As Point3d
        Dim PtMin As Point3d = ExtentsBefore.MinPoint
        Dim PtMax As Point3d = ExtentsBefore.MaxPoint
        Dim BeforeCenterPt As Point3d = New Point3d(PtMin.X + (PtMax.X - PtMin.X) / 2, PtMin.Y + (PtMax.Y - PtMin.Y) / 2, 0)

        PtMin = ExtentsAfter.MinPoint
        PtMax = ExtentsAfter.MaxPoint
        Dim AfterCenterPt As Point3d = New Point3d(PtMin.X + (PtMax.X - PtMin.X) / 2, PtMin.Y + (PtMax.Y - PtMin.Y) / 2, 0)
        GetLocationAfterReset = LocationPoint.TransformBy(Matrix3d.Displacement(AfterCenterPt.GetVectorTo(BeforeCenterPt)))
    End Function

End Class
