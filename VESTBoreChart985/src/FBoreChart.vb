''' <summary>
''' The bore-chart settings as the settings import reads them from XML. No caller reads a member of
''' it, so it holds none.
''' </summary>
Public Class FBoreChart
End Class
