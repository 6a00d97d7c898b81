Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Controls

Public Class ListView
    Inherits System.Windows.Forms.ListView

    Public Enum ColumnType
        StringValue
        DateValue
        NumberValue
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Both tables are keyed by column index. Values pass through CStr and Enum.Parse, so an enum
    ''' value, its name or its number is accepted.
    ''' </summary>
    Public ColumnSorts As New Hashtable
    Public ColumnTypes As New Hashtable

    Public CurrentSortColumn As Integer = 0

    Public ReadOnly Property CurrentSortOrder() As SortOrder
        Get
            If ColumnSorts.Item(CurrentSortColumn) Is Nothing Then
                Return SortOrder.None
            Else
                Return SortOrder.Parse(GetType(SortOrder), CStr(ColumnSorts.Item(CurrentSortColumn)))
            End If

        End Get

    End Property

    Public Sub Sort(ByVal ColumnIndex As Integer)

        ' Set before reading CurrentSortOrder, which looks up CurrentSortColumn.
        CurrentSortColumn = ColumnIndex
        Dim SortOrder As SortOrder

        Try
            SortOrder = CurrentSortOrder


            ' A column that has never been sorted (None) starts ascending; each column keeps its
            ' own direction.
            If SortOrder = SortOrder.Ascending Then
                SortOrder = SortOrder.Descending
            Else
                SortOrder = SortOrder.Ascending
            End If

            ColumnSorts.Item(ColumnIndex) = SortOrder
        Catch ex As Exception
            ' An unparsable stored order falls back to ascending and is not stored.
            SortOrder = SortOrder.Ascending
        End Try

        Dim ColumnType As ColumnType

        Try
            If ColumnTypes.Item(ColumnIndex) Is Nothing Then
                ' Thrown only to reach the fallback: a column with no or an unreadable type sorts
                ' as text.
                Throw New Exception("No column type defined column column #" & ColumnIndex)
            Else
                ColumnType = ColumnType.Parse(GetType(ColumnType), CStr(ColumnTypes.Item(ColumnIndex)))
            End If
        Catch ex As Exception
            ColumnType = ListView.ColumnType.StringValue
        End Try

        Select Case ColumnType
            Case ColumnType.StringValue
                Dim X As New SydaRa.Comparers.StringComparer
                X.SortOrder = SortOrder
                X.SortColumn = ColumnIndex
                Me.ListViewItemSorter = X
            Case ColumnType.DateValue
                Dim X As New SydaRa.Comparers.DateComparer
                X.SortOrder = SortOrder
                X.SortColumn = ColumnIndex
                Me.ListViewItemSorter = X
            Case ColumnType.NumberValue
                Dim X As New SydaRa.Comparers.NumberComparer
                X.SortColumn = ColumnIndex
                X.SortOrder = SortOrder
                Me.ListViewItemSorter = X
        End Select


        MyBase.Sort()
    End Sub

    Private Sub BaseListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles MyBase.ColumnClick
        Me.Sort(e.Column)
    End Sub

End Class

End Namespace
