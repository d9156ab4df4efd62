/*
 * HTTP tests of the EmployeesCS web site against two servers: the site as it is in the repository
 * on port 8081, and a temporary copy without its employee data file on port 8084. xUnit creates
 * each fixture once for the class and disposes it afterwards, which stops its server. The tests
 * request the default page and call the GetFormSwf, GetValues and GetEmployee web methods. They
 * check the form XML with XPath and the plain-text replies by equality.
 */
using System;
using System.IO;
using System.Xml;
using Xunit;

namespace jalmenia.net.Tests
{
    public class EmployeesCSSite : Site
    {
        /// <summary>
        /// Port 8081 also appears, URL-encoded, in the WebLoader link the default-page test
        /// expects.
        /// </summary>
        public EmployeesCSSite() : base("jalmenia.net.Web.EmployeesCS/EmployeesCS", 8081) { }
    }

    /// <summary>The EmployeesCS web root copied without its sample data file.</summary>
    public class EmployeesCSSiteWithoutData : Site
    {
        /// <summary>
        /// A separate port lets both fixtures serve at the same time.
        /// </summary>
        public EmployeesCSSiteWithoutData() : base(Copy(), 8084) { }

        static string Copy()
        {
            // Each fixture gets a new temp folder, and both repository folders are copied under it
            // with their repository-relative paths, so their layout is kept.
            string top = Path.Combine(Path.GetTempPath(), "jalmenia.net.site." + Guid.NewGuid().ToString("N"));
            // Web.config's ProjectPath leads from the web root two folders up to the project file.
            foreach (string folder in new[] { "jalmenia.net.Web.EmployeesCS/EmployeesCS", "jalmenia.net.FormDatabase/Projects" })
            {
                string source = Path.Combine(RepositoryRoot, folder);
                foreach (string file in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
                {
                    // Substring strips the source folder and its separator, leaving the file's
                    // path relative to that folder.
                    string copy = Path.Combine(top, folder, file.Substring(source.Length + 1));
                    Directory.CreateDirectory(Path.GetDirectoryName(copy));
                    File.Copy(file, copy);
                }
            }
            // Only the sample data file is removed, so this site serves the same forms with no
            // employee data.
            File.Delete(Path.Combine(top, "jalmenia.net.Web.EmployeesCS/EmployeesCS/write/Employees.XML"));
            return Path.Combine(top, "jalmenia.net.Web.EmployeesCS/EmployeesCS");
        }
    }

    public class EmployeesCSSiteTests : IClassFixture<EmployeesCSSite>, IClassFixture<EmployeesCSSiteWithoutData>
    {
        private readonly Site _Site;
        private readonly Site _SiteWithoutData;

        public EmployeesCSSiteTests(EmployeesCSSite site, EmployeesCSSiteWithoutData siteWithoutData)
        {
            _Site = site;
            _SiteWithoutData = siteWithoutData;
        }

        [Fact]
        public void DefaultPageRendersTheWebLoaderForTheEmployeeForm()
        {
            string page = _Site.Get("Default.aspx");
            Assert.Contains("<object id='WebLoader'", page);
            Assert.Contains("width='554' height='360'", page);
            // The WSDL address is URL-encoded inside the query string, and the & separators are
            // written as &amp; in the HTML.
            Assert.Contains("WebLoader.swf?formWSDL=http%3A%2F%2F127.0.0.1%3A8081%2FFormServer.asmx&amp;formWSDLOperation=GetFormSwf&amp;formDatabaseName=Employees&amp;formName=Employee&amp;", page);
            Assert.Contains("<embed src='WebLoader.swf?formWSDL=", page);
        }

