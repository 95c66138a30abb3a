' Declares two friend enums listing link and search actions, each with None as zero.
#Region " Link "
Friend Enum LinkActions
    None = 0
    Insert = 1
    Update = 2
    Remove = 3
End Enum
#End Region

#Region " Search "
Friend Enum SearchOptions
    None = 0
    FindNext = 1
    Replace = 2
    ReplaceAll = 3
End Enum
#End Region
