' Provides the Manifold's emboss-text repositioning and its XML export. The two repositioning
' methods follow the same pattern: they convert an inch clearance to millimetres when LengthUnit
' names millimetres, configure a new PositionEmboss, and pass it this manifold. All three export
' methods build their output through GetXmlDoc.
Option Strict Off
Option Explicit On

Imports System.Globalization

Partial Public Class Manifold
    ''' <summary>
    ''' Joins the current culture's group and decimal separators with "|". For example, a culture
    ''' with comma grouping and a point decimal gives ",|.".
    ''' </summary>
    Private Function GetCurrentNumberFormatInfo() As String
        Dim decimalPoint = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Return CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator & "|" & decimalPoint
    End Function

    Public Sub RepositionEmbossTexts(Optional ByVal ClearanceValueInch As Double = 0.03)
        Dim objPositionEmboss As New PositionEmboss
        ' The check is trimmed and case-insensitive, so " mm " matches. Any other unit keeps the
        ' inch value, and 0.03 inch becomes 0.762 mm.
        If LengthUnit.Trim.ToUpper = "MM" Or LengthUnit.Trim.ToUpper = "MILLIMETER" Or LengthUnit.Trim.ToUpper = "MILLIMETERS" Then
            objPositionEmboss.clearance = ClearanceValueInch * 25.4
        Else
            objPositionEmboss.clearance = ClearanceValueInch
        End If
        ' This version takes text height from the XML, while V2 turns that off and supplies
        ' TextSize.
        objPositionEmboss.UseTextHeightSpecifiedinXML = True
        objPositionEmboss.RepositionEmbossTexts(Me)
    End Sub

    Public Sub RepositionEmbossTextV2(Optional ByVal ClearanceValueInch As Double = 0.03, Optional ByVal TextSizeInCurrentUnit As Double = 0.2, Optional ByVal Prefer45degreePlacement As Boolean = False)
        Dim objPositionEmboss As New PositionEmboss
        If LengthUnit.Trim.ToUpper = "MM" Or LengthUnit.Trim.ToUpper = "MILLIMETER" Or LengthUnit.Trim.ToUpper = "MILLIMETERS" Then
            objPositionEmboss.clearance = ClearanceValueInch * 25.4
        Else
            objPositionEmboss.clearance = ClearanceValueInch
        End If
        ' Unlike clearance, TextSize is not converted because it is already in the current unit.
        objPositionEmboss.TextSize = TextSizeInCurrentUnit
        objPositionEmboss.UseTextHeightSpecifiedinXML = False
        objPositionEmboss.RepositionEmbossTextsV2(Me, Prefer45degreePlacement)
    End Sub

    ''' <summary>
    ''' This function return the manifold object as XML string
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetManifoldXML() As String
        Try
            ' Any exception yields an empty string, so callers cannot tell a failure from empty
            ' output.
            Return Me.GetXmlDoc(True).InnerXml

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' This function write the manifold object as XML to specified file
    ''' </summary>
    ''' <param name="fileName">Full file path and file name to be written</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteToXML(ByVal fileName As String) As Boolean
        ' In VB, Nothing also equals "", so a null name returns False without attempting a save.
        If fileName = "" Then Return False
        Try
            Me.GetXmlDoc(True).Save(fileName)
        Catch ex As Exception
            Return False
        End Try

        If Err.Number <> 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' This function write the manifold object as XML string.
    ''' </summary>
    ''' <returns>XML string</returns>
    ''' <remarks></remarks>
    Public Function WriteToXMLString() As String
        Dim xmlstring As String = ""
        ' There is no Try here, so exceptions reach the caller.
        xmlstring = Me.GetXmlDoc(False).OuterXml
        Return xmlstring
    End Function

End Class
