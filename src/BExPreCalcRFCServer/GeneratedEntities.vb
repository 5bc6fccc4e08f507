' Declares .NET classes that mirror ABAP structures and tables, so the SAP .NET Connector can
' marshal them over RFC and XmlSerializer can write them as XML. Each structure class derives from
' SAPStructure and keeps one private backing field per ABAP field. Each field is exposed through a
' property whose RfcFieldAttribute gives the ABAP name, RFC type, and a byte length and offset in
' two layouts. Length and Offset count one byte per character, while Length2 and Offset2 count
' two; INT, INT2 and BYTE fields keep the same size in both. The table classes derive from
' SAPTable and wrap the base List as a typed collection of one structure type. Each offset is the
' previous field's end plus alignment padding, so changing one field's length shifts every later
' offset and the structure length.
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports SAP.Connector

Namespace BExPreCalcRFCServer
#Region "Explicit Structures"

''' <summary>
''' Length 588 is the end of IOBJNM (556 + 30 = 586) rounded up to a multiple of 4. Length2 1156 is
''' 1096 + 60, which is already a multiple of 4, so that layout gets no tail padding.
''' </summary>
<Serializable(), RfcStructureAttribute(AbapName:="RRX_VAR", Length:=588, Length2:=1156)> Public Class RRX_VAR
    Inherits SAPStructure

    ''' <summary>
    ''' Backing fields start as Nothing, or 0 for the Integer ones. Setters store whatever they
    ''' receive, with no check against the declared CHAR lengths, so a string longer than the
    ''' attribute's Length is not cut here.
    ''' </summary>
    Private _VNAM As String
    Private _VARTYP As String
    Private _VPARSEL As String
    Private _SIGN As String
    Private _OPT As String
    Private _LOW As String
    Private _LOW_EXT As String
    Private _HIGH As String
    Private _HIGH_EXT As String
    Private _LOWTXT As String
    Private _LOWTXT_LEN As Integer
    Private _HIGHTXT As String
    Private _HIGHTXT_LEN As Integer
    Private _HRYTXT As String
    Private _HRYTXT_LEN As Integer
    Private _VTXT As String
    Private _VTXT_LEN As Integer
    Private _HELP_AVAIL As String
    Private _MSG_NR As String
    Private _IOBJNM As String

    ''' <summary>
    ''' VNAM opens the structure at offset 0 and takes 30 characters, which is 30 bytes in the first
    ''' layout and 60 in the second.
    ''' </summary>
    <XmlElement("VNAM", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="VNAM", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=30, Length2:=60, Offset:=0, Offset2:=0)> _
    Public Property VNAM() As String
        Get
            Return _VNAM
        End Get
        Set(ByVal Value As String)
            _VNAM = Value
        End Set
    End Property

    ''' <summary>
    ''' VARTYP is RFCTYPE_NUM but held as a String, because NUM carries its digits as characters;
    ''' its size therefore doubles like CHAR, from 1 to 2.
    ''' </summary>
    <XmlElement("VARTYP", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="VARTYP", RfcType:=RFCTYPE.RFCTYPE_NUM, Length:=1, Length2:=2, Offset:=30, Offset2:=60)> _
    Public Property VARTYP() As String
        Get
            Return _VARTYP
        End Get
        Set(ByVal Value As String)
            _VARTYP = Value
        End Set
    End Property

    <XmlElement("VPARSEL", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="VPARSEL", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=31, Offset2:=62)> _
    Public Property VPARSEL() As String
        Get
            Return _VPARSEL
        End Get
        Set(ByVal Value As String)
            _VPARSEL = Value
        End Set
    End Property

    <XmlElement("SIGN", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="SIGN", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=32, Offset2:=64)> _
    Public Property SIGN() As String
        Get
            Return _SIGN
        End Get
        Set(ByVal Value As String)
            _SIGN = Value
        End Set
    End Property

    ''' <summary>
    ''' OPT is two characters wide, so LOW starts at 33 + 2 = 35, or 66 + 4 = 70 in the two-byte
    ''' layout.
    ''' </summary>
    <XmlElement("OPT", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="OPT", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=2, Length2:=4, Offset:=33, Offset2:=66)> _
    Public Property OPT() As String
        Get
            Return _OPT
        End Get
        Set(ByVal Value As String)
            _OPT = Value
        End Set
    End Property

    ''' <summary>
    ''' LOW and HIGH take 60 characters each, and their _EXT companions take 70. HIGH therefore
    ''' starts at 35 + 60 + 70 = 165.
    ''' </summary>
    <XmlElement("LOW", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="LOW", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=35, Offset2:=70)> _
    Public Property LOW() As String
        Get
            Return _LOW
        End Get
        Set(ByVal Value As String)
            _LOW = Value
        End Set
    End Property

    <XmlElement("LOW_EXT", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="LOW_EXT", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=70, Length2:=140, Offset:=95, Offset2:=190)> _
    Public Property LOW_EXT() As String
        Get
            Return _LOW_EXT
        End Get
        Set(ByVal Value As String)
            _LOW_EXT = Value
        End Set
    End Property

    <XmlElement("HIGH", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="HIGH", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=165, Offset2:=330)> _
    Public Property HIGH() As String
        Get
            Return _HIGH
        End Get
        Set(ByVal Value As String)
            _HIGH = Value
        End Set
    End Property

    <XmlElement("HIGH_EXT", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="HIGH_EXT", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=70, Length2:=140, Offset:=225, Offset2:=450)> _
    Public Property HIGH_EXT() As String
        Get
            Return _HIGH_EXT
        End Get
        Set(ByVal Value As String)
            _HIGH_EXT = Value
        End Set
    End Property

    <XmlElement("LOWTXT", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="LOWTXT", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=295, Offset2:=590)> _
    Public Property LOWTXT() As String
        Get
            Return _LOWTXT
        End Get
        Set(ByVal Value As String)
            _LOWTXT = Value
        End Set
    End Property

    ''' <summary>
    ''' LOWTXT ends at 295 + 60 = 355, so this INT is pushed to 356 to sit on a 4-byte boundary. In
    ''' the second layout, 590 + 120 = 710 is likewise padded to 712. An INT is 4 bytes in both
    ''' layouts.
    ''' </summary>
    <XmlElement("LOWTXT_LEN", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="LOWTXT_LEN", RfcType:=RFCTYPE.RFCTYPE_INT, Length:=4, Length2:=4, Offset:=356, Offset2:=712)> _
    Public Property LOWTXT_LEN() As Integer
        Get
            Return _LOWTXT_LEN
        End Get
        Set(ByVal Value As Integer)
            _LOWTXT_LEN = Value
        End Set
    End Property

    ''' <summary>
    ''' HIGHTXT follows directly after the 4-byte LOWTXT_LEN: 356 + 4 = 360, and 712 + 4 = 716.
    ''' </summary>
    <XmlElement("HIGHTXT", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="HIGHTXT", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=360, Offset2:=716)> _
    Public Property HIGHTXT() As String
        Get
            Return _HIGHTXT
        End Get
        Set(ByVal Value As String)
            _HIGHTXT = Value
        End Set
    End Property

    ''' <summary>
    ''' HIGHTXT ends at 360 + 60 = 420 and 716 + 120 = 836. Both are already multiples of 4, so this
    ''' INT needs no padding, unlike LOWTXT_LEN.
    ''' </summary>
    <XmlElement("HIGHTXT_LEN", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="HIGHTXT_LEN", RfcType:=RFCTYPE.RFCTYPE_INT, Length:=4, Length2:=4, Offset:=420, Offset2:=836)> _
    Public Property HIGHTXT_LEN() As Integer
        Get
            Return _HIGHTXT_LEN
        End Get
        Set(ByVal Value As Integer)
            _HIGHTXT_LEN = Value
        End Set
    End Property

    <XmlElement("HRYTXT", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="HRYTXT", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=424, Offset2:=840)> _
    Public Property HRYTXT() As String
        Get
            Return _HRYTXT
        End Get
        Set(ByVal Value As String)
            _HRYTXT = Value
        End Set
    End Property

    <XmlElement("HRYTXT_LEN", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="HRYTXT_LEN", RfcType:=RFCTYPE.RFCTYPE_INT, Length:=4, Length2:=4, Offset:=484, Offset2:=960)> _
    Public Property HRYTXT_LEN() As Integer
        Get
            Return _HRYTXT_LEN
        End Get
        Set(ByVal Value As Integer)
            _HRYTXT_LEN = Value
        End Set
    End Property

    ''' <summary>
    ''' The same text-plus-length pattern repeats: HRYTXT_LEN ends at 488, and VTXT runs 60
    ''' characters to 548 or 1084, where VTXT_LEN starts.
    ''' </summary>
    <XmlElement("VTXT", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="VTXT", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=488, Offset2:=964)> _
    Public Property VTXT() As String
        Get
            Return _VTXT
        End Get
        Set(ByVal Value As String)
            _VTXT = Value
        End Set
    End Property

    <XmlElement("VTXT_LEN", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="VTXT_LEN", RfcType:=RFCTYPE.RFCTYPE_INT, Length:=4, Length2:=4, Offset:=548, Offset2:=1084)> _
    Public Property VTXT_LEN() As Integer
        Get
            Return _VTXT_LEN
        End Get
        Set(ByVal Value As Integer)
            _VTXT_LEN = Value
        End Set
    End Property

    ''' <summary>
    ''' HELP_AVAIL starts right after VTXT_LEN (548 + 4 = 552). From here on the fields are CHAR
    ''' with no alignment needs, so MSG_NR follows at 553 and IOBJNM at 556.
    ''' </summary>
    <XmlElement("HELP_AVAIL", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="HELP_AVAIL", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=552, Offset2:=1088)> _
    Public Property HELP_AVAIL() As String
        Get
            Return _HELP_AVAIL
        End Get
        Set(ByVal Value As String)
            _HELP_AVAIL = Value
        End Set
    End Property

    <XmlElement("MSG_NR", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="MSG_NR", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=3, Length2:=6, Offset:=553, Offset2:=1090)> _
    Public Property MSG_NR() As String
        Get
            Return _MSG_NR
        End Get
        Set(ByVal Value As String)
            _MSG_NR = Value
        End Set
    End Property

    ''' <summary>
    ''' IOBJNM is the last field. Its end at 586, or 1156 in the second layout, fixes the structure
    ''' length given on the class.
    ''' </summary>
    <XmlElement("IOBJNM", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="IOBJNM", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=30, Length2:=60, Offset:=556, Offset2:=1096)> _
    Public Property IOBJNM() As String
        Get
            Return _IOBJNM
        End Get
        Set(ByVal Value As String)
            _IOBJNM = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds a single 1024-character line; Length2 doubles it to 2048 bytes for the two-byte layout.
''' </summary>
<Serializable(), RfcStructureAttribute(AbapName:="RSBO_S_CHARLINE", Length:=1024, Length2:=2048)> Public Class RSBO_S_CHARLINE
    Inherits SAPStructure

    Private _LINE As String

    <XmlElement("LINE", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="LINE", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=1024, Length2:=2048, Offset:=0, Offset2:=0)> _
    Public Property LINE() As String
        Get
            Return _LINE
        End Get
        Set(ByVal Value As String)
            _LINE = Value
        End Set
    End Property
