Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports VestLocalization
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Math
Imports Autodesk.AutoCAD.Colors

''' <summary>
''' A DrawJig that previews a scaled block reference under the cursor. DoGetPoint drives
''' Editor.Drag, which calls Sampler to read the point and any Rotate or Flip keyword, and WorldDraw
''' to redraw the preview with the rotation and flips gathered so far. After DoGetPoint returns
''' True, callers read InSertionPoint, GetAngle and the flip properties to place the real symbol.
''' </summary>
Public Class SymbolPreview
    Inherits DrawJig

    Private SymbolName As String
    ''' <summary>
    ''' Applied to every preview reference as a uniform Scale3d in WorldDraw, and used by
    ''' Transformation as the scaling factor.
    ''' </summary>
    Private SymbolScale As Double = 1
    ''' <summary>
    ''' Stays at the origin until Sampler stores the first acquired point; WorldDraw inserts the
    ''' preview here on every frame.
    ''' </summary>
    Private InsertPoint As Point3d
    ''' <summary>
    ''' Must name a block table record before Drag starts, because WorldDraw builds its
    ''' BlockReference from it; DoGetPoint sets it.
    ''' </summary>
    Private blkTableObjID As ObjectId = ObjectId.Null
    ''' <summary>
    ''' The Object value is converted to the Boolean IsPort on assignment; when it is True, Sampler
    ''' offers no keywords and ignores keyword results, so only a point can be picked.
    ''' </summary>
    Public WriteOnly Property IsPortSymnol As Object
        Set(value As Object)
            IsPort = value
        End Set
    End Property
    ''' <summary>
    ''' Supplies the localized keyword and prompt strings; Sampler and DoGetPoint compare user input
    ''' against these same strings, upper-cased, so both sides always agree.
    ''' </summary>
    Dim oResManager As ResManager
    Dim IsPort As Boolean = False
    ''' <summary>
    ''' Cumulative angle in radians: each Left adds pi/2 and each Right subtracts pi/2, so Left,
    ''' Left, Right leaves pi/2 (about 1.5708).
    ''' </summary>
    Dim RotationAngle As Double = 0
    ''' <summary>
    ''' These four flags are set to True by Sampler and never cleared in this class; for the flips,
    ''' the parity counters countHorz and countVert decide whether a mirror is actually drawn.
    ''' </summary>
    Dim FlipVertical As Boolean = False
    Dim FlipHorz As Boolean = False
    Dim RotateLeft As Boolean = False
    Dim RotateRight As Boolean = False
    ''' <summary>
    ''' Holds the last point stored by Sampler, which after a successful drag is the point the user
    ''' accepted.
    ''' </summary>
    Public ReadOnly Property InSertionPoint As Point3d
        Get
            Return InsertPoint
        End Get
    End Property
    ''' <summary>
    ''' Returns the cumulative rotation in radians, not degrees.
    ''' </summary>
    Public ReadOnly Property GetAngle As Double
        Get
            Return RotationAngle
        End Get
    End Property
    Public ReadOnly Property GetFlipVertical As Boolean
        Get
            Return FlipVertical
        End Get
    End Property
    ''' <summary>
    ''' CInt(True) is -1 in VB, so this returns -1.0 once a horizontal flip was chosen and 0
    ''' otherwise; it does not reflect the parity of countHorz.
    ''' </summary>
    Public ReadOnly Property GetFlipHorrizontal As Double
        Get
            Return CInt(FlipHorz)
        End Get
    End Property
    ''' <summary>
    ''' Read fresh from the active editor on every access, so it follows UCS changes.
    ''' </summary>
    Public ReadOnly Property UCS As Matrix3d
        Get
            Return Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem
        End Get
    End Property
    ''' <summary>
    ''' Scales about mBase by SymbolScale.
    ''' </summary>
    Public ReadOnly Property Transformation As Matrix3d
        Get
            Return Matrix3d.Scaling(SymbolScale, mBase)
        End Get
    End Property
    ''' <summary>
    ''' IsOrificeSymbol limits the keywords to Flip only; Isexploded, for non-orifice symbols,
    ''' removes all keywords so only a point is taken.
    ''' </summary>
    Public Sub New(ByVal BlockName As String, ByVal previewScale As Double, Optional ByVal IsOrificeSymbol As Boolean = False, Optional Isexploded As Boolean = False)
        SymbolName = BlockName
        SymbolScale = previewScale
        oResManager = New ResManager
        ' InsertPoint is still the default origin here, so mBase becomes the UCS origin expressed
        ' in world coordinates.
        mBase = InsertPoint.TransformBy(UCS)
        IsOrifice = IsOrificeSymbol
        IsExplodedSubSys = Isexploded
    End Sub
    Dim mBase As Point3d
    ''' <summary>
    ''' Keywords are offered to normal symbols only while this stays False.
    ''' </summary>
    Dim FlipOrRotateDone As Boolean = False
    Dim IsOrifice As Boolean = False
    Dim IsExplodedSubSys As Boolean = False
    ''' <summary>
    ''' Runs the drag and returns True when a point is accepted; Enter without a point, a cancel, or
    ''' any exception returns False. A Rotate or Flip keyword ends one Drag call, so the method
    ''' drags again to keep the preview live with the new orientation.
    ''' </summary>
    Public Function DoGetPoint(ByVal ObjID As ObjectId) As Boolean
        Try
            ' Must be stored before the first Drag, because WorldDraw is called during it.
            blkTableObjID = ObjID

            Dim objEditor As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            Dim prDragResult As PromptResult = Nothing

            ''----------------------------------------------------------------------
            ' Actual interactive drag loop.
            Do
                ' Drag repeatedly calls Sampler and WorldDraw until a point, a keyword, Enter or a
                ' cancel ends it.
                prDragResult = objEditor.Drag(Me)
                ' Because an OK status returns at once, the closing Loop While condition is never
                ' true and the outer Do runs a single time; repeated drags come from the inner
                ' While.
                If prDragResult.Status = PromptStatus.OK Then Return True
                ' NullResponseAccepted in Sampler lets Enter end the drag with status None, which
                ' means no placement.
                If prDragResult.Status = PromptStatus.None Then
                    Exit Do
                End If
                ' Drag again while a Rotate or Flip keyword was entered.
                While prDragResult.StringResult.ToUpperInvariant = oResManager.GetString("Rotate").ToUpperInvariant Or prDragResult.StringResult.ToUpperInvariant = oResManager.GetString("Flip").ToUpperInvariant
                    ' Case-insensitive keyword test. A cancel has no matching StringResult, so the
                    ' While is skipped, the Loop While test fails and the method returns False.
                    prDragResult = Nothing
                    prDragResult = objEditor.Drag(Me)
                    If prDragResult.Status = PromptStatus.OK Then Return True
                    If prDragResult.Status = PromptStatus.None Then
                        Exit While
                    End If
                End While

            Loop While prDragResult.Status = PromptStatus.OK
            ''----------------------------------------------------------------------

        Catch
        End Try
        ' Reached on Enter, on a cancel, or after an exception is swallowed by the Catch.
        Return False

    End Function
    ''' <summary>
    ''' Prompts for a double and returns its Value, which VB converts implicitly to the String
    ''' return type.
    ''' </summary>
    Public Function GetStringFromUser() As String
        ' Get the current document editor.
        Dim objEditor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

        Dim prPtRes As PromptDoubleResult


        Dim prPtOpts As New PromptDoubleOptions(vbLf & "Enter Angle: ")
        prPtRes = objEditor.GetDouble(prPtOpts)
        If prPtRes.Status <> PromptStatus.OK Then Return String.Empty
        Return prPtRes.Value

    End Function
    ''' <summary>
    ''' Called by Drag on every input event. It rebuilds the prompt options, acquires a point, turns
    ''' a Rotate or Flip keyword into a nested keyword prompt that updates the rotation or flip
    ''' state, and reports NoChange when the point has not moved so WorldDraw is not called again.
    ''' </summary>
    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus
        Dim RotateAngle As Double
        Dim aDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim opts As JigPromptPointOptions = New JigPromptPointOptions
        ' Accepting a null response lets the user end the drag with Enter, which DoGetPoint sees
        ' as status None.
        opts.UserInputControls = UserInputControls.Accept3dCoordinates Or UserInputControls.NullResponseAccepted

        ' Three cases: orifice symbols get only Flip and no message; normal, non-exploded,
        ' non-port symbols get Rotate and Flip with Rotate as the default; exploded or port
        ' symbols get a point prompt only.
        If IsOrifice = False Then
            opts.Message = oResManager.GetString("SpecifyInsertionPoint")
            If IsExplodedSubSys = False Then
                If FlipOrRotateDone = False Then
                    If IsPort = False Then
                        opts.Keywords.Add(oResManager.GetString("Rotate"))
                        opts.Keywords.Add(oResManager.GetString("Flip"))
                        opts.Keywords.Default = oResManager.GetString("Rotate")
                    End If
                End If
            End If
        Else
            opts.Keywords.Add(oResManager.GetString("Flip"))
        End If

        Try
            Dim rslt As PromptPointResult = prompts.AcquirePoint(opts)
            ' Port symbols never act on keywords. Orifice symbols have IsPort False, so their Flip
            ' keyword is handled here.
            If IsPort = False Then
                If rslt.Status = PromptStatus.Keyword Then
                    If rslt.StringResult.Trim.ToUpperInvariant = oResManager.GetString("Rotate").ToUpperInvariant Then
                        ' Get the current document editor.
                        Dim objEditor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                        ' A second prompt issued from inside the sampler. Left is the default, so
                        ' Enter counts as Left.
                        Dim optsRotate As New PromptKeywordOptions("")
                        optsRotate.Keywords.Add(oResManager.GetString("Left"))
                        optsRotate.Keywords.Add(oResManager.GetString("Right"))
                        optsRotate.Keywords.Default = oResManager.GetString("Left")
                        Dim prPtRes As PromptResult
                        prPtRes = objEditor.GetKeywords(optsRotate)
                        ' If the sub-prompt is cancelled and neither keyword matches, RotateAngle
                        ' stays 0 and the cumulative angle does not change.
                        If prPtRes.StringResult.ToUpperInvariant = oResManager.GetString("Left").ToUpperInvariant Then
                            RotateAngle = 90
                            RotateLeft = True
                        End If
                        If prPtRes.StringResult.ToUpperInvariant = oResManager.GetString("Right").ToUpperInvariant Then
                            RotateAngle = -90
                            RotateRight = True
                        End If
                        ' Degrees to radians: 90 becomes pi/2. The result is added to the running
                        ' total, so rotations accumulate across keywords.
                        RotationAngle += (((Math.PI / 180) * RotateAngle))
                    End If

                    ' Each flip raises a shared counter, and WorldDraw mirrors only on an odd
                    ' count, so choosing Horizontal twice gives countHorz = 2 and no visible
                    ' mirror.
                    If rslt.StringResult.ToUpperInvariant = oResManager.GetString("Flip").ToUpperInvariant Then
                        ' Get the current document editor.
                        Dim objEditor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                        Dim optsVert As New PromptKeywordOptions("")
                        optsVert.Keywords.Add(oResManager.GetString("Horizontal"))
                        optsVert.Keywords.Add(oResManager.GetString("Vertical"))
                        optsVert.Keywords.Default = oResManager.GetString("Horizontal")
                        Dim prPtRes As PromptResult
                        prPtRes = objEditor.GetKeywords(optsVert)
                        If prPtRes.StringResult.ToUpperInvariant = oResManager.GetString("Vertical").ToUpperInvariant Then
                            FlipVertical = True
                            ' The counters are Shared and not reset in this class, so a new
                            ' preview instance starts with the parity left by earlier ones.
                            countVert += 1
                        End If

                        If prPtRes.StringResult.ToUpperInvariant = oResManager.GetString("Horizontal").ToUpperInvariant Then
                            FlipHorz = True
                            countHorz += 1
                        End If
                    End If
                End If
            End If
            Dim newLoc As Point3d = rslt.Value

            ' An unchanged point returns NoChange whatever the status, so the preview is not
            ' redrawn.
            If newLoc = InsertPoint Then
                Return SamplerStatus.NoChange
            Else
                InsertPoint = newLoc

                ' A moved point with any non-OK status ends the sampler with Cancel, but only
                ' after InsertPoint has been updated.
                If (rslt.Status <> PromptStatus.OK) Then
                    Return SamplerStatus.Cancel
                End If

            End If

        Catch
            ' Any exception, including one from the nested keyword prompts, is treated as no
            ' change, so the drag goes on.
            Return SamplerStatus.NoChange

        End Try
        Return SamplerStatus.OK
    End Function
    ''' <summary>
    ''' Shared counters, so every SymbolPreview in the session reads and updates the same flip
    ''' parity.
    ''' </summary>
    Public Shared countVert As Integer = 0
    Public Shared countHorz As Integer = 0
    ''' <summary>
    ''' Builds a temporary BlockReference at InsertPoint on each frame, then applies the rotation,
    ''' the horizontal mirror and the vertical mirror in that order, draws it and disposes it.
    ''' Exceptions are swallowed and True is still returned, so a failing frame is just not drawn.
    ''' </summary>
    Protected Overrides Function WorldDraw(ByVal draw As WorldDraw) As Boolean
        Try

            ' Not added to the database; it exists only to be drawn and is disposed after drawing.
            Using blkRef As New BlockReference(InsertPoint, blkTableObjID)
                blkRef.ScaleFactors = New Scale3d(SymbolScale)


                Dim p_Max As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
                Dim p_Min As Point3d = blkRef.GeometryExtentsBestFit().MinPoint

                ' Once either rotate flag is set, this branch runs on every frame with the cumulative
                ' angle, even when Left then Right brings the net angle back to 0.
                If RotateLeft = True Or RotateRight = True Then
                    ' Center of the best-fit extents with Z forced to 0; extents from (0,0) to (4,2)
                    ' give a pivot of (2,1,0).
                    Dim basePoint As Point3d = New Point3d(p_Min.X + (p_Max.X - p_Min.X) / 2, p_Min.Y + (p_Max.Y - p_Min.Y) / 2, 0)
                    Dim Pos As Point3d = blkRef.Position()
                    Dim RotateBy As Matrix3d = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), basePoint)
                    blkRef.TransformBy(RotateBy)

                    ' Moving the rotated reference back to its old position turns the rotation about
                    ' the center into a rotation about the insertion point, so the symbol stays under
                    ' the cursor.
                    Dim moveby As Matrix3d = Matrix3d.Displacement(blkRef.Position.GetVectorTo(Pos))
                    blkRef.TransformBy(moveby)

                    ' Edits the nested text of the block definition in the database, on every frame,
                    ' so that text cancels the preview rotation.
                    RotateSymbolTest(blkRef, RotationAngle)
                End If

                ' An even count means the flips cancel out, so nothing is mirrored.
                If countHorz Mod 2 = 0 Then
                Else
                    If FlipHorz = True Then
                        Dim pos As Point3d = blkRef.Position
                        p_Max = blkRef.GeometricExtents.MaxPoint
                        p_Min = blkRef.GeometricExtents.MinPoint
                        ' A vertical mirror line through the center X of the current extents; extents
                        ' with X from 0 to 4 give the line X = 2.
                        Dim PointS As Point3d = New Point3d(p_Min.X + (p_Max.X - p_Min.X) / 2, p_Max.Y, 0)
                        Dim PointE As Point3d = New Point3d(p_Min.X + (p_Max.X - p_Min.X) / 2, p_Min.Y, 0)
                        Dim lMirror As Line3d = New Line3d(PointS, PointE)

                        ' Create the mirroring matrix
                        Dim mirrorTransformation As Matrix3d = Matrix3d.Mirroring(lMirror)
                        blkRef.TransformBy(mirrorTransformation)
                        ' Mirrors text flags inside the block definition so labels are set to mirrored
                        ' text in step with the geometry.
                        flipSymbol(blkRef, True)
                        ' The mirror also reflects the insertion point (X 0 about X 2 becomes 4), so
                        ' the old position is restored to keep the symbol under the cursor.
                        blkRef.Position = pos
                    End If
                End If

                ' Applied after any horizontal mirror, so its extents already include that mirror.
                If countVert Mod 2 = 0 Then
                Else
                    If FlipVertical = True Then
                        Dim pos As Point3d = blkRef.Position
                        p_Max = blkRef.GeometryExtentsBestFit.MaxPoint
                        p_Min = blkRef.GeometryExtentsBestFit.MinPoint
                        ' A horizontal mirror line through the center Y of the current extents.
                        Dim PointS As Point3d = New Point3d(p_Min.X, p_Min.Y + (p_Max.Y - p_Min.Y) / 2, 0)
                        Dim PointE As Point3d = New Point3d(p_Max.X, p_Min.Y + (p_Max.Y - p_Min.Y) / 2, 0)
                        Dim lMirror As Line3d = New Line3d(PointS, PointE)

                        ' Create the mirroring matrix
                        Dim mirrorTransformation As Matrix3d = Matrix3d.Mirroring(lMirror)
                        blkRef.TransformBy(mirrorTransformation)
                        flipSymbol(blkRef, False)
                        blkRef.Position = pos
                    End If
                End If
                ' Drawn first and then disposed, because the reference is never added to the database.
                draw.Geometry.Draw(blkRef)
            End Using

        Catch
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Opens the block definition used by blkRef for write and sets mirrored-text flags on its
    ''' nested text: non-blank attributes of nested PORT references and non-blank DBText are flagged
    ''' and shifted so their extents center stays put, and attributes of nested *U references are
    ''' flagged. Flags are set, not toggled, so repeated calls from WorldDraw give the same result.
    ''' An AutoCAD exception aborts every change.
    ''' </summary>
    Public Sub flipSymbol(blkRef As BlockReference, FlipHorizontal As Boolean)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
            ' The document is locked because database objects are written from a jig callback.
            Using docLck As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Try
                    Dim blk As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
                    Dim p_Max As Point3d = blkRef.GeometryExtentsBestFit.MaxPoint
                    Dim p_Min As Point3d = blkRef.GeometryExtentsBestFit.MinPoint
                    Dim basePoint As Point3d = New Point3d(p_Min.X + (p_Max.X - p_Min.X) / 2, p_Min.Y + (p_Max.Y - p_Min.Y) / 2, 0)


                    blk.UpgradeOpen()
                    Dim Mirror As Matrix3d
                    If FlipHorizontal = True Then
                        Mirror = Matrix3d.Mirroring(New Line3d(New Point3d, New Point3d(0, 1, 0)))
                    Else
                        Mirror = Matrix3d.Mirroring(New Line3d(New Point3d, New Point3d(1, 0, 0)))
                    End If

                    ' Changes go into the shared definition, so every reference to this block sees
                    ' them.
                    For Each objId As ObjectId In blk
                        Dim ent As Entity = acTrans.GetObject(objId, OpenMode.ForWrite)

                        ' Only non-attribute entities of the definition are visited.
                        If TypeOf ent IsNot AttributeReference Then
                            Dim Ext As New Extents3d
                            Try
                                Ext = ent.GeometricExtents
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                            End Try
                            Dim mirrorPointStart As Point3d
                            Dim mirrorPointEnd As Point3d
                            If FlipHorizontal = True Then
                                mirrorPointStart = New Point3d(Ext.MinPoint.X + (Ext.MaxPoint.X - Ext.MinPoint.X) / 2, Ext.MinPoint.Y, 0)
                                mirrorPointEnd = New Point3d(mirrorPointStart.X, Ext.MaxPoint.Y, 0)
                            Else
                                mirrorPointStart = New Point3d(Ext.MinPoint.X, Ext.MinPoint.Y + (Ext.MaxPoint.Y - Ext.MinPoint.Y) / 2, 0)
                                mirrorPointEnd = New Point3d(Ext.MaxPoint.X, mirrorPointStart.Y, 0)
                            End If

                            Dim Uneven As Boolean = False
                            Dim mirrorTransformation As Matrix3d = Matrix3d.Mirroring(New Line3d(mirrorPointStart, mirrorPointEnd))
                            If TypeOf ent Is BlockReference Then
                                Dim MblkRef As BlockReference = ent
                                ' Nested references named PORT, in any case, have only their
                                ' non-blank attributes mirrored and recentered.
                                If MblkRef.Name.ToUpperInvariant = "PORT" Then

                                    Dim list As New Collection()
                                    Dim attCol As AttributeCollection = MblkRef.AttributeCollection
                                    For Each objAttr As ObjectId In attCol
                                        Dim attAtr As AttributeReference = DirectCast(acTrans.GetObject(objAttr, OpenMode.ForWrite), AttributeReference)
                                        ' The extents are captured before the flag changes so
                                        ' GetLocationAfterReset can move the text back to its old
                                        ' center.
                                        If attAtr.TextString.Trim <> String.Empty Then
                                            Dim attExt As Extents3d = attAtr.GeometricExtents
                                            If FlipHorizontal = True Then
                                                attAtr.IsMirroredInX = True
                                            Else
                                                attAtr.IsMirroredInY = True
                                            End If

                                            attAtr.Position = GetLocationAfterReset(attAtr.Position, attExt, attAtr.GeometricExtents)


                                        End If

                                    Next
                                End If

                                ' Nested anonymous references, whose names start with *U, get
                                ' every attribute flagged, and attributes holding only whitespace
                                ' are cleared to an empty string.
                                If MblkRef.Name.ToUpperInvariant.StartsWith("*U") Then
                                    Uneven = True
                                    Dim list As New Collection()
                                    Dim attCol As AttributeCollection = MblkRef.AttributeCollection
                                    For Each objAttr As ObjectId In attCol
                                        Dim attAtr As AttributeReference = DirectCast(acTrans.GetObject(objAttr, OpenMode.ForWrite), AttributeReference)

                                        If FlipHorizontal = True Then
                                            attAtr.IsMirroredInX = True
                                        Else
                                            attAtr.IsMirroredInY = True
                                        End If

                                        If attAtr.TextString.Trim = "" Then

                                            attAtr.TextString = ""
                                        End If
                                    Next

                                End If

                            ElseIf TypeOf ent Is MText Then
                                Dim mText As MText = ent
                                If mText.Text.Trim <> String.Empty Then
                                    Dim ExtMtext As New Extents3d
                                End If

                            ElseIf TypeOf ent Is AttributeDefinition Then
                            ElseIf TypeOf ent Is DBText Then
                                Dim mText As DBText = ent
                                ' Blank DBText is skipped; if a text's extents fail, the Catch
                                ' leaves it unchanged.
                                If mText.TextString.Trim <> String.Empty Then

                                    Dim ExtMtext As New Extents3d
                                    Try
                                        ExtMtext = ent.GeometricExtents
                                        If FlipHorizontal = True Then
                                            mText.IsMirroredInX = True
                                        Else
                                            mText.IsMirroredInY = True
                                        End If

                                        mText.Position = GetLocationAfterReset(mText.Position, ExtMtext, ent.GeometricExtents)
                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception

                                    End Try

                                End If

                            End If
                        End If

                    Next
                    ' Commits the definition edits, which stay in the drawing after the preview.
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Sets the rotation of every attribute of nested block references, and of every non-blank
    ''' MText in the definition, to minus the angle. Combined with the preview reference rotated by
    ''' the same angle, this cancels the rotation for those texts. Values are assigned rather than
    ''' added, so repeated calls on each frame give the same result. Any exception aborts all
    ''' changes.
    ''' </summary>
    Public Sub RotateSymbolTest(blkRef As BlockReference, oRotationAngle As Double)


        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        ' An open-close transaction; unlike flipSymbol, no document lock is taken here.
        Using acTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction
            Try
                Dim blk As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
                Dim p_Max As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
                Dim p_Min As Point3d = blkRef.GeometryExtentsBestFit().MinPoint
                Dim basePoint As Point3d = New Point3d(p_Min.X + (p_Max.X - p_Min.X) / 2, p_Min.Y + (p_Max.Y - p_Min.Y) / 2, 0)
                Dim RotateBy As Matrix3d = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), New Point3d)


                For Each objId As ObjectId In blk
                    Dim ent As Entity = acTrans.GetObject(objId, OpenMode.ForWrite)
                    If TypeOf ent Is AttributeReference Then

                    ElseIf TypeOf ent Is BlockReference Then
                        Dim MblkRef As BlockReference = ent
                        Dim list As New Collection()
                        Dim attCol As AttributeCollection = MblkRef.AttributeCollection
                        For Each objAttr As ObjectId In attCol
                            Dim attAtr As AttributeReference = DirectCast(acTrans.GetObject(objAttr, OpenMode.ForWrite), AttributeReference)
                            If attAtr.TextString.Trim <> String.Empty Then
                                attAtr.Rotation = -oRotationAngle
                            Else
                                attAtr.Rotation = -oRotationAngle
                            End If

                        Next


                    ElseIf TypeOf ent Is MText Then
                        Dim mText As MText = ent
                        If mText.Text.Trim <> String.Empty Then
                            Try
                                Dim Ext As Extents3d = ent.GeometricExtents
                                ' An MText whose extents throw is left unchanged.
                                mText.Rotation = -oRotationAngle

                            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                            End Try

                        End If

                    ElseIf TypeOf ent Is DBText Then
                        Dim mText As DBText = ent

                    End If

                Next

                ' Writes the counter-rotations into the definition.
                acTrans.Commit()
            Catch
                acTrans.Abort()
            End Try
        End Using


    End Sub
    ''' <summary>
    ''' Rotates the block definition itself by RotationAngle about its origin, first copying it when
    ''' other references share it. Text then has its rotation reduced by the same angle and is
    ''' recentered, so it moves with the geometry but keeps its reading direction. Solenoid
    ''' attributes on blkRef are swung about the symbol center. There is no Catch: an exception
    ''' leaves the Using, which disposes the transaction without committing.
    ''' </summary>
    Public Sub RotateSymbol_W(blkRef As BlockReference, RotationAngle As Double)
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Using acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()


            Dim blk As BlockTableRecord = acTrans.GetObject(blkRef.BlockTableRecord, OpenMode.ForRead)
            Dim p_Max As Point3d = blkRef.GeometryExtentsBestFit().MaxPoint
            Dim p_Min As Point3d = blkRef.GeometryExtentsBestFit().MinPoint
            Dim basePoint As Point3d = New Point3d(p_Min.X + (p_Max.X - p_Min.X) / 2, p_Min.Y + (p_Max.Y - p_Min.Y) / 2, 0)

            ' If the block definition is shared by several references, work on a private copy of it
            If blk.GetBlockReferenceIds(True, False).Count > 1 Then
                ' Copies the definition into a separate database and inserts it back, which
                ' creates a new block table record that blkRef is pointed at.
                Dim btr As Database = acDoc.Database.Wblock(blk.ObjectId)
                Dim newRefId As ObjectId = acDoc.Database.Insert(String.Empty, btr, True)
                blkRef.BlockTableRecord = newRefId
                blk = acTrans.GetObject(newRefId, OpenMode.ForWrite)
                ' A new GUID gives the copied definition a unique name.
                blk.Name = Guid.NewGuid().ToString()
                btr.Dispose()

            End If
            If blk.IsWriteEnabled = False Then blk.UpgradeOpen()
            ' Transform all objects in the block by the rotation matrix.
            Dim rotationTransformation As Matrix3d = Matrix3d.Rotation(RotationAngle, New Vector3d(0, 0, 1), New Point3d())

            For Each objId As ObjectId In blk ' Rotate block entities by the specified rotation
                Dim ent As Entity = acTrans.GetObject(objId, OpenMode.ForWrite)
                If TypeOf ent Is AttributeDefinition Then
                    Dim attRef As AttributeDefinition = ent
                    ' An attribute tagged ITEM#, in any case, is not rotated at all.
                    If attRef.Tag.ToUpperInvariant <> "ITEM#" Then
                        attRef.TransformBy(rotationTransformation)
                        If attRef.TextString.Trim <> String.Empty Then
                            Dim attExt As Extents3d = attRef.GeometricExtents
                            ' TransformBy already added the angle, so subtracting it restores the
                            ' old text rotation; then the text is shifted so its extents center
                            ' matches the center it had after the transform.
                            attRef.Rotation = attRef.Rotation - RotationAngle
                            attRef.Position = GetLocationAfterReset(attRef.Position, attExt, attRef.GeometricExtents)
                        End If
                    End If
                Else
                    ' Every other entity is rotated first; nested references, MText and DBText
                    ' then have their text rotation reduced again below.
                    ent.TransformBy(rotationTransformation)
                    If TypeOf ent Is BlockReference Then
                        Dim MblkRef As BlockReference = ent
                        Dim list As New Collection()
                        Dim attCol As AttributeCollection = MblkRef.AttributeCollection
                        For Each objAttr As ObjectId In attCol
                            Dim attAtr As AttributeReference = DirectCast(acTrans.GetObject(objAttr, OpenMode.ForWrite), AttributeReference)
                            If attAtr.TextString.Trim <> String.Empty Then
                                Dim attExt As Extents3d = attAtr.GeometricExtents

                                attAtr.Rotation = attAtr.Rotation - RotationAngle

                                attAtr.Position = GetLocationAfterReset(attAtr.Position, attExt, attAtr.GeometricExtents)

                            End If

                        Next

                    ElseIf TypeOf ent Is MText Then
                        Dim mText As MText = ent
                        If mText.Text.Trim <> String.Empty Then
                            Try
                                Dim Ext As Extents3d = ent.GeometricExtents
                                mText.Rotation = mText.Rotation - RotationAngle
                                ' MText uses Location where DBText and attributes use Position;
                                ' the recentering is the same.
                                mText.Location = GetLocationAfterReset(mText.Location, Ext, ent.GeometricExtents)

                            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                            End Try

                        End If

                    ElseIf TypeOf ent Is DBText Then
                        Dim mText As DBText = ent
                        If mText.TextString.Trim <> String.Empty Then
                            Try
                                Dim Ext As Extents3d = ent.GeometricExtents
                                mText.Rotation = mText.Rotation - RotationAngle
                                mText.Position = GetLocationAfterReset(mText.Position, Ext, ent.GeometricExtents)
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception

                            End Try

                        End If

                    End If
                End If

            Next
            ' The current UCS Z axis is the rotation axis for the solenoid attributes.
            Dim m_Ucs As Matrix3d = acDoc.Editor.CurrentUserCoordinateSystem
            Dim m_3dCS As CoordinateSystem3d = m_Ucs.CoordinateSystem3d
            Dim attCol_1 As AttributeCollection = blkRef.AttributeCollection
            For Each objAttr As ObjectId In attCol_1
                Dim attAtr As AttributeReference = DirectCast(acTrans.GetObject(objAttr, OpenMode.ForWrite), AttributeReference)
                ' The tags are matched exactly after trimming, case-sensitively, unlike the
                ' upper-cased ITEM# test, and attributes with empty text are skipped.
                If attAtr.Tag.Trim = "Solenoid1ID" Or attAtr.Tag.Trim = "Solenoid2ID" Or attAtr.Tag.Trim = "Solenoid1Function" Or attAtr.Tag.Trim = "Solenoid2Function" Then
                    If attAtr.TextString <> "" Then
                        Dim oldRotation As Double = attAtr.Rotation
                        ' Swings the attribute about the symbol center measured before the
                        ' rotation, records where its extents ended up, restores its old rotation,
                        ' and then shifts it so its extents center lands there.
                        attAtr.TransformBy(Matrix3d.Rotation(RotationAngle, m_3dCS.Zaxis, basePoint))
                        Dim ExtSolenoid As Extents3d = attAtr.GeometricExtents
                        attAtr.Rotation = oldRotation

                        attAtr.Position = GetLocationAfterReset(attAtr.Position, ExtSolenoid, attAtr.GeometricExtents)
                    End If
                End If


            Next
            blkRef.BlockTableRecord = blk.ObjectId

            blk.Dispose()

            p_Max = blkRef.GeometryExtentsBestFit().MaxPoint
            p_Min = blkRef.GeometryExtentsBestFit().MinPoint
            Dim ExtSym As Extents3d = blkRef.GeometricExtents
            blkRef.Position = GetLocationAfterReset(blkRef.Position, ExtSym, blkRef.GeometricExtents)

            ' Commits the definition rotation, the copy when one was made, and the attribute moves
            ' together.
            acTrans.Commit()

        End Using
    End Sub
    ''' <summary>
    ''' Shifts LocationPoint by the vector from the center of ExtentsAfter to the center of
    ''' ExtentsBefore, so an object whose extents moved is brought back to its old center. Both
    ''' centers have Z 0, so only X and Y change. Before (0,0)-(4,2) gives center (2,1), after
    ''' (1,1)-(3,5) gives center (2,3), and location (5,5,0) becomes (5,3,0).
    ''' </summary>
    Private Function GetLocationAfterReset(LocationPoint As Point3d, ExtentsBefore As Extents3d, ExtentsAfter As Extents3d) As Point3d


        Dim p_min As Point3d = ExtentsBefore.MinPoint
        Dim p_max As Point3d = ExtentsBefore.MaxPoint
        Dim basepointBefore As Point3d = New Point3d(p_min.X + (p_max.X - p_min.X) / 2, p_min.Y + (p_max.Y - p_min.Y) / 2, 0)

        p_min = ExtentsAfter.MinPoint
        p_max = ExtentsAfter.MaxPoint
        Dim basepointAfter As Point3d = New Point3d(p_min.X + (p_max.X - p_min.X) / 2, p_min.Y + (p_max.Y - p_min.Y) / 2, 0)

        Return LocationPoint.TransformBy(Matrix3d.Displacement(basepointAfter.GetVectorTo(basepointBefore)))

    End Function

End Class
