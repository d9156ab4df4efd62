' Loads employees from an XML file into a Hashtable and looks them up by ID. ReadEmployees must
' run before GetEmployee finds anything. Each Employee is stored under the string form of its
' EmployeeID, and GetEmployee converts the requested number the same way, so ID 5 is kept and
' found under "5".
Imports System
Imports System.ComponentModel
Imports System.Xml

Public Class SampleData
    Private _Disposing As Boolean
    Private _Employees As New Hashtable

    Public ReadOnly Property Employees() As Hashtable
        Get
            Return _Employees
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Overridable Overloads Sub Dispose()
        Me.Dispose(True)
    End Sub

    Public Function GetEmployee(ByVal employeeID As Integer) As Employee
        If Not _Employees Is Nothing Then
            ' For an absent key the Hashtable returns Nothing, which CType passes on as Nothing.
            Return CType(_Employees(employeeID.ToString), Employee)
        End If
        Return Nothing
    End Function

    Public Sub ReadEmployees(ByVal xmlFileName As String)
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(xmlFileName)
            ' Selects every Employee element at any depth in the file.
            Dim xmlNodes As XmlNodeList = xmlDoc.SelectNodes("//Employee")
            Dim xmlNode As XmlNode
            Dim emp As Employee
            For i As Integer = 0 To xmlNodes.Count - 1
                xmlNode = xmlNodes(i)
                emp = Employee.EmployeeFromXmlNode(xmlNode)
                If Not emp Is Nothing Then
                    ' Hashtable.Add throws on a repeated ID. The catch below then ends the loop,
                    ' keeping the employees added so far and skipping the rest; load or parse
                    ' errors end it the same way.
                    _Employees.Add(emp.EmployeeID.ToString, emp)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only records the disposal once; nothing else is released here.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not _Disposing Then
            _Disposing = True
        End If
    End Sub

End Class
