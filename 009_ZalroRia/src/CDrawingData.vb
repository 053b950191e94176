Public Class CDrawingData

    ''' <summary>
    ''' Parallel arrays that share one index: the entry from the nth AddDrawingData call sits at
    ''' index n. Index 0 is allocated at initialization but never filled, so valid indexes run from
    ''' 1 to getCount.
    ''' </summary>
    Dim mvarDrawingName() As String
    Dim mvarDrawingPath() As String
    Dim mvarDrawingDispOrder() As Integer
    Dim mvarCount As Short

    Private Sub Class_Initialize_Renamed()
        mvarCount = 0
        ReDim mvarDrawingName(mvarCount)
        ReDim mvarDrawingPath(mvarCount)
        ReDim mvarDrawingDispOrder(mvarCount)

    End Sub

    Sub New()
        Class_Initialize_Renamed()

    End Sub

    ''' <summary>
    ''' Adds one to the count, grows all three arrays together with ReDim Preserve, and writes into
    ''' the new last slot. Starting from empty, the first call stores its values at index 1 and
    ''' getCount returns 1.
    ''' </summary>
    Sub AddDrawingData(ByVal oDrawingName As String, ByVal oPath As String, Optional ByVal oDispOrder As Integer = 0)

        mvarCount = mvarCount + 1

        ReDim Preserve mvarDrawingName(mvarCount)
        ReDim Preserve mvarDrawingPath(mvarCount)
        ReDim Preserve mvarDrawingDispOrder(mvarCount)

        mvarDrawingName(mvarCount) = oDrawingName
        mvarDrawingPath(mvarCount) = oPath
        mvarDrawingDispOrder(mvarCount) = oDispOrder

    End Sub

    Function getDrawingName(ByVal Index As Short) As String
        getDrawingName = mvarDrawingName(Index)

    End Function

    Function getDrawingPath(ByVal Index As Short) As String
        getDrawingPath = mvarDrawingPath(Index)

    End Function

    ''' <summary>
    ''' Returns the stored integer as text, so an entry added without oDispOrder gives "0".
    ''' </summary>
    Function getDisplayOrder(ByVal Index As Short) As String
        getDisplayOrder = CStr(mvarDrawingDispOrder(Index))

    End Function

    Function getCount() As Short
        getCount = mvarCount

    End Function

End Class
