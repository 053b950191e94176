' Gathers an undercut's attribute values when it is built and passes them to VirtualEntity.Create,
' which makes a feature named "UnderCut" carrying them. VirtualEntityType is "UnderCut" while
' CavityType is "UC". The CavityID property can replace the generated GUID before CreateUC.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions.classes

''' <summary>An undercut of a cavity in virtual mode.</summary>
Public Class VirtualUC

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly colValues As New Dictionary(Of String, String)

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e, ByVal oCavity As CavityData, ByVal dDiameter As Double, ByVal dHeight As Double, ByVal dOffset As Double, ByVal dDepth As Double, ByVal dRotation As Double, ByVal strName As String, ByVal strOEMName As String, ByVal strNetName As String, ByVal bBuiltIn As Boolean)
        oApp = swApp
        oPartDoc = oDoc
        colValues.Add("VirtualEntityType", "UnderCut")
        colValues.Add("CavityID", Guid.NewGuid().ToString())
        colValues.Add("CavityType", "UC")
        colValues.Add("CavityName", strName)
        ' Free1 links the undercut to its parent cavity through that cavity's CavityID.
        colValues.Add("Free1", oCavity.CavityID)
        colValues.Add("CircleDia0", CStr(dDiameter))
        colValues.Add("CircleDepth0", CStr(dDepth))
        ' For an undercut, CircleAngle0 holds the height, and Centeroffset holds a single offset
        ' number instead of the "x;y;z" triple a slot stores.
        colValues.Add("CircleAngle0", CStr(dHeight))
        colValues.Add("Centeroffset", CStr(dOffset))
        colValues.Add("AngleAlpha", CStr(dRotation))
        colValues.Add("FootPrintOEMName", strOEMName)
        colValues.Add("Port1NetName", strNetName)
        ' Stored as the text "1" or "0" because every parameter of the attribute definition is a
        ' string.
        colValues.Add("IsBuiltInCavity", If(bBuiltIn, "1", "0"))
    End Sub

    ''' <summary>The ID the undercut is made with.</summary>
    Public Property CavityID() As String
        Get
            Return colValues("CavityID")
        End Get
        Set(ByVal value As String)
            colValues("CavityID") = value
        End Set
    End Property

    Public Function CreateUC(Optional ByVal bColor As Boolean = False) As Feature
        Return VirtualEntity.Create(oApp, oPartDoc, "UnderCut", colValues)
    End Function

End Class
