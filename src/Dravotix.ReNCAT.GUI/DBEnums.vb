''' <summary>
''' Enumerations for row deletion behaviour, result view layout and form category.
''' </summary>
Public Enum RowDeletabilityType
  Deleteable
  NotDeletable
  DeleteWithDependencies
  End Enum

Public Enum eResultViewStyle
  BothChartAndGrid
  ChartOnly
  GridOnly
  End Enum
  Public Enum eFormCategory As Byte
  Input
  Result
  End Enum
