''' <summary>
''' Holds the license record as seven string properties that Manager writes to XML and reads back
''' with XmlSerializer, under the root element clsLicProperty. XmlSerializer needs the empty public
''' constructor to rebuild the object. VerifyLic reads S2 as the stored license code and hashes
''' ProductName into the machine key. It uses D1 and D2 as dates, and their form depends on the kind
''' of license.
''' </summary>
<Serializable()> _
 <System.Xml.Serialization.XmlRoot("clsLicProperty")> _
Public Class LicProperty
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Each field starts as an empty string, so a property absent from the XML stays empty rather
    ''' than Nothing; VerifyLic's S2 = "" test depends on that to choose the demo path.
    ''' </summary>
    Dim _S1 As String = ""
    Dim _S2 As String = ""
    Dim _S3 As String = ""
    Dim _ProductName As String = ""
    ''' <summary>
    ''' VerifyLic sets D1 to "|" before a demo starts, to an end date 30 days ahead during a demo,
    ''' and expects letter-encoded digits in it for a temporary license; D2 holds the last date the
    ''' demo was run.
    ''' </summary>
    Dim _D1 As String = ""
    Dim _D2 As String = ""
    Dim _ServerAddr As String = ""

    Public Property S1() As String
        Get
            Return _S1
        End Get
        Set(ByVal Value As String)
            _S1 = Value
        End Set
    End Property

    Public Property S2() As String
        Get
            Return _S2
        End Get
        Set(ByVal Value As String)
            _S2 = Value
        End Set
    End Property

    Public Property S3() As String
        Get
            Return _S3
        End Get
        Set(ByVal Value As String)
            _S3 = Value
        End Set
    End Property

    Public Property ProductName() As String
        Get
            Return _ProductName
        End Get
        Set(ByVal Value As String)
            _ProductName = Value
        End Set
    End Property
    Public Property D1() As String
        Get
            Return _D1
        End Get
        Set(ByVal Value As String)
            _D1 = Value
        End Set
    End Property
    Public Property D2() As String
        Get
            Return _D2
        End Get
        Set(ByVal Value As String)
            _D2 = Value
        End Set
    End Property
    Public Property ServerAddr() As String
        Get
            Return _ServerAddr
        End Get
        Set(ByVal Value As String)
            _ServerAddr = Value
        End Set
    End Property

End Class
