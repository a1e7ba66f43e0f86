Namespace PocketSurvey.ControlLibrary

    ' Where a box sits inside a rectangle; see ControlUtil.GetAlignedRectangle.
    Public Enum MyContentAlignment
        TopLeft
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
    End Enum

End Namespace
