''' <summary>
''' The program's e-mail settings, kept in Settings\EmailSettings.xml (XmlSerializer): the SMTP
''' server (a "host:port" value names its port) and the sender address.
''' </summary>
Public Class EmailSettings
    Public Property SMTPServer As String = ""
    Public Property FromAddress As String = ""
End Class
