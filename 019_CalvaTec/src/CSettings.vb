Option Explicit On

Imports VestLocalization
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' Holds the drawing command that opens the settings dialog, along with the routine other code
''' can call to open it on a given tab.
''' </summary>
Public Class CSettings
    ''' <summary>
    ''' Replaced with a new resource manager each time showOptions runs while a drawing is open.
    ''' </summary>
    Dim oResManager As ResManager

    ''' <summary>
    ''' Typing "op" opens the dialog on its first tab with no setting name, and the DialogResult
    ''' it returns is thrown away.
    ''' </summary>
    <CommandMethod("op")> _
    Sub TestOptions()
        showOptions(0)

    End Sub

    ''' <summary>
    ''' Sent by UpdateFromExcel when no ERP path is set: opens the dialog on the application tab's
    ''' "Update from excel" page.
    ''' </summary>
    <CommandMethod("UpdateFromExcelSetting")> _
    Sub UpdateFromExcelSetting()
        showOptions(1, "UpdateFromExcel")
    End Sub

    ''' <summary>
    ''' Returns Cancel if the licence check fails, if no drawing is active, if the dialog closes
    ''' any way but OK, or if an AutoCAD runtime exception occurs; otherwise it returns the
    ''' dialog's OK result.
    ''' </summary>
    Function showOptions(selectedTabIndex As Integer, Optional SettingName As String = "") As DialogResult

        ' The licence check runs before any drawing or dialog work, so a failed check never
        ' opens the dialog.
        Dim oCLicenseCheck As New HyDrawCAD2024_LicenseCheck.CLicenseCheck
        Dim licenseInformation As String = String.Empty
        Dim result As DialogResult = DialogResult.Cancel
        'License Checking Start
        If oCLicenseCheck.CheckLicenseOnCommandRun(licenseInformation) = False Then
            oCLicenseCheck = Nothing
            Return result
        Else
            oCLicenseCheck = Nothing
        End If
        'License Checking End

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' When no drawing is open, nothing is shown and result stays Cancel.
        If doc IsNot Nothing Then
            'there are open drawings so we need to load resources from the current active document
            oResManager = New VestLocalization.ResManager
            ' Starts as Cancel so the value stays Cancel if the try block is left early by an
            ' exception.
            Dim scanNames As DialogResult = DialogResult.Cancel
            Try
                ' The resource manager is set on the dialog type itself, before the dialog is
                ' constructed on the next line.
                NewfSettings.SetResourceManager(oResManager)
                Dim newDLG As New NewfSettings(selectedTabIndex, SettingName)
                newDLG.ShowInTaskbar = False
                ' AutoCAD's modal display is used instead of the form's own ShowDialog, and
                ' any result other than OK leaves through the early return below.
                If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(newDLG) = DialogResult.OK Then
                    ' This is always OK here, because the branch is only taken after an OK
                    ' result.
                    scanNames = newDLG.DialogResult
                    newDLG.Dispose()
                    newDLG = Nothing
                Else
                    newDLG.Dispose()
                    Return result
                End If
            Catch eX As Autodesk.AutoCAD.Runtime.Exception
            End Try
            ' After a caught AutoCAD runtime exception, scanNames is still Cancel, so Cancel
            ' is returned; other exception types are not caught and reach the caller.
            result = scanNames
        End If

        Return result
    End Function


End Class

