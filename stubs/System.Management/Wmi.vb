' A stand-in for Windows' WMI (System.Management), built in its place off Windows, where WMI cannot answer.
' It answers from a repository of instances: the XML file named by the environment variable WMI_REPOSITORY,
' whose root holds one element per instance, named by its WMI class, with its properties as attributes.
' With no repository, or no such instance, it throws, as WMI does when it cannot answer.
Public Class ManagementObjectSearcher
    Private ReadOnly QueryString As String

    Public Sub New(ByVal queryString As String)
        Me.QueryString = queryString
    End Sub

    ' SELECT * FROM Class, or SELECT * FROM Class WHERE Property=Value
    Public Function [Get]() As List(Of ManagementObject)
        Dim query = Regex.Match(QueryString, "^SELECT \* FROM (\w+)(?: WHERE (\w+)=(.*))?$", RegexOptions.IgnoreCase)
        If Not query.Success Then Throw New ArgumentException("Invalid query: " & QueryString)
        Return (From instance In ManagementObject.Instances(query.Groups(1).Value)
                Where Not query.Groups(2).Success OrElse CStr(instance.Attribute(query.Groups(2).Value)) = query.Groups(3).Value
                Select New ManagementObject(instance)).ToList()
    End Function
End Class

Public Class ManagementObject
    Private ReadOnly Instance As XElement

    Friend Sub New(ByVal instance As XElement)
        Me.Instance = instance
    End Sub

    ' Class="Key": the instance of that class that has a property of that value.
    Public Sub New(ByVal path As String)
        Dim parts = path.Split({"="c}, 2)
        Dim key = parts(1).Trim(""""c)
        Instance = Instances(parts(0)).First(Function(i) i.Attributes().Any(Function(a) a.Value = key))
    End Sub

    Friend Shared Function Instances(ByVal className As String) As IEnumerable(Of XElement)
        Return XDocument.Load(Environment.GetEnvironmentVariable("WMI_REPOSITORY")).Root.Elements(className)
    End Function

    Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
        Get
            Return CStr(Instance.Attribute(propertyName))
        End Get
    End Property
End Class
