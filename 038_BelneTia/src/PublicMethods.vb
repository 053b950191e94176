Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry

Public Module PublicMethods
    ''' <summary>
    ''' Attribute tags on solenoid symbols. The Function tags double as extended data application
    ''' names, and UpdatFunctionName builds the same strings as "Solenoid" &amp; n &amp; "Function",
    ''' so changing a value here without changing that loop would stop updates from finding the
    ''' attribute.
    ''' </summary>
    Public Const Sol1ID As String = "Solenoid1ID"
    Public Const Sol2ID As String = "Solenoid2ID"
    Public Const Sol1Function As String = "Solenoid1Function"
    Public Const Sol2Function As String = "Solenoid2Function"

    ' Sub to add XData
    ' //*******************************************************************
    Public Sub AddXDataToEntity(ByVal acDocument As Document, ByVal oTrans As Transaction, ByVal selEnt As Entity, ByVal BufferIn As ResultBuffer, ByVal AppName As String)
        ' Only AutoCAD runtime exceptions are caught, and they are discarded silently. The caller
        ' must pass oTrans as the active transaction and selEnt already open for write, because
        ' assigning XData to an entity opened for read fails.
        Try
            ' Add xdata (storage for drawing entity)
            ' //*********
            ' Register the new application in The RegAppTable. Needed to identify the entity XDATA
            RegisterXDataApp(acDocument, oTrans, AppName)

            ' set XDATA on the entity
            selEnt.XData = BufferIn
        Catch oExe As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    ' Sub to register the xdata application
    ' //*******************************************************************
    Private Sub RegisterXDataApp(ByVal acDocument As Document, ByVal oTrans As Transaction, ByVal AppName As String)
        ' Get an instance of the RegAppTable 
        Dim acRegAppTbl As RegAppTable = CType(acDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
        ' Does the application exist in the RegAppTable? 
        If Not acRegAppTbl.Has(AppName) Then
            ' Create the new application 
            Dim acRegAppTblRec As New RegAppTableRecord
            ' The record name is the key that every extended data buffer refers to in its first
            ' (1001) entry.
            acRegAppTblRec.Name = AppName
            ' Add the new application to the RegAppTable 
            acRegAppTbl.Add(acRegAppTblRec)
            ' Handing the new record to the caller's transaction makes it part of that
            ' transaction's commit or abort. The caller therefore decides whether the registration
            ' persists.
            oTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
        End If 'AppName
    End Sub

    ' Sub to Add XDataValue  to a Selected Shape
    ' //*******************************************************************
    Public Sub AddXData(ByVal acDocument As Document, ByVal EntityID As ObjectId, ByVal BufferIn As ResultBuffer)

        ' The application name is taken from the Value of the buffer's first entry, so BufferIn
        ' must start with the registered application name entry. The name is registered and
        ' committed in its own transaction before the entity's extended data is set, because
        ' AutoCAD rejects extended data naming an application that is not in the RegAppTable.
        AddXDataApp(acDocument, CStr(BufferIn.AsArray()(0).Value))

        ' create a lock on the document
        Dim acLckDoc As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        ' This transaction is separate from any transaction the caller may have open.
        ' UpdatFunctionName calls this method from inside its own open transaction, so this one
        ' nests within it.
        Dim objTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction

        ' A failure here aborts only this transaction. The application registered above stays
        ' committed.
        Try
            ' The whole existing extended data is replaced by BufferIn for the application it
            ' names.
            Dim selShape As Entity = CType(objTrans.GetObject(EntityID, OpenMode.ForWrite), Entity)
            selShape.XData = BufferIn
            objTrans.Commit()
        Catch exp As Autodesk.AutoCAD.Runtime.Exception
            objTrans.Abort()
        Finally
            ' The transaction is disposed before the lock, the reverse of the order they were
            ' acquired in.
            objTrans.Dispose()
            acLckDoc.Dispose()
        End Try

    End Sub

    ' Sub to add an XData Application
    ' //*******************************************************************
    Public Sub AddXDataApp(ByVal acDocument As Document, ByVal AppName As String)
        ' create a lock on the document
        Dim acLckDoc As DocumentLock = acDocument.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        ' The transaction is committed whether or not a record was added, so calling this
        ' repeatedly with the same name is harmless.
        Dim objTrans As Transaction = acDocument.Database.TransactionManager.StartTransaction

        Try
            ' Get an instance of the RegAppTable 
            Dim acRegAppTbl As RegAppTable = CType(acDocument.Database.RegAppTableId.GetObject(OpenMode.ForWrite), RegAppTable)
            ' Does the new XDataApp exist in the RegAppTable? 
            If Not acRegAppTbl.Has(AppName) Then
                ' Create the new application 
                Dim acRegAppTblRec As New RegAppTableRecord
                ' The application name is taken exactly as given. Has is the only guard, so a name
                ' that already exists skips creation.
                acRegAppTblRec.Name = AppName
                ' Add the new application to the RegAppTable 
                acRegAppTbl.Add(acRegAppTblRec)
                objTrans.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If 'AppName 
            objTrans.Commit()
        Catch exp As Autodesk.AutoCAD.Runtime.Exception
            objTrans.Abort()
        Finally
            objTrans.Dispose()
            acLckDoc.Dispose()
        End Try
    End Sub

    ' Function to read Solenoid Function ID
    ' // *************************************************************
    Public Function ReadSolenoidFunctions(ByVal acDoc As Document, ByVal oEntity As Entity, ByVal ShapeName As String) As Collection

        ' If no attribute tag matches ShapeName, both text values stay empty and the returned
        ' collection is empty.
        Dim ObjDBRef As Entity = Nothing
        Dim CodedDBText As String = String.Empty
        Dim ShownDBText As String = String.Empty

        ' create a lock on the document
        Using acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            ' loop all the block reference attributes and read the tags
            ' //*********************************************************
            Dim objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            ' The entity is cast to BlockReference without a type check. An entity of any other
            ' type ends in an exception rather than an empty result.
            Try
                Dim objBlkRef As BlockReference = CType(objTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead), BlockReference)
                Dim BlkRefvAttCol As AttributeCollection = objBlkRef.AttributeCollection
                For Each vAttId As ObjectId In BlkRefvAttCol
                    ' ShapeName serves both as the attribute tag to find, compared
                    ' case-insensitively, and as the extended data application name to read.
                    Dim vAttRef As AttributeReference = CType(objTrans.GetObject(vAttId, OpenMode.ForRead), AttributeReference)
                    ' test if the tag matches the shape name 
                    ' //*********************************************
                    If vAttRef.Tag.ToLowerInvariant = ShapeName.ToLowerInvariant Then
                        ' Get the external data if exists 
                        Dim oResult As ResultBuffer = vAttRef.GetXDataForApplication(ShapeName)
                        If Not oResult Is Nothing Then
                            ' Every string (1000) entry overwrites CodedDBText, so the last one
                            ' wins. An empty stored string falls back to the attribute's visible
                            ' text. For example, entries "Lift" then "" leave CodedDBText equal to
                            ' the attribute text.
                            For Each xData As TypedValue In oResult
                                If xData.TypeCode = 1000 Then
                                    If xData.Value <> "" Then
                                        CodedDBText = CStr(xData.Value)
                                    ElseIf xData.Value = "" Then
                                        CodedDBText = vAttRef.TextString
                                    End If
                                End If
                            Next
                        Else
                            ' Without extended data, the visible text is treated as the full list
                            ' of names.
                            CodedDBText = vAttRef.TextString
                        End If
                        ' get the Shown TextString
                        If vAttRef.TextString.Trim <> String.Empty Then
                            ' Only non-blank text is kept, so a blank attribute leaves ShownDBText
                            ' empty, and every function is then marked as hidden.
                            ShownDBText = vAttRef.TextString
                        End If
                    End If
                Next
                objTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                objTrans.Abort()
            Finally
                objTrans.Dispose()
            End Try
        End Using

        ' Get The DrawText information 
        Return GetSolCollectionFromXdata(CodedDBText, ShownDBText)
    End Function

    ' Get the List of Possible  functions
    ' //*******************************************************************
    Private Function GetSolCollectionFromXdata(ByVal oStoredValue As String, ByVal oDrawingValue As String) As Collection
        Dim vCollOut As New Collection

        ' Test external data
        If oStoredValue <> String.Empty Then
            ' The stored value is a list of function names separated by newlines, as written by
            ' GetSolenoidValues.
            Dim SplitStored() As String = oStoredValue.Split(Environment.NewLine)
            For Counter As Integer = 0 To SplitStored.Length - 1
                ' The entry starts with an empty name and is filled in from the split piece,
                ' trimmed.
                Dim oSolFunction As New SolenoidInfo.SolenoidFunction("")
                oSolFunction.Name = SplitStored(Counter).Trim
                ' The key removes spaces, so "Lift Up" and "LiftUp" share the key "LiftUp". Only
                ' the first of such entries is kept, because Collection keys must be unique.
                oSolFunction.InternalName = oSolFunction.Name.Replace(" ", String.Empty)
                ' Test if is active
                If Array.Exists(oDrawingValue.Split(Environment.NewLine), Function(s As String) s.Trim = oSolFunction.Name) Then
                    oSolFunction.Show = True
                Else
                    oSolFunction.Show = False
                End If
                ' Add the entry
                If vCollOut.Contains(oSolFunction.InternalName) = False Then
                    vCollOut.Add(oSolFunction, oSolFunction.InternalName)
                End If
                oSolFunction = Nothing
            Next
        End If

        ' The items keep the order of the stored list, which GetSolenoidValues relies on when it
        ' rebuilds the texts.
        Return vCollOut

    End Function


    ' Function to read Solenoid ID
    ' // *************************************************************
    Public Function ReadSolenoidID1(ByVal acDoc As Document, ByVal oEntity As Entity, ByVal ShapeName As String, ByRef ID As String, ByRef Visible As Boolean, ByRef SolNameUS As String, ByRef SolNameEU As String) As ObjectId
        ' ID and Visible are reset on every call, but SolNameUS and SolNameEU are not. When no
        ' extended data is found, they keep whatever the caller passed in.
        ID = String.Empty
        Visible = False
        ' A default ObjectId is returned when the entity is not a block reference or has no
        ' matching attribute.
        Dim Output As New ObjectId
        Dim ObjDBRef As Entity = Nothing
        ' create a lock on the document
        Using acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

            ' Get the block refence
            ' //*******************************************************************
            Dim ObjBlockRef As BlockReference = Nothing

            ' loop all the block reference attributes and read the ID
            ' //*******************************************************************
            Dim objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction
            Try
                ' For a non-block entity nothing is read, and the transaction is disposed without
                ' a commit, which aborts it.
                If TypeOf (oEntity) Is BlockReference Then
                    Dim objBlkRef As BlockReference = CType(objTrans.GetObject(oEntity.ObjectId, OpenMode.ForRead), BlockReference)
                    Dim BlkRefvAttCol As AttributeCollection = objBlkRef.AttributeCollection
                    For Each vAttId As ObjectId In BlkRefvAttCol
                        Dim vAttRef As AttributeReference = CType(objTrans.GetObject(vAttId, OpenMode.ForRead), AttributeReference)
                        ' test if the contain the ID
                        ' //*********************************************
                        If vAttRef.Tag.ToUpperInvariant.Contains("SOLENOID") = True And vAttRef.Tag.ToUpperInvariant.Contains("FUNCTION") = False Then
                            ID = vAttRef.TextString
                            Output = vAttId
                            ' Get the external data if exists
                            ' //*********************************************
                            Dim oResult As ResultBuffer
                            Dim Counter As Integer = 0
                            oResult = vAttRef.GetXDataForApplication(ShapeName)
                            If Not oResult Is Nothing Then
                                For Each xData As TypedValue In oResult
                                    ' A 16-bit integer (1071) entry sets Visible here, but the
                                    ' attribute check below always overwrites it.
                                    If xData.TypeCode = 1071 Then
                                        ' Value
                                        Visible = CBool(xData.Value)
                                    End If
                                    ' The Counter maps the first two string entries in order: the
                                    ' first to SolNameUS and the second to SolNameEU. Any further
                                    ' strings are ignored.
                                    If xData.TypeCode = 1000 Then
                                        ' Value
                                        If Counter = 0 Then
                                            SolNameUS = CStr(xData.Value)
                                            Counter += 1
                                        ElseIf Counter = 1 Then
                                            SolNameEU = CStr(xData.Value)
                                            Counter += 1
                                        End If
                                    End If
                                Next
                            End If 'oResult
                            ' The result is visible only when the attribute has non-blank text and
                            ' is not flagged invisible.
                            If vAttRef.TextString.Trim <> String.Empty Then
                                Visible = Not vAttRef.Invisible
                            Else
                                Visible = False
                            End If
                        End If
                    Next
                    objTrans.Commit()
                End If 'is attribute
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                objTrans.Abort()
            Finally
                objTrans.Dispose()
            End Try
        End Using
        Return Output
    End Function

    ''' <summary>
    ''' Update the new function name to the attribute and xdata
    ''' </summary>
    ''' <param name="acDoc">Active CAD document</param>
    ''' <param name="ShapeToUpdate">The block reference to update</param>
    ''' <param name="sNum">Solenoid function 1 or 2</param>
    Public Sub UpdatFunctionName(acDoc As Document, ShapeToUpdate As BlockReference, solFunction As SolenoidInfo.SolenoidFunction, sNum As Integer)
        ' loop all the block reference attributes and read the tags
        For SolenoidNumber As Integer = 1 To sNum
            ' For sNum = 2, the loop processes "Solenoid1Function" and then "Solenoid2Function".
            ' Each pass has its own lock and transaction.
            Dim oAttTagName As String = "Solenoid" & SolenoidNumber & "Function"
            ' create a lock on the document
            Using acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
                Dim objTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    Dim CodeDBText As String = String.Empty
                    ' ShapeToUpdate is used as passed in. Its attribute ids are opened through
                    ' this transaction.
                    Dim BlkRefvAttCol As AttributeCollection = ShapeToUpdate.AttributeCollection
                    For Each vAttId As ObjectId In BlkRefvAttCol
                        Dim vAttRef As AttributeReference = CType(objTrans.GetObject(vAttId, OpenMode.ForRead), AttributeReference)
                        ' test if the contain the ID 
                        ' //*********************************************
                        If vAttRef.Tag = oAttTagName Then
                            ' Only the first string entry is taken as the stored list of names.
                            Dim oResult As ResultBuffer = vAttRef.GetXDataForApplication(oAttTagName)
                            If Not oResult Is Nothing Then
                                For Each xd As TypedValue In oResult
                                    If xd.TypeCode = 1000 Then ' value
                                        CodeDBText = CStr(xd.Value)
                                        Exit For
                                    End If
                                Next
                            Else
                                CodeDBText = vAttRef.TextString
                            End If
                            ' Re-Arrange The collection
                            Dim oColToUpdate As Collection = GetSolCollectionFromXdata(CodeDBText, vAttRef.TextString)
                            For Each oFunction As SolenoidInfo.SolenoidFunction In oColToUpdate
                                ' A match compares names with spaces removed and ignoring case.
                                ' For example, an InternalName "LiftUp" matches a stored "lift
                                ' up", which is then renamed to solFunction.Name. The Show flag is
                                ' unchanged, so the new name appears in the label only if the old
                                ' one was shown.
                                If solFunction.InternalName.ToUpperInvariant = oFunction.Name.Replace(" ", String.Empty).ToUpperInvariant Then
                                    oFunction.Name = solFunction.Name
                                End If
                            Next
                            ' Get action about the function visibility
                            Dim AttTextValue As String = String.Empty
                            Dim AttTagValue As String = String.Empty
                            ' Both outputs start empty, so they contain only the rebuilt lists for
                            ' this attribute.
                            GetSolenoidValues(oColToUpdate, AttTagValue, AttTextValue)

                            ' The attribute was opened for read. It is upgraded before its text is
                            ' changed.
                            vAttRef.UpgradeOpen()
                            vAttRef.TextString = AttTextValue
                            ' store the function names as xdata to the text
                            oResult = New ResultBuffer
                            ' The buffer starts with the application name, which AddXData reads to
                            ' register the application before storing the buffer.
                            oResult.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), oAttTagName))
                            oResult.Add(New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), AttTagValue))
                            ' AddXData writes the extended data in its own nested transaction,
                            ' using the attribute's ObjectId.
                            AddXData(acDoc, vAttRef.ObjectId, oResult)
                        End If
                    Next
                    ' Clearing the value keeps it empty before any later use.
                    CodeDBText = String.Empty
                    objTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    objTrans.Abort()
                Finally
                    objTrans.Dispose()
                End Try
            End Using
        Next
    End Sub
    ''' <summary>
    ''' GetSolenoid values
    ''' </summary>
    Private Sub GetSolenoidValues(SolFunctions As Collection, ByRef ValueToStore As String, ByRef ValueTodisplay As String)
        ' The Collection is indexed from 1. The name and show members are reached by late binding
        ' on the stored entries.
        For Counter As Integer = 1 To SolFunctions.Count
            ' The ByRef arguments are appended to, not reset. With functions A (shown), B (hidden)
            ' and C (shown), ValueToStore becomes "A", newline, "B", newline, "C", while
            ' ValueTodisplay gets only A and C.
            If ValueToStore = String.Empty Then
                ValueToStore = SolFunctions(Counter).name
            Else
                ValueToStore &= Environment.NewLine & SolFunctions(Counter).name
            End If
            ' Hidden functions stay in the stored list but are left out of the visible text, which
            ' is how ReadSolenoidFunctions later recovers their state.
            If SolFunctions(Counter).show = True Then
                If ValueTodisplay = String.Empty Then
                    ValueTodisplay = SolFunctions(Counter).name
                Else
                    ValueTodisplay &= Environment.NewLine & SolFunctions(Counter).name
                End If
            End If
        Next
    End Sub

End Module
