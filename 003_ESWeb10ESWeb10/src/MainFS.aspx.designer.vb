Partial Public Class Main_FrameSet
End Class
