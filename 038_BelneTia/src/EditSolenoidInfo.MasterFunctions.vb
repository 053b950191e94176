Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Partial Public Class EditSolenoidInfo
    Inherits System.Windows.Forms.Form

#Region "Read Function From Master Dictionary"
    ''' <summary>
    ''' Reads the entry "HyDraw_SolenoidInfo" from the extension dictionary of the drawing's named
    ''' objects dictionary, decodes its bytes into XML, and merges one SolenoidFunction per XML
    ''' child into MasterFunctions; if the entry is missing or empty, nothing is added.
    ''' </summary>
    Private Sub ReadMasterFunctions()
        Dim xmlStrDic As String = String.Empty
        Dim destDictRes As ResultBuffer = Nothing
        ' need to start transaction to get dictionary 
        Using pTrans As Transaction = acDoc.TransactionManager.StartTransaction
            'read Extension Dictionary of NODS
            Try
                Dim drawingDictionary As DBDictionary
                drawingDictionary = acDoc.Database.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead)
                ' A drawing with no extension dictionary on the named objects dictionary leaves
                ' destDictRes as Nothing, which GetStrFromBuffer turns into an empty string.
                Dim dictId As ObjectId = drawingDictionary.ExtensionDictionary
                If Not dictId.IsNull Then
                    Dim dictionaryEXT As DBDictionary = dictId.GetObject(OpenMode.ForRead)
                    destDictRes = ReadDictionary(pTrans, dictionaryEXT, "HyDraw_SolenoidInfo")
                End If
                pTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' An AutoCAD error while reading is treated like a missing entry, so the method
                ' ends quietly instead of raising.
                pTrans.Abort()
                destDictRes = Nothing
            End Try
        End Using
        xmlStrDic = GetStrFromBuffer(destDictRes)
        If xmlStrDic = String.Empty Then Exit Sub
        Dim pDocument As New Xml.XmlDocument
        ' With no resolver, external DTDs and entities named in the stored XML are not fetched
        ' while it loads.
        pDocument.XmlResolver = Nothing
        Try
            pDocument.LoadXml(xmlStrDic)
        Catch ex As Xml.XmlException
            Exit Sub
        End Try
        If pDocument.ChildNodes.Count > 0 Then
            ' Only the first top-level node's children are read, and each child's second attribute
            ' (index 1) supplies the function name.
            For Func As Integer = 0 To pDocument.ChildNodes.Item(0).ChildNodes.Count - 1
                Dim Fname As String = pDocument.ChildNodes.Item(0).ChildNodes.Item(Func).Attributes(1).InnerText
                Dim FunctionInfo As New SolenoidInfo.SolenoidFunction(Fname)
                ' VB Collection keys compare without regard to case, so two names whose
                ' InternalName differs only by case keep just the first.
                If Not MasterFunctions.Contains(FunctionInfo.InternalName) Then
                    MasterFunctions.Add(FunctionInfo, FunctionInfo.InternalName)
                End If
            Next
        End If
    End Sub
    Private Function ByteArrayToStr(dBytes() As Byte) As String
        ' ASCII decoding turns any byte above 127 into "?", so the stored XML is expected to be
        ' plain ASCII.
        Dim enc As New System.Text.ASCIIEncoding()
        ByteArrayToStr = enc.GetString(dBytes)
    End Function
    ''' <summary>
    ''' Joins the byte arrays of every type-code 1004 value in the buffer, in order, into one byte
    ''' array, then decodes it as ASCII; a Nothing buffer gives an empty string.
    ''' </summary>
    Private Function GetStrFromBuffer(myResBuffer As ResultBuffer) As String
        If myResBuffer Is Nothing Then Return String.Empty
        Dim resBufferEnumerator As ResultBufferEnumerator
        Dim myChars() As Byte
        Dim destArray() As Byte
        Dim arrayLen As Integer
        Dim startHere As Integer
        Dim i As Integer = 1
        resBufferEnumerator = myResBuffer.GetEnumerator()
        Do While resBufferEnumerator.MoveNext()
            Dim resbuf As TypedValue = resBufferEnumerator.Current
            Try
                If resbuf.TypeCode = 1004 Then
                    myChars = CType(resbuf.Value, Byte())
                    If i = 1 Then
                        startHere = 0
                        i = 2
                    Else
                        ' The array always keeps one spare slot past the data, and the next chunk
                        ' starts on that slot: chunks of 3 and 2 bytes give destArray(3), then a
                        ' copy at index 3 into destArray(5), leaving a single trailing zero byte.
                        startHere = destArray.Length - 1
                    End If
                    arrayLen = startHere + myChars.Length
                    ReDim Preserve destArray(arrayLen)
                    myChars.CopyTo(destArray, startHere)
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            End Try
        Loop
        Return ByteArrayToStr(destArray)
    End Function
#End Region

    ''' <summary>
    ''' Renames the selected master function and then the same function on every solenoid shown in
    ''' the grid. Only Name changes, not InternalName, so every Collection key stays valid.
    ''' </summary>
    Private Sub ButtModifyFunc_Click(sender As Object, e As EventArgs) Handles ButtModifyFunc.Click
        If LbFunctions.SelectedItems.Count > 0 Then
            If LbFunctions.SelectedItems.Item(0) IsNot Nothing Then
                Dim Existing As SolenoidInfo.SolenoidFunction = CType(LbFunctions.SelectedItems.Item(0), SolenoidInfo.SolenoidFunction)
                MasterFunctions.Item(Existing.InternalName).Name = txtFunction.Text.Trim
                If IsSubSystem Then
                    For i As Integer = 0 To DGVSolenoidName.Rows.Count - 1
                        ' In subsystem mode the solenoid key is kept in the Tag of the fourth
                        ' cell.
                        If SolDictionary(CType(DGVSolenoidName.Rows(i).Cells.Item(3).Tag, String)).Contains(Existing.InternalName) Then
                            SolDictionary(CType(DGVSolenoidName.Rows(i).Cells.Item(3).Tag, String)).Item(Existing.InternalName).Name = txtFunction.Text.Trim
                        End If
                    Next
                Else
                    Try
                        For i As Integer = 0 To DGVSolenoidName.Rows.Count - 1
                            If SolDictionary(CType(DGVSolenoidName.Rows(i).Tag, String)).Contains(Existing.InternalName) Then
                                SolDictionary(CType(DGVSolenoidName.Rows(i).Tag, String)).Item(Existing.InternalName).Name = txtFunction.Text.Trim
                            End If
                        Next
                    Catch
                        ' If any row-Tag lookup throws, the loop starts again from row 0 using
                        ' positional keys, so row 0 maps to "Solenoid1" and row 1 to "Solenoid2".
                        For i As Integer = 0 To DGVSolenoidName.Rows.Count - 1
                            If SolDictionary("Solenoid" & CStr(i + 1)).Contains(Existing.InternalName) Then
                                SolDictionary("Solenoid" & CStr(i + 1)).Item(Existing.InternalName).Name = txtFunction.Text.Trim
                            End If
                        Next
                    End Try
                End If
                PopulateMasterFunctions()
                PopulateSolenoidFunctions()
                txtFunction.Text = String.Empty
                txtFunction.Tag = String.Empty
            End If
        End If
    End Sub

    Private Sub EditSolenoidInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetToolTip()
    End Sub

    Private Sub SetToolTip()
        ToolTip1.SetToolTip(BtnMoveDown, resManager.GetString("MoveDown"))
        ToolTip1.SetToolTip(BtnMoveUp, resManager.GetString("MoveUp"))
        ToolTip1.SetToolTip(ButtAddFunc, resManager.GetString("Add"))
        ToolTip1.SetToolTip(ButtModifyFunc, resManager.GetString("Rename"))
    End Sub

    Private Sub EditSolenoidInfo_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Places the button's top edge, not its centre, at half the panel height; the Double
        ' result is rounded to even, so a height of 301 gives 150.
        butAddSelected.Location = New Point(butAddSelected.Location.X, Panel1.Height / 2)
    End Sub

    Private Sub EditSolenoidInfo_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub
End Class
