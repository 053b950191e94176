Imports SolidWorks.Interop.sldworks
Imports VESTReadCavityData985.Extensions.classes

''' <summary>
''' The colours (RGB integers, R + G*256 + B*65536) of the nets of a manifold: those stored in the
''' part (custom property MDToolsNetColors, "name=colour" separated by ";"), else those of the
''' MDTools options; grey for a net that neither holds.
''' </summary>
Public Class CNetColor

    Private Const NETCOLORPROPERTY As String = "MDToolsNetColors"

    ''' <summary>The nets and colours stored in the part.</summary>
    Public Function GetNetColorCollFromPartModelV2(ByVal oDoc As ModelDoc2, ByVal swApp As SldWorks) As SortedList(Of String, Integer)
        Dim colNets As New SortedList(Of String, Integer)
        For Each strNet As String In oDoc.CustomInfo2("", NETCOLORPROPERTY).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim strParts() As String = strNet.Split("="c)
            If strParts.Length = 2 AndAlso Not colNets.ContainsKey(strParts(0)) Then colNets.Add(strParts(0), CInt(Val(strParts(1))))
        Next
        Return colNets
    End Function

    Public Sub GetNetColor(ByVal strNetName As String, ByRef nColor As Integer, ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2)
        Dim colNets As SortedList(Of String, Integer) = GetNetColorCollFromPartModelV2(oDoc, swApp)
        If colNets.ContainsKey(strNetName) Then
            nColor = colNets(strNetName)
            Exit Sub
        End If
        Dim oLayout As New LayoutVariables(swApp, oDoc)
        For i As Integer = 1 To oLayout.GetNumberOfNets()
            If oLayout.GetNetName(i) = strNetName Then
                nColor = CInt(Val(oLayout.GetNetColor(i)))
                Exit Sub
            End If
        Next
        nColor = RGB(192, 192, 192)
    End Sub

    Public Sub GetDeadAreaColor(ByRef nColor As Integer, ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2)
        nColor = New LayoutVariables(swApp, oDoc).DAColor
    End Sub

    Public Sub GetNetConstituentColor(ByVal strNetName As String, ByRef nRed As Integer, ByRef nGreen As Integer, ByRef nBlue As Integer, ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2)
        Dim nColor As Integer
        GetNetColor(strNetName, nColor, swApp, oDoc)
        nRed = nColor And 255
        nGreen = (nColor \ 256) And 255
        nBlue = (nColor \ 65536) And 255
    End Sub

End Class
