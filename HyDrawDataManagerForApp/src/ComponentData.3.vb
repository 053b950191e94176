Partial Public Class ComponentData
#Region "Display formats of component types"
    Private Const TypeDisplay As String = "SELECT d.DisplayPropID, d.DisplayName, d.InternalName, l.IsVisible FROM DisplayProperty d JOIN CompTypeDisplayProperty l ON l.DisplayPropID=d.DisplayPropID "

    Public Function GetComponentDisplayProperties(ByVal ComponentType As String, ByVal ApplicationID As Integer) As DataTable
        Return oConn.Table(TypeDisplay & "JOIN ComponentType c ON c.ComponentTypeID=l.ComponentTypeID WHERE c.ComponentType=@p0 AND c.ApplicationID=@p1", ComponentType, ApplicationID)
    End Function

    Public Function GetComponentDisplayProperties(ByVal ComponentTypeID As Integer) As DataTable
        Return oConn.Table(TypeDisplay & "WHERE l.ComponentTypeID=@p0", ComponentTypeID)
    End Function

    Public Function GetDisplayPropertyID(ByVal DisplayName As String) As Integer
        Return Number("SELECT DisplayPropID FROM DisplayProperty WHERE DisplayName=@p0", DisplayName)
    End Function

    Public Function GetDisplayPropertyInternalName(ByVal DisplayName As String) As String
        Return Text("SELECT InternalName FROM DisplayProperty WHERE DisplayName=@p0", DisplayName)
    End Function

    Public Function GetDisplayPropertyDisplayName(ByVal InternalName As String) As String
        Return Text("SELECT DisplayName FROM DisplayProperty WHERE InternalName=@p0", InternalName)
    End Function

    Public Function AddDisplayProperty(ByVal Name As String, ByVal InternalName As String, Optional ByVal oTrans As Object = Nothing) As Integer
        Dim ID As Integer = oConn.NewID("DisplayProperty", "DisplayPropID")
        oConn.Exec("INSERT INTO DisplayProperty(DisplayPropID, DisplayName, InternalName, Scope) VALUES(@p0,@p1,@p2,'Component')", ID, Name, InternalName)
        Return ID
    End Function

    Public Function UpdateDisplayProperty(ByVal Name As String, ByVal DisplayPropID As Integer) As Boolean
        Return oConn.Exec("UPDATE DisplayProperty SET DisplayName=@p0 WHERE DisplayPropID=@p1", Name, DisplayPropID) = 1
    End Function

    Public Function LinkDisplayPropertyToComponent(ByVal ComponentTypeID As Integer, ByVal DisplayName As String, ByVal IsVisible As Boolean, ByVal oTrans As Object) As Boolean
        Return LinkDisplayPropertyToComponent(GetDisplayPropertyID(DisplayName), ComponentTypeID, IsVisible, oTrans)
    End Function

    Public Function LinkDisplayPropertyToComponent(ByVal DisplayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal IsVisible As Boolean, ByVal oTrans As Object) As Boolean
        DeleteDisplayPropertyCompTypelink(ComponentTypeID, DisplayPropID)
        Return oConn.Exec("INSERT INTO CompTypeDisplayProperty(ComponentTypeID, DisplayPropID, IsVisible) VALUES(@p0,@p1,@p2)", ComponentTypeID, DisplayPropID, If(IsVisible, 1, 0)) = 1
    End Function

    Public Function AddComponentDisplayProperty(ByVal DisplayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal IsVisible As Boolean) As Boolean
        Return LinkDisplayPropertyToComponent(DisplayPropID, ComponentTypeID, IsVisible, Nothing)
    End Function

    Public Function DeleteDisplayPropertyCompTypelink(ByVal ComponentTypeID As Integer, ByVal DisplayPropID As Integer) As Boolean
        Return oConn.Exec("DELETE FROM CompTypeDisplayProperty WHERE ComponentTypeID=@p0 AND DisplayPropID=@p1", ComponentTypeID, DisplayPropID) > 0
    End Function

    Public Function IsDisplayPropertyLinkedToComponentType(ByVal ComponentTypeID As Integer, ByVal DisplayPropID As Integer) As Boolean
        Return Exists("SELECT 1 FROM CompTypeDisplayProperty WHERE ComponentTypeID=@p0 AND DisplayPropID=@p1", ComponentTypeID, DisplayPropID)
    End Function

    Public Function AddDisplayPropertyInfo(ByVal DisplayPropID As Integer, ByVal PropertyID As Integer, ByVal IsDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer, Optional ByVal oTrans As Object = Nothing) As Boolean
        Return oConn.Exec("INSERT INTO DisplayPropertyInfo(DisplayPropID, PropertyID, IsDesignProp, Prefix, Suffix, ShowUnit, PropIndex) VALUES(@p0,@p1,@p2,@p3,@p4,@p5,@p6)", DisplayPropID, PropertyID, If(IsDesignProp, 1, 0), Prefix, Suffix, If(ShowUnit, 1, 0), PropIndex) = 1
    End Function

    Public Function UpdateDisplayPropertyInfo(ByVal DisplayPropID As Integer, ByVal PropertyID As Integer, ByVal IsDesignProp As Boolean, ByVal Prefix As String, ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer) As Boolean
        If Not DisplayPropertyInfoExist(DisplayPropID, PropIndex) Then Return AddDisplayPropertyInfo(DisplayPropID, PropertyID, IsDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
        Return oConn.Exec("UPDATE DisplayPropertyInfo SET PropertyID=@p1, IsDesignProp=@p2, Prefix=@p3, Suffix=@p4, ShowUnit=@p5 WHERE DisplayPropID=@p0 AND PropIndex=@p6", DisplayPropID, PropertyID, If(IsDesignProp, 1, 0), Prefix, Suffix, If(ShowUnit, 1, 0), PropIndex) = 1
    End Function

    Public Function DeleteDisplayPropertyInfo(ByVal DisplayPropID As Integer, ByVal PropIndex As Integer) As Boolean
        Return oConn.Exec("DELETE FROM DisplayPropertyInfo WHERE DisplayPropID=@p0 AND PropIndex=@p1", DisplayPropID, PropIndex) > 0
    End Function

    Public Function DisplayPropertyInfoExist(ByVal DisplayPropID As Integer, ByVal PropIndex As Integer) As Boolean
        Return Exists("SELECT 1 FROM DisplayPropertyInfo WHERE DisplayPropID=@p0 AND PropIndex=@p1", DisplayPropID, PropIndex)
    End Function
#End Region
End Class
