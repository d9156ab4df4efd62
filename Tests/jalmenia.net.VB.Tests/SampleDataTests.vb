Imports jalmenia.net.Sample

Public Class SampleDataTests
    ''' <summary>
    ''' Reads data/Employees.XML under the test output folder into a fresh SampleData on each call.
    ''' </summary>
    Private Shared Function Load() As SampleData
        Dim data As New SampleData
        data.ReadEmployees(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "Employees.XML"))
        Return data
    End Function

    <Fact>
    Public Sub FindsAnEmployeeByIdWithItsFields()
        Dim employee As Employee = Load().GetEmployee(1)
        Assert.Equal("Ann Lee", employee.FullName)
        Assert.Equal("Seattle", employee.City)
        Assert.Equal(New DateTime(1948, 12, 8), employee.BirthDate)
        Assert.Equal(New DateTime(1992, 5, 1), employee.HireDate)
        Assert.Equal(1, employee.Image.Width)
        ' An unknown ID gives Nothing rather than an exception.
        Assert.Null(Load().GetEmployee(99))
    End Sub

    <Fact>
    Public Sub RepeatedIdEndsTheLoadAndBadPhotoLeavesImageEmpty()
        Dim data As SampleData = Load()
        ' Only three employees load, and ID 4 is absent. The test expects the repeated ID to stop
        ' the reading.
        Assert.Equal(3, data.Employees.Count)
        Assert.Equal("Cleo", data.GetEmployee(3).FirstName)
        Assert.Null(data.GetEmployee(4))
        ' Employee 2 has no image, yet its other fields still load.
        Assert.Null(data.GetEmployee(2).Image)
        Assert.Equal("Tacoma", data.GetEmployee(2).City)
    End Sub
End Class
