#Region "Imports directives"
Imports System.Windows.Forms
Imports HyDrawCAD2024_Utility
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Data.OleDb
Imports VestLocalization
Imports HyDrawCAD2024_LicenseCheck.LicenseCheck
#End Region

Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stores the shared resource manager used for every message and caption. It must be set before
    ''' the first instance is built, because the constructor localizes its controls through it.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' The symbol IDs and settings object are kept for the whole run. The numbering routines and
    ''' the parts and hose list refresh all work on this same collection.
    ''' </summary>
    Public Sub New(ByVal SymbolsId As ObjectIdCollection, ByVal mvrHyDwSetting As Settings)
        InitializeComponent()
        SymbolObjIds = SymbolsId
        oHyDwSetting = mvrHyDwSetting
        resManager.UpdateFromResourceFile(Controls, Text)
    End Sub

    ''' <summary>
    ''' Allows only one dialog at a time. A new form is returned only when no instance exists;
    ''' otherwise the result is Nothing, and Nothing is also returned if construction throws. The
    ''' Disposed handler clears myInstance so a later call can create one again.
    ''' </summary>
    Public Shared Function GetInstance(ByVal SymbolsId As ObjectIdCollection, ByVal mvrHyDwSetting As Settings) As FGenerateItem
        If myInstance Is Nothing Then
            Try
                myInstance = New FGenerateItem(SymbolsId, mvrHyDwSetting)
                Return myInstance
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    Private Sub CommandCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Validates input and collects the chosen balloon shapes and ID format. It then numbers
    ''' components, subsystem children, component accessories and system accessories in that order,
    ''' before regenerating subsystems and refreshing the lists. Any exception is caught and
    ''' reported, and the dialog then closes; a validation exit leaves it open for correction.
    ''' </summary>
    Private Sub CommandGenerateItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandGenerateItem.Click
        Try
            ' These two choices are written to My.Settings before validation, so they persist even
            ' when validation stops the run.
            My.Settings.UseCurrentBalloon = ChkUseCurntBalloonType.Checked
            My.Settings.IncludeChildItems = ChkIncludeChild.Checked

            ' Reset on each run. PID-based naming leaves it at 0, while the other styles overwrite
            ' it with the parsed start number.
            NumberStartAt = 0
            If OnamingStyle = Settings.EnumNamingStyle.PIDBased Then
                ' PID-based naming needs only a circuit number. An installation number made only
                ' of spaces is stored as empty rather than as the spaces.
                If TxtCircuit.Text = String.Empty Then
                    MsgBox(resManager.GetString("EnterCircuitNumber"), , Me.Text)
                    ' Exit Sub leaves the dialog open after this message so the value can be
                    ' corrected; the same holds for every validation exit below.
                    Exit Sub
                Else
                    circuitNumber = TxtCircuit.Text
                    If TxtInstallation.Text.Trim = String.Empty Then
                        installationNumber = String.Empty
                    Else
                        installationNumber = TxtInstallation.Text
                    End If
                    MediumCode = GetMediumCode()
                    ' CBool of a CheckState gives False only for Unchecked; Checked and
                    ' Indeterminate both give True.
                    IsSubsystem = CBool(ChkIncludeChildISO.CheckState)
                End If
            Else
                If txtStartWith.Text = "" Then
                    MsgBox(resManager.GetString("PleaseEnterTheStartingItemID"), , Me.Text)
                    txtStartWith.Focus()
                    Exit Sub
                End If

                ' IsNumeric accepts text such as "1.5" or "99999999999" that Integer.TryParse
                ' rejects, so those reach the valid-number message. "0" or "-3" parse but then
                ' fail the greater-than-zero check.
                If IsNumeric(txtStartWith.Text) Then
                    If Integer.TryParse(txtStartWith.Text, NumberStartAt) Then
                        If NumberStartAt <= 0 Then
                            MsgBox(resManager.GetString("ItemIDShouldStartWithANumberGreaterThanZero"), , Me.Text)
                            txtStartWith.SelectAll()
                            txtStartWith.Focus()
                            Exit Sub
                        End If
                    Else
                        MsgBox(resManager.GetString("EnterAValidNumber"), , Me.Text)
                        txtStartWith.SelectAll()
                        txtStartWith.Focus()
                        Exit Sub
                    End If
                ElseIf IsAlphabetic(txtStartWith.Text) = True Then
                    ' A letter start is kept in ItemIdStartAt only for item-based naming without
                    ' grouping by component code. With grouping on, IDs must be numeric.
                    If OnamingStyle = Settings.EnumNamingStyle.ItemBased And oHyDwSetting.GroupByComponentCode = False Then
                        ItemIdStartAt = txtStartWith.Text
                    Else
                        MsgBox(resManager.GetString("GroupingOfItemsIsSelectedInHydrawOptionsItemIdShouldBeNumeric"), , Me.Text)
                        txtStartWith.SelectAll()
                        txtStartWith.Focus()
                        Exit Sub
                    End If
                Else
                    ' Text that passes neither the numeric nor the alphabetic check ends up here
                    ' and is rejected.
                    MsgBox(resManager.GetString("ItemIdShouldBeEitherNumericOrAlphabetic"), , Me.Text)
                    txtStartWith.SelectAll()
                    txtStartWith.Focus()
                    Exit Sub
                End If
                IsSubsystem = CBool(ChkIncludeChild.CheckState)
            End If
            ' Both buttons stay disabled while numbering runs. They are re-enabled only on the
            ' success path, and the form is closed after the Try block either way.
            CommandCancel.Enabled = False
            CommandGenerateItem.Enabled = False

            ' If no radio button in a control is checked, the matching style field keeps whatever
            ' value it already held.
            If CompBalloonCtrl.RbtnCircle.Checked = True Then
                BalloonStyle = Settings.EnumBalloonType.Circle
            ElseIf CompBalloonCtrl.RbtnOval.Checked = True Then
                BalloonStyle = Settings.EnumBalloonType.Oval
            ElseIf CompBalloonCtrl.RbtnRectangle.Checked = True Then
                BalloonStyle = Settings.EnumBalloonType.Rectangle
            ElseIf CompBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
                BalloonStyle = Settings.EnumBalloonType.RoundedRectangle
            ElseIf CompBalloonCtrl.RbtnHexagon.Checked = True Then
                BalloonStyle = Settings.EnumBalloonType.Hexagon
            ElseIf CompBalloonCtrl.RbtnNone.Checked = True Then
                BalloonStyle = Settings.EnumBalloonType.None
            End If


            If SubSystemBalloonCtrl.RbtnCircle.Checked = True Then
                SubsystemBalloonStyle = Settings.EnumBalloonType.Circle
            ElseIf SubSystemBalloonCtrl.RbtnOval.Checked = True Then
                SubsystemBalloonStyle = Settings.EnumBalloonType.Oval
            ElseIf SubSystemBalloonCtrl.RbtnRectangle.Checked = True Then
                SubsystemBalloonStyle = Settings.EnumBalloonType.Rectangle
            ElseIf SubSystemBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
                SubsystemBalloonStyle = Settings.EnumBalloonType.RoundedRectangle
            ElseIf SubSystemBalloonCtrl.RbtnHexagon.Checked = True Then
                SubsystemBalloonStyle = Settings.EnumBalloonType.Hexagon
            ElseIf SubSystemBalloonCtrl.RbtnNone.Checked = True Then
                SubsystemBalloonStyle = Settings.EnumBalloonType.None
            End If


            If AccessoryBalloonCtrl.RbtnCircle.Checked = True Then
                AccessoryBalloonStyle = Settings.EnumBalloonType.Circle
            ElseIf AccessoryBalloonCtrl.RbtnOval.Checked = True Then
                AccessoryBalloonStyle = Settings.EnumBalloonType.Oval
            ElseIf AccessoryBalloonCtrl.RbtnRectangle.Checked = True Then
                AccessoryBalloonStyle = Settings.EnumBalloonType.Rectangle
            ElseIf AccessoryBalloonCtrl.RbtnRoundedRectangle.Checked = True Then
                AccessoryBalloonStyle = Settings.EnumBalloonType.RoundedRectangle
            ElseIf AccessoryBalloonCtrl.RbtnHexagon.Checked = True Then
                AccessoryBalloonStyle = Settings.EnumBalloonType.Hexagon
            ElseIf AccessoryBalloonCtrl.RbtnNone.Checked = True Then
                AccessoryBalloonStyle = Settings.EnumBalloonType.None
            End If

            If HoseBalloonControl.RbtnCircle.Checked = True Then
                HoseBalloonStyle = Settings.EnumBalloonType.Circle
            ElseIf HoseBalloonControl.RbtnOval.Checked = True Then
                HoseBalloonStyle = Settings.EnumBalloonType.Oval
            ElseIf HoseBalloonControl.RbtnRectangle.Checked = True Then
                HoseBalloonStyle = Settings.EnumBalloonType.Rectangle
            ElseIf HoseBalloonControl.RbtnRoundedRectangle.Checked = True Then
                HoseBalloonStyle = Settings.EnumBalloonType.RoundedRectangle
            ElseIf HoseBalloonControl.RbtnHexagon.Checked = True Then
                HoseBalloonStyle = Settings.EnumBalloonType.Hexagon
            ElseIf HoseBalloonControl.RbtnNone.Checked = True Then
                HoseBalloonStyle = Settings.EnumBalloonType.None
            End If


            ' Any separator setting other than Dash or Dot yields an empty separator.
            If oHyDwSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dash Then
                ItemIdSeparator = "-"
            ElseIf oHyDwSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.Dot Then
                ItemIdSeparator = "."
            Else
                ItemIdSeparator = String.Empty
            End If

            ' Only the Numbers setting marks accessory sub-IDs as numeric; every other count style
            ' sets False.
            If oHyDwSetting.AccessoryItemIDCount = Settings.EnumItemIDCount.Numbers Then
                IsAccerySubIDNumeric = True
            Else
                IsAccerySubIDNumeric = False
            End If

            lblStatus.Text = resManager.GetString("ReadingComponents")

            ' Component and accessory data must be read before any Assign call. The ISO item-code
            ' collection is replaced with an empty one on each run.
            ReadComponentAndAccessoryData()
            ISOItemCodeIndexColl = New Collection

            If chkComponents.Checked = True Then
                AssignComponentID()
            End If
            ' When SubsystemWithNoChildSelected is set, every selected symbol gets its subsystem
            ' child assembly ID updated after components are numbered.
            If SubsystemWithNoChildSelected = True Then
                For Each SysObjId As ObjectId In SymbolObjIds
                    oSymbolProperty.UpadateSubSystemChildAssemblyID(SysObjId)
                Next
            End If
            If chkCompAccessories.Checked = True Then
                lblStatus.Text = resManager.GetString("ReadingComponents")
                ' DoEvents lets the status label repaint before the long-running step that
                ' follows.
                System.Windows.Forms.Application.DoEvents()
                ' With per-component display off, accessories are sorted and numbered in one pass.
                ' With it on, they are first numbered per component using the separator and sub-ID
                ' style, then RemoveComponentAccessories runs before the general
                ' AssignComponentAccessoryID pass.
                If oHyDwSetting.DisplayAccessoryItemIDAsPerComponent = False Then
                    SortComponentAccessory()
                    AssignComponentAccessoryID()
                Else
                    AssignComponentAccessoryIDAsPerComp(ItemIdSeparator, IsAccerySubIDNumeric)
                    RemoveComponentAccessories()
                    AssignComponentAccessoryID()
                End If
            End If

            If chkSystemAccessories.Checked = True Then
                AssignSystemAccessoriesID()
            End If

            ' The last ID is written back as NumberStartAt minus one, so a value of 10 here stores
            ' "9". Nothing is written when grouping by component code is on.
            If oHyDwSetting.GroupByComponentCode = False Then
                CUtility.SaveLastItemIDUsed(CStr(NumberStartAt - 1), acDoc)
            End If
            ' Subsystems are regenerated, and system accessories updated, before the parts and
            ' hose lists are refreshed for the same symbol collection.
            RegenSubSystems()
            If chkSystemAccessories.Checked = True Then
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateSystsemAccessories()
            End If
            lblStatus.Text = resManager.GetString("UpdatingPartsList")
            System.Windows.Forms.Application.DoEvents()
            HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdatePartListTableforActiveSystem(SymbolObjIds, True)
            If ChkHoses.Checked = True Then
                HyDrawCAD_ObjectsManager.HyDrawObjectsManager.UpdateHoseListTableforActiveSystem(SymbolObjIds, True)
            End If
            CommandCancel.Enabled = True
            CommandGenerateItem.Enabled = True
            lblStatus.Text = String.Empty
            ' For styles other than PID-based, the start text is remembered for next time. For
            ' PID-based naming an integer circuit number is advanced by one, so "12" becomes "13",
            ' while a value such as "12A" is left as typed.
            If OnamingStyle <> Settings.EnumNamingStyle.PIDBased Then
                If oHyDwSetting.GroupByComponentCode = False Then
                    CUtility.SaveLastItemIDUsed(CStr(NumberStartAt - 1), acDoc)
                End If
                My.Settings.ItemIDStartWith = txtStartWith.Text
            Else
                Dim TestDiagramNoStartAt As Integer
                If Integer.TryParse(circuitNumber, TestDiagramNoStartAt) Then
                    TxtCircuit.Text = CStr(CDbl(TestDiagramNoStartAt.ToString) + 1)
                End If
                CommandCancel.Text = resManager.GetString("Close")
            End If
            ' CheckState is converted as above, so an indeterminate hose box is saved as True.
            My.Settings.HoseChecked = CBool(ChkHoses.CheckState)
            My.Settings.Save()
        Catch ex As Exception
            MsgBox(ex.Message, , Me.Text)
        End Try
        Me.Close()
    End Sub
    ''' <summary>
    ''' Copies the component, subsystem and accessory balloon types into the settings object and
    ''' writes it to the document through CUtility.SaveData. The hose balloon type is not among
    ''' them.
    ''' </summary>
    Private Sub SaveBalloonStyles(ByVal BalloonType As Settings.EnumBalloonType, ByVal SubSystemBalloonType As Settings.EnumBalloonType, ByVal AccessoryBalloonType As Settings.EnumBalloonType)
        oHyDwSetting.BalloonType = BalloonType
        oHyDwSetting.SubSystemBalloonType = SubSystemBalloonType
        oHyDwSetting.AccessoryBalloonType = AccessoryBalloonType
        CUtility.SaveData(oHyDwSetting, acDoc)
    End Sub

    ''' <summary>
    ''' Saves user settings again and clears the shared instance, which lets GetInstance create a
    ''' new dialog.
    ''' </summary>
    Private Sub FGenerateItem_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        My.Settings.Save()
        myInstance = Nothing
    End Sub

    ''' <summary>
    ''' Drops the document reference held in acDoc once the dialog has closed.
    ''' </summary>
    Private Sub FGenerateItem_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        acDoc = Nothing
    End Sub

End Class
