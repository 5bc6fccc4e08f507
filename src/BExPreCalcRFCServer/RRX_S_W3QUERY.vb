Imports SAP.Connector
Imports System.Xml.Serialization
Imports System.Xml.Schema

Namespace BExPreCalcRFCServer
''' <summary>
''' Definition of the structure "RRX_S_W3QUERY".
''' </summary>
'''<remarks>
''' Cache: <c>True</c><br/>
''' AbapName: <c>RRX_S_W3QUERY</c><br/>
''' PackageSize: <c>280</c><br/>
''' PackageSize2: <c>560</c><br/>
''' RangeTable: <c>False</c><br/>
''' </remarks>
<Serializable(), _
  RfcStructureAttribute(AbapName:="RRX_S_W3QUERY", Length:=280, Length2:=560)> _
Public Class RRX_S_W3QUERY
    Inherits SAPStructure

    ' Attribute Types
    Private _NAME As System.String
    Private _VALUE As System.String

    ''' <summary>
    ''' Creates a structure of the type "RRX_S_W3QUERY".
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Name of Query parameter
    ''' </summary>
    '''<remarks>
    ''' RfcType: <c>CHAR</c><br/>
    ''' AbapName: <c>NAME</c><br/>
    ''' Description: <c>Name of Query parameter</c><br/>
    ''' EndPosition: <c>30</c><br/>
    ''' Length: <c>30</c><br/>
    ''' Decimals: <c>0</c><br/>
    ''' EndPosition2: <c>60</c><br/>
    ''' Length2: <c>60</c><br/>
    ''' Decimals2: <c>0</c><br/>
    ''' DataType: <c>String</c><br/>
    ''' Offset: <c>0</c><br/>
    ''' Offset2: <c>0</c><br/>
    ''' </remarks>
    <XmlElement(ElementName:="NAME", Form:=XmlSchemaForm.Unqualified), _
      RfcFieldAttribute(AbapName:="NAME", RfcType:=RFCTYPE.RFCTYPE_CHAR, _
        Length:=30, Length2:=60, Offset:=0, Offset2:=0)> _
    Public Property NAME() As System.String
        Get
            Return _NAME
        End Get
        Set(ByVal Value As System.String)
            _NAME = value
        End Set
    End Property

    ''' <summary>
    ''' Value of query parameter
    ''' </summary>
    '''<remarks>
    ''' RfcType: <c>CHAR</c><br/>
    ''' AbapName: <c>VALUE</c><br/>
    ''' Description: <c>Value of query parameter</c><br/>
    ''' EndPosition: <c>250</c><br/>
    ''' Length: <c>250</c><br/>
    ''' Decimals: <c>0</c><br/>
    ''' EndPosition2: <c>500</c><br/>
    ''' Length2: <c>500</c><br/>
    ''' Decimals2: <c>0</c><br/>
    ''' DataType: <c>String</c><br/>
    ''' Offset: <c>30</c><br/>
    ''' Offset2: <c>60</c><br/>
    ''' </remarks>
    <RfcFieldAttribute(AbapName:="VALUE", RfcType:=RFCTYPE.RFCTYPE_CHAR,  _
        Length:=250, Length2:=500, Offset:=30, Offset2:=60), _
XmlElement(ElementName:="VALUE", Form:=XmlSchemaForm.Unqualified)> _
    Public Property VALUE() As System.String
        Get
            Return _VALUE
        End Get
        Set(ByVal Value As System.String)
            _VALUE = value
        End Set
    End Property
End Class
End Namespace
