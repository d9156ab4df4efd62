/*
 * Tests of a form project loaded from the Projects folder beside the test binaries. They cover
 * looking up forms by short or dotted full name, sorting groups and forms with their Next links,
 * and serialising a form with employee data into the XML the web loader receives, both whole and
 * as values only.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;
using jalmenia.net.FormDatabase;
using jalmenia.net.Sample;
using Xunit;

namespace jalmenia.net.Tests
{
    public class FormDatabaseTests
    {
        static readonly string Folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Projects");

        static XmlElement Parse(string xml)
        {
            XmlDocument document = new XmlDocument();
            document.LoadXml(xml);
            return document.DocumentElement;
        }

        [Fact]
        public void FindsFormsByNameAndFullNameAtAnyDepth()
        {
            IProject project = Project.Load(Folder, "Employees");
            // GetForm accepts a form's own name or its dotted path through groups; About has no
            // group prefix in its full name.
            Assert.Equal("Employees.EmployeeD", project.GetForm("EmployeeD").FullName);
            Assert.Equal(554, project.GetForm("Employees.Employee").Size.Width);
            Assert.Equal("Contact", project.GetForm("Customers.Customer.Contact").Name);
            Assert.Equal("About", project.GetForm("About").FullName);
            Assert.False(project.GetForm("Archive").WebLoaderEnabled);
            Assert.Null(project.GetForm("Nothing"));
            Assert.Null(Project.Load(Folder, "Unknown"));
            // Unknown names give null, and so does a name that leads out of the folder with "..".
            Assert.Null(Project.Load(Folder, "../Projects/Employees"));
        }

        [Fact]
        public void SortOrdersByNameAndRelinksNext()
        {
            IProject project = Project.Load(Folder, "Employees");
            Assert.Equal("Employees", project.Groups.First.Name);
            // Before sorting, Employees is first. After Sort, Customers leads, Next follows the
            // new order, and the last Next is null.
            project.Groups.Sort();
            IGroup group = project.Groups.First;
            Assert.Equal("Customers", group.Name);
            Assert.Equal("Employees", group.Next.Name);
            Assert.Null(group.Next.Next);
            // The forms of the first group are sorted by name too.
            group.Forms.Sort();
            Assert.Equal("Archive", group.Forms.First.Name);
            Assert.Equal("Customer", group.Forms.First.Next.Name);
            // A new group has no forms.
            Assert.Null(new Group().Forms.First);
        }

        [Fact]
        public void SerializesTheFormWithItsEventItemsAndBoundValues()
        {
            SampleData data = new SampleData();
            data.ReadEmployees(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Employees.XML"));
            Employee employee = data.GetEmployee(1);
            employee.Language = "German";
            IForm form = Project.Load(Folder, "Employees").GetForm("EmployeeD");
            form.PreserveFormatting = false;
            form.DataUniqueID = "1";
            // The item containing <, & and > checks that list items are escaped in the XML and
            // read back unchanged.
            form.SetComponentValue("lstEmployees", "Items", new ArrayList(new[] { "Ann Lee", "Ben <&> Ortiz" }));
            form.WebLoaderEvent.WsdlUrl = "http://127.0.0.1/FormServer.asmx";
            form.WebLoaderEvent.Operation = "GetEmployee";
            form.WebLoaderEvent.AddParameter(WebLoaderParameterType.Constant);
            // Parameters keep the order they were added in, so the second one has type Component.
            form.WebLoaderEvent.AddParameter(WebLoaderParameterType.Component);

            XmlElement swf = Parse(form.SerializeToSwfXml(employee));
            Assert.Equal("false", swf.GetAttribute("PreserveFormatting"));
            Assert.Equal("1", swf.GetAttribute("DataUniqueID"));
            Assert.Equal("GetEmployee", swf.SelectSingleNode("WebLoaderEvent/@Operation").Value);
            Assert.Equal("Component", swf.SelectSingleNode("WebLoaderEvent/Parameter[2]/@Type").Value);
            Assert.Equal("Ben <&> Ortiz", swf.SelectSingleNode("Component[@Name='lstEmployees']/Item[2]").InnerText);
            Assert.Equal("Ann", swf.SelectSingleNode("Component[@Name='txtFirstName']/@Value").Value);
            // The hire date is written as yyyy-MM-dd.
            Assert.Equal("1992-05-01", swf.SelectSingleNode("Component[@Name='txtHireDate']/@Value").Value);
            Assert.Equal("German", swf.SelectSingleNode("Component[@Name='cboLanguage']/@Value").Value);
            Assert.Equal("Vorname", swf.SelectSingleNode("Component[@Name='lblFirstName']/@Text").Value);
            // Without a data object, no component gets a Value.
            Assert.Null(Parse(form.SerializeToSwfXml(null)).SelectSingleNode("Component/@Value"));

            XmlElement values = Parse(form.SerializeDataSourceToSwfXml(employee));
            Assert.Equal("1", values.GetAttribute("DataUniqueID"));
            Assert.Equal("Lee", values.SelectSingleNode("Component[@Name='txtLastName']/@Value").Value);
            // The values-only form leaves out labels such as lblFirstName.
            Assert.Null(values.SelectSingleNode("Component[@Name='lblFirstName']"));
        }
    }
}
