Imports Xunit
Imports SydaRa.Forms.Controls

Public Class FormsTests

    Private Shared Sub ClickColumn(ByVal LV As ListView, ByVal Column As Integer)
        GetType(System.Windows.Forms.ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(LV, New Object() {New ColumnClickEventArgs(Column)})
    End Sub

    Private Shared Function Column(ByVal LV As ListView, ByVal Index As Integer) As String()
        Return LV.Items.Cast(Of ListViewItem).Select(Function(I) I.SubItems(Index).Text).ToArray
    End Function

    <Fact>
    Public Sub ListViewColumnClicksSortEachColumnTypeBothWays()
        Dim LV As New ListView With {.View = View.Details}
        LV.CreateControl()
        LV.Columns.Add("Name") : LV.Columns.Add("When") : LV.Columns.Add("Size")
        LV.ColumnTypes(1) = ListView.ColumnType.DateValue
        LV.ColumnTypes(2) = ListView.ColumnType.NumberValue
        LV.Items.Add(New ListViewItem(New String() {"b", "2024-01-10", "9"}))
        LV.Items.Add(New ListViewItem(New String() {"c", "2023-12-31", "10"}))
        LV.Items.Add(New ListViewItem(New String() {"a", "2024-02-01", "100"}))

        ClickColumn(LV, 0)
        Assert.Equal(New String() {"a", "b", "c"}, Column(LV, 0))
        ClickColumn(LV, 0)
        Assert.Equal(New String() {"c", "b", "a"}, Column(LV, 0))
        ClickColumn(LV, 1)
        Assert.Equal(New String() {"2023-12-31", "2024-01-10", "2024-02-01"}, Column(LV, 1))
        ClickColumn(LV, 2)
        Assert.Equal(New String() {"9", "10", "100"}, Column(LV, 2))
        ClickColumn(LV, 2)
        Assert.Equal(New String() {"100", "10", "9"}, Column(LV, 2))
    End Sub

End Class
