' Describes the powerDOCUMENTS licence and accepts only versions starting with "v1." or "v2.". It
' then sets a five-part key type, the powerDOC licence type, five configuration items and a 30-day
' temporary duration.
Imports Microsoft.VisualBasic
Imports klvLic

Public Class klvLicInfo_pDOC_v1
  Inherits klvLicInfo


  Public Sub New(ByVal _productName As String, ByVal _productVersion As String)
    MyBase.New(_productName, _productVersion, "powerDOCUMENTS", "^v[12]\.")

    myKeyType = keyTypes.kt5parts5bytes5bits
    myLicType = licTypes.ltPowerDoc_v1

    ' The table must exist before the addCfgItem calls, which receive it as their last argument.
    myConfTab = New Hashtable
    klvLicMgr.addCfgItem("h1", 80, 8, klvLicMgr.licCfgItem.itemType.itpNameHash, myConfTab)
    klvLicMgr.addCfgItem("h2", 64, 16, klvLicMgr.licCfgItem.itemType.itpKeyHash, myConfTab)
    klvLicMgr.addCfgItem("h3", 32, 12, klvLicMgr.licCfgItem.itemType.itpLicType, myConfTab)
    klvLicMgr.addCfgItem("licDbSqlServer", 1, 1, klvLicMgr.licCfgItem.itemType.itpBoolean, myConfTab)
    klvLicMgr.addCfgItem("licUsrCnt", 48, 16, klvLicMgr.licCfgItem.itemType.itpNumeric, myConfTab)

    myTempDura = 30 '30 Tage ausreichend zum testen!
    myTempAppKey = "<TEMP_APP_KEY>"

  End Sub

End Class
