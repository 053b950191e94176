Imports System.Windows.Forms
Imports System.Drawing
Imports HyDrawCAD.CImage
Imports System.Globalization
Imports TalvaBex
Imports Autodesk.AutoCAD.Windows

Module PublicModule
#Region "Imports"
    ''' <summary>
    ''' The three user32 declarations take window handles and style values as 32-bit Integers;
    ''' SetParent makes one window the child of another, SetWindowLong replaces a window attribute
    ''' chosen by index, and ShowWindow changes how a window is shown.
    ''' </summary>
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
#End Region

#Region "Variable Declaration"
    ''' <summary>
    ''' GWL_STYLE is the SetWindowLong index for the window style; WS_CHILD Or WS_VISIBLE gives
    ''' &amp;H50000000, a visible child-window style; SW_SHOWNORMAL is the ShowWindow command for
    ''' normal display.
    ''' </summary>
    Public Const GWL_STYLE As Short = -16
    Public Const WS_CHILD As Integer = &H40000000
    Public Const WS_VISIBLE As Integer = &H10000000
    Public Const SW_SHOWNORMAL As Integer = 1

    Public VisIWin32Window As NativeWindow
    ''' <summary>
    ''' Shared registry of libraries that every name lookup below searches; it must be assigned
    ''' before any lookup runs, or the first getCount call throws a NullReferenceException.
    ''' </summary>
    Public oLibList As CLibraryList

    Public Const IsDWGVersion As Boolean = True
#End Region

