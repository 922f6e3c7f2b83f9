' Loads fabConfig.xml from the XMLConfig folder under the application's base directory and returns
' it as an XmlDataDocument.
Imports System.Xml

Public Class Configuration
    Public Function XMLData() As XmlDataDocument
        Dim xmlDoc As New XmlDataDocument
        Dim sFile As String
        Dim sBaseDir As String

        sBaseDir = System.AppDomain.CurrentDomain.BaseDirectory
        ' Adds a trailing backslash when missing, so the path concatenation below stays valid.
        If Right(sBaseDir, 1) <> "\" Then sBaseDir = sBaseDir & "\"

        sFile = "fabConfig.xml"

        ' With no resolver, Load does not fetch external resources such as DTDs.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(sBaseDir & "XMLConfig\" & sFile)

        Return xmlDoc
    End Function
End Class
