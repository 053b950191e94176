' Gives a Connection its end positions by reading the polyline behind its ObjectId each time a
' property is read. Every call opens its own open-close transaction on that id's database. The
' values therefore reflect the current geometry, not the stored XData. The cast requires the id to
' name a Polyline.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Global.HyDrawCAD_Connections

    Partial Public Module MConnections

        ''' <summary>The ends of a connection line, read from the line itself (021's schematic check measures them).</summary>
        Partial Public Class Connection

            Public ReadOnly Property StartPoint As Point3d
                Get
                    Using acTrans As Transaction = ObjectId.Database.TransactionManager.StartOpenCloseTransaction()
                        Return CType(acTrans.GetObject(ObjectId, OpenMode.ForRead), Polyline).StartPoint
                    End Using
                End Get
            End Property

            Public ReadOnly Property EndPoint As Point3d
                Get
                    Using acTrans As Transaction = ObjectId.Database.TransactionManager.StartOpenCloseTransaction()
                        Return CType(acTrans.GetObject(ObjectId, OpenMode.ForRead), Polyline).EndPoint
                    End Using
                End Get
            End Property

        End Class

    End Module

End Namespace
