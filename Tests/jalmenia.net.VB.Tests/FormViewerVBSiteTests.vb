''' <summary>
''' Tests for the FormViewerVB site on port 8083, set up like the employee tests with a Site
''' subclass shared through IClassFixture. The page test HTML-decodes the default page so its checks
''' can be written against plain markup. It covers group and form order, which forms appear, the
''' loader script, and the first form's size. The GetFormSwf test asks for forms by dotted full name
''' and checks the error texts.
''' </summary>
Public Class FormViewerVBSite
    Inherits Site
    Public Sub New()
        MyBase.New("jalmenia.net.Web.FormViewerVB", 8083)
    End Sub
End Class

Public Class FormViewerVBSiteTests
    Implements IClassFixture(Of FormViewerVBSite)

    Private ReadOnly _Site As Site

    Public Sub New(ByVal site As FormViewerVBSite)
        _Site = site
    End Sub

    <Fact>
    Public Sub DefaultPageShowsTheFormTreeAndTheFirstEnabledForm()
        Dim page As String = System.Net.WebUtility.HtmlDecode(_Site.Get("Default.aspx"))
        Assert.Contains("<div class=""RootNode"">Employees<div class=""TreeNode"">Customers<div class=""TreeNode""><a href=""javascript:UpdateWebLoader('Customers.Customer', 400, 240);""", page)
        Assert.Contains("javascript:UpdateWebLoader('Customers.Customer.Contact', 400, 200);", page)
        Assert.Contains("javascript:UpdateWebLoader('Customers.Customer%5Cu0027s%20Notes', 400, 200);", page)
        ' Groups are sorted, so Customers must come before Employees.
        Assert.True(page.IndexOf("TreeNode"">Customers<") < page.IndexOf("TreeNode"">Employees<"))
        Assert.True(page.IndexOf("'Employees.Employee'") < page.IndexOf("'Employees.EmployeeD'"))
        Assert.Contains("javascript:UpdateWebLoader('About', 300, 120);", page)
        Assert.DoesNotContain("Archive", page)
        ' The loader starts on Customer, the first form listed, at the 400x240 size its link
        ' carries.
        Assert.Contains("formDatabaseName=Employees&formName=Customer&", page)
        Assert.Contains("width='400' height='240'", page)
        Assert.Contains("function UpdateWebLoader(formFullName, width, height)", page)
    End Sub

    <Fact>
    Public Sub GetFormSwfGivesAnyFormWithPreserveFormatting()
        ' The dotted full name resolves to the form whose Name is its last segment.
        Dim form As XmlElement = Site.Xml(_Site.Call("GetFormSwf", "projectName", "Employees", "formName", "Customers.Customer.Contact"))
        Assert.Equal("Contact", form.GetAttribute("Name"))
        Assert.Equal("true", form.GetAttribute("PreserveFormatting"))
        Assert.Equal("can't find Project ""X""", _Site.Call("GetFormSwf", "projectName", "X", "formName", "About"))
        Assert.Equal("can't find Form ""A""", _Site.Call("GetFormSwf", "projectName", "Employees", "formName", "A"))
    End Sub
End Class
