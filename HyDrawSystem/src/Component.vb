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

    ''' <summary>The name a list shows for the property.</summary>
    Public Overrides Function ToString() As String
        Return DispalyName
    End Function
End Class

' Callers compare a display property's Boolean Visible with these, so they carry False's and True's values.
Public Enum DisplayState As Integer
    Hidden = 0
    Visible = -1
End Enum

''' <summary>The properties a symbol shows, keyed by internal name.</summary>
Public Class DisplayProperties
    Inherits List(Of DisplayPropertySpec)

    Public Sub AddDisplayProperties(ByVal oSpec As DisplayPropertySpec)
        RemoveAll(Function(s) String.Equals(s.InternalName, oSpec.InternalName, StringComparison.OrdinalIgnoreCase))
        Add(oSpec)
    End Sub

    Public Overloads Sub Add(ByVal internalName As String, ByVal dispalyName As String, ByVal visible As Boolean)
        AddDisplayProperties(New DisplayPropertySpec(internalName, dispalyName, visible))
    End Sub

    Public Function PropertyVisible(ByVal internalName As String) As Boolean
        Dim oSpec As DisplayPropertySpec = Find(Function(s) String.Equals(s.InternalName, internalName, StringComparison.OrdinalIgnoreCase))
        Return oSpec IsNot Nothing AndAlso oSpec.Visible
    End Function
End Class

''' <summary>The drawing side of an item: the block (shape) it is drawn with and its labels.</summary>
Public Class SymbolInstance
    Public Property ItemID As New PropertySpec("ItemID", "Item ID")
    ''' <summary>The handle value (decimal text) of the drawing entity that shows the item.</summary>
    Public Property ShapeID As String = String.Empty
    Public Property AssemblyID As New PropertySpec("AssemblyID", "Assembly ID")
    Public Property SymbolType As New PropertySpec("SymbolType", "Symbol Type")
    Public Property PhysicalConnection As New PropertySpec("PhysicalConnection", "Physical Connection")
    Public Property BalloonType As New PropertySpec("BalloonType", "Balloon Type")
    Public Property FerruleID As New PropertySpec("FerruleID", "Ferrule ID")
    Public Property Label As String = String.Empty
    ''' <summary>The net a connection line belongs to.</summary>
    Public Property ConnectionNet As String = String.Empty
    Public Property DisplayProperties As New DisplayProperties
End Class

''' <summary>What components, ports, connections and envelopes share.</summary>
Public MustInherit Class ComponentBase
    Public Property Symbol As New SymbolInstance
    Public Property InternalProperties As New InternalProps
    Public Property LinkedData As New LinkedData
    Public Property Accessories As New Accessories
    Public Property ComponentType As String = String.Empty
    Public Property Application As String = String.Empty
    Private oModelData As ModelData
    Private oDesignData As DesignData

    Public Sub New()
        ModelData = New ModelData
        DesignData = New DesignData
    End Sub

    Public Property ModelData As ModelData
        Get
            Return oModelData
        End Get
        Set(value As ModelData)
            oModelData = value
            If value IsNot Nothing Then value.Owner = Me
        End Set
    End Property

    Public Property DesignData As DesignData
        Get
            Return oDesignData
        End Get
        Set(value As DesignData)
            oDesignData = value
            If value IsNot Nothing Then value.Owner = Me
        End Set
    End Property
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

''' <summary>A connection line between symbol ports, with the properties stored on it.</summary>
Public Class Connection
    Inherits ComponentBase
End Class

''' <summary>A list of items looked up by the handle of the entity that shows them.</summary>
Public Class ItemList(Of T As ComponentBase)
    Inherits List(Of T)

    Public Function GetItembyID(ByVal shapeID As String) As T
        Return Find(Function(o) o.Symbol.ShapeID = shapeID)
    End Function

    Public Function RemoveItembyID(ByVal shapeID As String) As Boolean
        Return RemoveAll(Function(o) o.Symbol.ShapeID = shapeID) > 0
    End Function
End Class

Public Class Components
    Inherits ItemList(Of ComponentBase)
End Class

Public Class Ports
    Inherits ItemList(Of Port)
End Class

Public Class Connections
    Inherits ItemList(Of Connection)
End Class

Public Class Envelopes
    Inherits ItemList(Of Envelope)

    Public Sub RemoveItembyNameID(ByVal shapeID As String)
        RemoveItembyID(shapeID)
    End Sub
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
