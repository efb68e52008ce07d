Imports System.IO
Imports System.Xml.Serialization

Namespace ProductConfiguration

    ''' <summary>The product settings kept in mGlob.ConfigurationFilePath.</summary>
    Public Class ProductConfig
        ''' <summary>The data folder chosen by the user.</summary>
        Public Property CommonAppPath As String = String.Empty
    End Class

    Public NotInheritable Class ConfigurationManager

        Public Shared Property ProductConfig As New ProductConfig

        Public Shared Sub Deserialize()
            Using objReader As New StreamReader(ConfigurationFilePath)
                ProductConfig = CType(New XmlSerializer(GetType(ProductConfig)).Deserialize(objReader), ProductConfig)
            End Using
        End Sub

        Public Shared Sub Serialize()
            Directory.CreateDirectory(Path.GetDirectoryName(ConfigurationFilePath))
            Using objWriter As New StreamWriter(ConfigurationFilePath, False)
                Call New XmlSerializer(GetType(ProductConfig)).Serialize(objWriter, ProductConfig)
            End Using
        End Sub

    End Class

End Namespace
