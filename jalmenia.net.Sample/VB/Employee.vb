' Holds one employee record read from an XML element's attributes, plus an optional photo decoded
' from Base64 text. The private constructor makes EmployeeFromXmlNode the only way to build an
' instance from outside. That method fills the backing fields directly, so read-only values such
' as EmployeeID and Image come only from the XML. Callers then read or edit the text and date
' properties, and call Dispose when done so the decoded Image is released.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Public Class Employee
    ''' <summary>
    ''' Set by the first disposing call, so the Image is disposed at most once however many times
    ''' Dispose runs.
    ''' </summary>
    Private _Disposing As Boolean
    Public Overridable Overloads Sub Dispose()
        ' Always passes True, so this public call is what releases the Image; Dispose(False)
        ' leaves everything untouched.
        Me.Dispose(True)
    End Sub
    ''' <summary>
    ''' Records that disposal has happened and releases the Image; later calls do nothing more.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not _Disposing Then
            _Disposing = True
            ' An employee whose XML had no Photo attribute, or whose photo failed to decode, has
            ' no Image to release.
            If Not (_Image Is Nothing) Then
                _Image.Dispose()
            End If
        End If
    End Sub

#Region " Properties "
    ''' <summary>
    ''' EmployeeFromXmlNode assigns these fields straight from XML. Any attribute missing from the
    ''' element leaves its field at the default: 0, Nothing, or DateTime.MinValue for the dates.
    ''' </summary>
    Private _EmployeeID As Integer
    ''' <summary>
    ''' No XML attribute maps to this field, so it stays Nothing until the Language property is set.
    ''' </summary>
    Private _Language As String
    Private _LastName As String
    Private _FirstName As String
    Private _Title As String
    Private _TitleOfCourtesy As String
    Private _Address As String
    Private _City As String
    Private _Region As String
    Private _PostalCode As String
    Private _Country As String
    Private _HomePhone As String
    Private _Extension As String
    Private _Notes As String
    Private _ReportsTo As String
    Private _PhotoPath As String
    Private _BirthDate As DateTime
    Private _HireDate As DateTime
    Private _Image As Image

    Public ReadOnly Property EmployeeID() As Integer
        Get
            Return _EmployeeID
        End Get
    End Property

    Public ReadOnly Property FullName() As String
        Get
            ' If a part is Nothing, Format puts an empty string in its slot; e.g. FirstName "Ann"
            ' with no LastName yields "Ann " with a trailing space.
            Return String.Format("{0} {1}", _FirstName, _LastName)
        End Get
    End Property

    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(ByVal Value As String)
            _Language = Value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal Value As String)
            _LastName = Value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal Value As String)
            _FirstName = Value
        End Set
    End Property


    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property

    Public Property TitleOfCourtesy() As String
        Get
            Return _TitleOfCourtesy
        End Get
        Set(ByVal Value As String)
            _TitleOfCourtesy = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Return _Address
        End Get
        Set(ByVal Value As String)
            _Address = Value
        End Set
    End Property
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal Value As String)
            _City = Value
        End Set
    End Property
    Public Property Region() As String
        Get
            Return _Region
        End Get
        Set(ByVal Value As String)
            _Region = Value
        End Set
    End Property
    Public Property PostalCode() As String
        Get
            Return _PostalCode
        End Get
        Set(ByVal Value As String)
            _PostalCode = Value
        End Set
    End Property
    Public Property Country() As String
        Get
            Return _Country
        End Get
        Set(ByVal Value As String)
            _Country = Value
        End Set
    End Property

    Public Property HomePhone() As String
        Get
            Return _HomePhone
        End Get
        Set(ByVal Value As String)
            _HomePhone = Value
        End Set
    End Property
    Public Property Extension() As String
        Get
            Return _Extension
        End Get
        Set(ByVal Value As String)
            _Extension = Value
        End Set
    End Property
    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal Value As String)
            _Notes = Value
        End Set
    End Property

    Public Property ReportsTo() As String
        Get
            Return _ReportsTo
        End Get
        Set(ByVal Value As String)
            _ReportsTo = Value
        End Set
    End Property
    Public Property PhotoPath() As String
        Get
            Return _PhotoPath
        End Get
        Set(ByVal Value As String)
            _PhotoPath = Value
        End Set
    End Property

    Public Property BirthDate() As DateTime
        Get
            Return _BirthDate
        End Get
        Set(ByVal Value As DateTime)
            _BirthDate = Value
        End Set
    End Property

    Public Property HireDate() As DateTime
        Get
            Return _HireDate
        End Get
        Set(ByVal Value As DateTime)
            _HireDate = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter: the picture comes only from the Photo attribute, and this instance's
    ''' Dispose releases it.
    ''' </summary>
    Public ReadOnly Property Image() As Image
        Get
            Return _Image
        End Get
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Private so that instances are only built through EmployeeFromXmlNode.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function EmployeeFromXmlNode(ByVal xmlNode As XmlNode) As Employee
        ' A Nothing node yields Nothing rather than an empty employee, and
        ' SampleData.ReadEmployees checks for that.
        If Not xmlNode Is Nothing Then
            Dim dateConv As New DateTimeConverter
            Dim employee As New Employee
            ' Attributes are matched by name in document order, and any name not listed below is
            ' ignored.
            For i As Integer = 0 To xmlNode.Attributes.Count - 1
                Dim xmlAttrib As XmlAttribute = xmlNode.Attributes(i)
                Select Case xmlAttrib.Name
                    Case "EmployeeID"
                        ' Integer.Parse throws on non-numeric or out-of-range text; nothing here
                        ' catches it, so the exception leaves this method and no Employee is
                        ' returned.
                        employee._EmployeeID = Integer.Parse(xmlAttrib.Value)

                    Case "LastName"
                        employee._LastName = xmlAttrib.Value
                    Case "FirstName"
                        employee._FirstName = xmlAttrib.Value
                    Case "Title"
                        employee._Title = xmlAttrib.Value
                    Case "TitleOfCourtesy"
                        employee._TitleOfCourtesy = xmlAttrib.Value
                    Case "BirthDate"
                        ' The converter parses with the invariant culture, so an ISO-style date
                        ' reads the same under any regional settings; CDate then converts the
                        ' returned object to a Date.
                        employee._BirthDate = CDate(dateConv.ConvertFromInvariantString(xmlAttrib.Value))
                    Case "HireDate"
                        employee._HireDate = CDate(dateConv.ConvertFromInvariantString(xmlAttrib.Value))
                    Case "Address"
                        employee._Address = xmlAttrib.Value
                    Case "City"
                        employee._City = xmlAttrib.Value
                    Case "Region"
                        employee._Region = xmlAttrib.Value
                    Case "PostalCode"
                        employee._PostalCode = xmlAttrib.Value
                    Case "Country"
                        employee._Country = xmlAttrib.Value
                    Case "HomePhone"
                        employee._HomePhone = xmlAttrib.Value
                    Case "Extension"
                        employee._Extension = xmlAttrib.Value
                    Case "Notes"
                        employee._Notes = xmlAttrib.Value
                    Case "ReportsTo"
                        employee._ReportsTo = xmlAttrib.Value
                    Case "PhotoPath"
                        employee._PhotoPath = xmlAttrib.Value
                    Case "Photo"
                        ' Bad Base64 or unreadable image data is swallowed, leaving Image as
                        ' Nothing while the rest of the record still loads.
                        Try
                            ' The attribute holds the image bytes as Base64; the decoded bytes are
                            ' wrapped in a stream for Image.FromStream.
                            Dim photoStream As New MemoryStream(Convert.FromBase64String(xmlAttrib.Value))
                            employee._Image = System.Drawing.Image.FromStream(photoStream)
                        Catch
                        End Try
                End Select
            Next
            Return employee
        End If
        Return Nothing
    End Function
#End Region
End Class
