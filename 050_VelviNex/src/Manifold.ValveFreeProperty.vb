' Writes a text value into one of fifteen numbered free properties on an object whose members are
' looked up at run time, picking the property by an index from 1 to 15.
Option Strict Off
Option Explicit On

Imports PrideLia

Partial Public Class Manifold

    'purpose:  set one valve free property, chosen by its index
    Private Sub SetValveFreeProperty(ByRef oComProp As Object, ByVal index As Integer, ByVal value As String)
        ' An index below 1 or above 15 matches no case, so the call returns without changing the
        ' object.
        Select Case index
            Case 1
                ' Option Strict Off lets this assignment bind to the object's real type at run
                ' time, so a missing member raises an error then.
                oComProp.Free1 = value
            Case 2
                oComProp.Free2 = value
            Case 3
                oComProp.Free3 = value
            Case 4
                oComProp.Free4 = value
            Case 5
                oComProp.Free5 = value
            Case 6
                oComProp.Free6 = value
            Case 7
                oComProp.Free7 = value
            Case 8
                oComProp.Free8 = value
            Case 9
                oComProp.Free9 = value
            Case 10
                oComProp.Free10 = value
            Case 11
                oComProp.Free11 = value
            Case 12
                oComProp.Free12 = value
            Case 13
                oComProp.Free13 = value
            Case 14
                oComProp.Free14 = value
            Case 15
                ' Index 15 is the last handled case, so an index of 16 falls through with no
                ' write.
                oComProp.Free15 = value
        End Select
    End Sub

End Class
