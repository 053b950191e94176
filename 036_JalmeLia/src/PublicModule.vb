Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports JalmeLia.SymbolEdit
Imports JalmeLia.CommonFunction
Imports System.IO
Imports JalmeLia.CLibraryExplorerOperation
Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.AutoCAD.EditorInput
Imports JalmeLia.PropertyManager
Imports HyDrawSystem
Imports System.Security
Imports Autodesk.Windows
Imports Autodesk.AutoCAD.Publishing
Imports JalmeLia.LibraryExplorer
Imports Autodesk.AutoCAD.Colors
Imports System.Windows.Forms
Imports ObvaRia
Imports System.Runtime.CompilerServices
Imports System.Configuration
Imports VestLocalization
Imports HyDrawCAD2024_Utility

''' <summary>
''' Shared state and helpers used by the symbol-editing workflow. The block-editor session record,
''' the colour swaps and the ribbon combos are all kept in module-level fields, the drawing
''' dictionary or the ribbon itself, so a call that sets something up and the call that undoes it
''' must both go through this module. Examples are ChangeBlockEditorColor with
''' ChangeBlockEditorColorToOriginalValue, and AddExtensionData with DeleteExtensionData.
''' </summary>
Module PublicModule

    ''' <summary>
    ''' Window-style and show-window arguments for the SetParent, SetWindowLong and ShowWindow
    ''' declarations below. They are the standard Win32 values for the style index, child and
    ''' visible styles and the normal show command, so they are only meaningful when passed to those
    ''' user32 calls.
    ''' </summary>
    Public Const GWL_STYLE As Short = (-16)
    Public Const WS_CHILD As Integer = &H40000000
    Public Const WS_VISIBLE As Integer = &H10000000
    Public Const SW_SHOWNORMAL As Integer = 1
    Public isMiddlechecked As Boolean
    Public VisIWin32Window As NativeWindow
    ''' <summary>
    ''' Library list shared by every lookup helper in this module. Each of them loops over it
    ''' directly without a Nothing check, so it has to be assigned before
    ''' GetDatabaseNamebyLibraryName, GetDataBasePathByLibraryName or the other lookups are called;
    ''' otherwise they throw.
    ''' </summary>
    Public oLibList As CLibraryList
    Public Const IsDWGVersion = True
    ''' <summary>
    ''' These four fields hold the block-editor background, crosshair and major/minor grid colours
    ''' exactly as they were before ChangeBlockEditorColor replaced them.
    ''' ChangeBlockEditorColorToOriginalValue writes them back. Until the first
    ''' ChangeBlockEditorColor call they are zero, so restoring first would write zeros.
    ''' </summary>
    Public BEBackColor As UInteger
    Public BECrossHairColor As UInteger
    Public BEMajorGridColor As UInteger
    Public BEMinorGridColor As UInteger
    Public PropertyManagerVisible As Boolean = False

    Public OemManufacturerIndex As Integer = 0
    Public IsOEMAdvSearch As Boolean = False 'DISABLE OEM ADVSEARCH TOOLSTRIP BTN

    ''' <summary>
    ''' Grid spacing of half a unit in both axes. It is declared without a type, so under the
    ''' project's option settings it is held as Object boxing a Point2d.
    ''' </summary>
    Public ReadOnly gridSpaceInSymbolEditor = New Point2d(0.5, 0.5)

    ''' <summary>
    ''' Folder named TempLibrary, built under the machine-wide Common Documents folder rather than a
    ''' per-user folder, so every user on the machine resolves the same path.
    ''' </summary>
    Public TempLibraryPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "VEST", "TempLibrary")
    ''' <summary>
    ''' Key of the Xrecord that marks a drawing as open for symbol editing. It lives in the
    ''' extension dictionary of the named objects dictionary. AddExtensionData writes the values in
    ''' a fixed order: path or block name, edit mode, grid X, library type, searched flag, linetype
    ''' scale, snap X and editor type. The readers below pick values by those indexes (1, 3, 7 and
    ''' so on), so the order must not change.
    ''' </summary>
    Public Const EditXRecordName As String = "AddEditType"
    ''' <summary>
    ''' Key of the Xrecord whose number of typed values GetNestedBlockListCount reports.
    ''' OpenSymbolInBlockEditor and ChangeSolenoidNamingAfterEdit branch on that count.
    ''' </summary>
    Public Const NestedBlockXRecordName As String = "NestedBlockList"

    ''' <summary>
    ''' user32 imports with 32-bit Integer handle parameters. SetWindowLong is bound to the ANSI
    ''' entry point through its Alias.
    ''' </summary>
    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer


    ''' <summary>
    ''' Numbers stored as an Int32 in position 1 of the edit Xrecord. The first four are explicit;
    ''' None follows 4 and gets 5. Readers turn the stored value back into this enum, so the numbers
    ''' must stay stable.
    ''' </summary>
    Public Enum EditMode
        IsEditMaster = 1
        IsAddMaster = 2
        IsEditSymbol = 3
        IsBuildSymbol = 4
        None
    End Enum

    ''' <summary>
    ''' Editor kinds. AddExtensionData stores 3 (library editor) for master edits and 1 (symbol
    ''' editor) for everything else in position 7 of the edit Xrecord. ReadEditModeFromXData and
    ''' GetEditXData read that value back.
    ''' </summary>
    Public Enum EditorType
        IsSymbolEditor = 1
        IsBlockEditor = 2
        IsLibraryEditor = 3
        None
    End Enum


    ''' <summary>
    ''' Native environment-variable reader in accore.dll. It expects a preallocated string buffer to
    ''' write into; GetEnv supplies a 1024-character one. The Set counterpart below is used by
    ''' SetEnv to restore the block-editor background.
    ''' </summary>
    <SuppressUnmanagedCodeSecurity>
    <DllImport("accore.dll", CharSet:=CharSet.Auto, EntryPoint:="acedGetEnv", SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Private Function acedGetEnv(ByVal envName As String, ByVal returnValue As String) As Integer
    End Function

    <SuppressUnmanagedCodeSecurity>
    <DllImport("accore.dll", CharSet:=CharSet.Auto, EntryPoint:="acedSetEnv", SetLastError:=True, CallingConvention:=CallingConvention.Cdecl)>
    Private Function acedSetEnv(ByVal envName As String, ByVal newValue As String) As Integer
    End Function

    ''' <summary>
    ''' These entry points are bound by their decorated C++ names with Cdecl. Each struct is passed
    ''' ByRef, so the native side reads and writes the caller's copy in place. The Ex2 pair fills
    ''' and applies all three settings blocks at once, and that is the pair the colour helpers use.
    ''' </summary>
    <SuppressUnmanagedCodeSecurity>
    <DllImport("accore.dll", CharSet:=CharSet.Auto, EntryPoint:="?acedGetCurrentColors@@YA_NPEAUAcColorSettings@@@Z", CallingConvention:=CallingConvention.Cdecl)>
    Private Function acedGetCurrentColors(ByRef pColorSettings As AcColorSettings) As Boolean
    End Function

    <SuppressUnmanagedCodeSecurity>
    <DllImport("accore.dll", CharSet:=CharSet.Auto, EntryPoint:="?acedSetCurrentColors@@YA_NPEAUAcColorSettings@@@Z", CallingConvention:=CallingConvention.Cdecl)>
    Private Function acedSetCurrentColors(ByRef pColorSettings As AcColorSettings) As Boolean
    End Function

    <SuppressUnmanagedCodeSecurity>
    <DllImport("accore.dll", CharSet:=CharSet.Auto, EntryPoint:="?acedGetCurrentColorsEx2@@YA_NPEAUAcColorSettings@@PEAUAcColorSettingsEx@@PEAUAcColorSettingsEx2@@@Z", CallingConvention:=CallingConvention.Cdecl)>
    Private Function acedGetCurrentColorsEx2(ByRef acColSettings As AcColorSettings, ByRef acColSettingsEx As AcColorSettingsEx,
                                             ByRef pColorSettings As AcColorSettingsEx2) As Boolean
    End Function

    <SuppressUnmanagedCodeSecurity>
    <DllImport("accore.dll", CharSet:=CharSet.Auto, EntryPoint:="?acedSetCurrentColorsEx2@@YA_NPEAUAcColorSettings@@PEAUAcColorSettingsEx@@PEAUAcColorSettingsEx2@@@Z", CallingConvention:=CallingConvention.Cdecl)>
    Private Function acedSetCurrentColorsEx2(ByRef acColSettings As AcColorSettings, ByRef acColSettingsEx As AcColorSettingsEx,
                                             ByRef pColorSettings As AcColorSettingsEx2) As Boolean
    End Function

    ''' <summary>
    ''' Managed mirror of the native colour-settings block. Sequential layout with 4-byte packing
    ''' makes the field order and sizes the binary contract, so fields must not be reordered, added
    ''' or removed. Even the private fields at the end have to stay, because they reserve space the
    ''' native call writes into.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure AcColorSettings
        Public dwGfxModelBkColor As UInteger
        Public dwGfxLayoutBkColor As UInteger
        Public dwPaperBkColor As UInteger
        Public dwParallelBkColor As UInteger
        Public dwBEditBkColor As UInteger
        Public dwCmdLineBkColor As UInteger
        Public dwPlotPrevBkColor As UInteger
        Public dwSkyGradientZenithColor As UInteger
        Public dwSkyGradientHorizonColor As UInteger
        Public dwGroundGradientOriginColor As UInteger
        Public dwGroundGradientHorizonColor As UInteger
        Public dwEarthGradientAzimuthColor As UInteger
        Public dwEarthGradientHorizonColor As UInteger
        Public dwModelCrossHairColor As UInteger
        Public dwLayoutCrossHairColor As UInteger
        Public dwParallelCrossHairColor As UInteger
        Public dwPerspectiveCrossHairColor As UInteger
        Public dwBEditCrossHairColor As UInteger
        Public dwParallelGridMajorLines As UInteger
        Public dwPerspectiveGridMajorLines As UInteger
        Public dwParallelGridMinorLines As UInteger
        Public dwPerspectiveGridMinorLines As UInteger
        Public dwParallelGridAxisLines As UInteger
        Public dwPerspectiveGridAxisLines As UInteger
        Public dwTextForeColor As UInteger
        Public dwTextBkColor As UInteger
        Public dwCmdLineForeColor As UInteger
        Public dwCmdLineTempPromptBkColor As UInteger
        Public dwCmdLineTempPromptTextColor As UInteger
        Public dwCmdLineCmdOptKeywordColor As UInteger
        Public dwCmdLineCmdOptBkColor As UInteger
        Public dwCmdLineCmdOptHighlightedColor As UInteger
        Public dwAutoTrackingVecColor As UInteger
        Public dwLayoutATrackVecColor As UInteger
        Public dwParallelATrackVecColor As UInteger
        Public dwPerspectiveATrackVecColor As UInteger
        Public dwBEditATrackVecColor As UInteger
        Public dwModelASnapMarkerColor As UInteger
        Public dwLayoutASnapMarkerColor As UInteger
        Public dwParallelASnapMarkerColor As UInteger
        Public dwPerspectiveASnapMarkerColor As UInteger
        Public dwBEditASnapMarkerColor As UInteger
        Public dwModelDftingTooltipColor As UInteger
        Public dwLayoutDftingTooltipColor As UInteger
        Public dwParallelDftingTooltipColor As UInteger
        Public dwPerspectiveDftingTooltipColor As UInteger
        Public dwBEditDftingTooltipColor As UInteger
        Public dwModelDftingTooltipBkColor As UInteger
        Public dwLayoutDftingTooltipBkColor As UInteger
        Public dwParallelDftingTooltipBkColor As UInteger
        Public dwPerspectiveDftingTooltipBkColor As UInteger
        Public dwBEditDftingTooltipBkColor As UInteger
        Public dwModelLightGlyphs As UInteger
        Public dwLayoutLightGlyphs As UInteger
        Public dwParallelLightGlyphs As UInteger
        Public dwPerspectiveLightGlyphs As UInteger
        Public dwBEditLightGlyphs As UInteger
        Public dwModelLightHotspot As UInteger
        Public dwLayoutLightHotspot As UInteger
        Public dwParallelLightHotspot As UInteger
        Public dwPerspectiveLightHotspot As UInteger
        Public dwBEditLightHotspot As UInteger
        Public dwModelLightFalloff As UInteger
        Public dwLayoutLightFalloff As UInteger
        Public dwParallelLightFalloff As UInteger
        Public dwPerspectiveLightFalloff As UInteger
        Public dwBEditLightFalloff As UInteger
        Public dwModelLightStartLimit As UInteger
        Public dwLayoutLightStartLimit As UInteger
        Public dwParallelLightStartLimit As UInteger
        Public dwPerspectiveLightStartLimit As UInteger
        Public dwBEditLightStartLimit As UInteger
        Public dwModelLightEndLimit As UInteger
        Public dwLayoutLightEndLimit As UInteger
        Public dwParallelLightEndLimit As UInteger
        Public dwPerspectiveLightEndLimit As UInteger
        Public dwBEditLightEndLimit As UInteger
        Public dwModelCameraGlyphs As UInteger
        Public dwLayoutCameraGlyphs As UInteger
        Public dwParallelCameraGlyphs As UInteger
        Public dwPerspectiveCameraGlyphs As UInteger
        Public dwModelCameraFrustrum As UInteger
        Public dwLayoutCameraFrustrum As UInteger
        Public dwParallelCameraFrustrum As UInteger
        Public dwPerspectiveCameraFrustrum As UInteger
        Public dwModelCameraClipping As UInteger
        Public dwLayoutCameraClipping As UInteger
        Public dwParallelCameraClipping As UInteger
        Public dwPerspectiveCameraClipping As UInteger
        ''' <summary>
        ''' These private Integer fields are never read in managed code. They exist only so the
        ''' structure size matches what the native get/set calls copy.
        ''' </summary>
        Private nModelCrosshairUseTInt32XYZ As Integer
        Private nLayoutCrosshairUseTInt32XYZ As Integer
        Private nParallelCrosshairUseTInt32XYZ As Integer
        Private nPerspectiveCrosshairUseTInt32XYZ As Integer
        Private nBEditCrossHairUseTInt32XYZ As Integer
        Private nModelATrackVecUseTInt32XYZ As Integer
        Private nLayoutATrackVecUseTInt32XYZ As Integer
        Private nParallelATrackVecUseTInt32XYZ As Integer
        Private nPerspectiveATrackVecUseTInt32XYZ As Integer
        Private nBEditATrackVecUseTInt32XYZ As Integer
        Private nModelDftingTooltipBkUseTInt32XYZ As Integer
        Private nLayoutDftingTooltipBkUseTInt32XYZ As Integer
        Private nParallelDftingTooltipBkUseTInt32XYZ As Integer
        Private nPerspectiveDftingTooltipBkUseTInt32XYZ As Integer
        Private nBEditDftingTooltipBkUseTInt32XYZ As Integer
        Private nParallelGridMajorLineTInt32XYZ As Integer
        Private nPerspectiveGridMajorLineTInt32XYZ As Integer
        Private nParallelGridMinorLineTInt32XYZ As Integer
        Private nPerspectiveGridMinorLineTInt32XYZ As Integer
        Private nParallelGridAxisLineTInt32XYZ As Integer
        Private nPerspectiveGridAxisLineTInt32XYZ As Integer

    End Structure

    ''' <summary>
    ''' Second block of the colour-settings triple. It is passed between the main block and the Ex2
    ''' block to the Ex2 get/set calls, and its fields must stay in native order for the same layout
    ''' reason.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure AcColorSettingsEx
        Public dwModelLightWeb As UInteger
        Public dwLayoutLightWeb As UInteger
        Public dwParallelLightWeb As UInteger
        Public dwPerspectiveLightWeb As UInteger
        Public dwBEditLightWeb As UInteger
        Public dwModelLightWebMissingFile As UInteger
        Public dwLayoutLightWebMissingFile As UInteger
        Public dwParallelLightWebMissingFile As UInteger
        Public dwPerspectiveLightWebMissingFile As UInteger
        Public dwBEditLightWebMissingFile As UInteger
        Public dwModelLightWebShape As UInteger
        Public dwLayoutLightWebShape As UInteger
        Public dwParallelLightWebShape As UInteger
        Public dwPerspectiveLightWebShape As UInteger
        Public dwBEditLightWebShape As UInteger
        Public dwModelLightWebLuxAtDist As UInteger
        Public dwLayoutLightWebLuxAtDist As UInteger
        Public dwParallelLightWebLuxAtDist As UInteger
        Public dwPerspectiveLightWebLuxAtDist As UInteger
        Public dwBEditLightWebLuxAtDist As UInteger
        Public dwBEditUnconstrainedColor As UInteger
        Public dwBEditPartiallyConstrainedColor As UInteger
        Public dwBEditFullyConstrainedColor As UInteger
        Public dwBEditOverConstrainedColor As UInteger

    End Structure

    ''' <summary>
    ''' Third block of the Ex2 calls. It holds the block-editor grid major/minor line colours and
    ''' the rubber-band colour, which ChangeGridColor and ChangeBlockEditorColor change.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure AcColorSettingsEx2
        Public dw2DModelGridMajorLines As UInteger
        Public dwLayoutGridMajorLines As UInteger
        Public dwBEditGridMajorLines As UInteger
        Public dw2DModelGridMinorLines As UInteger
        Public dwLayoutGridMinorLines As UInteger
        Public dwBEditGridMinorLines As UInteger
        Public dw2DModelGridAxisLines As UInteger
        Public dwLayoutGridAxisLines As UInteger
        Public dwBEditGridAxisLines As UInteger
        Public dwModelDynamicDimensionLineColor As UInteger
        Public dwLayoutDynamicDimensionLineColor As UInteger
        Public dwParallelDynamicDimensionLineColor As UInteger
        Public dwPerspectiveDynamicDimensionLineColor As UInteger
        Public dwBEditDynamicDimensionLineColor As UInteger
        Public dwModelRubberBandLineColor As UInteger
        Public dwLayoutRubberBandLineColor As UInteger
        Public dwParallelRubberBandLineColor As UInteger
        Public dwPerspectiveRubberBandLineColor As UInteger
        Public dwBEditRubberBandLineColor As UInteger
        Public dwModelDftingTooltipContourColor As UInteger
        Public dwLayoutDftingTooltipContourColor As UInteger
        Public dwParallelDftingTooltipContourColor As UInteger
        Public dwPerspectiveDftingTooltipContourColor As UInteger
        Public dwBEditDftingTooltipContourColor As UInteger
        Public n2DModelGridMajorLineTintXYZ As Integer
        Public nLayoutGridMajorLineTintXYZ As Integer
        Public nBEditGridMajorLineTintXYZ As Integer
        Public n2DModelGridMinorLineTintXYZ As Integer
        Public nLayoutGridMinorLineTintXYZ As Integer
        Public nBEditGridMinorLineTintXYZ As Integer
        Public n2DModelGridAxisLineTintXYZ As Integer
        Public nLayoutGridAxisLineTintXYZ As Integer
        Public nBEditGridAxisLineTintXYZ As Integer
        Public dwControlVerticesHullColor As UInteger
    End Structure


    ''' <summary>
    ''' Sequentially laid-out colour block with the same packing as the others. None of the native
    ''' calls declared here take it as a parameter.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure AcColorSettingsEx3
        Public dwModel3dASnapMarkerColor As UInteger
        Public dwLayout3dASnapMarkerColor As UInteger
        Public dwParallel3dASnapMarkerColor As UInteger
        Public dwPerspective3dASnapMarkerColor As UInteger
        Public dwBEdit3dASnapMarkerColor As UInteger
        Public dw2DModelVportControl As UInteger
        Public dwParallelVportControl As UInteger
        Public dwPerspectiveVportControl As UInteger

    End Structure

    ''' <summary>
    ''' Wraps the text in single quotes without altering its content; for example, ab becomes 'ab'.
    ''' </summary>
    Public Function AddQuotes(ByVal oStr As String) As String
        AddQuotes = "'" & oStr & "'"
    End Function

    ''' <summary>
    ''' Converts a number typed in the current culture into text that uses a dot as the decimal
    ''' separator. For example, under a comma-decimal culture "1,5" is parsed to 1.5 and returned as
    ''' "1.5". Nothing or blank input returns an empty string. Text that is not numeric, or that
    ''' fails to format, comes back trimmed but otherwise unchanged.
    ''' </summary>
    Public Function ConvertToDoubleFromLocalToEnglish(ByVal StringValue As String) As String
        If StringValue IsNot Nothing Then
            StringValue = StringValue.Trim()
            If String.IsNullOrEmpty(StringValue) Then
                Return String.Empty
            Else
                ' IsNumeric and CDbl both parse with the current culture's separators, so this
                ' step reads the value in local format before it is re-emitted with the fixed
                ' format below.
                If IsNumeric(StringValue) Then
                    Dim DoubleVal As Double = CDbl(StringValue)
                    Dim ConvertedString As String = String.Empty
                    ' This is a fresh, culture-neutral NumberFormatInfo with only the separators
                    ' set. Convert.ToString with the default format writes no group separators, so
                    ' only the dot decimal separator affects the output.
                    Dim numberFormatInfo As System.Globalization.NumberFormatInfo = New System.Globalization.NumberFormatInfo() 'Used for giving english number format.
                    numberFormatInfo.NumberDecimalSeparator = "."
                    numberFormatInfo.NumberGroupSeparator = ","
                    Try
                        ConvertedString = Convert.ToString(DoubleVal, numberFormatInfo)
                        Return ConvertedString
                    Catch ex As Exception
                        Return StringValue
                    End Try
                Else
                    Return StringValue
                End If
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Finds the first library whose name matches case-insensitively. It returns that library's
    ''' database file name and fills DataLibrary with the stored library name and DatabasePath with
    ''' its database path. When nothing matches, all three come back as empty strings, and callers
    ''' check the path rather than an error flag.
    ''' </summary>
    Public Function GetDatabaseNamebyLibraryName(ByVal LibraryName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String

        Dim RetVal As String = ""
        Dim x As Integer
        Dim strDataBaseName As String = ""
        Dim strDataLibrary As String = ""
        Dim strDatabasePath As String = ""

        ' The loop stops at the first case-insensitive match, so if two entries share a name, only
        ' the lower index is ever used.
        For x = 0 To oLibList.GetCount
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(x)) Then
                strDataBaseName = oLibList.GetDataBaseName(x)
                strDataLibrary = oLibList.GetLibraryName(x)
                strDatabasePath = oLibList.GetDataBasePath(x)
                Exit For
            End If
        Next x

        RetVal = strDataBaseName
        DataLibrary = strDataLibrary
        DatabasePath = strDatabasePath

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the database path of the first library whose name matches case-insensitively, or an
    ''' empty string when none matches.
    ''' </summary>
    Public Function GetDataBasePathByLibraryName(ByVal strLibraryName As String) As String
        Dim x As Integer
        For x = 0 To oLibList.GetCount
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(x)) Then
                Return oLibList.GetDataBasePath(x)
            End If
        Next x
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the symbol folder path stored for the first library matching case-insensitively, or
    ''' an empty string when none matches. SetApplicationAndComponentType builds its paths from the
    ''' library list in the same way.
    ''' </summary>
    Public Function GetSymbolLibraryPathByLibraryName(ByVal strLibraryName As String) As String
        Dim x As Integer
        For x = 0 To oLibList.GetCount
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(x)) Then
                Return oLibList.GetSymbolLibraryPath(x)
            End If
        Next x
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the library name as stored in the list, which is useful when the caller's spelling
    ''' differs only in case. It returns an empty string when no entry matches.
    ''' </summary>
    Public Function GetDataLibraryByLibraryName(ByVal strLibraryName As String) As String
        Dim x As Integer
        For x = 0 To oLibList.GetCount
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(x)) Then
                Return oLibList.GetLibraryName(x)
            End If
        Next x
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the library ID as a string for the first name matching case-insensitively. It
    ''' returns Nothing rather than an empty string when no entry matches, so callers must test for
    ''' Nothing.
    ''' </summary>
    Public Function GetLibraryIDByLibraryName(ByVal strLibraryName As String) As String
        Dim x As Integer

        For x = 1 To oLibList.GetCount
            If UCase(strLibraryName) = UCase(oLibList.GetLibraryName(x)) Then
                Return oLibList.GetLibraryID(x)
            End If
        Next x

        Return Nothing
    End Function

    ''' <summary>
    ''' Private copy of GetDatabaseNamebyLibraryName with a Short loop counter, used only for the
    ''' subsystem branch of SetApplicationAndComponentType. It returns the same three values, with
    ''' empty strings when nothing matches, and finally clears any pending legacy Err state.
    ''' </summary>
    Private Function GetDatabaseNamebyLibraryNameSubSystem(ByVal LibraryName As String, ByRef DataLibrary As String, ByRef DatabasePath As String) As String

        Dim RetVal As String
        Dim X As Short
        Dim strDataBaseName As String = String.Empty
        Dim strDataLibrary As String = String.Empty
        Dim strDatabasePath As String = String.Empty

        For X = 0 To oLibList.GetCount
            If UCase(LibraryName) = UCase(oLibList.GetLibraryName(X)) Then
                strDataBaseName = oLibList.GetDataBaseName(X)
                strDataLibrary = oLibList.GetLibraryName(X)
                strDatabasePath = oLibList.GetDataBasePath(X)
                Exit For
            End If
        Next X

        RetVal = strDataBaseName
        DataLibrary = strDataLibrary
        DatabasePath = strDatabasePath
        If Err.Number Then
            Err.Clear()
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Builds a Jet 4.0 OLE DB connection string around the given file path. For example,
    ''' C:\Data\Lib.mdb gives Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\Data\Lib.mdb;
    ''' </summary>
    Public Function GetAccessConnectionStringOleDb(ByVal LibraryPath As String) As String
        Dim connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & LibraryPath & ";"

        Return connectionString
    End Function

    ''' <summary>
    ''' Crops an image to its non-white content. It makes four scans with GetNonWhitePixel and
    ''' builds the crop rectangle from their results, keeping one white row above and one white
    ''' column to the left. If Clone throws, for example on the zero-sized rectangle an all-white
    ''' image produces, the uncropped copy is returned instead.
    ''' </summary>
    Public Function RemoveWhiteSpaceFromImage(ByVal myImage As System.Drawing.Image) As System.Drawing.Bitmap
        Dim OriginalImage As New Bitmap(myImage)
        Dim startX As Integer
        Dim startY As Integer
        Dim EndX As Integer
        Dim EndY As Integer

        Dim TrimedImage As System.Drawing.Bitmap
        ' The variable names do not match what the scans return. Mode 3 gives the row just below
        ' the lowest non-white pixel, mode 2 the column left of the first non-white column, mode 1
        ' the row above the first non-white row, and mode 4 the column after the last one.
        startX = GetNonWhitePixel(OriginalImage, 3)
        startY = GetNonWhitePixel(OriginalImage, 2)
        EndY = GetNonWhitePixel(OriginalImage, 1)
        EndX = GetNonWhitePixel(OriginalImage, 4)

        Try
            ' The rectangle is left column, top row, width, height. For example, with content in
            ' rows 10 to 69 and columns 5 to 94, the scans give 95, 4, 9 and 70, so the rectangle
            ' is (4, 9, 91, 61). That covers rows 9 to 69 and columns 4 to 94.
            Dim temprec As New Rectangle(startY, EndY, EndX - startY, startX - EndY)
            TrimedImage = OriginalImage.Clone(temprec, myImage.PixelFormat)
            OriginalImage.Dispose()
        Catch ex As Exception
            TrimedImage = OriginalImage
        End Try
        Return TrimedImage
    End Function

    ''' <summary>
    ''' Scans for the first pixel that is not pure white and returns an edge coordinate next to it.
    ''' The numbered comments below do not match the code. Mode 1 scans rows from the top and
    ''' returns the row above the hit. Mode 2 scans columns from the left and returns the column
    ''' before it. Mode 3 scans rows from the bottom and returns the row below it. Mode 4 scans
    ''' columns from the right and returns the column after it. An all-white bitmap, or any other
    ''' mode, returns 0.
    ''' </summary>
    Public Function GetNonWhitePixel(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer

        '1 For Left to Right
        '2 For Top to Bottom
        '3 For Right to Left
        '4 For Bottom To Top

        Dim pixelColor As System.Drawing.Color
        Dim i As Integer
        Dim j As Integer
        Select Case iPixelType
            ' Rows are scanned from the top. The result steps back one row to leave a white margin
            ' above, but a hit on row 0 returns 0 so the value never goes negative.
            Case 1
                For j = 0 To objBmp.Height - 1
                    For i = 0 To objBmp.Width - 1
                        pixelColor = objBmp.GetPixel(i, j)
                        ' Hex returns at most two digits per channel, so the joined string equals
                        ' FFFFFF only when red, green and blue are all 255. Any other colour, even
                        ' near-white, counts as content, and alpha is ignored. GetPixel is called
                        ' once per pixel, so the cost grows with image area.
                        If (Hex(pixelColor.R) + Hex(pixelColor.G) + Hex(pixelColor.B)) <> "FFFFFF" Then
                            If j = 0 Then
                                Return j
                            Else
                                Return j - 1
                            End If
                        End If
                    Next i
                Next j
            ' Columns are scanned from the left. The result steps back one column for a white
            ' margin, clamped at 0.
            Case 2
                For i = 0 To objBmp.Width - 1
                    For j = 0 To objBmp.Height - 1
                        pixelColor = objBmp.GetPixel(i, j)
                        If (Hex(pixelColor.R) + Hex(pixelColor.G) + Hex(pixelColor.B)) <> "FFFFFF" Then
                            If i = 0 Then
                                Return i
                            Else
                                Return i - 1
                            End If
                        End If
                    Next j
                Next i
            ' Rows are scanned from the bottom. The result is the row after the lowest hit, which
            ' is an exclusive bottom edge. A hit on the last row returns Height, so the crop still
            ' includes that row.
            Case 3
                For j = objBmp.Height - 1 To 0 Step -1
                    For i = 0 To objBmp.Width - 1
                        pixelColor = objBmp.GetPixel(i, j)
                        If (Hex(pixelColor.R) + Hex(pixelColor.G) + Hex(pixelColor.B)) <> "FFFFFF" Then
                            If j = objBmp.Height - 1 Then
                                Return objBmp.Height
                            Else
                                Return j + 1
                            End If
                        End If
                    Next i
                Next j
            ' Columns are scanned from the right. The result is the column after the hit, which is
            ' an exclusive right edge. A hit in the last column returns Width.
            Case 4
                For i = objBmp.Width - 1 To 0 Step -1
                    For j = 0 To objBmp.Height - 1
                        pixelColor = objBmp.GetPixel(i, j)
                        If (Hex(pixelColor.R) + Hex(pixelColor.G) + Hex(pixelColor.B)) <> "FFFFFF" Then
                            If i = objBmp.Width - 1 Then
                                Return objBmp.Width
                            Else
                                Return i + 1
                            End If
                        End If
                    Next j
                Next i
        End Select
        ' Reached when no pixel differs from pure white, or when the mode is not 1 to 4.
        Return 0
    End Function

    ''' <summary>
    ''' Same four scans as GetNonWhitePixel, but this version returns the raw row or column index of
    ''' the first non-white pixel. It adds no margin and no exclusive-edge adjustment, and returns 0
    ''' when every pixel is white.
    ''' </summary>
    Public Function GetNonWhitePixelold(ByVal objBmp As Bitmap, ByVal iPixelType As Integer) As Integer

        '1 For Left to Right
        '2 For Top to Bottom
        '3 For Right to Left
        '4 For Bottom To Top

        Dim pixelColor As System.Drawing.Color
        Dim i As Integer
        Dim j As Integer
        Select Case iPixelType
            Case 1
                For j = 0 To objBmp.Height - 1
                    For i = 0 To objBmp.Width - 1
                        pixelColor = objBmp.GetPixel(i, j)
                        If (Hex(pixelColor.R) + Hex(pixelColor.G) + Hex(pixelColor.B)) <> "FFFFFF" Then
                            Return j
                        End If
                    Next i
                Next j
            Case 2
                For i = 0 To objBmp.Width - 1
                    For j = 0 To objBmp.Height - 1
                        pixelColor = objBmp.GetPixel(i, j)
                        If (Hex(pixelColor.R) + Hex(pixelColor.G) + Hex(pixelColor.B)) <> "FFFFFF" Then
                            Return i
                        End If
                    Next j
                Next i
            Case 3
                For j = objBmp.Height - 1 To 0 Step -1
                    For i = 0 To objBmp.Width - 1
                        pixelColor = objBmp.GetPixel(i, j)
                        If (Hex(pixelColor.R) + Hex(pixelColor.G) + Hex(pixelColor.B)) <> "FFFFFF" Then
                            Return j
                        End If
                    Next i
                Next j
            Case 4
                For i = objBmp.Width - 1 To 0 Step -1
                    For j = 0 To objBmp.Height - 1
                        pixelColor = objBmp.GetPixel(i, j)
                        If (Hex(pixelColor.R) + Hex(pixelColor.G) + Hex(pixelColor.B)) <> "FFFFFF" Then
                            Return i
                        End If
                    Next j
                Next i
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Decides whether a typed character may appear in a folder name. Letters, digits and
    ''' whitespace always pass. Among other characters, only - . _ &amp; ( ) [ ] { } and the
    ''' backspace key pass, and backspace is accepted so a keystroke filter still lets the user
    ''' delete. For example, '/' or ':' returns False.
    ''' </summary>
    Public Function IsValidCharaterForFolderName(ByVal kChar As Char) As Boolean
        If Char.IsLetterOrDigit(kChar) = False And Char.IsWhiteSpace(kChar) = False Then
            If Not (kChar = "-"c OrElse kChar = "."c OrElse kChar = "_"c OrElse kChar = vbBack OrElse kChar = "&"c OrElse kChar = "("c OrElse kChar = ")"c OrElse kChar = "["c OrElse kChar = "]"c OrElse kChar = "{"c OrElse kChar = "}"c) Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the Xrecord with the given name from the extension dictionary of the active drawing's
    ''' named objects dictionary. It returns Nothing when there is no active document, when that
    ''' dictionary has no extension dictionary, or when the record is absent, so a Nothing result
    ''' means no such record. Edit-state, nested-block and unit records are all read this way.
    ''' </summary>
    Public Function ReadDocumentXData(ByVal XRecordName As String) As ResultBuffer
        Dim ResBuf As ResultBuffer = Nothing
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If acDoc IsNot Nothing Then
            Using acTrans As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction()
                Try
                    Dim nodDict As DBDictionary = CType(acTrans.GetObject(acDoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead), DBDictionary)
                    'checks is file has the extended dictionary if yes open it in read mode
                    Dim dictID As ObjectId = nodDict.ExtensionDictionary
                    ' A drawing that never had AddExtensionData or AddDrawingUnitXData run has no
                    ' extension dictionary, so this check is what yields Nothing in that case
                    ' instead of an exception.
                    If dictID.IsNull = False Then
                        Dim dictionary As DBDictionary = CType(acTrans.GetObject(dictID, OpenMode.ForRead), DBDictionary)
                        ResBuf = ReadDictionary(acTrans, dictionary, XRecordName)
                    End If
                    ' The transaction only reads, so committing simply closes it. Any failure
                    ' while opening objects lands in the Catch and the method still returns the
                    ' ResBuf read so far, possibly Nothing.
                    acTrans.Commit()
                Catch
                    acTrans.Abort()
                End Try
            End Using
        End If
        Return ResBuf
    End Function

    ''' <summary>
    ''' Opens the named Xrecord through the caller's transaction and returns its Data. A missing key
    ''' makes GetAt throw, and the empty Catch turns that into a Nothing result, which the callers
    ''' treat as no record.
    ''' </summary>
    Public Function ReadDictionary(ByVal acTrans As Transaction, ByVal DictionaryIn As DBDictionary, ByVal XRecordName As String) As ResultBuffer
        Dim ResBuf As ResultBuffer = Nothing
        Try
            'Reads the XRecord using XRecord name and open it in read mode
            Dim prog As Xrecord = CType(acTrans.GetObject(DictionaryIn.GetAt(XRecordName), OpenMode.ForRead), Xrecord)
            ResBuf = prog.Data
        Catch ex As Exception
            '----- Needs to decide how to manage the error-----
        End Try
        Return ResBuf
    End Function

    ''' <summary>
    ''' Switches the two solenoid description layers on or off. The EU layer follows EULayerVisible
    ''' and the US layer follows USLayerVisible; other layers are left untouched.
    ''' OpenSymbolInBlockEditor passes True for both so every description is visible while editing.
    ''' </summary>
    Public Sub ChangeSolinoidLayerState(ByVal Doc As Document, ByVal EULayerVisible As Boolean, ByVal USLayerVisible As Boolean)
        Dim acTrans As Transaction
        acTrans = Doc.Database.TransactionManager.StartTransaction()

        ' The write lock is taken after the transaction has started, and both are disposed in the
        ' Finally block. So the lock is released even when the commit fails and the changes are
        ' aborted.
        Dim DocLock As DocumentLock = Doc.LockDocument(DocumentLockMode.Write, Nothing, Nothing, False)
        Dim SolinoidLayerCount As Integer = 0
        Dim acLyrTbl As LayerTable
        Dim acLyrTblRec As LayerTableRecord

        Try
            acLyrTbl = acTrans.GetObject(Doc.Database.LayerTableId, OpenMode.ForRead)

            For Each acObjId As ObjectId In acLyrTbl
                acLyrTblRec = acTrans.GetObject(acObjId,
                                     OpenMode.ForRead)
                If acLyrTblRec.Name = "ISO_TEX_DES_EU" Then
                    acLyrTblRec.UpgradeOpen()
                    acLyrTblRec.IsOff = Not (EULayerVisible)
                    acLyrTblRec.DowngradeOpen()
                    SolinoidLayerCount = SolinoidLayerCount + 1
                ElseIf acLyrTblRec.Name = "ISO_TEX_DES_US" Then
                    acLyrTblRec.UpgradeOpen()
                    acLyrTblRec.IsOff = Not (USLayerVisible)
                    acLyrTblRec.DowngradeOpen()
                    SolinoidLayerCount = SolinoidLayerCount + 1
                End If
                ' Both target layer names are unique in a layer table, so once two matches have
                ' been changed the rest of the table is skipped. If only one exists, the loop runs
                ' to the end.
                If SolinoidLayerCount = 2 Then Exit For
            Next
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
            DocLock.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Starts block-editor editing of a symbol. It renames the block to a new GUID so the name
    ''' passed to the BEDIT command is unique, swaps in the editing colours, shows both solenoid
    ''' layers, then queues the BEDIT command and updates the ribbon buttons. When no nested-edit
    ''' list is recorded and the mode is IsEditSymbol, it also records the session in the edit
    ''' Xrecord.
    ''' </summary>
    Public Sub OpenSymbolInBlockEditor(ByVal oDocs As Document, ByVal editmode As EditMode, ByVal LibraryType As String, Optional ByVal SymbolObjID As ObjectId = Nothing, Optional ByVal blockTableRecord As BlockTableRecord = Nothing)
        Dim oResManager As ResManager = New ResManager()
        Dim BlockName As String = String.Empty
        Dim acTrans As Transaction
        Dim strCom As String = String.Empty
        Dim blockName1 As String = String.Empty
        Dim SymbolBaseLine As Integer

        ' SymbolObjID defaults to the null ObjectId, so this branch runs only when the caller
        ' passes a real block definition. Otherwise the OEM blockTableRecord's own name is used.
        ' If neither is given, BlockName stays empty and BEDIT receives no name.
        If Not (SymbolObjID = Nothing) = True Then '' Editing From Library Explorer

            acTrans = oDocs.Database.TransactionManager.StartTransaction
            Using acTrans
                Try
                    Dim acBlkTblRecord As BlockTableRecord = acTrans.GetObject(SymbolObjID, OpenMode.ForWrite)
                    acBlkTblRecord.Name = System.Guid.NewGuid().ToString()
                    BlockName = acBlkTblRecord.Name

                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        ElseIf blockTableRecord IsNot Nothing Then  'OEM
            BlockName = blockTableRecord.Name
        End If

        ' The current block-editor colours are saved to the module fields before BEDIT is queued.
        ' SendCommand and SendInteropCommand rely on those saved values when they restore the
        ' colours after save or discard.
        ChangeBlockEditorColor()
        ChangeSolinoidLayerState(oDocs, True, True)

        '''''''''SYMBOL OPEN IN BLOCK EDITOR IS NOT PROPER IN CASE OF NESTED EDIT

        Dim nestedBlockListCount As Integer = GetNestedBlockListCount(oDocs)

        ' A non-zero count means a nested edit is already in progress, so the open block is saved
        ' first with BSAVE and the new one is opened. In that case no edit Xrecord is written,
        ' which keeps the outer session's record intact.
        If nestedBlockListCount > 0 Then  '' Editing From LibraryExplorer For Nested Block Case
            oDocs.SendStringToExecute("bsave ", True, False, False)

            oDocs.SendStringToExecute("_-bedit " + BlockName + vbCr, True, False, False)
        Else
            oDocs.SendStringToExecute("_-bedit " + BlockName + vbCr, True, False, False)
            ' The Xrecord is written by this call itself, while the BEDIT string has only been
            ' queued to the command line. The record therefore stores the GUID block name in
            ' position 0 and IsEditSymbol in position 1.
            If editmode = EditMode.IsEditSymbol Then
                'To Delete the data when Component/port/subsystem Is added/edited In Drawing
                AddExtensionData(oDocs, BlockName, EditMode.IsEditSymbol, LibraryType)
            End If
        End If
        SetDisplayFormatAndSolenoidButtonVisibility(True, LibraryType, oResManager)
        ' The symbol editor strip (075): the drawing edited, the edit mode, the library type and the blocks open.
        HyDrawCAD_SymbolEditor.HyDrawSymbolEditor.PalleteShow(oDocs.Name, CInt(editmode).ToString(), LibraryType, nestedBlockListCount + 1)
    End Sub

    ''' <summary>
    ''' Reactivates the first open document tagged with the PrevDoc user-data key, removes the tag
    ''' so it is used only once, and maximizes its window. If no document carries the tag, nothing
    ''' changes.
    ''' </summary>
    Public Sub MakePreviousDocumentCurrent()
        Dim docs As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
        For Each dc As Document In docs
            If (dc IsNot Nothing) Then
                If (dc.UserData.ContainsKey("PrevDoc")) Then
                    docs.MdiActiveDocument = dc
                    docs.CurrentDocument = dc
                    dc.UserData.Remove("PrevDoc")
                    dc.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized
                    Exit For

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores the drawing unit in the document's per-session UserData, replacing any earlier value.
    ''' Nothing is written into the drawing file.
    ''' </summary>
    Public Sub SetUnitInDrawing(oDoc As Document, DrgUnit As Settings.EnumUnitType)
        If oDoc.UserData.ContainsKey("DrawingUnit") = False Then
            oDoc.UserData.Add("DrawingUnit", DrgUnit)
        Else
            oDoc.UserData.Remove("DrawingUnit")
            oDoc.UserData.Add("DrawingUnit", DrgUnit)
        End If
    End Sub

    ''' <summary>
    ''' Returns the unit stored by SetUnitInDrawing. If none was stored, it returns the enum's
    ''' default (zero) value.
    ''' </summary>
    Public Function GetUnitInDrawing(oDoc As Document) As Settings.EnumUnitType
        Dim unit As Settings.EnumUnitType
        If oDoc.UserData.ContainsKey("DrawingUnit") Then
            unit = oDoc.UserData.Item("DrawingUnit")
        Else

        End If
        Return unit
    End Function

    ''' <summary>
    ''' Returns how many typed values the nested-block Xrecord holds, or 0 when the record is
    ''' missing. The record is read through ReadDocumentXData, which always works on the active
    ''' document.
    ''' </summary>
    Public Function GetNestedBlockListCount(ByVal oActiveDocument As Document) As Integer
        Dim ResBuf As ResultBuffer = ReadDocumentXData(NestedBlockXRecordName)
        If ResBuf IsNot Nothing Then
            Dim xDataArray() As TypedValue = ResBuf.AsArray()
            Return xDataArray.Length
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Finishes a block-editor session, and acts only when the command name contains _discard or
    ''' _save. It first applies the unit-based solenoid layer visibility and restores the saved
    ''' colours. After a library edit, it deletes the edit Xrecord, returns to the previous document
    ''' and closes this one without saving. Otherwise it cancels anything running and queues the
    ''' command.
    ''' </summary>
    Public Sub SendCommand(ByVal Name As String, Optional ByVal AfterLibraryEdit As Boolean = False)
        Dim oDocs As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        If (Name.Contains("_discard") Or Name.Contains("_save")) Then
            ChangeSolenoidNamingAfterEdit(oDocs)
            ChangeBlockEditorColorToOriginalValue()
            If AfterLibraryEdit Then
                DeleteExtensionData(oDocs)
                MakePreviousDocumentCurrent()

                oDocs.CloseAndDiscard()
            Else
                ' Two Ctrl+C characters cancel any active command or prompt, so the queued save or
                ' discard command starts from an idle command line.
                oDocs.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                'BEDIT avoid conflict due to pressing later
                oDocs.SendStringToExecute(Name & vbCr, True, False, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' After a symbol is saved, this updates its modified date and writes the application and
    ''' component type chosen on the ribbon into the library database. Ports are skipped entirely.
    ''' Any failure, such as an empty library table, a missing ribbon or a database error, is
    ''' swallowed without a message.
    ''' </summary>
    Public Sub UpdateComponentTypeAndDateModified(ByVal SymbolName As String, ByVal LibraryTpe As String)
        Try
            Dim oResManager As ResManager = New ResManager()
            If LibraryTpe.ToUpperInvariant <> "PORT" Then
                Dim ApplicationName As String = ""
                Dim ComponentTypeName As String = ""
                GetApplicationAndComponentType(ApplicationName, ComponentTypeName, oResManager)
                Dim objGenData As TalvaBex.HyDrawGenData = New TalvaBex.HyDrawGenData()
                ' For subsystems, the shared LibraryExplorer.oLibraryID is replaced with the ID of
                ' the Subsystems library before the lookup. The change persists after this call
                ' returns.
                If LibraryTpe.ToUpperInvariant.Equals("SUBSYSTEM") Then
                    LibraryExplorer.oLibraryID = objGenData.GetLibraryID("Subsystems") 'SET_DATE_MODIFIED_COLUMN_VALUE_IN_LIBARAY_EXPLORER
                End If
                Dim _Library As System.Data.DataTable = objGenData.GetLibraryDetail(LibraryExplorer.oLibraryID)
                objGenData.Dispose()
                objGenData = Nothing
                Dim objUtility As HyDrawCAD2024_Utility.CUtility = New HyDrawCAD2024_Utility.CUtility()
                Dim DBPath As String
                Dim objComponentDataLibrary As TalvaBex.SymbolLibraryData
                If LibraryTpe.ToUpperInvariant.Equals("COMPONENT") Then
                    ' The component database path is built as
                    ' SymbolLibraryPath\<LibraryName>\MenuData\<DataBaseName> from the first row
                    ' of the library detail table. Subsystems instead use
                    ' SubSystemDataPath\MenuData\<DataBaseName>, and the UpdateDateModified flag
                    ' is True only for subsystems.
                    DBPath = objUtility.SymbolLibraryPath & "\" & _Library.Rows(0)("LibraryName") & "\MenuData\" & _Library.Rows(0)("DataBaseName")
                    objComponentDataLibrary = New TalvaBex.SymbolLibraryData(DBPath)
                    Try
                        objComponentDataLibrary.UpdateDateModified(SymbolName, False) 'SET_DATE_MODIFIED_COLUMN_VALUE_IN_LIBARAY_EXPLORER
                        objComponentDataLibrary.UpdateSymbolPropery(SymbolName, ComponentTypeName, ApplicationName, False)
                    Finally
                        objComponentDataLibrary.Dispose()
                    End Try
                ElseIf LibraryTpe.ToUpperInvariant.Equals("SUBSYSTEM") Then
                    DBPath = objUtility.SubSystemDataPath & "\MenuData\" & _Library.Rows(0)("DataBaseName")
                    objComponentDataLibrary = New TalvaBex.SymbolLibraryData(DBPath)
                    Try
                        objComponentDataLibrary.UpdateDateModified(SymbolName, True)
                        objComponentDataLibrary.UpdateSymbolPropery(SymbolName, ComponentTypeName, ApplicationName, False)
                    Finally
                        objComponentDataLibrary.Dispose()
                    End Try
                End If
                objUtility = Nothing
                objComponentDataLibrary = Nothing
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Converts a metric subsystem drawing to inches when its symbols carry flow or pressure
    ''' properties. It collects every model-space entity and, if a GPM or PSI property is found,
    ''' scales everything down about the origin. It then saves Imperial as the drawing unit and sets
    ''' imperial grid, snap, linetype scale and insertion base. Drawings already marked Imperial are
    ''' collected but never scaled.
    ''' </summary>
    Public Function GetAllEntitesAndScaleOldSubsys(odoc As Document) As ObjectIdCollection
        Dim ComponentProperty = New SymbolProperty(odoc)
        Dim Imperial As Boolean = False
        Dim NeedToScale As Boolean = False

        Dim oSettings = HyDrawCAD2024_Utility.CUtility.ReadData(odoc)
        If oSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
            Imperial = True
        End If

        Dim entites As New ObjectIdCollection

        Dim acDocumentLock As DocumentLock = odoc.LockDocument(DocumentLockMode.Write,
                                                Nothing, Nothing, False)
        Dim acTrans As Transaction
        acTrans = odoc.Database.TransactionManager.StartTransaction

        Using acDocumentLock
            Using acTrans
                Try
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(odoc.Database.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    Dim acBlkRecEnumObj As BlockTableRecordEnumerator
                    Dim acObj As Entity
                    acBlkRecEnumObj = acBlkTblRec.GetEnumerator()
                    While acBlkRecEnumObj.MoveNext = True
                        acObj = acTrans.GetObject(acBlkRecEnumObj.Current, OpenMode.ForRead)
                        ' Inspection stops once one qualifying property has been found, or when
                        ' the drawing is already Imperial. Every entity is still added to the
                        ' collection either way, so the scale step covers all of model space.
                        If Imperial = False And NeedToScale = False Then
                            If TypeOf acObj Is BlockReference Then

                                If ComponentProperty.IsValidSymbol(acObj) Then
                                    'Read Properties Symbol
                                    Dim Properties As Properties
                                    Properties = ComponentProperty.ReadModelProperties(acObj)
                                    For Each Prop As PropertySpec In Properties
                                        ' A property triggers scaling only if its unit category is
                                        ' 1 or 2 and its name contains GPM or PSI, matched
                                        ' case-insensitively.
                                        If Prop.UnitCategory = 1 Or Prop.UnitCategory = 2 Then
                                            If Prop.Name.ToUpperInvariant.Contains("GPM") Or Prop.Name.ToUpperInvariant.Contains("PSI") Then
                                                NeedToScale = True
                                            End If
                                        End If
                                    Next
                                End If
                            ElseIf TypeOf acObj Is AttributeDefinition Then
                                Dim Att As AttributeDefinition = acObj
                                If Att.Tag = "ITEM#" Then
                                    Att.UpgradeOpen()
                                    Att.Visible = True
                                    Att.DowngradeOpen()
                                End If
                            End If
                        End If
                        ' The ID is added after the type checks, so entities of every type are
                        ' collected, including those skipped by the inspection above.
                        entites.Add(acBlkRecEnumObj.Current)
                    End While
                    ' The scale factor is 0.03937, which is 1/25.4 rounded to six places. A 25.4
                    ' mm edge therefore becomes 0.999998 inches. The same transaction then saves
                    ' the settings and the DrawingUnit Xrecord, so a later open sees Imperial and
                    ' does not scale again.
                    If NeedToScale = True Then
                        ScaleDownAllEntites(entites, acTrans)
                        oSettings.DrawingUnit = Settings.EnumUnitType.Imperial
                        '' Save the Units in the Drawing
                        CUtility.SaveData(oSettings, odoc)
                        AddDrawingUnitXData(odoc, oSettings.DrawingUnit)
                        ' Grid and snap are set to 0.0787 and linetype scale to 0.125. These are
                        ' system variables and a database property of the converted drawing.
                        Dim gridSpacing = New Point2d(CDbl(0.0787), CDbl(0.0787))
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("GRIDUNIT", gridSpacing)
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("SNAPUNIT", gridSpacing)
                        odoc.Database.Ltscale = 0.125

                        ' INSBASE is divided by 25.4 so the insertion base stays on the same
                        ' geometry after the scale about the origin. For example, (254, 0, 0)
                        ' becomes (10, 0, 0).
                        odoc.Database.Insbase = odoc.Database.Insbase / 25.4
                    End If
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return entites
    End Function

    ''' <summary>
    ''' Collects every model-space entity. If IsUserCurrentDrawingImperial is True, it scales each
    ''' one by the rounded factor 0.03937 about the origin. Attribute definitions whose tag contains
    ''' SOLENOID are hidden, and all other attribute definitions are shown. Finally the drawing unit
    ''' is saved as Imperial or Metric to match the flag.
    ''' </summary>
    Public Function GetAllEntitesAndScaleSymbols(ByVal odoc As Document, ByVal IsUserCurrentDrawingImperial As Boolean) As ObjectIdCollection

        Dim mm_To_Inch_Scale As Double
        mm_To_Inch_Scale = 0.03937007874015748
        ' Rounding to six places gives 0.03937, the same factor ScaleDownAllEntites uses.
        ' InsertItemID's tag scaling uses the unrounded value instead.
        mm_To_Inch_Scale = Math.Round(mm_To_Inch_Scale, 6)
        Dim pt As New Point3d(0.0, 0.0, 0.0)
        Dim scaleMatrix As Matrix3d = Matrix3d.Scaling(mm_To_Inch_Scale, pt)

        Dim entites As New ObjectIdCollection

        Dim acDocumentLock As DocumentLock = odoc.LockDocument(DocumentLockMode.Write,
                                        Nothing, Nothing, False)
        Dim acTrans As Transaction
        acTrans = odoc.Database.TransactionManager.StartTransaction
        Dim oSettings = HyDrawCAD2024_Utility.CUtility.ReadData(odoc)

        'Method:Start to count all entities in model space
        Using acDocumentLock
            Using acTrans
                Try
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(odoc.Database.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    Dim acBlkRecEnumObj As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                    While acBlkRecEnumObj.MoveNext

                        entites.Add(acBlkRecEnumObj.Current)
                        ' Every entity is opened for write even in the metric case, because
                        ' attribute definitions may have their visibility changed below.
                        Dim currentEnt As Entity = acTrans.GetObject(acBlkRecEnumObj.Current, OpenMode.ForWrite)

                        If IsUserCurrentDrawingImperial = True Then
                            currentEnt.TransformBy(scaleMatrix)

                        End If
                        ' The tag test is case-insensitive and uses Contains, so any tag with
                        ' SOLENOID anywhere in it is hidden, and every other attribute definition
                        ' is forced visible.
                        If TypeOf currentEnt Is AttributeDefinition Then
                            Dim Att As AttributeDefinition = acTrans.GetObject(acBlkRecEnumObj.Current, OpenMode.ForWrite)

                            If Att.Tag.ToString.ToUpperInvariant.Contains("SOLENOID") Then
                                If Att.Visible = True Then Att.Visible = False
                            Else
                                If Att.Visible = False Then Att.Visible = True
                            End If
                            Att.DowngradeOpen()
                        End If

                    End While

                    ' The unit is saved inside the same transaction. If any entity fails to open
                    ' or transform, the Catch aborts the geometry changes, and the saved unit may
                    ' then disagree with the geometry.
                    If IsUserCurrentDrawingImperial = True Then
                        oSettings.DrawingUnit = Settings.EnumUnitType.Imperial
                        ''Save the Units in the Drawing
                        CUtility.SaveData(oSettings, odoc)
                    Else
                        oSettings.DrawingUnit = Settings.EnumUnitType.Metric
                        CUtility.SaveData(oSettings, odoc)
                        ''Save the Units in the Drawing
                    End If

                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return entites
    End Function


    ''' <summary>
    ''' Writes the drawing unit as a single Int32 into an Xrecord named DrawingUnit under the named
    ''' objects dictionary's extension dictionary, creating that dictionary first if the drawing has
    ''' none. GetAllEntitesAndScaleOldSubsys calls this right after scaling a drawing to inches.
    ''' </summary>
    Public Sub AddDrawingUnitXData(ByVal odoc As Document,
                                   ByVal DrawingUnit As Settings.EnumUnitType)
        Dim XRecordName As String = "DrawingUnit"
        Dim ResBuf As ResultBuffer = Nothing
        Dim acTrans As Transaction = odoc.TransactionManager.StartTransaction()
        Using acTrans
            Try
                'Reads the root dictionary and opens it in read mode 
                Dim nodDict As DBObject = acTrans.GetObject(odoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
                'checks is file has the extended dictionary if not then create a extended dictionary
                If nodDict.ExtensionDictionary.IsNull = True Then
                    nodDict.UpgradeOpen()
                    nodDict.CreateExtensionDictionary()
                    nodDict.DowngradeOpen()
                End If

                Dim dictionary As DBDictionary = CType(acTrans.GetObject(nodDict.ExtensionDictionary, OpenMode.ForRead), DBDictionary)

                'created a new XRecord and add all the data 
                Dim newRecord As Xrecord
                Dim newData As New ResultBuffer()
                newData.Add(New TypedValue(DxfCode.ExtendedDataInteger32, CInt(DrawingUnit)))

                ' GetAt throws when the key is missing. That exception is what routes control to
                ' the Catch, which creates and registers a new Xrecord; an existing record just
                ' has its data replaced.
                Try 'checks if the XRecord is already present or not if yes update it otherwise add the new one.
                    Dim existingRecord As ObjectId = dictionary.GetAt(XRecordName)
                    newRecord = CType(acTrans.GetObject(existingRecord, OpenMode.ForRead), Xrecord)
                    newRecord.UpgradeOpen()
                    newRecord.Data = newData
                    newRecord.DowngradeOpen()
                Catch
                    newRecord = New Xrecord()
                    newRecord.Data = newData
                    dictionary.UpgradeOpen()
                    dictionary.SetAt(XRecordName, newRecord)
                    dictionary.DowngradeOpen()
                    acTrans.AddNewlyCreatedDBObject(newRecord, True)
                End Try

                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Scales each given entity about the origin by the rounded mm-to-inch factor 0.03937, inside
    ''' the caller's transaction, so nothing is committed until the caller commits.
    ''' </summary>
    Private Sub ScaleDownAllEntites(AllEntites As ObjectIdCollection, acTrans As Transaction)
        Dim mm_To_Inch_Scale As Double
        mm_To_Inch_Scale = 0.03937007874015748
        mm_To_Inch_Scale = Math.Round(mm_To_Inch_Scale, 6)
        Dim pt As New Point3d(0.0, 0.0, 0.0)
        Dim scaleMatrix As Matrix3d = Matrix3d.Scaling(mm_To_Inch_Scale, pt)
        For Each id As ObjectId In AllEntites
            Dim currentEnt As Entity = acTrans.GetObject(id, OpenMode.ForWrite)
            currentEnt.TransformBy(scaleMatrix)
            currentEnt.DowngradeOpen()
        Next
    End Sub

    ''' <summary>
    ''' Ends a block-editor session for a given document, and acts only when the command contains
    ''' _discard or _save. It restores the saved block-editor colours but, unlike SendCommand, does
    ''' not reapply solenoid layer visibility. After a library edit, the cancel and the command are
    ''' queued before the document is closed and the previous document is reactivated.
    ''' </summary>
    Public Sub SendInteropCommand(ByVal doc As Document, ByVal Command As String, Optional ByVal AfterLibraryEdit As Boolean = False)

        If (Command.Contains("_discard") Or Command.Contains("_save")) Then
            ChangeBlockEditorColorToOriginalValue()
            If AfterLibraryEdit Then
                DeleteExtensionData(doc)
                doc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                'BEDIT avoid conflict due to pressing later
                doc.SendStringToExecute(Command & vbCr, True, False, False)
                ' The document is closed without saving immediately after the strings are queued.
                ' The previous document is made current only afterwards.
                doc.CloseAndDiscard()
                MakePreviousDocumentCurrent() '' symbol opacity not set in the drawing
            Else
                doc.SendStringToExecute(Chr(3) & Chr(3), True, False, False)
                'BEDIT avoid conflict due to pressing later
                doc.SendStringToExecute(Command & vbCr, True, False, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the edit session in the AddEditType Xrecord and tags the document with a
    ''' BEDITCommandSentInternally flag. It captures the current LTSCALE, GRIDUNIT and SNAPUNIT so
    ''' SetgridSpacingAndLTS can restore them later. An existing record is overwritten rather than
    ''' added, and any failure aborts the write.
    ''' </summary>
    Public Sub AddExtensionData(ByVal oActiveDocument As Document, ByVal dwgFilePath As String, ByVal editMode As EditMode, ByVal LibraryType As String, Optional ByVal IsSearchedSymbol As Boolean = False)
        ' Removing the flag first makes the Add below act as a replace, because UserData.Add would
        ' fail on a duplicate key.
        If oActiveDocument.UserData.ContainsKey("BEDITCommandSentInternally") Then
            oActiveDocument.UserData.Remove("BEDITCommandSentInternally")
        End If
        oActiveDocument.UserData.Add("BEDITCommandSentInternally", True)

        Dim XRecordName As String = EditXRecordName
        Dim ResBuf As ResultBuffer = Nothing
        Dim acTrans As Transaction = oActiveDocument.TransactionManager.StartTransaction()
        Dim acDocumentLock As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.Write,
                                             Nothing, Nothing, False)

        Using acDocumentLock
            Using acTrans
                Try
                    Dim dbObj As DBObject = acTrans.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
                    If dbObj.ExtensionDictionary.IsNull = True Then
                        dbObj.UpgradeOpen()
                        dbObj.CreateExtensionDictionary()
                        dbObj.DowngradeOpen()
                    End If

                    ' Only the X components of grid and snap spacing are stored. Restoring applies
                    ' the same value to both axes, so any difference between X and Y is lost.
                    Dim LTS As Double  ''Save LTScale
                    LTS = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LTSCALE")

                    Dim gridSpacing As Point2d = CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("GRIDUNIT"), Point2d)
                    Dim GridUnitSpacing As Point2d = CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("SNAPUNIT"), Point2d)

                    Dim dictionary As DBDictionary = CType(acTrans.GetObject(dbObj.ExtensionDictionary, OpenMode.ForRead), DBDictionary)

                    'Create a new XRecord And add all the data
                    Dim newRecord As Xrecord
                    ' The position of each value fixes its read index: 0 path, 1 edit mode, 2 grid
                    ' X, 3 library type, 4 searched flag, 5 LTS, 6 snap X, 7 editor type.
                    ' GetEditXData, GetOriginalDrawingUnits and ReadEditModeFromXData read by
                    ' these indexes. Numbers are stored as strings, so a round trip goes through
                    ' text conversion.
                    Dim newData As New ResultBuffer()
                    newData.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, dwgFilePath))
                    newData.Add(New TypedValue(DxfCode.ExtendedDataInteger32, CInt(editMode)))
                    newData.Add(New TypedValue(DxfCode.ExtendedDataControlString, gridSpacing.X.ToString()))
                    newData.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, LibraryType))
                    newData.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, IsSearchedSymbol.ToString()))
                    newData.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, LTS.ToString()))
                    newData.Add(New TypedValue(DxfCode.ExtendedDataControlString, GridUnitSpacing.X.ToString()))

                    ' Position 7 receives 3, the library-editor value, for master add or edit, and
                    ' 1, the symbol-editor value, for every other mode.
                    If editMode = EditMode.IsEditMaster Or editMode = EditMode.IsAddMaster Then
                        newData.Add(New TypedValue(DxfCode.ExtendedDataInteger32, 3)) 'EditorType.IsLibraryEditor
                    Else
                        newData.Add(New TypedValue(DxfCode.ExtendedDataInteger32, 1))
                    End If
                    Try  'checks if the XRecord is already present or not if Yes update it otherwise add the new one.
                        'Change the value in XRecord
                        Dim existingRecord As ObjectId = dictionary.GetAt(XRecordName)
                        newRecord = CType(acTrans.GetObject(existingRecord, OpenMode.ForRead), Xrecord)
                        newRecord.UpgradeOpen()
                        newRecord.Data = newData
                        newRecord.DowngradeOpen()
                        newRecord.Dispose()
                    Catch
                        'Add a new record 
                        newRecord = New Xrecord()
                        newRecord.Data = newData
                        dictionary.UpgradeOpen()
                        dictionary.SetAt(XRecordName, newRecord)
                        dictionary.DowngradeOpen()
                        acTrans.AddNewlyCreatedDBObject(newRecord, True)
                        newRecord.Dispose()
                    End Try
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using

    End Sub


    ''' <summary>
    ''' Erases the AddEditType Xrecord and removes its entry from the dictionary, which ends the
    ''' session marker that IsOpenForEditing checks. If the drawing has no extension dictionary, or
    ''' no such record, opening or GetAt throws and the transaction is aborted, so calling it twice
    ''' is harmless.
    ''' </summary>
    Public Sub DeleteExtensionData(ByVal oActiveDocument As Document)
        Dim XRecordName As String = EditXRecordName
        Dim ResBuf As ResultBuffer = Nothing
        Using acTrans As OpenCloseTransaction = oActiveDocument.TransactionManager.StartOpenCloseTransaction()
            Dim acDocumentLock As DocumentLock = oActiveDocument.LockDocument(DocumentLockMode.Write, Nothing, Nothing, False)
            Using acDocumentLock
                Try
                    Dim dbObj As DBObject = acTrans.GetObject(oActiveDocument.Database.NamedObjectsDictionaryId, OpenMode.ForRead)
                    Dim dictionary As DBDictionary = CType(acTrans.GetObject(dbObj.ExtensionDictionary, OpenMode.ForRead), DBDictionary) 'throws an error if the dictionary is empty
                    Dim newRecord As Xrecord
                    'delete the whole data entry from Xrecord.
                    Dim newData As New ResultBuffer()
                    ' The record is erased first and its ObjectId is then removed from the
                    ' dictionary, so no dictionary entry is left pointing at an erased object.
                    Dim existingRecord As ObjectId = dictionary.GetAt(XRecordName)
                    newRecord = CType(acTrans.GetObject(existingRecord, OpenMode.ForRead), Xrecord)
                    newRecord.UpgradeOpen()
                    newRecord.Erase()
                    newRecord.Dispose()
                    dictionary.UpgradeOpen()
                    dictionary.Remove(existingRecord)
                    dictionary.DowngradeOpen()
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Turns the given entities into a block. It creates a block definition named with a new GUID,
    ''' which is also returned through BlkName, and deep-clones the entities into it, optionally
    ''' adding an item-ID tag. It then inserts one reference at the origin in model space and erases
    ''' the original entities. It returns the new definition's ObjectId, or the null ObjectId if
    ''' anything fails.
    ''' </summary>
    Public Function CreateBlk(ByVal ids As ObjectIdCollection, ByVal doc As Document, ByVal pt As Point3d, ByVal InsertItemID As Boolean, Optional ByRef BlkName As String = "") As ObjectId
        Dim BlkRefId As ObjectId
        Dim ResultPoint As Point3d = Nothing
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database
        Dim acDocumentLock As DocumentLock = doc.LockDocument()
        Dim AcTrans As Transaction = db.TransactionManager.StartTransaction
        Using acDocumentLock
            Using AcTrans
                Try
                    Dim acBlkTbl As BlockTable
                    Dim acBlkTblRec As BlockTableRecord

                    acBlkTbl = AcTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                    acBlkTblRec = AcTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim btr As New BlockTableRecord()
                    BlkName = System.Guid.NewGuid().ToString()
                    btr.Name = BlkName
                    acBlkTbl.UpgradeOpen()
                    Dim btrId As ObjectId = acBlkTbl.Add(btr)
                    AcTrans.AddNewlyCreatedDBObject(btr, True)

                    ' This looks the new definition up by its GUID name, so BlkRefId holds the
                    ' block table record's ID, not the reference created below.
                    BlkRefId = acBlkTbl(BlkName)

                    Dim idMap As New IdMapping
                    db.DeepCloneObjects(ids, BlkRefId, idMap, False)
                    ' InsertItemIDObject explodes an item-ID tag into the new definition and
                    ' appends that attribute's ID to ids, so the second DeepCloneObjects call runs
                    ' with the enlarged collection.
                    If InsertItemID = True Then
                        InsertItemIDObject(doc, AcTrans, btr, ids)
                        db.DeepCloneObjects(ids, BlkRefId, idMap, False)
                    End If

                    ' ResultPoint was set to Nothing, which for a Point3d is the origin, so the
                    ' displacement vector is zero and the origin is left unchanged.
                    btr.Origin = btr.Origin.TransformBy(Matrix3d.Displacement(New Point3d(0.0, 0.0, 0.0).GetVectorTo(ResultPoint)))

                    Dim BR As New BlockReference(New Point3d(0.0, 0.0, 0.0), btr.ObjectId)
                    BR.ScaleFactors = New Scale3d(1.0)
                    acBlkTblRec.AppendEntity(BR)
                    AcTrans.AddNewlyCreatedDBObject(BR, True)

                    ' The originals are erased only after cloning, and within the same
                    ' transaction, so a failure anywhere leaves the drawing untouched.
                    For Each id In ids
                        Dim newEnt As Entity = AcTrans.GetObject(id, OpenMode.ForWrite)
                        newEnt.Erase()
                    Next

                    AcTrans.Commit()
                Catch ex As Exception
                    AcTrans.Abort()
                End Try
            End Using
        End Using
        ' BlkRefId starts as the null ObjectId and is assigned only after the definition is added,
        ' so an early failure returns null.
        Return BlkRefId

    End Function

    ''' <summary>
    ''' Makes sure a block definition carries an ITEM# attribute. It scans the definition for one
    ''' while taking the union of the extents of all visible non-attribute entities. If none is
    ''' found, it explodes the library ItemID drawing at the bottom-right corner of that box, then
    ''' finds the new ITEM# attribute and adds its ID to ids.
    ''' </summary>
    Private Sub InsertItemIDObject(ByVal doc As Document, ByVal otrans As Transaction, btr As BlockTableRecord, ByRef ids As ObjectIdCollection)
        Dim btrid As ObjectId = btr.ObjectId
        Dim btre As BlockTableRecordEnumerator = btr.GetEnumerator
        Dim acObj As Entity
        Dim itemObjId As ObjectId
        Dim Min(1) As Double
        Dim Max(1) As Double
        Dim IsFirst As Boolean = True
        btre = btr.GetEnumerator()
        While btre.MoveNext = True
            acObj = otrans.GetObject(btre.Current, OpenMode.ForRead)
            If TypeOf acObj Is AttributeDefinition Then
                Dim Att As AttributeDefinition = acObj
                If Att.Tag = "ITEM#" Then
                    itemObjId = Att.ObjectId
                End If
            Else
                ' Only visible entities that are not attribute definitions count toward the box.
                ' If there are none, Min and Max stay at 0 and the tag goes at the origin.
                If acObj.Visible = True Then
                    Dim ext As Extents3d = acObj.GeometricExtents
                    If IsFirst = True Then
                        Min(0) = ext.MinPoint.X
                        Min(1) = ext.MinPoint.Y
                        Max(0) = ext.MaxPoint.X
                        Max(1) = ext.MaxPoint.Y
                        IsFirst = False
                    Else
                        If ext.MinPoint.X <= Min(0) Then
                            Min(0) = ext.MinPoint.X
                        End If
                        If ext.MinPoint.Y <= Min(1) Then
                            Min(1) = ext.MinPoint.Y
                        End If
                        If ext.MaxPoint.X >= Max(0) Then
                            Max(0) = ext.MaxPoint.X
                        End If
                        If ext.MaxPoint.Y >= Max(1) Then
                            Max(1) = ext.MaxPoint.Y
                        End If
                    End If
                End If
            End If
        End While
        ' The tag is inserted only when no ITEM# attribute exists, so calling this again on the
        ' same definition does not add a second one.
        If itemObjId.IsNull = True Then
            Dim drawingSettings = HyDrawCAD2024_Utility.CUtility.ReadData(doc)
            Dim IsImperial As Boolean = False
            If drawingSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                IsImperial = True
            End If
            ' The insertion point is the maximum X and minimum Y, the lower-right corner of the
            ' box. For example, geometry spanning (0, 0) to (40, 20) places the tag at (40, 0, 0).
            Dim itemptY = New Point3d(Max(0), Min(1), 0)
            ' Metric or imperial is read from the saved drawing settings and passed on, so the tag
            ' is scaled to inches only in Imperial drawings.
            If InsertItemID(otrans, doc, itemptY, btrid, itemObjId, IsImperial) = True Then
                btre = btr.GetEnumerator()
                While btre.MoveNext = True
                    acObj = otrans.GetObject(btre.Current, OpenMode.ForRead)
                    If TypeOf acObj Is AttributeDefinition Then
                        Dim Att As AttributeDefinition = acObj
                        If Att.Tag = "ITEM#" Then
                            itemObjId = Att.ObjectId
                            ids.Add(itemObjId)
                            Exit While
                        End If
                    End If
                End While
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts the library's ItemID drawing into the definition given by btrid, rather than model
    ''' space. It places a reference at Point, scales it to inches if requested, explodes it into
    ''' that definition and erases the reference. A missing file shows a localized message and
    ''' returns False; any other failure returns False silently.
    ''' </summary>
    Private Function InsertItemID(ByVal acTrans As Transaction, ByVal acDoc As Document, ByVal Point As Point3d, ByVal btrid As ObjectId, ByRef ItemIDObjID As ObjectId, ByVal IsImperial As Boolean) As Boolean
        Dim ObjUtility As New CUtility
        Dim nItemIDToPath As String = ObjUtility.SymbolLibraryPath & "\Miscellaneous Symbols\dwg\ItemID.dwg"
        If Not File.Exists(nItemIDToPath) Then
            Dim oResManager As ResManager = New ResManager()
            MsgBox(oResManager.GetString("ItemIDNotExistInLibrary"), MsgBoxStyle.ApplicationModal, oResManager.GetString("BuildSymbol"))
            Return False
        End If

        Try

            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord

            acBlkTbl = CType(acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            acBlkTblRec = CType(acTrans.GetObject(btrid, OpenMode.ForWrite), BlockTableRecord)

            'Reading The Model from the Symbo library
            Using acEDB = New Database(False, True)
                acEDB.ReadDwgFile(nItemIDToPath, FileShare.Read, True, "")
                ' The library drawing is inserted into the current database each time this runs,
                ' and ItemIDObjID receives the ID of the resulting block definition. Unlike the
                ' public overload, nothing here reuses an existing ItemID block.
                ItemIDObjID = acDoc.Database.Insert(String.Empty, acEDB, True)
            End Using
            ' Add the new block reference to the block table record and the transaction
            Dim blockRef As New BlockReference(Point, ItemIDObjID)
            acBlkTblRec.AppendEntity(blockRef)
            acTrans.AddNewlyCreatedDBObject(blockRef, True)
            ' 0.03937007874015748 is 1/25.4 unrounded, so a 10-unit tag becomes about 0.3937
            ' units.
            If IsImperial = True Then
                blockRef.ScaleFactors = New Scale3d(0.03937007874015748)
            End If
            ' Exploding copies the tag's entities, including the ITEM# attribute definition,
            ' directly into the target definition. The temporary reference is then erased so only
            ' those entities remain.
            blockRef.ExplodeToOwnerSpace()
            blockRef.Erase()
            acBlkTblRec.DowngradeOpen()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses only the first ID, which must be a block reference, and returns its block definition,
    ''' opened for write within a transaction that is then committed. If the ID is not a block
    ''' reference, or the array is empty, the Catch aborts and Nothing is returned.
    ''' </summary>
    Public Function GetBlockTableRecord(ByVal objid() As ObjectId, ByVal oDocs As Document) As BlockTableRecord
        Dim btr As BlockTableRecord
        Dim AcDB As Database = oDocs.Database
        Using oDocs.LockDocument(DocumentLockMode.Write, Nothing, Nothing, False)
            Dim acTrans As Transaction
            acTrans = AcDB.TransactionManager.StartTransaction
            Using acTrans
                Try
                    Dim acblkref As BlockReference = acTrans.GetObject(objid(0), OpenMode.ForRead)
                    ' Open the Block table record for write
                    btr = acTrans.GetObject(acblkref.BlockTableRecord, OpenMode.ForWrite)

                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
        Return btr
    End Function

    ''' <summary>
    ''' Maps an application name to its numeric ID by exact, case-sensitive match: Hydraulic 1,
    ''' Pneumatic 2, Electrical 3. Any other text, including Nothing, falls back to 1.
    ''' </summary>
    Public Function GetApplicationIDFromString(AppString As String) As Integer

        If AppString = "Hydraulic" Then
            Return 1
        ElseIf AppString = "Pneumatic" Then
            Return 2
        ElseIf AppString = "Electrical" Then
            Return 3
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Fills the ribbon's application and component-type combos from a symbol file's database
    ''' record and enables them for editing. The library is found from the symbol path and the
    ''' database is looked up by the drawing name. The matching combo items are then selected. If
    ''' the record is not found it returns early, and any error leaves the ribbon as it was.
    ''' </summary>
    Public Sub SetApplicationAndComponentType(ByVal SymbolFileName As String, ByVal LibraryType As String, oResManager As ResManager)
        Try

            Dim ribbonContol As RibbonControl = ComponentManager.Ribbon
            Dim tab As RibbonTab
            ' The ribbon tab is found by one of two IDs depending on whether the current culture
            ' is en-US. A missing tab or panel throws, and the empty Catch absorbs it.
            If oResManager.GetCurrentCulture.ToString = "en-US" Then
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_62CB5")
            Else
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_7B877")
            End If
            Dim panel As RibbonPanel = tab.FindPanel("ID_Type")
            Dim ApplicationRibbon As RibbonCombo = CType(panel.FindItem("ID_Application"), RibbonCombo)
            Dim CompTypeRibbon As RibbonCombo = CType(panel.FindItem("ID_ComponentType"), RibbonCombo)


            Dim _Utility As CUtility = New CUtility()
            Dim DrawingName As String = ""
            Dim ComponentType As String = ""
            Dim ApplicationType As String = ""
            Dim LibraryName As String = ""
            Dim DatabasePath As String = ""
            Dim SymbolLibPath As String = ""
            Dim SymbolName As String = ""
            Dim ApplicationID As Integer
            Dim ComponentTypeID As Integer

            Dim arr() As String
            arr = SymbolFileName.Split("\"c)
            ' The library name is the path segment four levels above the file. For a path ending
            ' ...\Lib\a\b\c\Sym.dwg, splitting on backslash puts Lib at index Length-5. A path
            ' with fewer segments throws and is absorbed by the Catch.
            Dim LibName As String = arr(arr.Length - 5)

            Dim SymbolNameWithExt As String = _Utility.GetFileName(SymbolFileName)
            Dim oSplit() As String
            ' The lookup key is the file name up to its first dot, so Valve.v2.dwg searches for
            ' Valve.
            oSplit = SymbolNameWithExt.Split("."c)

            Dim oNodeData As New CNodeData()

            If LibraryType.ToUpperInvariant.Equals("COMPONENT") Then
                GetDatabaseNamebyLibraryName(LibName, LibraryName, DatabasePath)
                DatabasePath = _Utility.SymbolLibraryPath & DatabasePath
                SymbolLibPath = _Utility.SymbolLibraryPath & LibraryExplorer.symbolLibPath
                If oNodeData.GetSymbolDetailsByDrawingName(DatabasePath, oSplit(0), SymbolName, ApplicationType, ComponentType, DrawingName) = False Then
                    Exit Sub
                End If
            ElseIf LibraryType.ToUpperInvariant.Equals("SUBSYSTEM") Then
                ' Subsystems always use the library named Subsystems. Only its database file name
                ' is kept, and it is combined with SubSystemDataPath\MenuData.
                Dim DbName As String = GetDatabaseNamebyLibraryNameSubSystem("Subsystems", LibraryName, DatabasePath)
                DatabasePath = "\MenuData\" & DbName
                DatabasePath = _Utility.SubSystemDataPath & DatabasePath
                SymbolLibPath = _Utility.SubSystemDataPath & "\Symbols"
                If oNodeData.GetSymbolDetailsByDrawingName(DatabasePath, oSplit(0), SymbolName, ApplicationType, ComponentType, DrawingName) = False Then
                    Exit Sub
                End If
            End If

            Dim strAppType As String = ApplicationType

            PopulateComponentType(ApplicationType, CompTypeRibbon, LibraryType)
            ' Every item is compared without stopping, so if several items share the text, the
            ' last one becomes current. When nothing matches, the selection stays on item 0, the
            ' None entry that PopulateComponentType added.
            For Each Item In ApplicationRibbon.Items
                If Item.TEXT = ApplicationType Then
                    ApplicationRibbon.Current = Item
                End If
            Next

            For Each Item In CompTypeRibbon.Items
                If Item.TEXT = ComponentType Then
                    CompTypeRibbon.Current = Item
                End If
            Next
            ' The panel is shown and both combos are enabled, so the user can change the type of a
            ' symbol opened from the library.
            panel.IsVisible = True
            CType(ApplicationRibbon, RibbonItem).IsEnabled = True
            CType(CompTypeRibbon, RibbonItem).IsEnabled = True

        Catch ex As Exception
            'Handle if any exception is there

        End Try
    End Sub

    ''' <summary>
    ''' Same ribbon setup as SetApplicationAndComponentType, but the application and component type
    ''' come from the caller instead of a database lookup. Both combos end up disabled, showing the
    ''' values read-only while a symbol is edited in a drawing.
    ''' </summary>
    Public Sub SetApplicationAndComponentTypeForEditInDrawing(LibraryType As String, strCompType As String, strSymbolType As String, oResManager As ResManager)
        Try

            Dim ribbonContol As RibbonControl = ComponentManager.Ribbon
            Dim tab As RibbonTab
            If oResManager.GetCurrentCulture.ToString = "en-US" Then
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_62CB5")
            Else
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_7B877")
            End If
            Dim panel As RibbonPanel = tab.FindPanel("ID_Type")
            Dim ApplicationRibbon As RibbonCombo = CType(panel.FindItem("ID_Application"), RibbonCombo)
            Dim CompTypeRibbon As RibbonCombo = CType(panel.FindItem("ID_ComponentType"), RibbonCombo)

            PopulateComponentType(strSymbolType, CompTypeRibbon, LibraryType)
            For Each Item In ApplicationRibbon.Items
                If Item.TEXT = strSymbolType Then
                    ApplicationRibbon.Current = Item
                End If
            Next

            For Each Item In CompTypeRibbon.Items
                If Item.TEXT = strCompType Then
                    CompTypeRibbon.Current = Item
                End If
            Next
            panel.IsVisible = True
            ' Disabled rather than hidden, so the values stay visible but cannot be changed.
            CType(ApplicationRibbon, RibbonItem).IsEnabled = False
            CType(CompTypeRibbon, RibbonItem).IsEnabled = False

        Catch ex As Exception
            'Handle if any exception is there

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the component-type combo for an application. It clears the combo, adds a localized
    ''' None entry first, then adds one button per component type that has symbols. It stores the
    ''' application name in the combo's Tag and selects None.
    ''' </summary>
    Private Sub PopulateComponentType(ApplicationType As String, CompTypeRibbon As RibbonCombo, LibraryType As String)
        Dim GenData As New TalvaBex.ComponentData()
        Dim DataBaseAdapter As New TalvaBex.HyDrawGenData
        Dim ApplicationID As Integer
        Dim oResManager As New VestLocalization.ResManager

        ApplicationID = DataBaseAdapter.GetApplicationID(ApplicationType)
        DataBaseAdapter.Dispose()
        DataBaseAdapter = Nothing
        Dim _ComponentTable As System.Data.DataTable
        ' Component libraries request the list with False and every other library type with True,
        ' so subsystems and others get a different set of component types.
        If LibraryType.ToUpperInvariant.Equals("COMPONENT") Then
            _ComponentTable = GenData.GetComponentTypesWithSymbol(ApplicationID, False)
        Else
            _ComponentTable = GenData.GetComponentTypesWithSymbol(ApplicationID, True)
        End If

        GenData.Dispose()
        GenData = Nothing

        CompTypeRibbon.Items.Clear()

        Dim rbTooltip As RibbonToolTip = GetRibbonToolTip()

        ' None is always item 0. The other ribbon methods fall back to Items(0) and so land on
        ' this entry.
        Dim btnNone As RibbonButton = New RibbonButton()
        btnNone.Name = oResManager.GetString("None")
        btnNone.Text = oResManager.GetString("None")
        btnNone.ToolTip = rbTooltip
        Dim newItem As RibbonItem = btnNone
        CompTypeRibbon.Items.Add(newItem)

        For x As Integer = 0 To _ComponentTable.Rows.Count - 1
            Dim btn As RibbonButton = New RibbonButton()
            ' Column 1 of the table holds the type name. Name keeps it as read, while Text is
            ' trimmed, and the selection code elsewhere matches on Text.
            btn.Name = _ComponentTable.Rows(x).Item(1)
            btn.Text = _ComponentTable.Rows(x).Item(1).ToString.Trim
            btn.ToolTip = rbTooltip
            Dim newItem1 As RibbonItem = btn
            CompTypeRibbon.Items.Add(newItem1)
        Next x

        ' The Tag records which application the list was built for, so other code can tell which
        ' application the current list belongs to.
        CompTypeRibbon.Tag = ApplicationType
        CompTypeRibbon.Current = CompTypeRibbon.Items(0)
    End Sub
    ''' <summary>
    ''' Creates a tooltip with help turned off. PopulateComponentType creates one and shares it
    ''' across all the buttons it adds.
    ''' </summary>
    Private Function GetRibbonToolTip() As RibbonToolTip
        Dim rbTooltip As RibbonToolTip = New RibbonToolTip()
        rbTooltip.IsHelpEnabled = False

        Return rbTooltip
    End Function

    ''' <summary>
    ''' Resets the type combos for a new symbol. Ports hide the panel instead. Other types select
    ''' the first application, rebuild its component list, and preselect the type last remembered in
    ''' LibraryExplorer (ComponentTypeSymbol for components, ComponentTypeSubSystem otherwise),
    ''' falling back to None. Both combos are then enabled.
    ''' </summary>
    Public Sub SetDefaultApplicationAndComponentType(ByVal LibraryType As String, oResManager As ResManager)
        Try
            If LibraryType.ToUpperInvariant.Equals("PORT") Then
                HideComponentAndApplicationType(oResManager)
                Exit Sub
            End If

            Dim ribbonContol As RibbonControl = ComponentManager.Ribbon
            Dim tab As RibbonTab
            If oResManager.GetCurrentCulture.ToString = "en-US" Then
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_62CB5")
            Else
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_7B877")
            End If
            Dim panel As RibbonPanel = tab.FindPanel("ID_Type")
            Dim ApplicationRibbon As RibbonCombo = CType(panel.FindItem("ID_Application"), RibbonCombo)
            Dim CompTypeRibbon As RibbonCombo = CType(panel.FindItem("ID_ComponentType"), RibbonCombo)

            ''setting the component type and application type
            PopulateComponentType(ApplicationRibbon.Items(0).Text, CompTypeRibbon, LibraryType)
            ' Item 0 of the application combo is taken as the default application, and its
            ' component types are listed by the PopulateComponentType call just above.
            ApplicationRibbon.Current = ApplicationRibbon.Items(0)

            If LibraryType.ToUpperInvariant.Equals("COMPONENT") Then
                ' If the remembered type is not found in the rebuilt list, the selection stays on
                ' None, which PopulateComponentType already selected.
                If LibraryExplorer.ComponentTypeSymbol <> "" Then
                    For Each Item In CompTypeRibbon.Items
                        If Item.TEXT = LibraryExplorer.ComponentTypeSymbol Then
                            CompTypeRibbon.Current = Item
                        End If
                    Next
                Else
                    CompTypeRibbon.Current = CompTypeRibbon.Items(0)
                End If
            Else
                If LibraryExplorer.ComponentTypeSubSystem <> "" Then
                    For Each Item In CompTypeRibbon.Items
                        If Item.TEXT = LibraryExplorer.ComponentTypeSubSystem Then
                            CompTypeRibbon.Current = Item
                        End If
                    Next
                Else
                    CompTypeRibbon.Current = CompTypeRibbon.Items(0)
                End If
            End If

            panel.IsVisible = True
            CType(ApplicationRibbon, RibbonItem).IsEnabled = True
            CType(CompTypeRibbon, RibbonItem).IsEnabled = True

        Catch ex As Exception
            'Handle if any exception is there
        End Try
    End Sub

    ''' <summary>
    ''' Shows the type panel and enables or disables both combos together without changing their
    ''' contents or selection.
    ''' </summary>
    Public Sub SetComponentAndApplicationTypeState(ByVal isEnabled As Boolean, oResManager As ResManager)
        Try

            Dim ribbonContol As RibbonControl = ComponentManager.Ribbon
            Dim tab As RibbonTab
            If oResManager.GetCurrentCulture.ToString = "en-US" Then
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_62CB5")
            Else
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_7B877")
            End If
            Dim panel As RibbonPanel = tab.FindPanel("ID_Type")
            Dim ApplicationRibbon As RibbonCombo = CType(panel.FindItem("ID_Application"), RibbonCombo)
            Dim CompTypeRibbon As RibbonCombo = CType(panel.FindItem("ID_ComponentType"), RibbonCombo)


            panel.IsVisible = True
            CType(ApplicationRibbon, RibbonItem).IsEnabled = isEnabled
            CType(CompTypeRibbon, RibbonItem).IsEnabled = isEnabled

        Catch ex As Exception
            'Handle if any exception is there
        End Try
    End Sub

    ''' <summary>
    ''' Hides the whole type panel, as done for ports, which carry no application or component type.
    ''' </summary>
    Public Sub HideComponentAndApplicationType(oResManager As ResManager)
        Try
            Dim ribbonContol As RibbonControl = ComponentManager.Ribbon
            Dim tab As RibbonTab
            If oResManager.GetCurrentCulture.ToString = "en-US" Then
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_62CB5")
            Else
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_7B877")
            End If
            Dim panel As RibbonPanel = tab.FindPanel("ID_Type")

            panel.IsVisible = False
        Catch ex As Exception
            'Handle if any exception is there
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the display-format and solenoid-info buttons on the modify panel. For ports
    ''' the solenoid-info button is always hidden, whatever isVisible says.
    ''' </summary>
    Public Sub SetDisplayFormatAndSolenoidButtonVisibility(ByVal isVisible As Boolean, ByVal LibraryType As String, oResManager As ResManager)
        Try
            Dim ribbonContol As RibbonControl = ComponentManager.Ribbon
            Dim tab As RibbonTab
            If oResManager.GetCurrentCulture.ToString = "en-US" Then
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_62CB5")
            Else
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_7B877")
            End If
            Dim panel As RibbonPanel = tab.FindPanel("ID_Modify")
            Dim DisplayFormat As RibbonButton = CType(panel.FindItem("LibraryAddDisplayFormat"), RibbonButton)
            Dim SolInfoButton As RibbonButton = CType(panel.FindItem("SolInfo"), RibbonButton)

            CType(DisplayFormat, RibbonItem).IsVisible = isVisible
            If LibraryType.ToUpperInvariant.Equals("PORT") Then
                CType(SolInfoButton, RibbonItem).IsVisible = False
            Else
                CType(SolInfoButton, RibbonItem).IsVisible = isVisible
            End If

        Catch ex As Exception
            'Handle if any exception is there
        End Try
    End Sub

    ''' <summary>
    ''' Reads the text of the currently selected application and component type. If the ribbon,
    ''' panel or a selection is missing, the exception is absorbed and both ByRef values keep
    ''' whatever the caller passed in.
    ''' </summary>
    Public Sub GetApplicationAndComponentType(ByRef ApplicationType As String, ByRef ComponentType As String, oResManager As ResManager)
        Try

            Dim ribbonContol As RibbonControl = ComponentManager.Ribbon
            Dim tab As RibbonTab
            If oResManager.GetCurrentCulture.ToString = "en-US" Then
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_62CB5")
            Else
                tab = ribbonContol.FindTab("HYDRAWCAD.RBNU_240_7B877")
            End If
            Dim panel As RibbonPanel = tab.FindPanel("ID_Type")
            Dim ApplicationRibbon As RibbonCombo = CType(panel.FindItem("ID_Application"), RibbonCombo)
            Dim CompTypeRibbon As RibbonCombo = CType(panel.FindItem("ID_ComponentType"), RibbonCombo)


            ApplicationType = ApplicationRibbon.Current.Text
            ComponentType = CompTypeRibbon.Current.text

        Catch ex As Exception
            'Handle if any exception is there
        End Try
    End Sub
    ''' <summary>
    ''' Stores a value under a key in the document's UserData, replacing any earlier value, since
    ''' Add alone throws on a duplicate key.
    ''' </summary>
    Public Sub AddUserDataInDoc(ByVal oDoc As Document, ByVal Key As String, ByVal Val As Object)
        If oDoc.UserData.ContainsKey(Key) = True Then
            oDoc.UserData.Remove(Key)
        End If
        oDoc.UserData.Add(Key, Val)
    End Sub

    ''' <summary>
    ''' Returns the value stored under the key, or Nothing when the key is absent.
    ''' </summary>
    Public Function GetUserDataFromDoc(ByVal oDoc As Document, ByVal Key As String) As Object
        If oDoc.UserData.ContainsKey(Key) = True Then
            Return oDoc.UserData.Item(Key)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True when a command must not start. That is the case when the block editor is open,
    ''' which also prints a message, or, if CheckForActiveCommand is set, when CMDACTIVE is not
    ''' zero. Returns False only when neither applies.
    ''' </summary>
    Public Function CheckAlreadyOpenInBE(Optional CheckForActiveCommand As Boolean = True) As Boolean
        If IsOpenINBE() Then
            Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

            oDoc.Editor.WriteMessage("Command not allowed in Block Editor" & vbNewLine)
            Return True
        Else

            If CheckForActiveCommand Then
                ' CMDACTIVE is non-zero while any command, script or dialog is running, so this
                ' blocks starting work on top of it.
                If Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CMDACTIVE") <> "0" Then
                    Return True
                End If
            End If

            Return False
        End If
    End Function

    ''' <summary>
    ''' True when the BLOCKEDITOR system variable is 1, that is, while the block editor is open in
    ''' the current document.
    ''' </summary>
    Public Function IsOpenINBE() As Boolean
        Dim BEStatus As Integer = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR")
        If BEStatus = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds an item-ID tag to model space unless one of the selected entities is already an ITEM#
    ''' attribute definition. The tag goes at the bottom-right corner of the visible geometry,
    ''' scaled to inches when IsImperial is set, and everything is committed in one transaction.
    ''' </summary>
    Public Sub CheckAndInsertItemID(acDoc As Document, SelectedEntities() As ObjectId, IsImperial As Boolean)
        Dim ItemIDFound As Boolean = False
        Using acDocumentLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.Write,
                                                        Nothing, Nothing, False)
            Dim acTrans As Transaction
            acTrans = acDoc.Database.TransactionManager.StartTransaction
            Using acTrans
                Try
                    For p = 0 To SelectedEntities.Length - 1
                        Dim acObj As Entity
                        acObj = acTrans.GetObject(SelectedEntities(p), OpenMode.ForRead)
                        If TypeOf acObj Is AttributeDefinition Then
                            Dim Att As AttributeDefinition = acObj
                            If Att.Tag = "ITEM#" Then
                                ItemIDFound = True
                                Exit For
                            End If
                        End If
                    Next
                    If ItemIDFound = False Then
                        Dim Min(1) As Double
                        Dim Max(1) As Double
                        ' GetBoundingBox opens its own lock and transaction nested inside this one
                        ' and commits them before returning. The arrays are sized to two elements
                        ' here, which it requires.
                        GetBoundingBox(acDoc, Max, Min)
                        ' (MaxX, MinY) is the lower-right corner. For example, geometry from (0,
                        ' 0) to (50, 30) gives (50, 0, 0).
                        Dim itemptY = New Point3d(Max(0), Min(1), 0)
                        InsertItemID(acTrans, acDoc, itemptY, "EditSymbol", IsImperial)
                    End If

                    acTrans.Commit()
                Catch
                    acTrans.Abort()
                End Try
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Computes the union of the extents of every visible model-space entity except attribute
    ''' definitions and references, and writes X and Y into the caller's two-element arrays. If
    ''' nothing qualifies, the arrays keep their previous values. The screen is refreshed and the
    ''' lock released even on failure.
    ''' </summary>
    Public Sub GetBoundingBox(ByVal acDoc As Document, ByRef maxBoundryExt() As Double, ByRef minBoundryExt() As Double)
        Dim acTrans As Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim acDocumentLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.Write, Nothing, Nothing, False)
        Try
            Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
            Dim acEnt As Entity
            Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
            Dim IsFirst As Boolean = True
            While acBlkTblRecEnum.MoveNext()
                acEnt = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)
                If TypeOf acEnt Is AttributeDefinition Or TypeOf acEnt Is AttributeReference Then
                    'Attributes are not part of the bounding box
                ElseIf acEnt.Visible = True Then
                    ' GeometricExtents can throw for entities without extents. In that case the
                    ' Catch aborts and the arrays keep whatever had been gathered so far.
                    Dim ext As Extents3d = acEnt.GeometricExtents
                    If IsFirst = True Then
                        minBoundryExt(0) = ext.MinPoint.X
                        minBoundryExt(1) = ext.MinPoint.Y
                        maxBoundryExt(0) = ext.MaxPoint.X
                        maxBoundryExt(1) = ext.MaxPoint.Y
                        IsFirst = False
                    Else
                        If ext.MinPoint.X <= minBoundryExt(0) Then
                            minBoundryExt(0) = ext.MinPoint.X
                        End If
                        If ext.MinPoint.Y <= minBoundryExt(1) Then
                            minBoundryExt(1) = ext.MinPoint.Y
                        End If
                        If ext.MaxPoint.X >= maxBoundryExt(0) Then
                            maxBoundryExt(0) = ext.MaxPoint.X
                        End If
                        If ext.MaxPoint.Y >= maxBoundryExt(1) Then
                            maxBoundryExt(1) = ext.MaxPoint.Y
                        End If
                    End If
                End If
            End While
            acBlkTblRec.DowngradeOpen()
            acBlkTblRec.Dispose()
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acDoc.Editor.UpdateScreen()
            acDocumentLock.Dispose()
            acTrans.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the library's ItemID drawing into model space at Point and explodes it there. It
    ''' creates a block named ItemID the first time and reuses it afterwards. A missing library file
    ''' shows a message titled with the resource text for CalledFrom and returns False; any other
    ''' failure also returns False.
    ''' </summary>
    Public Function InsertItemID(ByVal acTrans As Transaction, ByVal acDoc As Document, ByVal Point As Point3d, ByVal CalledFrom As String, Optional ByVal isImperial As Boolean = False) As Boolean
        Dim RetVal As Boolean
        Dim oResManager As ResManager = New ResManager()
        Dim ObjUtility As New CUtility
        Dim nItemIDToPath As String = ObjUtility.SymbolLibraryPath & "\Miscellaneous Symbols\dwg\ItemID.dwg"
        If Not File.Exists(nItemIDToPath) Then
            MsgBox(oResManager.GetString("ItemIDNotExistInLibrary"), MsgBoxStyle.ApplicationModal, oResManager.GetString(CalledFrom))
            RetVal = False
        Else
            Try
                Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim ItemIDObjID As ObjectId = Nothing
                ' Checking for an existing ItemID block avoids re-reading the library file and
                ' adding a duplicate definition on later calls.
                If Not acBlkTbl.Has("ItemID") Then
                    'Reading The Model from the Symbol library
                    Using acEDB As New Database(False, True)
                        acEDB.ReadDwgFile(nItemIDToPath, FileShare.Read, True, "")
                        ItemIDObjID = acDoc.Database.Insert(String.Empty, acEDB, True)
                        Dim ItemIDBlock As BlockTableRecord = acTrans.GetObject(ItemIDObjID, OpenMode.ForWrite)
                        ItemIDBlock.Name = "ItemID"
                        ItemIDBlock.DowngradeOpen()
                        ItemIDBlock.Dispose()
                    End Using
                Else
                    ItemIDObjID = acBlkTbl("ItemID")
                End If
                ' Add the new block reference to the model space and the transaction
                Dim blockRef As New BlockReference(Point, ItemIDObjID)
                acBlkTblRec.AppendEntity(blockRef)
                acTrans.AddNewlyCreatedDBObject(blockRef, True)
                ' The unrounded factor 1/25.4 is used here, so a 10-unit tag becomes about 0.3937
                ' units in an Imperial drawing.
                If isImperial = True Then
                    blockRef.ScaleFactors = New Scale3d(0.03937007874015748)
                End If
                ' Exploding copies the tag's entities, including the ITEM# attribute definition,
                ' into model space. The temporary reference is erased so only those copies remain.
                blockRef.ExplodeToOwnerSpace()
                blockRef.Erase()
                acBlkTblRec.DowngradeOpen()
                acBlkTblRec.Dispose()
                RetVal = True
            Catch ex As Exception
            End Try
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' True while the document has an active long transaction, which is what a reference being
    ''' edited in place sets up.
    ''' </summary>
    Public Function IsRefEditMode(ByVal acDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
        Dim objId As ObjectId = Autodesk.AutoCAD.ApplicationServices.Core.Application.LongTransactionManager.CurrentLongTransactionFor(acDoc)
        If objId <> ObjectId.Null Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the GRIDUNIT system variable, which belongs to the active document, so the argument
    ''' does not affect the result.
    ''' </summary>
    Public Function GetGridSpacingOfDrawing(oDocs As Document) As Point2d
        Return CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("GRIDUNIT"), Point2d)
    End Function

    ''' <summary>
    ''' Restores the grid, snap and linetype scale captured when editing began, using ToDefault True
    ''' so the values are applied unchanged. Nothing happens when the edit record is missing or
    ''' lacks grid or snap values.
    ''' </summary>
    Public Sub SetgridSpacingAndLTS(oDoc As Document)
        Dim gridSpacing As String = ""
        Dim LTS As Double = 0
        Dim UnitSpacing As String = ""
        GetOriginalDrawingUnits(gridSpacing, LTS, UnitSpacing)
        If gridSpacing <> "" AndAlso UnitSpacing <> "" Then
            SetgridSpacingAndLTS(oDoc, CDbl(gridSpacing), LTS, CDbl(UnitSpacing), "COMPONENT", True)
        End If

    End Sub

    ''' <summary>
    ''' Applies grid and snap spacing to both axes and sets the linetype scale; subsystem libraries
    ''' are left unchanged. In symbol-edit mode (ToDefault False), an Imperial drawing has all three
    ''' values divided by 25.4 first. For example, grid 2 and LTS 1 become 0.07874 and 0.03937. Any
    ''' failure is silently ignored.
    ''' </summary>
    Public Sub SetgridSpacingAndLTS(oDoc As Document, gridspc As Double, LTS As Double, UnitSpc As Double, LibraryType As String, ToDefault As Boolean)
        Dim acDocumentLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.Write,
                                                       Nothing, Nothing, False)
        Using acDocumentLock
            Try
                Dim gridSpacing As Point2d = New Point2d(CDbl(gridspc), CDbl(gridspc))
                Dim gridUnitSpacing As Point2d = New Point2d(CDbl(UnitSpc), CDbl(UnitSpc))
                If LibraryType.ToUpperInvariant <> "SUBSYSTEM" Then
                    If ToDefault = False Then '' In Symbol Edit
                        Dim oSettings = HyDrawCAD2024_Utility.CUtility.ReadData(oDoc)
                        ' Only the symbol-edit path converts values; the reset path applies the
                        ' stored values exactly as saved.
                        If oSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                            gridSpacing = New Point2d(CDbl(gridSpacing.X / 25.4),
                                                      CDbl(gridSpacing.Y / 25.4))
                            gridUnitSpacing = New Point2d(CDbl(gridUnitSpacing.X / 25.4),
                                                          CDbl(gridUnitSpacing.Y / 25.4))
                            LTS = LTS / 25.4

                        End If
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("GRIDUNIT", gridSpacing)
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("SNAPUNIT", gridUnitSpacing)
                        'Changes to Ensure Original Drawing Units Are Restored After Editing a Symbol in the Symbol Editor When Reopened
                        oDoc.Database.Ltscale = LTS
                    Else '' Reset DefaultValue
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("GRIDUNIT", gridSpacing)
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("SNAPUNIT", gridUnitSpacing)
                        'Changes to Ensure Original Drawing Units Are Restored After Editing a Symbol in the Symbol Editor When Reopened
                        oDoc.Database.Ltscale = LTS
                    End If
                End If
            Catch ex As Exception
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' True whenever the active drawing has an edit Xrecord, which AddExtensionData creates and
    ''' DeleteExtensionData removes.
    ''' </summary>
    Public Function IsOpenForEditing() As Boolean
        Dim ResBuf As ResultBuffer = ReadDocumentXData(EditXRecordName)
        If ResBuf IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the library type stored in position 3 of the edit Xrecord. It returns an empty
    ''' string when there is no record or the record is too short.
    ''' </summary>
    Public Function GetLibraryModeInEdit() As String
        Dim Mode As String = ""
        Try
            Dim ResBuf As ResultBuffer = ReadDocumentXData(EditXRecordName)
            If ResBuf IsNot Nothing Then
                Dim xDataArray() As TypedValue = ResBuf.AsArray()
                Mode = xDataArray(3).Value
            End If
        Catch ex As Exception

        End Try
        Return Mode
    End Function

    ''' <summary>
    ''' Returns the edit-mode number from position 1 as text, for example "3" for IsEditSymbol. It
    ''' also fills LibraryType from position 3 and EditType from position 7, the editor-type number
    ''' as text. It returns an empty string when there is no record; on a read error it also returns
    ''' empty, though LibraryType or EditType may already be filled.
    ''' </summary>
    Public Function ReadEditModeFromXData(ByRef LibraryType As String, ByRef EditType As String) As String
        Try
            Dim ResBuf As ResultBuffer = ReadDocumentXData(EditXRecordName)
            If ResBuf IsNot Nothing Then
                Dim xDataArray() As TypedValue = ResBuf.AsArray()
                LibraryType = xDataArray(3).Value.ToString
                EditType = xDataArray(7).Value.ToString
                Return xDataArray(1).Value.ToString
            End If
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Unpacks all eight edit-record values in stored order. Values are assigned one at a time, so
    ''' if the record is shorter or a conversion fails, earlier ByRef values are set and the rest
    ''' keep what the caller passed. Numbers stored as text are converted back to their types on
    ''' assignment.
    ''' </summary>
    Public Sub GetEditXData(ByRef editmode As EditMode, ByRef dwgFilePath As String, ByRef GridSpacing As String, ByRef LibraryType As String,
                            ByRef IsSearchedSymbol As String, ByRef LTS As Double, ByRef UnitSpace As String, ByRef EditType As EditorType)

        Dim ResBuf As ResultBuffer = ReadDocumentXData(EditXRecordName)
        Try
            If ResBuf IsNot Nothing Then
                Dim xDataArray() As TypedValue = ResBuf.AsArray()
                dwgFilePath = xDataArray(0).Value
                editmode = xDataArray(1).Value.ToString()
                GridSpacing = xDataArray(2).Value
                LibraryType = xDataArray(3).Value
                IsSearchedSymbol = xDataArray(4).Value
                LTS = xDataArray(5).Value
                UnitSpace = xDataArray(6).Value
                EditType = xDataArray(7).Value.ToString()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub GetOriginalDrawingUnits(ByRef GridSpacing As String, ByRef LTS As Double, ByRef UnitSpacing As String)
        ' Returns the grid, linetype-scale and snap values captured at the start of editing
        ' (positions 2, 5 and 6). When there is no record, the ByRef values are left untouched.
        Dim ResBuf As ResultBuffer = ReadDocumentXData(EditXRecordName)
        Try
            If ResBuf IsNot Nothing Then
                Dim xDataArray() As TypedValue = ResBuf.AsArray()
                GridSpacing = xDataArray(2).Value
                LTS = xDataArray(5).Value
                UnitSpacing = xDataArray(6).Value
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads a host environment setting into a 1024-character buffer filled with NUL characters.
    ''' The buffer is returned as is, full length and untrimmed, and Nothing is returned only when
    ''' the native call reports -5001.
    ''' </summary>
    Private Function GetEnv(envName As String) As String
        Dim sb As New String(Chr(0), 1024)
        Dim res As Integer = acedGetEnv(envName, sb)
        If res = -5001 Then
            Return Nothing
        Else
            Return sb
        End If
    End Function

    'Return Chr(0) for Null. chr(0) will be used to SetEnv
    Private Function SetEnv(envName As String, newValue As String) As String
        ' Writes a host environment setting and echoes newValue back, or returns Nothing when the
        ' native call reports -5001.
        Dim res As Integer = acedSetEnv(envName, newValue)
        If res = -5001 Then
            Return Nothing
        Else
            Return newValue
        End If
    End Function

    ''' <summary>
    ''' Reads all three colour blocks, replaces only the block-editor major and minor grid colours,
    ''' and writes them back. The values are not saved first, so
    ''' ChangeBlockEditorColorToOriginalValue restores only what ChangeBlockEditorColor saved.
    ''' </summary>
    Public Sub ChangeGridColor()
        Dim acColorSettingsEx2New As AcColorSettingsEx2
        Dim acColorSettingsEx As AcColorSettingsEx
        Dim aColorSettings As AcColorSettings
        acedGetCurrentColorsEx2(aColorSettings, acColorSettingsEx, acColorSettingsEx2New)
        acColorSettingsEx2New.dwBEditGridMajorLines = (CType(16514043.ToString, UInteger))
        acColorSettingsEx2New.dwBEditGridMinorLines = (CType(5329233.ToString, UInteger))

        acedSetCurrentColorsEx2(aColorSettings, acColorSettingsEx, acColorSettingsEx2New)
    End Sub


    ''' <summary>
    ''' Saves the current block-editor background, crosshair and grid colours into the module
    ''' fields, then applies fixed editing colours through the Ex2 set call. Calling it twice before
    ''' a restore overwrites the saved originals with the editing colours. The rubber-band colour is
    ''' changed but not saved, so the restore leaves it changed.
    ''' </summary>
    <SuppressUnmanagedCodeSecurity>
    Public Sub ChangeBlockEditorColor()
        Try
            Dim acColorSettingsEx2 As New AcColorSettingsEx2()
            Dim acColorSettingsEx As New AcColorSettingsEx()
            Dim aColorSettings As New AcColorSettings()
            Dim BoolRes As Boolean = acedGetCurrentColorsEx2(aColorSettings, acColorSettingsEx, acColorSettingsEx2)

            ' These fields are the only saved copy of the user's colours, and
            ' ChangeBlockEditorColorToOriginalValue reads them back.
            BEBackColor = aColorSettings.dwBEditBkColor
            BECrossHairColor = aColorSettings.dwBEditCrossHairColor
            BEMajorGridColor = acColorSettingsEx2.dwBEditGridMajorLines
            BEMinorGridColor = acColorSettingsEx2.dwBEditGridMinorLines

            ' Each value is written as an Integer literal, converted to text and then to UInteger,
            ' so the stored number equals the literal.
            aColorSettings.dwBEditBkColor = CType(3355443.ToString, UInteger)
            aColorSettings.dwBEditCrossHairColor = CType(16777215.ToString, UInteger)
            acColorSettingsEx2.dwBEditGridMajorLines = (CType(5987163.ToString, UInteger))
            acColorSettingsEx2.dwBEditGridMinorLines = (CType(5329233.ToString, UInteger))
            acColorSettingsEx2.dwBEditRubberBandLineColor = (CType(5329233.ToString, UInteger))

            Dim BoolRes1 As Boolean = acedSetCurrentColorsEx2(aColorSettings, acColorSettingsEx, acColorSettingsEx2)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Puts back the crosshair and grid colours saved by ChangeBlockEditorColor through the Ex2 set
    ''' call, then restores the background separately through the BEditBackground environment
    ''' setting. Without a previous ChangeBlockEditorColor call, the fields are zero and zeros are
    ''' written.
    ''' </summary>
    Public Sub ChangeBlockEditorColorToOriginalValue()
        Try
            Dim acColorSettingsEx2 As New AcColorSettingsEx2()
            Dim acColorSettingsEx As New AcColorSettingsEx()
            Dim aColorSettings As New AcColorSettings()
            Dim BoolRes As Boolean = acedGetCurrentColorsEx2(aColorSettings, acColorSettingsEx, acColorSettingsEx2)

            aColorSettings.dwBEditCrossHairColor = BECrossHairColor
            acColorSettingsEx2.dwBEditGridMinorLines = BEMinorGridColor
            acColorSettingsEx2.dwBEditGridMajorLines = BEMajorGridColor

            Dim BoolRes1 As Boolean = acedSetCurrentColorsEx2(aColorSettings, acColorSettingsEx, acColorSettingsEx2)
            ' The saved UInteger background colour is converted to decimal text when passed as the
            ' environment value.
            SetEnv("BEditBackground", BEBackColor)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves the given entities so the current INSBASE point lands on the origin, then sets INSBASE
    ''' to the origin. For example, with INSBASE at (10, 5, 0) every entity moves by (-10, -5, 0).
    ''' Entities are not moved when INSBASE is already the origin. A failure stops the loop partway,
    ''' but INSBASE is still reset.
    ''' </summary>
    Public Sub MoveAllEntitytoOrigin(NewDocument As Document, acTrans As Transaction, objidcol As ObjectIdCollection)
        ' Get the old insertion base point:
        Dim basePt As Point3d
        basePt = CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("INSBASE"), Point3d)
        Dim mat As Matrix3d
        Dim OriginPt As New Point3d(0.0, 0.0, 0.0)
        ' INSBASE is a system variable of the active document, so the base point comes from there
        ' rather than from NewDocument.
        mat = Matrix3d.Displacement(basePt.GetVectorTo(OriginPt))
        Try
            For Each objId As ObjectId In objidcol
                Dim acEnt As Entity = acTrans.GetObject(objId, OpenMode.ForWrite)
                ' Move ent only if the basepoint is not an origin point.
                If Not basePt.IsEqualTo(Point3d.Origin) Then
                    acEnt.TransformBy(mat)
                End If
                acEnt.DowngradeOpen()
                acEnt.Dispose()
            Next
        Catch ex As Exception

        End Try
        ' Set the new insertion base point:
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSBASE", OriginPt)
    End Sub

    ''' <summary>
    ''' Sets every model-space entity to colour index 7, recursing through nested block definitions
    ''' and their attribute references, and turns off the PORT_SYM layer. There is no Catch, so an
    ''' exception propagates and disposing the uncommitted transaction discards every change.
    ''' </summary>
    Public Sub ChangeSymbolToNonColor(CurrentDocs As Document)
        Using ActiveTrans As Transaction = CurrentDocs.Database.TransactionManager.StartTransaction()
            Dim acBlkTbl As BlockTable
            Dim acBlkTblRec As BlockTableRecord
            Dim acBlkTblRecEnum As BlockTableRecordEnumerator

            acBlkTbl = ActiveTrans.GetObject(CurrentDocs.Database.BlockTableId, OpenMode.ForRead)


            acBlkTblRec = ActiveTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            acBlkTblRecEnum = acBlkTblRec.GetEnumerator()

            While acBlkTblRecEnum.MoveNext
                Dim acEnt As Entity = ActiveTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForWrite)
                ' Entities are opened for write one at a time and closed right after, so only the
                ' current one is held open during the loop.
                acEnt.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
                If TypeOf (acEnt) Is BlockReference Then
                    ChangeBlockEnityColorToMonoChrome(ActiveTrans, CType(acEnt, BlockReference))
                End If
                acEnt.DowngradeOpen()
                acEnt.Dispose()
            End While

            Dim acLyrTbl As LayerTable
            acLyrTbl = ActiveTrans.GetObject(CurrentDocs.Database.LayerTableId, OpenMode.ForRead)

            Dim acLyrTblRec As LayerTableRecord
            For Each acObjId As ObjectId In acLyrTbl
                acLyrTblRec = ActiveTrans.GetObject(acObjId, OpenMode.ForRead)
                ' Turning PORT_SYM off hides every entity on that layer without erasing anything.
                If acLyrTblRec.Name = "PORT_SYM" Then
                    acLyrTblRec.UpgradeOpen()
                    acLyrTblRec.IsOff = True
                    acLyrTblRec.DowngradeOpen()
                End If

                acLyrTblRec.Dispose()
            Next

            acBlkTblRec.Dispose()
            ActiveTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Recolours a block reference, its attribute references and every entity in its definition to
    ''' index 7, recursing into nested references. The definition is shared, so every other
    ''' reference to the same block in the drawing changes too, and a definition used several times
    ''' is processed several times.
    ''' </summary>
    Private Sub ChangeBlockEnityColorToMonoChrome(acTrans As Transaction, Blkref As BlockReference)
        Blkref.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
        Dim attColl As AttributeCollection = Blkref.AttributeCollection
        For I = 0 To attColl.Count - 1
            Dim attRef As AttributeReference = acTrans.GetObject(attColl.Item(I), OpenMode.ForWrite)
            attRef.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
            attRef.DowngradeOpen()
            attRef.Dispose()
        Next

        Dim acBlkTblRec As BlockTableRecord
        Dim acBlkTblRecEnum As BlockTableRecordEnumerator
        acBlkTblRec = acTrans.GetObject(Blkref.BlockTableRecord, OpenMode.ForWrite)
        acBlkTblRecEnum = acBlkTblRec.GetEnumerator()
        While acBlkTblRecEnum.MoveNext
            Dim acEnt As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForWrite)
            acEnt.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.None, 7)
            If TypeOf (acEnt) Is BlockReference Then
                ChangeBlockEnityColorToMonoChrome(acTrans, CType(acEnt, BlockReference))
            End If
            acEnt.DowngradeOpen()
            acEnt.Dispose()
        End While
        acBlkTblRec.DowngradeOpen()
        acBlkTblRec.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the first model-space DBPoint that carries InsertionPoint XData, sets PDMODE and
    ''' PDSIZE from XData positions 1 and 2, erases the point and returns where it was. Position 0
    ''' holds the application name. If no such point exists, the result is the origin and nothing is
    ''' erased.
    ''' </summary>
    Public Function GetInsertionPointFromDBPoint(oDoc As Document) As Point3d
        Dim rb As ResultBuffer = New ResultBuffer
        Dim InsertionPt As Point3d = New Point3d(0, 0, 0)
        Using acDocumentLock As DocumentLock = oDoc.LockDocument(DocumentLockMode.Write,
                                                       Nothing, Nothing, False)
            Dim acTrans As Transaction
            acTrans = oDoc.Database.TransactionManager.StartTransaction
            Using acTrans

                Try
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(oDoc.Database.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                    Dim acBlkRecEnumObj As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                    While acBlkRecEnumObj.MoveNext = True
                        Dim acEnt As Entity
                        acEnt = acTrans.GetObject(acBlkRecEnumObj.Current, OpenMode.ForRead)
                        If TypeOf (acEnt) Is DBPoint Then
                            Dim dbint As DBPoint = CType(acEnt, DBPoint)
                            rb = acEnt.GetXDataForApplication("InsertionPoint")
                            If rb IsNot Nothing Then
                                Dim XObject As Object = Nothing
                                ' Looping through the result and reading XData
                                Dim xDataArray() As TypedValue = rb.AsArray()
                                Try
                                    ' A malformed or short XData list only skips the point-style
                                    ' restore; the position is still read and the marker erased.
                                    oDoc.Database.Pdmode = CType(xDataArray(1).Value, Integer)
                                    oDoc.Database.Pdsize = CDbl(xDataArray(2).Value)
                                Catch ex As Exception

                                End Try
                                InsertionPt = dbint.Position
                                dbint.UpgradeOpen()
                                dbint.Erase()
                                Exit While
                            End If
                        End If
                    End While
                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using

        End Using

        Return InsertionPt
    End Function

    ''' <summary>
    ''' Passing a Nothing array clears the editor's implied (pick-first) selection.
    ''' </summary>
    Public Sub ClearSelectionInDrawing()
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim objIds() As ObjectId = Nothing
        oDoc.Editor.SetImpliedSelection(objIds)

    End Sub

    ''' <summary>
    ''' Shifts the symbol so its insertion-point marker lands on the origin, then erases the marker.
    ''' For example, a marker at (20, 10) moves every other entity by (-20, -10). Outside nested
    ''' edits, the marker's XData also restores PDMODE and PDSIZE. Without a marker nothing moves,
    ''' and any failure aborts every change.
    ''' </summary>
    Public Sub ChangeInsertionPointInEditSymbol(EditingDocument As Document, IsNested As Boolean)
        Dim odocLock As DocumentLock
        Dim acTrans As Transaction
        Try
            odocLock = EditingDocument.LockDocument()
            acTrans = EditingDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim InsertionBasePoint As Point3d = New Point3d(0, 0, 0)
                Dim ObjIDCol As New ObjectIdCollection
                Dim HasInsertPoint As Boolean = False
                Dim acBlkTbl As BlockTable
                Dim acBlkTblRec As BlockTableRecord


                acBlkTbl = acTrans.GetObject(EditingDocument.Database.BlockTableId, OpenMode.ForRead)

                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                Dim acBlkTblRecEnum As BlockTableRecordEnumerator = acBlkTblRec.GetEnumerator()
                Dim oldInsertionPt As Point3d = New Point3d(0.0, 0.0, 0.0)
                While acBlkTblRecEnum.MoveNext
                    Dim acEnt As Entity = acTrans.GetObject(acBlkTblRecEnum.Current, OpenMode.ForRead)

                    ' DBPoints without InsertionPoint XData go through neither branch below, so
                    ' they are neither collected nor moved.
                    If TypeOf (acEnt) Is DBPoint Then
                        Dim dbint As DBPoint = CType(acEnt, DBPoint)
                        Dim rb As ResultBuffer = acEnt.GetXDataForApplication("InsertionPoint")
                        If rb IsNot Nothing Then
                            If IsNested = False Then
                                Dim XObject As Object = Nothing
                                ' Looping through the result and reading XData
                                Dim xDataArray() As TypedValue = rb.AsArray()
                                Try
                                    EditingDocument.Database.Pdmode = CType(xDataArray(1).Value, Integer)
                                    EditingDocument.Database.Pdsize = CDbl(xDataArray(2).Value)
                                Catch ex As Exception

                                End Try
                            End If
                            HasInsertPoint = True
                            '' Update the Insertion Point Delete The Object
                            oldInsertionPt = dbint.Position
                            dbint.UpgradeOpen()
                            dbint.Erase()
                        End If
                    Else
                        ' In one pass, entities before the marker are collected to be moved after
                        ' the loop, while entities after it are moved immediately. Both get the
                        ' same displacement once the marker's position is known.
                        If HasInsertPoint = False Then
                            ObjIDCol.Add(acBlkTblRecEnum.Current)
                        Else
                            If InsertionBasePoint <> oldInsertionPt Then
                                Dim mat As Matrix3d = Matrix3d.Displacement(oldInsertionPt.GetVectorTo(InsertionBasePoint))
                                acEnt.UpgradeOpen()
                                acEnt.TransformBy(mat)
                                acEnt.DowngradeOpen()

                            End If
                        End If
                    End If
                End While

                ' The displacement is skipped when the marker already sits at the origin, so
                ' nothing is transformed needlessly.
                If HasInsertPoint Then

                    ''Transform all the entites
                    If InsertionBasePoint <> oldInsertionPt Then
                        Dim mat As Matrix3d = Matrix3d.Displacement(oldInsertionPt.GetVectorTo(InsertionBasePoint))
                        For Each objID In ObjIDCol
                            Dim acEnt As Entity = acTrans.GetObject(objID, OpenMode.ForWrite)
                            acEnt.TransformBy(mat)
                            acEnt.DowngradeOpen()
                        Next
                    End If
                End If
                acTrans.Commit()

            Catch ex As Exception
                acTrans.Abort()
            Finally
                acTrans.Dispose()
                odocLock.Dispose()
            End Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Selects every entity the editor can reach. It returns their IDs when the result status is
    ''' 5100; for any other status the array stays Nothing, which callers must check.
    ''' </summary>
    Public Function SelectEntities(oActiveDocument As Document) As ObjectId()
        Dim oEditor As Editor
        oEditor = oActiveDocument.Editor
        Dim acPSRes As Autodesk.AutoCAD.EditorInput.PromptSelectionResult =
            oEditor.SelectAll()

        Dim returnSelection() As ObjectId

        ' The selection set is read twice; only GetObjectIds is used for the result.
        If acPSRes.Status = 5100 Then
            Dim acSSet As Autodesk.AutoCAD.EditorInput.SelectionSet =
            acPSRes.Value

            returnSelection = acPSRes.Value.GetObjectIds()
        End If

        Return returnSelection
    End Function

    ''' <summary>
    ''' Same as SelectEntities but filtered to INSERT entities, so only block references come back.
    ''' It returns Nothing when none are found or the selection fails.
    ''' </summary>
    Public Function SelectBlock(oActiveDocument As Document) As ObjectId()
        Dim oEditor As Editor
        oEditor = oActiveDocument.Editor

        Dim acTypValAr(0) As TypedValue

        ' A single-entry filter on DxfCode.Start matches entity type names, here INSERT for block
        ' references.
        acTypValAr.SetValue(New TypedValue(DxfCode.Start, "INSERT"), 0)
        Dim acSelFtr As New Autodesk.AutoCAD.EditorInput.SelectionFilter(acTypValAr)

        Dim acPSRes As Autodesk.AutoCAD.EditorInput.PromptSelectionResult =
       oEditor.SelectAll(acSelFtr)

        Dim returnSelection() As ObjectId
        If acPSRes.Status = 5100 Then
            Dim acSSet As Autodesk.AutoCAD.EditorInput.SelectionSet =
            acPSRes.Value

            returnSelection = acPSRes.Value.GetObjectIds()
        End If

        Return returnSelection
    End Function

    ''' <summary>
    ''' For each selected entity, valid symbols and connectors get child-component XData written
    ''' through SymbolProperty. Viewports among the rest are collected and removed from AllObjects
    ''' when it is given. All XData writes are committed together, and a failure aborts them all.
    ''' </summary>
    Public Sub UpdateHandlesInSelfXdata(oActiveDocument As Document, SelectedEntities() As ObjectId, Optional AllObjects As ObjectIdCollection = Nothing)
        Dim SymProp = New SymbolProperty(oActiveDocument)
        Dim nestedAttach As New ObjectIdCollection
        Using oActiveDocument.LockDocument
            Dim acTrans As Transaction
            acTrans = oActiveDocument.Database.TransactionManager.StartTransaction()
            Using acTrans
                Try
                    For p = 0 To SelectedEntities.Length - 1
                        If SymProp.IsValidSymbol(SelectedEntities(p)) Then
                            Dim ent As Entity = acTrans.GetObject(SelectedEntities(p), OpenMode.ForRead)
                            ent.UpgradeOpen()
                            SymProp.AddXDataToChildComponent(ent)
                            ent.DowngradeOpen()
                        Else
                            'It should not be validsymbol but if it is not hydraw connector then it should be visualbasic nested . 
                            Dim acObj As Entity
                            acObj = acTrans.GetObject(SelectedEntities(p), OpenMode.ForRead)
                            If SymProp.IsHyDrawConnector(acObj) = True Then
                                acObj.UpgradeOpen()
                                SymProp.AddXDataToChildComponent(acObj)
                                acObj.DowngradeOpen()
                            End If

                            ' Viewport IDs are removed from the caller's AllObjects collection; a
                            ' failure there is swallowed so it cannot undo the XData already
                            ' written.
                            If TypeOf acObj Is Viewport Then
                                nestedAttach.Add(acObj.ObjectId)
                            End If
                        End If
                    Next

                    Try
                        If AllObjects IsNot Nothing Then
                            For Each id In nestedAttach

                                AllObjects.Remove(id)
                            Next
                        End If

                    Catch ex As Exception

                    End Try

                    acTrans.Commit()
                Catch ex As Exception
                    acTrans.Abort()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Sets the solenoid description layers to match the drawing unit. Imperial shows
    ''' ISO_TEX_DES_US and hides ISO_TEX_DES_EU; Metric does the reverse. It runs only when the
    ''' nested-block record holds exactly one value, and every layer is opened for write while the
    ''' two names are looked for.
    ''' </summary>
    Public Sub ChangeSolenoidNamingAfterEdit(acDoc As Document)

        If GetNestedBlockListCount(acDoc) = 1 Then
            Dim oSettings = HyDrawCAD2024_Utility.CUtility.ReadData(acDoc)
            Dim IsImperial As Boolean = False
            If oSettings.DrawingUnit = Settings.EnumUnitType.Imperial Then
                IsImperial = True
            End If
            Dim acDocumentLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.Write,
                                       Nothing, Nothing, False)
            Using acDocumentLock
                Dim acTrans As Transaction
                acTrans = acDoc.Database.TransactionManager.StartTransaction
                Dim acLyrTbl As LayerTable
                Dim acLyrTblRec As LayerTableRecord
                Using acTrans
                    Try

                        acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

                        For Each acObjId As ObjectId In acLyrTbl
                            acLyrTblRec = acTrans.GetObject(acObjId,
                                                  OpenMode.ForWrite)
                            ' This reverses the both-visible state that OpenSymbolInBlockEditor
                            ' set through ChangeSolinoidLayerState, so only one unit's text shows
                            ' after editing.
                            If acLyrTblRec.Name = "ISO_TEX_DES_EU" Then
                                acLyrTblRec.IsOff = IsImperial
                            ElseIf acLyrTblRec.Name = "ISO_TEX_DES_US" Then
                                acLyrTblRec.IsOff = Not (IsImperial)
                            End If

                            acLyrTblRec.DowngradeOpen()
                        Next

                        acTrans.Commit()
                    Catch ex As Exception
                        acTrans.Abort()
                    End Try
                End Using
            End Using
        End If


    End Sub

    ''' <summary>
    ''' Zoom to Extent for the bounding area using the diagonal point coordinate
    ''' </summary>
    ''' <param name="minBoundExt">Left Lower Corner Coordinate</param>
    ''' <param name="maxBoundExt">Right Upper Corner Coordinate</param>
    ''' <remarks></remarks>
    Public Sub ZoomToExtents(odoc As Document,
                             minBoundExt() As Double, maxBoundExt() As Double)
        ' The view's centre is the midpoint of the corners, and its width and height are their
        ' absolute differences, so the corner order does not matter. For example, (0, 0) and (100,
        ' 50) give centre (50, 25), width 100 and height 50. Any failure is ignored.
        Try

            'Avoid error in Nctools.
            If minBoundExt.Length < 2 OrElse maxBoundExt.Length < 2 Then
                Exit Sub
            End If

            Dim oEditor As Editor = odoc.Editor

            Dim ViewPort As New Autodesk.AutoCAD.DatabaseServices.ViewTableRecord()
            Dim dbMin As Point3d = New Point3d(minBoundExt(0), minBoundExt(1), 0)
            Dim dbMax As Point3d = New Point3d(maxBoundExt(0), maxBoundExt(1), 0)
            ' Compute the the center point of viewport area
            ViewPort.CenterPoint = New Point2d((dbMin.X + dbMax.X) / 2, (dbMin.Y + dbMax.Y) / 2)
            ' Compute the viewport width and height
            Dim vWidth As Double = Math.Abs(dbMax.X - dbMin.X)
            Dim vHeight As Double = Math.Abs(dbMax.Y - dbMin.Y)
            ViewPort.Width = vWidth
            ViewPort.Height = vHeight
            oEditor.SetCurrentView(ViewPort)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Records each layer's colour index as text in layer XData, registering the application name
    ''' first because XData needs a registered name. ReadLayerColorFromLayerXData later reads it
    ''' back. Any failure aborts all writes, and no document lock is taken here.
    ''' </summary>
    Public Sub GenerateLayerXDataForEdit(acDoc As Document)
        Using acTransZero As OpenCloseTransaction = acDoc.Database.TransactionManager.StartOpenCloseTransaction
            Try

                Dim acRgAppTbl As RegAppTable
                acRgAppTbl = acTransZero.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForRead)

                ' The table is opened again for write only when the name is missing, so a drawing
                ' that already has it is only read here.
                If acRgAppTbl.Has("HyDrawEditLayerData") = False Then
                    acRgAppTbl = acTransZero.GetObject(acDoc.Database.RegAppTableId, OpenMode.ForWrite)
                    Dim acRgAppTblRec As RegAppTableRecord = New RegAppTableRecord()
                    acRgAppTblRec.Name = "HyDrawEditLayerData"
                    acRgAppTbl.Add(acRgAppTblRec)
                    acTransZero.AddNewlyCreatedDBObject(acRgAppTblRec, True)
                End If

                ' Open the Layer table for read.

                Dim acLyrTbl As LayerTable
                acLyrTbl = acTransZero.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)

                Dim acLyrTblRec As LayerTableRecord
                For Each acObjId As ObjectId In acLyrTbl
                    ' Assigning XData with this application name replaces any earlier value for
                    ' that name, so running this again refreshes the saved colours.
                    acLyrTblRec = acTransZero.GetObject(acObjId, OpenMode.ForWrite)
                    Dim acXDataColor As ResultBuffer = New ResultBuffer
                    acXDataColor.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "HyDrawEditLayerData"))
                    acXDataColor.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, acLyrTblRec.Color.ColorIndex.ToString()))
                    acLyrTblRec.XData = acXDataColor
                Next
                acTransZero.Commit()
            Catch
                acTransZero.Abort()
            End Try
        End Using
    End Sub

    'Reads the HYDRAW layer XData and returns colorindex of that layer
    Public Function ReadLayerColorFromLayerXData(acDoc As Document, acTrans As Transaction, LayerName As String) As String
        ' Returns the colour index text saved by GenerateLayerXDataForEdit for the named layer,
        ' then clears it by rewriting the XData with only the application name. A second call on
        ' the same layer therefore returns an empty string, as does a missing layer or one without
        ' saved data. The caller's transaction must allow write access, because every layer is
        ' opened for write.
        Dim colorindex As String = String.Empty
        Dim acLyrTbl As LayerTable
        acLyrTbl = acTrans.GetObject(acDoc.Database.LayerTableId, OpenMode.ForRead)
        Dim acLyrTblRec As LayerTableRecord
        For Each acObjId As ObjectId In acLyrTbl
            acLyrTblRec = acTrans.GetObject(acObjId, OpenMode.ForWrite)
            If acLyrTblRec.Name = LayerName Then
                Dim ResBuf As ResultBuffer = acLyrTblRec.GetXDataForApplication("HyDrawEditLayerData")
                If ResBuf IsNot Nothing Then
                    Dim xDataArray() As TypedValue = ResBuf.AsArray()
                    colorindex = xDataArray(1).Value.ToString()
                    ' Keeping the application name with no value removes the stored colour while
                    ' leaving the application's XData entry on the layer.
                    ResBuf = New ResultBuffer()
                    ResBuf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "HyDrawEditLayerData"))
                    acLyrTblRec.XData = ResBuf
                End If

            End If
        Next
        Return colorindex
    End Function

    ''' <summary>
    ''' Renames solenoid XData on TEXT entities to match their text. When a text's solenoid
    ''' application name no longer matches its string, a copy of the text is made with a freshly
    ''' registered application name and the old text is erased. When LockDocument is True, a
    ''' document lock is held for the whole update.
    ''' </summary>
    Public Sub UpdateDBTextXDataForSolenoid(oActiveDocument As Document, Optional ByRef LockDocument As Boolean = False)
        Dim selectionFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(
    {New TypedValue(DxfCode.Start, "TEXT")})
        ' If no TEXT exists, or selection fails, the method returns before taking any lock or
        ' opening a transaction.
        Dim selectionResult = oActiveDocument.Editor.SelectAll(selectionFilter)

        If (Not selectionResult.Status = PromptStatus.OK) Then
            Return
        End If
        Dim strXdata As String
        Dim NewResBuffer As ResultBuffer
        Dim DBTextObjIdNewResBufMapping As New Dictionary(Of ObjectId, ResultBuffer)

        Dim ods As DocumentLock
        If LockDocument = True Then
            ods = oActiveDocument.LockDocument()
        End If

        Dim acTrans As OpenCloseTransaction
        acTrans = oActiveDocument.Database.TransactionManager.StartOpenCloseTransaction()
        'To Get All the text whose text string is number and xdata is either function or function id
        Using acTrans
            Try
                For Each ObjId As SelectedObject In selectionResult.Value
                    Dim acTextNode As DBText =
                    TryCast(acTrans.GetObject(ObjId.ObjectId, OpenMode.ForWrite), DBText)

                    If Not acTextNode Is Nothing Then
                        Dim DBTextXdata As ResultBuffer = acTextNode.XData
                        If Not DBTextXdata Is Nothing Then
                            Dim TypedValueEnumerator1 As ResultBufferEnumerator = DBTextXdata.GetEnumerator
                            While TypedValueEnumerator1.MoveNext()
                                Dim typedVal = TypedValueEnumerator1.Current
                                If typedVal.TypeCode = DxfCode.ExtendedDataRegAppName Then
                                    strXdata = CStr(typedVal.Value)
                                    ' The prefix test is case-insensitive. For example,
                                    ' application name SolenoidAID gives SolenoidName AID, which
                                    ' becomes A after the ID is removed.
                                    If strXdata.ToLowerInvariant.StartsWith("solenoid") Then
                                        Dim SolenoidName As String = strXdata.Substring("solenoid".Length)

                                        ' The ending is tested case-insensitively, but Replace
                                        ' removes only uppercase ID, and every occurrence of it.
                                        If SolenoidName.ToLowerInvariant.EndsWith("id") Then
                                            SolenoidName = SolenoidName.Replace("ID", "")
                                        End If

                                        ' Texts whose string already equals the stripped name,
                                        ' ignoring case, are left unchanged.
                                        If Not acTextNode.TextString.ToLowerInvariant = SolenoidName.ToLowerInvariant Then
                                            ' A string ending in "function" becomes Solenoid plus
                                            ' the text. Any other string also gets ID appended;
                                            ' for example, text B produces SolenoidBID. The name
                                            ' is registered before use because XData must
                                            ' reference a registered application.
                                            If acTextNode.TextString.ToLowerInvariant.EndsWith("function") Then
                                                '' The Solenoid XData Should Change 
                                                Dim Buf As New ResultBuffer
                                                Buf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, ("Solenoid" + acTextNode.TextString)))
                                                NewResBuffer = Buf
                                                RegisterXDataApp(oActiveDocument, acTrans, ("Solenoid" + acTextNode.TextString))

                                            Else
                                                Dim Buf As New ResultBuffer
                                                Buf.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, ("Solenoid" + acTextNode.TextString + "ID")))
                                                RegisterXDataApp(oActiveDocument, acTrans, ("Solenoid" + acTextNode.TextString + "ID"))
                                                NewResBuffer = Buf
                                            End If
                                            ' Every non-application-name value from the old XData
                                            ' is copied after the new name, so values that
                                            ' belonged to other application groups are merged into
                                            ' the new one.
                                            Dim typedVals As ResultBufferEnumerator = DBTextXdata.GetEnumerator
                                            While typedVals.MoveNext()
                                                Dim typedValsItem = typedVals.Current
                                                If Not (typedValsItem.TypeCode = DxfCode.ExtendedDataRegAppName) Then
                                                    NewResBuffer.Add(typedValsItem)
                                                End If
                                            End While

                                            ' A new DBText is created rather than editing XData in
                                            ' place. Only text, height, rotation, position, colour
                                            ' and layer are copied, so other properties take their
                                            ' defaults.
                                            Dim newDbTExtEnt As New DBText
                                            newDbTExtEnt.TextString = acTextNode.TextString
                                            newDbTExtEnt.Height = acTextNode.Height
                                            newDbTExtEnt.Rotation = acTextNode.Rotation
                                            newDbTExtEnt.Position = acTextNode.Position
                                            newDbTExtEnt.Color = acTextNode.Color
                                            newDbTExtEnt.Layer = acTextNode.Layer
                                            newDbTExtEnt.XData = NewResBuffer
                                            Dim acBlkTbl As BlockTable
                                            Dim acBlkTblRec As BlockTableRecord
                                            acBlkTbl = acTrans.GetObject(oActiveDocument.Database.BlockTableId, OpenMode.ForRead)

                                            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


                                            acBlkTblRec.AppendEntity(newDbTExtEnt)
                                            acTrans.AddNewlyCreatedDBObject(newDbTExtEnt, True)
                                            ' The original text is erased after its replacement is
                                            ' added, so each renamed text ends up as a single new
                                            ' entity in model space.
                                            acTextNode.Erase()

                                        End If
                                    End If
                                End If
                            End While
                        End If
                    End If
                Next
                acTrans.Commit()
            Catch
                acTrans.Abort()
            Finally
                If LockDocument = True Then
                    ods.Dispose()
                End If

            End Try
        End Using


    End Sub

    ''' <summary>
    ''' Makes a copy of the object's type through its parameterless constructor, applies database
    ''' defaults if it is an entity, then copies every writable public property by reflection except
    ''' XData. A property that throws on get or set is skipped, so the copy may be partial.
    ''' </summary>
    Private Function CopyDBObject(source As DBObject) As DBObject
        Dim copy As DBObject =
       CType(Activator.CreateInstance(source.[GetType]()), DBObject)

        If TypeOf copy Is Entity Then
            CType(copy, Entity).SetDatabaseDefaults(source.Database)
        End If

        For Each prop As Reflection.PropertyInfo In source.[GetType]().
                            GetProperties(Reflection.BindingFlags.Instance Or
                                          Reflection.BindingFlags.Public)
            ' Read-only properties are skipped because SetValue would throw for them; all other
            ' failures are caught per property.
            If prop.CanWrite Then 'filter readonly
                Try
                    If prop.Name = "XData" Then
                        Continue For
                    End If
                    prop.SetValue(copy, prop.GetValue(source))
                Catch exdd As Exception
                    'Probably doesn't matter
                End Try
            End If
        Next

        Return copy
    End Function

    ''' <summary>
    ''' Adds the application name to the registered-application table if it is not already there.
    ''' The table is opened for write even when no change is needed. It must run in the caller's
    ''' transaction before any XData using that name is assigned.
    ''' </summary>
    Public Sub RegisterXDataApp(acDocument As Document, oTrans As Transaction, AppName As String)
        Dim acRgAppTbl As RegAppTable
        acRgAppTbl = oTrans.GetObject(acDocument.Database.RegAppTableId, OpenMode.ForWrite)

        If Not acRgAppTbl.Has(AppName) Then
            Dim acRgAppTblRec As RegAppTableRecord = New RegAppTableRecord()
            acRgAppTblRec.Name = AppName
            acRgAppTbl.Add(acRgAppTblRec)
            oTrans.AddNewlyCreatedDBObject(acRgAppTblRec, True)
        End If
    End Sub

    ''' <summary>
    ''' Builds a map from each unit category's internal name to its primary unit, imperial or metric
    ''' depending on CurrentUnitType, for the active document. An exception, such as a duplicate
    ''' internal name rejected by Dictionary.Add, stops the loop, and the entries added up to then
    ''' are returned.
    ''' </summary>
    Public Function GetCurrentDrawingUnitsCollectionForOEMServer(ByVal CurrentUnitType As HyDrawSystem.Utilities.EnumUnitType) As Dictionary(Of String, String)
        Dim RibbonUnits As New Dictionary(Of String, String)
        Dim Units As HyDrawCAD2024_Utility.HyDrawUnits
        Dim oDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Try
            Units = New HyDrawCAD2024_Utility.HyDrawUnits(oDoc, False)
            With Units.Categories
                For Each unitCategory In .UnitCategories
                    If CurrentUnitType = HyDrawSystem.Utilities.EnumUnitType.Imperial Then
                        ' Keys are unique, so if two categories share an internal name the second
                        ' Add throws and ends the collection there.
                        RibbonUnits.Add(unitCategory.InternalName.ToString, unitCategory.PrimaryUnitImperial.ToString)
                    Else
                        RibbonUnits.Add(unitCategory.InternalName.ToString, unitCategory.PrimaryUnitMetric.ToString)
                    End If
                Next

            End With
        Catch ex As Exception
            If Units IsNot Nothing Then
                Units = Nothing
            End If
        Finally
            If Units IsNot Nothing Then
                Units = Nothing
            End If
        End Try

        Return RibbonUnits
    End Function
End Module
