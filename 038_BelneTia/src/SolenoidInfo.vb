Imports System.Text
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.Filters
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Runtime

Imports AcAp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application

Imports AcadApp = Autodesk.AutoCAD.ApplicationServices
Imports AcadDb = Autodesk.AutoCAD.DatabaseServices
Imports AcadGe = Autodesk.AutoCAD.Geometry
Imports AcadEd = Autodesk.AutoCAD.EditorInput
Imports AcadBrx = Autodesk.AutoCAD.BoundaryRepresentation
Imports VestLocalization

Imports HyDrawCAD_CommonFunction.CCommand

Imports PIDDataFunctions

''' <summary>
''' Lets the user edit the solenoid details of a picked valve symbol, add solenoid IDs to a library,
''' and read the solenoid data stored on a symbol. The SI command selects a symbol and passes its
''' ObjectId and the active document to the EditSolenoidInfo dialog, which is shown modally only
''' when loading succeeds. ReadSolenoidID scans a block reference's attributes for a solenoid tag
''' and returns the ID text, the visibility and two regional names taken from the attribute and its
''' SOLENOID xdata. The shared SolInt counter links two calls: each ReadSolenoidFunctionData call
''' raises it, and UpdatFunctionNameInSymbol passes it on and then resets it, so the reads must come
''' before the update. The nested SolenoidFunction holds one function's name, ID, show flag and the
''' symbols that use it.
''' </summary>
Public Class SolenoidInfo
    Dim oResManager As New ResManager
    ''' <summary>
    ''' Shared by every instance, so the count spans all SolenoidInfo objects until
    ''' UpdatFunctionNameInSymbol sets it back to zero.
    ''' </summary>
    Public Shared SolInt As Integer = 0

    <CommandMethod("SI")> _
    Public Sub ShowSolenoidInfo()
        Dim SymbolsId As AcadDb.ObjectId
        If IsNothing(AcadApp.Core.Application.DocumentManager.MdiActiveDocument) = False Then
            If SelectASymbol(AcadApp.Core.Application.DocumentManager.MdiActiveDocument, SymbolsId) = True Then
                ' A successful selection can still leave a null id, which is reported instead of
                ' opening the dialog.
                If SymbolsId.IsNull = True Then
                    MsgBox(oResManager.GetString("NoValidSymbolSelected"), , oResManager.GetString("SolenoidInfo"))
                Else
                    ' The resource manager is set on the class itself, before the dialog's
                    ' constructor localizes its controls through it.
                    EditSolenoidInfo.SetResourceManager(oResManager)
                    Dim oEditSolenoidInfo As New EditSolenoidInfo(SymbolsId, AcadApp.Core.Application.DocumentManager.MdiActiveDocument)
                    ' The dialog is shown only when loading returns True; otherwise the command
                    ' ends without a message.
                    If oEditSolenoidInfo.LoadSolenoidInfo = True Then
                        acApp.ShowModalDialog(oEditSolenoidInfo)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds an entry to the Solenoid ID library
    ''' </summary>
    ''' <remarks></remarks>
    <CommandMethod("SolenoidCommand")> _
    Public Sub LibrarySolenoid()
        Dim strOptions As New PromptStringOptions(oResManager.GetString("EnterSolenoidID"))
        Dim strResult As PromptResult = AcadApp.Core.Application.DocumentManager.MdiActiveDocument.Editor.GetString(strOptions)
        ' A cancelled prompt or an empty string adds nothing to the library; the text is passed on
        ' as typed, without trimming.
        If strResult.Status = PromptStatus.OK Then
            Dim Entered As String = strResult.StringResult
            If Entered <> "" Then
                Dim oAddLib As New AddLibrarySolenoidID
                oAddLib.AddSolenoidID(Entered)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Follows the same path as the SI command but for a symbol the caller has already chosen, so
    ''' no selection or null-id check is made here.
    ''' </summary>
    Public Sub ShowSolenoidInfo(ByVal SymbolsId As AcadDb.ObjectId)
        If IsNothing(AcadApp.Core.Application.DocumentManager.MdiActiveDocument) = False Then
            Dim oEditSolenoidInfo As New EditSolenoidInfo(SymbolsId, AcadApp.Core.Application.DocumentManager.MdiActiveDocument)
            EditSolenoidInfo.SetResourceManager(oResManager)
            If oEditSolenoidInfo.LoadSolenoidInfo = True Then
                acApp.ShowModalDialog(oEditSolenoidInfo)
            End If
        End If
    End Sub
    Public Function ReadSolenoidFunctionData(ByVal acDoc As Document, ByVal Symbol As AcadDb.Entity, ByVal SolIndex As Integer) As Collection
        ' Builds the attribute key; for example, SolIndex 2 gives Solenoid2Function.
        Dim SolFunction As String = "Solenoid" & CStr(SolIndex) & "Function"
        ' Counts reads since the last UpdatFunctionNameInSymbol call; two reads before an update
        ' pass 2 to UpdatFunctionName.
        SolInt += 1
        Return PublicMethods.ReadSolenoidFunctions(acDoc, Symbol, SolFunction)
    End Function
    Public Function ReadSolenoidIDData(ByVal acDoc As Document, ByVal Symbol As AcadDb.Entity, _
                                       ByVal SolIndex As Integer, ByRef ID As String, ByRef Visible As Boolean, _
                                       ByRef SolNameUS As String, ByRef SolNameEU As String) As AcadDb.ObjectId
        Dim SolID As String = "Solenoid1ID"
        If SolIndex = 2 Then SolID = "Solenoid2ID"
        ' Returns the ObjectId found by ReadSolenoidID and fills the ByRef outputs through it; the
        ' other solenoid's ID attribute is passed over.
        Return ReadSolenoidID(acDoc, Symbol, ID, Visible, SolNameUS, SolNameEU, If(SolIndex = 2, "SOLENOID1ID", "SOLENOID2ID"))
    End Function
    Public Sub UpdatFunctionNameInSymbol(ByVal acDoc As Document, ByVal ShapeToUpdate As AcadDb.Entity, ByVal solFunction As SolenoidFunction)
        PublicMethods.UpdatFunctionName(acDoc, ShapeToUpdate, solFunction, SolInt)
        ' Reset after each update so the next batch of reads starts counting from zero.
        SolInt = 0
    End Sub
    Public Function ReadSolenoidID(ByVal acDoc As Document, ByVal oEntity As Entity, _
                                   ByRef ID As String, ByRef oVisible As Boolean, _
                                   ByRef SolNameUS As String, ByRef SolNameEU As String, Optional ByVal SkipTag As String = Nothing) As ObjectId
        ' A null ObjectId is returned when the entity is not a block reference or when no
        ' attribute tag matches.
        ReadSolenoidID = New ObjectId
        Dim Shape As Entity = Nothing
        Dim ShapeReference As BlockReference = Nothing

        ' Both the lock and the transaction are released by Using, even when the catch aborts.
        Using docLock As DocumentLock = acDoc.LockDocument(DocumentLockMode.ProtectedAutoWrite, Nothing, Nothing, False)
            Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction()
                Try
                    If TypeOf oEntity Is BlockReference Then
                        ' The reference is reopened inside this transaction so its attributes can
                        ' be read through tr.
                        Dim br As BlockReference = CType(tr.GetObject(oEntity.ObjectId, OpenMode.ForRead), BlockReference)
                        Dim bAttCol As AttributeCollection = br.AttributeCollection
                        For Each ObjID As ObjectId In bAttCol
                            Dim acAttRef As AttributeReference = tr.GetObject(ObjID, OpenMode.ForRead)
                            ' A tag qualifies when it contains SOLENOID but not FUNCTION, ignoring
                            ' case, so Solenoid1ID matches and Solenoid1Function does not; if
                            ' several tags match, the last one read sets the outputs.
                            If acAttRef.Tag.ToUpperInvariant.Contains("SOLENOID") And acAttRef.Tag.ToUpperInvariant.Contains("FUNCTION") = False _
                                And acAttRef.Tag.ToUpperInvariant <> SkipTag Then
                                ID = acAttRef.TextString
                                ReadSolenoidID = ObjID
                                ' Counts string entries so that the first goes to the US name and
                                ' the second to the EU name; any further strings are ignored.
                                Dim NameCount As Integer = 0
                                ' Xdata registered under the SOLENOID application name; when the
                                ' attribute has none, the names are left as the caller passed
                                ' them.
                                Using oXdataCol As ResultBuffer = acAttRef.GetXDataForApplication("SOLENOID")
                                    If IsNothing(oXdataCol) = False Then
                                        Dim oEnumerator = oXdataCol.GetEnumerator
                                        Dim oxResBufItem As TypedValue
                                        While oEnumerator.MoveNext
                                            oxResBufItem = oEnumerator.Current
                                            ' Group code 1071 is a 32-bit integer in xdata, read here
                                            ' as a Boolean, so any non-zero value gives True.
                                            If oxResBufItem.TypeCode = 1071 Then
                                                oVisible = CBool(oxResBufItem.Value)  'CANNOT SAY IT IS North American because we do not know which drawing template was used
                                            End If
                                            If oxResBufItem.TypeCode = 1000 Then 'SolenoidName stored below
                                                If NameCount = 0 Then
                                                    SolNameUS = CStr(oxResBufItem.Value)
                                                    NameCount += 1
                                                ElseIf NameCount = 1 Then
                                                    SolNameEU = CStr(oxResBufItem.Value)
                                                    NameCount += 1
                                                End If
                                            End If
                                        End While
                                    End If
                                End Using
                                ' The attribute itself decides the visibility returned: blank or
                                ' whitespace-only text gives False, otherwise the inverse of its
                                ' Invisible flag.
                                If acAttRef.TextString.Trim <> String.Empty Then
                                    oVisible = Not acAttRef.Invisible
                                Else
                                    oVisible = False
                                End If
                            End If
                        Next
                        ' Commit is reached only for block references; for other entities the
                        ' transaction ends uncommitted when it is disposed.
                        tr.Commit()
                    End If
                Catch Aex As Autodesk.AutoCAD.Runtime.Exception
                    'Skip error if Symbol is found but attribute is not in transaction
                    tr.Abort()
                End Try
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Holds one solenoid function: its display name, a space-free internal name, a show flag, a
    ''' solenoid ID and the symbols that use it.
    ''' </summary>
    Class SolenoidFunction
        ''' <summary>
        ''' Keyed by each entity's handle string, so a symbol appears at most once.
        ''' </summary>
        Private mvarSymbols As New Collection
        Public Sub AddSymbol(ByVal oEntity As Entity)
            ' Adding a symbol that is already present, or removing one that is absent, does
            ' nothing.
            If mvarSymbols.Contains(oEntity.Handle.ToString) = False Then
                mvarSymbols.Add(oEntity, oEntity.Handle.ToString)
            End If
        End Sub
        Public Sub RemoveSymbol(ByVal oEntity As Entity)
            If mvarSymbols.Contains(oEntity.Handle.ToString) = True Then
                mvarSymbols.Remove(oEntity.Handle.ToString)
            End If
        End Sub
        Public ReadOnly Property Symbols() As Collection
            Get
                Symbols = mvarSymbols
            End Get
        End Property

        Private mvarName As String
        Public Property Name() As String
            Get
                Name = mvarName
            End Get
            Set(ByVal value As String)
                mvarName = value
            End Set
        End Property
        'Will store version of the name that will be used to find it inside symbol Xdata
        Private mvarInternalName As String
        Public Property InternalName() As String
            Get
                InternalName = mvarInternalName
            End Get
            Set(ByVal value As String)
                mvarInternalName = value
            End Set
        End Property

        ''' <summary>
        ''' New functions are shown unless this is set otherwise.
        ''' </summary>
        Private mvarShow As Boolean = True
        Public Property Show() As Boolean
            Get

                Show = mvarShow
            End Get
            Set(ByVal value As Boolean)
                mvarShow = value
            End Set
        End Property

        Private mvarSolenoidID As String
        Public Property SolenoidID() As String
            Get
                SolenoidID = mvarSolenoidID
            End Get
            Set(ByVal value As String)
                mvarSolenoidID = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' Returns the display name, which is Nothing when the constructor got an empty name.
            Return mvarName
        End Function

        Public Sub New(Optional ByVal Name As String = "")
            Name = Name.Trim
            ' For example, " Open Valve " gives Name "Open Valve" and InternalName "OpenValve"; an
            ' empty or blank name leaves both Nothing.
            If Name.Trim <> String.Empty Then
                mvarName = Name
                mvarInternalName = Name.Replace(" ", String.Empty)
            End If
        End Sub
    End Class
End Class
