Option Strict Off
Option Explicit On
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports ObvaRia
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Drawing
Imports VestLocalization
Imports Autodesk.AutoCAD.Internal.Calculator
Imports HyDrawCAD_Connections
Imports System.Net.NetworkInformation
Imports HyDrawSystem
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.ApplicationServices.Application

Partial Public Class SchematicCheck
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Tests segments A1-A2 and B1-B2 in the XY plane, ignoring Z. On a hit it adds the point, with Z
  ''' set to 0, to oPointColl and returns True. Pairs whose X or Y extents do not overlap are
  ''' rejected first. Then the two infinite lines are solved, and the point is accepted if it lies
  ''' near an endpoint or within the tested spans.
  ''' </summary>
  Public Function IntersectWith_seg1(ByVal A1 As Point3d, ByVal A2 As Point3d, ByVal B1 As Point3d, ByVal B2 As Point3d, ByRef oPointColl As Point3dCollection) As Boolean
    Dim maxAx As Double
    Dim minAx As Double
    If A1.X > A2.X Then
      maxAx = A1.X
    Else
      maxAx = A2.X
    End If
    Dim maxBx As Double
    If B1.X > B2.X Then
      maxBx = B1.X
    Else
      maxBx = B2.X
    End If

    ' The overlap of the two X extents runs from the larger minimum to the smaller maximum; with A
    ' at X 0..5 and B at X 3..8 it is 3..5.
    Dim IntersectXMax As Double
    If maxAx < maxBx Then
      IntersectXMax = maxAx
    Else
      IntersectXMax = maxBx
    End If

    If A1.X < A2.X Then
      minAx = A1.X
    Else
      minAx = A2.X
    End If
    Dim minBx As Double
    If B1.X < B2.X Then
      minBx = B1.X
    Else
      minBx = B2.X
    End If

    Dim IntersectXMin As Double
    If minAx > minBx Then
      IntersectXMin = minAx
    Else
      IntersectXMin = minBx
    End If

    Dim maxAy As Double
    If A1.Y > A2.Y Then
      maxAy = A1.Y
    Else
      maxAy = A2.Y
    End If

    Dim maxBy As Double
    If B1.Y > B2.Y Then
      maxBy = B1.Y
    Else
      maxBy = B2.Y
    End If

    Dim IntersectYMax As Double
    If maxAy < maxBy Then
      IntersectYMax = maxAy
    Else
      IntersectYMax = maxBy
    End If


    Dim minAy As Double
    If A1.Y < A2.Y Then
      minAy = A1.Y
    Else
      minAy = A2.Y
    End If

    Dim minBy As Double
    If B1.Y < B2.Y Then
      minBy = B1.Y
    Else
      minBy = B2.Y
    End If

    Dim IntersectYMin As Double
    If minAy > minBy Then
      IntersectYMin = minAy
    Else
      IntersectYMin = minBy
    End If

    ' Rounding to four places lets extents that touch count as overlapping. For example, an
    ' overlap maximum of 5.00001 and minimum of 5.00003 both round to 5.0, so the pair is not
    ' rejected.
    If Round(IntersectXMax, 4) < Round(IntersectXMin, 4) Then
      Return False

    End If


    If Round(IntersectYMax, 4) < Round(IntersectYMin, 4) Then
      Return False

    End If

    ' tNum01, tNum02 and tDeno are the determinant form of the line-line intersection, using each
    ' line's cross product term such as A1.X*A2.Y - A1.Y*A2.X. For A (0,0)-(10,10) and B
    ' (0,10)-(10,0) they give -1000, -1000 and -200, so the point is (5,5).
    Dim tNum01 As Double
    tNum01 = ((A1.X * A2.Y - A1.Y * A2.X) * (B1.X - B2.X) - (B1.X * B2.Y - B2.X * B1.Y) * (A1.X - A2.X))

    Dim tNum02 As Double
    tNum02 = ((A1.X * A2.Y - A1.Y * A2.X) * (B1.Y - B2.Y) - (B1.X * B2.Y - B2.X * B1.Y) * (A1.Y - A2.Y))

    Dim tDeno As Double
    ' Parallel or collinear segments make tDeno zero. The Double division then yields infinity or
    ' NaN, which fails every test below, so the function returns False.
    tDeno = ((A1.X - A2.X) * (B1.Y - B2.Y) - (B1.X - B2.X) * (A1.Y - A2.Y))

    Dim x1 As Double
    x1 = tNum01 / tDeno

    Dim y1 As Double
    y1 = tNum02 / tDeno

    ' A point is accepted at once, before the span checks, when each of its coordinates is
    ' within 0.01 of an endpoint and it lies within 0.01 of the other segment's X and Y extents.
    If Abs(x1 - A1.X) <= 0.01 Then
      If Abs(y1 - A1.Y) <= 0.01 And IsNearSpan(x1, y1, minBx, maxBx, minBy, maxBy) Then
        oPointColl.Add(New Point3d(x1, y1, 0.0))
        Return True
      End If
    End If
    If Abs(x1 - A2.X) <= 0.01 Then
      If Abs(y1 - A2.Y) <= 0.01 And IsNearSpan(x1, y1, minBx, maxBx, minBy, maxBy) Then
        oPointColl.Add(New Point3d(x1, y1, 0.0))
        Return True
      End If
    End If

    If Abs(x1 - B1.X) <= 0.01 Then
      If Abs(y1 - B1.Y) <= 0.01 And IsNearSpan(x1, y1, minAx, maxAx, minAy, maxAy) Then
        oPointColl.Add(New Point3d(x1, y1, 0.0))
        Return True
      End If
    End If
    If Abs(x1 - B2.X) <= 0.01 Then
      If Abs(y1 - B2.Y) <= 0.01 And IsNearSpan(x1, y1, minAx, maxAx, minAy, maxAy) Then
        oPointColl.Add(New Point3d(x1, y1, 0.0))
        Return True
      End If
    End If

    ' The eight nested blocks cover every ordering of A's X ends and of B's X and Y ends. Together
    ' they require x1 within A's X span, and x1 and y1 within B's X and Y spans, all rounded to
    ' two places. In the example above the second block matches: 0 <= 5 <= 10 for A and for B's X,
    ' and y1 = 5 lies between B2.Y = 0 and B1.Y = 10.
    If Round(A1.X, 2) <= Round(x1, 2) Then
      If Round(x1, 2) <= Round(A2.X, 2) Then
        If Round(B1.X, 2) <= Round(x1, 2) Then
          If Round(B1.Y, 2) <= Round(y1, 2) Then
            If Round(x1, 2) <= Round(B2.X, 2) Then
              If Round(y1, 2) <= Round(B2.Y, 2) Then
                oPointColl.Add(New Point3d(x1, y1, 0.0))
                Return True
              End If
            End If
          End If
        End If
      End If
    End If
    If Round(A1.X, 2) <= Round(x1, 2) Then
      If Round(x1, 2) <= Round(A2.X, 2) Then
        If Round(B1.X, 2) <= Round(x1, 2) Then
          If Round(x1, 2) <= Round(B2.X, 2) Then
            If Round(B2.Y, 2) <= Round(y1, 2) Then
              If Round(y1, 2) <= Round(B1.Y, 2) Then
                oPointColl.Add(New Point3d(x1, y1, 0.0))
                Return True
              End If
            End If
          End If
        End If
      End If
    End If

    If Round(A1.X, 2) <= Round(x1, 2) Then
      If Round(x1, 2) <= Round(A2.X, 2) Then
        If Round(B2.X, 2) <= Round(x1, 2) Then
          If Round(y1, 2) <= Round(B2.Y, 2) Then
            If Round(x1, 2) <= Round(B1.X, 2) Then
              If Round(B1.Y, 2) <= Round(y1, 2) Then
                oPointColl.Add(New Point3d(x1, y1, 0.0))
                Return True
              End If
            End If
          End If
        End If
      End If
    End If
    If Round(A1.X, 2) <= Round(x1, 2) Then
      If Round(x1, 2) <= Round(A2.X, 2) Then
        If Round(B2.X, 2) <= Round(x1, 2) Then
          If Round(B2.Y, 2) <= Round(y1, 2) Then
            If Round(x1, 2) <= Round(B1.X, 2) Then
              If Round(y1, 2) <= Round(B1.Y, 2) Then
                oPointColl.Add(New Point3d(x1, y1, 0.0))
                Return True
              End If
            End If
          End If
        End If
      End If
    End If

    ' These four blocks repeat the tests for A running right to left, with A2.X below A1.X.
    If Round(A2.X, 2) <= Round(x1, 2) Then
      If Round(x1, 2) <= Round(A1.X, 2) Then
        If Round(B1.X, 2) <= Round(x1, 2) Then
          If Round(x1, 2) <= Round(B2.X, 2) Then
            If Round(B2.Y, 2) <= Round(y1, 2) Then
              If Round(y1, 2) <= Round(B1.Y, 2) Then
                oPointColl.Add(New Point3d(x1, y1, 0.0))
                Return True
              End If
            End If
          End If
        End If
      End If
    End If
    If Round(A2.X, 2) <= Round(x1, 2) Then
      If Round(x1, 2) <= Round(A1.X, 2) Then
        If Round(B1.X, 2) <= Round(x1, 2) Then
          If Round(x1, 2) <= Round(B2.X, 2) Then
            If Round(B1.Y, 2) <= Round(y1, 2) Then
              If Round(y1, 2) <= Round(B2.Y, 2) Then
                oPointColl.Add(New Point3d(x1, y1, 0.0))
                Return True
              End If
            End If
          End If
        End If
      End If
    End If


    If Round(A2.X, 2) <= Round(x1, 2) Then
      If Round(x1, 2) <= Round(A1.X, 2) Then
        If Round(B2.X, 2) <= Round(x1, 2) Then
          If Round(x1, 2) <= Round(B1.X, 2) Then
            If Round(B2.Y, 2) <= Round(y1, 2) Then
              If Round(y1, 2) <= Round(B1.Y, 2) Then
                oPointColl.Add(New Point3d(x1, y1, 0.0))
                Return True
              End If
            End If
          End If
        End If
      End If
    End If
    If Round(A2.X, 2) <= Round(x1, 2) Then
      If Round(x1, 2) <= Round(A1.X, 2) Then
        If Round(B2.X, 2) <= Round(x1, 2) Then
          If Round(x1, 2) <= Round(B1.X, 2) Then
            If Round(B1.Y, 2) <= Round(y1, 2) Then
              If Round(y1, 2) <= Round(B2.Y, 2) Then
                oPointColl.Add(New Point3d(x1, y1, 0.0))
                Return True
              End If
            End If
          End If
        End If
      End If
    End If

    ' Reached when the line point lies outside the spans in every ordering.
    Return False
  End Function

  Private Function IsNearSpan(ByVal x As Double, ByVal y As Double, ByVal minX As Double, ByVal maxX As Double,
                              ByVal minY As Double, ByVal maxY As Double) As Boolean
    Return x >= minX - 0.01 AndAlso x <= maxX + 0.01 AndAlso y >= minY - 0.01 AndAlso y <= maxY + 0.01
  End Function

  ''' <summary>
  ''' Returns True as soon as the given block reference intersects any terminator in
  ''' TerminatorInSymbol. Both come from the same block definition, so they are compared in that
  ''' definition's coordinates without a transform. The result is untyped; if an AutoCAD exception
  ''' is caught it returns Nothing, which the Boolean caller reads as False.
  ''' </summary>
  Function IsInsideSymbolPortConnected(ByVal acTrans As Transaction, ByVal portblkref As BlockReference,
          ByVal TerminatorInSymbol As ObjectIdCollection)
    'check if connected to terminator inside symbol
    Dim oPoint3Coll As Autodesk.AutoCAD.Geometry.Point3dCollection

    Dim oSymblk As Autodesk.AutoCAD.DatabaseServices.BlockReference
    Dim ForceIntersect As IntPtr
    Try
      oPoint3Coll = New Autodesk.AutoCAD.Geometry.Point3dCollection
      ForceIntersect = New IntPtr()
      For Each o As ObjectId In TerminatorInSymbol
        oSymblk = acTrans.GetObject(o, OpenMode.ForWrite)
        ' OnBothOperands keeps only points lying on both entities as drawn, without extending
        ' either.
        portblkref.IntersectWith(oSymblk, Autodesk.AutoCAD.DatabaseServices.Intersect.OnBothOperands, oPoint3Coll, ForceIntersect, ForceIntersect)
        If oPoint3Coll.Count > 0 Then
          Return True
        End If
      Next
      TerminatorInSymbol = Nothing
      Return False
    Catch ex As Autodesk.AutoCAD.Runtime.Exception

    End Try
  End Function

  ''' <summary>
  ''' Records each port in SymbolPortHandle that has no connection, no touching terminator from the
  ''' symbol definition and no terminator at its drawing position. Ports of port symbols go to
  ''' PortsErrorDict through BothPortsUnconnected. Other ports go to ComponentErrorDict unless their
  ''' position lies on the shape's bounding box.
  ''' </summary>
  Private Sub CheckUnconnectedSymbolPort(ByVal oConnections As HyDrawCAD_Connections.Connections)
    ' BothPortsUnconnected counts appearances per run, so the visited keys must start empty.
    visitedPortsColl.Clear()
    ' These per-entity checks run before the transaction loop that reads SymbolPortHandle.
    For Each oEnt As Autodesk.AutoCAD.DatabaseServices.Entity In BlkRefCollection
      If Not oSymbolproperty.IsEnvelope(oEnt) Then
        CheckSymbolPortConnection(oEnt, oConnections)
      End If
    Next
    ' The document is locked while objects are opened for write, and the lock is released after
    ' the transaction ends.
    Dim DocLock As DocumentLock = oDoc.LockDocument()

    Using trans As OpenCloseTransaction = oDoc.Database.TransactionManager.StartOpenCloseTransaction()
      Try


        For i As Integer = 0 To SymbolPortHandle.Count - 1
          ' Values(i) and Keys(i) are positional lookups over the dictionary's enumeration, so
          ' they stay paired only while the dictionary is not changed inside the loop.
          Dim oPortblkRef As ObjectId = SymbolPortHandle.Values(i)
          Dim SymbolPortKey As String = SymbolPortHandle.Keys(i)
          Dim Key() As String = SymbolPortKey.Split("&")
          ' The first part of the key is the nested port block's handle, used to reopen that
          ' block. Below, oSymblkRef is the outer reference taken from the value and oSGblkRef is
          ' the nested one.
          Dim sSymbolBlkhandleID As String = Key(0)
          Dim objsym As ObjectId = GetObjectIDFromHandle(sSymbolBlkhandleID)
          Dim PortName As String
          Dim IsTerminated As Boolean = False

          Dim oSymblkRef As BlockReference = trans.GetObject(oPortblkRef, OpenMode.ForWrite)
          Dim oSGblkRef As BlockReference = trans.GetObject(objsym, OpenMode.ForWrite)
          Dim terminatorInSymbol As New ObjectIdCollection

          ' GetPortName also fills terminatorInSymbol with the terminator blocks it meets in the
          ' outer block's definition, and the next check uses them.
          PortName = GetPortName(trans, oPortblkRef, SymbolPortHandle.Keys(i), IsTerminated, terminatorInSymbol)
          Dim IsConnected As Boolean = IsSymbolPortConnected(oSymblkRef, oSGblkRef, oConnections)
          Dim IsInsidePortConnected As Boolean = False

          IsInsidePortConnected = IsInsideSymbolPortConnected(trans, oSGblkRef, terminatorInSymbol)


          Dim IsTerminatorInsideSymbol As Boolean = False
          ' The arguments are in the order chcekterminatorInsidesymbol expects: outer reference
          ' first, nested port second.
          IsTerminatorInsideSymbol = chcekterminatorInsidesymbol(oSymblkRef, oSGblkRef)

          If Not IsConnected And Not IsInsidePortConnected And Not IsTerminatorInsideSymbol And Not IsTerminated Then
            If oSymbolproperty.IsPortSymbol(oPortblkRef) Then
              ' An error is recorded only from the second visit of the same handle on. The first
              ' visit just registers the handle, and a third visit appends the text again.
              If BothPortsUnconnected(oPortblkRef.Handle.Value) Then
                If Not PortsErrorDict.ContainsKey(oPortblkRef.Handle.Value) Then
                  PortsErrorDict.Add(oPortblkRef.Handle.Value, oResManager.GetString("UnconnectedPort"))
                Else
                  PortsErrorDict(oPortblkRef.Handle.Value) = PortsErrorDict(oPortblkRef.Handle.Value) & ", " & oResManager.GetString("UnconnectedPort")
                End If
              End If

            Else
              ' The nested port position is moved into drawing coordinates with the outer
              ' reference's transform before the bounding box test.
              Dim oPoint3d As Point3d = oSGblkRef.Position.TransformBy(oSymblkRef.BlockTransform)
              If Not IsPointOnShapeBoundingBox(oSymblkRef, oPoint3d.X, oPoint3d.Y) Then
                If Not ComponentErrorDict.ContainsKey(oPortblkRef.Handle.Value) Then
                  ComponentErrorDict.Add(oPortblkRef.Handle.Value, PortName & " " & oResManager.GetString("IsNotConnected"))
                Else
                  ' Several unconnected ports on one component share one entry: port names A and B
                  ' give A with the message, a comma, then B with the message.
                  ComponentErrorDict(oPortblkRef.Handle.Value) = ComponentErrorDict(oPortblkRef.Handle.Value) & "," & PortName & " " & oResManager.GetString("IsNotConnected")
                End If
              End If
            End If
          End If

        Next
        ' The transaction commits only after every key is processed. Any exception skips the
        ' remaining keys and aborts.
        trans.Commit()
      Catch
        trans.Abort()
      End Try
    End Using
    DocLock.Dispose()
  End Sub

  ''' <summary>
  ''' Returns True when a terminator of the outer symbol touches the nested port's drawing position,
  ''' tested with a 0.01-radius circle at that point. Any exception aborts the transaction, and the
  ''' result keeps whatever value it had at that moment.
  ''' </summary>
  Private Function chcekterminatorInsidesymbol(ByVal SymbolBlk As BlockReference, ByVal PortBlockRef As BlockReference) As Boolean
    chcekterminatorInsidesymbol = False
    Using DocumenTtransAction As Transaction = oDoc.Database.TransactionManager.StartTransaction()
      Dim Point3dColl As New Point3dCollection
      Try
        Dim pt3d As Point3d
        Dim intobject As IntPtr
        intobject = New IntPtr()
        pt3d = PortBlockRef.Position.TransformBy(SymbolBlk.BlockTransform)
        Using cr1 As New Circle(pt3d, Vector3d.ZAxis, 0.01)
        Dim Terminatorsids As ObjectIdCollection = IsSymbolHasTerminators(DocumenTtransAction, SymbolBlk)
        If Not Terminatorsids Is Nothing And Terminatorsids.Count > 0 Then
          For Each objid As ObjectId In Terminatorsids
            Dim SymbolterminatorBlkRef As BlockReference
            SymbolterminatorBlkRef = DocumenTtransAction.GetObject(objid, OpenMode.ForWrite)
            ' Clone gives a copy outside the database, so moving it by the block transform leaves
            ' the stored terminator where it is.
            Dim oTerminatorBlkRef As BlockReference = SymbolterminatorBlkRef.Clone
            If Not oTerminatorBlkRef Is Nothing Then
              oTerminatorBlkRef.TransformBy(SymbolBlk.BlockTransform)
              oTerminatorBlkRef.IntersectWith(cr1, Intersect.OnBothOperands, Point3dColl, intobject, intobject)
              ' Point3dColl is shared across the loop, but the loop exits at the first point
              ' added.
              If Point3dColl.Count > 0 Then
                chcekterminatorInsidesymbol = True
                Exit For
              End If
            End If
          Next

        End If
        End Using

        DocumenTtransAction.Commit()
      Catch
        DocumenTtransAction.Abort()
      End Try

    End Using


  End Function

  ''' <summary>
  ''' Returns False and records the key the first time it is seen, and True on every later call with
  ''' the same key in the same run. The Long handle value passed in becomes a string key.
  ''' </summary>
  Private Function BothPortsUnconnected(ByVal sKey As String) As Boolean
    If visitedPortsColl.Contains(sKey) Then
      Return True
    Else
      visitedPortsColl.Add(sKey, sKey)
      Return False
    End If

  End Function


  ''' <summary>
  ''' Walks the entities of the outer block's definition. Terminator blocks named portterminator,
  ''' hydrawterminator or isoportterminator, ignoring case, are added to TerminatorInSymbol until
  ''' the return below. For the matching nested block it returns True when a drawing terminator sits
  ''' at its position, and otherwise the PORT_NAME attribute text of a PORT block. With no match it
  ''' returns Nothing.
  ''' </summary>
  Private Function GetPortName(ByVal acTrans As Transaction, ByVal objid As ObjectId, ByVal PortNameObjectID As String,
                               ByRef IsTerminated As Boolean, ByRef TerminatorInSymbol As ObjectIdCollection)
    Dim oBlkRef As BlockReference = acTrans.GetObject(objid, OpenMode.ForWrite)
    Dim blkDef As BlockTableRecord = acTrans.GetObject(oBlkRef.BlockTableRecord, OpenMode.ForRead)
    Dim en As BlockTableRecordEnumerator = blkDef.GetEnumerator()
    While en.MoveNext()
      Dim obj As DBObject = acTrans.GetObject(en.Current, OpenMode.ForRead)
      If TypeOf obj Is BlockReference Then
        Dim br As BlockReference = obj
        If br.Name.ToLowerInvariant = "portterminator" Or br.Name.ToLowerInvariant = "hydrawterminator" _
                                                        Or br.Name.ToLowerInvariant = "isoportterminator" Then
          TerminatorInSymbol.Add(br.ObjectId)
        End If

        ' Rebuilds the SymbolPortHandle key from this nested block and the outer reference to find
        ' the port being checked.
        If br.ObjectId.Handle.Value.ToString & "&" & objid.Handle.Value.ToString = PortNameObjectID Then
          ' The position is moved into drawing coordinates so it can be compared with terminators
          ' found in the drawing.
          Dim PortPosition As Point3d = br.Position.TransformBy(oBlkRef.BlockTransform)
          If IsPortIsTeminated(acTrans, PortPosition) Then
            IsTerminated = True
            Return True
          ElseIf br.Name.ToUpper = SymbolPortBlockName Then
            Dim AttColl As AttributeCollection = br.AttributeCollection
            For i As Integer = 0 To AttColl.Count - 1
              Dim objArefId As ObjectId = AttColl.Item(i)
              Dim oAref As AttributeReference
              oAref = acTrans.GetObject(objArefId, OpenMode.ForRead)
              If oAref.Tag = "PORT_NAME" Then
                Return oAref.TextString
              End If
            Next
          End If
        End If

      End If
    End While

  End Function

  ''' <summary>
  ''' Returns True when any terminator in the drawing meets a 0.01-radius circle around cPoint.
  ''' Terminators are the entities carrying extended data for the HyDrawTerminator application. The
  ''' first call finds them with a select-all using a group code 1001 filter and caches them in
  ''' TerminatorsID.
  ''' </summary>
  Private Function IsPortIsTeminated(ByVal acTrans As Transaction, ByVal cPoint As Point3d) As Boolean
    If TerminatorsID Is Nothing Then
      TerminatorsID = New ObjectIdCollection
      '      Set the filter 

      Dim sfilterTypes(0) As Autodesk.AutoCAD.DatabaseServices.TypedValue
      sfilterTypes.SetValue(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, "HyDrawTerminator"), 0)

      Dim SSelfilter As SelectionFilter = New SelectionFilter(sfilterTypes)

      ' Perform the selection
      Dim SSPrompt As PromptSelectionResult = oDoc.Editor.SelectAll(SSelfilter)

      ' When nothing matches, Value is Nothing and the cache stays empty but not Nothing, so the
      ' selection is not repeated.
      Dim SS As SelectionSet = SSPrompt.Value

      If Not SS Is Nothing Then
        Dim SSObjs As ObjectId() = SS.GetObjectIds()
        ' Step through the objects in the selection set
        For Each SSObj As ObjectId In SSObjs
          TerminatorsID.Add(SSObj)
        Next
      End If
    End If

    Using cr1 As New Circle(cPoint, Vector3d.ZAxis, 0.01)
    Dim intobject As IntPtr
    intobject = New IntPtr()
    Dim Point3dColl As New Point3dCollection

    For Each objid As ObjectId In TerminatorsID
      Dim oTerminatorBlkRef As BlockReference
      oTerminatorBlkRef = TryCast(acTrans.GetObject(objid, OpenMode.ForRead), BlockReference)
      If oTerminatorBlkRef Is Nothing Then Continue For
      oTerminatorBlkRef.IntersectWith(cr1, Intersect.OnBothOperands, Point3dColl, intobject, intobject)
      If Point3dColl.Count > 0 Then
        Return True
      End If
    Next
    End Using
    Return False
  End Function

  ''' <summary>
  ''' Flags connections that share a symbol port. Each connected end builds a key from its symbol
  ''' handle and port handle. The first connection at a key is kept in MultipleSCDict, the second in
  ''' MultipleDestinationConDict, and later ones are not stored. For each duplicated key, both the
  ''' first and the second connection get the multiple-connection message in ErrorDict.
  ''' </summary>
  Private Sub CheckFormultipleConnectioninOnePort(ByVal oConnections As HyDrawCAD_Connections.Connections)
    Dim MultipleSCDict As New Dictionary(Of String, String)
    Dim MultipleDestinationConDict As New Dictionary(Of String, String)
    Dim SymbolPortKey As String
    For Each oCon As MConnections.Connection In oConnections.Connections.Values
      If oCon.isStartContsToSymbol Then
        SymbolPortKey = oCon.StartConnectedToSymbolID.Handle.Value & "&" & oCon.StartConnectedToPortID.Handle.Value
        If MultipleSCDict.ContainsKey(SymbolPortKey) Then
          If MultipleDestinationConDict.ContainsKey(SymbolPortKey) Then
          Else
            MultipleDestinationConDict.Add(SymbolPortKey, oCon.ObjectId.Handle.Value)
          End If
        Else
          MultipleSCDict.Add(SymbolPortKey, oCon.ObjectId.Handle.Value)
        End If
      End If

      ' A connection whose start and end reach the same port lands in both dictionaries under its
      ' own handle, and the Contains checks below keep its message from doubling.
      If oCon.isEndContsToSymbol Then
        SymbolPortKey = oCon.EndConnectedToSymbolID.Handle.Value & "&" & oCon.EndConnectedToPortID.Handle.Value
        If MultipleSCDict.ContainsKey(SymbolPortKey) Then
          If MultipleDestinationConDict.ContainsKey(SymbolPortKey) Then
          Else
            MultipleDestinationConDict.Add(SymbolPortKey, oCon.ObjectId.Handle.Value)
          End If
        Else
          MultipleSCDict.Add(SymbolPortKey, oCon.ObjectId.Handle.Value)
        End If
      End If
    Next

    ' With C1, C2 and C3 all on port S&P, C1 and C2 are flagged and C3 is not, because only two
    ' connections per key are stored.
    If MultipleDestinationConDict.Count > 0 Then
      For Each kvp As KeyValuePair(Of String, String) In MultipleDestinationConDict

        Dim sMessageStr As String = String.Empty

        If Not ErrorDict.ContainsKey(kvp.Value) Then
          ErrorDict.Add(kvp.Value, oResManager.GetString("MultipleConnectionFromSinglePort"))
        Else
          sMessageStr = ErrorDict.Item(kvp.Value)
          ' The message is appended only if it is not already there, so a connection flagged for
          ' two ports carries it once.
          If Not sMessageStr.Contains(oResManager.GetString("MultipleConnectionFromSinglePort")) Then
            ErrorDict.Item(kvp.Value) = sMessageStr & "," & oResManager.GetString("MultipleConnectionFromSinglePort")
          End If
        End If

        Dim scKey As String = MultipleSCDict.Item(kvp.Key)
        If Not ErrorDict.ContainsKey(scKey) Then
          ErrorDict.Add(scKey, oResManager.GetString("MultipleConnectionFromSinglePort"))
        Else
          sMessageStr = ErrorDict.Item(scKey)
          If Not sMessageStr.Contains(oResManager.GetString("MultipleConnectionFromSinglePort")) Then
            ErrorDict.Item(scKey) = sMessageStr & "," & oResManager.GetString("MultipleConnectionFromSinglePort")
          End If
        End If
      Next

    End If
  End Sub


  ''' <summary>
  ''' Rebuilds the connection section of the report from ErrorDict. Each entry becomes one row named
  ''' Connection 1, Connection 2 and so on, holding its error text and the object found from the
  ''' stored handle. With no entries the grid is hidden, the no-issues label is shown and the
  ''' control shrinks to a DPI-scaled height of 24.
  ''' </summary>
  Private Sub ConnectionReport()


    ConUC.ShowReportDatagrid.Rows.Clear()
    ConUC.Visible = True
    ConUC.ShowReportDatagrid.Visible = False
    ConUC.PnlTitlename.BackColor = SystemColors.Control
    ConUC.ControlHeaderText = oResManager.GetString("Connections")

    If ErrorDict.Count > 0 Then
      ConUC.IssuesFound = True
      ConUC.lblTitle.ImageIndex = 1
      ConUC.ShowReportDatagrid.Visible = True
      ConUC.lblnoissuesfound.Visible = False
    Else
      ConUC.IssuesFound = False
      ConUC.lblTitle.ImageIndex = 1
      ConUC.ShowReportDatagrid.Visible = False
      ConUC.lblnoissuesfound.Visible = True
      ConUC.Height = ChangeDimValueAccordingToDPI(24, Me)
    End If

    ' bFlag makes the headers and the bold header font get set only once, before the first row.
    Dim bFlag As Boolean = True
    For i As Integer = 0 To ErrorDict.Count - 1
      If bFlag Then
        ConUC.ShowReportDatagrid.Visible = True
        ConUC.lblnoissuesfound.Visible = False
        ConUC.ShowReportDatagrid.Columns(0).HeaderText = oResManager.GetString("Items")
        ConUC.ShowReportDatagrid.Columns(1).HeaderText = oResManager.GetString("ErrorType")
        ' The bold font is built from PortsUC's header font, so PortsUC must exist before this
        ' runs.
        ConUC.ShowReportDatagrid.ColumnHeadersDefaultCellStyle.Font = New Font(PortsUC.ShowReportDatagrid.ColumnHeadersDefaultCellStyle.Font, FontStyle.Bold)
        bFlag = False
      End If
      Dim sname As String = oResManager.GetString("Connection") & " " & i + 1
      ' Keys(i) is a positional lookup, so row numbers follow the dictionary's enumeration order.
      ConUC.PopulateGrid(sname, ErrorDict.Item(ErrorDict.Keys(i)), GetObjectIDFromHandle(ErrorDict.Keys(i)))
    Next
  End Sub



End Class
