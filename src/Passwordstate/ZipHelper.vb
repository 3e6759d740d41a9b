Namespace Passwordstate

    Public Class ZipHelper

        Public Shared Sub CreateFromDirectory(ByVal sourceDirectoryName As String, ByVal destinationArchiveFileName As String, ByVal compressionLevel As IO.Compression.CompressionLevel, ByVal includeBaseDirectory As Boolean, ByVal entryNameEncoding As Text.Encoding)
            IO.Compression.ZipFile.CreateFromDirectory(sourceDirectoryName, destinationArchiveFileName, compressionLevel, includeBaseDirectory, entryNameEncoding)
        End Sub

    End Class

End Namespace
