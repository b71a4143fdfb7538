''' <summary>
''' Holds one named watermark template: its type, text lines or image path, font style, size,
''' colour, rotation and opacity.
''' </summary>
Public Class cWatermark
    Public TemplateName As String
    Public WatermarkType As mSettings.enWatermarkType
    Public watermarkText As String()
    Public watermarkFontSize As Double
    Public watermarkFontOpacity As Double
    Public watermarkRotation As Double
    Public WatermarkImagePath As String
    Public FontName As String
    Public blnBold As Boolean
    Public blnItalics As Boolean
    Public intFontColor As Integer

End Class
