''' <summary>
''' Numbers the fields of institution and info-server records from zero, for use as column
''' positions.
''' </summary>
Public Enum EInstitutionFields
    locationID = 0
    institutionID = 1
    directoryName = 2
    name = 3
    url = 4

End Enum
Public Enum EInfoServerFields
    id = 0
    url = 1
    
End Enum
