Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports HyDrawCAD2024_LicenseCheck.LicenseInfo
Imports HyDrawCAD2024_Utility.Settings
Imports HyDrawSystem
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports VestLocalization.Localizator
Imports HyDrawCAD_CommonFunction
Imports Autodesk.AutoCAD.Runtime
Imports HyDrawCAD2024_Utility
Imports TalvaBex
Imports ObvaRia

Partial Public Class FGenerateItem
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns the parent name of a drawing object. Outside a subsystem, a polyline gets an
    ''' empty string and any other entity, read as a block reference, gets its own block name.
    ''' Inside a subsystem, both take the name of the first reference to the block definition
    ''' that owns the object.
    ''' </summary>
    Private Function GetParentName(acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction, ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, IsSubSystem As Boolean) As String
        Dim StrParentName As String
        Dim acEntity As Autodesk.AutoCAD.DatabaseServices.Entity = acTrans.GetObject(ObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
        If TypeOf acEntity Is Autodesk.AutoCAD.DatabaseServices.Polyline Then
            Dim acPoly As Autodesk.AutoCAD.DatabaseServices.Polyline = acTrans.GetObject(ObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            If IsSubSystem Then
                Dim acBlkTblRcd As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = acTrans.GetObject(acPoly.OwnerId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Dim ObjIDCollection As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                ' Asks only for direct references to the owning block definition. Item(0) then
                ' picks the first one, so when that block is inserted more than once, the
                ' first returned reference supplies the name.
                ObjIDCollection = acBlkTblRcd.GetBlockReferenceIds(True, False)
                Dim acBlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = acTrans.GetObject(ObjIDCollection.Item(0), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                StrParentName = acBlkRef.Name
                acBlkTblRcd.Dispose()
                acBlkRef.Dispose()
            Else
                StrParentName = String.Empty
            End If
        Else
            Dim acBlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = acTrans.GetObject(ObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            If IsSubSystem Then
                Dim acBlkTblRcd As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = acTrans.GetObject(acBlkRef.OwnerId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Dim ObjIDCollection As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                ObjIDCollection = acBlkTblRcd.GetBlockReferenceIds(True, False)
                Dim acBlkRef1 As Autodesk.AutoCAD.DatabaseServices.BlockReference = acTrans.GetObject(ObjIDCollection.Item(0), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                StrParentName = acBlkRef1.Name
                acBlkTblRcd.Dispose()
                acBlkRef1.Dispose()
            Else
                StrParentName = acBlkRef.Name
            End If
        End If
        acEntity.Dispose()

        Return StrParentName
    End Function

    ''' <summary>
    ''' Calls AssignAccessoryID once for each distinct key, in order of first appearance. The
    ''' parameters hide the fields of the same name, so the values passed in are the ones used
    ''' here. Example under StyleA: CompIDs PSV01, PSV01, PSV02 at indexes 1 to 3 give two
    ''' calls, for PSV01 and PSV02, and index 2 is skipped.
    ''' </summary>
    Private Sub AssignComponentAccessoryIDAsPerComp(ItemIdSeparator As String, IsAccerySubIDNumeric As Boolean)
        If ArrComponentAccessories Is Nothing Then Return
        ' Has one slot per array index plus one. Each key is stored at the index of the entry
        ' where it was first seen, and slots for skipped entries stay Nothing.
        Dim LastUsedPrifix(0 To ArrComponentAccessories.Length) As String

        ' StyleA and StyleB group by CompID; every other style groups by Prefix.
        If OnamingStyle = EnumNamingStyle.StyleA Or OnamingStyle = EnumNamingStyle.StyleB Then
            'For StyleA and StyleB the Prefix for Component like  PSV01 and Acccesory PSV01(A)(B IS SAME COMPONENET ID)
            For Indx As Integer = 1 To ArrComponentAccessories.Length - 1
                If Not IsPrefixUsed(ArrComponentAccessories(Indx).CompID, LastUsedPrifix) Then
                    AssignAccessoryID(ItemIdSeparator, IsAccerySubIDNumeric, ArrComponentAccessories(Indx).CompID)

                    ' Recorded after the call, so later entries with this CompID are skipped.
                    LastUsedPrifix(Indx) = ArrComponentAccessories(Indx).CompID
                End If
            Next
        Else
            'For StyleC PSV01A01 is Compoent id and PSV01A01A # PSVA01A02A form accessery ID 
            For Indx As Integer = 1 To ArrComponentAccessories.Length - 1
                ' Entries that share one Prefix get a single AssignAccessoryID call, made for
                ' the first of them.
                If Not IsPrefixUsed(ArrComponentAccessories(Indx).Prefix, LastUsedPrifix) Then
                    AssignAccessoryID(ItemIdSeparator, IsAccerySubIDNumeric, ArrComponentAccessories(Indx).Prefix)

                    LastUsedPrifix(Indx) = ArrComponentAccessories(Indx).Prefix
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Scans every filled slot and returns True at the first equal key.
    ''' </summary>
    Private Function IsPrefixUsed(Prefix As String, LastUsedPrifix As String()) As Boolean
        For Indx As Integer = 0 To LastUsedPrifix.Length - 1
            If LastUsedPrifix(Indx) IsNot Nothing AndAlso Prefix = LastUsedPrifix(Indx) Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