        [Fact]
        public void GetFormSwfGivesTheEmployeeFormsWithTheirLanguage()
        {
            XmlElement form = Site.Xml(_Site.Call("GetFormSwf", "projectName", "Employees", "formName", "Employee"));
            // The employee list holds four items.
            Assert.Equal(4, form.SelectNodes("Component[@Name='lstEmployees']/Item").Count);
            Assert.NotNull(form.SelectSingleNode("Component[@Name='lstEmployees']/Item[.='Luis Medina']"));
            Assert.Equal("Nora", form.SelectSingleNode("Component[@Name='txtFirstName']/@Value").Value);
            Assert.Equal("English", form.SelectSingleNode("Component[@Name='cboLanguage']/@Value").Value);
            Assert.Equal("GetEmployee", form.SelectSingleNode("WebLoaderEvent/@Operation").Value);
            XmlElement german = Site.Xml(_Site.Call("GetFormSwf", "projectName", "Employees", "formName", "EmployeeD"));
            Assert.Equal("German", german.SelectSingleNode("Component[@Name='cboLanguage']/@Value").Value);
            Assert.Equal("Vorname", german.SelectSingleNode("Component[@Name='lblFirstName']/@Text").Value);
            // Without the data file the form still carries its GetEmployee event, but no component
            // has a Value.
            XmlElement withoutData = Site.Xml(_SiteWithoutData.Call("GetFormSwf", "projectName", "Employees", "formName", "Employee"));
            Assert.Equal("GetEmployee", withoutData.SelectSingleNode("WebLoaderEvent/@Operation").Value);
            Assert.Null(withoutData.SelectSingleNode("Component/@Value"));
            XmlElement other = Site.Xml(_Site.Call("GetFormSwf", "projectName", "Employees", "formName", "Customer"));
            Assert.Equal("true", other.GetAttribute("PreserveFormatting"));
            // Unknown forms and projects return a message string instead of XML.
            Assert.Equal("can't find Form \"X\"", _Site.Call("GetFormSwf", "projectName", "Employees", "formName", "X"));
            Assert.Equal("can't find Project \"Y\"", _Site.Call("GetFormSwf", "projectName", "Y", "formName", "Employee"));
        }

        [Fact]
        public void GetValuesAnswersTheListTheLanguageAndAnythingElse()
        {
            // Choosing Luis Medina in the list returns employee 2's data, with DataUniqueID 2.
            XmlElement data = Site.Xml(_Site.Call("GetValues", "formDatabase", "Employees", "componentName", "lstEmployees",
                "value", "Luis Medina", "formName", "EmployeeE", "dataUniqueID", "1"));
            Assert.Equal("2", data.GetAttribute("DataUniqueID"));
            Assert.Equal("Madrid", data.SelectSingleNode("Component[@Name='txtCity']/@Value").Value);
            Assert.Equal("Spanish", data.SelectSingleNode("Component[@Name='cboLanguage']/@Value").Value);
            // Choosing German in the language box returns the German form EmployeeD, filled for
            // employee 3.
            XmlElement german = Site.Xml(_Site.Call("GetValues", "formDatabase", "Employees", "componentName", "cboLanguage",
                "value", "German", "formName", "Employee", "dataUniqueID", "3"));
            Assert.Equal("EmployeeD", german.GetAttribute("Name"));
            Assert.Equal("Grace", german.SelectSingleNode("Component[@Name='txtFirstName']/@Value").Value);
            // A change to any other component returns its name and value as two text lines.
            Assert.Equal("componentName = txtCity\nvalue = Bonn", _Site.Call("GetValues", "formDatabase", "Employees",
                "componentName", "txtCity", "value", "Bonn", "formName", "Employee", "dataUniqueID", "1"));
        }

        [Fact]
        public void GetEmployeeGivesTheDataOrSaysItIsNotFound()
        {
            XmlElement data = Site.Xml(_Site.Call("GetEmployee", "databaseName", "Employees", "formName", "EmployeeD", "dataUniqueID", "4"));
            Assert.Equal("Fischer", data.SelectSingleNode("Component[@Name='txtLastName']/@Value").Value);
            Assert.Equal("German", data.SelectSingleNode("Component[@Name='cboLanguage']/@Value").Value);
            // An unknown ID returns a sentence instead of XML.
            Assert.Equal("Employee with ID 99 could not be found",
                _Site.Call("GetEmployee", "databaseName", "Employees", "formName", "Employee", "dataUniqueID", "99"));
        }
    }
}
