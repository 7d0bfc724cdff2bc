Imports System.IO
Imports System.Xml

''' <summary>
''' The program's settings in its XML config file, e.g.
''' &lt;BelreDex&gt;&lt;Login&gt;&lt;User Password="1234"/&gt;&lt;/Login&gt;&lt;/BelreDex&gt;.
''' </summary>
Public Module ConfigSettings

    Public ReadOnly Property configFilePath As String
        Get
            Return Path.Combine(Application.StartupPath, "BelreDex.xml")
        End Get
    End Property

    ''' <summary>
    ''' The attribute of element key inside element section; Nothing when the file, either element
    ''' or the attribute is missing.
    ''' </summary>
    Public Function ReadConfigSetting(ByVal filePath As String, ByVal section As String, ByVal key As String, ByVal attribute As String) As String
        If Not File.Exists(filePath) Then
            Return Nothing
        End If
        Dim doc As New XmlDocument()
        doc.Load(filePath)
        Dim element As XmlElement = TryCast(doc.DocumentElement.SelectSingleNode(section & "/" & key), XmlElement)
        If element Is Nothing OrElse Not element.HasAttribute(attribute) Then
            Return Nothing
        End If
        Return element.GetAttribute(attribute)
    End Function

End Module
