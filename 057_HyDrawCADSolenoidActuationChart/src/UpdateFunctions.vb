Imports Autodesk.AutoCAD.DatabaseServices

Public Class UpdateFunctions
    ''' <summary>
    ''' Working copy of the functions, keyed by internal name; the constructor fills it,
    ''' ReadMasterFunctions adds stored entries, and the list box items are these same objects, so
    ''' Update edits both at once.
    ''' </summary>
    Private mvarMasterFunctions As Collection
    ''' <summary>
    ''' Shared across all instances and used by the constructor, so SetResourceManager must be
    ''' called before the first UpdateFunctions is created.
    ''' </summary>
    Private Shared resManager As VestLocalization.ResManager

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Exposes the edited working copy, not the collection passed to the constructor.
    ''' </summary>
    Friend ReadOnly Property MasterFuntions() As Collection
        Get
            Return mvarMasterFunctions
        End Get
    End Property

    Private Sub ButtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub ButtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtOK.Click
        Dim oAcadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim bExitChart As Boolean = False
        Dim oSolenoidInfo As New BelneTia.SolenoidInfo
        Dim entX As Entity

        ' A function counts as renamed when its internal name differs, ignoring case, from its
        ' display name with spaces removed; e.g. Name "Valve Open" and InternalName "VALVEOPEN"
        ' are skipped, but after a rename to "Valve Close" the stripped "VALVECLOSE" no longer
        ' matches, so each of its symbols is updated.
        For Each oFunc As BelneTia.SolenoidInfo.SolenoidFunction In mvarMasterFunctions
            If oFunc.InternalName.ToUpperInvariant <> oFunc.Name.ToUpperInvariant.Replace(" ", String.Empty) Then
                For Each entX In oFunc.Symbols
                    oSolenoidInfo.UpdatFunctionNameInSymbol(oAcadDoc, entX, oFunc)
                    bExitChart = True
                Next
            End If
        Next
        ' Saves every list box entry, renamed or not, before the dialog closes with OK.
        WriteMasterFunction()

      DialogResult = Windows.Forms.DialogResult.OK
      Close()
   End Sub

   ''' <summary>
   ''' True only for a block reference that carries xdata registered under the solenoid symbol
   ''' application name.
   ''' </summary>
   Private Function IsSolenoidSymbol(ByVal OEntity As Entity) As Boolean
      If TypeOf OEntity Is BlockReference Then
         Dim oRBuffer As ResultBuffer = OEntity.GetXDataForApplication("HyDraw_SymbolSolenoid")
         If oRBuffer IsNot Nothing Then
            Return True
         End If
      End If
      Return False
   End Function

   'Read master functions and fill the list
   Private Sub MasterFunctionList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
      ReadMasterFunctions()

      ' Collection indexes are 1-based, hence the loop from 1 to Count.
      Dim maxIndex As Integer = mvarMasterFunctions.Count()
      For index As Integer = 1 To maxIndex
         Dim oFunction As BelneTia.SolenoidInfo.SolenoidFunction = CType(mvarMasterFunctions(index), BelneTia.SolenoidInfo.SolenoidFunction)
         LbFunctions.Items.Add(oFunction)
      Next
      ButtOK.Enabled = True
   End Sub

   ''' <summary>
   ''' Serialises the list box entries as XML, packs the text into a result buffer and stores it in
   ''' the drawing under "HyDraw_SolenoidInfo".
   ''' </summary>
   Private Sub WriteMasterFunction()
      'Create the xml document containing the Data informations
      Dim doc As New System.Xml.XmlDocument
      Dim strXML As String = String.Empty
      strXML = doc.InnerXml
      strXML = "<SolenoidFunction>"
        'Get the Data Informations
        For Each item As BelneTia.SolenoidInfo.SolenoidFunction In LbFunctions.Items
            strXML = strXML + "<Function"
            ' Escape turns quotes, ampersands and angle brackets into entities so names cannot
            ' break the attribute; DisplayName must stay first and InternalName second because
            ' ReadMasterFunctions reads the attributes by position.
            strXML = strXML + " DisplayName = """ + System.Security.SecurityElement.Escape(item.Name) + """"
            strXML = strXML + " InternalName = """ + System.Security.SecurityElement.Escape(item.InternalName) + """"
            strXML = strXML + "></Function>"
        Next
      strXML = strXML + "</SolenoidFunction>"
      'Convert the string in a resultBuffer
      Dim dataRb As ResultBuffer = GetBufferFromString(strXML, "HyDraw_SolenoidInfo")
      doc = Nothing
      'Open the transaction
      Dim acDocX As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
      Dim acTransX As Transaction = acDocX.TransactionManager.StartTransaction

      ' AddToExtDictionary runs inside this transaction, and any exception here aborts it so
      ' nothing is written.
      Using acTransX
         Try
            'Lock the Document
            Dim oDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = acDocX.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, _
                                                                                                    Nothing, Nothing, False)
            'save the result buffer to a Dictionary
            AddToExtDictionary(acTransX, acDocX.Database.NamedObjectsDictionaryId, "HyDraw_SolenoidInfo", dataRb)

            oDocLock.Dispose()
            acTransX.Commit()
         Catch ex As Exception
            acTransX.Abort()
         End Try
      End Using
   End Sub

   'Add the xrecord object to the Dictionary.
   Private Sub AddToExtDictionary(ByVal acTrans As Transaction, ByVal NamedObjDictId As ObjectId, ByVal AppXDataName As String, ByVal DataToStore As ResultBuffer)
      ' Opens the target object for read and upgrades only for the moments it must be written,
      ' downgrading again so later reads in the same transaction still work.
      Try
         'Open the NamedObjectDictionary
         Dim dbObj As DBObject = acTrans.GetObject(NamedObjDictId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
         'then create or open its extension dictionary.
         If dbObj.ExtensionDictionary.IsNull = True Then
            dbObj.UpgradeOpen()
            dbObj.CreateExtensionDictionary()
            dbObj.DowngradeOpen()
         End If
         'Get the extension dictionary
         Dim dbObjAcadExt As DBDictionary
         dbObjAcadExt = CType(acTrans.GetObject(dbObj.ExtensionDictionary, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead),
         DBDictionary)

         Dim xRec As Xrecord
         'Check if the xrecord exist
         Try
            'update
            ' Extract the object ID from the dictionary
            Dim XRecordID As ObjectId
            ' GetAt throws when the key is absent, so the Catch below is the path that creates the
            ' record on first save.
            XRecordID = dbObjAcadExt.GetAt(AppXDataName)
            ' Open it, updating the Xrecord properties
            xRec = DirectCast(acTrans.GetObject(XRecordID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Xrecord)
            xRec.UpgradeOpen()
            xRec.Data = DataToStore
            xRec.DowngradeOpen()

         Catch
            'Create the new xrecord
            xRec = New Xrecord
            'Set the Resultbuffer of Data
            xRec.Data = DataToStore
            'add the Xrecord to the ExtensionDictionary 
            dbObjAcadExt.UpgradeOpen()
            dbObjAcadExt.SetAt(AppXDataName, xRec)
            dbObjAcadExt.DowngradeOpen()
            'Add the new xrecord in the transaction manager.
            acTrans.AddNewlyCreatedDBObject(xRec, True)
         End Try
      Catch
         'Error: passed on, so the caller aborts instead of committing
         Throw
      End Try
   End Sub

   'Convert string in a result buffer
   Friend Shared Function GetBufferFromString(ByVal Str As [String], ByVal AppName As [String]) As ResultBuffer
      ' The buffer starts with the application name and then holds the ASCII bytes in binary
      ' chunks of at most 127 bytes; characters outside ASCII are encoded as "?".
      Dim strBuf As New ResultBuffer
      strBuf.Add(New TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataRegAppName, AppName))
      Dim ascenc As New System.Text.ASCIIEncoding
      Dim rbByteArray() As Byte
      Dim retArray(126) As Byte
      Dim retIndex As Integer = 0
      rbByteArray = ascenc.GetBytes(Str)
      ' The bound is rounded to Integer; for 300 bytes it is 299/127 ≈ 2.35, giving passes 0 to 2:
      ' two full chunks (retIndex 0 and 127), then the Else branch stores the last 46 bytes from
      ' index 254. An empty string adds no chunk.
      For i As Integer = 0 To (rbByteArray.Length - 1) / 127
         If retIndex < rbByteArray.Length - 127 Then
            System.Array.Copy(rbByteArray, retIndex, retArray, 0, 127)
            strBuf.Add(New TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataBinaryChunk, retArray))
            retIndex = retIndex + 127
         Else
            ' The remainder is at most 127 bytes here because the If branch runs while more than
            ' 127 bytes remain.
            If retIndex < rbByteArray.Length Then
               Dim remainArrayLength As Integer = rbByteArray.Length - retIndex
               ReDim retArray(remainArrayLength - 1)
               System.Array.Copy(rbByteArray, retIndex, retArray, 0, remainArrayLength)
               strBuf.Add(New TypedValue(Autodesk.AutoCAD.DatabaseServices.DxfCode.ExtendedDataBinaryChunk, retArray))
               retIndex = retIndex + 127
            End If
         End If
      Next
      Return strBuf
   End Function

   ''' <summary>
   ''' Returns Nothing when the record is missing, because GetAt throws and the exception is
   ''' swallowed.
   ''' </summary>
   Private Function ReadDictionary(ByVal acTrans As Transaction, ByVal DictionaryIn As DBDictionary, _
                                   ByVal XRecordName As String) As ResultBuffer
      Dim myResBuffer As ResultBuffer = Nothing
      Try
         'Open DictionaryIn
         Dim AcadXrecord As Xrecord = CType(DictionaryIn.GetAt(XRecordName).GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Xrecord)
         myResBuffer = AcadXrecord.Data

      Catch ex As Exception
         'This XRecord or DBDictionary does not exists
      End Try
      Return myResBuffer
   End Function

   ''' <summary>
   ''' Reads the stored XML back from the extension dictionary of the named objects dictionary and
   ''' adds any function not already in the working copy.
   ''' </summary>
   Private Sub ReadMasterFunctions()

      Dim strlData As String = String.Empty
      Dim rbData As ResultBuffer = Nothing
      Dim acDocX As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
      Dim acTransX As Transaction = acDocX.TransactionManager.StartTransaction
      Using acTransX
         Try
            'Open the NamedObjectsDictionary 
            Dim dbObjAcad As DBDictionary = CType(acDocX.Database.NamedObjectsDictionaryId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), DBDictionary)
            'Check if an ExtensionDictionary exists. 
            Dim extDictID As ObjectId = dbObjAcad.ExtensionDictionary
            ' A drawing that has never been saved to has no extension dictionary, leaving rbData
            ' as Nothing and the list limited to the constructor's functions.
            If (extDictID.IsNull = False) Then
               ' we can open it for read.
               Dim AcadExtDictionary As DBDictionary = CType(extDictID.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), DBDictionary)
               rbData = ReadDictionary(acTransX, AcadExtDictionary, "HyDraw_SolenoidInfo")
            End If
            acTransX.Commit()
         Catch ex As Exception
            acTransX.Abort()
            rbData = Nothing
         End Try
      End Using

      ' Empty when nothing was stored, which skips all parsing below.
      strlData = GetStrFromBuffer(rbData)
      If strlData <> String.Empty Then
         'Create the xml document containing the Data informations
         Dim objXmlDoc As New System.Xml.XmlDocument

         ' Malformed XML is ignored; the document then has no child nodes and the loop below does
         ' not run.
         Try
            objXmlDoc.LoadXml(strlData)
         Catch ex As Exception

         End Try

         'Read informations
         If objXmlDoc.ChildNodes.Count > 0 Then
            ' Walks the children of the root element; attributes are read by position, in the
            ' order WriteMasterFunction writes them.
            For i As Integer = 0 To objXmlDoc.ChildNodes.Item(0).ChildNodes.Count - 1
               Dim dispName As String = objXmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(0).InnerText
               Dim internalName As String = objXmlDoc.ChildNodes.Item(0).ChildNodes.Item(i).Attributes(1).InnerText

               Dim soleFunc As New BelneTia.SolenoidInfo.SolenoidFunction(dispName)
               soleFunc.InternalName = internalName
               ' Contains checks collection keys, so a stored function is skipped when either its
               ' internal name or its space-stripped display name is already a key; functions
               ' passed to the constructor take precedence over stored ones.
               If Not mvarMasterFunctions.Contains(soleFunc.InternalName) And Not mvarMasterFunctions.Contains(soleFunc.Name.Replace(" ", String.Empty)) Then
                  mvarMasterFunctions.Add(soleFunc, soleFunc.InternalName)
               End If
            Next
         End If
      End If
   End Sub

   Private Function ByteArrayToStr(ByVal dBytes As Byte()) As String
      Dim ascenc As New System.Text.ASCIIEncoding
      Dim s As [String] = ascenc.GetString(dBytes)
      Return s
   End Function

   ''' <summary>
   ''' Joins the data of every binary chunk (group code 1004) in order and decodes the result as
   ''' ASCII; for chunks of 127, 127 and 46 bytes the array grows to 127, 254 and then 300 bytes.
   ''' </summary>
   Private Function GetStrFromBuffer(ByVal myResBuffer As ResultBuffer) As String
      Dim retStr As String = String.Empty
      If myResBuffer Is Nothing Then
         Return retStr
      End If

      Dim tvs As Byte()

      Dim curPos As Integer
      Dim uBound As Integer
      Dim resArray() As Byte
      Dim indexCount As Integer = 1
      Dim tv As TypedValue
      For Each tv In myResBuffer
         Try
            If tv.TypeCode = 1004 Then
               tvs = DirectCast(tv.Value, Byte())
               If indexCount = 1 Then
                  curPos = 0
                  indexCount = 2
               Else
                  curPos = resArray.Length
                  indexCount = indexCount + 1
               End If

               uBound = curPos + tvs.Length - 1
               ReDim Preserve resArray(uBound)
               tvs.CopyTo(resArray, curPos)
            End If
         Catch ex As Exception
         End Try
      Next tv
      ' Still Nothing when the buffer held no binary chunk, in which case an empty string is
      ' returned.
      If Not IsNothing(resArray) Then
         retStr = ByteArrayToStr(resArray)
      End If
      Return retStr
   End Function

   Private Sub LbFunctions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LbFunctions.SelectedIndexChanged
      If LbFunctions.SelectedItems.Count > 0 Then
         ' The Tag keeps the selected item's displayed text so TextChanged can tell whether the
         ' user has actually edited it.
         TxtfuncName.Tag = LbFunctions.Text
         TxtfuncName.Text = CStr(TxtfuncName.Tag)
      Else
         TxtfuncName.Text = String.Empty
         TxtfuncName.Tag = String.Empty
      End If
   End Sub

   Private Sub ButtModifyFunc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtModifyFunc.Click
      ' The internal name is the collection key and is not changed by a rename, so later lookups
      ' keep working.
      Dim name As String = LbFunctions.SelectedItem.internalName
      mvarMasterFunctions.Item(name).name = TxtfuncName.Text.Trim
      Dim curIndex As Integer = LbFunctions.SelectedIndex
      ' Removing and reinserting the same object makes the list box redraw its new text at the
      ' same position.
      LbFunctions.Items.RemoveAt(curIndex)
      LbFunctions.Items.Insert(curIndex, mvarMasterFunctions.Item(name))
      ' Clearing the box fires TextChanged, which disables Update until the user types again.
      TxtfuncName.Text = String.Empty
   End Sub

   Public Sub New(ByVal MasterFuntionList As Collection)
      InitializeComponent()
      ' Copies each function, with its name, internal name and symbols, into new objects, so
      ' renames in the dialog never change the caller's objects.
      mvarMasterFunctions = New Collection
      Dim maxIndex As Integer = MasterFuntionList.Count
      For index As Integer = 1 To maxIndex
         Dim newFunction As BelneTia.SolenoidInfo.SolenoidFunction = New BelneTia.SolenoidInfo.SolenoidFunction("")
         newFunction.Name = MasterFuntionList(index).Name
         newFunction.InternalName = MasterFuntionList(index).InternalName
         For Each ent As Entity In MasterFuntionList(index).Symbols
            newFunction.AddSymbol(ent)
         Next
         ' Keying by internal name means a duplicate internal name in the input makes Add throw.
         mvarMasterFunctions.Add(newFunction, newFunction.InternalName)
      Next
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
    End Sub

   Private Sub TxtfuncName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtfuncName.TextChanged
      ' Update is enabled only with a selection and non-blank trimmed text that differs from the
      ' original name kept in the Tag.
      If LbFunctions.SelectedItem IsNot Nothing Then
         If TxtfuncName.Text.Trim <> String.Empty Then
            If TxtfuncName.Tag <> TxtfuncName.Text.Trim Then
               ButtModifyFunc.Enabled = True
            Else
               ButtModifyFunc.Enabled = False
            End If
         Else
            ButtModifyFunc.Enabled = False
         End If
      Else
         ButtModifyFunc.Enabled = False
      End If
   End Sub

   ''' <summary>
   ''' Runs once after the form is first displayed, when the list has already been filled during
   ''' Load.
   ''' </summary>
   Private Sub UpdateFunctions_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
      HyDrawCAD2024_Utility.CUtility.GetFormLocationAsPerScreen(Me)
   End Sub
End Class