End Class

''' <summary>
''' Typed table whose rows are RSBO_S_CHARLINE. The same member set appears in RSR_PREC_T_VAR and
''' RSRWBSTORETable, each differing only in the row type.
''' </summary>
<Serializable()> Public Class RSBO_S_CHARLINETable
    Inherits SAPTable

    ''' <summary>
    ''' Reports the row type to the SAPTable base. It must name the same class that CreateNewRow
    ''' builds and that Item casts to.
    ''' </summary>
    Public Overrides Function GetElementType() As System.Type
        Return GetType(RSBO_S_CHARLINE)
    End Function

    ''' <summary>
    ''' Returns a new, empty row whose fields are all Nothing.
    ''' </summary>
    Public Overrides Function CreateNewRow() As Object
        Return New RSBO_S_CHARLINE
    End Function

    ''' <summary>
    ''' The getter casts the stored object with CType. A row of another type placed in the base List
    ''' makes this getter throw InvalidCastException.
    ''' </summary>
    Public Default Property Item(ByVal Index As Integer) As RSBO_S_CHARLINE
        Get
            Return CType(List(Index), RSBO_S_CHARLINE)
        End Get
        Set(ByVal Value As RSBO_S_CHARLINE)
            List(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the zero-based index at which the row was appended, as IList.Add reports it.
    ''' </summary>
    Public Function Add(ByVal Value As RSBO_S_CHARLINE) As Integer
        Return List.Add(Value)
    End Function

    ''' <summary>
    ''' Places the row at Index and moves the rows at and after that position up by one.
    ''' </summary>
    Public Sub Insert(ByVal Index As Integer, ByVal Value As RSBO_S_CHARLINE)
        List.Insert(Index, Value)
    End Sub

    ''' <summary>
    ''' IndexOf, Contains and Remove rely on the row's Equals. None of these structure classes
    ''' overrides it, so a separately built row with equal field values does not count as a match.
    ''' </summary>
    Public Function IndexOf(ByVal Value As RSBO_S_CHARLINE) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As RSBO_S_CHARLINE) As Boolean
        Return List.Contains(Value)
    End Function

    Public Sub Remove(ByVal Value As RSBO_S_CHARLINE)
        List.Remove(Value)
    End Sub

    ''' <summary>
    ''' Copies the rows into Array starting at position Index. The array must have room for every
    ''' row from that point on.
    ''' </summary>
    Public Sub CopyTo(ByVal Array() As RSBO_S_CHARLINE, ByVal Index As Integer)
        List.CopyTo(Array, Index)
    End Sub
End Class

''' <summary>
''' Holds a single one-character flag, stored as a String rather than a Boolean, so the caller
''' interprets its value.
''' </summary>
<Serializable(), RfcStructureAttribute(AbapName:="RSBOOL", Length:=1, Length2:=2)> Public Class RSBOOL
    Inherits SAPStructure

    Private _BOOL As String

    <XmlElement("BOOL", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="BOOL", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=0, Offset2:=0)> _
    Public Property BOOL() As String
        Get
            Return _BOOL
        End Get
        Set(ByVal Value As String)
            _BOOL = Value
        End Set
    End Property
End Class
''' <summary>
''' Typed table of RRX_VAR rows. It follows the same pattern as the other table classes despite
''' lacking the Table suffix.
''' </summary>
<Serializable()> Public Class RSR_PREC_T_VAR
    Inherits SAPTable

    Public Overrides Function GetElementType() As System.Type
        Return GetType(RRX_VAR)
    End Function

    Public Overrides Function CreateNewRow() As Object
        Return New RRX_VAR
    End Function

    Public Default Property Item(ByVal Index As Integer) As RRX_VAR
        Get
            Return CType(List(Index), RRX_VAR)
        End Get
        Set(ByVal Value As RRX_VAR)
            List(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As RRX_VAR) As Integer
        Return List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As RRX_VAR)
        List.Insert(Index, Value)
    End Sub

    Public Function IndexOf(ByVal Value As RRX_VAR) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As RRX_VAR) As Boolean
        Return List.Contains(Value)
    End Function

    Public Sub Remove(ByVal Value As RRX_VAR)
        List.Remove(Value)
    End Sub

    Public Sub CopyTo(ByVal Array() As RRX_VAR, ByVal Index As Integer)
        List.CopyTo(Array, Index)
    End Sub
End Class

''' <summary>
''' The 2-character NUM field is 2 bytes in the first layout and 4 in the second. The INT is placed
''' at offset 4 in both (2 is padded up to 4), so both layouts total 4 + 4 = 8.
''' </summary>
<Serializable(), RfcStructureAttribute(AbapName:="RSR_S_PREC_STATE", Length:=8, Length2:=8)> Public Class RSR_S_PREC_STATE
    Inherits SAPStructure

    Private _CURRENT_ACTIVITY As String
    Private _CURRENT_INSTANCES As Integer

    ''' <summary>
    ''' Held as a String even though its type is NUM, so leading zeros survive. It counts 2 digits.
    ''' </summary>
    <XmlElement("CURRENT_ACTIVITY", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="CURRENT_ACTIVITY", RfcType:=RFCTYPE.RFCTYPE_NUM, Length:=2, Length2:=4, Offset:=0, Offset2:=0)> _
    Public Property CURRENT_ACTIVITY() As String
        Get
            Return _CURRENT_ACTIVITY
        End Get
        Set(ByVal Value As String)
            _CURRENT_ACTIVITY = Value
        End Set
    End Property

    <XmlElement("CURRENT_INSTANCES", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="CURRENT_INSTANCES", RfcType:=RFCTYPE.RFCTYPE_INT, Length:=4, Length2:=4, Offset:=4, Offset2:=4)> _
    Public Property CURRENT_INSTANCES() As Integer
        Get
            Return _CURRENT_INSTANCES
        End Get
        Set(ByVal Value As Integer)
            _CURRENT_INSTANCES = Value
        End Set
    End Property
