Option Explicit On

''' <summary>
''' This class is an implementation of the 'IComparer' interface.
''' </summary>
Public Class ListViewSorter
    Implements System.Collections.IComparer

    Private col As Integer

    Private order As SortOrder
    ''' <summary>
    ''' Compare expects "String", "Date" or "Number".
    ''' </summary>
    Private SortType As String

    ''' <summary>
    ''' Class constructor.  Initializes various elements
    ''' </summary>
    Public Sub New()
        ' Initialize the column to '0'.
        col = 0

        ' Initialize the sort order to 'ascending'.
        order = SortOrder.Ascending

        ' Sorts column 0 ascending as text unless the other constructor is used.
        SortType = "String"

    End Sub

    ''' <summary>
    ''' Class constructor.  Initializes various elements
    ''' </summary>
    Public Sub New(ByVal column As Integer, ByVal order As SortOrder, ByVal SortType As String)
        ' Initialize the column.
        col = column

        ' Initialize the sort order.
        Me.order = order

        Me.SortType = SortType

    End Sub

    ''' <summary>
    ''' This method is inherited from the 'IComparer' interface.  It compares the text of the sort column of the two objects passed as strings, dates or numbers.
    ''' </summary>
    ''' <param name="x">First object to be compared</param>
    ''' <param name="y">Second object to be compared</param>
    ''' <returns>The result of the comparison. '-1' if (x &lt; y); '0' if (x == y); '1' if (x &gt; y);</returns>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim retval As Integer = -1 'the variable that will hold our return value


        ' If SortType is none of "String", "Date" or "Number", no case runs and Compare
        ' returns 0, so every pair counts as equal. The -1 in retval is never returned.
        Select Case SortType
            Case "String"
                ' If reading either cell throws here, the Catch swallows it and the function
                ' falls through to return 0.
                Try
                    'a case for a string values
                    retval = String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
                    If order = SortOrder.Descending Then
                        retval *= -1
                    End If
                    Return retval

                Catch ex As Exception

                End Try
            Case "Date"
                Try

                    'a case for a date values
                    Dim firstDate As DateTime = DateTime.Parse(CType(x, ListViewItem).SubItems(col).Text)
                    Dim secondDate As DateTime = DateTime.Parse(CType(y, ListViewItem).SubItems(col).Text)
                    retval = DateTime.Compare(firstDate, secondDate)
                    If order = SortOrder.Descending Then
                        retval *= -1
                    End If

                    Return retval
                Catch

                    ' The text in the row does not represent a DateTime
                    retval = String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
                    If order = SortOrder.Descending Then
                        retval *= -1
                    End If
                    Return retval
                End Try


            Case "Number"
                Try
                    ' x and y are used late-bound here, so this line needs Option Strict to be
                    ' off.
                    Dim xd As Double = Double.Parse(x.subitems(col).text)
                    Dim yd As Double = Double.Parse(y.subitems(col).text)

                    ' Descending swaps the operands instead of negating the result.
                    If order = SortOrder.Ascending Then
                        Return xd.CompareTo(yd)
                    Else
                        Return yd.CompareTo(xd)
                    End If
                Catch ex As Exception

                    ' If either cell does not parse as a number, both cells are compared as
                    ' text, so "12" against "n/a" is ordered by characters.
                    retval = String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
                    If order = SortOrder.Descending Then
                        retval *= -1
                    End If
                    Return retval

                End Try
        End Select
    End Function

End Class

Public Class ClassListViewSorting
    Implements System.Collections.IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Try


            Dim itemx As ListViewItem = CType(x, ListViewItem)
            Dim itemy As ListViewItem = CType(y, ListViewItem)
            ' Text is the first column. CInt rounds decimal text, for example "2.5" becomes 2
            ' and "3.5" becomes 4. Text that is not numeric throws, and the Catch then
            ' compares the two texts as strings.
            Dim xx As Integer = CInt(itemx.Text)
            Dim yy As Integer = CInt(itemy.Text)

            If (xx < yy) Then
                Return -1
            ElseIf (xx = yy) Then
                Return 0
            Else
                Return 1
            End If
        Catch ex As Exception
            Return String.Compare(CType(x, ListViewItem).Text, CType(y, ListViewItem).Text)
        End Try
    End Function

End Class
''' <summary>
''' This class is an implementation of the 'IComparer' interface.
''' </summary>
Public Class ListViewColumnSorter
    Implements System.Collections.IComparer


    Private ColumnToSort As Integer

    Private OrderOfSort As SortOrder

    Private ObjectCompare As CaseInsensitiveComparer

    ''' <summary>
    ''' Defaults to False, so columns compare as text unless Number is set.
    ''' </summary>
    Private IsNumber As Boolean

    ''' <summary>
    ''' Class constructor.  Initializes various elements
    ''' </summary>
    Public Sub New()
        On Error Resume Next
        ' Initialize the column to '0'.
        ColumnToSort = 0

        ' Initialize the sort order to 'none'.
        OrderOfSort = SortOrder.None

        ' Initialize the CaseInsensitiveComparer object.
        ObjectCompare = New CaseInsensitiveComparer()

    End Sub

    ''' <summary>
    ''' This method is inherited from the 'IComparer' interface.  It compares the two objects passed using a case insensitive comparison.
    ''' </summary>
    ''' <param name="x">First object to be compared</param>
    ''' <param name="y">Second object to be compared</param>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Any error below, such as a column index past a row's subitems, is skipped.
        ' compareResult then keeps 0 and the rows count as equal.
        On Error Resume Next
        Dim compareResult As Integer
        Dim listviewX As ListViewItem
        Dim listviewY As ListViewItem

        ' Cast the objects to be compared to ListViewItem objects.
        listviewX = CType(x, ListViewItem)
        listviewY = CType(y, ListViewItem)

        ' Compare the two items.
        If IsNumber = True Then
            ' Val reads only the leading number, for example "12 GB" gives 12 and "n/a" gives
            ' 0, so non-numeric cells sort as zero. As numbers "9" comes before "10", while as
            ' text "10" comes before "9".
            compareResult = ObjectCompare.Compare(Val(listviewX.SubItems(ColumnToSort).Text), Val(listviewY.SubItems(ColumnToSort).Text))
        Else
            compareResult = ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text)
        End If

        ' Calculate correct return value based on object comparison.
        If OrderOfSort = SortOrder.Ascending Then

            ' Ascending sort is selected, return normal result of compare operation.
            Return compareResult

        ElseIf OrderOfSort = SortOrder.Descending Then

            ' Descending sort is selected, return negative result of compare operation.
            Return (-compareResult)

        Else

            ' Return '0' to indicate they are equal.
            Return 0

        End If

    End Function

    ''' <summary>
    ''' ' Gets or sets the number of the column to which to apply the sorting operation (Defaults to '0').
    ''' </summary>
    Public Property SortColumn() As Integer
        Set(ByVal Value As Integer)
            ColumnToSort = Value
        End Set
        Get
            Return ColumnToSort
        End Get
    End Property

    Public Property Number() As Boolean
        Set(ByVal Value As Boolean)
            IsNumber = Value
        End Set
        Get
            Return IsNumber
        End Get
    End Property


    ''' <summary>
    ''' ' Gets or sets the order of sorting to apply (for example, 'Ascending' or 'Descending').
    ''' </summary>
    Public Property Order() As SortOrder
        Set(ByVal Value As SortOrder)
            OrderOfSort = Value
        End Set
        Get
            Return OrderOfSort
        End Get
    End Property


End Class
