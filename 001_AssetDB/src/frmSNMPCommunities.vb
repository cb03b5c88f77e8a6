Imports System.Windows.Forms

Public Class frmSNMPCommunities

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        On Error Resume Next
        Dim sCommunity As String = InputBox("Add Community", "Add Community")
        ' A cancelled or blank prompt returns an empty string, so nothing is added, but the list
        ' is still saved.
        If sCommunity <> "" Then
            lstCommunities.Items.Add(sCommunity)
        End If
        SaveCommunities()
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        On Error Resume Next
        Dim X As Short
        ' Each pass removes whatever item is currently selected, with as many passes as the list
        ' has items.
        For X = lstCommunities.Items.Count - 1 To 0 Step -1
            lstCommunities.Items.Remove(lstCommunities.SelectedItem)
        Next
        SaveCommunities()
    End Sub

    Private Sub frmSNMPCommunities_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim X As Short
        lstCommunities.Items.Clear()
        ' The list is read from the current user's SNMPCommunities registry value as one
        ' semicolon-joined string, so "public;private" yields two entries.
        Dim sCommunities As String = modRegistry.GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SNMPCommunities", False)
        Dim sSplit() As String = Split(sCommunities, ";")
        For X = 0 To UBound(sSplit)
            ' Empty pieces are skipped, so a blank stored value or doubled separators add nothing.
            If sSplit(X) <> "" Then lstCommunities.Items.Add(sSplit(X))
        Next
    End Sub

    Private Sub SaveCommunities()
        On Error Resume Next
        Dim sCommunities As String = ""
        Dim X As Short
        For X = 0 To lstCommunities.Items.Count - 1
            sCommunities = sCommunities & lstCommunities.Items(X).ToString & ";"
        Next
        ' This drops the trailing separator, so "public;private;" becomes "public;private". With
        ' an empty list Substring errors, On Error Resume Next continues, and an empty string is
        ' saved.
        sCommunities = sCommunities.Substring(0, sCommunities.Length - 1)
        modRegistry.SaveString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SNMPCommunities", sCommunities)
    End Sub
End Class
