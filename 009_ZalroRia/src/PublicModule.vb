Imports System.Drawing
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Holds shared helpers for a symbol library manager, most of which read the module-level list
''' oLibList, so that list must be filled before any name lookup or tree build runs. Name lookups
''' compare names ignoring case, stop at the first match, and return an empty value or Nothing when
''' no name matches. PopulateDefaultTreeView resolves a library name to its data file through
''' GetDatabaseNamebyLibraryName, then builds a menu tree from that file's rows. The other routines
''' stand alone. One erases text on two layers of the active drawing in a single transaction, two
''' check names, and two scan a bitmap for the edge of its non-white content.
''' </summary>
Public Module PublicModule
#Region "Declare reference AutoCAD window"
    Public VisIWin32Window As System.Windows.Forms.NativeWindow
    Public Const GWL_STYLE As Short = -16
    Public Const WS_CHILD As Integer = &H40000000
    Public Const WS_VISIBLE As Integer = &H10000000
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
#End Region
#Region "Declare CAD2008 related object variables."
    ''' <summary>
    ''' Library list shared by every lookup below. Its entries are read with indexes 1 through
    ''' getCount(), and if the list is Nothing each lookup fails with a NullReferenceException.
    ''' </summary>
    Public oLibList As CLibraryList
    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Public Const SW_SHOWNORMAL As Integer = 1
    Public Const IsDWGVersion As Boolean = True
#End Region
    ''' <summary>
    ''' Wraps the text in single quotes, so abc becomes 'abc', and passes the text inside through
    ''' unchanged.
    ''' </summary>
    Function AddQuotes(ByVal oStr As String) As String
        Return "'" & oStr & "'"
    End Function
    ''' <summary>
    ''' Builds the menu tree for the named library in two passes over the menu rows: roots first,
    ''' then every child attached to its parent through a table keyed by node ID. The tree is
    ''' cleared first, so a name with no data file or a Nothing menu table leaves it empty.
    ''' </summary>
    Sub PopulateDefaultTreeView(oTreeView As TreeView, SelectedLibraryName As String)
        oTreeView.Nodes.Clear()
#Region "Define function variables."
        Dim strXmlFilePath As String
        Dim strDataBaseFilePath, strLibraryName, strNodeID, strParentNodeID As String
#End Region
#Region "Declare tree view variables."
        Dim hash As New Hashtable        ' Holds a ref to each tree node, keyed by ID
        ' Root IDs are kept in the order Select returned them, and the tree receives them in that
        ' order at the end. Collection indexes start at 1.
        Dim lst As New Collection        ' The nodes with a ParentID of 0
        Dim oTreeNode, oParentTreeNode As TreeNode
#End Region
        strDataBaseFilePath = ""
        strLibraryName = ""
        Call GetDatabaseNamebyLibraryName(SelectedLibraryName, strLibraryName, strDataBaseFilePath)
        ' The path found for the library lies under the symbol library folder and is read as the
        ' XML data file, and the build stops unless a file exists there.
        strXmlFilePath = New HyDrawCAD2024_Utility.CUtility().SymbolLibraryPath & strDataBaseFilePath
        If Not IO.File.Exists(strXmlFilePath) Then
            Exit Sub
        End If
#Region "Query MenuTable records from XML file to datatable."
        ' The menu table is taken before the data object is disposed and is still used after
        ' disposal.
        Dim SymbolLibraryData As New TalvaBex.SymbolLibraryData(strXmlFilePath)
        Dim dtblMenu As System.Data.DataTable = SymbolLibraryData.GetMenuData()
        If SymbolLibraryData IsNot Nothing Then
            SymbolLibraryData.Dispose()
            SymbolLibraryData = Nothing
        End If
#End Region
        ' Only rows whose ParentID is exactly 0 become roots. Rows with a negative ParentID match
        ' neither this filter nor the second one, so they never appear.
        Dim strCriteria As String = "ParentID=0"
        If dtblMenu Is Nothing Then
            Exit Sub
        End If
        Dim rowSelected As System.Data.DataRow() = dtblMenu.Select(strCriteria)
