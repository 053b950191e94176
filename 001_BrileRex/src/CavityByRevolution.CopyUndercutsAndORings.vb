' Hands undercut and O-ring collections, with the matching cavity ID from CavIDColl, to
' CopyUCOringIfExistsForCavity for a cavity feature. The feature is first wrapped in a CavityData
' reader and prepared before it is queried. A footprint fans out to each of its cavities, each
' prepared and matched to an ID by port application name. Any other cavity takes the first ID. Any
' exception ends in a critical message box.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports VESTCavityGraphics985.Extensions.classes
Imports System.Windows.Forms.Integration
Imports VESTReadCavityData985.Extensions.classes


Partial Public Class CavityByRevolution

#Region " Variable Declarations "

#End Region

#Region " Public Subs "

    ''' <summary>
    ''' For footprints, CavIDColl must be keyed by "k-" plus each cavity's port application name;
    ''' copyAllUC and CutAndPaste pass through unchanged.
    ''' </summary>
    Public Sub CopyUCAndOrings(ByVal CavIDColl As Collection, _
                               ByVal oCavity As Feature, _
                               ByVal UCcoll As Collection, _
                               ByVal OringColl As Collection, _
                               ByVal copyAllUC As Boolean, _
                               ByVal CutAndPaste As Boolean)
        Try
            ' When both collections are empty, nothing is read or copied.
            If UCcoll.Count > 0 Or OringColl.Count > 0 Then
                ' Read UC And Oring sketch
                Dim AllCavityColl As New Collection
                Dim CavityData As New CavityData(swApp, oCavity, _
                                                     partDoc, LengthUnit)
                ' Preparation must succeed before IsFootPrint or the footprint's cavities can be
                ' queried; if it fails, the call does nothing.
                If CavityData.PrepareCavityForRead = True Then
                    ' Copy UC and Oring of only main cavities and not parting
                    ' line cavities if footprint
                    If CavityData.IsFootPrint = True Then
                        CavityData.GetAllCavitiesOfFootprint(AllCavityColl)
                        If AllCavityColl.Count > 0 Then
                            For Each CavityFtr As Feature In AllCavityColl
                                Dim CavData As New CavityData(swApp, CavityFtr, _
                                                                  partDoc, LengthUnit)
                                If CavData.PrepareCavityForRead = True Then
                                    ' A port application name of "P1" looks up key "k-P1". A
                                    ' missing key makes the lookup throw, which skips the
                                    ' remaining cavities.
                                    CopyUCOringIfExistsForCavity(CavIDColl.Item("k-" & CavData.PortApplicationName), _
                                                                 CavData, UCcoll, _
                                                                 OringColl, copyAllUC, CutAndPaste)
                                End If
                            Next
                        End If
                    Else
                        ' VB Collection indices start at 1, so this takes the first ID; an empty
                        ' CavIDColl throws here.
                        CopyUCOringIfExistsForCavity(CavIDColl.Item(1), _
                                                     CavityData, UCcoll, _
                                                     OringColl, copyAllUC, CutAndPaste)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are shown rather than rethrown, so the caller cannot tell whether the copy
            ' succeeded.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "MDTools")
        End Try
    End Sub

#End Region


End Class
