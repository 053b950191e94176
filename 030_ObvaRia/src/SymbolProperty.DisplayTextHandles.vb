Imports System.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Data.OleDb
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD2024_Utility.Settings
Imports ObvaRia.SymbolCollection
Imports Autodesk.AutoCAD.EditorInput
Imports System.Xml.Linq
Imports System.Windows.Forms
Imports Utility.Utility

Partial Public Class SymbolProperty

    ''' <summary>
    ''' Scans model space for DBText objects whose extended data names this polyline as their
    ''' envelope, and returns their handles keyed by internal name; on any failure it returns
    ''' whatever was collected so far, possibly an empty collection.
    ''' </summary>
    Function GetEnvDisplayTextHandlesInRefEditMode(ByVal acEnt As Polyline) As Collection
        Dim OutobjId As New Collection
        Try
            ' The lock is held for the whole scan and is released by Using even if an
            ' exception escapes the inner block.
            Using acLckDoc As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Dim acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()

                Using acTrans
                    Try
                        Dim acBlkTbl As BlockTable = CType(acTrans.GetObject(acDocument.Database.BlockTableId, OpenMode.ForRead), BlockTable)

                        Dim acBlkTblRec As BlockTableRecord = CType(acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                        Dim idIterator As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                        While (idIterator.MoveNext())
                            ' Each model space object is cast to Entity before the type test,
                            ' so only DBText entries go on to the extended data checks.
                            Dim obj As Entity = CType(acTrans.GetObject(idIterator.Current, OpenMode.ForRead), Entity)
                            If TypeOf obj Is DBText Then
                                Dim TEnvHandle As String = GetEnvHandleOfDisplayText(obj)
                                ' Both sides are decimal strings, so a polyline whose
                                ' Handle.Value is 42 matches a text whose EnvelopeHandle
                                ' attribute reads "42".
                                If TEnvHandle = acEnt.Handle.Value.ToString Then
                                    Dim InternalName As String = GetInternalNameofDBText(obj)

                                    ' Collection.Add throws on a duplicate key, so the key is
                                    ' checked first; when two texts share an internal name,
                                    ' the first one met in model space is kept.
                                    If OutobjId.Contains(InternalName) = False Then
                                        OutobjId.Add(obj.Handle.Value.ToString, InternalName)
                                    End If

                                End If
                            End If
                        End While
                        acBlkTblRec.Dispose()
                        acBlkTbl.Dispose()
                        acTrans.Commit()
                    Catch ex As Exception
                        ' Any error during the scan rolls the transaction back, and the items
                        ' added so far stay in OutobjId and are still returned.
                        acTrans.Abort()
                    End Try
                End Using
            End Using
        Catch ex As Exception

        End Try
        Return OutobjId

    End Function
    ''' <summary>
    ''' Looks up one linked text handle in the envelope's "VESTHyDrawEnv" XML, where each
    ''' attribute of the first DisplayText element maps an internal name to a text handle; it
    ''' returns an empty string when there is no extended data, no element, no match or a parse
    ''' error.
    ''' </summary>
    Function GetEnvDisplayTextHandle(ByVal acEnt As Polyline, InternalName As String) As String

        Try
            Dim custdata As ResultBuffer = acEnt.GetXDataForApplication("VESTHyDrawEnv")
            If Not custdata Is Nothing Then
                Dim sData As String
                sData = MInsertSymbol.GetStrFromBuffer(custdata)
                custdata = Nothing
                Dim doc As XDocument = XDocument.Parse(sData)
                ' Indexing a LINQ sequence in VB yields Nothing when it is empty, which is
                ' what the following Nothing check relies on.
                Dim TextElements As XElement = doc.Descendants(strDisplayText)(0)
                If TextElements Is Nothing Then
                    Return String.Empty
                Else
                    For idx As Integer = 0 To TextElements.Attributes.Count - 1
                        Dim attr As XAttribute = TextElements.Attributes(idx)
                        ' The match ignores case, so an InternalName of "tag" finds an
                        ' attribute named "TAG".
                        If attr.Name.LocalName.ToUpperInvariant = InternalName.ToUpperInvariant Then
                            Return attr.Value
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Uses the same lookup as GetEnvDisplayTextHandle but reads the polyline's "VESTHyDraw"
    ''' extended data, and returns an empty string on any miss or error.
    ''' </summary>
    Function GetConnDisplayTextHandle(ByVal acEnt As Polyline, InternalName As String) As String

        Try
            Dim custdata As ResultBuffer = acEnt.GetXDataForApplication("VESTHyDraw")
            If Not custdata Is Nothing Then
                Dim sData As String
                sData = MInsertSymbol.GetStrFromBuffer(custdata)
                Dim doc As XDocument = XDocument.Parse(sData)
                Dim TextElements As XElement = doc.Descendants(strDisplayText)(0)
                If TextElements Is Nothing Then
                    Return String.Empty
                Else
                    For idx As Integer = 0 To TextElements.Attributes.Count - 1
                        Dim attr As XAttribute = TextElements.Attributes(idx)
                        If attr.Name.LocalName.ToUpperInvariant = InternalName.ToUpperInvariant Then
                            Return attr.Value
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reverse of the envelope lookup: it reads the text's own extended data under
    ''' DisplayTextAppName and returns the EnvelopeHandle attribute of the first DisplayText
    ''' element, or an empty string when anything is missing or fails to parse.
    ''' </summary>
    Function GetEnvHandleOfDisplayText(ByVal acEnt As DBText) As String
        Try
            Dim custdata As ResultBuffer = acEnt.GetXDataForApplication(DisplayTextAppName)
            If Not custdata Is Nothing Then
                Dim sData As String
                sData = MInsertSymbol.GetStrFromBuffer(custdata)
                Dim doc As XDocument = XDocument.Parse(sData)
                Dim TextElements As XElement = doc.Descendants(strDisplayText)(0)
                If TextElements Is Nothing Then
                    Return String.Empty
                Else
                    ' The attribute is fetched by name and taken as the first result, so a
                    ' missing attribute gives Nothing and falls through to the empty return.
                    Dim attr As XAttribute = TextElements.Attributes(strEnvelopeHandle)(0)
                    If Not attr Is Nothing Then
                        Return CStr(attr.Value)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the text of the SymbolID element that UpdateHandleForBalloon writes, which is
    ''' the decimal Handle.Value of the symbol the balloon points to; it returns an empty string
    ''' when there is no data or the XML fails.
    ''' </summary>
    Function GetEntityHandleFromBalloon(ByVal acEnt As Entity) As String
        Try
            Dim rdata As ResultBuffer = acEnt.GetXDataForApplication(BalloonXdataAppName)
            If Not rdata Is Nothing Then
                Dim sData As String
                sData = MInsertSymbol.GetStrFromBuffer(rdata)
                Dim doc As XDocument = XDocument.Parse(sData)
                Dim TextElements As XElement = doc.Descendants("SymbolID")(0)

                If TextElements Is Nothing Then
                    Return String.Empty
                Else

                    Return TextElements.Value
                End If
            End If
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Registers the balloon application if needed, then replaces the balloon's data under that
    ''' name with XML built from the tag, symbol handle and balloon type. acEnt must already be
    ''' open for write. The return value is always an empty string, and failures abort silently.
    ''' </summary>
    Function UpdateHandleForBalloon(ByVal acEnt As Entity, ByVal newHandle As Handle, ByVal balloontype As EnumBalloonType, ItemTag As String) As String
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim acRegAppTbl As RegAppTable
                ' An application name must exist in the RegAppTable before extended data that
                ' uses it can be attached, so registration happens in the same transaction
                ' first.
                acRegAppTbl = acTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)
                If Not acRegAppTbl.Has(BalloonXdataAppName) Then
                    Dim regAppTblRec As New RegAppTableRecord
                    regAppTblRec.Name = BalloonXdataAppName
                    acRegAppTbl.Add(regAppTblRec)
                    acTrans.AddNewlyCreatedDBObject(regAppTblRec, True)
                End If


                Dim doc As New XDocument
                ' Build the entity xml.

                Dim baselement As XElement = New XElement("BalloonInfo", ItemTag)

                Dim element As XElement = New XElement("Tag", ItemTag)
                baselement.Add(element)

                element = New XElement("SymbolID", newHandle.Value)
                baselement.Add(element)
                element = New XElement("BalloonType", CInt(balloontype))
                baselement.Add(element)

                doc.Add(baselement)
                Dim sXML As String = doc.ToString()

                Dim rb As New ResultBuffer
                rb.Add(New TypedValue(1001, BalloonXdataAppName))
                Dim utf8 As New UTF8Encoding
                ' The XML is stored as a single UTF-8 binary chunk (group 1004), which
                ' GetStrFromBuffer is expected to turn back into a string for the reader
                ' above.
                rb.Add(New TypedValue(1004, utf8.GetBytes(sXML)))
                acEnt.XData = rb
                acTrans.Commit()
            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
        Return String.Empty
    End Function

    ''' <summary>
    ''' Links a port to an envelope by writing "EnvelopeData" extended data in a fixed order:
    ''' the handle value, then the position as a real, then the alignment flag; readers must use
    ''' the same order. It always returns an empty string, and errors are swallowed.
    ''' </summary>
    Function UpdatePortXDatawithEnvHandle(ByVal acEnt As Entity, ByVal newHandle As Handle, ByVal oPosition As Integer, AlignMiddle As Boolean) As String
        Using acTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim rb As New ResultBuffer
                rb.Add(New TypedValue(1001, "EnvelopeData"))

                rb.Add(New TypedValue(1000, newHandle.Value.ToString()))
                rb.Add(New TypedValue(1040, CDbl(oPosition)))
                rb.Add(New TypedValue(1041, If(AlignMiddle, 1.0, 0.0)))


                Dim acRegAppTbl As RegAppTable = acTrans.GetObject(acDocument.Database.RegAppTableId,
                                                            OpenMode.ForWrite)
                ' The name to register is read back from the buffer's first typed value, so
                ' registration always matches the 1001 group that is attached.
                If acRegAppTbl.Has(rb.AsArray(0).Value) = False Then
                    Dim regAppTblRec = New RegAppTableRecord()
                    regAppTblRec.Name = rb.AsArray(0).Value
                    acRegAppTbl.Add(regAppTblRec)
                    acTrans.AddNewlyCreatedDBObject(regAppTblRec, True)
                End If


                ' The assignment follows the registration in the same transaction, and acEnt
                ' must be open for write for it to succeed.
                acEnt.XData = rb
                acTrans.Commit()


            Catch ex As System.Exception
                acTrans.Abort()
            End Try
        End Using
        Return String.Empty
    End Function

    ''' <summary>
    ''' Resolves every text handle listed on the envelope's DisplayText element into ObjectIds.
    ''' It returns Nothing when the element is absent, but an empty collection when there is no
    ''' extended data or parsing fails, so callers must handle both.
    ''' </summary>
    Friend Function GetEnvDisplayAllTextHandle(ByVal acEnt As Polyline) As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
        Dim oObjectIDCollection As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
        Try
            Dim custdata As ResultBuffer = acEnt.GetXDataForApplication("VESTHyDrawEnv")
            If Not custdata Is Nothing Then
                Dim sData As String
                sData = MInsertSymbol.GetStrFromBuffer(custdata)
                Dim doc As XDocument = XDocument.Parse(sData)
                Dim TextElements As XElement = doc.Descendants(strDisplayText)(0)
                If TextElements Is Nothing Then
                    Return Nothing
                Else
                    For idx As Integer = 0 To TextElements.Attributes.Count - 1
                        Dim attr As XAttribute = TextElements.Attributes(idx)

                        ' A handle that cannot be resolved still adds an entry, a null
                        ' ObjectId, so the result can contain null ids.
                        oObjectIDCollection.Add(GetObjectIDFromHandle(attr.Value.ToString))

                    Next
                End If
            End If
        Catch ex As Exception

        End Try
        Return oObjectIDCollection
    End Function

    ''' <summary>
    ''' Parses a decimal handle string, such as "42" becoming Handle(42), and looks it up in the
    ''' active document's database without creating an id. It returns a null ObjectId for blank
    ''' input, a non-numeric string or an unknown handle.
    ''' </summary>
    Friend Function GetObjectIDFromHandle(ByVal ObjectHandle As String) As Autodesk.AutoCAD.DatabaseServices.ObjectId

        Dim strTemp As String = ObjectHandle.Trim
        Dim intTemp As Integer
        If Not strTemp = String.Empty Then
            Try
                Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Autodesk.AutoCAD.DatabaseServices.Handle(CType(ObjectHandle, Int64)), intTemp)
            Catch ex As Exception
                Return New Autodesk.AutoCAD.DatabaseServices.ObjectId
            End Try

        Else
            Return New Autodesk.AutoCAD.DatabaseServices.ObjectId
        End If
    End Function

End Class
