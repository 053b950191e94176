''' <summary>
''' The drawing the ISO building blocks work on: the palette, its control and the InsertISO command
''' set it to the active document and read it back.
''' </summary>
Module MActiveDocument
    Friend oActiveDocument As Autodesk.AutoCAD.ApplicationServices.Document
End Module
