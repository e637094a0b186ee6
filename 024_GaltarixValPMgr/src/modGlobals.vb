''' <summary>
''' Process-wide map from each runtime ProgID to the first plug-in created for it.
''' </summary>
Friend Module modGlobals

    Public g_oPluginColl As New Dictionary(Of String, IValPluginRuntime)

End Module
