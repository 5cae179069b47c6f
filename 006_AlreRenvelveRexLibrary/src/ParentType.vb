''' <summary>
''' The ParentTypeID of addresses, notes and the like: what kind of record owns them.
''' </summary>
Public Enum ParentType
    Organization = 1
    Contact = 2
    OrgRegion = 3
End Enum
