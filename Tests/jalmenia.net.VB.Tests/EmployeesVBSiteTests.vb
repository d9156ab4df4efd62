''' <summary>
''' Tests for the EmployeesVB web site on port 8082. EmployeesVBSite passes the site name and port
''' to the Site base. xUnit creates one instance for the test class through IClassFixture and hands
''' it to the constructor, so every test in the class shares it. The tests check the default page
''' markup, then call the GetFormSwf, GetValues and GetEmployee web methods by name with name and
''' value argument pairs, and parse the XML replies with Site.Xml. Failure cases return plain text,
''' which the tests compare directly.
''' </summary>
Public Class EmployeesVBSite
    Inherits Site
    Public Sub New()
        MyBase.New("jalmenia.net.Web.EmployeesVB", 8082)
    End Sub
End Class

Public Class EmployeesVBSiteTests
    Implements IClassFixture(Of EmployeesVBSite)

    ''' <summary>
    ''' Kept as the Site base type, since the tests only use Get, Call and Xml.
    ''' </summary>
    Private ReadOnly _Site As Site

    Public Sub New(ByVal site As EmployeesVBSite)
        _Site = site
    End Sub

    <Fact>
    Public Sub DefaultPageRendersTheWebLoaderForTheEmployeeForm()
        Dim page As String = _Site.Get("Default.aspx")
        Assert.Contains("<object id='WebLoader'", page)
        Assert.Contains("width='554' height='360'", page)
        ' The service URL must carry port 8082, the port given in the fixture's constructor, so
        ' changing one means changing the other.
        Assert.Contains("WebLoader.swf?formWSDL=http://127.0.0.1:8082/FormServer.asmx&formWSDLOperation=GetFormSwf&formDatabaseName=Employees&formName=Employee&", page)
    End Sub

    <Fact>
    Public Sub GetFormSwfGivesTheEmployeeFormsWithTheirLanguage()
        ' Call takes the operation name, then alternating parameter names and values.
        Dim form As XmlElement = Site.Xml(_Site.Call("GetFormSwf", "projectName", "Employees", "formName", "Employee"))
        Assert.Equal(4, form.SelectNodes("Component[@Name='lstEmployees']/Item").Count)
        Assert.Equal("Nora", form.SelectSingleNode("Component[@Name='txtFirstName']/@Value").Value)
        Assert.Equal("English", form.SelectSingleNode("Component[@Name='cboLanguage']/@Value").Value)
        ' XPath positions are 1-based, so the third Parameter of the WebLoaderEvent must be typed
        ' DataUniqueID.
        Assert.Equal("DataUniqueID", form.SelectSingleNode("WebLoaderEvent/Parameter[3]/@Type").Value)
        Dim spanish As XmlElement = Site.Xml(_Site.Call("GetFormSwf", "projectName", "Employees", "formName", "EmployeeE"))
        Assert.Equal("Spanish", spanish.SelectSingleNode("Component[@Name='cboLanguage']/@Value").Value)
        Assert.Equal("true", Site.Xml(_Site.Call("GetFormSwf", "projectName", "Employees", "formName", "About")).GetAttribute("PreserveFormatting"))
        ' Unknown forms and projects give message strings, not XML, so they are not passed to
        ' Site.Xml.
        Assert.Equal("can't find Form ""X""", _Site.Call("GetFormSwf", "projectName", "Employees", "formName", "X"))
        Assert.Equal("can't find Project ""Y""", _Site.Call("GetFormSwf", "projectName", "Y", "formName", "Employee"))
    End Sub

    <Fact>
    Public Sub TheLanguageChangeKeepsTheEmployeeTheFormCarries()
        Dim form As XmlElement = Site.Xml(_Site.Call("GetFormSwf", "projectName", "Employees", "formName", "Employee"))
        ' The DataUniqueID read from the first form is passed back. Choosing German must then give
        ' the form named EmployeeD holding the same record.
        Dim german As XmlElement = Site.Xml(_Site.Call("GetValues", "formDatabase", "Employees", "componentName", "cboLanguage",
            "value", "German", "formName", "Employee", "dataUniqueID", form.GetAttribute("DataUniqueID")))
        Assert.Equal("EmployeeD", german.GetAttribute("Name"))
        Assert.Equal(form.SelectSingleNode("Component[@Name='txtFirstName']/@Value").Value, german.SelectSingleNode("Component[@Name='txtFirstName']/@Value").Value)
    End Sub

    <Fact>
    Public Sub GetValuesAndGetEmployeeGiveTheEmployeeData()
        Dim data As XmlElement = Site.Xml(_Site.Call("GetValues", "formDatabase", "Employees", "componentName", "lstEmployees",
            "value", "Tom Fischer", "formName", "EmployeeE", "dataUniqueID", "1"))
        ' Picking a list entry with dataUniqueID 1 returns the chosen employee's form, whose
        ' DataUniqueID is 4.
        Assert.Equal("4", data.GetAttribute("DataUniqueID"))
        Assert.Equal("Berlin", data.SelectSingleNode("Component[@Name='txtCity']/@Value").Value)
        ' Changing txtCity gives plain text echoing the component name and value on two lines
        ' joined by a line feed.
        Assert.Equal("componentName = txtCity" & vbLf & "value = Bonn", _Site.Call("GetValues", "formDatabase", "Employees",
            "componentName", "txtCity", "value", "Bonn", "formName", "Employee", "dataUniqueID", "1"))
        Dim employee As XmlElement = Site.Xml(_Site.Call("GetEmployee", "databaseName", "Employees", "formName", "EmployeeD", "dataUniqueID", "3"))
        Assert.Equal("Okafor", employee.SelectSingleNode("Component[@Name='txtLastName']/@Value").Value)
        Assert.Equal("Employee with ID 99 could not be found",
            _Site.Call("GetEmployee", "databaseName", "Employees", "formName", "Employee", "dataUniqueID", "99"))
    End Sub
End Class
