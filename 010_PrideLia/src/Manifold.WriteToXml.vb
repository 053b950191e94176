' Adds emboss-text repositioning and XML output to Manifold. Both reposition methods turn an inch
' clearance into the manifold's length unit, fill a PositionEmboss config and pass Me to it. The
' XML methods all build their document through GetXmlDoc and differ in its argument, their error
' handling and what they return.
Imports Scripting

Partial Public Class Manifold

#Region "Language and Unit Information"
    ''' <summary>
    ''' Joins the current culture's group and decimal separators with a pipe, so an en-US culture
    ''' gives ",|.".
    ''' </summary>
    Private Function GetCurrentNumberFormatInfo() As String
        Dim DecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim GroupSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
        Return GroupSeparator & "|" & DecimalSeparator
    End Function
#End Region

    Public Sub RepositionEmbossTexts(Optional ByVal ClearanceValueInch As Double = 0.03)
        ' Comment implementation is at "RepositionEmbossTextV2"

        Dim MyEmbossConfig As New PositionEmboss
        ' The unit match ignores case and surrounding spaces, and any other unit leaves the
        ' clearance as given; under MM the default 0.03 inch becomes 0.762.
        If LengthUnit.Trim.ToUpper = "MM" Or _
            LengthUnit.Trim.ToUpper = "MILLIMETER" Or _
            LengthUnit.Trim.ToUpper = "MILLIMETERS" Then
            MyEmbossConfig.clearance = ClearanceValueInch * 25.4

        Else
            MyEmbossConfig.clearance = ClearanceValueInch
        End If
        ' Text height comes from the XML here, so no TextSize is set, unlike the V2 path.
        MyEmbossConfig.UseTextHeightSpecifiedinXML = True
        MyEmbossConfig.RepositionEmbossTexts(Me)
    End Sub

    Public Sub RepositionEmbossTextV2(Optional ByVal ClearanceValueInch As Double = 0.03, _
                                        Optional ByVal TextSizeInCurrentUnit As Double = 0.2, _
                                        Optional ByVal Prefer45degreePlacement As Boolean = False)
        ' You can set config value for:
        '   clearance as inch
        '   TextSize (height) as current manifold unit
        '   UseTextHeightSpecifiedinXML = True will override TextSize, it force using XML defined text size in Mil to external text size in current manifold unit
        '   Prefer45degreePlacement = true/false for  top right bottom left placement
        Dim MyEmbossConfig As New PositionEmboss
        If LengthUnit.Trim.ToUpper = "MM" Or _
            LengthUnit.Trim.ToUpper = "MILLIMETER" Or _
            LengthUnit.Trim.ToUpper = "MILLIMETERS" Then
            MyEmbossConfig.clearance = ClearanceValueInch * 25.4

        Else
            MyEmbossConfig.clearance = ClearanceValueInch
        End If
        ' TextSize is used as already being in manifold units and gets no conversion.
        MyEmbossConfig.TextSize = TextSizeInCurrentUnit
        MyEmbossConfig.UseTextHeightSpecifiedinXML = False
        MyEmbossConfig.RepositionEmbossTextsV2(Me, Prefer45degreePlacement)
    End Sub

#Region "IO with XML file"
    Public Function GetManifoldXML() As String
        Try
            Dim XMl As System.Xml.XmlDocument = GetXmlDoc(True)
            GetManifoldXML = XMl.InnerXml
            XMl = Nothing
        Catch ex As Exception
            ' Any failure while building the document gives an empty string instead of an
            ' exception.
            GetManifoldXML = String.Empty
        End Try

    End Function

    Public Function WriteToXML(ByVal fileName As String) As Boolean
        ' The caller only sees a Boolean, which is False for an empty name or for an exception
        ' thrown by Save.
        If fileName = "" Then Return False

        Dim XMlDoc As System.Xml.XmlDocument
        XMlDoc = GetXmlDoc(True)
        Try
            XMlDoc.Save(fileName)
        Catch ex As Exception
            Return False
        End Try

        If Err.Number <> 0 Then
            WriteToXML = False
        Else
            WriteToXML = True
        End If
    End Function

    Public Function WriteToXMLString() As String


        Dim strReturn As String = ""
        ' Unlike GetManifoldXML, this passes False, returns OuterXml and has no handler, so build
        ' errors reach the caller.
        Dim XMlDoc As System.Xml.XmlDocument = GetXmlDoc(False)
        strReturn = XMlDoc.OuterXml
        Return strReturn
    End Function
#End Region

End Class
