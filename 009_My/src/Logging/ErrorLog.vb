Imports System.IO

Namespace Pelvera.Windows.Application.Logging

    Public Enum LogFileType
        ''' <summary>The suite's one error log, <ProductName>ErrorLog.Log in ErrorLogPath.</summary>
        CentralizedLog
    End Enum

    Public Interface IErrorLogWriter
        Property ProductName As String
        Property ProductLongName As String
        Property ProductVersion As String
        Property ErrorLogPath As String
        Sub WriteToLog(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strMessage As String)
        Sub WriteToLog(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal objException As Exception)
    End Interface

    Public NotInheritable Class ErrorLog

        ''' <summary>The writer made last by CreateErrorLogWriter.</summary>
        Public Shared Property ActiveErrorLogWriter As IErrorLogWriter

        Public Shared Function CreateErrorLogWriter(ByVal enmLogFileType As LogFileType) As IErrorLogWriter
            ActiveErrorLogWriter = New CentralizedErrorLogWriter
            Return ActiveErrorLogWriter
        End Function

        ''' <summary>
        ''' Appends "MM-dd-yyyy HH:mm:ss   module-function<tab>message" lines, as mGlob.WriteToLog does
        ''' in the same file.
        ''' </summary>
        Private Class CentralizedErrorLogWriter
            Implements IErrorLogWriter

            Public Property ProductName As String Implements IErrorLogWriter.ProductName
            Public Property ProductLongName As String Implements IErrorLogWriter.ProductLongName
            Public Property ProductVersion As String Implements IErrorLogWriter.ProductVersion
            Public Property ErrorLogPath As String Implements IErrorLogWriter.ErrorLogPath

            Public Sub WriteToLog(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strMessage As String) Implements IErrorLogWriter.WriteToLog
                Try
                    Directory.CreateDirectory(ErrorLogPath)
                    File.AppendAllText(Path.Combine(ErrorLogPath, ProductName & "ErrorLog.Log"), Now.ToString("MM-dd-yyyy HH:mm:ss") & Space(3) & strModuleName & "-" & strFunctionName & vbTab & strMessage & vbCrLf)
                Catch
                End Try
            End Sub

            Public Sub WriteToLog(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal objException As Exception) Implements IErrorLogWriter.WriteToLog
                WriteToLog(strModuleName, strFunctionName, objException.ToString())
            End Sub
        End Class
    End Class

End Namespace
