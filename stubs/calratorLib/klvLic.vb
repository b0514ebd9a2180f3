' Stand-in for the maker's licence manager, which cannot be had. Only the layout of a licence
' key is recorded; no key is made or read and no licence is granted (the framework's csLicence
' settings always keep their defaults).

Namespace Global.klvLic

    Public Class klvLicMgr

        ''' <summary>One field of a licence key's layout: its bit position, length and meaning.</summary>
        Public Class licCfgItem
            Public Enum itemType
                itpNameHash = 1
                itpKeyHash
                itpLicType
                itpBoolean
                itpNumeric
            End Enum

            Public ReadOnly Name As String
            Public ReadOnly Position As Integer
            Public ReadOnly Length As Integer
            Public ReadOnly Type As itemType

            Public Sub New(ByVal _name As String, ByVal _position As Integer, ByVal _length As Integer, ByVal _type As itemType)
                Name = _name
                Position = _position
                Length = _length
                Type = _type
            End Sub
        End Class

        ''' <summary>Records the field in the layout table under its name.</summary>
        Public Shared Sub addCfgItem(ByVal _name As String, ByVal _position As Integer, ByVal _length As Integer,
                                     ByVal _type As licCfgItem.itemType, ByVal _table As Hashtable)
            _table(_name) = New licCfgItem(_name, _position, _length, _type)
        End Sub

    End Class

End Namespace
