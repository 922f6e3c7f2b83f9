' Builds an XML catalogue of template files from a configured list of folders. TemplateLocations
' loads one of three configuration files from the config folder under the application base
' directory. GetTemplateList always loads the "ByLoc" file and walks the children of its last
' node. Each child must hold a folder prefix as its first child and a path label as its second.
' Every file with an xlt, dot or pot extension in that folder becomes a Template element with its
' name, label, last write time and document properties. Only the "ALL" request fills the
' catalogue, and a failed property read leaves empty attributes instead of stopping the scan.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO

Public Class TemplateListProvider

    Private mxddFileLocations As XmlDataDocument

    ''' <summary>
    ''' The layout keyword is matched case-insensitively against ByApp, ByType and ByLoc, and each
    ''' keyword selects its own file name.
    ''' </summary>
    Private Function TemplateLocations(ByVal strlayout As String) As XmlDataDocument
        ' We are getting the file locations.
        Dim strDoc As String, strBaseDir As String
        Dim mydoc As New XmlDataDocument
        strBaseDir = System.AppDomain.CurrentDomain.BaseDirectory

        ' The base directory is given a trailing backslash so the join works, e.g. "C:\app"
        ' becomes "C:\app\config\FileLocationsByLoc.xml".
        If Right(strBaseDir, 1) <> "\" Then
            strBaseDir = strBaseDir & "\"
        End If


        If UCase(strlayout) = UCase("ByApp") Then
            strDoc = "FileLocationsByApp.xml"
        ElseIf UCase(strlayout) = UCase("ByType") Then
            strDoc = "FileLocationsByType.xml"
        ElseIf UCase(strlayout) = UCase("ByLoc") Then
            strDoc = "FileLocationsByLoc.xml"
        End If
        'Load the XML Doc from the file system
        mydoc.Load(strBaseDir & "config\" & strDoc)
        Return mydoc
    End Function

    Public Function GetTemplateList(ByVal ttTemplate As String) As XmlDocument
        Dim strFullFileName As String, strFilePath As String
        Dim rootelement As XmlNode
        Dim mydoc As New XmlDocument
        Dim strfilename As String
        Dim strExtTypes() As String
        Dim nLocRows As Integer, nLocCounter As Integer, nTypeCounter As Integer
        Dim mydoctemps As XmlDataDocument
        mydoctemps = TemplateLocations("ByLoc")
        ' The root declares only the dot prefix for urn:fabtemplates, while every element added
        ' below is created in urn:templates.
        mydoc.LoadXml("<Templates xmlns:dot=""urn:fabtemplates""></Templates>")
        Select Case UCase(ttTemplate)
            Case "ALL"
                ' Each child of the configuration document's last node is one location row.
                nLocRows = mydoctemps.LastChild.ChildNodes.Count
                ' ReDim with upper bound 2 gives three slots, indices 0 to 2, one per extension
                ' searched.
                ReDim strExtTypes(2)
                strExtTypes(0) = "xlt"
                strExtTypes(1) = "dot"
                strExtTypes(2) = "pot"
                rootelement = mydoc.DocumentElement
                For nLocCounter = 0 To nLocRows - 1
                    ' The prefix is used both in the Dir pattern and in the full path for each
                    ' file, so it must already end with a path separator.
                    strFullFileName = mydoctemps.LastChild.ChildNodes(nLocCounter).ChildNodes(0).InnerText
                    strFilePath = mydoctemps.LastChild.ChildNodes(nLocCounter).ChildNodes(1).InnerText
                    For nTypeCounter = 0 To strExtTypes.GetLength(0) - 1
                        ' Dir keeps its search state between calls, so each extension's matches
                        ' must be fully consumed by the loop below before the next pattern starts
                        ' a new search.
                        strfilename = Dir(strFullFileName & "*." & strExtTypes(nTypeCounter))

                        Do While strfilename <> ""
                            Dim strPrefix As String, thenewelement, thefilenameelement, thefilepathelement, thedateelement, theextendedelement As System.Xml.XmlElement
                            Dim objSumInf As DSOleFile.DocumentProperties
                            Dim thefileprops As DSOleFile.PropertyReader
                            Dim intProps As Integer
                            Dim strTitle, strSubject, strCategory, strKeywords, strComments, strAuthor, strCompany As String
                            Dim strCustProps(,) As String
                            Dim intCnt1 As Integer
                            strPrefix = rootelement.GetPrefixOfNamespace("urn:templates")
                            thenewelement = mydoc.CreateElement(strPrefix, "Template", "urn:templates")
                            thefilenameelement = mydoc.CreateElement(strPrefix, "FileName", "urn:templates")
                            thefilepathelement = mydoc.CreateElement(strPrefix, "Path", "urn:templates")
                            thedateelement = mydoc.CreateElement(strPrefix, "ModifiedDate", "urn:templates")
                            theextendedelement = mydoc.CreateElement(strPrefix, "ExtendedProperties", "urn:templates")
                            Dim strdModified As Date
                            strdModified = File.GetLastWriteTime(strFullFileName & strfilename)
                            ' The property values are reset for every file, so a file whose read
                            ' fails does not inherit the previous file's properties.
                            strTitle = "" : strSubject = ""
                            strCategory = "" : strKeywords = "" : strComments = "" : strAuthor = "" : strCompany = ""
                            ReDim strCustProps(0, 0)
                            intProps = 0
                            thefileprops = New DSOleFile.PropertyReader
                            ' Any failure while reading properties is swallowed, and values read
                            ' before the failure are still written by the Finally block.
                            Try
                                objSumInf = thefileprops.GetDocumentProperties(strFullFileName & strfilename)
                                strTitle = objSumInf.Title
                                strSubject = objSumInf.Subject
                                strCategory = objSumInf.Category
                                strKeywords = objSumInf.Keywords
                                strComments = objSumInf.Comments
                                strAuthor = objSumInf.Author
                                strCompany = objSumInf.Company
                                intProps = objSumInf.CustomProperties.Count
                                If intProps > 0 Then
                                    ' Row 0 holds names and row 1 holds values; the collection is
                                    ' 1-based, so with two custom properties items 1 and 2 land in
                                    ' columns 0 and 1.
                                    ReDim strCustProps(2, intProps)
                                    For intCnt1 = 0 To intProps - 1
                                        strCustProps(0, intCnt1) = objSumInf.CustomProperties(intCnt1 + 1).Name
                                        strCustProps(1, intCnt1) = CType(objSumInf.CustomProperties(intCnt1 + 1).Value, String)
                                    Next
                                End If
                            Catch ex As Exception
                            Finally
                                ' The seven standard attributes are always written, as empty
                                ' strings when nothing could be read.
                                With theextendedelement
                                    .SetAttribute("Title", strTitle)
                                    .SetAttribute("Subject", strSubject)
                                    .SetAttribute("Category", strCategory)
                                    .SetAttribute("Keywords", strKeywords)
                                    .SetAttribute("Comments", strComments)
                                    .SetAttribute("Author", strAuthor)
                                    .SetAttribute("Company", strCompany)
                                    'Set the custom Properties
                                    If intProps > 0 Then
                                        For intCnt1 = 0 To intProps - 1
                                            Try
                                                ' Property names become attribute names, so a name
                                                ' that is not a valid XML name throws and is
                                                ' skipped. A name such as "Title" overwrites the
                                                ' standard attribute of the same name.
                                                .SetAttribute(strCustProps(0, intCnt1), strCustProps(1, intCnt1))
                                            Catch ex As Exception
                                            End Try
                                        Next
                                    End If
                                End With
                                objSumInf = Nothing
                                thefileprops = Nothing
                            End Try

                            thefilenameelement.InnerText = strfilename
                            thefilepathelement.InnerText = strFilePath
                            ' The Date is turned into text with the current culture's date format.
                            thedateelement.InnerText = strdModified

                            ' After this append, LastChild is the new Template element, so the
                            ' four children go into it in the order Path, FileName, ModifiedDate,
                            ' ExtendedProperties.
                            rootelement.AppendChild(thenewelement)

                            rootelement.LastChild.AppendChild(thefilepathelement)
                            rootelement.LastChild.AppendChild(thefilenameelement)
                            rootelement.LastChild.AppendChild(thedateelement)
                            rootelement.LastChild.AppendChild(theextendedelement)

                            ' Calling Dir with no argument returns the next match of the current
                            ' pattern, and an empty string ends the loop.
                            strfilename = Dir()

                        Loop
                    Next
                Next
            ' These types have no body, so they return the empty Templates root, as does any value
            ' that matches no case.
            Case "WORD", "EXCEL", "MAILMERGE"

        End Select

        Return mydoc

    End Function

End Class
