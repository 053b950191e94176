Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>State the event handler shares between a command's start and its end.</summary>
Public Module VariablesNFunctions
    ''' <summary>The objects selected before the running command started (its pickfirst set).</summary>
    Public ImpliedSelectedObjIDs As New ObjectIdCollection
    ''' <summary>True from a command's start until it has ended.</summary>
    Public mvarIsCommandActive As Boolean

    Public ReadOnly Property IsCommandActive As Boolean
        Get
            Return mvarIsCommandActive
        End Get
    End Property
End Module
