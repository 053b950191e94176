Imports System.Runtime.InteropServices
Imports System.Math
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports ACAD = Autodesk.AutoCAD.ApplicationServices.Application
Imports Ex = Autodesk.AutoCAD.Runtime.Exception
Imports Autodesk.AutoCAD.Customization
Imports System.Windows.Forms
Imports System.Security
Imports VestLocalization
Imports VestLocalization.ResManager
Imports HyDrawCAD_Connections
Imports HyDrawSystem
Imports HDC
Imports HyDrawObjectType = HyDrawCAD_NetList.HyDrawObjectType

Partial Public Class ManifoldInterface
    Enum ShapeSelectionOption
        ActivePage = 1
        UserSelection = 2
    End Enum

    ''' <summary>
    ''' 檢查是否產生過NetList
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateNetListifNot(ByVal objectIdColl As ObjectIdCollection,
                                        ByRef Msg As String,
                                        ByVal objconnection As HyDrawCAD_Connections.Connections,
                                        ByVal objconnectionprop As ConnectionProperties,
                                        Optional ByVal objSettingsutility As HyDrawCAD2024_Utility.Settings = Nothing,
                                        Optional ByVal HyDrawInsertSymb As ObvaRia.SymbolProperty = Nothing
                                        ) As Boolean
        ' Becomes True as soon as any net is flagged; when none is, the method returns True at
        ' once and nothing is rebuilt.
        Dim errinNet As Boolean = False

        For Each NetList In NetLists
            If NetList.ErrorInNet = True Then
                errinNet = True
                Exit For
            End If
        Next

        If errinNet = True Then
            ' Only a Yes answer rebuilds; any other answer returns False with Msg left unchanged.
            If MsgBox(oResManager.GetString("NetListNeedToBeCreatedDoYouWantToContinue"), MsgBoxStyle.YesNo, msgBoxCaption) = vbYes Then
                Try
                    ' Rebuilds from the given object ids and replaces the shared NetLists, so
                    ' later steps see the new nets.
                    NetLists = oNet.CreateNetList(objectIdColl, HyDrawInsertSymb, objSettingsutility, objconnection)
                    ' Runs before the unconnected check, so the rebuilt nets are stored in the
                    ' drawing even when the method then returns False.
                    oNet.SaveNetInfoInDrawing(objconnectionprop, HyDrawInsertSymb)

                    Dim coll As Collection = oNet.CheckforUnconnectedNetList()
                    If Not (coll Is Nothing) Then
                        If coll.Count > 0 Then
                            Dim i As Integer, retstr As String = String.Empty

                            ' Joins the 1-based collection into a readable list: with A, B and C
                            ' the text goes A, then A, B, then A, B And C, using the localized And
                            ' word before the last item.
                            For i = 1 To coll.Count
                                If i = 1 Then
                                    retstr = coll(i)
                                Else
                                    If i = coll.Count Then
                                        retstr = retstr & " " & oResManager.GetString("And") & " " & coll(i)
                                    Else
                                        retstr = retstr & ", " & coll(i)
                                    End If

                                End If
                            Next
                            ' A single item gets a fixed English sentence built from that item;
                            ' the joined list is used only for two or more items.
                            If coll.Count = 1 Then
                                Msg = "Items " & coll(1) & " is unconnected."
                            Else
                                Msg = oResManager.GetString("FollowingItemsAreNotConnected") & Environment.NewLine & retstr
                            End If

                            ' Unconnected items make the call fail, and the second save below is
                            ' skipped.
                            Return False
                        End If
                    End If

                    oNet.SaveNetInfoInDrawing(objconnectionprop, HyDrawInsertSymb)
                Catch ex As HyDrawCAD_NetList.CreateNetException
                    Msg = ex.Message
                    Return False
                End Try
            Else

                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' 配置每條Net的PRESSURE於Manifold中
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetNet() As Boolean
        ' Copies each net's name and pressure into a new manifold net, in the current order of
        ' NetLists.
        For Each NetList In NetLists
            Dim ObjNet As New PrideLia.Net()
            ObjNet.NetName = NetList.NetName
            ' A missing or blank pressure becomes 0; any other text is passed on untrimmed, so "
            ' 50" stays " 50".
            If NetList.NetPressure Is Nothing Then
                ObjNet.Pressure = "0"
            ElseIf Not NetList.NetPressure.Trim = "" Then
                ObjNet.Pressure = NetList.NetPressure
            Else
                ObjNet.Pressure = "0"
            End If
            ObjManifold.AddNet(ObjNet)
            ObjNet = Nothing
        Next
        ' Always returns True; any exception from AddNet reaches the caller instead.
        Return True
    End Function
    ''' <summary>
    ''' 依NETNAME以排序後順序，將NET重新依序重新改變為NET-1,NET-2...NET-n
    ''' </summary>
    ''' <remarks></remarks>

    Private Sub RenameNetsSeriallyAscending()
        Dim iCount As Integer
        ' Sorting first makes the new numbers follow name order, e.g. NET-9 is numbered before
        ' NET-10.
        SortRowsNetNameAscending()
        iCount = 1
        For j As Integer = 0 To NetLists.Count - 1
            Dim oldName As String = ""
            Dim oNetList As HyDrawCAD_NetList.NetList = NetLists.Item(j)
            Dim _newName As String = "NET-" & iCount.ToString '產生新的連續NET的序號命名
            ' Only names containing NET- (case-sensitive, anywhere in the name) are renumbered and
            ' use up a number; others keep their name. Sorted NET-2, NET-5, P1 become NET-1
            ' (OldName NET-2), NET-2 (OldName NET-5) and P1 unchanged.
            If oNetList.NetName.Contains("NET-") Then
                If oNetList.NetName <> _newName Then
                    oldName = oNetList.NetName
                    oNetList.NetName = _newName '張貼新的NET名稱給VESTMANIFOLD VIA HDC
                    oNetList.OldName = oldName
                Else
                    ' Sets OldName even when the name does not change, so every renumbered net
                    ' carries its previous name.
                    oNetList.OldName = oNetList.NetName
                End If
                iCount += 1 'NET的數目
            End If

        Next
    End Sub

    ''' <summary>
    ''' RowOrder sorted on NET NAME (asc)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortRowsNetNameAscending()
        Dim i As Integer, j As Integer
        Dim RwToCompare As String
        Dim RwToCompareWith As String
        Dim j1 As HyDrawCAD_NetList.NetList
        'sorting is done in simple bubble sort order, 
        'though other logic can be used to speed up
        'the process.
        RwToCompare = ""
        RwToCompareWith = ""

        ' Each pair i<j is compared and swapped when the item at i is greater, so after pass i
        ' position i holds the smallest remaining name; equal names never swap. The cost grows
        ' with the square of the count.
        For i = 0 To NetLists.Count - 1
            For j = i + 1 To NetLists.Count - 1
                RwToCompare = CStr(NetLists.Item(i).NetName)
                RwToCompareWith = CStr(NetLists.Item(j).NetName)
                If IsGreaterInPosition(RwToCompare, RwToCompareWith) = True Then
                    j1 = NetLists.Item(i)
                    NetLists.Item(i) = NetLists.Item(j)
                    NetLists.Item(j) = j1
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Check which is greater in sequence
    ''' </summary>
    ''' <param name="StringToComapre"></param>
    ''' <param name="StringComapreWith"></param>
    ''' <returns>Boolean value</returns>
    ''' <remarks></remarks>
    Private Function IsGreaterInPosition(ByVal StringToComapre As String, ByVal StringComapreWith As String) As Boolean
        Dim AlphaParta, AlphaPartb, NumPartb, NumParta As String
        AlphaParta = ""
        NumParta = ""
        AlphaPartb = ""
        NumPartb = ""
        SplitToTextAndNumberPart(StringToComapre, AlphaParta, NumParta)
        SplitToTextAndNumberPart(StringComapreWith, AlphaPartb, NumPartb)

        ' When both names start with a number, or are whole numbers, they are ordered by that
        ' number, then by the uppercased trailing text; e.g. 2B comes before 10A.
        If IsNumeric(AlphaParta) And IsNumeric(AlphaPartb) Then
            If CDbl(AlphaParta) > CDbl(AlphaPartb) Then
                Return True
            ElseIf CDbl(AlphaParta) < CDbl(AlphaPartb) Then
                Return False
            ElseIf CDbl(AlphaParta) = CDbl(AlphaPartb) Then
                If UCase(NumParta) > UCase(NumPartb) Then
                    Return True
                Else
                    Return False
                End If
            End If
        ElseIf (Not IsNumeric(AlphaParta)) And (Not IsNumeric(AlphaPartb)) Then
            ' When both names start with text, they are ordered by the uppercased text part, then
            ' by the trailing number. NET-9 therefore comes before NET-10, where a plain text
            ' order would put NET-10 first.
            If UCase(AlphaParta) > UCase(AlphaPartb) Then
                Return True
            ElseIf UCase(AlphaParta) < UCase(AlphaPartb) Then
                Return False
            ElseIf UCase(AlphaParta) = UCase(AlphaPartb) Then
                If IsNumeric(NumParta) And IsNumeric(NumPartb) Then
                    If Abs(CDbl(NumParta)) > Abs(CDbl(NumPartb)) Then
                        Return True
                    Else
                        Return False

                    End If
                Else
                    ' A name without a numeric suffix has an empty part here, so it sorts before
                    ' the same text with a number, e.g. NET before NET1.
                    If UCase(NumParta) > UCase(NumPartb) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Else
            ' When one name starts with a number and the other does not, the whole names are
            ' compared uppercased.
            If UCase(StringToComapre) > UCase(StringComapreWith) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Splits given text into text and number component
    ''' </summary>
    ''' <param name="TextToSplit"></param>
    ''' <param name="FirstPart"></param>
    ''' <param name="SecondPart"></param>
    ''' <remarks></remarks>
    Private Sub SplitToTextAndNumberPart(ByVal TextToSplit As String, ByRef FirstPart As String, ByRef SecondPart As String)
        Dim Count, NoOfTimes As Integer
        FirstPart = ""
        SecondPart = ""
        ' Trims first, so surrounding spaces never enter either part.
        TextToSplit = Trim(TextToSplit)
        Count = Len(TextToSplit)
        ' An empty string also counts as numeric here, since the check loop never runs; this exit
        ' keeps the one-character substrings below from failing on empty text.
        If IsCompleteStringNumeric(TextToSplit) = True Then
            FirstPart = TextToSplit
            Exit Sub
        End If
        ' Leading-digit case: the prefix grows while it is numeric and ends in a digit, so 12AB
        ' gives 12 and AB.
        If IsNumeric(SubStringFromLeft(TextToSplit, 1)) Then
            For NoOfTimes = 1 To Count
                If IsNumeric(SubStringFromLeft(TextToSplit, NoOfTimes)) And IsNumeric(SubStringFromRight(SubStringFromLeft(TextToSplit, NoOfTimes), 1)) Then
                    FirstPart = SubStringFromLeft(TextToSplit, NoOfTimes)
                    SecondPart = SubStringFromRight(TextToSplit, Count - NoOfTimes)
                Else
                    Exit For
                End If

            Next NoOfTimes
        ElseIf IsNumeric(SubStringFromRight(TextToSplit, 1)) Then
            For NoOfTimes = 1 To Count
                If IsNumeric(SubStringFromRight(TextToSplit, NoOfTimes)) And IsNumeric(SubStringFromLeft(SubStringFromRight(TextToSplit, NoOfTimes), 1)) Then
                    SecondPart = SubStringFromRight(TextToSplit, NoOfTimes)
                    FirstPart = SubStringFromLeft(TextToSplit, Count - NoOfTimes)
                Else
                    Exit For
                End If
            Next NoOfTimes
        Else
            ' When neither end is a digit, the whole text is the first part and the second part
            ' stays empty.
            FirstPart = TextToSplit
        End If
    End Sub
    ''' <summary>
    ''' Checks whether a string is numeric or not
    ''' </summary>
    ''' <param name="StrToCheck"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsCompleteStringNumeric(ByRef StrToCheck As String) As Boolean
        Dim Count, i As Integer
        Count = Len(StrToCheck)
        ' Every prefix must be numeric, not only the whole text, so 1A fails at its second prefix.
        For i = 1 To Count
            If IsNumeric(SubStringFromLeft(StrToCheck, i)) = False Then Return False
        Next
        Return True
    End Function
    ''' <summary> 
    ''' Starting from Left most
    ''' returns substring of given length 
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <param name="Length"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SubStringFromLeft(ByVal Text As String, ByVal Length As Integer) As String
        ' Throws when Length exceeds the text length; the callers keep Length within the trimmed
        ' text.
        Return Text.Substring(0, Length)
    End Function
    ''' <summary> 
    ''' Starting from Right most
    ''' returns substring of given length 
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <param name="Length"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SubStringFromRight(ByVal Text As String, ByVal Length As Integer) As String
        ' Counts from the end, so Length 2 on NET-12 gives 12.
        Return Text.Substring(Text.Length - Length, Length)
    End Function

End Class
