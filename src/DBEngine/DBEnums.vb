''' <summary>
''' Table categories of the schema. Results and Output both name the tables the optimisation writes.
''' </summary>
Public Enum eTableType
    Input
    [Static]
    Results
    Output = Results
End Enum

Public Enum eRowState
    Unchanged
    Added
    Modified
    Deleted
End Enum

''' <summary>
''' What happened to a row. The callers name the same three actions in several ways.
''' </summary>
Public Enum eRowAction
    Insert
    Inserted = Insert
    Add = Insert
    Added = Insert
    RowAdded = Insert
    Delete
    Deleted = Delete
    Remove = Delete
    RowDeleted = Delete
    RowRemoved = Delete
    Update
    Updated = Update
    Modify = Update
    Modified = Update
    CellModified = Update
    ItemChanged = Update
End Enum

''' <summary>
''' Column data types. gText is the text type, the one used for display names.
''' </summary>
Public Enum eDBType
    kdecimal
    kboolean
    kbyte
    kshort
    kinteger
    ksingle
    kdouble
    kstring
    kdatetime
    gText = kstring
End Enum