#Region "Add root nodes to treeview."
        If rowSelected.GetUpperBound(0) >= 0 Then
            For i = 0 To rowSelected.GetUpperBound(0)
                ' CInt then CStr gives NodeID and ParentID one key form, so a child's parent ID
                ' finds the same hash entry as that parent's own ID. For example, a stored 7
                ' becomes the key "7".
                strNodeID = CStr(CInt(rowSelected(i).Item("NodeID")))
                oTreeNode = New TreeNode(CStr(rowSelected(i).Item("NodeName")))
                oTreeNode.Tag = strNodeID
                hash(strNodeID) = oTreeNode
                lst.Add(strNodeID)
            Next
        End If
#End Region
        ' A child row may come before its parent's row. A missing parent gets a placeholder node
        ' captioned Temp, and when the parent's own row arrives later, that node is reused and its
        ' caption and tag are overwritten. For example, row 5 with parent 9 before row 9 with
        ' parent 1: node 9 is made as Temp holding 5, then renamed and attached under 1.
        strCriteria = "ParentID > 0"
        rowSelected = dtblMenu.Select(strCriteria)
#Region "Add child nodes to the first level nodes on treeview."
        If rowSelected.GetUpperBound(0) >= 0 Then
            For i = 0 To rowSelected.GetUpperBound(0)
                strNodeID = CStr(CInt(rowSelected(i).Item("NodeID")))
                oTreeNode = hash(strNodeID)
                If oTreeNode Is Nothing Then
                    oTreeNode = New TreeNode(CStr(rowSelected(i).Item("NodeName")))
                    oTreeNode.Tag = strNodeID
                    hash(strNodeID) = oTreeNode
                Else
                    oTreeNode.Text = CStr(rowSelected(i).Item("NodeName"))
                    oTreeNode.Tag = strNodeID
                End If
                strParentNodeID = CStr(CInt(rowSelected(i).Item("ParentID")))
                oParentTreeNode = hash(strParentNodeID)
                ' A placeholder whose own row never appears is never attached to the tree, so its
                ' children are not shown.
                If oParentTreeNode Is Nothing Then
                    oParentTreeNode = New TreeNode("Temp")
                    oParentTreeNode.Tag = strParentNodeID
                    hash(strParentNodeID) = oParentTreeNode
                End If
                oParentTreeNode.Nodes.Add(oTreeNode)
            Next
        End If
        ' Only roots are added to the view. Deeper nodes are reached through their parents' Nodes
        ' collections built above.
        For j = 1 To lst.Count
            oTreeView.Nodes.Add(hash(lst(j)))
        Next
#End Region
    End Sub
    ''' <summary>
    ''' Erases every single-line text entity in model space of the active drawing whose layer is
    ''' ISO_TEX_DES_EU or ISO_TEX_DES_US. All of it happens in one transaction, so the drawing
    ''' changes only if the whole scan completes.
    ''' </summary>
    Public Sub RemoveTextINLayerEUAndUS()
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim myTrans As Transaction = acCurDb.TransactionManager.StartTransaction
        ' Locks the active document so model space can be opened for write. Both the lock and the
        ' transaction are disposed in Finally on every path.
        Dim acLckDoc As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)

        Try
            Dim myBT As BlockTable = myTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)
            Dim myBTR As BlockTableRecord = myTrans.GetObject(myBT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim myEnt As Entity
            For Each myObjID As ObjectId In myBTR
                myEnt = myTrans.GetObject(myObjID, OpenMode.ForRead)
                If TypeOf (myEnt) Is DBText Then
                    Dim myText As DBText = myEnt
                    ' Only a text on one of the two layers is upgraded to write, so a kept text on
                    ' a locked layer does not abort the scan.
                    If myText.Layer = "ISO_TEX_DES_EU" Or myText.Layer = "ISO_TEX_DES_US" Then
                        myText.UpgradeOpen()
                        myText.Erase()
                    End If
                End If
            Next

            ' Commit happens once, after the loop. Any exception before it aborts the transaction,
            ' so no text is erased and the caller gets no error.
            myTrans.Commit()
        Catch ex As System.Exception
            myTrans.Abort()
        Finally
            acLckDoc.Dispose()
            myTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Accepts names made only of ASCII letters, digits and spaces after trimming. The check
    ''' ignores case because the text is upper-cased with en-US rules first. For example, "My Lib 2"
    ''' passes, while "Lib_2" and an all-space name fail. A Nothing argument throws at Trim.
    ''' </summary>
    Function IsLibraryNameValid(ByVal LibraryName As String) As Boolean
