' Shows software install history from the InstallHistory table as a tree, with packages as root
' nodes, computers beneath them and one line per recorded response. Loading fills the package and
' computer lists. Picking a date, package or computer ticks that filter's checkbox, and Button1
' reads those checkboxes to build its queries. Button1 first selects the distinct computers that
' match the filters, then fills each computer's history, either under the one chosen package or
' through AddPackage. Button2 deletes from the table every package/computer pair shown in the
' tree.
Imports System.Data.SqlClient

Public Class frmSDReport
    Private lvwColumnSorter As ListViewColumnSorter

    Private Sub frmSDReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            tvPackages.Nodes.Clear()

            cmbComputer.Items.Clear()
            ' Computer names come from the asset table, not from InstallHistory, so a listed
            ' computer may have no history at all.
            Dim dr As SqlDataReader = GetSQLDataReader("Select computer from asset")
            ' The blank first entry lets the user clear the choice, and
            ' cmbComputer_SelectedIndexChanged then unticks chkComputer.
            cmbComputer.Items.Add("")
            If (SafeDataReader(dr)) Then
                Do While dr.Read
                    cmbComputer.Items.Add(SafeDataItem(dr, "Computer"))
                Loop
                dr.Close()
            End If

            cmbPackage.Items.Clear()
            ' Setting the dates can raise the ValueChanged handlers, which tick the checkboxes, so
            ' the unticking below must come after.
            dtAfter.Value = Today
            dtBefore.Value = Today
            chkBefore.Checked = False
            chkAfter.Checked = False

            cmbPackage.Items.Add("")
            ' Package names come from SoftwareDeployment, while the report itself reads
            ' InstallHistory.
            dr = GetSQLDataReader("SELECT DISTINCT PackageName FROM SoftwareDeployment")
            If (SafeDataReader(dr)) Then
                Do While dr.Read
                    cmbPackage.Items.Add(dr("PackageName"))
                Loop
                dr.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Choosing any date turns on that lower bound. The only way to drop it again is to untick
    ''' chkAfter.
    ''' </summary>
    Private Sub dtAfter_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtAfter.ValueChanged
        chkAfter.Checked = True
    End Sub

    Private Sub dtBefore_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtBefore.ValueChanged
        chkBefore.Checked = True
    End Sub

    ''' <summary>
    ''' A non-empty package turns the package filter on, and the blank entry turns it off.
    ''' </summary>
    Private Sub cmbPackage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPackage.SelectedIndexChanged
        Try
            If cmbPackage.Text.Length > 0 Then
                chkPackage.Checked = True
            Else
                chkPackage.Checked = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Any failing statement is skipped and execution goes on, so the cursor is still reset at
        ' the end.
        On Error Resume Next
        tvPackages.Nodes.Clear()
        Dim Computer As String
        Dim dr As SqlDataReader
        Dim dr1 As SqlDataReader
        Dim sb As New System.Text.StringBuilder
        Dim tNd As TreeNode
        Dim boolNeedWhere As Boolean
        Dim pNode As TreeNode = Nothing

        Me.Cursor = Cursors.WaitCursor
        sb.Append("SELECT DISTINCT Computer FROM InstallHistory ")
        If chkAfter.Checked Then
            boolNeedWhere = True
        End If
        If chkBefore.Checked Then
            boolNeedWhere = True
        End If
        If chkPackage.Checked Then
            boolNeedWhere = True
        End If
        If chkComputer.Checked Then
            boolNeedWhere = True
        End If
        If boolNeedWhere Then
            sb.Append("WHERE ")
            If chkAfter.Checked Then
                sb.Append("(DateTime >= '" & Format(dtAfter.Value, "yyyy-MM-dd") & "') ")
            End If
            If chkBefore.Checked Then
                ' A condition gets an AND prefix only when an earlier condition was written. For
                ' example, with After and Package ticked the query reads WHERE (DateTime >=
                ' 'yyyy-MM-dd') AND (Package='name') ORDER BY Computer.
                If chkAfter.Checked Then
                    sb.Append("AND (DateTime <= '" & Format(dtBefore.Value, "yyyy-MM-dd") & "') ")
                Else
                    sb.Append("(DateTime <= '" & Format(dtBefore.Value, "yyyy-MM-dd") & "') ")
                End If
            End If
            If chkPackage.Checked Then
                If chkAfter.Checked Or chkBefore.Checked Then
                    ' Single quotes are doubled so that names containing an apostrophe stay inside
                    ' the SQL literal.
                    sb.Append("AND (Package='" & Replace(cmbPackage.Text, "'", "''") & "') ")
                Else
                    sb.Append("(Package='" & Replace(cmbPackage.Text, "'", "''") & "') ")
                End If
            End If
            If chkComputer.Checked Then
                If chkPackage.Checked Or chkAfter.Checked Or chkBefore.Checked Then
                    sb.Append("AND (Computer ='" & Replace(cmbComputer.Text, "'", "''") & "') ")
                Else
                    sb.Append("(Computer ='" & Replace(cmbComputer.Text, "'", "''") & "') ")
                End If
            End If

            sb.Append("ORDER BY Computer")
        Else
            sb.Append("ORDER BY Computer")
        End If

        dr = GetSQLDataReader(sb.ToString)
        ' Clearing the builder lets it be reused for the per-computer queries in the non-package
        ' branch.
        sb.Length = 0
        tNd = Nothing
        If (SafeDataReader(dr)) Then
            Do While dr.Read
                ' DoEvents keeps the form repainting during a long run of per-computer queries.
                Application.DoEvents()
                Computer = CStr(dr("Computer"))
                If chkPackage.Checked Then
                    ' The single root for the chosen package is created only when the first
                    ' matching computer arrives.
                    If pNode Is Nothing Then
                        pNode = tvPackages.Nodes.Add(cmbPackage.Text)
                    End If
                    dr1 = GetSQLDataReader("SELECT * FROM InstallHistory WHERE (Computer = '" & Replace(Computer, "'", "''") & "') AND (Package = '" & Replace(cmbPackage.Text, "'", "''") & "') order by DateTime ASC")
                    If (SafeDataReader(dr1)) Then
                        Do While dr1.Read
                            ' tNd carries over from one computer to the next. A new child is added
                            ' only when the name changes, and because the outer query is distinct,
                            ' each computer gets one node. A computer with no rows for the package
                            ' gets no node.
                            If tNd Is Nothing Then
                                tNd = pNode.Nodes.Add(Computer)
                            Else
                                If tNd.Text <> Computer Then
                                    tNd = pNode.Nodes.Add(Computer)
                                End If
                            End If
                            tNd.Nodes.Add(SafeDataItem(dr1, "DateTime") & " : " & SafeDataItem(dr1, "Response"))
                            ' Colour is read as an ARGB integer. Each row overwrites the colour,
                            ' so the last row in DateTime order decides it.
                            tNd.BackColor = Color.FromArgb(CInt(SafeDataItem(dr1, "Colour")))
                        Loop
                        dr1.Close()
                    End If
                Else
                    sb.Length = 0
                    ' This query always starts with the computer condition, so the date bounds are
                    ' appended with AND.
                    sb.Append("Select distinct Package from InstallHistory Where (Computer = '" & Replace(Computer, "'", "''") & "') ")
                    If chkAfter.Checked Then
                        sb.Append("AND (DateTime >= '" & Format(dtAfter.Value, "yyyy-MM-dd") & "') ")
                    End If
                    If chkBefore.Checked Then
                        sb.Append("AND (DateTime <= '" & Format(dtBefore.Value, "yyyy-MM-dd") & "') ")
                    End If

                    dr1 = GetSQLDataReader(sb.ToString)
                    If (SafeDataReader(dr1)) Then
                        Do While dr1.Read
                            AddPackage(Computer, CStr(dr1("Package")))
                        Loop
                        dr1.Close()
                    End If
                End If

            Loop
            dr.Close()
        End If
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Looks up the root node keyed by the package name and creates it if absent. Several computers
    ''' therefore share one package node, and the computer's history lines are added under it.
    ''' </summary>
    Private Sub AddPackage(ByVal Computer As String, ByVal Package As String)
        Dim dr As SqlDataReader
        Try
            Dim tNd As TreeNode = Nothing
            Dim pNd() As TreeNode = tvPackages.Nodes.Find(Package, False)
            Dim pNode As TreeNode
            If pNd.Length = 0 Then
                pNode = tvPackages.Nodes.Add(Package, Package)
            Else
                pNode = pNd(0)
            End If


            ' Only computer and package filter this query. Every date for the pair is listed, even
            ' when the package was found through the date range.
            dr = GetSQLDataReader("SELECT * FROM InstallHistory WHERE (Computer = '" & Replace(Computer, "'", "''") & "') AND (Package = '" & Replace(Package, "'", "''") & "') order by DateTime ASC")
            If (SafeDataReader(dr)) Then
                Do While dr.Read
                    ' The computer node is created on the first row only, so a pair with no rows
                    ' adds nothing under the package.
                    If tNd Is Nothing Then
                        tNd = pNode.Nodes.Add(Computer)
                    End If
                    tNd.Nodes.Add(SafeDataItem(dr, "DateTime") & " : " & SafeDataItem(dr, "Response"))
                    tNd.BackColor = Color.FromArgb(CInt(SafeDataItem(dr, "Colour")))
                Loop
                dr.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub frmSDReport_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' Fixed margins track the form size. For example, a form 800 wide gives a tree 760
            ' wide and places Button2's left edge at 556.
            tvPackages.Width = Me.Width - 40
            tvPackages.Height = Me.Height - 165
            Button2.Left = Me.Width - 244
            Button2.Top = Me.Height - 65
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Walks the packages at the top level and the computers beneath them. For each pair it deletes
    ''' all InstallHistory rows, regardless of the date filters used to build the tree.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            For Each pNode As TreeNode In tvPackages.Nodes
                For Each cNode As TreeNode In pNode.Nodes
                    Application.DoEvents()
                    SingleCommand("Delete from InstallHistory Where Computer ='" & Replace(cNode.Text, "'", "''") & "' and Package ='" & Replace(pNode.Text, "'", "''") & "'")
                Next
            Next

            For Each pNode As TreeNode In tvPackages.Nodes
                For Each cNode As TreeNode In pNode.Nodes
                    pNode.Remove()
                Next
            Next
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try
        ' The tree is emptied after the deletes whether or not an exception occurred.
        tvPackages.Nodes.Clear()

    End Sub

    Private Sub cmbComputer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbComputer.SelectedIndexChanged
        Try
            ' Mirrors the package handler: a non-empty computer ticks chkComputer, and the blank
            ' entry unticks it.
            If cmbComputer.Text.Length > 0 Then
                chkComputer.Checked = True
            Else
                chkComputer.Checked = False
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