''' <summary>
''' Stores ApplicationType objects in a VB Collection keyed by their ApplicationType name;
''' positions start at 1.
''' </summary>
Friend Class Application
    'collection of applications
    Private mvarApplicationColl As Collection

    ''' <summary>
    ''' Has no declared type, so the count comes back as Object.
    ''' </summary>
    Public ReadOnly Property ApplicationCount()
        Get
            ApplicationCount = mvarApplicationColl.Count
        End Get
    End Property


    ''' <summary>
    ''' The key is the application's name, so adding a second application with a key already in
    ''' the Collection throws an ArgumentException.
    ''' </summary>
    Public WriteOnly Property Addapplications() As ApplicationType
        Set(ByVal vnewValue As ApplicationType)
            'used when adding an element to the collection
            mvarApplicationColl.Add(vnewValue, vnewValue.ApplicationType)
        End Set
    End Property


    ''' <summary>
    ''' The index is 1-based, and an index outside 1 to ApplicationCount throws.
    ''' </summary>
    Default Public ReadOnly Property item(ByVal index As Integer) As ApplicationType
        Get
            item = mvarApplicationColl(index)
        End Get
    End Property


    Public Sub New()
        'creates the collection when this class is created

        mvarApplicationColl = New Collection
    End Sub

    ''' <summary>
    ''' Searches entries in insertion order and returns the ID of the first name match, or 0
    ''' when nothing matches; for example, if "Water" has ID 3, "Water" gives 3 and "Gas" gives
    ''' 0.
    ''' </summary>
    Public ReadOnly Property GetApplicationID(ByVal AppType As String) As Integer
        Get
            Dim i As Integer
            For i = 1 To mvarApplicationColl.Count Step 1
                If mvarApplicationColl(i).ApplicationType = AppType Then
                    GetApplicationID = mvarApplicationColl(i).ApplicationID
                    Exit For
                End If
            Next i
        End Get
    End Property
End Class

''' <summary>
''' One application, with its name, its numeric ID and a Collection of unit categories keyed by
''' category ID.
''' </summary>
Friend Class ApplicationType

    Private mvarApplicationType As String
    ''' <summary>
    ''' The Integer ID is kept in a String field, so the ApplicationID property converts it on
    ''' every get and set.
    ''' </summary>
    Private mvarApplicationID As String
    Private categoryColl As Collection
    Public WriteOnly Property AddCategory() As UnitsCategory
        Set(ByVal vnewValue As UnitsCategory)
            ' The Integer CategoryID is turned into the string key, so 5 becomes "5", and
            ' adding a second category with the same ID throws.
            categoryColl.Add(vnewValue, vnewValue.CategoryID)
        End Set
    End Property

    Public ReadOnly Property CategoryCount() As Integer
        Get
            CategoryCount = categoryColl.Count
        End Get
    End Property
    Default Public ReadOnly Property item(ByVal index As Integer) As UnitsCategory
        Get
            item = categoryColl(index)
        End Get
    End Property
    Public Property ApplicationType() As String
        Get
            ApplicationType = mvarApplicationType
        End Get
        Set(ByVal value As String)
            mvarApplicationType = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the first matching category's ID, or 0 when no name matches.
    ''' </summary>
    Public ReadOnly Property GetCategoryID(ByVal unitCategoryName As String) As Integer
        Get
            Dim i As Integer
            For i = 1 To categoryColl.Count Step 1
                If categoryColl(i).UnitCategory = unitCategoryName Then
                    GetCategoryID = categoryColl(i).CategoryID
                    Exit For
                End If
            Next i
        End Get
    End Property
    ''' <summary>
    ''' Returns the 1-based position that item expects, or 0 if not found; with "Flow" added
    ''' first and "Pressure" second, "Pressure" gives 2.
    ''' </summary>
    Public ReadOnly Property GetCategoryIndex(ByVal unitCategoryName As String) As Integer
        Get
            Dim i As Integer
            For i = 1 To categoryColl.Count Step 1
                If categoryColl(i).UnitCategory = unitCategoryName Then
                    GetCategoryIndex = i
                    Exit For
                End If
            Next i
        End Get
    End Property

    Public Property ApplicationID() As Integer
        Get
            ApplicationID = mvarApplicationID
        End Get
        Set(value As Integer)
            mvarApplicationID = value
        End Set
    End Property

    Public Sub New()
        'creates the collection when this class is created
        categoryColl = New Collection
    End Sub
End Class

''' <summary>
''' One unit category, with its name, ID, default unit and an unkeyed Collection of Units.
''' </summary>
Friend Class UnitsCategory
    Private unitCategoryName As String
    Private unitCategoryID As String
    Private unitCollection As Collection

    Private mvarDefaultUnit As String


    Public Property DefaultUnit() As String
        Get
            DefaultUnit = mvarDefaultUnit
        End Get
        Set(ByVal value As String)
            mvarDefaultUnit = value
        End Set
    End Property

    Public ReadOnly Property UnitCount() As Integer
        Get
            UnitCount = unitCollection.Count
        End Get
    End Property
    Public Property CategoryID() As Integer
        Get
            CategoryID = unitCategoryID
        End Get
        Set(ByVal value As Integer)
            unitCategoryID = value
        End Set
    End Property
    Public Property UnitCategory() As String
        Get
            UnitCategory = unitCategoryName
        End Get
        Set(ByVal value As String)
            unitCategoryName = value
        End Set
    End Property

    Public WriteOnly Property AddUnits() As Units
        Set(ByVal vnewValue As Units)

            ' No key is given, so units with the same name or ID can all be added and are kept
            ' in insertion order.
            unitCollection.Add(vnewValue)
        End Set
    End Property


    Default Public ReadOnly Property item(ByVal index As Integer) As Units
        Get
            item = unitCollection(index)
        End Get
    End Property
    ''' <summary>
    ''' Returns the ID of the first unit whose name matches, or 0 if none does.
    ''' </summary>
    Public ReadOnly Property UnitID(ByVal unitName As String) As Integer
        Get
            Dim i As Integer
            For i = 1 To unitCollection.Count Step 1
                If unitCollection(i).unitName = unitName Then
                    UnitID = unitCollection(i).UnitID
                    Exit For
                End If
            Next i
        End Get
    End Property

    Public Sub New()
        ' The default unit starts as an empty string, not Nothing.
        mvarDefaultUnit = String.Empty

        'creates the collection when this class is created
        unitCollection = New Collection
    End Sub
End Class

''' <summary>
''' One unit's name and ID, with the ID stored as a String behind an Integer property.
''' </summary>
Friend Class Units
    Private mvarUnitID As String
    Public Property unitName() As String
        Get
            unitName = mvarUnitName
        End Get
        Set(ByVal value As String)
            mvarUnitName = value
        End Set
    End Property
    Private mvarUnitName As String
    Public Property UnitID() As Integer
        Get
            UnitID = mvarUnitID
        End Get
        Set(ByVal value As Integer)
            mvarUnitID = value
        End Set
    End Property

End Class
