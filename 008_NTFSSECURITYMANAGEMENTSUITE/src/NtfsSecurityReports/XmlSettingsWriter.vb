' Writes alert listener settings to XML: SaveAlertSettings serializes the whole list into
' EventLogAlertSettings.xml in the settings folder, replacing any earlier content. Failures are
' logged and yield False. A shared SettingsChanged event, typed by the delegate at the end,
' carries a settings section and message text.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports

''' <summary>
''' This class used to save the settings into the xml file
''' </summary>
Friend Class XmlSettingsWriter

    Const gCLASS_NAME As String = "NTFSSecurityManagementSuite.XMLSettingsWrite"

    Const DOMAIN_SETTINGS_MODIFIED As String = "Domain settings modified"

    Const DOMAIN_SETTINGS_NOT_FOUND As String = "Domain settings cannot be retrieved. XML file may be deleted"


    Const SQL_SETTINGS_MODIFIED As String = "SQL settings modified"


    Const SMTP_SETTINGS_MODIFIED As String = "SMTP settings modified"


    Friend Shared Event SettingsChanged As SettingsChangedHandler

    Friend Shared Function SaveAlertSettings(ByVal objList As List(Of Channel.ListenerMissionSettings)) As Boolean
        Try
            ' The file name is fixed, so each save overwrites that one file instead of adding a
            ' new one.
            Dim strAlertXMLPath As String = Path.Combine(mGlob.CurrentPath("Settings", True), "EventLogAlertSettings.xml")

            'Delete existing data if any exists
            Using fsWriteStream As New FileStream(strAlertXMLPath, If(File.Exists(strAlertXMLPath), FileMode.Truncate, FileMode.CreateNew))
                Dim SerializerObj As New XmlSerializer(GetType(List(Of Channel.ListenerMissionSettings)))
                'Serialize to the EventLogAlertSettings xml file
                SerializerObj.Serialize(fsWriteStream, objList)
                fsWriteStream.Close()
                ' Reached only after Serialize completes; any exception skips it, and the function
                ' then returns the Boolean default, False.
                Return True

            End Using

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, gCLASS_NAME, "WriteAlertSettingsToXML")
        End Try
    End Function

    Friend Delegate Sub SettingsChangedHandler(ByVal SettingsType As AppConstants.SettingsSection, ByVal Message As String)
End Class
End Namespace
