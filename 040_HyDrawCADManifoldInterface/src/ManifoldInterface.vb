Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports VelviNex
Imports HyDrawSystem
Imports HyDrawCAD2024_Utility
Imports HyDrawCAD_CommonFunction
Imports ObvaRia
Imports HyDrawCAD_Connections
Imports HyDrawCAD_NetList
Imports VestLocalization
Partial Public Class ManifoldInterface

    Private Const AppName As String = "HyDrawNetInfo"
    Const NetNamesAttribTag As String = "FREE8"
    Private HyDrawInsertSymb As SymbolProperty
    Private hydSysComp As Components
    Private hydSysPort As Ports
    Private hydSysOrifice As Components
    Private hydSysPropSpecs As PropertySpec
    Private ObjManifold As Manifold
    Private msgBoxCaption As String

    Private Shared WithEvents dlgSaveFile As SaveFileDialog
    Private NetCreated As Boolean = False

    Private oNet As CNetList
    Private NetLists As NetLists
    Private NetList As NetList
    Friend Const SelectedBackColor As Integer = 6936057
    Private acDoc As Autodesk.AutoCAD.ApplicationServices.Document
    Private SelectedsymolId As ObjectIdCollection
    Private FreePortColl As New Collection
    Private CheckedSymbol As New Collection
    Private UnconnectedsymolId As ObjectIdCollection
    Private ManifoldLists As ObjectIdCollection
    Private oResManager As ResManager
    Private drgSettig As Settings
    Private Const StackXData As String = "StackData"

    ''' <summary>
    ''' The constructor AutoCAD calls for the EXpManifold command.
    ''' </summary>
    Public Sub New()
        Me.New("Export to MDTools")
    End Sub

    ''' <summary>
    ''' The optional title is stored first but then replaced by the localized "ExportToMdtools"
    ''' resource string, so every message box from this class shows that resource text as its
    ''' caption.
    ''' </summary>
    Public Sub New(Optional ByVal msgBoxTitle As String = "Export to MDTools")
        msgBoxCaption = msgBoxTitle
        hydSysComp = New Components
        hydSysPort = New Ports
        hydSysOrifice = New Components
        hydSysPropSpecs = New PropertySpec
        ObjManifold = New Manifold
        ' The active document is captured once, when the object is built, so later selection,
        ' settings reads and naming all work on that document even if another drawing becomes
        ' active afterwards.
        acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        oResManager = New ResManager
        msgBoxCaption = oResManager.GetString("ExportToMdtools")
    End Sub

    ''' <summary>
    ''' Registers the AutoCAD command that runs the full export: gather the manifold from the
    ''' drawing, ask for a target file, then write it as XML.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("EXpManifold")>
    Public Sub ExportManifold()
        Dim oManifold As Manifold = Nothing
        If GetManifoldData(oManifold) Then
            ' A manifold with no cavities ends the command without a dialog or a message.
            If oManifold.NumberOfCavities > 0 Then
                dlgSaveFile = New SaveFileDialog
                dlgSaveFile.Filter = " (.xml)|*.xml"
                ' When no folder has been stored yet, the dialog opens on the desktop; otherwise
                ' it opens on the stored folder.
                If My.Settings.InitialDirectoryPath = String.Empty Then
                    dlgSaveFile.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                Else
                    dlgSaveFile.InitialDirectory = My.Settings.InitialDirectoryPath
                End If
                If dlgSaveFile.ShowDialog = DialogResult.OK Then
                    ' The folder is saved to the user settings at once, so it is kept for later
                    ' sessions even if the write below fails.
                    My.Settings.InitialDirectoryPath = System.IO.Path.GetDirectoryName(dlgSaveFile.FileName)
                    My.Settings.Save()
                    ' Any failure while writing the XML is shown to the user in a message box and
                    ' is not passed on to AutoCAD.
                    Try
                        oManifold.WriteToXML(dlgSaveFile.FileName)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True and sets the ByRef argument only when every step succeeds. Any False return,
    ''' from a cancelled selection, a failed net list, a failed item-ID check, a failed drawing
    ''' read, a Cancel on the warning, or a failed component or port step, leaves the argument
    ''' unchanged.
    ''' </summary>
    Public Function GetManifoldData(ByRef ObjVESTManifold As Manifold) As Boolean
        ' Nothing and an empty collection are handled differently: Nothing returns quietly, while
        ' an empty selection tells the user that no symbol was selected.
        SelectedsymolId = CCommand.SelectSymbolsPortConnectionLinesFromEnvelope(Me.acDoc, True, True, True, "")
        If SelectedsymolId Is Nothing Then Return False
        If SelectedsymolId.Count = 0 Then
            MsgBox(oResManager.GetString("NoSymbolSelected"), , msgBoxCaption)
            Return False
        End If
        Dim MsgStr As String = String.Empty
        ' The drawing settings are read before the net list is built because IsCreateNetList needs
        ' them, and their DrawingUnit later decides the manifold length unit.
        drgSettig = CUtility.ReadData(Me.acDoc)
        Me.HyDrawInsertSymb = New SymbolProperty(Me.acDoc)
        ' On failure, IsCreateNetList fills MsgStr through its argument, and that text becomes the
        ' message shown to the user.
        If Not IsCreateNetList(SelectedsymolId, MsgStr, drgSettig, HyDrawInsertSymb) Then
            MsgBox(MsgStr, , msgBoxCaption)
            Return False
        End If
        If Not CheckForItemID() Then Return False
        ' Only this entry point renumbers the nets. Because of that, it must call
        ' UpdateNetsInCavity later to swap the old net names stored in the cavities for the new
        ' ones.
        RenameNetsSeriallyAscending()
        If Not ReadDrawing() Then Return False
        ' FreePortColl is a 1-based VB Collection filled while the drawing is read. The names are
        ' joined into one readable list: items A, B and C give "A, B" followed by the localized
        ' "And" and then "C".
        If FreePortColl.Count > 0 Then
            Dim i As Integer
            Dim portMsg As String = String.Empty
            For i = 1 To FreePortColl.Count
                If i = 1 Then
                    portMsg = FreePortColl.Item(i)
                Else
                    If i = FreePortColl.Count Then
                        portMsg = portMsg + " " + oResManager.GetString("And") + " " & FreePortColl.Item(i)
                    Else
                        portMsg = portMsg + ", " & FreePortColl.Item(i)
                    End If
                End If
            Next
            ' A single item gets a sentence that starts with its name, while several items get a
            ' heading line and then the list. In both cases Cancel stops the export, and OK goes
            ' on with the unconnected items left in.
            If FreePortColl.Count = 1 Then
                If MsgBox(portMsg + " " + oResManager.GetString("IsNotConnectedInTheSchematicClickOKToContinue"), MsgBoxStyle.OkCancel, msgBoxCaption) = MsgBoxResult.Cancel Then
                    Return False
                End If
            Else
                If MsgBox(oResManager.GetString("FollowingItemsAreNotConnectedInTheSchematicClickOKToContinue") + Environment.NewLine + portMsg, MsgBoxStyle.OkCancel, msgBoxCaption) = MsgBoxResult.Cancel Then
                    Return False
                End If
            End If

        End If

        ' A single connection configuration object is handed to all three cavity steps.
        Dim objconval As New HyDrawCAD2024_Utility.ConnectionConfig

        ' Components must be added before ports and orifices. A failure in the component or port
        ' step stops the export, while the result of the orifice step is ignored.
        If Not Me.addComponentCavity(objconval) Then Return False
        If Not Me.addPortsCavity(objconval) Then Return False
        Me.addOrificeCavity(objconval)
        SetNet()
        ReadStackData()
        ' The plug count is the number of entries in hydSysOrifice at this point, after the
        ' orifice cavities have been added.
        ObjManifold.NoOfOrificePlugs = Me.hydSysOrifice.Count
        ProcessForSlipInCartridge()
        ' This runs last among the net steps, so that every cavity already exists and the nets
        ' have already been renumbered.
        UpdateNetsInCavity()
        ' Any unit other than Inches is written as "MM".
        If drgSettig.DrawingUnit = Settings.EnumUnitType.Inches Then
            ObjManifold.LengthUnit = "Inch"
        Else
            ObjManifold.LengthUnit = "MM"
        End If
        ObjManifold.ManifoldName = GetName()
        ' The caller receives a reference to the same Manifold field that this object keeps, not a
        ' separate copy.
        ObjVESTManifold = Me.ObjManifold
        Return True
    End Function
    ''' <summary>
    ''' Cavities are numbered from 1, and each one is checked at port positions 1 to 6. A blank net
    ''' name is skipped. Any other name is looked up in the 0-based NetLists by OldName, and the
    ''' first match wins. For example, a port holding "12" where an entry has OldName "12" and
    ''' NetName "N1" becomes "N1". A name with no match stays unchanged.
    ''' </summary>
    Private Sub UpdateNetsInCavity()
        'Update NetName instead of Symbol Item ID.
        For i As Integer = 1 To ObjManifold.NumberOfCavities
            Dim CurrCav As Cavity = ObjManifold.GetCavity(i)
            Dim j As Integer = 1
            Do
                Dim netId As String = CurrCav.GetPortNetName(CShort(j))
                If Trim(netId) <> "" Then
                    For k As Integer = 0 To NetLists.Count - 1
                        Dim Netlst As NetList = NetLists.Item(k)
                        If netId = Netlst.OldName Then
                            CurrCav.SetPortNetName(j, Netlst.NetName)
                            Exit For
                        End If
                    Next
                End If
                j = j + 1
            Loop Until j > 6
        Next
    End Sub

    ''' <summary>
    ''' Follows the same steps as GetManifoldData, but selects every symbol instead of an envelope.
    ''' It does not renumber the nets or call UpdateNetsInCavity, so the cavities keep the net names
    ''' produced by the net list.
    ''' </summary>
    Public Function GetDefaultManifoldData(ByRef ObjVESTManifold As Manifold) As Boolean
        SelectedsymolId = CCommand.SelectAllSymbols(Me.acDoc, True, True, True, True)

        If SelectedsymolId Is Nothing Then Return False
        If SelectedsymolId.Count = 0 Then
            MsgBox(oResManager.GetString("NoSymbolSelected"), , msgBoxCaption)
            Return False
        End If
        Dim MsgStr As String = String.Empty
        Me.HyDrawInsertSymb = New SymbolProperty(Me.acDoc)
        drgSettig = CUtility.ReadData(Me.acDoc)
        If Not IsCreateNetList(SelectedsymolId, MsgStr, drgSettig, HyDrawInsertSymb) Then
            MsgBox(MsgStr, , msgBoxCaption)
            Return False
        End If
        If Not CheckForItemID() Then Return False

        If Not ReadDrawing() Then Return False

        If FreePortColl.Count > 0 Then
            Dim i As Integer
            Dim portMsg As String = String.Empty
            For i = 1 To FreePortColl.Count
                If i = 1 Then
                    portMsg = FreePortColl.Item(i)
                Else
                    If i = FreePortColl.Count Then
                        portMsg = portMsg + " " + oResManager.GetString("And") + " " & FreePortColl.Item(i)
                    Else
                        portMsg = portMsg + ", " & FreePortColl.Item(i)
                    End If
                End If
            Next
            If FreePortColl.Count = 1 Then
                If MsgBox(portMsg + " " + oResManager.GetString("IsNotConnectedInTheSchematicClickOKToContinue"), MsgBoxStyle.OkCancel, msgBoxCaption) = MsgBoxResult.Cancel Then
                    Return False
                End If
            Else
                If MsgBox(oResManager.GetString("FollowingItemsAreNotConnectedInTheSchematicClickOKToContinue") + Environment.NewLine + portMsg, MsgBoxStyle.OkCancel, msgBoxCaption) = MsgBoxResult.Cancel Then
                    Return False
                End If
            End If

        End If

        Dim objconval As New HyDrawCAD2024_Utility.ConnectionConfig

        If Not Me.addComponentCavity(objconval) Then Return False
        If Not Me.addPortsCavity(objconval) Then Return False
        Me.addOrificeCavity(objconval)
        SetNet()
        ReadStackData()
        ObjManifold.NoOfOrificePlugs = Me.hydSysOrifice.Count
        ProcessForSlipInCartridge()
        If drgSettig.DrawingUnit = Settings.EnumUnitType.Inches Then
            ObjManifold.LengthUnit = "Inch"
        Else
            ObjManifold.LengthUnit = "MM"
        End If
        ObjManifold.ManifoldName = GetName()
        ObjVESTManifold = Me.ObjManifold
        Return True
    End Function
    ''' <summary>
    ''' Same sequence as GetDefaultManifoldData, but the symbols come from SelectSymbolsForeFAST.
    ''' The nets are not renumbered here either.
    ''' </summary>
    Public Function GetManifoldDataeFAST(ByRef ObjVESTManifold As Manifold) As Boolean
        SelectedsymolId = CCommand.SelectSymbolsForeFAST(Me.acDoc)

        If SelectedsymolId Is Nothing Then Return False
        If SelectedsymolId.Count = 0 Then
            MsgBox(oResManager.GetString("NoSymbolSelected"), , msgBoxCaption)
            Return False
        End If
        Dim MsgStr As String = String.Empty
        drgSettig = CUtility.ReadData(Me.acDoc)
        Me.HyDrawInsertSymb = New SymbolProperty(Me.acDoc)
        If Not IsCreateNetList(SelectedsymolId, MsgStr, drgSettig, HyDrawInsertSymb) Then
            MsgBox(MsgStr, , msgBoxCaption)
            Return False
        End If

        If Not CheckForItemID() Then Return False


        If Not ReadDrawing() Then Return False

        If FreePortColl.Count > 0 Then
            Dim i As Integer
            Dim portMsg As String = String.Empty
            For i = 1 To FreePortColl.Count
                If i = 1 Then
                    portMsg = FreePortColl.Item(i)
                Else
                    If i = FreePortColl.Count Then
                        portMsg = portMsg + " " + oResManager.GetString("And") + " " & FreePortColl.Item(i)
                    Else
                        portMsg = portMsg + ", " & FreePortColl.Item(i)
                    End If
                End If
            Next
            If FreePortColl.Count = 1 Then
                If MsgBox(portMsg + " " + oResManager.GetString("IsNotConnectedInTheSchematicClickOKToContinue"), MsgBoxStyle.OkCancel, msgBoxCaption) = MsgBoxResult.Cancel Then
                    Return False
                End If
            Else
                If MsgBox(oResManager.GetString("FollowingItemsAreNotConnectedInTheSchematicClickOKToContinue") + Environment.NewLine + portMsg, MsgBoxStyle.OkCancel, msgBoxCaption) = MsgBoxResult.Cancel Then
                    Return False
                End If
            End If

        End If

        Dim objconval As New HyDrawCAD2024_Utility.ConnectionConfig

        If Not Me.addComponentCavity(objconval) Then Return False
        If Not Me.addPortsCavity(objconval) Then Return False
        Me.addOrificeCavity(objconval)
        SetNet()
        ReadStackData()
        ObjManifold.NoOfOrificePlugs = Me.hydSysOrifice.Count
        ProcessForSlipInCartridge()
        If drgSettig.DrawingUnit = Settings.EnumUnitType.Inches Then
            ObjManifold.LengthUnit = "Inch"
        Else
            ObjManifold.LengthUnit = "MM"
        End If
        ObjManifold.ManifoldName = GetName()
        ObjVESTManifold = Me.ObjManifold
        Return True
    End Function

#Region "Private Function and subroutines"
    ''' <summary>
    ''' The manifold name is the file part of the document name, cut at its first dot. For example,
    ''' "Work\valve.block.dwg" gives "valve", and a name with no backslash is used whole before the
    ''' dot is cut.
    ''' </summary>
    Private Function GetName() As String
        Dim filen As String = Me.acDoc.Name
        Dim fileA1() As String = filen.Split("\"c, "/"c)
        filen = fileA1(fileA1.Length - 1)
        Dim fileA2() As String = filen.Split(".")
        Return fileA2(0)
    End Function
#End Region


End Class