#Region "Database Operation Public Function"    
    ''' <summary>
    ''' Wraps a value in single quotes for use as a literal in a query string, e.g. Pipe becomes
    ''' 'Pipe'.
    ''' </summary>
    Public Function AddQuotes(ByVal oStr As String) As String
        Return ("'" & oStr & "'")
    End Function

    ''' <summary>
    ''' Fills the tree from the menu table of the named library's symbol database; rows with
    ''' ParentID = 0 become top-level nodes, rows with ParentID &gt; 0 are attached under their
    ''' parent, and any other ParentID is ignored.
    ''' </summary>
    Public Sub PopulateDefaultTreeView(ByVal oTreeView As System.Windows.Forms.TreeView, ByVal SelectedLibraryName As String)
        Dim oRS As DataTable

        Dim sqlExpression As String

        Dim nodItem As TreeNode
        Dim nod As TreeNode
        Dim oHash As New Hashtable
        Dim oCol As New Collection

        Dim NodeID As String
        Dim ParentID As String

        Dim oStr As String
        Dim LibraryName As String = String.Empty
        Dim DataBasePath As String = String.Empty
        Dim SymbolLibraryPath As String

        ' The tree is cleared first, so an unknown library or a missing database file leaves it
        ' empty rather than showing the previous library.
        oTreeView.Nodes.Clear()

        ' The path comes back through the ByRef argument; an unknown name gives an empty path,
        ' which File.Exists rejects, so the sub returns quietly.
        GetDatabaseNamebyLibraryName(SelectedLibraryName, LibraryName, DataBasePath)
        SymbolLibraryPath = New HyDrawCAD2024_Utility.CUtility().SymbolLibraryPath & DataBasePath
        If Not IO.File.Exists(SymbolLibraryPath) Then
            oStr = SelectedLibraryName
            Exit Sub
        End If

        Dim oDataObj As New SymbolLibraryData(SymbolLibraryPath)
        ' The table is fetched before the data object is disposed, and the rest of the sub works
        ' only on that table.
        oRS = oDataObj.GetMenuData()
        If oDataObj IsNot Nothing Then
            oDataObj.Dispose()
            oDataObj = Nothing
        End If
        sqlExpression = "ParentID=0"
        If oRS IsNot Nothing Then
            Dim oSelectArray() = oRS.Select(sqlExpression)

            If oSelectArray.GetUpperBound(0) >= 0 Then
                For i As Integer = 0 To oSelectArray.GetUpperBound(0)
                    ' IDs go through CInt then CStr so NodeID and ParentID values become the same
                    ' key text, e.g. a stored 7 always becomes "7", and lookups in the hashtable
                    ' match.
                    NodeID = CStr(CInt(oSelectArray(i).Item("NodeID")))
                    nod = New TreeNode(CStr(oSelectArray(i).Item("NodeName")))
                    nod.Tag = NodeID
                    oHash.Item(NodeID) = nod
                    ' The collection records root IDs in query order; the hashtable has no order,
                    ' so the roots are added to the tree from this collection.
                    oCol.Add(NodeID)
                Next
            End If

            sqlExpression = "ParentID > 0"
            Dim oSelectArray1() = oRS.Select(sqlExpression)

            If oSelectArray1.GetUpperBound(0) >= 0 Then
                For i As Integer = 0 To oSelectArray1.GetUpperBound(0)
                    NodeID = CStr(CInt(oSelectArray1(i).Item("NodeID")))
                    ' Hashtable.Item returns Nothing for a missing key, which is how a node not
                    ' seen yet is detected.
                    nod = oHash.Item(NodeID)
                    If nod Is Nothing Then
                        nod = New TreeNode(CStr(oSelectArray1(i).Item("NodeName")))
                        nod.Tag = NodeID
                        oHash.Item(NodeID) = nod
                    Else
                        ' A node found here was created earlier as a "Temp" placeholder for a
                        ' parent, so it now takes its real name and keeps the children already
                        ' added to it.
                        nod.Text = CStr(oSelectArray1(i).Item("NodeName"))
                        nod.Tag = NodeID
                    End If
                    ParentID = CStr(CInt(oSelectArray1(i).Item("ParentID")))
                    nodItem = oHash.Item(ParentID)
                    ' When a child row comes before its parent row, a placeholder named "Temp"
                    ' stands in for the parent and is renamed when the parent's row arrives; if no
                    ' row ever names that ID, the placeholder and its subtree are never reached
                    ' from a root and do not appear in the tree.
                    If nodItem Is Nothing Then
                        nodItem = New TreeNode("Temp")
                        nodItem.Tag = ParentID
                        oHash.Item(ParentID) = nodItem
                    End If
                    nodItem.Nodes.Add(nod)
                Next
            End If
            ' Collection indexes start at 1. Roots were all created in the first pass, so children
            ' attached in the second pass are already under them.
            For i As Integer = 1 To oCol.Count
                oTreeView.Nodes.Add(oHash.Item(oCol.Item(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Accepts only A to Z, digits and spaces after trimming and upper-casing, e.g. " Pipe 2 "
    ''' passes as "PIPE 2" while "Pipe-2" fails; an empty or all-blank name fails.
    ''' </summary>
    Public Function IsLibraryNameValid(ByVal LibraryName As String) As Boolean
        Dim i As Integer
        Dim oStr As String
        Const BaseName As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ 0123456789"

        oStr = LibraryName.Trim
        ' A fixed culture makes the upper-casing independent of the user's regional settings;
        ' accented letters still fail, e.g. "é" becomes "É", which is not in the allowed set.
        oStr = oStr.ToUpper(New CultureInfo("en-US"))
        If oStr = "" Then
            Return False
        End If

        For i = 0 To oStr.Length - 1
            If 0 > BaseName.IndexOf(oStr.Chars(i)) Then
                Return False
            End If
        Next
        Return True

    End Function

    ''' <summary>
    ''' Searches the 1-based library list case-insensitively, and the first match wins; it returns
    ''' the database name and passes back the stored library name and database path through the
    ''' ByRef arguments, all three empty when nothing matches.
    ''' </summary>
    Public Function GetDatabaseNamebyLibraryName(ByVal LibraryName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String
#Region "Pre-declaration"
        Dim i As Integer
        Dim oStr As String = ""
        Dim findLibraryName As String = ""
        Dim findDatabaseName As String = ""
        Dim findDatabasePath As String = ""
#End Region
        For i = 1 To oLibList.getCount()
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(CShort(i))) Then
                findDatabaseName = oLibList.GetDataBaseName(CShort(i))
                findLibraryName = oLibList.GetLibraryName(CShort(i))
                findDatabasePath = oLibList.GetDataBasePath(CShort(i))
                Exit For
            End If
        Next
        oStr = findDatabaseName 'Set return string.
        DataLibrary = findLibraryName
        DatabasePath = findDatabasePath
        Return oStr
    End Function

    ''' <summary>
    ''' Like the lookups that follow, this compares names with UCase, walks the list from index 1
    ''' and returns String.Empty when no library matches.
    ''' </summary>
    Public Function GetDataBasePathByLibraryName(ByVal strLibraryName As String) As String
        Dim i As Integer
        Dim oStr As String
        For i = 1 To oLibList.getCount()
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(CShort(i))) Then
                oStr = oLibList.GetDataBasePath(CShort(i))
                Return oStr
            End If
        Next
        Return String.Empty
    End Function

    Public Function GetSymbolLibraryPathByLibraryName(ByVal strLibraryName As String) As String
        Dim i As Integer
        Dim oStr As String
        For i = 1 To oLibList.getCount()
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(CShort(i))) Then
                oStr = oLibList.GetSymbolLibraryPath(CShort(i))
                Return oStr
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the name as stored in the list, so a caller's "pipe" can come back as "PIPE" or
    ''' "Pipe".
    ''' </summary>
    Public Function GetDataLibraryByLibraryName(ByVal strLibraryName As String) As String
        Dim i As Integer
        Dim oStr As String
        For i = 1 To oLibList.getCount()
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(CShort(i))) Then
                oStr = oLibList.GetLibraryName(CShort(i))
                Return oStr
            End If
        Next
        Return String.Empty
    End Function

    Public Function GetLibraryIDByLibraryName(ByVal strLibraryName As String) As String
        Dim i As Integer
        Dim oStr As String
        For i = 1 To oLibList.getCount()
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(CShort(i))) Then
                oStr = oLibList.GetLibraryID(CShort(i))
                Return oStr
            End If
        Next
        ' Unlike the other lookups, a miss returns Nothing rather than String.Empty; a VB = ""
        ' test treats both alike, but Is Nothing does not.
        Return vbNullString
    End Function

    ''' <summary>
    ''' Builds a Jet 4.0 OLE DB connection string for an Access database file at the given path.
    ''' </summary>
    Public Function GetAccessConnectionStringOleDb(ByVal LibraryPath As String) As String
        Dim oStr As String
        oStr = ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & LibraryPath & ";")
        Return oStr
    End Function

#End Region

#Region "Piping Function"
    ''' <summary>
    ''' Finds the bounding edge of the drawing on a white background: 1 scans rows from the top, 2
    ''' columns from the left, 3 rows from the bottom and 4 columns from the right, stopping at the
    ''' first non-white pixel. Each result sits one pixel outside that pixel, clamped to the image
    ''' edge.
    ''' </summary>
    Public Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
        Dim kColor As Color
        Dim i, j As Integer


        Select Case iPixelType
            Case 1
                'Search Up
                For j = 0 To objBmp.Height - 1
                    For i = 0 To objBmp.Width - 1
                        kColor = objBmp.GetPixel(i, j)
                        ' Hex gives "FF" only for 255 and shorter text for values under 16, so the
                        ' joined text equals "FFFFFF" only for pure white; any other RGB counts as
                        ' drawing, and alpha is ignored.
                        If Hex(kColor.R) & Hex(kColor.G) & Hex(kColor.B) <> "FFFFFF" Then
                            If j = 0 Then
                                Return j
                            Else
                                ' E.g. if the first non-white row is 10, the result is 9, leaving
                                ' a one-row white margin; a hit in row 0 returns 0.
                                Return j - 1
                            End If
                            Exit For
                        End If
                    Next i
                Next

            Case 2
                'Search Left
                For i = 0 To objBmp.Width - 1
                    For j = 0 To objBmp.Height - 1
                        kColor = objBmp.GetPixel(i, j)
                        If Hex(kColor.R) & Hex(kColor.G) & Hex(kColor.B) <> "FFFFFF" Then
                            If i = 0 Then
                                Return i
                            Else
                                Return i - 1
                            End If
                            Exit For
                        End If
                    Next j
                Next

            Case 3
                'Search Down
                For j = objBmp.Height - 1 To 0 Step -1
                    For i = 0 To objBmp.Width - 1
                        kColor = objBmp.GetPixel(i, j)
                        If Hex(kColor.R) & Hex(kColor.G) & Hex(kColor.B) <> "FFFFFF" Then
                            If j = objBmp.Height - 1 Then
                                ' E.g. on a 100-pixel-high image, a last non-white row of 89
                                ' returns 90, and a hit in row 99 returns 100, which equals Height
                                ' rather than a valid row index.
                                Return objBmp.Height
                            Else
                                Return j + 1
                            End If
                            Exit For
                        End If
                    Next i
                Next

            Case 4
                'Search Right
                For i = objBmp.Width - 1 To 0 Step -1
                    For j = 0 To objBmp.Height - 1
                        kColor = objBmp.GetPixel(i, j)

                        If Hex(kColor.R) & Hex(kColor.G) & Hex(kColor.B) <> "FFFFFF" Then
                            If i = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return i + 1
                            End If

                            Exit For
                        End If
                    Next
                Next

            Case 5

        End Select
        ' Reached when the image is entirely white or the search type is anything other than 1 to
        ' 4, so 0 is also the result of an all-white image.
        Return 0
    End Function

    ''' <summary>
    ''' Same four scans, but each returns the index of the first non-white row or column itself,
    ''' with no one-pixel margin.
    ''' </summary>
    Public Function GetNonWhitePixelold(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer
        Dim kColor As Color
        Dim i, j As Integer


        Select Case iPixelType
            Case 1
                'Search Up
                For j = 0 To objBmp.Height - 1
                    For i = 0 To objBmp.Width - 1
                        kColor = objBmp.GetPixel(i, j)
                        If Hex(kColor.R) & Hex(kColor.G) & Hex(kColor.B) <> "FFFFFF" Then
                            Return j
                            Exit For
                        End If
                    Next
                Next

            Case 2
                'Search Left
                For i = 0 To objBmp.Width - 1
                    For j = 0 To objBmp.Height - 1
                        kColor = objBmp.GetPixel(i, j)
                        If Hex(kColor.R) & Hex(kColor.G) & Hex(kColor.B) <> "FFFFFF" Then
                            Return i
                            Exit For
                        End If
                    Next
                Next

            Case 3
                'Search Down
                For j = objBmp.Height - 1 To 0 Step -1
                    For i = 0 To objBmp.Width - 1
                        kColor = objBmp.GetPixel(i, j)
                        If Hex(kColor.R) & Hex(kColor.G) & Hex(kColor.B) <> "FFFFFF" Then
                            Return j
                            Exit For
                        End If
                    Next
                Next

            Case 4
                'Search Right
                For i = objBmp.Width - 1 To 0 Step -1
                    For j = 0 To objBmp.Height - 1
                        kColor = objBmp.GetPixel(i, j)
                        If Hex(kColor.R) & Hex(kColor.G) & Hex(kColor.B) <> "FFFFFF" Then
                            Return i
                            Exit For
                        End If
                    Next
                Next
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Accepts any Unicode letter or digit, any whitespace and the listed punctuation; backspace
    ''' (vbBack) is also accepted although it is not a printable name character.
    ''' </summary>
    Public Function IsValidCharaterForFolderName(ByVal kChar As Char) As Boolean
        If Char.IsLetterOrDigit(kChar) = True Then Return True
        If Char.IsWhiteSpace(kChar) = True Then Return True
        If kChar = "-"c Then Return True
        If kChar = "."c Then Return True
        If kChar = "_"c Then Return True
        If kChar = vbBack Then Return True
        If kChar = "&"c Then Return True
        If kChar = "("c Then Return True
        If kChar = ")"c Then Return True
        If kChar = "["c Then Return True
        If kChar = "]"c Then Return True
        If kChar = "{"c Then Return True
        If kChar = "}"c Then Return True
        Return False
    End Function
#End Region

End Module

    ''' <summary>
    ''' Adds a PaletteSetClosed event to a palette set by watching its state changes and deciding on
    ''' the next idle cycle whether a hide was a real close.
    ''' </summary>
    Public Class PaletteSetWithCloseEvent
        Inherits PaletteSet

        Sub New(ByVal showCommand As String)
            MyBase.New(showCommand)
            Init()
        End Sub

        Sub New(ByVal showCommand As String, ByVal oGuid As System.Guid)
            MyBase.New(showCommand, oGuid)
            Init()
        End Sub

#Region " PaletteSetClosed event-handling code "

        ''' <summary>
        ''' Both constructors call Init, and this flag keeps the StateChanged handler from being
        ''' attached twice.
        ''' </summary>
        Private initialized As Boolean = False
        Protected Sub Init()
            If initialized = False Then
                initialized = True
                AddHandler MyBase.StateChanged, AddressOf stateChangedHandler
            End If
        End Sub

        Public Event PaletteSetClosed(ByVal sender As Object, ByVal e As System.EventArgs)

        Private idleHandled As Boolean = False
        Private wasRolledUp As Boolean = False

        ''' <summary>
        ''' On Hide, the current roll-up state is recorded and the decision waits for the next idle
        ''' cycle; a Show arriving first cancels the wait, so a hide followed at once by a show
        ''' raises nothing.
        ''' </summary>
        Private Sub stateChangedHandler(ByVal sender As Object, ByVal e As PaletteSetStateEventArgs)
            If (idleHandled = False And e.NewState = StateEventIndex.Hide) Then
                idleHandled = True
                wasRolledUp = MyBase.RolledUp
                AddHandler System.Windows.Forms.Application.Idle, AddressOf onIdle
            ElseIf (idleHandled = True And e.NewState = StateEventIndex.Show) Then
                idleHandled = False
                RemoveHandler System.Windows.Forms.Application.Idle, AddressOf onIdle
            End If
        End Sub

        ''' <summary>
        ''' The handler detaches itself first so it runs once per Hide. The test decides on Visible
        ''' and RolledUp as they stand after the hide has finished.
        ''' </summary>
        Private Sub onIdle(ByVal sender As Object, ByVal e As System.EventArgs)
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf onIdle
            idleHandled = False
            ' Traced cases: hidden gives True, rolled up or not, so the event is raised; visible,
            ' rolled up at the hide and still rolled up gives True Xor True, so it is not.
            If Visible = False OrElse (wasRolledUp = True Xor RolledUp = True) Then
                OnPaletteSetClosed()
            End If
        End Sub

        ''' <summary>
        ''' Subclasses that override this without calling the base stop the PaletteSetClosed event
        ''' from being raised.
        ''' </summary>
        Protected Overridable Sub OnPaletteSetClosed()
            RaiseEvent PaletteSetClosed(Me, EventArgs.Empty)
        End Sub

#End Region

    End Class

    Public Class HyDrawPaletteSet
        Inherits PaletteSetWithCloseEvent

        Sub New(ByVal CommandName As String, ByVal CommandGuid As System.Guid)
            MyBase.New(CommandName, CommandGuid)

            ' Assigning True to the String field stores the text "True", and closing later stores
            ' "False".
            display = True
        End Sub

        Private display As String

        ''' <summary>
        ''' Records the close in DisplayPalette instead of raising PaletteSetClosed, so handlers
        ''' attached to that event on this class are not called.
        ''' </summary>
        Protected Overrides Sub OnPaletteSetClosed()
            DisplayPalette = False
        End Sub

#Region " PublicProperty "

        Public Property DisplayPalette() As String
            Get
                Return display
            End Get
            Set(ByVal Value As String)
                display = Value
            End Set
        End Property

#End Region

    End Class
