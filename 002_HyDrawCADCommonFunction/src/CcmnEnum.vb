Namespace Global.HyDrawCAD_CommonFunction

''' <summary>
''' Codes stored with a port that sits on an envelope (EnvelopeData XData, element 2): the side of
''' the envelope, which also sets the port's rotation (2 turns it 90, 4 turns it -90, 1 turns it
''' 180, 0 leaves it) and where its attributes are placed.
''' </summary>
Public Enum enumPortAlignment
    TopCenter = 0
    BottomCenter = 1
    Left = 2
    Right = 4
End Enum

Public Class CcmnEnum
    ''' <summary>The same side codes, named by the direction the port's attributes are attached in.</summary>
    Public Enum HDAttachAlignment
        UpLeft = enumPortAlignment.TopCenter
        DownRight = enumPortAlignment.BottomCenter
        RightTop = enumPortAlignment.Left
        LeftDown = enumPortAlignment.Right
    End Enum
End Class

End Namespace
