Module DetectionUtility
    'Propagation velocity given to the target points
    Public PropVel As Single = 100000000.0
    'Depth of a detection value, the inverse of ACQ_Sweep.EncodeDepth (255 - depth / 0.02)
    Function GetDepthFromValue(ByVal Value As Single) As Single
        GetDepthFromValue = (255 - Value) * 0.02
    End Function
End Module
