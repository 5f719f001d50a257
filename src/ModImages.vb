Imports System.Reflection

Module ModImages
    Private AssemblyGlobal As [Assembly]
    ' ------------------------------------------------------------------------
    ' Global Images
    ' ------------------------------------------------------------------------
    Public ImMKGPXExportLogo As Bitmap = Nothing

    ' ------------------------------------------------------------------------
    ' Load the images from the given resource stream
    ' ------------------------------------------------------------------------
    Public Sub LoadImages()
        AssemblyGlobal = [Assembly].GetExecutingAssembly()

        ' The name must match the embedded resource exactly. Otherwise GetManifestResourceStream
        ' returns Nothing and creating the Bitmap fails.
        ImMKGPXExportLogo = New Bitmap(AssemblyGlobal.GetManifestResourceStream("MKGPXExport.ImMKGPXExportLogo.png"))

        ' Add as many images here as you need to.
    End Sub
End Module
