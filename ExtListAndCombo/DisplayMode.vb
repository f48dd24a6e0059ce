''' <summary>
''' ShowImageAndText is ShowText Or ShowImage (1 Or 2 = 3), so testing either bit on it succeeds.
''' </summary>
<Flags()> Public Enum DisplayMode As Integer
    ShowText = 1
    ShowImage = 2
    ShowImageAndText = 3
End Enum
