' Shows the program's version and registration state, and lets the user enter a new registration.
' Load reads the stored owner and key from the RegistrationDetails table and asks AssetDBDLL for a
' host count. A count above zero fills the registered labels. cmdRegister_Click checks a typed
' name and key the same way; on success it replaces the stored row, so the next Load finds it.
' Every handler runs under On Error Resume Next, so a failing step is skipped rather than raised.
Imports System.Threading

Public Class frmAbout
    ''' <summary>
    ''' Holds the purchase address opened by cmdPurchase_Click; the failed-registration path also
    ''' sets it.
    ''' </summary>
    Dim HTTP As String
    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim CustomerName As String = ""
        Dim RegistrationKey As String = ""
        Dim LicenceCount As Integer
        ' If a query or the licence call fails, execution continues; LicenceCount then keeps its
        ' default of 0 and the unregistered branch is shown.
        On Error Resume Next
        ' Sets the window height to 10 pixels below the group box plus two version-label heights,
        ' and the width to the version label plus 100.
        Me.Height = GroupBox1.Top + GroupBox1.Height + (lblVersion.Height * 2) + 10
        Me.Width = lblVersion.Width + 100
        lblVersion.Text = "Telvarix Software - AssetDB - Version " & Application.ProductVersion
        lblCopyRight.Text = "Copyright © 2002 - " & CStr(Format(Now, "yyyy")) & ", Telvarix Software "
        CustomerName = GetSQLField("Select RegisteredOwner from RegistrationDetails")
        RegistrationKey = GetSQLField("Select RegistrationKey from RegistrationDetails")
        Dim LicenceCheck As New AssetDBDLL.AssetDBDLL
        LicenceCount = LicenceCheck.GetLicenceCount(CustomerName, RegistrationKey)
        If Val(LicenceCount) > 0 Then
            lblRegistrationName.Text = "Customer: " & CustomerName
            lblRegistrationCode.Text = "Registration Code: " & RegistrationKey
            lblRegistered.Text = "Registered Version"
            lblLicenceCount.Text = "Hosts: " & LicenceCount
            txtRegistrationName.Text = ""
            txtRegistrationCode.Text = ""
            Dim ExpiryDate As Date = LicenceCheck.GetExpiryDate(RegistrationKey)
            ' The expiry date shown here is 366 days after the one GetExpiryDate returns.
            Dim YearLater As New TimeSpan(366, 0, 0, 0)
            ExpiryDate = ExpiryDate.Add(YearLater)
            lblExpiry.Text = "Licence Expiry Date: " & ExpiryDate
            ' Keys starting with these four characters hide the expiry date, both here and in the
            ' TSLicence item on Formx.
            If RegistrationKey.Substring(0, 4) = "AVAS" Then
                lblExpiry.Visible = False
                Formx.TSLicence.Visible = False
            End If
        Else
            lblRegistered.Text = "Unregistered Version"
            lblLicenceCount.Text = "0"
            lblExpiry.Text = ""
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        On Error Resume Next
        Me.Close()
    End Sub


    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        On Error Resume Next
        System.Diagnostics.Process.Start("http://www.telvarixsoftware.example")
    End Sub

    Private Sub cmdPurchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPurchase.Click
        On Error Resume Next
        HTTP = "https://www.regnow.com/softsell/nph-softsell.cgi?item=YOUR_ITEM_ID&linkid=AssetDBV3"
        System.Diagnostics.Process.Start(HTTP)
    End Sub

    Private Sub cmdRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        On Error Resume Next
        ' Blocks the UI thread for two seconds before the key is checked.
        System.Threading.Thread.Sleep(2000)
        Dim LicenceCount As String
        Dim CustomerName As String = txtRegistrationName.Text
        Dim RegistrationKey As String = txtRegistrationCode.Text
        Dim LicenceCheck As New AssetDBDLL.AssetDBDLL
        LicenceCount = LicenceCheck.GetLicenceCount(CustomerName, RegistrationKey)
        ' Any non-zero count is accepted here, while Load requires a count above zero.
        If Val(LicenceCount) <> 0 Then
            lblRegistrationName.Text = CustomerName
            lblRegistrationCode.Text = RegistrationKey
            lblRegistered.Text = "Registered Version"
            lblLicenceCount.Text = LicenceCount
            lblExpiry.Visible = True
            Formx.TSLicence.Visible = True
            ' Deleting first leaves the table with only the new row, which is the row Load's two
            ' GetSQLField reads take their values from.
            SingleCommand("Delete from RegistrationDetails")
            SingleCommand("Insert into RegistrationDetails (RegisteredOwner,RegistrationKey) VALUES ('" & DoubleQuoteIt(CustomerName) & "','" & DoubleQuoteIt(RegistrationKey) & "')")
            ' Unlike Load, the date is shown as returned, without the added 366 days.
            lblExpiry.Text = LicenceCheck.GetExpiryDate(RegistrationKey)
            Formx.TSLicence.Text = "Licence Expiry Date: " & LicenceCheck.GetExpiryDate(RegistrationKey)
            If RegistrationKey.Substring(0, 4) = "AVAS" Then
                lblExpiry.Visible = False
                Formx.TSLicence.Visible = False
            End If
        Else
            MsgBox("Incorrect Registration Key!", MsgBoxStyle.Critical, "Telvarix Software - AssetDB")
            txtRegistrationCode.Text = ""
            ' Clears the rejected key and sets the purchase address to the same one
            ' cmdPurchase_Click opens.
            cmdPurchase.Text = "Purchase Online Now"
            HTTP = "https://www.regnow.com/softsell/nph-softsell.cgi?item=YOUR_ITEM_ID&linkid=AssetDBV3"
        End If

    End Sub
End Class
