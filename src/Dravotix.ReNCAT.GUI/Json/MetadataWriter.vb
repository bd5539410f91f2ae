' Writes the fileMetadata object: a fixed schema name and version, the creator name, and the
' running application's assembly version.
Namespace Json
Public Class MetadataWriter

    Friend Shared Sub WriteFileMetadata(writer As EasyJsonWriter)
        writer.WriteStartObject()
        writer.WriteString("schemaName", "ReNCAT Model")
        writer.WriteString("schemaVersion", "1.0.0")
        writer.WriteString("creatorName", "ReNCAT")
        writer.WriteString("creatorVersion", My.Application.Info.Version.ToString())
        writer.WriteEndObject()
    End Sub

End Class
End Namespace
