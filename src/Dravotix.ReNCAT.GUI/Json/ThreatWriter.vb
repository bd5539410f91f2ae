' Writes the threat section of the JSON output as an object opened and then closed.
Imports Dravotix.ReNCAT.GUI.Screens
Imports Newtonsoft.Json


Namespace Json
''' <summary>
''' Serializes Threat models.
''' </summary>
Public Class ThreatWriter

    Public Shared Sub WriteThreats(writer As EasyJsonWriter, db As DBEngine.DBDataSet)
        writer.WriteStartObject()

        writer.WriteEndObject()

    End Sub

End Class
End Namespace
