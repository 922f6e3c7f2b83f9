''' <summary>
''' The jobs that need no database, each through its own service class.
''' </summary>
Public Class NoDatabaseTests

    <Fact>
    Public Sub GetXMLConfigAsStringReturnsTheShippedConfiguration()
        Dim shipped As New XmlDocument
        ' The expected text is the XML file shipped under the test base directory, serialized with
        ' OuterXml, so the service result must match that serialized form exactly.
        shipped.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLConfig", "fabConfig.xml"))
        Dim result As String = New wsFabConfiguration.wsFabConfiguration().GetXMLConfigAsString("user", "secret")
        Assert.Equal(shipped.OuterXml, result)
        Assert.Contains("ProcessMaterialOrder.asmx", result)
    End Sub

    <Fact>
    Public Sub SubmitExpenseReportOLDCountsTheDocumentsChildNodes()
        ' The document's direct children are the declaration, the comment and the root element,
        ' giving "3". The nested Item is a grandchild and does not count.
        Dim result As String = New wsfabPurchaseOrders.wsFabExpenses().SubmitExpenseReportOLD("<?xml version=""1.0""?><!-- draft --><ExpenseReport><Item /></ExpenseReport>")
        Assert.Equal("3", result)
    End Sub

    Private Function TemplateList(ByVal sType As String) As XmlDocument
        Dim configDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "config")
        Directory.CreateDirectory(configDir)
        ' Each call rewrites the location file. Its Folder points at the test's data directory
        ' with a trailing slash, and its Path text is what the listing test expects as each
        ' template's first child.
        File.WriteAllText(Path.Combine(configDir, "FileLocationsByLoc.xml"),
            "<FileLocations><Location><Folder>" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data") & "/</Folder>" &
            "<Path>\\fabserver\templates\</Path></Location></FileLocations>")
        Return New RenroRel.RenroRel_Fenvilor().GetTemplateList("user", "secret", sType)
    End Function

    <Fact>
    Public Sub GetTemplateListAllListsTheTemplateWithItsProperties()
        Dim root As XmlElement = TemplateList("All").DocumentElement
        Assert.Equal("Templates", root.Name)
        Assert.Equal(1, root.ChildNodes.Count)
        Dim template As XmlNode = root.FirstChild
        Assert.Equal("\\fabserver\templates\", template.ChildNodes(0).InnerText)
        Assert.Equal("Quotation.dot", template.ChildNodes(1).InnerText)
        ' The expected text is the file's real last-write time formatted by the current culture,
        ' so it holds whenever the file was copied.
        Dim modified As Date = File.GetLastWriteTime(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Quotation.dot"))
        Assert.Equal(modified.ToString(), template.ChildNodes(2).InnerText)
        Dim props As XmlElement = CType(template.ChildNodes(3), XmlElement)
        Assert.Equal("Quotation Letter", props.GetAttribute("Title"))
        Assert.Equal("Jo Estimator", props.GetAttribute("Author"))
        Assert.Equal("Letters", props.GetAttribute("Category"))
        Assert.Equal("Fenvilor", props.GetAttribute("Company"))
        Assert.Equal("Sales", props.GetAttribute("Department"))
    End Sub

    <Fact>
    Public Sub GetTemplateListWordGivesAnEmptyList()
        ' Although the data folder holds a template, asking for "Word" must return an empty
        ' Templates element.
        Dim root As XmlElement = TemplateList("Word").DocumentElement
        Assert.Equal("Templates", root.Name)
        Assert.Equal(0, root.ChildNodes.Count)
    End Sub

End Class