#Region "Declare function variables."
        Dim GoodChars As String
        Dim oStr As String
        Dim i As Integer
#End Region
        GoodChars = "ABCDEFGHIJKLMNOPQRSTUVWXYZ 0123456789"
        oStr = LibraryName.Trim()
        oStr = oStr.ToUpper(New System.Globalization.CultureInfo("en-US"))
        If oStr = "" Then
            IsLibraryNameValid = False
            Exit Function
        Else
            For i = 0 To oStr.Length - 1
                If GoodChars.IndexOf(oStr.Chars(i)) < 0 Then
                    IsLibraryNameValid = False
                    Exit Function
                End If
            Next
        End If
        IsLibraryNameValid = True
    End Function
    ''' <summary>
    ''' Finds the first library whose name matches ignoring case and returns its database name. The
    ''' ByRef arguments receive the stored library name, with its own casing, and the database path.
    ''' With no match all three are empty strings, and the outputs are overwritten either way.
    ''' </summary>
    Function GetDatabaseNamebyLibraryName(ByVal LibraryName As String, ByRef DataLibrary As String,
                                          ByRef DatabasePath As String) As String
        GetDatabaseNamebyLibraryName = ""
#Region "Declare function variables."
        Dim i As Integer
        Dim strDBName As String = ""
        Dim strLibraryName As String = ""
        Dim strDatabasePath As String = ""
#End Region
#Region "Get database name base on the specified library name."
        For i = 1 To oLibList.getCount()
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(i)) Then
                strDBName = oLibList.GetDataBaseName(i)
                strLibraryName = oLibList.GetLibraryName(i)
                strDatabasePath = oLibList.GetDataBasePath(i)
                Exit For
            End If
        Next
#End Region
        GetDatabaseNamebyLibraryName = strDBName
        DataLibrary = strLibraryName
        DatabasePath = strDatabasePath
    End Function
    ''' <summary>
    ''' Returns the database path of the first name that matches ignoring case, or String.Empty when
    ''' none matches.
    ''' </summary>
    Public Function GetDataBasePathByLibraryName(ByVal strLibraryName As String) As String
        Dim i As Integer
        For i = 1 To oLibList.getCount()
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(i)) Then
                GetDataBasePathByLibraryName = oLibList.GetDataBasePath(i)
                Exit Function
            End If
        Next
        GetDataBasePathByLibraryName = String.Empty
    End Function
    ''' <summary>
    ''' Same search as above, returning the symbol library path instead.
    ''' </summary>
    Public Function GetSymbolLibraryPathByLibraryName(ByVal strLibraryName As String) As String
        Dim i As Integer
        For i = 1 To oLibList.getCount()
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(i)) Then
                GetSymbolLibraryPathByLibraryName = oLibList.GetSymbolLibraryPath(i)
                Exit Function
            End If
        Next
        GetSymbolLibraryPathByLibraryName = String.Empty
    End Function
    ''' <summary>
    ''' Returns the name as stored in the list, so input in any casing comes back in the library's
    ''' own spelling.
    ''' </summary>
    Public Function GetDataLibraryByLibraryName(ByVal strLibraryName As String) As String
        Dim i As Integer
        For i = 1 To oLibList.getCount()
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(i)) Then
                GetDataLibraryByLibraryName = oLibList.GetLibraryName(i)
                Exit Function
            End If
        Next
        GetDataLibraryByLibraryName = String.Empty
    End Function
    ''' <summary>
    ''' Unlike the other lookups, no match yields Nothing rather than String.Empty.
    ''' </summary>
    Public Function GetLibraryIDByLibraryName(ByVal strLibraryName As String) As String
        Dim i As Integer
        For i = 1 To oLibList.getCount()
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(i)) Then
                GetLibraryIDByLibraryName = oLibList.GetLibraryID(i)
                Exit Function
            End If
        Next
        GetLibraryIDByLibraryName = Nothing
    End Function
    ''' <summary>
    ''' Builds a Jet OLE DB connection string with the path inserted exactly as given.
    ''' </summary>
    Function GetAccessConnectionStringOleDb(ByVal LibraryPath As String) As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & LibraryPath & ";"
    End Function
    ''' <summary>
    ''' Scans the bitmap from the edge chosen by iPixelType, one full row or column at a time. It
    ''' returns a crop bound one pixel outside the first row or column that holds a non-white pixel,
    ''' kept within the image. Top and left give the index just before the content, and bottom and
    ''' right the index just after it, so those two work as exclusive ends. For a 100-pixel-high
    ''' image with content in rows 10 to 89, top gives 9 and bottom gives 90. If the content touches
    ''' row 99, bottom gives 100.
    ''' </summary>
    Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
