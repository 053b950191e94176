Imports TalvaBex

''' <summary>
''' Unit names and conversions by the units' internal names, as 002 and 030 show values in a
''' drawing's primary and alternate units; the unit table of the component library
''' (TalvaBex HyDrawGenData) does the work.
''' </summary>
Public Class HyDrawUnit

    Public Function GetUnitDisplayName(ByVal internalName As String) As String
        Using oData As New HyDrawGenData
            Return oData.GetUnitDisplayName(internalName)
        End Using
    End Function

    ''' <summary>The value in the other unit; unchanged when the units are unknown or not convertible.</summary>
    Public Function GetConvertedValue(ByVal value As String, ByVal fromInternalName As String, ByVal toInternalName As String) As String
        Using oData As New HyDrawGenData
            Return oData.GetConvertedValue(value, oData.GetUnitIDByInternalName(fromInternalName), oData.GetUnitIDByInternalName(toInternalName))
        End Using
    End Function
End Class
