' Maps the RRX_VAR record: a variable name and type, an include/exclude sign, a comparison option,
' low and high values in several widths, text values each paired with an integer length, and some
' flag and message fields. Every property is a plain getter and setter over a private field. The
' RfcField attributes fix where each field sits in a fixed-width record, in two layouts; character
' fields take twice the bytes in the second. The XmlElement attributes give each property an
' unqualified element of the same name for XML serialization.
Imports SAP.Connector
Imports SAP.Connector.RfcStructureAttribute
Imports SAP.Connector.RfcFieldAttribute
Imports SAP.Connector.RFCTYPE
Imports System.Xml.Serialization
Imports System.Xml.Schema
Namespace com.sap.bi.et.precalculation
''' <summary>
''' Structure to store variants
''' </summary>
<RfcStructureAttribute(AbapName:="RRX_VAR", Length:=648, Length2:=1276), [Serializable]> _
Public Class RRX_VAR
  Inherits SAPStructure

  ''' <summary>
  '''variable (name)
  ''' </summary>
  Private _VNAM As String
  ''' <summary>
  ''' Each character field's second-layout length is twice its first, here 30 and 60, so
  ''' second-layout offsets grow about twice as fast, while the integer fields stay four bytes in
  ''' both.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="VNAM", RfcType:=RFCTYPE_CHAR, Length:=30, Length2:=60, Offset:=0, Offset2:=0), XmlElement(ElementName:="VNAM", Form:=XmlSchemaForm.Unqualified)> _
  Public Property VNAM() As String
    Get
      ' The getters return the stored field unchanged; a property that was never set reads as
      ' Nothing for the strings and 0 for the integer lengths.
      Return _VNAM
    End Get
    Set(ByVal Value As String)
      _VNAM = Value
    End Set
  End Property

  ''' <summary>
  '''Variable Type: Value, Interval, Selection Option....
  ''' </summary>
  Private _VARTYP As String
  ''' <summary>
  ''' VARTYP is a numeric-character field, so it travels as a digit string and is held as a String,
  ''' not a number.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="VARTYP", RfcType:=RFCTYPE_NUM, Length:=1, Length2:=2, Offset:=30, Offset2:=60), XmlElement(ElementName:="VARTYP", Form:=XmlSchemaForm.Unqualified)> _
  Public Property VARTYP() As String
    Get
      Return _VARTYP
    End Get
    Set(ByVal Value As String)
      _VARTYP = Value
    End Set
  End Property

  ''' <summary>
  '''Possible Entries Field
  ''' </summary>
  Private _VPARSEL As String
  <RfcFieldAttribute(AbapName:="VPARSEL", RfcType:=RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=31, Offset2:=62), XmlElement(ElementName:="VPARSEL", Form:=XmlSchemaForm.Unqualified)> _
  Public Property VPARSEL() As String
    Get
      Return _VPARSEL
    End Get
    Set(ByVal Value As String)
      _VPARSEL = Value
    End Set
  End Property

  ''' <summary>
  '''ID: I/E (include/exclude values)
  ''' </summary>
  Private _SIGN As String
  <RfcFieldAttribute(AbapName:="SIGN", RfcType:=RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=32, Offset2:=64), XmlElement(ElementName:="SIGN", Form:=XmlSchemaForm.Unqualified)> _
  Public Property SIGN() As String
    Get
      Return _SIGN
    End Get
    Set(ByVal Value As String)
      _SIGN = Value
    End Set
  End Property

  ''' <summary>
  '''ID: EQ/BT/CP/... (option)
  ''' </summary>
  Private _OPT As String
  ''' <summary>
  ''' OPT is two characters wide, so a two-letter option code fills it exactly; the second layout
  ''' gives it four bytes at 66.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="OPT", RfcType:=RFCTYPE_CHAR, Length:=2, Length2:=4, Offset:=33, Offset2:=66), XmlElement(ElementName:="OPT", Form:=XmlSchemaForm.Unqualified)> _
  Public Property OPT() As String
    Get
      Return _OPT
    End Get
    Set(ByVal Value As String)
      _OPT = Value
    End Set
  End Property

  ''' <summary>
  '''Value
  ''' </summary>
  Private _LOW As String
  ''' <summary>
  ''' LOW starts at 35 because OPT takes 33 and 34; the second layout doubles this to 70.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="LOW", RfcType:=RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=35, Offset2:=70), XmlElement(ElementName:="LOW", Form:=XmlSchemaForm.Unqualified)> _
  Public Property LOW() As String
    Get
      Return _LOW
    End Get
    Set(ByVal Value As String)
      _LOW = Value
    End Set
  End Property

  ''' <summary>
  '''Value
  ''' </summary>
  Private _LOW_EXT As String
  ''' <summary>
  ''' The low and high values come in 60- and 70-character forms laid end to end: LOW from 35 to 95,
  ''' LOW_EXT from 95 to 165, HIGH from 165 to 225 and HIGH_EXT from 225 to 295.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="LOW_EXT", RfcType:=RFCTYPE_CHAR, Length:=70, Length2:=140, Offset:=95, Offset2:=190), XmlElement(ElementName:="LOW_EXT", Form:=XmlSchemaForm.Unqualified)> _
  Public Property LOW_EXT() As String
    Get
      Return _LOW_EXT
    End Get
    Set(ByVal Value As String)
      _LOW_EXT = Value
    End Set
  End Property

  ''' <summary>
  '''Value (only for option BT/NB)
  ''' </summary>
  Private _HIGH As String
  <RfcFieldAttribute(AbapName:="HIGH", RfcType:=RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=165, Offset2:=330), XmlElement(ElementName:="HIGH", Form:=XmlSchemaForm.Unqualified)> _
  Public Property HIGH() As String
    Get
      Return _HIGH
    End Get
    Set(ByVal Value As String)
      _HIGH = Value
    End Set
  End Property

  ''' <summary>
  '''Value (only for option BT/NB)
  ''' </summary>
  Private _HIGH_EXT As String
  <RfcFieldAttribute(AbapName:="HIGH_EXT", RfcType:=RFCTYPE_CHAR, Length:=70, Length2:=140, Offset:=225, Offset2:=450), XmlElement(ElementName:="HIGH_EXT", Form:=XmlSchemaForm.Unqualified)> _
  Public Property HIGH_EXT() As String
    Get
      Return _HIGH_EXT
    End Get
    Set(ByVal Value As String)
      _HIGH_EXT = Value
    End Set
  End Property

  ''' <summary>
  '''Value (unicode 60 bytes)
  ''' </summary>
  Private _LOWTXT As String
  <RfcFieldAttribute(AbapName:="LOWTXT", RfcType:=RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=295, Offset2:=590), XmlElement(ElementName:="LOWTXT", Form:=XmlSchemaForm.Unqualified)> _
  Public Property LOWTXT() As String
    Get
      Return _LOWTXT
    End Get
    Set(ByVal Value As String)
      _LOWTXT = Value
    End Set
  End Property

  ''' <summary>
  '''Length of value for LOWTXT
  ''' </summary>
  Private _LOWTXT_LEN As Integer
  ''' <summary>
  ''' LOWTXT runs from 295 to 355, so this four-byte integer starts at 356, the next multiple of
  ''' four, leaving one byte unused. In the second layout LOWTXT ends at 710 and the integer sits at
  ''' 712.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="LOWTXT_LEN", RfcType:=RFCTYPE_INT, Length:=4, Length2:=4, Offset:=356, Offset2:=712), XmlElement(ElementName:="LOWTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
  Public Property LOWTXT_LEN() As Integer
    Get
      Return _LOWTXT_LEN
    End Get
    Set(ByVal Value As Integer)
      ' Setting a text property does not update its length field; the two are stored and sent
      ' independently.
      _LOWTXT_LEN = Value
    End Set
  End Property

  ''' <summary>
  '''Value (only for option BT/NB)(unicode 60 bytes)
  ''' </summary>
  Private _HIGHTXT As String
  ''' <summary>
  ''' With LOWTXT_LEN ending at 360, HIGHTXT runs from 360 to 420 and the next integer needs no
  ''' padding. The second layout starts HIGHTXT at 716, four bytes after 712.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="HIGHTXT", RfcType:=RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=360, Offset2:=716), XmlElement(ElementName:="HIGHTXT", Form:=XmlSchemaForm.Unqualified)> _
  Public Property HIGHTXT() As String
    Get
      Return _HIGHTXT
    End Get
    Set(ByVal Value As String)
      _HIGHTXT = Value
    End Set
  End Property

  ''' <summary>
  '''Length of value for HIGHTXT
  ''' </summary>
  Private _HIGHTXT_LEN As Integer
  <RfcFieldAttribute(AbapName:="HIGHTXT_LEN", RfcType:=RFCTYPE_INT, Length:=4, Length2:=4, Offset:=420, Offset2:=836), XmlElement(ElementName:="HIGHTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
  Public Property HIGHTXT_LEN() As Integer
    Get
      Return _HIGHTXT_LEN
    End Get
    Set(ByVal Value As Integer)
      _HIGHTXT_LEN = Value
    End Set
  End Property

  ''' <summary>
  '''Value of Hierarchy (for Hierarchy Variable) (unicode 60 bytes)
  ''' </summary>
  Private _HRYTXT As String
  ''' <summary>
  ''' Each text and its length alternate in 64-byte steps: HRYTXT at 424 with its length at 484,
  ''' then VTXT at 488 with its length at 548. In the second layout the steps are 124 bytes: 840,
  ''' 960, 964 and 1084.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="HRYTXT", RfcType:=RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=424, Offset2:=840), XmlElement(ElementName:="HRYTXT", Form:=XmlSchemaForm.Unqualified)> _
  Public Property HRYTXT() As String
    Get
      Return _HRYTXT
    End Get
    Set(ByVal Value As String)
      _HRYTXT = Value
    End Set
  End Property

  ''' <summary>
  '''Length of value for HRYTXT
  ''' </summary>
  Private _HRYTXT_LEN As Integer
  <RfcFieldAttribute(AbapName:="HRYTXT_LEN", RfcType:=RFCTYPE_INT, Length:=4, Length2:=4, Offset:=484, Offset2:=960), XmlElement(ElementName:="HRYTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
  Public Property HRYTXT_LEN() As Integer
    Get
      Return _HRYTXT_LEN
    End Get
    Set(ByVal Value As Integer)
      _HRYTXT_LEN = Value
    End Set
  End Property

  ''' <summary>
  '''Text of variables (only for variants with VPARSEL = 'X')(unicode 60 bytes)
  ''' </summary>
  Private _VTXT As String
  <RfcFieldAttribute(AbapName:="VTXT", RfcType:=RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=488, Offset2:=964), XmlElement(ElementName:="VTXT", Form:=XmlSchemaForm.Unqualified)> _
  Public Property VTXT() As String
    Get
      Return _VTXT
    End Get
    Set(ByVal Value As String)
      _VTXT = Value
    End Set
  End Property

  ''' <summary>
  '''Length of value for VTXT
  ''' </summary>
  Private _VTXT_LEN As Integer
  <RfcFieldAttribute(AbapName:="VTXT_LEN", RfcType:=RFCTYPE_INT, Length:=4, Length2:=4, Offset:=548, Offset2:=1084), XmlElement(ElementName:="VTXT_LEN", Form:=XmlSchemaForm.Unqualified)> _
  Public Property VTXT_LEN() As Integer
    Get
      Return _VTXT_LEN
    End Get
    Set(ByVal Value As Integer)
      _VTXT_LEN = Value
    End Set
  End Property

  ''' <summary>
  '''HELP_AVAIL
  ''' </summary>
  Private _HELP_AVAIL As String
  ''' <summary>
  ''' The character fields after the last integer are packed with no padding: HELP_AVAIL at 552,
  ''' MSG_NR from 553 to 556, IOBJNM from 556 to 586 and LOW_CMP from 586 to 646.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="HELP_AVAIL", RfcType:=RFCTYPE_CHAR, Length:=1, Length2:=2, Offset:=552, Offset2:=1088), XmlElement(ElementName:="HELP_AVAIL", Form:=XmlSchemaForm.Unqualified)> _
  Public Property HELP_AVAIL() As String
    Get
      Return _HELP_AVAIL
    End Get
    Set(ByVal Value As String)
      _HELP_AVAIL = Value
    End Set
  End Property

  ''' <summary>
  '''Identification Number for Messages
  ''' </summary>
  Private _MSG_NR As String
  <RfcFieldAttribute(AbapName:="MSG_NR", RfcType:=RFCTYPE_CHAR, Length:=3, Length2:=6, Offset:=553, Offset2:=1090), XmlElement(ElementName:="MSG_NR", Form:=XmlSchemaForm.Unqualified)> _
  Public Property MSG_NR() As String
    Get
      Return _MSG_NR
    End Get
    Set(ByVal Value As String)
      _MSG_NR = Value
    End Set
  End Property

  ''' <summary>
  '''Field (obsolete)
  ''' </summary>
  Private _IOBJNM As String
  ''' <summary>
  ''' Removing or resizing IOBJNM would move LOW_CMP, whose offsets 586 and 1156 are written into
  ''' its own attribute. Any change to the layout must update every later offset and both totals.
  ''' </summary>
  <RfcFieldAttribute(AbapName:="IOBJNM", RfcType:=RFCTYPE_CHAR, Length:=30, Length2:=60, Offset:=556, Offset2:=1096), XmlElement(ElementName:="IOBJNM", Form:=XmlSchemaForm.Unqualified)> _
  Public Property IOBJNM() As String
    Get
      Return _IOBJNM
    End Get
    Set(ByVal Value As String)
      _IOBJNM = Value
    End Set
  End Property

  ''' <summary>
  '''Value
  ''' </summary>
  Private _LOW_CMP As String
  <RfcFieldAttribute(AbapName:="LOW_CMP", RfcType:=RFCTYPE_CHAR, Length:=60, Length2:=120, Offset:=586, Offset2:=1156), XmlElement(ElementName:="LOW_CMP", Form:=XmlSchemaForm.Unqualified)> _
  Public Property LOW_CMP() As String
    Get
      Return _LOW_CMP
    End Get
    Set(ByVal Value As String)
      _LOW_CMP = Value
    End Set
  End Property


End Class
End Namespace
