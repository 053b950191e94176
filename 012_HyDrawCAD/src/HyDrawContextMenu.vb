''' <summary>
''' The HyDrawCAD right-click menu. The event handler only creates it; the menu items it added to
''' AutoCAD's context menu are not in the repo, and the stand-in shows no context menu.
''' </summary>
Public Class HyDrawContextMenu
End Class
