''' <summary>
''' Contract a list control uses to get its rows, displayed column and value column.
''' </summary>
Public Interface ListControlDataProvider
    Function GetTableSource() As DataTable
    Function GetDisplayMember() As String
    Function GetValueMember() As String
End Interface
