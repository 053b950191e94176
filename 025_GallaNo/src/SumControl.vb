''' <summary>
''' The sum-balloon states FGenerateItem hands to a balloon heading control's StateChanged. They
''' carry the values of the sum styles of Settings.EnumBalloonType; HeadingControl shows only the
''' six plain shapes (1 to 6), so these states leave its choice as it is.
''' </summary>
Public Class SumControl
    Public Enum State
        SumOnly = HyDrawCAD2024_Utility.Settings.EnumBalloonType.Sum
        squareandSum = HyDrawCAD2024_Utility.Settings.EnumBalloonType.squareandSum
        SubsystemNumber = HyDrawCAD2024_Utility.Settings.EnumBalloonType.SubsystemNumber
        Both = HyDrawCAD2024_Utility.Settings.EnumBalloonType.Both
        OnlySum = HyDrawCAD2024_Utility.Settings.EnumBalloonType.OnlySum
        OnlySubNum = HyDrawCAD2024_Utility.Settings.EnumBalloonType.OnlySubNum
    End Enum
End Class
