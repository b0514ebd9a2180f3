' Holds the identity and licence parameters of one product. The constructor accepts the product
' only when its name equals the expected name exactly and its version matches the expected regular
' expression; otherwise it throws. Derived classes call that constructor first. They then fill the
' protected key type, licence type, configuration table, temporary duration and temporary key. The
' read-only Friend properties return those values unchanged.
Imports Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports klvLic

Public Class klvLicInfo

  Private matchName As String = ""
  Private matchVer As String = ""
  Private actProdName As String = ""
  Private actProdVer As String = ""

  ''' <summary>
  ''' Both types default to their None member, so an instance whose derived class sets nothing
  ''' reports no key type and no licence type.
  ''' </summary>
  Protected myKeyType As keyTypes = keyTypes.ktNone
  Protected myLicType As licTypes = licTypes.ltNone
  ''' <summary>
  ''' Left as Nothing here, so config returns Nothing until a derived constructor creates the table.
  ''' </summary>
  Protected myConfTab As Hashtable
  Protected myTempAppKey As String = ""
  Protected myTempDura As Integer = 0

  Protected Friend Enum licTypes As Integer
    ltNone = 0             '# kein Produkt spezifiziert = unzulässig
    ltTester_v1 = 1        '# Produkt ist TestVersion   v1    (PunktZahl, PunktLetzte)
    ltTester_v2 = 2        '# Produkt ist TestVersion   v2    (v1 + Anz Starts)
    ltHelp_v1 = 3          '# Produkt ist Lizenzen      v1
    ltPowerDoc_v1 = 4      '# Produkt ist Lizenzen      v1
  End Enum

  Protected Friend Enum keyTypes As Integer
    ktNone = 0               '# = kein Schlüssel
    kt5parts5bytes5bits = 1  '# = Schlüssel für Produkt
    kt2parts2bytes2bits = 99 '# = interner Schlüssel
  End Enum

  Public Sub New(ByVal _productName As String, ByVal _productVersion As String, _
                  ByVal _matchName As String, ByVal _matchVer As String)

    'Prüfen auf übereinstimmende Namen
    actProdName = _productName
    actProdVer = _productVersion
    matchName = _matchName
    matchVer = _matchVer
    ' The name test is exact and case-sensitive, while matchVer is a pattern: version "v2.1"
    ' passes "^v[12]\.". Or evaluates both sides, so Regex.IsMatch always runs and throws on a
    ' Nothing version even when the name already failed.
    If Not (_productName = matchName) Or Not Regex.IsMatch(_productVersion, matchVer) Then
      Throw New Exception("unkown product/version")
    End If
  End Sub
  Friend ReadOnly Property actProductName() As String
    Get
      Return actProdName
    End Get
  End Property
  Friend ReadOnly Property masterProductName() As String
    Get
      Return matchName
    End Get
  End Property
  Friend ReadOnly Property actProductVersion() As String
    Get
      Return actProdVer
    End Get
  End Property

  Friend ReadOnly Property licType() As klvLicInfo.licTypes
    Get
      Return myLicType
    End Get
  End Property

  Friend ReadOnly Property keyType() As klvLicInfo.keyTypes
    Get
      Return myKeyType
    End Get
  End Property

  Friend ReadOnly Property config() As Hashtable
    Get
      Return myConfTab
    End Get
  End Property

  Friend ReadOnly Property tempDura() As Integer
    Get
      Return myTempDura
    End Get
  End Property

  Friend ReadOnly Property tempAppKey() As String
    Get
      Return myTempAppKey
    End Get
  End Property
End Class