#Region "Declare function variables."
        Dim i, j As Integer
        Dim currentColor As System.Drawing.Color
#End Region
        Select Case iPixelType
            Case PixelType.FromTop_Y_Change
                For j = 0 To objBmp.Height - 1
                    For i = 0 To objBmp.Width - 1
                        currentColor = objBmp.GetPixel(i, j)
                        ' A pixel counts as white only if R, G and B are all 255. Hex drops
                        ' leading zeros, so the joined text can be six F characters only when each
                        ' part is FF. Alpha is ignored.
                        If Hex(currentColor.R) & Hex(currentColor.G) & Hex(currentColor.B) <> "FFFFFF" Then
                            If j = 0 Then
                                GetNonWhitePixel = j
                            Else
                                GetNonWhitePixel = j - 1
                            End If
                            Exit Function
                        End If
                    Next ' i
                Next ' j
            Case PixelType.FromLeft_X_Change
                For i = 0 To objBmp.Width - 1
                    For j = 0 To objBmp.Height - 1
                        currentColor = objBmp.GetPixel(i, j)
                        If Hex(currentColor.R) & Hex(currentColor.G) & Hex(currentColor.B) <> "FFFFFF" Then
                            If i = 0 Then
                                GetNonWhitePixel = i
                            Else
                                GetNonWhitePixel = i - 1
                            End If
                            Exit Function
                        End If
                    Next
                Next
            Case PixelType.FromBottom_Y_Change
                For j = objBmp.Height - 1 To 0 Step -1
                    For i = 0 To objBmp.Width - 1
                        currentColor = objBmp.GetPixel(i, j)
                        If Hex(currentColor.R) & Hex(currentColor.G) & Hex(currentColor.B) <> "FFFFFF" Then
                            If j = objBmp.Height - 1 Then
                                GetNonWhitePixel = objBmp.Height
                            Else
                                GetNonWhitePixel = j + 1
                            End If
                            Exit Function
                        End If
                    Next ' i
                Next ' j
            Case PixelType.FromRight_X_Change
                For i = objBmp.Width - 1 To 0 Step -1
                    For j = 0 To objBmp.Height - 1
                        currentColor = objBmp.GetPixel(i, j)
                        If Hex(currentColor.R) & Hex(currentColor.G) & Hex(currentColor.B) <> "FFFFFF" Then
                            If i = objBmp.Width - 1 Then
                                GetNonWhitePixel = objBmp.Width
                            Else
                                GetNonWhitePixel = i + 1
                            End If
                            Exit Function
                        End If
                    Next ' j
                Next ' i
        End Select
        ' A fully white bitmap, or an iPixelType that matches no case, returns 0 for every edge.
        GetNonWhitePixel = 0
    End Function
    ''' <summary>
    ''' Runs the same scan as GetNonWhitePixel but returns the index of the first non-white row or
    ''' column itself, with no one-pixel margin. For content in rows 10 to 89, top gives 10 and
    ''' bottom gives 89.
    ''' </summary>
    Function GetNonWhitePixelold(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
#Region "Declare function variables."
        Dim i, j As Integer
        Dim currentColor As System.Drawing.Color
#End Region
        Select Case iPixelType
            Case PixelType.FromTop_Y_Change
                For j = 0 To objBmp.Height - 1
                    For i = 0 To objBmp.Width - 1
                        currentColor = objBmp.GetPixel(i, j)
                        If Hex(currentColor.R) & Hex(currentColor.G) & Hex(currentColor.B) <> "FFFFFF" Then
                            GetNonWhitePixelold = j
                            Exit Function
                        End If
                    Next ' i
                Next ' j
            Case PixelType.FromLeft_X_Change
                For i = 0 To objBmp.Width - 1
                    For j = 0 To objBmp.Height - 1
                        currentColor = objBmp.GetPixel(i, j)
                        If Hex(currentColor.R) & Hex(currentColor.G) & Hex(currentColor.B) <> "FFFFFF" Then
                            GetNonWhitePixelold = i
                            Exit Function
                        End If
                    Next
                Next
            Case PixelType.FromBottom_Y_Change
                For j = objBmp.Height - 1 To 0 Step -1
                    For i = 0 To objBmp.Width - 1
                        currentColor = objBmp.GetPixel(i, j)
                        If Hex(currentColor.R) & Hex(currentColor.G) & Hex(currentColor.B) <> "FFFFFF" Then
                            GetNonWhitePixelold = j
                            Exit Function
                        End If
                    Next ' i
                Next ' j
            Case PixelType.FromRight_X_Change
                For i = objBmp.Width - 1 To 0 Step -1
                    For j = 0 To objBmp.Height - 1
                        currentColor = objBmp.GetPixel(i, j)
                        If Hex(currentColor.R) & Hex(currentColor.G) & Hex(currentColor.B) <> "FFFFFF" Then
                            GetNonWhitePixelold = i
                            Exit Function
                        End If
                    Next ' j
                Next ' i
        End Select
        GetNonWhitePixelold = 0
    End Function
    Function IsValidCharaterForFolderName(ByVal kChar As Char) As Boolean
        ' Function purpose:  To check if the inputed character is valid for Windows folder name.
        ' Function arguments:  ------------------------------------------------------------------
        '   character      - the inputed character to be checked.
        ' Results returned:  The boolean value for checking the validity of the inputed character.
#Region "Determine if the inputed character is valid."
        ' Returns False only when the character is none of these: a letter or digit (non-ASCII
        ' ones included), whitespace, one of - . _ & ( ) [ ] { }, or character code 8. For
        ' example, \ and : return False, while é and a tab return True.
        If (Not Char.IsLetterOrDigit(kChar)) And (Not Char.IsWhiteSpace(kChar)) AndAlso
            (Not kChar = "-"c) And (Not kChar = "."c) And (Not kChar = "_"c) And
            (Not kChar = ChrW(8)) And (Not kChar = "&"c) And
            (Not kChar = "("c) And (Not kChar = ")"c) And (Not kChar = "["c) And
            (Not kChar = "]"c) And (Not kChar = "{"c) And (Not kChar = "}"c) Then
            Return False
        End If
#End Region
        Return True
    End Function
End Module
