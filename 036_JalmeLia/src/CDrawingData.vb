Imports Autodesk.AutoCAD.Windows
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Three parallel arrays are filled from index 1, and slot 0 is an empty placeholder made at
''' construction. After two AddDrawingData calls, each array has length 3, getCount returns 2, and
''' the valid indices are 1 and 2.
''' </summary>
Friend Class CDrawingData
    Private mvarDrawingName() As String
    Private mvarDrawingPath() As String
    Private mvarDrawingDispOrder() As Integer
    ''' <summary>
    ''' Holds the highest filled index, which is also the number of drawings added.
    ''' </summary>
    Dim mvarCount As Short

    Private Sub Class_Initialize_Renamed()
        'initialize to zero in case GetDrawingData is
        'called before AddDrawingData has ever been called
        mvarCount = 0
        ReDim mvarDrawingName(mvarCount)
        ReDim mvarDrawingPath(mvarCount)
        ReDim mvarDrawingDispOrder(mvarCount)
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Every call grows all three arrays together with ReDim Preserve, so the same index always
    ''' refers to one drawing.
    ''' </summary>
    Public Sub AddDrawingData(ByVal oDrawingName As String, ByVal oPath As String, Optional ByVal oDispOrder As Integer = 0)
        mvarCount = mvarCount + 1
        ReDim Preserve mvarDrawingName(mvarCount)
        ReDim Preserve mvarDrawingPath(mvarCount)
        ReDim Preserve mvarDrawingDispOrder(mvarCount)
        mvarDrawingName(mvarCount) = oDrawingName
        mvarDrawingPath(mvarCount) = oPath
        mvarDrawingDispOrder(mvarCount) = oDispOrder
    End Sub

    ''' <summary>
    ''' Index 0 gives the unfilled placeholder, and an index above getCount throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function getDrawingName(ByVal Index As Short) As String
        getDrawingName = mvarDrawingName(Index)
    End Function

    Public Function getDrawingPath(ByVal Index As Short) As String
        getDrawingPath = mvarDrawingPath(Index)
    End Function

    ''' <summary>
    ''' The order is returned as a string, and it is "0" when AddDrawingData was called without one.
    ''' </summary>
    Public Function getDisplayOrder(ByVal Index As Short) As String
        getDisplayOrder = CStr(mvarDrawingDispOrder(Index))
    End Function

    Public Function getCount() As Short
        getCount = mvarCount
    End Function
End Class
