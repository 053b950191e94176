Imports ObvaRia.SymbolProperty
Imports HyDrawCAD_Connections.ConnectionProperties
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput
Imports VestLocalization
Imports HyDrawSystem

''' <summary>
''' Modeless-style dialog state lives in instance fields that span the whole session: the selected
''' ids, the outer transaction that holds every rotation until the form closes, and the flag that
''' decides whether that transaction is committed.
''' </summary>
Public Class frmRotateDisplayText

    ' It is recommended to use this class as singleton as a only dialog can be opened in document

    Private Shared myInstance As frmRotateDisplayText
    Private acDoc As Autodesk.AutoCAD.ApplicationServices.Document
    ''' <summary>
    ''' Ids passed to the constructor; both the property list and every rotation walk this same
    ''' collection, so the list only offers names found on these objects.
    ''' </summary>
    Private SelectedSymbolIds As ObjectIdCollection
    ''' <summary>
    ''' Outer transaction started in Load and ended in FormClosed; the short transactions in
    ''' RotateDisplayText are started while it is open, so they nest inside it and only become
    ''' permanent if this one is committed.
    ''' </summary>
    Private TopTrans As Transaction
    Dim oSymbolProperty As ObvaRia.SymbolProperty
    Dim oConnProperty As HyDrawCAD_Connections.ConnectionProperties
    ''' <summary>
    ''' Set only by the OK handler; any other way of closing the form leaves it False and the outer
    ''' transaction is aborted.
    ''' </summary>
    Dim Committansaction As Boolean = False
    ''' <summary>
    ''' Shared and used by the constructor, so SetResourceManager must be called before the first
    ''' GetInstance or construction fails.
    ''' </summary>
    Private Shared resManager As ResManager
    ''' <summary>
    ''' XDATA application names: the first two are read from DBText entities to find their owning
    ''' polyline, the Con/Env pair from connection and envelope polylines to find their text.
    ''' </summary>
    Public Const DisplayTextAppName As String = "HyDrawConText"
    Public Const EnvDisplayTextAppName As String = "HyDrawEnvText"
    Const strDisplayText As String = "DisplayText"
    Public Const ConXdataAppName As String = "VESTHyDraw"
    Public Const EnvXdataAppName As String = "VESTHyDrawEnv"
    Const strLineHandle As String = "LineHandle"
    Const strEnvelopeHandle As String = "EnvelopeHandle"

    Public Shared Sub SetResourceManager(oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub
    ''GetInstance
    ''function to  have only ONE instance exits in the running app. You can use this 
    ''function for a singleton class.
    ''
    ''Returns an object of the class type that only ONE instance exists in the running 
    ''application. If the form is already open then this function will return Nothing.
    Public Shared Function GetInstance(ByVal SymbolIds As ObjectIdCollection) _
      As frmRotateDisplayText
        ' The instance is cleared again in FormClosed, so a second dialog can only be created
        ' after the first one has closed.
        If myInstance Is Nothing Then
            myInstance = New frmRotateDisplayText(SymbolIds)
            GetInstance = myInstance
        Else
            GetInstance = Nothing
        End If
    End Function
    Private Sub frmRotateDisplayText_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' TopTrans is Nothing when Load closed the form early because no visible property was
        ' found, so there is nothing to end in that case.
        If Not TopTrans Is Nothing Then
            If Committansaction Then
                TopTrans.Commit()
            Else
                ' Aborting the outer transaction also rolls back every nested rotation that was
                ' already committed, which is how Cancel discards the changes.
                TopTrans.Abort()
            End If
            TopTrans.Dispose()
            TopTrans = Nothing
        End If
        acDoc = Nothing
        oSymbolProperty = Nothing
        ' Releasing the singleton here lets the next GetInstance call build a new form.
        myInstance = Nothing

    End Sub

    ''New
    ''constructor for this class, takes the ids of the selected symbols
    ''as args.
    Public Sub New(ByVal SymbolIds As ObjectIdCollection)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SelectedSymbolIds = SymbolIds

        ' Texts and tooltips are replaced from the resource manager after InitializeComponent has
        ' created the controls they apply to.
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTip)
    End Sub

    Private Sub frmRotateDisplayText_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' The active document is read at load time, and all later reads and writes go through its
        ' database.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oSymbolProperty = New ObvaRia.SymbolProperty(acDoc)
        oConnProperty = New HyDrawCAD_Connections.ConnectionProperties(acDoc)
        ReadSymbolsAndPopulateProperties()
        ' Starting with no selection keeps the rotate buttons disabled until the user picks a
        ' property.
        listProperties.ClearSelected()
        If listProperties.Items.Count = 0 Then
            MsgBox(resManager.GetString("ThereIsNoVisiblePropertyAttachedToTheSelectedSymbols"), MsgBoxStyle.OkOnly, Text)
            Me.Close()
            Exit Sub
        End If
        Committansaction = False
        ' Started only after the list is known to be non-empty, and before any rotation can run,
        ' so all edits nest inside it.
        TopTrans = acDoc.Database.TransactionManager.StartTransaction()


    End Sub
    ''' <summary>
    ''' Adds each visible display property of one object to the list, skipping AccessoryID and any
    ''' internal name already listed, so a property shared by several selected objects appears once.
    ''' The object is late bound and must expose Symbol.DisplayProperties.
    ''' </summary>
    Private Sub PopulateProperties(HyDrawObject As Object)

        For Each oDisplayProperty As DisplayPropertySpec In HyDrawObject.Symbol.DisplayProperties
            If Not oDisplayProperty.InternalName = "AccessoryID" Then

                If oDisplayProperty.Visible = DisplayState.Visible Then

                    Dim Exist As Boolean = False

                    If listProperties.Items.Count > 0 Then

                        For i = 0 To listProperties.Items.Count - 1
                            ' Items are compared by InternalName only; for example, two symbols
                            ' that both show Pressure produce a single Pressure entry, the one
                            ' from the first symbol read.
                            If listProperties.Items.Item(i).InternalName = oDisplayProperty.InternalName Then
                                Exist = True
                                Exit For
                            End If
                        Next

                    End If

                    If Exist = False Then
                        listProperties.Items.Add(oDisplayProperty)
                    End If
                End If
            End If
        Next

    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles butOK.Click
        ' Only this handler sets the flag, so OK is the only path that commits the outer
        ' transaction.
        Committansaction = True
        Me.Close()
    End Sub

    Private Sub butCancel_Click(sender As Object, e As EventArgs) Handles butCancel.Click
        Me.Close()
    End Sub

    Private Sub listProperties_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listProperties.SelectedIndexChanged

        ' SelectedIndex is -1 when nothing is selected, which keeps both rotate buttons disabled.
        If listProperties.SelectedIndex >= 0 Then
            butRotateLeft.Enabled = True
            butRotateRight.Enabled = True
        Else
            butRotateLeft.Enabled = False
            butRotateRight.Enabled = False

        End If

    End Sub

    Private Sub butRotateRight_Click(sender As Object, e As EventArgs) Handles butRotateRight.Click
        ' Negative angle turns clockwise, because AutoCAD rotation grows counter-clockwise;
        ' SelectedItem is late bound and may be a DisplayPropertySpec or the added PropertySpec.
        RotateDisplayText(-90, listProperties.SelectedItem.InternalName)
    End Sub

    Private Sub butRotateLeft_Click(sender As Object, e As EventArgs) Handles butRotateLeft.Click
        RotateDisplayText(90, listProperties.SelectedItem.InternalName)
    End Sub

    ''' <summary>
    ''' Reads every selected object in a read-only transaction, converts it into a component or
    ''' connection model and collects its display properties into the list. Blocks become
    ''' components, envelope polylines components, and other polylines connections.
    ''' </summary>
    Private Sub ReadSymbolsAndPopulateProperties()

        Dim oTrans = acDoc.Database.TransactionManager.StartTransaction()

        Dim oSymbol As Object = Nothing

        Dim oEnt As Entity

        Dim portCount As Integer = 0

        Try

            For Each objID As ObjectId In SelectedSymbolIds

                oEnt = oTrans.GetObject(objID, OpenMode.ForRead)

                If TypeOf oEnt Is BlockReference Then

                    oSymbol = New HyDrawSystem.Component
                    oSymbolProperty.ReadData(oEnt, oSymbol)
                    ' Port symbols are only counted here; their name is not a display property, so
                    ' one extra list entry is added after the loop.
                    If oSymbolProperty.IsPortSymbol(oEnt) Then
                        portCount = portCount + 1
                    End If

                ElseIf TypeOf oEnt Is Polyline Then

                    If oSymbolProperty.IsEnvelope(oEnt) Then
                        oSymbol = New HyDrawSystem.Component
                        oSymbolProperty.ReadData(oEnt, oSymbol)
                    Else
                        oSymbol = New HyDrawSystem.Connection
                        oConnProperty.ReadData(oEnt, oSymbol)

                    End If

                End If
                PopulateProperties(oSymbol)

            Next

            '-------------------------------
            If portCount > 0 Then
                'ADD OUTER PORT NO
                Dim oProperty As New PropertySpec
                ' The synthetic entry's InternalName is matched in RotateDisplayText, where it
                ' selects the ITEM# attribute of port symbols.
                oProperty.Name = resManager.GetString("ExternalPortName")
                oProperty.InternalName = "ExternalPortName"

                oProperty.Visible = True

                listProperties.Items.Add(oProperty)
                oProperty = Nothing
            End If
            '--------------------------
            oTrans.Commit()

        Catch ex As System.Exception
            ' On any exception the read transaction is aborted and the list keeps whatever was
            ' added before the failure, and the error message is shown.
            oTrans.Abort()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
        Finally
            oTrans.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Turns the text of one property on every selected object by RotationAngle degrees, in its own
    ''' transaction nested inside TopTrans. Blocks rotate the attribute whose tag matches the name;
    ''' polylines rotate the DBText whose handle is stored in their XML XDATA.
    ''' </summary>
    Private Sub RotateDisplayText(RotationAngle As Double, PropertyName As String)
        '---------------------------------
        '''''Start transaction
        Dim oTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        ' The lock is held for the whole edit and released in Finally, together with the
        ' transaction.
        Dim acDocLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            For Each objID As ObjectId In SelectedSymbolIds

                Dim oEnt As Entity = CType(oTrans.GetObject(objID, OpenMode.ForRead), Entity)

                If TypeOf oEnt Is BlockReference Then
                    'get the symbol 
                    Dim acSymbolObj As BlockReference = CType(oEnt, BlockReference)
                    ' Computed once per block, because it decides whether an ITEM# attribute
                    ' stands for the external port name.
                    Dim bIsPortSymbol As Boolean = oSymbolProperty.IsPortSymbol(acSymbolObj)

                    Dim attCol As AttributeCollection = acSymbolObj.AttributeCollection
                    For Each attID As ObjectId In attCol

                        Dim oAttRef As AttributeReference = oTrans.GetObject(attID, OpenMode.ForWrite)

                        ' Tags are compared upper-cased, so a tag of pressure matches the internal
                        ' name Pressure.
                        If oAttRef.Tag.ToUpper = PropertyName.ToUpper Then

                            ' Degrees are converted to radians and added to the current angle: for
                            ' 90, (π/180)·90 = π/2 ≈ 1.5708, so a text at 0 goes to 1.5708.
                            oAttRef.Rotation = oAttRef.Rotation + (Math.PI / 180) * RotationAngle
                            ' After the rotation the alignment point is recalculated against the
                            ' block's database so that aligned text stays in place.
                            oAttRef.AdjustAlignment(acSymbolObj.Database)
                            Exit For

                        ElseIf oAttRef.Tag.ToUpper = "ITEM#" Then

                            ' ITEM# is rotated only for port symbols and only when the synthetic
                            ' ExternalPortName entry is the chosen property.
                            If bIsPortSymbol AndAlso PropertyName.ToUpper = "ExternalPortName".ToUpper Then
                                oAttRef.Rotation = oAttRef.Rotation + (Math.PI / 180) * RotationAngle
                                oAttRef.AdjustAlignment(acSymbolObj.Database)
                                Exit For
                            End If

                        End If
                        ' Attributes that did not match go back to read mode; the matched one
                        ' leaves the loop through Exit For before this line.
                        oAttRef.DowngradeOpen()
                    Next
                    ' Queues the changed graphics and redraws the block so the turned text shows
                    ' while the dialog is still open.
                    oTrans.TransactionManager.QueueForGraphicsFlush()
                    acSymbolObj.Draw()
                ElseIf TypeOf oEnt Is Polyline Then
                    Dim pline As Polyline = CType(oEnt, Polyline)

                    ' The polyline's XDATA gives the text handle as a string; an empty result
                    ' becomes a null ObjectId in the next call, and that polyline is then skipped.
                    Dim textHandle As String = GetDisplayTextHandle(pline, PropertyName)
                    Dim acDBTextId As ObjectId = GetObjectIDFromHandle(textHandle)
                    If Not acDBTextId.IsNull And Not acDBTextId.IsErased Then
                        Dim acTextEnt As DBText = oTrans.GetObject(acDBTextId, OpenMode.ForRead)
                        Dim LineHandle As String
                        If oSymbolProperty.IsEnvelope(oEnt) Then
                            LineHandle = GetEnvHandleOfDisplayText(acTextEnt)
                        Else
                            LineHandle = GetLineHandleOfDisplayText(acTextEnt)
                        End If

                        ' The text must point back to this polyline; the stored handle is compared
                        ' with the handle's decimal value, so both sides use the same string form.
                        If LineHandle = pline.Handle.Value.ToString Then
                            acTextEnt.UpgradeOpen()
                            acTextEnt.Rotation = acTextEnt.Rotation + (Math.PI / 180) * RotationAngle
                            acTextEnt.AdjustAlignment(pline.Database)

                        End If
                        acTextEnt.Dispose()
                    End If

                End If
                ' Called for every selected object, whether or not any text was turned.
                oSymbolProperty.ReDrawSymbolsBalloons(oEnt.ObjectId, True, False)
               
            Next
            oTrans.TransactionManager.QueueForGraphicsFlush()
            ' Committing only this nested transaction; the change is kept or discarded by how
            ' TopTrans ends.
            oTrans.Commit()
            butOK.Enabled = True
        Catch ex As System.Exception
            ' Any failure undoes this one rotation for all selected objects and shows the error,
            ' while the Finally block still refreshes the screen and releases the lock.
            oTrans.Abort()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
        Finally
            acDoc.Editor.UpdateScreen()
            acDocLock.Dispose()
            oTrans.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Turns a handle string of decimal digits into an ObjectId of the active database; blank input
    ''' or any conversion or lookup error gives a null ObjectId.
    ''' </summary>
    Friend Function GetObjectIDFromHandle(ByVal ObjectHandle As String) As ObjectId

        Dim imyObjectId As Integer

        If ObjectHandle.Trim = String.Empty Then
            Return New ObjectId
        End If
        Try
            ' The string is converted to Long as a decimal number, matching Handle.Value.ToString
            ' as used when comparing handles.
            Return (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.GetObjectId(False, New Handle(CType(ObjectHandle, Long)), imyObjectId))

        Catch ex As Exception
            Return New ObjectId
        End Try

    End Function


    ''' <summary>
    ''' Reads the polyline's XML XDATA and returns the value of the attribute on the first
    ''' DisplayText element whose name equals InternalName, for example the value of Pressure when
    ''' InternalName is Pressure. Any missing data or exception gives an empty string.
    ''' </summary>
    Friend Function GetDisplayTextHandle(ByVal acEnt As Polyline, ByVal InternalName As String) As String
        Try
            Dim ConBuffer As ResultBuffer
            ' Envelopes and connections keep their XML under different application names, so the
            ' wrong name would return no buffer.
            If oSymbolProperty.IsEnvelope(acEnt) Then
                ConBuffer = acEnt.GetXDataForApplication(EnvXdataAppName)
            Else
                ConBuffer = acEnt.GetXDataForApplication(ConXdataAppName)
            End If

            If Not ConBuffer Is Nothing Then

                Dim oXDoc As XDocument = XDocument.Parse(GetStrFromBuffer(ConBuffer))
                Dim elem As XElement
                elem = oXDoc.Descendants(strDisplayText)(0)
                If elem Is Nothing Then
                    Return String.Empty
                End If

                For Each oAtt In elem.Attributes
                    If oAtt.Name = InternalName Then
                        Return CType(oAtt.Value, String)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Return String.Empty

    End Function
    ''' <summary>
    ''' Joins the binary chunks (type code 1004) of a result buffer in their stored order and
    ''' decodes the result as UTF-8; entries of other types, such as the application name, are
    ''' skipped.
    ''' </summary>
    Friend Function GetStrFromBuffer(myResBuffer As ResultBuffer) As String
        If myResBuffer Is Nothing Then
            Return String.Empty
        End If
        Dim Cnt As Integer = 1
        Dim byteArray As Byte()
        Dim totalArray As Byte()
        Dim start As Integer
        Dim [end] As Integer ' pointer to last index of array re-size
        Dim strResult As String = String.Empty

        Dim oIter As ResultBufferEnumerator = myResBuffer.GetEnumerator
        While oIter.MoveNext
            Dim oValue As TypedValue = oIter.Current
            Try
                If oValue.TypeCode = 1004 Then

                    byteArray = CType(oValue.Value, Byte())
                    If Cnt = 1 Then
                        start = 0
                        Cnt = 2
                    Else
                        ' Each new chunk starts right after the bytes already gathered: with
                        ' chunks of 127 and 46 bytes, the second starts at 127 and [end] becomes
                        ' 172, giving 173 bytes.
                        start = totalArray.Length
                        Cnt += 1
                    End If
                    [end] = start + byteArray.Length - 1
                    ReDim Preserve totalArray([end])
                    byteArray.CopyTo(totalArray, start)

                End If
            Catch ex As Exception
            End Try
        End While

        ' A buffer without binary chunks leaves totalArray unset, and the empty string is
        ' returned.
        If Not IsNothing(totalArray) Then
            strResult = ByteArrayToStr(totalArray)
        End If
        Return strResult

    End Function

    ''' <summary>
    ''' UTF-8 is the same encoding GetBufferFromString uses to split the text.
    ''' </summary>
    Private Function ByteArrayToStr(ByVal dBytes() As Byte) As String

        Dim enc As New System.Text.UTF8Encoding
        Return enc.GetString(dBytes)

    End Function


    ''' <summary>
    ''' Reads the LineHandle attribute from the DisplayText XML of a text entity, which is the
    ''' owning connection's handle; missing data or an exception gives an empty string.
    ''' </summary>
    Friend Function GetLineHandleOfDisplayText(acEnt As DBText) As String
        Try
            Dim ConBuffer As ResultBuffer = acEnt.GetXDataForApplication(DisplayTextAppName)
            If Not ConBuffer Is Nothing Then

                Dim oXDoc As XDocument = XDocument.Parse(GetStrFromBuffer(ConBuffer))
                Dim elem As XElement
                elem = oXDoc.Descendants(strDisplayText)(0)
                If elem Is Nothing Then
                    Return String.Empty
                End If
                Dim oAtt As XAttribute
                oAtt = elem.Attributes(strLineHandle)(0)
                If Not oAtt Is Nothing Then
                    Return CType(oAtt.Value, String)
                End If

            End If
        Catch ex As Exception
        End Try

        Return String.Empty

    End Function

    ''' <summary>
    ''' Same as GetLineHandleOfDisplayText, but for text owned by an envelope, read from its own
    ''' application name and EnvelopeHandle attribute.
    ''' </summary>
    Friend Function GetEnvHandleOfDisplayText(acEnt As DBText) As String
        Try
            Dim ConBuffer As ResultBuffer = acEnt.GetXDataForApplication(EnvDisplayTextAppName)
            If Not ConBuffer Is Nothing Then

                Dim oXDoc As XDocument = XDocument.Parse(GetStrFromBuffer(ConBuffer))
                Dim elem As XElement
                elem = oXDoc.Descendants(strDisplayText)(0)
                If elem Is Nothing Then
                    Return String.Empty
                End If
                Dim oAtt As XAttribute
                oAtt = elem.Attributes(strEnvelopeHandle)(0)
                If Not oAtt Is Nothing Then
                    Return CType(oAtt.Value, String)
                End If

            End If
        Catch ex As Exception
        End Try

        Return String.Empty

    End Function

    ''' <summary>
    ''' Builds an XDATA buffer: the application name first, then the UTF-8 bytes of Str in binary
    ''' chunks of at most 127 bytes, the layout GetStrFromBuffer joins back together.
    ''' </summary>
    Friend Function GetBufferFromString(Str As String, AppName As String) As ResultBuffer

        Dim ConBuffer As New ResultBuffer
        ConBuffer.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, AppName))

        Dim unicode As New System.Text.UTF8Encoding

        Dim byteArray1 As Byte() = unicode.GetBytes(Str)
        Dim byteArray2 As Byte() = New Byte(126) {}
        Dim count As Integer = 0
        ' For 300 bytes the bound is 299/127 ≈ 2.35, which rounds to 2, so the loop runs three
        ' times.
        For i As Integer = 0 To (byteArray1.Length - 1) / 127
            ' Full 127-byte chunks are taken while more than 127 bytes remain; for 300 bytes,
            ' counts 0 and 127 take full chunks.
            If count < byteArray1.Length - 127 Then
                Array.Copy(byteArray1, count, byteArray2, 0, 127)
                ConBuffer.Add(New TypedValue(1004, byteArray2))
                count = count + 127
            ElseIf count < byteArray1.Length Then
                ' The last chunk holds whatever is left, for example 300 - 254 = 46 bytes.
                Dim remainder As Integer = byteArray1.Length - count
                byteArray2 = New Byte(remainder - 1) {}
                Array.Copy(byteArray1, count, byteArray2, 0, remainder)
                ConBuffer.Add(New TypedValue(1004, byteArray2))
                count = count + 127
            End If
        Next

        Return ConBuffer

    End Function

    Private Sub frmRotateDisplayText_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs on Shown, after the form has its final size, and places it through the shared
        ' utility, as the designer sets StartPosition to Manual.
        HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
