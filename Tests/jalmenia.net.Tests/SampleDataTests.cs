/*
 * Reads data/Employees.XML from beside the test assembly into a SampleData and checks lookups by
 * id. The assertions pin down how the loader behaves: fields parsed into typed values, null for an
 * unknown id, a load that holds only three employees, and a record whose bad photo still keeps its
 * other fields.
 */
using System;
using System.IO;
using jalmenia.net.Sample;
using Xunit;

namespace jalmenia.net.Tests
{
    public class SampleDataTests
    {
        /// <summary>
        /// Each call reads the file again, so the tests share no loaded state.
        /// </summary>
        static SampleData Load()
        {
            SampleData data = new SampleData();
            data.ReadEmployees(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Employees.XML"));
            return data;
        }

        [Fact]
        public void FindsAnEmployeeByIdWithItsFields()
        {
            Employee employee = Load().GetEmployee(1);
            Assert.Equal("Ann Lee", employee.FullName);
            Assert.Equal("Seattle", employee.City);
            Assert.Equal(new DateTime(1948, 12, 8), employee.BirthDate);
            Assert.Equal("2", employee.ReportsTo);
            Assert.Equal(1, employee.Image.Width);
            // An id with no employee gives null rather than an exception.
            Assert.Null(Load().GetEmployee(99));
        }

        [Fact]
        public void RepeatedIdEndsTheLoadAndBadPhotoLeavesImageEmpty()
        {
            SampleData data = Load();
            // Three employees and no id 4 means the records after the repeated id are not loaded.
            Assert.Equal(3, data.Employees.Count);
            Assert.Equal("Cleo", data.GetEmployee(3).FirstName);
            Assert.Null(data.GetEmployee(4));
            // Only the image is dropped for employee 2; the next line checks that its other fields
            // were still read.
            Assert.Null(data.GetEmployee(2).Image);
            Assert.Equal("Tacoma", data.GetEmployee(2).City);
        }
    }
}
