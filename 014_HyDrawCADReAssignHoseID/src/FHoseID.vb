Imports HyDrawCAD2024_Utility
Imports HyDrawSystem
Imports VestLocalization
Imports HyDrawCAD_ObjectsManager
Public Class FHoseID
    Inherits System.Windows.Forms.Form

    'Added to store Components Information in an Array
    Structure ModelInfo
        ''' <summary>
        ''' Snapshot of one symbol or one accessory, taken while a read transaction in ReadHoses or
        ''' ReadChildHoses is open, so later steps can sort and compare rows without reopening the
        ''' entity. PinX and PinY hold the block insertion point and drive the left-to-right sort.
        ''' CompID and Prefix are filled only for accessory rows, by AddPrefix. IsSubSystem is set
        ''' only for rows read by ReadChildHoses.
        ''' </summary>
        Dim ModelCode As String
        Dim SymbolObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim PinX As Double
        Dim PinY As Double
        Dim CompID As String
        Dim Prefix As String
        Dim AccessoryID As String
        Dim ComponentType As String
        Dim ComponentTypeGroup As String
        Dim IsSubSystem As Boolean
    End Structure

    Private BlockFound As Boolean
    ''' <summary>
    ''' 1-based list of the selected hose symbols; entry 0 is never filled. ReadHoses grows it with
    ''' ReDim Preserve and reorders it so identical hoses sit next to each other. Both assignment
    ''' methods depend on that order, because they compare only neighbouring entries.
    ''' </summary>
    Private ArrComponents() As ModelInfo
    ''' <summary>
    ''' One row per accessory found on a selected symbol, also 1-based. SymbolObjID holds the owning
    ''' symbol's id, and IsAccessoryPresent and AddPrefix look rows up by that id.
    ''' </summary>
    Private ArrComponentAccessories() As ModelInfo
    ''' <summary>
    ''' Column names of the hose list. CheckIdenticalSymbol compares only properties whose internal
    ''' names appear here, so this must be loaded before ReadHoses runs.
    ''' </summary>
    Private oHoseListColumns As Collection
    ''' <summary>
    ''' Highest used index of ArrComponentAccessories; ReadHoses resets it to 0 before reading.
    ''' </summary>
    Private CompAccryCount As Short
    ''' <summary>
    ''' Number of symbols read, which is also the highest used index of ArrComponents. Both
    ''' assignment methods size their working arrays from it and branch on whether it is 0, 1 or
    ''' more.
    ''' </summary>
    Private totalSymbol As Short
    ''' <summary>
    ''' Holding slot for the entry being moved during the grouping pass at the end of ReadHoses.
    ''' </summary>
    Private tempArrayshape As ModelInfo
    Private installationNumber As String
    Private circuitNumber As String
    Private MediumCode As String
    ''' <summary>
    ''' Text placed before the accessory sub-number: "-", "." or nothing. It is taken from the
    ''' ItemIDSeparator setting in the click handler.
    ''' </summary>
    Private ItemIdSeparator As String
    ''' <summary>
    ''' When False, the accessory sub-number 1 is written as the letter returned by GetSuffixChar(1)
    ''' instead of the digit 1.
    ''' </summary>
    Private IsAccerySubIDNumeric As Boolean
    ''' <summary>
    ''' The single live dialog. It is cleared in the Disposed handler so that GetInstance can build
    ''' a new one.
    ''' </summary>
    Private Shared myInstance As FHoseID
    Private OnamingStyle As Settings.EnumNamingStyle
    Private BalloonStyle As Settings.EnumBalloonType
    ''' <summary>
    ''' Kept as text so that Increment can keep zero padding: Increment("09") gives "10", and
    ''' Increment("009") gives "010". Values written through Int32.TryParse come back without
    ''' leading zeros, so "080" typed in the box is held as "80".
    ''' </summary>
    Private NumberStartAt As String
    ''' <summary>
    ''' Ids of the selected symbols, given by the caller. ReadHoses reads them, and the same
    ''' collection is passed to UpdateHoseListTableforActiveSystem after renumbering.
    ''' </summary>
    Private SymbolObjIds As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
    ''' <summary>
    ''' Active document, captured in the Load handler and cleared on FormClosed. Every transaction
    ''' in this class is started on its database.
    ''' </summary>
    Private acDoc As Autodesk.AutoCAD.ApplicationServices.Document
    Private oHyDwSetting As Settings
    ''' <summary>
    ''' Created in the Load handler. It reads symbol properties and accessories and draws balloons,
    ''' so none of those steps can run before Load.
    ''' </summary>
    Private oSymbolProperty As ObvaRia.SymbolProperty
    Private ISOItemCodeIndexColl As Collection
    ''' <summary>
    ''' Shared by all instances and set through SetResourceManager. It supplies the captions and
    ''' every message text.
    ''' </summary>
    Private Shared oResManager As ResManager

    ''' <summary>
    ''' Must be called before the first FHoseID is constructed, because the constructor and Load use
    ''' oResManager to translate controls and fill texts.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As ResManager)
        oResManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Only stores the selected ids and the settings. No drawing data is read until the user
    ''' confirms, so ReadHoses later walks exactly the selection given here.
    ''' </summary>
    Public Sub New(ByVal SymbolsId As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection, ByVal mvrHyDwSetting As Settings)
        MyBase.New()

        InitializeComponent()
        SymbolObjIds = SymbolsId
        oHyDwSetting = mvrHyDwSetting

        ' Replaces the control captions and the form title with the resource strings that match
        ' the current form text; oResManager must already be set.
        oResManager.UpdateFromResourceFile((Me.Controls), Me.Text)

    End Sub
    ''' <summary>
    ''' Builds the dialog only while no instance is alive, so at most one dialog exists at a time;
    ''' myInstance is reset in the Disposed handler. If construction throws, the caller receives
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetInstance(ByVal SymbolsId As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection, ByVal mvrHyDwSetting As Settings) As FHoseID
        If myInstance Is Nothing Then
            Try
                myInstance = New FHoseID(SymbolsId, mvrHyDwSetting)
                Return myInstance
            Catch ex As Exception

                Return Nothing
            End Try

        End If

    End Function
    Private Sub CommandCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandCancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Runs the whole renumbering. It checks the input for the active naming mode, reads the
    ''' balloon and separator choices, loads the hose list columns, reads and orders the hoses, and
    ''' assigns IDs. It then refreshes the active system's hose list, saves the settings and closes
    ''' the form. The buttons are disabled during the run because Application.DoEvents in the update
    ''' loops lets the form handle clicks.
    ''' </summary>
    Private Sub CommandGenerateItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CommandGenerateItem.Click

        Try
            ' Resets the running number. In ISO mode nothing below parses a start value, so the
            ' assignment methods begin from "0", and Increment("0") yields "1" for a single hose.
            NumberStartAt = 0


            ' ISO mode requires a circuit number. The installation code is optional, and the
            ' medium code is read from the combo further down.
            If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then
                If TxtCircuit.Text = String.Empty Then
                    MsgBox(oResManager.GetString("EnterCircuitNumber"), MsgBoxStyle.OkOnly, Me.Text)
                    Exit Sub
                Else
                    circuitNumber = TxtCircuit.Text
                End If
                If TxtInstallation.Text.Trim = String.Empty Then
                    ' A blank installation box leaves the ID without an installation part and
                    ' without the dash that would follow it.
                    installationNumber = String.Empty
                Else
                    installationNumber = TxtInstallation.Text
                End If
                If installationNumber <> String.Empty Then
                    installationNumber = installationNumber
                End If
            Else
                ' In general mode the start value must parse as Int32. TryParse writes the result
                ' back into NumberStartAt, so "080" becomes "80". A value such as "3000000000",
                ' above Int32.MaxValue, is rejected.
                If Me.txtStartWith.Text.Trim = "" Then
                    MsgBox(oResManager.GetString("PleaseEnterTheStartingHoseID"), MsgBoxStyle.OkOnly, Me.Text)
                    Me.txtStartWith.Focus()
                    Exit Sub
                ElseIf Int32.TryParse(Me.txtStartWith.Text, NumberStartAt) = False Then
                    MsgBox(oResManager.GetString("EnterAValidNumber"), MsgBoxStyle.OkOnly, Me.Text)
                    txtStartWith.SelectAll()
                    Me.txtStartWith.Focus()
                    Exit Sub
                End If
            End If
            CommandCancel.Enabled = False
            CommandGenerateItem.Enabled = False

            ' Reads the balloon shape chosen in the heading control. If no radio button is
            ' checked, BalloonStyle keeps the value loaded from the settings. The style is applied
            ' only when ChkUseCurntBalloonType is unchecked.
            If CompBalloonCtrl.RbtnCircle.Checked Then
                BalloonStyle = Settings.EnumBalloonType.Circle
            ElseIf CompBalloonCtrl.RbtnOval.Checked Then
                BalloonStyle = Settings.EnumBalloonType.Oval
            ElseIf CompBalloonCtrl.RbtnRectangle.Checked Then
                BalloonStyle = Settings.EnumBalloonType.Rectangle
            ElseIf CompBalloonCtrl.RbtnRoundedRectangle.Checked Then
                BalloonStyle = Settings.EnumBalloonType.RoundedRectangle
            ElseIf CompBalloonCtrl.RbtnHexagon.Checked Then
                BalloonStyle = Settings.EnumBalloonType.Hexagon
            ElseIf CompBalloonCtrl.RbtnNone.Checked Then
                BalloonStyle = Settings.EnumBalloonType.None
            End If

            ' Separator used before the accessory sub-number. Any setting other than dash or dot
            ' joins the parts with nothing between them.
            If oHyDwSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.kDash Then
                ItemIdSeparator = "-"
            ElseIf oHyDwSetting.ItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then
                ItemIdSeparator = "."
            Else
                ItemIdSeparator = ""
            End If
            ' The hose list columns decide which properties make two hoses identical in
            ' CheckIdenticalSymbol. The list object is needed only to get them.
            Dim oHoseList As New HyDrawCAD_HosesList.HoseList
            oHoseListColumns = oHoseList.GetHoseListColumns()
            oHoseList = Nothing
            'Get Selected medium code
            MediumCode = GetMediumCode()
            lblStatus.Text = oResManager.GetString("ReadingHoses")
            ' ReadHoses must run before either assignment method, because they read the
            ' totalSymbol, ArrComponents and ArrComponentAccessories values it fills.
            ReadHoses()
            ' Chooses component-style numbering, which follows the component naming style and adds
            ' accessory sub-numbers. The alternative is plain hose numbering, driven by the hose
            ' grouping settings.
            If oHyDwSetting.HoseItemIDSameAsComponent Then
                AssignHoseIDAsPerComponent()
            Else
                AssignHoseID()
            End If


            ISOItemCodeIndexColl = New Collection()

            ' Stores the text of the start box as the last hose ID used in the document.
            CUtility.SaveLastHoseIDUsed(Me.txtStartWith.Text.Trim, acDoc)
            'Update Data In Active system
            HyDrawObjectsManager.UpdateHoseListTableforActiveSystem(SymbolObjIds, True)
            'resore controls on the dialog
            CommandCancel.Enabled = True
            CommandGenerateItem.Enabled = True
            lblStatus.Text = String.Empty
            ' In ISO mode the circuit box is advanced for the next run: circuit "3" parses to 3,
            ' and the text becomes "4". A non-numeric circuit such as "A" is left unchanged.
            If OnamingStyle <> Settings.EnumNamingStyle.kISOStyle Or oHyDwSetting.HoseItemIDSameAsComponent = False Then
                CUtility.SaveLastHoseIDUsed(Me.txtStartWith.Text.Trim, acDoc)
            Else

                Dim circuit As Integer
                If Integer.TryParse(circuitNumber, circuit) Then
                    TxtCircuit.Text = circuit.ToString + 1
                End If
                CommandCancel.Text = oResManager.GetString("Close")
            End If
            ' Persists the settings to the document. oHyDwSetting is released right after, so
            ' nothing may use it once this handler ends.
            CUtility.SaveData(oHyDwSetting, acDoc)
            oHyDwSetting = Nothing
            Me.Close()
        Catch ex As Exception
            CommandCancel.Enabled = True
            CommandGenerateItem.Enabled = True
            lblStatus.Text = String.Empty
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' The single instance is cleared on dispose, not on close, so GetInstance builds a new dialog
    ''' only after the old one is disposed.
    ''' </summary>
    Private Sub FGenerateItem_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        My.Settings.Save()
        myInstance = Nothing
    End Sub

    ''' <summary>
    ''' Drops the document reference; Load sets acDoc again if the form is shown anew.
    ''' </summary>
    Private Sub FGenerateItem_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        acDoc = Nothing
    End Sub


    ''' <summary>
    ''' Syncs the balloon control with BalloonStyle, using the numbers its StateChanged takes:
    ''' Circle 1, Oval 2, Rectangle 3, RoundedRectangle 4, Hexagon 5, None 6. Any other value leaves
    ''' the control untouched.
    ''' </summary>
    Private Sub LoadControl()
        If Me.BalloonStyle = Settings.EnumBalloonType.Circle Then
            CompBalloonCtrl.StateChanged(1)
        ElseIf Me.BalloonStyle = Settings.EnumBalloonType.Hexagon Then
            CompBalloonCtrl.StateChanged(5)
        ElseIf Me.BalloonStyle = Settings.EnumBalloonType.None Then
            CompBalloonCtrl.StateChanged(6)
        ElseIf Me.BalloonStyle = Settings.EnumBalloonType.Oval Then
            CompBalloonCtrl.StateChanged(2)
        ElseIf Me.BalloonStyle = Settings.EnumBalloonType.Rectangle Then
            CompBalloonCtrl.StateChanged(3)
        ElseIf Me.BalloonStyle = Settings.EnumBalloonType.RoundedRectangle Then
            CompBalloonCtrl.StateChanged(4)
        End If
    End Sub
    ''' <summary>
    ''' Scales a design-time pixel value by the control's horizontal DPI relative to 96. At 144 DPI
    ''' the factor is 1.5, so 180 becomes 270. When no control is given, the value is returned
    ''' unchanged.
    ''' </summary>
    Public Shared Function ChangeDimValueAccordingToDPI(ByVal Value As Double, ByVal oControl As Control) As Double
        Try
            If oControl IsNot Nothing Then
                ' The Graphics object is created only to read DpiX and is disposed straight after.
                Dim graphic As Graphics = oControl.CreateGraphics()
                Dim dpiAware As Double = graphic.DpiX / 96.0F

                ChangeDimValueAccordingToDPI = Value * dpiAware
                graphic.Dispose()
            Else
                ChangeDimValueAccordingToDPI = Value
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Runs before any button can be clicked. This is where acDoc, the naming and balloon styles,
    ''' and oSymbolProperty are set up for the rest of the class.
    ''' </summary>
    Private Sub FGenerateItem_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        OnamingStyle = oHyDwSetting.NamingStyle
        BalloonStyle = oHyDwSetting.HoseBalloonType
        ' The split position is given for 96 DPI and scaled, so the option panel keeps its room on
        ' high-DPI screens.
        SplitContainer1.SplitterDistance = ChangeDimValueAccordingToDPI(180, Me)
        LoadControl()

        ' ISO mode shows the installation, circuit and medium fields; every other mode shows the
        ' start number and prefix fields. The medium combo is filled only in ISO mode, so
        ' GetMediumCode returns an empty code otherwise.
        If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then
            SplitContainerItemIDOptions.Panel1Collapsed = False
            SplitContainerItemIDOptions.Panel2Collapsed = True
            Me.PanelISO.Visible = True
            Me.PanelGen.Visible = False
            FillMediumCodeCombo()

        Else

            SplitContainerItemIDOptions.Panel1Collapsed = True
            SplitContainerItemIDOptions.Panel2Collapsed = False
            Me.PanelISO.Visible = False
            Me.PanelGen.Visible = True


        End If
        ' Setting the text fires txtStartWith_TextChanged, which parses the value into
        ' NumberStartAt.
        txtStartWith.Text = RemovePrefix(oHyDwSetting.HoseItemIDStartWith)
        ' When the component code is used as the group prefix, the free prefix is cleared and
        ' locked, so IDs start with the component code instead.
        If oHyDwSetting.GroupByComponentCode Then
            txtPrefix.Text = ""
            txtPrefix.Enabled = False
        Else
            txtPrefix.Text = oHyDwSetting.HoseItemIDPrefix
            txtPrefix.Enabled = True
        End If

        ' oSymbolProperty needs acDoc, so it is created only after acDoc has been read.
        oSymbolProperty = New ObvaRia.SymbolProperty(acDoc)
    End Sub
    ''' <summary>
    ''' Returns the part after the last letter of the stored start ID. In "HS080" the last letter is
    ''' at position 2, and Substring(2) gives "080". A value with no letters, such as "080", is
    ''' returned whole; an empty value gives an empty string.
    ''' </summary>
    Private Function RemovePrefix(ByVal HoseIDStartWith As String) As String
        Dim index As Short
        Dim LetterIndex As Short = 0
        If HoseIDStartWith <> String.Empty Then
            For index = Len(HoseIDStartWith) To 1 Step -1
                ' Mid is 1-based while Substring is 0-based, so Substring(LetterIndex) starts just
                ' after the letter found.
                If Char.IsLetter(Mid(HoseIDStartWith, index, 1)) Then
                    LetterIndex = index
                    Exit For
                End If
            Next
            If LetterIndex = 0 Then
                Return HoseIDStartWith

            End If

            Return HoseIDStartWith.Substring(LetterIndex)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Treats two symbols as identical when every property of the first that is a hose list column
    ''' also exists on the second with the same trimmed value. Properties present only on the second
    ''' symbol are not checked. Without loaded columns, no pair is identical. Each call opens and
    ''' commits its own read transaction.
    ''' </summary>
    Private Function CheckIdenticalSymbol(ByVal oSymbol1ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal oSymbol2ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId)
        Dim IsIdentical As Boolean = True
        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
        acTrans = acDoc.Database.TransactionManager.StartTransaction
        Dim oSymbol As Autodesk.AutoCAD.DatabaseServices.BlockReference
        Dim oSymbolPropColl As Properties
        Try
            oSymbol = acTrans.GetObject(oSymbol1ObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            oSymbolPropColl = oSymbolProperty.ReadModelProperties(oSymbol)

            Dim oSymbol2 As Autodesk.AutoCAD.DatabaseServices.BlockReference
            oSymbol2 = acTrans.GetObject(oSymbol2ObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            Dim oSym2PropColl As Properties = oSymbolProperty.ReadModelProperties(oSymbol2)
            ' oHoseListColumns is filled in the click handler before ReadHoses, the first caller
            ' of this method.
            If oHoseListColumns IsNot Nothing Then
                For Each oProps As PropertySpec In oSymbolPropColl
                    If oHoseListColumns.Contains(oProps.InternalName) Then
                        If oSym2PropColl.PropertyExists(oProps.InternalName) Then
                            If oProps.Value.Trim() <> oSym2PropColl(oProps.InternalName).Value.Trim() Then
                                IsIdentical = False
                                Exit For
                            End If
                        Else
                            IsIdentical = False
                            Exit For
                        End If
                    End If

                Next
            Else
                IsIdentical = False
            End If
            ' Only reads were made, so committing just ends the transaction.
            acTrans.Commit()
        Catch ex As Exception
            IsIdentical = False
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return IsIdentical

    End Function

    ''' <summary>
    ''' Builds IDs for plain hose numbering. Three 1-based arrays run parallel to ArrComponents:
    ''' totalSequence holds the number, totalIdenSymbol the position inside a run of identical hoses
    ''' (0 means not grouped), and componentCode the code prefix. Each pass sets entry index + 1
    ''' from entry index, so identical hoses must already be adjacent, which ReadHoses ensures.
    ''' </summary>
    Private Sub AssignHoseID()
        Dim totalSequence(), componentCode(), totalIdenSymbol() As String

        ReDim Preserve totalSequence(totalSymbol)
        ReDim Preserve totalIdenSymbol(totalSymbol)
        ReDim Preserve componentCode(totalSymbol)

        Dim index, j As Short
        Dim CheckId As String = ""

        If totalSymbol > 1 Then
            ' The loop stops one short of the end because each pass writes the entry after index.
            ' The first pass also seeds entry 1 with the start number and a count of 0.
            For index = 1 To totalSymbol - 1
                If index = 1 Then
                    totalSequence(index) = NumberStartAt
                    totalIdenSymbol(index) = 0
                    If oHyDwSetting.GroupByComponentCode Then
                        componentCode(index) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index).SymbolObjID, "ComponentCode")
                    End If
                    ' Without grouping, entry 2 simply gets the next number, so start "80" gives
                    ' 80 and 81. NumberStartAt += 1 goes through numeric addition and is stored
                    ' back as text.
                    If oHyDwSetting.HoseGroupIdenticalItems = False Then
                        NumberStartAt += 1
                        totalSequence(index + 1) = NumberStartAt
                        totalIdenSymbol(index + 1) = 0
                    Else
                        If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then
                            NumberStartAt = 1
                            totalSequence(index) = NumberStartAt
                            NumberStartAt = Increment(NumberStartAt)
                            totalSequence(index + 1) = NumberStartAt
                            totalIdenSymbol(index + 1) = 0
                        ElseIf CheckIdenticalSymbol(ArrComponents(index).SymbolObjID, ArrComponents(index + 1).SymbolObjID) Then
                            ' Under grouping by component code, neighbours of the same non-blank
                            ' type (compared without case) keep the code and count up from the
                            ' previous number. A new type fetches its own code and restarts at
                            ' NumberStartAt, which is not advanced on this path. From start 1,
                            ' types Valve, Valve, Pump give 1, 2, 1 behind two codes.
                            If oHyDwSetting.GroupByComponentCode Then
                                If UCase(ArrComponents(index).ComponentType) = UCase(ArrComponents(index + 1).ComponentType) And ArrComponents(index).ComponentType.Trim <> "" And ArrComponents(index + 1).ComponentType.Trim <> "" Then
                                    componentCode(index + 1) = componentCode(index)
                                    totalSequence(index + 1) = totalSequence(index) + 1
                                    totalIdenSymbol(index + 1) = 0
                                Else
                                    componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")
                                    totalSequence(index + 1) = NumberStartAt
                                    totalIdenSymbol(index + 1) = 0

                                End If
                            Else
                                If totalIdenSymbol(index) = 0 Then
                                    totalIdenSymbol(index) = totalIdenSymbol(index) + 1
                                End If
                                totalSequence(index + 1) = totalSequence(index)
                                totalIdenSymbol(index + 1) = totalIdenSymbol(index) + 1
                            End If
                        Else
                            ' A different neighbour starts a new number. Increment keeps the width
                            ' of the current text, so "09" becomes "10".
                            NumberStartAt = Increment(NumberStartAt)
                            totalSequence(index + 1) = NumberStartAt
                            totalIdenSymbol(index + 1) = 0
                        End If
                    End If
                Else
                    ' Later passes follow the same rules as the first but only ever set entry
                    ' index + 1.
                    If oHyDwSetting.HoseGroupIdenticalItems = False Then
                        NumberStartAt = Increment(NumberStartAt)
                        totalSequence(index + 1) = NumberStartAt
                        totalIdenSymbol(index + 1) = 0
                    Else
                        If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then
                            NumberStartAt = Increment(NumberStartAt)
                            totalSequence(index + 1) = NumberStartAt
                            totalIdenSymbol(index + 1) = 0
                        ElseIf CheckIdenticalSymbol(ArrComponents(index).SymbolObjID, ArrComponents(index + 1).SymbolObjID) Then
                            If oHyDwSetting.GroupByComponentCode Then
                                If UCase(ArrComponents(index).ComponentType) = UCase(ArrComponents(index + 1).ComponentType) And ArrComponents(index).ComponentType.Trim <> "" And ArrComponents(index + 1).ComponentType.Trim <> "" Then
                                    componentCode(index + 1) = componentCode(index)
                                    totalSequence(index + 1) = totalSequence(index) + 1
                                    totalIdenSymbol(index + 1) = 0
                                Else
                                    componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")
                                    totalSequence(index + 1) = NumberStartAt
                                    totalIdenSymbol(index + 1) = 0
                                End If
                            Else
                                ' An entry that starts a new run has count 0 and becomes 1. An
                                ' entry already inside a run keeps its count, so three identical
                                ' hoses get 1, 2 and 3.
                                If totalIdenSymbol(index) = 0 Then
                                    totalIdenSymbol(index) = totalIdenSymbol(index) + 1
                                End If
                                totalSequence(index + 1) = totalSequence(index)
                                totalIdenSymbol(index + 1) = totalIdenSymbol(index) + 1

                            End If
                        Else
                            If oHyDwSetting.GroupByComponentCode Then
                                If UCase(ArrComponents(index).ComponentType) = UCase(ArrComponents(index + 1).ComponentType) And ArrComponents(index).ComponentType.Trim <> "" And ArrComponents(index + 1).ComponentType.Trim <> "" Then
                                    componentCode(index + 1) = componentCode(index)
                                    totalSequence(index + 1) = totalSequence(index) + 1
                                    totalIdenSymbol(index + 1) = 0
                                Else
                                    componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")
                                    totalSequence(index + 1) = NumberStartAt
                                    totalIdenSymbol(index + 1) = 0
                                End If

                            Else
                                NumberStartAt = Increment(NumberStartAt)
                                totalSequence(index + 1) = NumberStartAt
                                totalIdenSymbol(index + 1) = 0

                            End If

                        End If
                    End If
                End If
            Next

        ElseIf totalSymbol = 1 Then
            ' index is still 0 here, so index + 1 addresses the single entry 1.
            If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then

                ' NumberStartAt is "0" in ISO mode, so the single hose gets 0 + 1 = 1.
                totalSequence(index + 1) = NumberStartAt + 1
                NumberStartAt = NumberStartAt + 1
            Else
                If oHyDwSetting.GroupByComponentCode Then
                    componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")

                End If
                ' A single hose outside ISO mode takes the start number unchanged.
                totalSequence(index + 1) = NumberStartAt
            End If
            totalIdenSymbol(index + 1) = 0
        Else
            Exit Sub
        End If

        ' Builds each ID from the arrays and writes it to the drawing symbol, the active system
        ' item and the balloon. The free prefix from txtPrefix is put in front of every ID here.
        Try
            Dim oSymbolObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Dim ItemID As String = String.Empty

            For index = 1 To totalSymbol

                oSymbolObjID = ArrComponents(index).SymbolObjID
                ' The active system looks items up by the symbol handle as a decimal string. A
                ' symbol that has no item there is still renamed in the drawing.
                Dim oHydItem As Object = HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oSymbolObjID.Handle.Value.ToString())
                ItemID = String.Empty
                If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then
                    If installationNumber <> "" Then ItemID &= installationNumber & "-"

                    If MediumCode.Trim <> "" Then
                        ItemID &= MediumCode.Trim
                    End If

                    ItemID &= circuitNumber & "." & totalSequence(index)
                Else
                    ' A count above 0 marks a grouped hose. With AsPerGroupCount the count becomes
                    ' a letter (80A, 80B); with the dot or dash separator it is appended as a
                    ' number (80.1, 80-2). With GroupIncreamentsItemID or any other setting, only
                    ' the shared number is used.
                    If totalIdenSymbol(index) <> 0 Then
                        If oHyDwSetting.HoseGroupIdenticalItems And oHyDwSetting.HoseItemIDCount = Settings.EnumItemIDCount.kAlphabetic Then
                            If oHyDwSetting.GroupByComponentCode And oHyDwSetting.HoseItemIDSameAsComponent Then
                                ItemID = componentCode(index)
                            End If
                            ItemID &= totalSequence(index) & GetSuffixChar(totalIdenSymbol(index))
                        ElseIf oHyDwSetting.HoseGroupIdenticalItems And oHyDwSetting.HoseItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then

                            If oHyDwSetting.GroupByComponentCode And oHyDwSetting.HoseItemIDSameAsComponent Then
                                ItemID = componentCode(index)
                            End If
                            ItemID &= totalSequence(index) & "." & totalIdenSymbol(index)

                        ElseIf oHyDwSetting.HoseGroupIdenticalItems And oHyDwSetting.HoseItemIDSeparator = Settings.EnumItemIDSeparator.kDash Then

                            If oHyDwSetting.GroupByComponentCode And oHyDwSetting.HoseItemIDSameAsComponent Then
                                ItemID = componentCode(index)
                            End If
                            ItemID &= totalSequence(index) & "-" & totalIdenSymbol(index)

                        ElseIf oHyDwSetting.HoseGroupIdenticalItems And oHyDwSetting.HoseItemIDCount = Settings.EnumItemIDCount.kNone Then
                            If oHyDwSetting.GroupByComponentCode And oHyDwSetting.HoseItemIDSameAsComponent Then

                                ItemID = componentCode(index)
                            End If
                            ItemID &= totalSequence(index)

                        Else
                            If oHyDwSetting.GroupByComponentCode And oHyDwSetting.HoseItemIDSameAsComponent Then
                                ItemID = componentCode(index)

                            End If
                            ItemID &= totalSequence(index)
                        End If
                    Else
                        If oHyDwSetting.GroupByComponentCode Then
                            ItemID = componentCode(index)

                        End If
                        ItemID &= totalSequence(index)
                    End If
                End If

                ' Records the ID and number on this symbol's accessory rows before the prefix is
                ' added.
                AddPrefix(oSymbolObjID, ItemID, totalSequence(index))
                'Add Prefix
                ObvaRia.SymbolProperty.UpadateItemID(oSymbolObjID, txtPrefix.Text.Trim() & Trim(ItemID), acDoc, False)
                If Not oHydItem Is Nothing Then
                    oHydItem.Symbol.ItemID.Value = txtPrefix.Text.Trim() & Trim(ItemID)
                End If

                ' Unchecked draws the shape chosen in the dialog. Checked calls the overload
                ' without a style, which keeps the symbol's current balloon type.
                If ChkUseCurntBalloonType.Checked = False Then

                    oSymbolProperty.DrawBalloon(oSymbolObjID, BalloonStyle, False)
                Else

                    oSymbolProperty.DrawBalloon(oSymbolObjID, False)
                End If
                ' Application.DoEvents lets the status label repaint between symbols. It also lets
                ' the form handle input, which is why the buttons stay disabled during the run.
                lblStatus.Text = oResManager.GetString("UpdatingHoses") & "... " & index & " " & oResManager.GetString("Of") & " " & totalSymbol
                Application.DoEvents()
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adds one and pads with zeros to the input's length: "080" gives "081", "099" gives "100",
    ''' and "999" gives "1000". Because Convert.ToUInt32 is used, empty, non-numeric or negative
    ''' text throws.
    ''' </summary>
    Private Function Increment(ByVal Ovalue As String) As String

        Return (Convert.ToUInt32(Ovalue) + 1).ToString.PadLeft(Ovalue.Length, "0"c)

    End Function

    ''' <summary>
    ''' Uses the same two-phase scheme as AssignHoseID, but branches on the component naming style.
    ''' GroupNaming without identical-item grouping, or IndividualNaming, numbers hoses one after
    ''' another, per component code when that option is on. Every other style groups identical
    ''' neighbours, and totalSameNoIdenSymbol holds the run count.
    ''' </summary>
    Private Sub AssignHoseIDAsPerComponent()
        Dim totalSequence(), componentCode(), totalSameNoIdenSymbol() As String

        ReDim Preserve totalSequence(totalSymbol)
        ReDim Preserve totalSameNoIdenSymbol(totalSymbol)
        ReDim Preserve componentCode(totalSymbol)

        Dim index, j As Short
        Dim CheckId As String = ""

        If totalSymbol > 1 Then
            For index = 1 To totalSymbol - 1
                If index = 1 Then
                    If oHyDwSetting.GroupByComponentCode Then
                        componentCode(index) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index).SymbolObjID, "ComponentCode")
                    End If
                    totalSequence(index) = NumberStartAt
                    totalSameNoIdenSymbol(index) = 0
                    ' The Or sits outside the bracketed And, so IndividualNaming alone is enough
                    ' to skip grouping.
                    If (OnamingStyle = Settings.EnumNamingStyle.kOptionSequential And oHyDwSetting.CompGroupIdenticalItems = False) _
                    Or OnamingStyle = Settings.EnumNamingStyle.kOption0 Then
                        If oHyDwSetting.GroupByComponentCode Then

                            If UCase(ArrComponents(index).ComponentType) = UCase(ArrComponents(index + 1).ComponentType) And ArrComponents(index).ComponentType.Trim <> "" And ArrComponents(index + 1).ComponentType.Trim <> "" Then
                                componentCode(index + 1) = componentCode(index)
                                totalSequence(index + 1) = totalSequence(index) + 1
                                totalSameNoIdenSymbol(index + 1) = 0

                            Else
                                componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")
                                totalSequence(index + 1) = NumberStartAt
                                totalSameNoIdenSymbol(index + 1) = 0
                            End If
                        Else
                            NumberStartAt = Increment(NumberStartAt)
                            totalSequence(index + 1) = NumberStartAt
                            totalSameNoIdenSymbol(index + 1) = 0
                        End If

                    Else
                        ' In ISO mode the numbering always restarts at 1 within the circuit,
                        ' whatever the start box holds, and then counts 1, 2, 3 across the
                        ' selection.
                        If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then
                            NumberStartAt = 1
                            totalSequence(index) = NumberStartAt
                            NumberStartAt = Increment(NumberStartAt)
                            totalSequence(index + 1) = NumberStartAt
                            totalSameNoIdenSymbol(index + 1) = 0
                        ElseIf CheckIdenticalSymbol(ArrComponents(index).SymbolObjID, ArrComponents(index + 1).SymbolObjID) Then
                            If oHyDwSetting.GroupByComponentCode Then
                                If UCase(ArrComponents(index).ComponentType) = UCase(ArrComponents(index + 1).ComponentType) And ArrComponents(index).ComponentType.Trim <> "" And ArrComponents(index + 1).ComponentType.Trim <> "" Then
                                    componentCode(index + 1) = componentCode(index)

                                Else
                                    componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")

                                End If
                            End If
                            ' Entry 1 is always 0 at this point, so adding one marks it as the
                            ' first of a run.
                            totalSameNoIdenSymbol(index) = totalSameNoIdenSymbol(index) + 1
                            totalSequence(index + 1) = totalSequence(index)
                            totalSameNoIdenSymbol(index + 1) = totalSameNoIdenSymbol(index) + 1
                        Else
                            NumberStartAt = Increment(NumberStartAt)
                            totalSequence(index + 1) = NumberStartAt
                            totalSameNoIdenSymbol(index + 1) = 0
                        End If

                    End If
                Else

                    If (OnamingStyle = Settings.EnumNamingStyle.kOptionSequential And oHyDwSetting.CompGroupIdenticalItems = False) _
                    Or OnamingStyle = Settings.EnumNamingStyle.kOption0 Then

                        If oHyDwSetting.GroupByComponentCode Then

                            If UCase(ArrComponents(index).ComponentType) = UCase(ArrComponents(index + 1).ComponentType) And ArrComponents(index).ComponentType.Trim <> "" And ArrComponents(index + 1).ComponentType.Trim <> "" Then
                                componentCode(index + 1) = componentCode(index)
                                totalSequence(index + 1) = totalSequence(index) + 1
                                totalSameNoIdenSymbol(index + 1) = 0

                            Else
                                componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")
                                totalSequence(index + 1) = NumberStartAt
                                totalSameNoIdenSymbol(index + 1) = 0
                            End If
                        Else

                            NumberStartAt = Increment(NumberStartAt)
                            totalSequence(index + 1) = NumberStartAt
                            totalSameNoIdenSymbol(index + 1) = 0
                        End If

                    Else
                        If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then
                            NumberStartAt = Increment(NumberStartAt)

                            totalSequence(index + 1) = NumberStartAt
                            totalSameNoIdenSymbol(index + 1) = 0

                        ElseIf CheckIdenticalSymbol(ArrComponents(index).SymbolObjID, ArrComponents(index + 1).SymbolObjID) Then
                            If oHyDwSetting.GroupByComponentCode Then
                                If UCase(ArrComponents(index).ComponentType) = UCase(ArrComponents(index + 1).ComponentType) And ArrComponents(index).ComponentType.Trim <> "" And ArrComponents(index + 1).ComponentType.Trim <> "" Then
                                    componentCode(index + 1) = componentCode(index)


                                Else
                                    componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")
                                End If
                            End If

                            ' An entry that starts a run goes from 0 to 1; an entry already inside
                            ' a run keeps its count, so the next entry gets one more.
                            If totalSameNoIdenSymbol(index) = 0 Then
                                totalSameNoIdenSymbol(index) = totalSameNoIdenSymbol(index) + 1
                            End If

                            totalSequence(index + 1) = totalSequence(index)
                            totalSameNoIdenSymbol(index + 1) = totalSameNoIdenSymbol(index) + 1

                        Else

                            If oHyDwSetting.GroupByComponentCode Then
                                If UCase(ArrComponents(index).ComponentType) = UCase(ArrComponents(index + 1).ComponentType) And ArrComponents(index).ComponentType.Trim <> "" And ArrComponents(index + 1).ComponentType.Trim <> "" Then
                                    componentCode(index + 1) = componentCode(index)
                                    totalSequence(index + 1) = totalSequence(index) + 1
                                    totalSameNoIdenSymbol(index + 1) = 0


                                Else
                                    componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")
                                    totalSequence(index + 1) = NumberStartAt
                                    totalSameNoIdenSymbol(index + 1) = 0
                                End If
                            Else

                                NumberStartAt = Increment(NumberStartAt)
                                totalSequence(index + 1) = NumberStartAt
                                totalSameNoIdenSymbol(index + 1) = 0
                            End If
                        End If
                    End If
                End If
            Next


        ElseIf totalSymbol = 1 Then
            ' index is still 0, so entry 1 is set. NumberStartAt is "0" in ISO mode, so the single
            ' hose gets number 1.
            If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then

                totalSequence(index + 1) = Increment(NumberStartAt)
                NumberStartAt = Increment(NumberStartAt)
            Else
                If oHyDwSetting.GroupByComponentCode Then
                    componentCode(index + 1) = oSymbolProperty.GetPropertyStoredInXRecord(ArrComponents(index + 1).SymbolObjID, "ComponentCode")

                End If
                totalSequence(index + 1) = NumberStartAt
            End If
            totalSameNoIdenSymbol(index + 1) = 0
        Else
            Exit Sub
        End If

        ' Composes each ID from the arrays. HasAccessory decides whether the accessory sub-number
        ' is appended when DisplayItemIDAsNo1 is on.
        Try
            Dim oSymbolObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId
            Dim ItemID As String = String.Empty
            Dim HasAccessory As Boolean
            For index = 1 To totalSymbol

                oSymbolObjID = ArrComponents(index).SymbolObjID
                Dim oHydItem As Object = HyDrawObjectsManager.ActiveHydrawSystem.GetItembyID(oSymbolObjID.Handle.Value.ToString())
                HasAccessory = IsAccessoryPresent(oSymbolObjID)
                ItemID = String.Empty
                ' An ISO ID is the installation code with a dash, the medium letter, the circuit,
                ' a dot and the number. Installation "2", medium "H", circuit "3" and number 5
                ' give "2-H3.5", or "2-H3.5-1" with an accessory and the dash separator.
                If OnamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then
                    If installationNumber <> "" Then ItemID &= installationNumber & "-"

                    If MediumCode.Trim <> "" Then
                        ItemID &= MediumCode.Trim
                    End If
                    If oHyDwSetting.DisplayItemIDAsNo1 And HasAccessory Then
                        Dim compNo = "1"


                        ItemID &= circuitNumber & "." & totalSequence(index) & ItemIdSeparator & compNo
                    Else
                        ItemID &= circuitNumber & "." & totalSequence(index)
                    End If
                Else
                    ' Grouped entries (count above 0) are formatted by naming style.
                    ' AllItemsNamingWithDash appends the count as a letter (5A),
                    ' AllItemsNamingWithDots as ".count" (5.1), and AllItemsNamingWithDash1 as
                    ' "-count" (5-1). GroupNaming follows the component count and separator
                    ' settings; other styles use the bare number.
                    If totalSameNoIdenSymbol(index) <> 0 Then
                        If OnamingStyle = Settings.EnumNamingStyle.kOption1 Then
                            If oHyDwSetting.GroupByComponentCode Then
                                ItemID = componentCode(index)

                            End If
                            If oHyDwSetting.DisplayItemIDAsNo1 And IsAccessoryPresent(oSymbolObjID) Then
                                Dim CompNo = "1"
                                ' With IsAccerySubIDNumeric False the accessory sub-number is
                                ' GetSuffixChar(1), which is "A". A second grouped hose numbered 5
                                ' with the dash separator therefore reads 5B-A.
                                If IsAccerySubIDNumeric = False Then
                                    CompNo = GetSuffixChar(1)
                                End If
                                ItemID &= totalSequence(index) & GetSuffixChar(totalSameNoIdenSymbol(index)) & ItemIdSeparator & CompNo
                            Else
                                ItemID &= totalSequence(index) & GetSuffixChar(totalSameNoIdenSymbol(index))
                            End If
                        ElseIf OnamingStyle = Settings.EnumNamingStyle.kOption2 Then

                            If oHyDwSetting.GroupByComponentCode Then
                                ItemID = componentCode(index)

                            End If
                            If oHyDwSetting.DisplayItemIDAsNo1 And IsAccessoryPresent(oSymbolObjID) Then
                                Dim CompNo = "1"
                                If IsAccerySubIDNumeric = False Then
                                    CompNo = GetSuffixChar(1)
                                End If
                                ItemID &= totalSequence(index) & "." & totalSameNoIdenSymbol(index) & ItemIdSeparator & CompNo
                            Else
                                ItemID &= totalSequence(index) & "." & totalSameNoIdenSymbol(index)
                            End If
                        ElseIf OnamingStyle = Settings.EnumNamingStyle.kOption3 Then

                            If oHyDwSetting.GroupByComponentCode Then
                                ItemID = componentCode(index)

                            End If
                            If oHyDwSetting.DisplayItemIDAsNo1 And IsAccessoryPresent(oSymbolObjID) Then
                                Dim CompNo = "1"
                                If IsAccerySubIDNumeric = False Then
                                    CompNo = GetSuffixChar(1)
                                End If
                                ItemID &= totalSequence(index) & "-" & totalSameNoIdenSymbol(index) & ItemIdSeparator & CompNo
                            Else
                                ItemID &= totalSequence(index) & "-" & totalSameNoIdenSymbol(index)
                            End If
                        ElseIf OnamingStyle = Settings.EnumNamingStyle.kOptionSequential Then
                            If oHyDwSetting.CompGroupIdenticalItems And oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.kAlphabetic Then

                                If oHyDwSetting.GroupByComponentCode Then
                                    ItemID = componentCode(index)

                                End If
                                If oHyDwSetting.DisplayItemIDAsNo1 And HasAccessory Then
                                    Dim CompNo = "1"
                                    If IsAccerySubIDNumeric = False Then
                                        CompNo = GetSuffixChar(1)
                                    End If
                                    ItemID &= totalSequence(index) & GetSuffixChar(totalSameNoIdenSymbol(index)) & ItemIdSeparator & CompNo
                                Else

                                    ItemID &= totalSequence(index) & GetSuffixChar(totalSameNoIdenSymbol(index))
                                End If
                            ElseIf oHyDwSetting.CompGroupIdenticalItems And oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.kDot Then


                                If oHyDwSetting.GroupByComponentCode Then
                                    ItemID = componentCode(index)

                                End If
                                If oHyDwSetting.DisplayItemIDAsNo1 And HasAccessory Then
                                    Dim CompNo = "1"
                                    If IsAccerySubIDNumeric = False Then
                                        CompNo = GetSuffixChar(1)
                                    End If
                                    ItemID &= totalSequence(index) & "." & totalSameNoIdenSymbol(index) & ItemIdSeparator & CompNo
                                Else
                                    ItemID &= totalSequence(index) & "." & totalSameNoIdenSymbol(index)
                                End If
                            ElseIf oHyDwSetting.CompGroupIdenticalItems And oHyDwSetting.ComponentItemIDSeparator = Settings.EnumItemIDSeparator.kDash Then

                                If oHyDwSetting.GroupByComponentCode Then
                                    ItemID = componentCode(index)

                                End If
                                If oHyDwSetting.DisplayItemIDAsNo1 And HasAccessory Then
                                    Dim CompNo = "1"
                                    If IsAccerySubIDNumeric = False Then
                                        CompNo = GetSuffixChar(1)
                                    End If
                                    ItemID &= totalSequence(index) & "-" & totalSameNoIdenSymbol(index) & ItemIdSeparator & CompNo
                                Else

                                    ItemID &= totalSequence(index) & "-" & totalSameNoIdenSymbol(index)
                                End If
                            ElseIf oHyDwSetting.CompGroupIdenticalItems And oHyDwSetting.ComponentItemIDCount = Settings.EnumItemIDCount.kNone Then

                                ' This option puts only the shared number in the ID, with no
                                ' component code and no accessory part.
                                ItemID = totalSequence(index)


                            Else
                                If oHyDwSetting.GroupByComponentCode Then
                                    ItemID = componentCode(index)

                                End If
                                If oHyDwSetting.DisplayItemIDAsNo1 And HasAccessory Then
                                    ItemID &= totalSequence(index) & ".1"
                                Else

                                    ItemID &= totalSequence(index)
                                End If
                            End If

                        Else
                            ' Styles not listed above use the bare number, followed by ".1" when
                            ' an accessory is present and DisplayItemIDAsNo1 is on.
                            If oHyDwSetting.DisplayItemIDAsNo1 And HasAccessory Then
                                ItemID = totalSequence(index) & ".1"
                            Else

                                ItemID = totalSequence(index)
                            End If
                        End If
                    Else
                        ' For hoses outside a run, DisplayItemIDAsNo1 appends the sub-number
                        ' whether or not the hose has an accessory. Number 7 with the dash
                        ' separator becomes 7-A while IsAccerySubIDNumeric is False.
                        If oHyDwSetting.GroupByComponentCode Then
                            ItemID = componentCode(index)

                        End If
                        If oHyDwSetting.DisplayItemIDAsNo1 And HasAccessory Then
                            Dim CompNo = "1"
                            If IsAccerySubIDNumeric = False Then
                                CompNo = GetSuffixChar(1)
                            End If
                            ItemID &= totalSequence(index) & ItemIdSeparator & CompNo
                        ElseIf oHyDwSetting.DisplayItemIDAsNo1 Then
                            Dim CompNo = "1"
                            If IsAccerySubIDNumeric = False Then
                                CompNo = GetSuffixChar(1)
                            End If
                            ItemID &= totalSequence(index) & ItemIdSeparator & CompNo
                        Else

                            ItemID &= totalSequence(index)
                        End If
                    End If
                End If
                AddPrefix(oSymbolObjID, ItemID, totalSequence(index))
                Dim ItemIDFinal As String = ""
                ' ISO IDs ignore the free prefix box; all other styles put its trimmed text in
                ' front.
                If oHyDwSetting.NamingStyle = Settings.EnumNamingStyle.kISOStyle And oHyDwSetting.HoseItemIDSameAsComponent Then
                    ItemIDFinal = Trim(ItemID)
                Else
                    ItemIDFinal = txtPrefix.Text.Trim() & Trim(ItemID)
                End If
                ' The drawing symbol and the active system item receive the same final text.
                ObvaRia.SymbolProperty.UpadateItemID(oSymbolObjID, ItemIDFinal, acDoc, False)
                If Not oHydItem Is Nothing Then
                    oHydItem.Symbol.ItemID.Value = ItemIDFinal
                End If

                '/// Added to get balloon type from user input
                If ChkUseCurntBalloonType.Checked = False Then


                    ' The style drawn here is also stored as the balloon type of the active system
                    ' item, so the system data matches the drawing.
                    oSymbolProperty.DrawBalloon(oSymbolObjID, BalloonStyle, False)

                    '/// Update balloon type AS per balloon type definded from the UI
                    If Not oHydItem Is Nothing Then
                        UpdateBalloonTypeInActiveSystem(oHydItem, BalloonStyle)
                    End If
                Else

                    oSymbolProperty.DrawBalloon(oSymbolObjID, False)
                End If
                lblStatus.Text = oResManager.GetString("UpdatingHoses") & "... " & index & " " & oResManager.GetString("Of") & " " & totalSymbol
                Application.DoEvents()
            Next


        Catch ex As Exception

        End Try

    End Sub

    '/// Added to update balloontype for all the selected sumbols
    Private Sub UpdateBalloonTypeInActiveSystem(ByVal comp As Object, ByVal balloontype As Settings.EnumBalloonType)
        ' Stores the localized display name of the style, so the stored text follows the resource
        ' language. An unlisted value stays at the text for None.
        Dim balloontypeval As String = oResManager.GetString("None")
        Select Case balloontype
            Case Settings.EnumBalloonType.None
                balloontypeval = oResManager.GetString("None")
            Case Settings.EnumBalloonType.Circle
                balloontypeval = oResManager.GetString("Circle")
            Case Settings.EnumBalloonType.Oval
                balloontypeval = oResManager.GetString("Oval")
            Case Settings.EnumBalloonType.Rectangle
                balloontypeval = oResManager.GetString("Rectangle")
            Case Settings.EnumBalloonType.RoundedRectangle
                balloontypeval = oResManager.GetString("RoundedRectangle")
            Case Settings.EnumBalloonType.Hexagon
                balloontypeval = oResManager.GetString("Hexagon")
        End Select

        ' comp is the late-bound active system item found by the symbol handle.
        comp.Symbol.BalloonType.Value = balloontypeval
    End Sub

    Private Function GetMediumCode() As String
        ' Takes the text before the first dash of the selected entry. "H - Hydraulics" gives "H "
        ' with a trailing space, which callers trim. With nothing selected the text is empty, and
        ' an empty code is returned.
        Dim str As String = CmbMediumCode.Text
        Dim sp() As String = str.Split("-"c)
        If sp(0) <> "" Then
            Return sp(0)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Linear scan over the accessory rows. Entry 0 is never filled and holds a null ObjectId, so
    ''' it matches no real symbol. A Nothing array means no accessories were read.
    ''' </summary>
    Private Function IsAccessoryPresent(ByVal SymbolId As Autodesk.AutoCAD.DatabaseServices.ObjectId) As Boolean
        If Not ArrComponentAccessories Is Nothing Then

            For Index As Integer = 0 To ArrComponentAccessories.Length - 1

                If (ArrComponentAccessories(Index).SymbolObjID = SymbolId) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes the ID and number onto every accessory row owned by the symbol. Prefix arrives as an
    ''' Integer and is stored back in the text field, so a number "080" is kept as "80".
    ''' </summary>
    Private Sub AddPrefix(ByVal SymbolId As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal CompID As String, ByVal Prefix As Integer)
        If Not ArrComponentAccessories Is Nothing Then

            For Index As Integer = 0 To ArrComponentAccessories.Length - 1

                If (ArrComponentAccessories(Index).SymbolObjID = SymbolId) Then
                    ArrComponentAccessories(Index).CompID = CompID
                    ArrComponentAccessories(Index).Prefix = Prefix
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Maps 1 to 26 onto A to Z through character codes 65 to 90. Larger values prepend "A" and
    ''' recurse with 26 less: 27 gives "AA", 28 gives "AB", and 53 gives "AAA".
    ''' </summary>
    Private Function GetSuffixChar(ByVal Index As Integer) As String
        If Index <= 26 Then
            Return Chr(64 + Index).ToString
        Else
            Return "A" & GetSuffixChar(Index - 26)
        End If

    End Function

    ''' <summary>
    ''' Keeps the first character and appends the successor of the last one: "AB" gives "AC", and
    ''' "ABC" gives "AD" because the middle characters are dropped.
    ''' </summary>
    Private Function GetNextString(ByVal Index As String) As String
        Dim chararray() As Char = Index.ToCharArray()
        Dim lastCharASCII As Integer = AscW(chararray(chararray.Length - 1))
        Return chararray(0) & Chr(lastCharASCII + 1).ToString
    End Function

    ''' <summary>
    ''' Reads the symbols inside the block definition of a sub-system reference. The valid ones and
    ''' their accessories are appended to the same arrays as in ReadHoses and marked IsSubSystem. It
    ''' commits and disposes the transaction passed in, so the caller must not use that transaction
    ''' afterwards.
    ''' </summary>
    Private Sub ReadChildHoses(acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal oSubSystem As Autodesk.AutoCAD.DatabaseServices.BlockReference)
        Dim acBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord

        'Open block table record
        acBlkTblRec = acTrans.GetObject(oSubSystem.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

        'Loop through each object in the block (inside model space)
        Dim acBTREnum As Autodesk.AutoCAD.DatabaseServices.BlockTableRecordEnumerator
        acBTREnum = acBlkTblRec.GetEnumerator()

        Try
            Do While acBTREnum.MoveNext
                Dim oSymbol As Autodesk.AutoCAD.DatabaseServices.BlockReference
                oSymbol = acTrans.GetObject(acBTREnum.Current, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                'If symbol is a block then
                If oSymbolProperty.IsValidSymbol(oSymbol) Then
                    totalSymbol += 1


                    ' Grows the array by one and keeps the earlier rows; index 0 stays empty.
                    ReDim Preserve ArrComponents(totalSymbol)

                    ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(oSymbol, "ModelCode")
                    If ArrComponents(totalSymbol).ModelCode Is Nothing Then
                        ArrComponents(totalSymbol).ModelCode = String.Empty
                    End If
                    ArrComponents(totalSymbol).SymbolObjID = oSymbol.ObjectId
                    ArrComponents(totalSymbol).PinX = oSymbol.Position.X
                    ArrComponents(totalSymbol).PinY = oSymbol.Position.Y
                    ArrComponents(totalSymbol).ComponentType = oSymbolProperty.GetComponentType(oSymbol)
                    ArrComponents(totalSymbol).ComponentTypeGroup = "Hoses"
                    ArrComponents(totalSymbol).IsSubSystem = True
                    ' The new collection is replaced by ReadAccessory's result. Each accessory
                    ' becomes a row tied to the owning symbol's id and position.
                    Dim oHydAccess As New HyDrawSystem.Accessories
                    oHydAccess = oSymbolProperty.ReadAccessory(oSymbol)

                    If oHydAccess.Count > 0 Then
                        For Index As Integer = 0 To oHydAccess.Count - 1

                            CompAccryCount += 1
                            ReDim Preserve ArrComponentAccessories(CompAccryCount)
                            ArrComponentAccessories(CompAccryCount).ModelCode = CType(oHydAccess(Index).ModelData, HyDrawSystem.Properties).Item("ModelCode").Value
                            ArrComponentAccessories(CompAccryCount).SymbolObjID = oSymbol.ObjectId
                            ArrComponentAccessories(CompAccryCount).PinX = oSymbol.Position.X
                            ArrComponentAccessories(CompAccryCount).PinY = oSymbol.Position.Y
                            ArrComponentAccessories(CompAccryCount).AccessoryID = oHydAccess(Index).NameID
                            ArrComponentAccessories(CompAccryCount).ComponentType = oHydAccess(Index).ComponentType
                            ArrComponentAccessories(CompAccryCount).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(oSymbol)
                            ArrComponentAccessories(CompAccryCount).IsSubSystem = True
                        Next
                    End If
                    oHydAccess = Nothing
                End If
            Loop
            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Fills ArrComponents and ArrComponentAccessories from the selection inside one read
    ''' transaction. It then orders the hoses left to right by insertion X and pulls identical hoses
    ''' next to each other, the order both assignment methods depend on. An empty selection returns
    ''' at once.
    ''' </summary>
    Private Sub ReadHoses()
        Dim strTagPropName As String = String.Empty
        If SymbolObjIds.Count = 0 Then Exit Sub

        ' Counters are reset so each read starts again at index 1; ReDim Preserve then trims or
        ' grows the arrays from there.
        totalSymbol = 0
        CompAccryCount = 0

        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
        acTrans = acDoc.Database.TransactionManager.StartTransaction

        Dim oSymbol As Autodesk.AutoCAD.DatabaseServices.BlockReference
        Dim ArrComponentsTmp() As ModelInfo
        Dim index, index1 As Short

        Try
            Dim acBlkRefId As Autodesk.AutoCAD.DatabaseServices.ObjectId
            For Each acBlkRefId In SymbolObjIds

                oSymbol = acTrans.GetObject(acBlkRefId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                totalSymbol += 1


                ReDim Preserve ArrComponents(totalSymbol)

                ' A symbol without a stored model code gets an empty string, so later reads never
                ' see Nothing.
                ArrComponents(totalSymbol).ModelCode = oSymbolProperty.GetPropertyStoredInXRecord(oSymbol, "ModelCode")
                If ArrComponents(totalSymbol).ModelCode Is Nothing Then
                    ArrComponents(totalSymbol).ModelCode = String.Empty
                End If

                ArrComponents(totalSymbol).SymbolObjID = oSymbol.ObjectId
                ArrComponents(totalSymbol).PinX = oSymbol.Position.X
                ArrComponents(totalSymbol).PinY = oSymbol.Position.Y
                ArrComponents(totalSymbol).ComponentType = oSymbolProperty.GetComponentType(oSymbol)
                ArrComponents(totalSymbol).ComponentTypeGroup = "Hoses"

                Dim oHydAccess As New HyDrawSystem.Accessories
                oHydAccess = oSymbolProperty.ReadAccessory(oSymbol)

                ' Each accessory becomes its own row that points back to the owning symbol through
                ' its id.
                If oHydAccess.Count > 0 Then
                    For index = 0 To oHydAccess.Count - 1

                        CompAccryCount += 1
                        ReDim Preserve ArrComponentAccessories(CompAccryCount)

                        ArrComponentAccessories(CompAccryCount).ModelCode = CType(oHydAccess(index).ModelData, HyDrawSystem.Properties).Item("ModelCode").Value

                        ArrComponentAccessories(CompAccryCount).SymbolObjID = oSymbol.ObjectId
                        ArrComponentAccessories(CompAccryCount).PinX = oSymbol.Position.X
                        ArrComponentAccessories(CompAccryCount).PinY = oSymbol.Position.Y
                        ArrComponentAccessories(CompAccryCount).AccessoryID = oHydAccess(index).NameID
                        ArrComponentAccessories(CompAccryCount).ComponentType = oHydAccess(index).ComponentType
                        ArrComponentAccessories(CompAccryCount).ComponentTypeGroup = oSymbolProperty.GetComponentTypeGroup(oSymbol)
                    Next

                End If
                oHydAccess = Nothing

            Next
            ' The transaction only reads, so committing just ends it. On failure it is aborted,
            ' and rows read up to that point stay in the arrays.
            acTrans.Commit()

        Catch ex As Exception
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try

        ' index1 fixes the count used by both ordering passes.
        index1 = totalSymbol


        ' Sorting Symbol Based on Their Pin point
        index = 0
        Dim index2 As Short = 0
        ReDim ArrComponentsTmp(1)

        ' Bubble sort on PinX with as many full passes as there are hoses. Equal X values are
        ' never swapped, so ties stay in selection order. X values 30, 10, 20 end as 10, 20, 30.
        For index2 = 1 To index1
            For index = 1 To index1 - 1
                If ArrComponents(index).PinX > ArrComponents(index + 1).PinX Then
                    ArrComponentsTmp(1) = ArrComponents(index + 1)
                    ArrComponents(index + 1) = ArrComponents(index)
                    ArrComponents(index) = ArrComponentsTmp(1)
                End If
            Next
        Next

        ' For each position, the first later hose identical to it moves right behind it, and the
        ' hoses in between shift one place right. With A2 and A3 identical to A, the order A, B,
        ' A2, A3 becomes A, A2, B, A3 and then A, A2, A3, B. Each check opens a transaction in
        ' CheckIdenticalSymbol, so the cost grows with the square of the selection.
        For index2 = 1 To index1
            For index = index2 + 1 To index1
                If CheckIdenticalSymbol(ArrComponents(index2).SymbolObjID, ArrComponents(index).SymbolObjID) Then
                    tempArrayshape = ArrComponents(index)

                    ' The shift runs from the end backwards, so no entry is overwritten before it
                    ' is copied.
                    For i As Short = index - 1 To index2 + 1 Step -1
                        ArrComponents(i + 1) = ArrComponents(i)
                    Next

                    ArrComponents(index2 + 1) = tempArrayshape
                    Exit For

                End If
            Next
        Next


    End Sub
    ''' <summary>
    ''' Exact, case-sensitive match against every entry; an empty array returns False.
    ''' </summary>
    Private Function IsPrefixUsed(ByVal Prefix As String, ByVal LastUsedPrifix() As String) As Boolean
        For index As Integer = 0 To LastUsedPrifix.Length - 1
            If Prefix = LastUsedPrifix(index) Then
                Return True
            End If
        Next index

        Return False
    End Function

    ''' <summary>
    ''' Replaces the last character: ("80A", "B") gives "80B". An empty StrItemID throws, because
    ''' Remove would start at -1.
    ''' </summary>
    Private Function IncrementItemIDLastDegit(ByVal StrItemID As String, ByVal ReplaceStr As String) As String
        Dim NewItemId As String = StrItemID.Remove(StrItemID.Length - 1, 1)
        NewItemId = NewItemId & ReplaceStr
        Return NewItemId
    End Function

    ''' <summary>
    ''' Resolves the component type to its type id for the given application, then to its code. Both
    ''' data objects are disposed before returning.
    ''' </summary>
    Private Function GetComponentCode(ByVal compType As String, ByVal HyDrawApplication As String) As String
        Dim oHyDrawdata As New TalvaBex.ComponentData

        Dim acGenData As New TalvaBex.HyDrawGenData
        Dim CompCode As String = oHyDrawdata.GetComponentCode(oHyDrawdata.GetCompTypeIDFromCompType(compType, acGenData.GetApplicationID(HyDrawApplication)))
        oHyDrawdata.Dispose()
        oHyDrawdata = Nothing
        acGenData.Dispose()
        acGenData = Nothing
        Return CompCode

    End Function
    ''/// Added to validate on text changed option and update initial hose id number 
    Private Sub txtStartWith_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStartWith.TextChanged, txtPrefix.TextChanged
        ' Runs on every edit of either the start box or the prefix box, keeping NumberStartAt in
        ' step with the start text. An empty box is not checked here; the click handler reports
        ' that case.
        If txtStartWith.Text <> String.Empty Then
            ' A failed parse leaves NumberStartAt at 0.
            If Int32.TryParse(Me.txtStartWith.Text, NumberStartAt) = False Then
                MsgBox(oResManager.GetString("TheNumberIsInvalidOrTooLarge"), MsgBoxStyle.OkOnly, Me.Text)
                txtStartWith.SelectAll()
                Me.txtStartWith.Focus()
            End If
        End If
    End Sub

    Private Sub ChkUseCurntBalloonType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkUseCurntBalloonType.CheckedChanged
    End Sub

    ''' <summary>
    ''' Opens the symbol for write under a document lock and saves the accessory collection on it.
    ''' The lock and the transaction are disposed in Finally, whether the save succeeds or fails; on
    ''' failure the change is aborted.
    ''' </summary>
    Private Sub SaveSymbolAccessoriesData(ByVal SymbolId As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal oHydAccessries As Accessories)

        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
        acTrans = acDoc.Database.TransactionManager.StartTransaction
        Dim oDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try

            Dim oSymbol As Autodesk.AutoCAD.DatabaseServices.BlockReference

            oSymbol = acTrans.GetObject(SymbolId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

            oSymbolProperty.SaveAccessories(oSymbol, oHydAccessries)


            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()

        Finally
            oDocLock.Dispose()
            acTrans.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Reads the component type inside its own lock and transaction; an error yields an empty
    ''' string.
    ''' </summary>
    Private Function GetComponentType(ByVal SymbolId As Autodesk.AutoCAD.DatabaseServices.ObjectId) As String
        Dim ComponentType As String = String.Empty
        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
        acTrans = acDoc.Database.TransactionManager.StartTransaction
        Dim oDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try

            Dim oSymbol As Autodesk.AutoCAD.DatabaseServices.BlockReference

            oSymbol = acTrans.GetObject(SymbolId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

            ComponentType = oSymbolProperty.GetComponentType(oSymbol)

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()

        Finally
            oDocLock.Dispose()
            acTrans.Dispose()
        End Try
        Return ComponentType

    End Function

    ''' <summary>
    ''' Lets oSymbolProperty read the application type within a transaction created here; an error
    ''' gives an empty string.
    ''' </summary>
    Private Function GetApplciationType(ByVal SymbolId As Autodesk.AutoCAD.DatabaseServices.ObjectId) As String
        Dim ApplicationType As String = String.Empty
        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction
        acTrans = acDoc.Database.TransactionManager.StartTransaction
        Dim oDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = acDoc.LockDocument(Autodesk.AutoCAD.ApplicationServices.DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
        Try
            ApplicationType = oSymbolProperty.GetApplicationType(acTrans, SymbolId)

            acTrans.Commit()
        Catch ex As Exception
            acTrans.Abort()

        Finally
            oDocLock.Dispose()
            acTrans.Dispose()

        End Try
        Return ApplicationType

    End Function

    Private Sub FGenerateItem_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' StartPosition is Manual in the designer, so the position is set here once the form is
        ' shown.
        CUtility.GetFormLocationAsPerScreen(Me)
    End Sub

    ''' <summary>
    ''' Each entry starts with a one-letter medium code followed by " - ". GetMediumCode relies on
    ''' that layout, so any new entry must keep its code before the first dash.
    ''' </summary>
    Private Sub FillMediumCodeCombo()
        Me.CmbMediumCode.Items.Add("H - " & oResManager.GetString("Hydraulics"))
        Me.CmbMediumCode.Items.Add("P - " & oResManager.GetString("Pneumatics"))
        Me.CmbMediumCode.Items.Add("C - " & oResManager.GetString("Cooling"))
        Me.CmbMediumCode.Items.Add("K - " & oResManager.GetString("CoolingLubricant"))
        Me.CmbMediumCode.Items.Add("L - " & oResManager.GetString("Lubricant"))
        Me.CmbMediumCode.Items.Add("G - " & oResManager.GetString("GasEngineering"))
    End Sub
End Class
