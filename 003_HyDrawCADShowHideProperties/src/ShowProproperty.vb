Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawSystem
Imports HyDrawCAD_CommonFunction.CCommand
Imports HyDrawCAD_ObjectsManager.LayerObjects
Imports VestLocalization
Imports HyDrawControls.HyDrawNotifications
Imports HyDrawCAD_Connections
Imports ObvaRia
Imports HyDrawCAD_ObjectsManager
Imports HyDrawCAD2024_Utility.Utility
Imports HyDrawCAD2024_LicenseCheck

''' <summary>
''' Runs the show/hide-properties command and decides whether there is anything to show. The command
''' passes the licence check, then takes the current selection from the active document.
''' DisplayPropertyExistinSelectedItems then opens each selected entity in a transaction and sorts
''' it by kind: a block reference is a port or a component, and a polyline is an envelope or a
''' connection line. It reads that entity's display properties through the two shared reader fields.
''' Only when a qualifying property exists does the modal dialog open, and it receives the selected
''' ids and the same two readers. IsPropertyExistinDisplaySetting sorts a single entity the same way
''' but returns every internal property name.
''' </summary>
Public Class ShowProproperty

    ''' <summary>
    ''' Supplies the localized message strings and the culture used for upper-casing component
    ''' types, and is also handed to the dialog class.
    ''' </summary>
    Private oResManager As New VestLocalization.ResManager
    ''' <summary>
    ''' The two readers are shared between the command, both helper functions and the dialog; the
    ''' helpers create them on demand when they are still Nothing, so they can be called without
    ''' running the command first.
    ''' </summary>
    Private objPropConnection As ConnectionProperties
    Private objPropSymbol As SymbolProperty


    'Show/Hide Property Command
    <CommandMethod("HyDrawShowHideProperties")>
   Public Sub ShowHidePropertyDialog()
        'Ask for activation only if the licence is not active or expired
        Dim [CObj] As CLicenseCheck = New CLicenseCheck
        Dim msg As String = String.Empty
        ' A failed licence check ends the command before any selection is made.
        If Not [CObj].CheckLicenseOnCommandRun(msg) Then
            [CObj] = Nothing
            Exit Sub
        Else
            [CObj] = Nothing
        End If

        ' With no active document the command ends without a message.
        If Application.DocumentManager.MdiActiveDocument IsNot Nothing Then

            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim SymbolsObjIDCol As New ObjectIdCollection
            ' A result that is Nothing or empty both lead to the NoValidSymbolSelected message
            ' below.
            SymbolsObjIDCol = SelectSymbolsPortConnectionLinesWithActiveSelection(acDoc, True, True, True, True, True, "")
            If Not SymbolsObjIDCol Is Nothing AndAlso SymbolsObjIDCol.Count > 0 Then
                ' New readers bound to this document replace any left from an earlier run, so the
                ' check and the dialog read through the current drawing.
                objPropConnection = New ConnectionProperties(acDoc)
                objPropSymbol = New SymbolProperty(acDoc)
                ' Checking first lets the user get a message instead of an empty dialog.
                If DisplayPropertyExistinSelectedItems(acDoc, SymbolsObjIDCol) = True Then
                    ' The resource manager is set on the dialog class before the dialog is
                    ' constructed.
                    frmPopulateProperty.SetResourceManager(oResManager)
                    Dim popshowhide As New frmPopulateProperty(SymbolsObjIDCol, objPropSymbol, objPropConnection)
                    ' Blocks until the user closes the dialog.
                    Application.ShowModalDialog(popshowhide)
                    popshowhide = Nothing
                Else
                    MsgBox(oResManager.GetString("ThereIsNoDisplayablePropertiesForTheSelectedItems"), MsgBoxStyle.OkOnly, oResManager.GetString("ShowHideProperties"))
                End If
            Else
                MsgBox(oResManager.GetString("NoValidSymbolSelected"), MsgBoxStyle.OkOnly, oResManager.GetString("ShowHideProperties"))
            End If
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns the InternalName of every display property of one entity, with no AccessoryID
    ''' filtering. Entities that are neither block references nor polylines give an empty list. If
    ''' an AutoCAD runtime exception occurs, the names collected up to that point are returned.
    ''' Other exceptions propagate after the transaction is disposed.
    ''' </summary>
    Public Function IsPropertyExistinDisplaySetting(ByVal acDoc As Document, ByVal SymbolID As ObjectId) As List(Of String)
        Dim bPropExist As Boolean = False
        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Dim lstSelectedProperites As New List(Of String)
        Try
            If objPropSymbol Is Nothing Then
                objPropSymbol = New SymbolProperty(acDoc)
            End If

            If objPropConnection Is Nothing Then
                objPropConnection = New ConnectionProperties(acDoc)
            End If
            Dim blkProp As DisplayProperties
            Dim dspProperty As DisplayPropertySpec
            Dim ent As Entity = acTrans.GetObject(SymbolID, OpenMode.ForRead)
            If TypeOf (ent) Is BlockReference Then
                Dim blkRef As BlockReference = ent
                Dim sPortType As String

                ' The type is upper-cased with the resource manager's culture and then compared
                ' invariantly with "PORT". Any other value is read as a component.
                sPortType = objPropSymbol.GetComponentType(blkRef)
                sPortType = sPortType.ToUpper(oResManager.GetEnCurrentCulture())

                If sPortType.ToUpperInvariant = "PORT" Then
                    Dim popPort As New Port
                    objPropSymbol.ReadData(blkRef, popPort)
                    blkProp = popPort.Symbol.DisplayProperties

                    For i = 0 To blkProp.Count - 1
                        dspProperty = blkProp.Item(i)
                        lstSelectedProperites.Add(dspProperty.InternalName)
                    Next

                Else
                    Dim popComp As New Component
                    objPropSymbol.ReadData(blkRef, popComp)
                    blkProp = popComp.Symbol.DisplayProperties

                    For i = 0 To blkProp.Count - 1
                        dspProperty = blkProp.Item(i)
                        lstSelectedProperites.Add(dspProperty.InternalName)
                    Next

                End If


            ElseIf TypeOf (ent) Is Polyline Then
                Dim acPoly As Polyline = ent

                ' Polylines that are not envelopes are treated as connection lines and go through
                ' the connection reader instead of the symbol reader.
                If objPropSymbol.IsEnvelope(acPoly) Then
                    Dim popEnv As New Envelope
                    objPropSymbol.ReadData(acPoly, popEnv)
                    blkProp = popEnv.Symbol.DisplayProperties

                    For i = 0 To blkProp.Count - 1
                        dspProperty = blkProp.Item(i)
                        lstSelectedProperites.Add(dspProperty.InternalName)
                    Next

                Else
                    Dim popConnection As Connection = New Connection

                    objPropConnection.ReadData(acPoly, popConnection)
                    blkProp = popConnection.Symbol.DisplayProperties

                    For i = 0 To blkProp.Count - 1
                        dspProperty = blkProp.Item(i)
                        lstSelectedProperites.Add(dspProperty.InternalName)
                    Next
                End If
            End If
            ' Nothing is modified, so commit and abort leave the drawing the same. Committing
            ' simply ends the transaction normally.
            acTrans.Commit()
        Catch e As Autodesk.AutoCAD.Runtime.Exception
            ' Only AutoCAD runtime exceptions are caught here.
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return lstSelectedProperites
    End Function


    ''' <summary>
    ''' Returns True as soon as any selected entity has a display property whose display name is not
    ''' the accessory-ID label. For example, a selection of one port whose only property is
    ''' "AccessoryID" and one connection with "Pressure" gives False for the port, then True at the
    ''' connection. An empty selection, or entities of other types, give False.
    ''' </summary>
    Private Function DisplayPropertyExistinSelectedItems(ByVal acDoc As Document, ByVal SymbolsObjIDCol As ObjectIdCollection) As Boolean
        Dim bPropExist As Boolean = False
        Dim ncount As Integer = 0
        Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.Database.TransactionManager.StartTransaction()
        Try
            If objPropSymbol Is Nothing Then
                objPropSymbol = New SymbolProperty(acDoc)
            End If

            If objPropConnection Is Nothing Then
                objPropConnection = New ConnectionProperties(acDoc)
            End If
            Dim blkProp As DisplayProperties
            Dim dspProperty As DisplayPropertySpec

            For Each blockId As ObjectId In SymbolsObjIDCol
                ' The inner Exit For only leaves the property loop, so this test at the top of the
                ' next iteration stops scanning the remaining entities.
                If (bPropExist = True) Then
                    Exit For
                End If

                Dim ent As Entity = acTrans.GetObject(blockId, OpenMode.ForRead)

                If TypeOf (ent) Is BlockReference Then
                    Dim blkRef As BlockReference = ent
                    Dim sPortType As String

                    sPortType = objPropSymbol.GetComponentType(blkRef)
                    sPortType = sPortType.ToUpper(oResManager.GetEnCurrentCulture())

                    ' Same port/component split as in IsPropertyExistinDisplaySetting; only the
                    ' test on each property differs.
                    If sPortType.ToUpperInvariant = "PORT" Then
                        Dim popPort As New Port
                        objPropSymbol.ReadData(blkRef, popPort)
                        blkProp = popPort.Symbol.DisplayProperties

                        For i = 0 To blkProp.Count - 1
                            dspProperty = blkProp.Item(i)
                            If dspProperty.DispalyName <> "AccessoryID" Then
                                bPropExist = True
                                Exit For
                            End If
                        Next

                    Else
                        Dim popComp As New Component
                        objPropSymbol.ReadData(blkRef, popComp)
                        blkProp = popComp.Symbol.DisplayProperties

                        For i = 0 To blkProp.Count - 1
                            dspProperty = blkProp.Item(i)
                            ' For components the excluded display name is the spaced form
                            ' "Accessory ID". The other three branches exclude "AccessoryID".
                            If dspProperty.DispalyName <> "Accessory ID" Then
                                bPropExist = True
                                Exit For
                            End If
                        Next

                    End If
                ElseIf TypeOf (ent) Is Polyline Then
                    Dim acPoly As Polyline = ent

                    ' Envelope polylines are read by the symbol reader and all other polylines by
                    ' the connection reader, matching the split in
                    ' IsPropertyExistinDisplaySetting.
                    If objPropSymbol.IsEnvelope(acPoly) Then
                        Dim popEnv As New Envelope
                        objPropSymbol.ReadData(acPoly, popEnv)
                        blkProp = popEnv.Symbol.DisplayProperties

                        For i = 0 To blkProp.Count - 1
                            dspProperty = blkProp.Item(i)
                            If dspProperty.DispalyName <> "AccessoryID" Then
                                bPropExist = True
                                Exit For
                            End If
                        Next

                    Else
                        Dim popConnection As Connection = New Connection

                        objPropConnection.ReadData(acPoly, popConnection)
                        blkProp = popConnection.Symbol.DisplayProperties

                        For i = 0 To blkProp.Count - 1
                            dspProperty = blkProp.Item(i)
                            If dspProperty.DispalyName <> "AccessoryID" Then
                                bPropExist = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next
            acTrans.Commit()
        Catch e As Autodesk.AutoCAD.Runtime.Exception
            ' An AutoCAD runtime exception stops the scan. The function then returns whatever
            ' bPropExist held, so a property found before the failure still counts.
            acTrans.Abort()
        Finally
            acTrans.Dispose()
        End Try
        Return bPropExist
    End Function

    Public Enum ShapeSelectionOption As Integer
        ActivePage = 1
        AllPages = 2
        UserSelection = 3
    End Enum

End Class
