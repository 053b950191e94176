Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
''' <summary>
''' Palette set that raises PaletteSetClosed when the user hides it or changes its roll-up state. A
''' state change to Show queues one check on the next Windows Forms Idle tick, and that check
''' compares visibility and roll-up state with the values recorded when the set was shown.
''' </summary>
Public Class PaletteSetWithCloseEvent
    Inherits PaletteSet

    Public Sub New(showCommand As String)
        MyBase.New(showCommand)
        [Init]()
    End Sub

    Public Sub New(showCommand As String, oGuid As Guid)
        MyBase.New(showCommand, oGuid)
        [Init]()
    End Sub

    Public Sub New(name As String, showCommand As String, oGuid As Guid)
        MyBase.New(name, showCommand, oGuid)
        Init()
    End Sub

    ''' <summary>
    ''' Every constructor calls this, and the initialized flag keeps the StateChanged handler from
    ''' being attached twice.
    ''' </summary>
    Protected Sub [Init]()
        If Not initialized Then
            initialized = True
            AddHandler StateChanged, New PaletteSetStateEventHandler(AddressOf stateChangedHandler)
        End If

    End Sub

    Public Delegate Sub PaletteSetClosedEventHandler(sender As Object, e As EventArgs)

    Public Event PaletteSetClosed As PaletteSetClosedEventHandler

    Private idleHandled As Boolean = False
    Private wasRolledUp As Boolean = False

    ''' <summary>
    ''' A Show records RolledUp and queues onIdle once. A Hide that arrives before the idle tick
    ''' withdraws it. RemoveHandler works with a new delegate here because delegates to the same
    ''' method on the same instance compare equal.
    ''' </summary>
    Private Sub stateChangedHandler(sender As Object, e As PaletteSetStateEventArgs)
        If Not idleHandled And e.NewState = StateEventIndex.Show Then
            idleHandled = True
            wasRolledUp = RolledUp
            AddHandler System.Windows.Forms.Application.Idle, New EventHandler(AddressOf onIdle)
        ElseIf idleHandled And e.NewState = StateEventIndex.Hide Then
            idleHandled = False
            RemoveHandler System.Windows.Forms.Application.Idle, New EventHandler(AddressOf onIdle)
        End If
    End Sub

    ''' <summary>
    ''' Removes itself first, so each Show leads to at most one check.
    ''' </summary>
    Private Sub onIdle(sender As Object, e As EventArgs)
        RemoveHandler System.Windows.Forms.Application.Idle, New EventHandler(AddressOf onIdle)
        idleHandled = False

        If Not IsDisposed Then
            ' Fires when the set is hidden or its roll-up state changed. Hidden gives True, so it
            ' fires whether or not it is rolled up. Visible and unrolled both before and after gives
            ' False Xor False, so it does not. Visible, rolled up before and still rolled up gives
            ' True Xor True, so it does not.
            If (Not Visible) OrElse (wasRolledUp Xor RolledUp) Then
                OnPaletteSetClosed(ClsExportToMDTools.acDocument)
            End If
        End If
    End Sub

    Protected Overridable Sub OnPaletteSetClosed(acDoc As Document)
        RaiseEvent PaletteSetClosed(Me, EventArgs.Empty)
    End Sub

    Private initialized As Boolean = False
End Class
Public Class HyDrawPaletteSet
    Inherits PaletteSetWithCloseEvent

    Private display As String

    Public Sub New(name As String, CommandName As String, CommandGuid As System.Guid)
        MyBase.New(name, CommandName, CommandGuid)
        ' The Boolean is converted to text, so display starts as "True".
        Me.display = True
    End Sub

    ''' <summary>
    ''' Does not call the base method, so PaletteSetClosed is never raised for this class. The flag
    ''' is cleared only when the closing document is the active document.
    ''' </summary>
    Protected Overrides Sub OnPaletteSetClosed(acDoc As Document)
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is acDoc Then
            Me.DisplayPalette = False
        End If
    End Sub

    Public Property DisplayPalette() As String
        Get
            Return Me.display
        End Get
        Set(value As String)
            Me.display = value
        End Set
    End Property

End Class
