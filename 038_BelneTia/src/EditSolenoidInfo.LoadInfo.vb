Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Customization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Windows
Imports ObvaRia
Imports VestLocalization

Partial Public Class EditSolenoidInfo
    Inherits System.Windows.Forms.Form

    Private Solenoid1Functions, Solenoid2Functions As New Collection

    Public SolenoidNumber As Integer = 0
    Public internalNumber As Integer = 0

    Public SolDictionary As New Dictionary(Of String, Collection)

    Private IsSubSystem As Boolean = False

    ''' <summary>
    ''' Keyed by SolenoidFunction.InternalName, so each function appears once for the whole drawing;
    ''' VB Collection keys ignore case, so "Lift" and "LIFT" share one entry.
    ''' </summary>
    Private MasterFunctions As New Collection
    Private SolValveCollection As New Collection

    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub


    ''' <summary>
    ''' InitializeComponent has to run first, so that the controls and ToolTip1 exist before their
    ''' texts are replaced from the resource file.
    ''' </summary>
    Public Sub New(ByVal SymbolsId As ObjectId, ByVal acDocument As Autodesk.AutoCAD.ApplicationServices.Document)

        InitializeComponent()
        SelectedSymbolsId = SymbolsId
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, Me.ToolTip1)

        acDoc = acDocument

    End Sub


    Private Sub EditSolenoidInfo_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        myInstance = Nothing
    End Sub

    ''' <summary>
    ''' Fills the dialog from the chosen entity before it is shown, and returns False when nothing
    ''' should be shown: the entity is an envelope, or no solenoid rows could be read, including
    ''' when an AutoCAD runtime error aborted the read.
    ''' </summary>
    Friend Function LoadSolenoidInfo() As Boolean

        '' Initialization of the variables
        oHydSettings = HyDrawCAD2024_Utility.CUtility.ReadData(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument)
        Dim acCurrDb As Database = acDoc.Database

        oSymbolProperty = New SymbolProperty(acDoc)

        '' Start a transaction
        Using acTrans As Transaction = acCurrDb.TransactionManager.StartTransaction()
            visSymbolShape = acTrans.GetObject(Me.SelectedSymbolsId, OpenMode.ForRead)

            '' Check whether the selected item is an Envelope.
            '' If the selected item is an Envelope, no action needs to be taken.
            If oSymbolProperty.IsEnvelope(visSymbolShape) Then
                Me.acDoc.Editor.WriteMessage(resManager.GetString("InvalidSelection") + vbNewLine)

                ' Leaving the Using block without Commit disposes the transaction, which aborts
                ' it; nothing has been read or changed at this point.
                Return False

            Else

                Try

                    ' Scans all of model space and fills MasterFunctions before the selection's
                    ' own solenoid IDs are listed; it uses the same transaction.
                    Me.ReadMasterFunctionsForDrawing(acTrans)
                    If oSymbolProperty.IsValidSubSystem(visSymbolShape) Then
                        Me.IsSubSystem = True
                        Dim visSubSys As BlockReference = visSymbolShape
                        Dim blockTableRec As BlockTableRecord = acTrans.GetObject(visSubSys.BlockTableRecord, OpenMode.ForRead)
                        ' Every valid non-envelope symbol in the subsystem's block definition is
                        ' passed to ReadSolenoidID in turn, so the grid collects rows from all of
                        ' them.
                        For Each objectId In blockTableRec
                            Dim ent As Entity = acTrans.GetObject(objectId, OpenMode.ForRead)
                            If oSymbolProperty.IsValidSymbol(ent) And Not oSymbolProperty.IsEnvelope(ent) Then
                                Me.SubChBlocRef = ent

                                ReadSolenoidID(acDoc, Me.SubChBlocRef)
                            End If
                        Next
                    Else
                        Me.IsSubSystem = False
                        ReadSolenoidID(acDoc, visSymbolShape)
                        ' Only for a single symbol: when reading IDs added no rows,
                        ' ReadSolenoidName is tried instead; subsystems get no such fallback.
                        If Me.DGVSolenoidName.RowCount = 0 Then
                            Me.ReadSolenoidName()

                        End If
                    End If
                    ' Called directly with Nothing for sender and e so the controls that depend on
                    ' the grid selection match the freshly loaded rows; the handler therefore must
                    ' not use either argument.
                    Me.DGVSolenoidName_SelectionChanged(Nothing, Nothing)

                    ' An AutoCAD runtime exception from any step above skips this Commit and
                    ' aborts instead, leaving whatever rows were added before it; other exception
                    ' types leave the function, and Using still disposes the transaction.
                    acTrans.Commit()
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    acTrans.Abort()

                End Try


            End If

        End Using

        ' One check covers an aborted read, an envelope-free symbol without solenoids, and a
        ' subsystem that contains no valid symbols.
        If Me.DGVSolenoidName.RowCount = 0 Then
            MsgBox(resManager.GetString("CouldNotRetrieveSolenoidIDFromTheSelectedSymbol"), MsgBoxStyle.OkOnly, Me.Text)
            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Builds MasterFunctions from top-level symbols in model space and from symbols one level
    ''' inside subsystem definitions. For each attribute whose tag contains both SOLENOID and
    ''' FUNCTION, it reads that attribute's functions with PublicMethods.ReadSolenoidFunctions and
    ''' records the symbol against each function. Example: tag "Solenoid1Function" matches,
    ''' "Solenoid1ID" does not.
    ''' </summary>
    Private Sub ReadMasterFunctionsForDrawing(ByVal acTrans As Transaction)

        Dim acBlkTbl As BlockTable = acTrans.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
        Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForRead)
        Dim objId As ObjectId
        Dim acEnt As Entity

        For Each objId In acBlkTblRec
            acEnt = acTrans.GetObject(objId, OpenMode.ForRead)

            If TypeOf (acEnt) Is BlockReference Then

                ' Subsystems are tested first and scanned through their block definition, so a
                ' subsystem inserted twice visits the same inner symbols twice, and the inner
                ' block references are recorded rather than the subsystem reference.
                If oSymbolProperty.IsValidSubSystem(acEnt) Then
                    ' Now check the Objects of the Subsystem block 

                    Dim sBlock As BlockReference = acEnt
                    acEnt = Nothing
                    Dim acBlkTblRecSub As BlockTableRecord = acTrans.GetObject(sBlock.BlockTableRecord, OpenMode.ForRead)
                    Dim objIdSub As ObjectId
                    Dim acEntSub As Entity

                    For Each objIdSub In acBlkTblRecSub
                        acEntSub = acTrans.GetObject(objIdSub, OpenMode.ForRead)


                        If TypeOf (acEntSub) Is BlockReference Then
                            If oSymbolProperty.IsValidSymbol(acEntSub) And Not oSymbolProperty.IsEnvelope(acEntSub) Then

                                Dim bRef As BlockReference = acEntSub
                                acEntSub = Nothing
                                Dim acblkAttCol As AttributeCollection = bRef.AttributeCollection

                                Dim attId As ObjectId
                                For Each attId In acblkAttCol
                                    Dim acAttRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)

                                    ' The case-insensitive match means tags such as
                                    ' "SOLENOID2FUNCTION" or "solenoid2function" count as well.
                                    If acAttRef.Tag.ToUpperInvariant.Contains("SOLENOID") And acAttRef.Tag.ToUpperInvariant.Contains("FUNCTION") Then
                                        Dim fnc1 As String = acAttRef.Tag

                                        Dim SolenoidFunctions As Collection = PublicMethods.ReadSolenoidFunctions(acDoc, bRef, fnc1)

                                        For Each solenoidFunction As SolenoidInfo.SolenoidFunction In SolenoidFunctions
                                            ' Collection.Add throws on a key that already exists,
                                            ' so a function is added only the first time its
                                            ' internal name is seen.
                                            If Not Me.MasterFunctions.Contains(solenoidFunction.InternalName) Then

                                                MasterFunctions.Add(solenoidFunction, solenoidFunction.InternalName)

                                            End If
                                            ' Runs for new and existing entries alike, so every
                                            ' symbol using a function is attached to the single
                                            ' shared SolenoidFunction object; the call is
                                            ' late-bound on the Collection item.
                                            MasterFunctions(solenoidFunction.InternalName).addSymbol(bRef)

                                        Next

                                    End If

                                Next

                            End If
                        End If
                    Next

                ElseIf oSymbolProperty.IsValidSymbol(acEnt) And Not oSymbolProperty.IsEnvelope(acEnt) Then
                    ' Same handling as for symbols inside a subsystem, applied to a symbol placed
                    ' directly in model space.
                    Dim bRef As BlockReference = acEnt
                    acEnt = Nothing

                    Dim acblkAttCol As AttributeCollection = bRef.AttributeCollection

                    Dim attId As ObjectId
                    For Each attId In acblkAttCol
                        Dim acAttRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)

                        If acAttRef.Tag.ToUpperInvariant.Contains("SOLENOID") And acAttRef.Tag.ToUpperInvariant.Contains("FUNCTION") Then
                            Dim fnc1 As String = acAttRef.Tag
                            Dim SolenoidFunctions As Collection = PublicMethods.ReadSolenoidFunctions(acDoc, bRef, fnc1)

                            For Each solenoidFunction As SolenoidInfo.SolenoidFunction In SolenoidFunctions
                                If Not Me.MasterFunctions.Contains(solenoidFunction.InternalName) Then

                                    MasterFunctions.Add(solenoidFunction, solenoidFunction.InternalName)

                                End If
                                MasterFunctions(solenoidFunction.InternalName).addSymbol(bRef)

                            Next

                        End If

                    Next
                End If
            End If
        Next

    End Sub


    Private Sub ChangeTag(ByVal acTrans As Transaction, visSymbolShape As Entity)

        If oSymbolProperty.IsValidSubSystem(visSymbolShape) Then
            Dim visSubSys As BlockReference = visSymbolShape
            Dim blockTableRec As BlockTableRecord = acTrans.GetObject(visSubSys.BlockTableRecord, OpenMode.ForRead)
            For Each objectId In blockTableRec
                Dim ent As Entity = acTrans.GetObject(objectId, OpenMode.ForRead)
                If oSymbolProperty.IsValidSymbol(ent) And Not oSymbolProperty.IsEnvelope(ent) Then
                    Dim bRef As BlockReference = ent
                End If
            Next

        Else
            Dim t_bRef As BlockReference = visSymbolShape

        End If


    End Sub

    ''' <summary>
    ''' Renames solenoid attribute tags so they carry each solenoid's own ID, walking attributes in
    ''' collection order. An ID attribute sets SolID from its text, and the next function attribute
    ''' is renamed with that SolID. Example: an ID attribute "Solenoid1ID" with text "2" becomes
    ''' "Solenoid2ID", and a following "Solenoid1Function" becomes "Solenoid2Function", with its
    ''' string XData carried over. A function attribute met before any ID attribute gets an empty
    ''' SolID, giving "SolenoidFunction".
    ''' </summary>
    Private Sub ChangeTagString(ByVal acTrans As Transaction, ByVal oAttCol As AttributeCollection)
        Dim SolID As String = String.Empty
        Dim attId As ObjectId
        For Each attId In oAttCol
            ' Opened for read; UpgradeOpen is used only when a tag actually changes, and the
            ' changes stand only if the caller commits the transaction.
            Dim acAttRef As AttributeReference = acTrans.GetObject(attId, OpenMode.ForRead)
            If acAttRef.Tag.ToUpperInvariant.Contains("SOLENOID") Then
                If Not acAttRef.Tag.ToUpperInvariant.Contains("FUNCTION") Then
                    SolID = acAttRef.TextString
                    ' String.Equals is case-sensitive here, so "SOLENOID2ID" with text "2" is
                    ' still rewritten to "Solenoid2ID".
                    If Not acAttRef.Tag.Equals("Solenoid" + SolID + "ID") Then
                        acAttRef.UpgradeOpen()
                        acAttRef.Tag = "Solenoid" + SolID + "ID"
                        acAttRef.DowngradeOpen()
                    End If

                Else
                    If Not acAttRef.Tag.Equals("Solenoid" + SolID + "Function") Then
                        'Get existing XData and write new tag with regards the XData

                        Dim oXData As ResultBuffer = acAttRef.GetXDataForApplication(acAttRef.Tag)
                        Dim sValue As String = String.Empty
                        If Not oXData Is Nothing Then
                            For Each xDataCode As TypedValue In oXData
                                ' Group code 1000 is an XData string; if several are present, the
                                ' last one wins.
                                If xDataCode.TypeCode = 1000 Then
                                    sValue = xDataCode.Value
                                End If
                            Next

                        End If

                        Dim resBuffer As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = New ResultBuffer

                        acAttRef.UpgradeOpen()
                        acAttRef.Tag = "Solenoid" + SolID + "Function"
                        'create the XData
                        resBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, acAttRef.Tag))
                        'search for the old XData
                        resBuffer.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, sValue))
                        ' The new application name has to be registered before XData naming it is
                        ' assigned, so this must come before the XData assignments below.
                        Me.RegisterXDataApp(acAttRef.Tag)

                        'These lines will clear previous EED
                        acAttRef.XData = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer( _
                            New Autodesk.AutoCAD.DatabaseServices.TypedValue( _
                            1001, acAttRef.Tag))
                        ' The final XData holds the new tag as application name (1001) followed by
                        ' the old string value (1000), so the function stays linked under the
                        ' renamed tag.
                        acAttRef.XData = resBuffer
                        acAttRef.DowngradeOpen()
                    End If


                End If

            End If


        Next

    End Sub

End Class
