''' <summary>How a symbol shows one of its properties on the drawing.</summary>
Public Class DisplayPropertySpec
    Public Property InternalName As String = String.Empty
    Public Property DispalyName As String = String.Empty
    Public Property Visible As Boolean
    Public Property IsDesignProperty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal internalName As String, ByVal dispalyName As String, ByVal visible As Boolean)
        Me.InternalName = internalName
        Me.DispalyName = dispalyName
        Me.Visible = visible
    End Sub
End Class

Public Enum DisplayState As Integer
    Hidden = 0
    Shown = 1
End Enum

''' <summary>The properties a symbol shows, keyed by internal name.</summary>
Public Class DisplayProperties
    Inherits List(Of DisplayPropertySpec)

    Public Sub AddDisplayProperties(ByVal oSpec As DisplayPropertySpec)
        RemoveAll(Function(s) String.Equals(s.InternalName, oSpec.InternalName, StringComparison.OrdinalIgnoreCase))
        Add(oSpec)
    End Sub
End Class

''' <summary>The drawing side of an item: the block (shape) it is drawn with and its labels.</summary>
Public Class SymbolInstance
    Public Property ItemID As New PropertySpec("ItemID", "Item ID")
    Public Property ShapeID As String = String.Empty
    Public Property AssemblyID As String = String.Empty
    Public Property SymbolType As String = String.Empty
    Public Property BalloonType As Integer
    Public Property DisplayProperties As New DisplayProperties
End Class

''' <summary>What components, ports, connections and envelopes share.</summary>
Public MustInherit Class ComponentBase
    Public Property Symbol As New SymbolInstance
    Public Property InternalProperties As New InternalProps
    Public Property ModelData As New ModelData
    Public Property DesignData As New DesignData
    Public Property LinkedData As New LinkedData
    Public Property Accessories As New Accessories
    Public Property ComponentType As String = String.Empty
    Public Property Application As String = String.Empty
End Class

Public Class Component
    Inherits ComponentBase
End Class

Public Class Port
    Inherits ComponentBase
End Class

Public Class Envelope
    Inherits ComponentBase
End Class

''' <summary>A connection line: which symbol and port (or line) each of its ends meets.</summary>
Public Class Connection
    Inherits ComponentBase
    Public Property StartConnectedToSymbolID As String = String.Empty
    Public Property StartConnectedToPortID As String = String.Empty
    Public Property EndConnectedToSymbolID As String = String.Empty
    Public Property EndConnectedToPortID As String = String.Empty
End Class

Public Class Components
    Inherits List(Of ComponentBase)
End Class

Public Class Ports
    Inherits List(Of Port)
End Class

''' <summary>An orifice placed in a connection or port.</summary>
Public Class Orifice
    Public Property OrificeID As String = String.Empty
    Public Property OrificeType As String = String.Empty
    Public Property OrificeValue As String = String.Empty
    Public Property OrificeShapeNameID As String = String.Empty
    Public Property OrificeShapeParentNameID As String = String.Empty
End Class

Public Class Orifices
    Inherits List(Of Orifice)
End Class

Namespace ComponentData
    Public Enum ComponentType As Integer
        Component = 0
        Port = 1
        Connection = 2
        Envelope = 3
        Accessory = 4
    End Enum
End Namespace
