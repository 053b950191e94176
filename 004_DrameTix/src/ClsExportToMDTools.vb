Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' The export to MDTools: the drawing its palette works on, the active one.
''' </summary>
Public Class ClsExportToMDTools

    Public Shared ReadOnly Property acDocument() As Document
        Get
            Return Core.Application.DocumentManager.MdiActiveDocument
        End Get
    End Property

End Class
