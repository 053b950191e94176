Imports System.Windows.Forms

Imports Autodesk.AutoCAD.Windows


Public Class PaletteSetWithCloseEvent
    Inherits PaletteSet

    ''' <summary>
    ''' Guards Init so the StateChanged handler is attached only once, whichever constructor ran.
    ''' </summary>
    Dim initialized As Boolean = False

    Public Sub New(ByVal showCommand As String)
        MyBase.New(showCommand)
        Init()
    End Sub

    Public Sub New(ByVal showCommand As String, ByVal oGuid As Guid)
        MyBase.New(showCommand, oGuid)
        Init()
    End Sub

    Public Sub New(ByVal name As String, ByVal showCommand As String, ByVal oGuid As Guid)
        MyBase.New(name, showCommand, oGuid)
        Init()
    End Sub

    Protected Sub Init()
        If Not initialized Then
            initialized = True
            AddHandler StateChanged, AddressOf stateChangedHandler
        End If
    End Sub

    Public Event PaletteSetClosed(ByVal sender As Object, ByVal e As EventArgs)

    Private idleHandled As Boolean = False
    ''' <summary>
    ''' Holds RolledUp as it was when the Hide state arrived; onIdle compares it with the state
    ''' afterwards.
    ''' </summary>
    Private wasRolledUp As Boolean = False

    Private Sub stateChangedHandler(ByVal sender As Object, _
                                  ByVal e As PaletteSetStateEventArgs)

        ' When the palette set is closing or rolling up, we
        ' need to register the idle callback, as that's the
        ' only way to tell whether the palette has started
        ' rolling up (otherwise, StateChanging is only raised
        ' when the roll-up is completed).

        If Not idleHandled And e.NewState = StateEventIndex.Hide Then
            ' The idle callback will be called before the user
            ' has the opportunity to roll up the palette set,
            ' as it's registered after this method is called.
            ' So we have to record whether the palette is
            ' already rolled up at the point this method is
            ' called, so we're able to still catch the event
            ' when the first roll-up attempt is made.

            idleHandled = True
            wasRolledUp = RolledUp
            AddHandler Application.Idle, AddressOf onIdle
        ElseIf idleHandled And e.NewState = StateEventIndex.Show Then
            idleHandled = False
            RemoveHandler Application.Idle, AddressOf onIdle
        End If
    End Sub

    Private Sub onIdle(ByVal sender As Object, ByVal e As EventArgs)

        ' One-shot: the handler unhooks itself at once, so each Hide yields at most one check.
        RemoveHandler Application.Idle, AddressOf onIdle
        idleHandled = False

        ' Worked cases: closed, rolled up or not, gives True. Rolling up an expanded set gives
        ' False Xor True = True. Hiding a visible set that was already rolled up gives
        ' True Xor True = False, so no event is raised.
        If Not Visible OrElse (wasRolledUp Xor RolledUp) Then
            OnPaletteSetClosed()
        End If
    End Sub

    ''' <summary>
    ''' Overridable, so subclasses can react to a close or roll-up in place of, or before, raising
    ''' PaletteSetClosed.
    ''' </summary>
    Protected Overridable Sub OnPaletteSetClosed()
        RaiseEvent PaletteSetClosed(Me, EventArgs.Empty)
    End Sub

End Class
