Imports System.IO
Imports System.Xml
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Extensions.classes

    ''' <summary>
    ''' The MDTools options (Settings.xml, root UtilityParam, in CommonAppData\VEST\MDTools 985:
    ''' LibraryPath, LengthUnit MM or INCH, Precision, UpdateNetFlag, DeadAreaColor and the nets
    ''' as Nets/Net elements with Name and Color) and the cavities of a part.
    ''' </summary>
    Public Class LayoutVariables

        Private ReadOnly oApp As SldWorks
        Public PartDocument As ModelDoc2
        Private ReadOnly oSettings As New XmlDocument

        Public Sub New(Optional ByVal swApp As SldWorks = Nothing, Optional ByVal oDoc As ModelDoc2 = Nothing)
            oApp = swApp
            PartDocument = oDoc
            If File.Exists(SettingsFile) Then oSettings.Load(SettingsFile)
        End Sub

        Public Shared ReadOnly Property SettingsFile() As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VEST", "MDTools 985", "Settings.xml")
            End Get
        End Property

        Private Function GetSetting(ByVal strName As String, ByVal strDefault As String) As String
            Dim oNode As XmlNode = oSettings.SelectSingleNode("/UtilityParam/" & strName)
            If oNode Is Nothing OrElse oNode.InnerText.Trim() = "" Then Return strDefault
            Return oNode.InnerText.Trim()
        End Function

        ''' <summary>The folder of the tooling library; unset, the library shipped beside this assembly.</summary>
        Public Property LibraryPath() As String
            Get
                Return GetSetting("LibraryPath", Path.Combine(Path.GetDirectoryName(GetType(LayoutVariables).Assembly.Location), "MDToolsLibrary"))
            End Get
            Set(ByVal value As String)
                SetSetting("LibraryPath", value)
            End Set
        End Property

        ''' <summary>"1" when cavities are coloured by their nets as they change.</summary>
        Public ReadOnly Property UpdateNetFlag() As String
            Get
                Return GetSetting("UpdateNetFlag", "0")
            End Get
        End Property

        ''' <summary>The colour of dead areas (an RGB integer).</summary>
        Public ReadOnly Property DAColor() As Integer
            Get
                Return CInt(Val(GetSetting("DeadAreaColor", CStr(RGB(128, 128, 128)))))
            End Get
        End Property

        ''' <summary>"MM" or "INCH": the unit of the library and the dialogs.</summary>
        Public Function GetDatabaseUnit(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal bFromSettings As Boolean) As String
            Return If(GetSetting("LengthUnit", "MM").ToUpperInvariant() = "INCH", "INCH", "MM")
        End Function

        Public Function getMDToolsUnitOfMeasurement(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal bFromSettings As Boolean) As swLengthUnit_e
            Return If(GetDatabaseUnit(swApp, oDoc, bFromSettings) = "INCH", swLengthUnit_e.swINCHES, swLengthUnit_e.swMM)
        End Function

        ''' <summary>The number of decimals shown for locations, depths and diameters.</summary>
        Public Function GetCurrentPrecision(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nType As PrecisionType) As Integer
            Return CInt(Val(GetSetting("Precision", "3")))
        End Function

        Public Function GetNumberOfNets() As Integer
            Return oSettings.SelectNodes("/UtilityParam/Nets/Net").Count
        End Function

        ''' <summary>The name of the net numbered from 1.</summary>
        Public Function GetNetName(ByVal nIndex As Integer) As String
            Return oSettings.SelectNodes("/UtilityParam/Nets/Net")(nIndex - 1).Attributes("Name").Value
        End Function

        Public Function GetNetColor(ByVal nIndex As Integer) As String
            Return oSettings.SelectNodes("/UtilityParam/Nets/Net")(nIndex - 1).Attributes("Color").Value
        End Function

        ''' <summary>True when the part's cavities are virtual entities (bodies marked VirtualEntityType).</summary>
        Public Shared Function IsVirtualMode(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal bShowMessage As Boolean) As Boolean
            If oDoc Is Nothing Then Return False
            Dim oFeature As Feature = oDoc.FirstFeature()
            While oFeature IsNot Nothing
                Dim oSubFeature As Feature = oFeature.GetFirstSubFeature()
                While oSubFeature IsNot Nothing
                    If oSubFeature.GetTypeName2() = "Attribute" AndAlso CType(oSubFeature.GetSpecificFeature2(), SolidWorks.Interop.sldworks.Attribute).GetParameter("VirtualEntityType") IsNot Nothing Then Return True
                    oSubFeature = oSubFeature.GetNextSubFeature()
                End While
                oFeature = oFeature.GetNextFeature()
            End While
            Return False
        End Function

        ''' <summary>The top-level features of the part that hold cavity data.</summary>
        Friend Shared Function GetCavityFeatures(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal nLengthUnit As swLengthUnit_e) As List(Of Feature)
            Dim colFeatures As New List(Of Feature)
            Dim oFeature As Feature = oDoc.FirstFeature()
            While oFeature IsNot Nothing
                If New CavityData(swApp, oFeature, oDoc, nLengthUnit).PrepareCavityForRead() Then colFeatures.Add(oFeature)
                oFeature = oFeature.GetNextFeature()
            End While
            Return colFeatures
        End Function

        ''' <summary>The cavity of the part with that ID; Nothing when there is none.</summary>
        Public Function GetCavityDataWithGUID(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal strCavityID As String) As CavityData
            For Each oFeature As Feature In GetCavityFeatures(swApp, oDoc, swLengthUnit_e.swMM)
                Dim oCavity As New CavityData(swApp, oFeature, oDoc, swLengthUnit_e.swMM)
                If oCavity.CavityID = strCavityID.Trim() Then Return oCavity
            Next
            Return Nothing
        End Function

        ''' <summary>Deletes a cavity feature (with a footprint's other cavities when asked), each with its O-ring grooves and, when asked (as a cut or swap re-creates them elsewhere), its undercuts (their Free1 its ID); True when deleted.</summary>
        Public Function DeleteCavityOrFootPrint(ByVal swApp As SldWorks, ByVal oDoc As ModelDoc2, ByVal oFeature As Feature, ByVal bWholeFootprint As Boolean, ByVal bSilent As Boolean, ByVal bWithUndercuts As Boolean) As Boolean
            oDoc.ClearSelection2(True)
            Dim oData As New CavityData(swApp, oFeature, oDoc, swLengthUnit_e.swMM)
            For Each oCavity As Feature In oData.GetCavitiesWithAttached(bWholeFootprint AndAlso oData.PrepareCavityForRead(), bWithUndercuts)
                oCavity.Select2(True, 0)
            Next
            Return oDoc.Extension.DeleteSelection2(0)
        End Function

    End Class

End Namespace
