Imports HyDrawCAD.CADGlobal
Imports HyDrawDataManagerForApp
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports VestLocalization
Imports System.Drawing

Partial Public Class ComponentData
    Implements IDisposable


#Region "Components"

    ''' <summary>
    ''' Links a display property, given by its display name, to a component type. This overload
    ''' returns Boolean, so a remote failure reads as False, the same value as a refused link.
    ''' </summary>
    Public Function LinkDisplayPropertyToComponent(ByVal comTypeId As Integer, ByVal DisplayName As String, ByVal isVisible As Boolean, ByVal oTrans As OleDb.OleDbTransaction) As Boolean
        ' Each method repeats this check when it is called, so the choice between remote
        ' service and local database is made call by call rather than once.
        If UseWCFService() Then
            Try
                ' The remote call takes no transaction, so oTrans is used only on the local
                ' path.
                Return returnClientHyDraw32BitDataService.LinkDisplayPropertyToComponent_comTypeId(comTypeId, DisplayName, isVisible)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' Only the remote call sits in the Try. Exceptions from the local call at the
                ' end of the method are not caught here and reach the caller.
                Return False
            End Try
        End If
        ' Reached when the service is not in use; here the caller's transaction is handed on
        ' with the other arguments.
        Return oDataComponent.LinkDisplayPropertyToComponent(comTypeId, DisplayName, isVisible, oTrans)
    End Function

    ''' <summary>
    ''' Returns the display properties of one component type as a DataTable.
    ''' </summary>
    Public Function GetComponentDisplayProperties(ByVal comTypeId As Integer) As DataTable
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetComponentDisplayProperties(comTypeId)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' On a remote failure the caller gets Nothing, not an empty table, so it must
                ' check before reading rows.
                Return Nothing
            End Try
        End If
        Return oDataComponent.GetComponentDisplayProperties(comTypeId)
    End Function

    ''' <summary>
    ''' Looks up a display property's numeric ID by its display name.
    ''' </summary>
    Public Function GetDisplayPropertyID(ByVal displayName As String) As Integer
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyID(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' Nothing converts to the Integer default, so a remote failure returns 0. A
                ' caller seeing 0 cannot tell a failure from an ID of 0.
                Return Nothing
            End Try
        End If
        Return oDataComponent.GetDisplayPropertyID(displayName)
    End Function

    ''' <summary>
    ''' Maps a display name to the internal name. GetDisplayPropertyDisplayName below maps the
    ''' other way.
    ''' </summary>
    Public Function GetDisplayPropertyInternalName(ByVal displayName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyInternalName(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' Returns Nothing, a null String, after the message box; the same holds for
                ' every String lookup that follows.
                Return Nothing
            End Try
        End If
        Return oDataComponent.GetDisplayPropertyInternalName(displayName)
    End Function

    ''' <summary>
    ''' Reverse of GetDisplayPropertyInternalName: internal name in, display name out.
    ''' </summary>
    Public Function GetDisplayPropertyDisplayName(ByVal InternalName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDisplayPropertyDisplayName(InternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.GetDisplayPropertyDisplayName(InternalName)
    End Function
    ''' <summary>
    ''' Overloaded with the String version below. An Integer argument selects lookup by property
    ''' ID, a String selects lookup by internal name, and each calls a differently named service
    ''' method.
    ''' </summary>
    Public Function GetDesignPropertyDisplayName(ByVal PropID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName(PropID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.GetDesignPropertyDisplayName(PropID)
    End Function
    ''' <summary>
    ''' Lookup by internal name; on the remote path it uses the service method with the
    ''' _Component suffix.
    ''' </summary>
    Public Function GetDesignPropertyDisplayName(ByVal OInternalName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName_Component(OInternalName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.GetDesignPropertyDisplayName(OInternalName)
    End Function

    ''' <summary>
    ''' Overloaded like GetDesignPropertyDisplayName: by display name here, by property ID in
    ''' the next method.
    ''' </summary>
    Public Function GetDesignPropertyInternalName(ByVal displayName As String) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_displayName(displayName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.GetDesignPropertyInternalName(displayName)
    End Function

    ''' <summary>
    ''' Looks up a design property's internal name from its ID. The remote path first gets the
    ''' display name for the ID, then uses the same service method as the display-name overload.
    ''' </summary>
    Public Function GetDesignPropertyInternalName(ByVal PropID As Integer) As String
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.GetDesignPropertyInternalName_displayName(returnClientHyDraw32BitDataService.GetDesignPropertyDisplayName(PropID))
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.GetDesignPropertyInternalName(PropID)
    End Function

    ''' <summary>
    ''' Second LinkDisplayPropertyToComponent overload, taking the display property ID rather
    ''' than its name. With no As clause it returns Object, and a remote failure returns Nothing
    ''' instead of False.
    ''' </summary>
    Public Function LinkDisplayPropertyToComponent(ByVal displayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal isVisible As Boolean, ByVal oTrans As OleDb.OleDbTransaction)
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.LinkDisplayPropertyToComponent_displayPropID(displayPropID, ComponentTypeID, isVisible)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.LinkDisplayPropertyToComponent(displayPropID, ComponentTypeID, isVisible, oTrans)
    End Function

    ''' <summary>
    ''' Same arguments as the ID-based link overload but with no transaction. Both the remote
    ''' and the local call run without one.
    ''' </summary>
    Public Function AddComponentDisplayProperty(ByVal displayPropID As Integer, ByVal ComponentTypeID As Integer, ByVal isVisible As Boolean)
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.AddComponentDisplayProperty(displayPropID, ComponentTypeID, isVisible)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.AddComponentDisplayProperty(displayPropID, ComponentTypeID, isVisible)
    End Function


    ''' <summary>
    ''' Records one property entry of a display property: which property, whether it is a design
    ''' property, its prefix and suffix text, whether to show the unit, and its position
    ''' PropIndex.
    ''' </summary>
    Public Function AddDisplayPropertyInfo(ByVal displayPropID As Integer, ByVal PropertyID As Integer, ByVal isDesignProp As Boolean, ByVal Prefix As String,
                                           ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer, ByVal oTrans As OleDb.OleDbTransaction)
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.AddDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.AddDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex, oTrans)
    End Function
    ''' <summary>
    ''' Overload without a transaction. On the remote path it makes exactly the same call as the
    ''' overload above, so the two differ only on the local path.
    ''' </summary>
    Public Function AddDisplayPropertyInfo(ByVal displayPropID As Integer, ByVal PropertyID As Integer, ByVal isDesignProp As Boolean, ByVal Prefix As String,
                                           ByVal Suffix As String, ByVal ShowUnit As Boolean, ByVal PropIndex As Integer)
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.AddDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.AddDisplayPropertyInfo(displayPropID, PropertyID, isDesignProp, Prefix, Suffix, ShowUnit, PropIndex)
    End Function


    ''' <summary>
    ''' Creates a display property from its display name and internal name. The result from
    ''' whichever backend handled it is passed back unchanged as Object.
    ''' </summary>
    Public Function AddDisplayProperty(ByVal Name As String, ByVal IntName As String, ByVal oTrans As OleDb.OleDbTransaction)
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.AddDisplayProperty(Name, IntName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.AddDisplayProperty(Name, IntName, oTrans)
    End Function
    ''' <summary>
    ''' Form of AddDisplayProperty without a transaction; its remote call matches the one above.
    ''' </summary>
    Public Function AddDisplayProperty(ByVal Name As String, ByVal IntName As String)
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.AddDisplayProperty(Name, IntName)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.AddDisplayProperty(Name, IntName)
    End Function

    ''' <summary>
    ''' Sets Name on the display property with ID PropertyID. It returns whatever the backend
    ''' returns, or Nothing on a remote failure.
    ''' </summary>
    Public Function UpdateDisplayProperty(ByVal Name As String, ByVal PropertyID As Integer)
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.UpdateDisplayProperty(Name, PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                Return Nothing
            End Try
        End If
        Return oDataComponent.UpdateDisplayProperty(Name, PropertyID)
    End Function
    ''' <summary>
    ''' Tells whether a display property is already linked to a component type, asking the same
    ''' backend the other methods use.
    ''' </summary>
    Public Function IsDisplayPropertyLinkedToComponentType(ByVal comptypeID As Integer, ByVal PropertyID As Integer) As Boolean
        If UseWCFService() Then
            Try
                Return returnClientHyDraw32BitDataService.IsDisplayPropertyLinkedToComponentType(comptypeID, PropertyID)
            Catch ex As Exception
                MsgBox(oResManager.GetString("Error") & ex.Message)
                ' A remote failure returns False, the same value as a confirmed absence of a
                ' link.
                Return False
            End Try
        End If
        ' The local answer comes straight from the backend, and any exception it raises is not
        ' caught here.
        Return oDataComponent.IsDisplayPropertyLinkedToComponentType(comptypeID, PropertyID)
    End Function

#End Region


End Class
