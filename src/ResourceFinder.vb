''' <summary>
''' Empty type that the Forecast ToolboxBitmap attribute uses to locate its bitmap resource.
''' </summary>
Friend Class ResourceFinder

End Class
