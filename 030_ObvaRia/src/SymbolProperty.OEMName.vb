Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports System
Imports System.Data.OleDb
Imports System.Xml.Serialization
Imports System.Math
Imports Autodesk.AutoCAD
Imports System.Net.NetworkInformation
Imports System.Windows.Forms
Imports System.Windows.Forms.ListViewItem
Imports DesignNote
Imports HyED.HyDB
Imports HyDrawDataInterface
Imports HyFrame2
Imports HyObject
Imports HyObjectStart
Imports VestLocalization
Imports HyDrawSystem
Partial Public Class SymbolProperty
    ''' <summary>
    ''' Fetches the value stored under the key ManufacturerName for the given entity by handing both
    ''' to GetPropertyStoredInXRecord.
    ''' </summary>
    Public Function GetOEMName(ByVal oEntity As Entity) As String
        Try
            ' Assigning to the function name sets the return value, so the helper's result passes
            ' straight through unchanged.
            GetOEMName = GetPropertyStoredInXRecord(oEntity, "ManufacturerName")
        Catch
            ' Any exception is swallowed, so callers get Nothing rather than an error.
            GetOEMName = Nothing
        End Try
    End Function

End Class