End Class

''' <summary>
''' Both lengths end with CLUSTD: 34 + 2886 = 2920, and 58 + 2886 = 2944. Only the character fields
''' before it differ between the two layouts.
''' </summary>
<Serializable(), RfcStructureAttribute(AbapName:="RSRWBSTORE", Length:=2920, Length2:=2944)> Public Class RSRWBSTORE
    Inherits SAPStructure

    Private _WORKBOOKID As String
    Private _OBJVERS As String
    Private _LINENUMBER As Integer
    ''' <summary>
    ''' CLUSTR is RFCTYPE_INT2, so it maps to Short and takes 2 bytes in both layouts.
    ''' </summary>
    Private _CLUSTR As Short
    ''' <summary>
    ''' CLUSTD is raw bytes, so its length does not double. The setter keeps the array reference it
    ''' is given rather than a copy.
    ''' </summary>
    Private _CLUSTD() As Byte

    <XmlElement("WORKBOOKID", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="WORKBOOKID", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=25, Length2:=50, Offset:=0, Offset2:=0)> _
    Public Property WORKBOOKID() As String
        Get
            Return _WORKBOOKID
        End Get
        Set(ByVal Value As String)
            _WORKBOOKID = Value
        End Set
    End Property

    <XmlElement("OBJVERS", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="OBJVERS", RfcType:=RFCTYPE.RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=25, Offset2:=50)> _
    Public Property OBJVERS() As String
        Get
            Return _OBJVERS
        End Get
        Set(ByVal Value As String)
            _OBJVERS = Value
        End Set
    End Property

    ''' <summary>
    ''' OBJVERS ends at 25 + 1 = 26, which is padded up to 28 for this INT. In the second layout, 50
    ''' + 2 = 52 is already aligned.
    ''' </summary>
    <XmlElement("LINENUMBER", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="LINENUMBER", RfcType:=RFCTYPE.RFCTYPE_INT, Length:=4, Length2:=4, Offset:=28, Offset2:=52)> _
    Public Property LINENUMBER() As Integer
        Get
            Return _LINENUMBER
        End Get
        Set(ByVal Value As Integer)
            _LINENUMBER = Value
        End Set
    End Property

    <XmlElement("CLUSTR", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="CLUSTR", RfcType:=RFCTYPE.RFCTYPE_INT2, Length:=2, Length2:=2, Offset:=32, Offset2:=56)> _
    Public Property CLUSTR() As Short
        Get
            Return _CLUSTR
        End Get
        Set(ByVal Value As Short)
            _CLUSTR = Value
        End Set
    End Property

    <XmlElement("CLUSTD", Form:=XmlSchemaForm.Unqualified), RfcFieldAttribute(AbapName:="CLUSTD", RfcType:=RFCTYPE.RFCTYPE_BYTE, Length:=2886, Length2:=2886, Offset:=34, Offset2:=58)> _
    Public Property CLUSTD() As Byte()
        Get
            Return _CLUSTD
        End Get
        Set(ByVal Value As Byte())
            _CLUSTD = Value
        End Set
    End Property
End Class

''' <summary>
''' Typed table of RSRWBSTORE rows. Each row carries one byte chunk in CLUSTD together with its
''' LINENUMBER and WORKBOOKID.
''' </summary>
<Serializable()> Public Class RSRWBSTORETable
    Inherits SAPTable

    Public Overrides Function GetElementType() As System.Type
        Return GetType(RSRWBSTORE)
    End Function

    Public Overrides Function CreateNewRow() As Object
        Return New RSRWBSTORE
    End Function

    Public Default Property Item(ByVal Index As Integer) As RSRWBSTORE
        Get
            Return CType(List(Index), RSRWBSTORE)
        End Get
        Set(ByVal Value As RSRWBSTORE)
            List(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As RSRWBSTORE) As Integer
        Return List.Add(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As RSRWBSTORE)
        List.Insert(Index, Value)
    End Sub

    Public Function IndexOf(ByVal Value As RSRWBSTORE) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Function Contains(ByVal Value As RSRWBSTORE) As Boolean
        Return List.Contains(Value)
    End Function

    Public Sub Remove(ByVal Value As RSRWBSTORE)
        List.Remove(Value)
    End Sub

    Public Sub CopyTo(ByVal Array() As RSRWBSTORE, ByVal Index As Integer)
        List.CopyTo(Array, Index)
    End Sub
End Class
#End Region

End Namespace
