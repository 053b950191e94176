' Collects a slot's attribute values in a dictionary when it is built, then passes them to
' VirtualEntity.Create. That call makes a feature named "Slot" whose MDToolsVirtualEntity
' attribute holds those values. SetSlotId or CreateSlotAtLocation change the values before the
' feature is made.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTReadCavityData985.Extensions.classes

''' <summary>A slot of a cavity in virtual mode.</summary>
Public Class VirtualSlot

    Private ReadOnly oApp As SldWorks
    Private ReadOnly oPartDoc As ModelDoc2
    Private ReadOnly colValues As New Dictionary(Of String, String)

    Public Sub New(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e, ByVal oCavity As CavityData, ByVal dDiameter As Double, ByVal dWidth As Double, ByVal dDepth As Double, ByVal dRotation As Double, ByVal strName As String, ByVal strComponentID As String, ByVal strNetName As String)
        oApp = swApp
        oPartDoc = oDoc
        colValues.Add("VirtualEntityType", "Slot")
        colValues.Add("CavityID", Guid.NewGuid().ToString())
        colValues.Add("CavityType", "Slot")
        colValues.Add("CavityName", strName)
        ' Free1 links the slot to its parent cavity through that cavity's CavityID. CircleAngle0
        ' carries the slot's width and CircleDepth0 its depth.
        colValues.Add("Free1", oCavity.CavityID)
        colValues.Add("CircleDia0", CStr(dDiameter))
        colValues.Add("CircleDepth0", CStr(dDepth))
        colValues.Add("CircleAngle0", CStr(dWidth))
        colValues.Add("AngleAlpha", CStr(dRotation))
        colValues.Add("Port1NetName", strNetName)
    End Sub

    ''' <summary>
    ''' Replaces the GUID made in the constructor. Only a feature created after this call carries
    ''' the new ID.
    ''' </summary>
    Public Sub SetSlotId(ByVal strID As String)
        colValues("CavityID") = strID
    End Sub

    ''' <summary>The slot with its centre at the point (model coordinates), kept as its Centeroffset.</summary>
    Public Function CreateSlotAtLocation(ByVal bColor As Boolean, ByVal oLocation As MathPoint, ByVal oFace As Object) As Feature
        Dim d() As Double = oLocation.ArrayData
        ' Written as "x;y;z" from the MathPoint's coordinates; for example, the point (0.01, 0.02,
        ' 0) is stored as "0.01;0.02;0".
        colValues("Centeroffset") = d(0) & ";" & d(1) & ";" & d(2)
        Return CreateSlot(bColor)
    End Function

    Public Function CreateSlot(ByVal bColor As Boolean) As Feature
        Return VirtualEntity.Create(oApp, oPartDoc, "Slot", colValues)
    End Function

End Class
