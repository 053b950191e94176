''' <summary>
''' The data types of a property row (PropertySpec.Datatype), as the search panels name them:
''' 4 is a list picked from the master table, 1 to 3 are typed values (the numbering of
''' TalvaBex.FComponentSelect, which builds the same panels).
''' </summary>
Friend Enum PropDataType
    Text = 1
    Number = 2
    MultilineText = 3
    List = 4
End Enum

Friend Enum PropSpecDataType
    [String] = 1
    [Integer] = 2
    [Double] = 3
    [Option] = 4
End Enum
