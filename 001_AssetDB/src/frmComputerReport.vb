Imports System.IO
Imports System.Text
Imports System.Data.SqlClient

Public Class frmComputerReport

    ''' <summary>
    ''' Wraps a section title in a centred, bold, large-font paragraph. Any exception is swallowed
    ''' and an empty string is returned, so a failed title simply disappears from the report.
    ''' </summary>
    Private Function AddHTMLHeaderItem(ByVal Item As String) As String

        Dim Builder As String = ""

        Try
            Builder = "<p><font face=Calibri, Arial, Helvetica, sans-serif><font size=""5""><center><b>" & Item & _
                "</b></center></p>" & vbCrLf
        Catch ex As Exception
        End Try

        Return Builder

    End Function

    ''' <summary>
    ''' Builds one HTML fragment whose shape depends on the flags. RowStart opens a row, striped
    ''' when Alternate is set. HeaderRow emits a single th holding Description and ignores Item.
    ''' Otherwise a bold Description cell is added unless ItemOnly is set, then a value cell. Final
    ''' closes the row. For example ("Model", "X", True, True, False, False, False) gives &lt;tr
    ''' class="alt"&gt;&lt;td&gt;&lt;b&gt;Model&lt;/b&gt;&lt;/td&gt;&lt;td&gt;X&lt;/td&gt; plus a
    ''' line break. A following call with RowStart False and Final True finishes that four-cell row.
    ''' </summary>
    Private Function AddHTMLTableItem(ByVal Description As String, ByVal Item As String, _
            ByVal RowStart As Boolean, ByVal Alternate As Boolean, ByVal Final As Boolean, _
            ByVal HeaderRow As Boolean, ByVal ItemOnly As Boolean) As String

        Dim Builder As String = ""
        ' Pieces are gathered here and copied into Builder only after every step succeeds, so a
        ' partial fragment is never returned.
        Dim SB As StringBuilder = New StringBuilder

        Try
            If RowStart = True Then
                If Alternate = True Then
                    SB.Append("<tr class=""alt"">")
                Else
                    SB.Append("<tr>")
                End If
            End If
            ' The th and tr.alt rules in the #software style block give header cells and striped
            ' rows their colours.
            If HeaderRow = True Then
                SB.Append("<th>")
                SB.Append(Description)
                SB.Append("</th>")
            Else
                If ItemOnly = False Then
                    SB.Append("<td><b>")
                    SB.Append(Description)
                    SB.Append("</b></td>")
                End If
                SB.Append("<td>")
                ' If Item is Nothing, reading Length throws. The Catch below then returns an empty
                ' string, so the whole fragment, including any row open or close tags, is lost.
                If Item.Length > 0 Then
                    SB.Append(Item)
                Else
                    ' An empty value still gets a placeholder so the bordered cell keeps its
                    ' height.
                    SB.Append("&nbsp")
                End If
                SB.Append("</td>")
            End If
            If Final = True Then
                SB.Append("</tr>")
            End If
            ' Each fragment ends with a line break so the saved HTML reads one cell or row per
            ' line.
            SB.Append(vbCrLf)

            Builder = SB.ToString

        Catch ex As Exception
        End Try

        Return Builder

    End Function
    ' Uses html tables
    Private Sub WriteComputerReport()

        ' The whole report sits in one Try. Any failure skips everything after that point,
        ' including writing and opening the file, while Finally still resets and closes the form.
        Try

            Dim myDataReader As SqlDataReader
            ' Reused as the row index by every list loop below.
            Dim Item As Integer

            Dim FilePath As String

            Dim SB As StringBuilder = New StringBuilder

            ' The style block defines the #software table look that every table in the report
            ' shares by reusing that id.
            SB.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd""><html lang=""en-US"" xml:lang=""en-US"" xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            SB.Append("<head><title>AssetDB Computer Report</title><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />" & vbCrLf)
            SB.Append("<style type=""text/css"">#software{font-family:Calibri, Arial, Helvetica, sans-serif;width:100%;border-collapse:collapse;}#software td, #software th {font-size:1;border:1px solid #7ba0cd;padding:3px 7px 2px 7px;}" & _
                 "#software th {font-size:1.4em;text-align:left;padding-top:5px;padding-bottom:4px;background-color:#4f81bd;color:#fff;}#software tr.alt td {color:#000;background-color:#d3dfee;}</style>" & vbCrLf)
            SB.Append("</head><body><p><font face=Calibri, Arial, Helvetica, sans-serif><font size=""6""><center><b>AssetDB Computer Report</b></center></p>" & vbCrLf)
            ' Stamps the report with the local time at generation, for example 2024:03:05 14:07
            ' for five past two in the afternoon.
            SB.Append(Format$(Now, "yyyy:MM:dd HH:mm") & vbCrLf)

            SB.Append("<font size=""3""><table id=""software"">")

            ' ***** Main Table **********************
            SB.Append(AddHTMLHeaderItem("Details"))
            ' Calls go in pairs. The first of each pair opens a row and the second closes it,
            ' giving rows of four cells: two label and value pairs side by side. The Alternate
            ' flag flips on every pair, so the rows stripe alternately.
            SB.Append(AddHTMLTableItem("Manufacturer", Formx.lblManufacturer.Text, True, False, False, False, False))
            SB.Append(AddHTMLTableItem("Physical Memory", Formx.lblPhysicalMemory.Text, False, False, True, False, False))

            SB.Append(AddHTMLTableItem("Model", Formx.lblModel.Text, True, True, False, False, False))
            SB.Append(AddHTMLTableItem("Free Physical Memory", Formx.lblFreePhysicalMemory.Text, False, True, True, False, False))

            SB.Append(AddHTMLTableItem("Domain", Formx.lblDomain.Text, True, False, False, False, False))
            SB.Append(AddHTMLTableItem("Free Space in Paging Files", Formx.lblFreeSpaceinPagingFiles.Text, False, False, True, False, False))

            SB.Append(AddHTMLTableItem("Boot Device", Formx.lblBootDevice.Text, True, True, False, False, False))
            SB.Append(AddHTMLTableItem("Free Virtual Memory", Formx.lblVirtualMemory.Text, False, True, True, False, False))

            SB.Append(AddHTMLTableItem("Description", Formx.lblDescription.Text, True, False, False, False, False))
            SB.Append(AddHTMLTableItem("Country Code", Formx.lblCountryCode.Text, False, False, True, False, False))

            SB.Append(AddHTMLTableItem("Operating System", Formx.lblOperatingSystem.Text, True, True, False, False, False))
            SB.Append(AddHTMLTableItem("Windows Directory", Formx.lblWindowsDirectory.Text, False, True, True, False, False))

            SB.Append(AddHTMLTableItem("Service Pack", Formx.lblServicePack.Text, True, False, False, False, False))
            SB.Append(AddHTMLTableItem("Purchase Date", Formx.lblPurchaseDate.Text, False, False, True, False, False))

            SB.Append(AddHTMLTableItem("Version", Formx.lblOSVersion.Text, True, True, False, False, False))
            SB.Append(AddHTMLTableItem("Disposal Date", Formx.lblDisposalDate.Text, False, True, True, False, False))

            SB.Append(AddHTMLTableItem("OS Serial No.", Formx.lblOSSerial.Text, True, False, False, False, False))
            SB.Append(AddHTMLTableItem("Last User", Formx.lblCurrentUser.Text, False, False, True, False, False))

            SB.Append(AddHTMLTableItem("Processor(s)", Formx.lblProcessors.Text, True, True, False, False, False))
            SB.Append(AddHTMLTableItem("BIOS", Formx.lblBIOS.Text, False, True, True, False, False))

            SB.Append(AddHTMLTableItem("Processor Speed", Formx.lblProcessorSpeed.Text, True, False, False, False, False))
            SB.Append(AddHTMLTableItem("BIOS Version", Formx.lblBIOSVersion.Text, False, False, True, False, False))

            SB.Append(AddHTMLTableItem("Core Count", Formx.lblCoreCount.Text, True, True, False, False, False))
            SB.Append(AddHTMLTableItem("BIOS Serial No.", Formx.lblSerialNumber.Text, False, True, True, False, False))

            SB.Append(AddHTMLTableItem("IP Address", Formx.lblIPAddress.Text, True, False, False, False, False))
            SB.Append(AddHTMLTableItem("MAC Address", Formx.lblMacAddress.Text, False, False, True, False, False))

            SB.Append(AddHTMLTableItem("Sound Card", Formx.lblSoundCard.Text, True, True, False, False, False))
            SB.Append(AddHTMLTableItem("Video Card", Formx.lblVideoCard.Text, False, True, True, False, False))

            SB.Append(AddHTMLTableItem("Monitor", Formx.lblMonitor.Text, True, False, False, False, False))
            SB.Append(AddHTMLTableItem("Last Update", Formx.lblLastUpdate.Text, False, False, True, False, False))

            REM ***** Main Table **********************
            SB.Append("</table>" & vbCrLf)

            ' Apostrophes in the computer name are doubled so the name stays inside the SQL string
            ' literal.
            myDataReader = GetSQLDataReader("select * from NetworkAdapters WHERE (Computer = '" & Formx.txtComputer.Text.Replace("'", "''") & "')")

            ' Ensure that the command did not fail
            If SafeDataReader(myDataReader) Then
                SB.Append(AddHTMLHeaderItem("Network Adapters"))
                SB.Append("<font size=""3""><table id=""software"">")
                ' Each adapter row becomes a bold title spanning all four columns, followed by
                ' five two-pair rows. Their striping restarts for every adapter.
                Do While myDataReader.Read()
                    SB.Append("<tr><td colspan=""4"" style=""font-weight: bold"" align=""left"">" & SafeDataItem(myDataReader, "Description") & "</td></tr> " & vbCrLf)

                    SB.Append(AddHTMLTableItem("DHCP Enabled", SafeDataItem(myDataReader, "DHCPEnabled"), True, False, False, False, False))
                    SB.Append(AddHTMLTableItem("MAC Address", SafeDataItem(myDataReader, "MacAddress"), False, False, True, False, False))

                    SB.Append(AddHTMLTableItem("IP Address", SafeDataItem(myDataReader, "IPAddress"), True, True, False, False, False))
                    SB.Append(AddHTMLTableItem("Subnet Mask", SafeDataItem(myDataReader, "SubnetMask"), False, True, True, False, False))

                    SB.Append(AddHTMLTableItem("Gateway", SafeDataItem(myDataReader, "Gateway"), True, False, False, False, False))
                    SB.Append(AddHTMLTableItem("DNS Servers", SafeDataItem(myDataReader, "DNSServers"), False, False, True, False, False))

                    SB.Append(AddHTMLTableItem("Primary WINS Server", SafeDataItem(myDataReader, "PrimaryWINSServer"), True, True, False, False, False))
                    SB.Append(AddHTMLTableItem("Secondary WINS Server", SafeDataItem(myDataReader, "SecondaryWINSServer"), False, True, True, False, False))

                    SB.Append(AddHTMLTableItem("DNS Suffix", SafeDataItem(myDataReader, "DNSSuffix"), True, False, False, False, False))
                    SB.Append(AddHTMLTableItem("DNS Search Order", SafeDataItem(myDataReader, "DNSSearchList"), False, False, True, False, False))

                Loop
                SB.Append("</table>" & vbCrLf)
            End If

            ' The reader is closed whenever one was returned, even if the check above rejected it.
            If myDataReader Is Nothing = False Then
                myDataReader.Close()
            End If

            ' ========================================================================================
            If Formx.txtComments.Text <> "" Then
                SB.Append(AddHTMLHeaderItem("Comments"))
                ' The comment text is appended as raw HTML, so any markup typed in the comments
                ' box is rendered rather than shown as text.
                SB.Append(Formx.txtComments.Text & "</p>" & vbCrLf)
            End If
            ' ========================================================================================

            If chkShowUserDetails.Checked Then
                ' The literal "&nbsp;" in the label is treated as meaning there is no last user,
                ' so the user section is skipped.
                If Not Formx.lblCurrentUser.Text = "&nbsp;" Then
                    ' UserInfo gets the last user's name before any of the user labels below are
                    ' read.
                    UserInfo(Formx.lblCurrentUser.Text)

                    SB.Append(AddHTMLHeaderItem("User Details"))
                    SB.Append("<font size=""3""><table id=""software"">")

                    ' Unlike the main table, each call here both opens and closes its own row,
                    ' giving two-cell rows. The Alternate argument is toggled by hand on each
                    ' line.
                    SB.Append(AddHTMLTableItem("Login Name", Formx.lblLoginName.Text, True, False, True, False, False))

                    SB.Append(AddHTMLTableItem("First Name", Formx.lblFirstName.Text, True, True, True, False, False))
                    SB.Append(AddHTMLTableItem("Last Name", Formx.lblLastName.Text, True, False, True, False, False))

                    SB.Append(AddHTMLTableItem("Display Name", Formx.lblDisplayName.Text, True, True, True, False, False))
                    SB.Append(AddHTMLTableItem("Job Title", Formx.lblJobTitle.Text, True, False, True, False, False))

                    SB.Append(AddHTMLTableItem("Division", Formx.lblDivision.Text, True, True, True, False, False))
                    SB.Append(AddHTMLTableItem("Department", Formx.lblDepartment.Text, True, False, True, False, False))

                    SB.Append(AddHTMLTableItem("Manager", Formx.lblManager.Text, True, True, True, False, False))
                    SB.Append(AddHTMLTableItem("Phone Number", Formx.lblPhoneNumber.Text, True, False, True, False, False))

                    SB.Append(AddHTMLTableItem("Mobile Phone Number", Formx.lblMobilePhoneNumber.Text, True, True, True, False, False))
                    SB.Append(AddHTMLTableItem("Email Address", Formx.lblEmailAddress.Text, True, False, True, False, False))

                    SB.Append(AddHTMLTableItem("Last Logon", Formx.lblLastLogon.Text, True, True, True, False, False))
                    SB.Append(AddHTMLTableItem("Account Locked", Formx.lblAccountLocked.Text, True, False, True, False, False))

                    SB.Append("</table>")
                End If
            End If

            ' ========================================================================================

            If chkShowDiskDrives.Checked Then
                If Not Formx.lvwDisks.Items.Count = 0 Then
                    SB.Append(AddHTMLHeaderItem("Disk Drive Details"))
                    SB.Append("<font size=""3""><table id=""software"">")
                    ' HeaderRow together with ItemOnly makes eight th cells. Only the first opens
                    ' the row and only the last closes it, so they form one header row matching
                    ' the eight columns written per drive.
                    SB.Append(AddHTMLTableItem("Letter", "", True, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Description", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Size (MB)", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Free Space (MB)", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Volume Name", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("File System", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Serial No.", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Bitlocker Capable", "", False, False, True, True, True))
                    For Item = 0 To Formx.lvwDisks.Items.Count - 1
                        ' Only drives whose file system column reads exactly NTFS, FAT or FAT32
                        ' get a chart image in the first column. Any other drive shows its letter
                        ' text there instead.
                        If Formx.lvwDisks.Items(Item).SubItems(5).Text = "NTFS" Or _
                                Formx.lvwDisks.Items(Item).SubItems(5).Text = "FAT" Or _
                                Formx.lvwDisks.Items(Item).SubItems(5).Text = "FAT32" Then
                            ' The picture box size is saved and forced to 264 by 459 while the
                            ' chart is drawn and saved. It is restored afterwards, so the form's
                            ' own layout is unchanged.
                            Dim Height As Integer = Formx.picDrive.Height
                            Dim Width As Integer = Formx.picDrive.Width
                            Formx.picDrive.Height = 264
                            Formx.picDrive.Width = 459
                            ' The size column is converted with CDbl. A non-numeric value throws,
                            ' which ends the whole report through the outer Catch.
                            Formx.DoADrive(Formx.txtComputer.Text, Formx.lvwDisks.Items(Item).Text, CDbl(Formx.lvwDisks.Items(Item).SubItems(2).Text))
                            ' The image file name is the computer name plus the first character of
                            ' the drive text. It is saved into the same folder as the HTML file,
                            ' so the relative img src below resolves. Two drives sharing a first
                            ' character would overwrite each other's image.
                            Formx.picDrive.Image.Save(System.IO.Path.Combine(System.Environment.GetEnvironmentVariable("TEMP"), "JaltaTia", Formx.txtComputer.Text & _
                                    Formx.lvwDisks.Items(Item).Text.Substring(0, 1) & ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)
                            SB.Append("<td>")
                            SB.Append("<img src=""" & Formx.txtComputer.Text & Formx.lvwDisks.Items(Item).Text.Substring(0, 1) & ".jpg"" alt=""Drive History"" />" & "</td>" & vbCrLf)
                            Formx.picDrive.Height = Height
                            Formx.picDrive.Width = Width
                        Else
                            SB.Append("<td>" & Formx.lvwDisks.Items(Item).Text & "</td>")
                        End If
                        ' Columns 1 and 2 are tested by length and columns 3 to 7 against an empty
                        ' string. Both give a placeholder cell when the text is empty.
                        If Formx.lvwDisks.Items(Item).SubItems(1).Text.Length > 0 Then
                            SB.Append("<td>" & Formx.lvwDisks.Items(Item).SubItems(1).Text & "</td>")
                        Else
                            SB.Append("<td>&nbsp;</td>")
                        End If
                        If Formx.lvwDisks.Items(Item).SubItems(2).Text.Length > 0 Then
                            SB.Append("<td>" & Formx.lvwDisks.Items(Item).SubItems(2).Text & "</td>")
                        Else
                            SB.Append("<td>&nbsp;</td>")
                        End If
                        If Not Formx.lvwDisks.Items(Item).SubItems(3).Text = "" Then
                            SB.Append("<td>" & Formx.lvwDisks.Items(Item).SubItems(3).Text & "</td>")
                        Else
                            SB.Append("<td>&nbsp;</td>")
                        End If
                        If Not Formx.lvwDisks.Items(Item).SubItems(4).Text = "" Then
                            SB.Append("<td>" & Formx.lvwDisks.Items(Item).SubItems(4).Text & "</td>")
                        Else
                            SB.Append("<td>&nbsp;</td>")
                        End If
                        If Not Formx.lvwDisks.Items(Item).SubItems(5).Text = "" Then
                            SB.Append("<td>" & Formx.lvwDisks.Items(Item).SubItems(5).Text & "</td>" & vbCrLf)
                        Else
                            SB.Append("<td>&nbsp;</td>")
                        End If
                        If Not Formx.lvwDisks.Items(Item).SubItems(6).Text = "" Then
                            SB.Append("<td>" & Formx.lvwDisks.Items(Item).SubItems(6).Text & "</td>" & vbCrLf)
                        Else
                            SB.Append("<td>&nbsp;</td>")
                        End If
                        If Not Formx.lvwDisks.Items(Item).SubItems(7).Text = "" Then
                            ' Column 7 is the last of the eight, so this cell also closes the
                            ' drive's row.
                            SB.Append("<td>" & Formx.lvwDisks.Items(Item).SubItems(7).Text & "</td></tr>" & vbCrLf)
                        Else
                            SB.Append("<td>&nbsp;</td></tr>")
                        End If
                    Next

                    SB.Append("</table>" & vbCrLf)

                End If
            End If

            ' ========================================================================================
            If chkShowSoftware.Checked Then
                If Not Formx.lvwSoftware.Items.Count = 0 Then
                    SB.Append(AddHTMLHeaderItem("Software"))
                    SB.Append("<font size=""3""><table id=""software"">")
                    ' The header row has six columns to match the item text plus subitems 1 to 5
                    ' written for each program.
                    SB.Append(AddHTMLTableItem("Program", "", True, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Version", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Location", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Serial Number", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Registered Company", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Registered User", "", False, False, True, True, True))
                    For Item = 0 To Formx.lvwSoftware.Items.Count - 1
                        ' IsDivisible(Item, 2) stripes the rows. Row 0 is even and gets the alt
                        ' class, row 1 does not, row 2 does, and so on.
                        SB.Append(AddHTMLTableItem("", Formx.lvwSoftware.Items(Item).Text, True, IsDivisible(Item, 2), False, False, True))
                        SB.Append(AddHTMLTableItem("", Formx.lvwSoftware.Items(Item).SubItems(1).Text, False, IsDivisible(Item, 2), False, False, True))
                        SB.Append(AddHTMLTableItem("", Formx.lvwSoftware.Items(Item).SubItems(2).Text, False, IsDivisible(Item, 2), False, False, True))
                        SB.Append(AddHTMLTableItem("", Formx.lvwSoftware.Items(Item).SubItems(3).Text, False, IsDivisible(Item, 2), False, False, True))
                        SB.Append(AddHTMLTableItem("", Formx.lvwSoftware.Items(Item).SubItems(4).Text, False, IsDivisible(Item, 2), False, False, True))
                        SB.Append(AddHTMLTableItem("", Formx.lvwSoftware.Items(Item).SubItems(5).Text, False, IsDivisible(Item, 2), True, False, True))
                    Next
                    SB.Append("</table>" & vbCrLf)
                End If
            End If
            ' ========================================================================================
            If chkShowServices.Checked Then
                If Not Formx.lvwServices.Items.Count = 0 Then
                    SB.Append(AddHTMLHeaderItem("Services"))
                    SB.Append("<font size=""3""><table id=""software"">")
                    SB.Append(AddHTMLTableItem("Service Name", "", True, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Startup", "", False, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Account", "", False, False, True, True, True))
                    For Item = 0 To Formx.lvwServices.Items.Count - 1
                        ' The three columns come from subitems 1, 3 and 4. Subitems 0 and 2 of the
                        ' service list are not shown in the report.
                        SB.Append(AddHTMLTableItem("", Formx.lvwServices.Items(Item).SubItems(1).Text, True, IsDivisible(Item, 2), False, False, True))
                        SB.Append(AddHTMLTableItem("", Formx.lvwServices.Items(Item).SubItems(3).Text, False, IsDivisible(Item, 2), False, False, True))
                        SB.Append(AddHTMLTableItem("", Formx.lvwServices.Items(Item).SubItems(4).Text, False, IsDivisible(Item, 2), True, False, True))
                    Next
                    SB.Append("</table>" & vbCrLf)
                End If
            End If
            ' ========================================================================================

            If chkShowHistory.Checked Then
                If Not Formx.lvwHistory.Items.Count = 0 Then
                    SB.Append(AddHTMLHeaderItem("History"))
                    SB.Append("<font size=""3""><table id=""software"">")
                    SB.Append(AddHTMLTableItem("Date", "", True, False, False, True, True))
                    SB.Append(AddHTMLTableItem("Action", "", False, False, True, True, True))
                    For Item = 0 To Formx.lvwHistory.Items.Count - 1
                        ' The date comes from the item text and the action from subitem 1, giving
                        ' one two-cell row per history entry.
                        SB.Append(AddHTMLTableItem("", Formx.lvwHistory.Items(Item).Text, True, IsDivisible(Item, 2), False, False, True))
                        SB.Append(AddHTMLTableItem("", Formx.lvwHistory.Items(Item).SubItems(1).Text, False, IsDivisible(Item, 2), True, False, True))
                    Next
                    SB.Append("</table>")
                End If
            End If
            ' ========================================================================================
            If chkShowSignatureBoxes.Checked Then
                SB.Append(AddHTMLHeaderItem("Signature for receiving a computer"))
                SB.Append("<font size=""3""><table id=""software"">")
                ' Three empty full-width rows leave writing space above the signature lines.
                SB.Append("<tr><td colspan = ""4"">&nbsp;</td></tr>" & vbCrLf)
                SB.Append("<tr><td colspan = ""4"">&nbsp;</td></tr>" & vbCrLf)
                SB.Append("<tr><td colspan = ""4"">&nbsp;</td></tr>" & vbCrLf)
                ' The four columns pair a date line with a signature line for the receiver, then
                ' the same again for the IT side. The labels on the next row line up under them.
                SB.Append("<tr><td>________________</td><td>__________________________________</td><td>________________</td><td>__________________________________</td></tr>" & vbCrLf)
                SB.Append("<tr><td><b>Date</b></td><td><b>Signature (Receiver of computer)</b></td><td><b>Date</b></td><td><b>Signature (IT/Responsible)</b></td></tr>")
                SB.Append("</table>")
            End If

            ' The file is overwritten on every run, not appended to. The TEMP\JaltaTia folder must
            ' already exist, and it is created before this method is called.
            Dim sw As New StreamWriter(System.Environment.GetEnvironmentVariable("TEMP") & "\JaltaTia\ReportComputer.html", False)
            ' TextWriter.Write(Object) writes the builder's ToString result, which is the full
            ' document.
            sw.Write(SB)
            sw.Close()
            If Not sw Is Nothing Then
                sw.Dispose()
            End If
            FilePath = System.Environment.GetEnvironmentVariable("TEMP") & "\JaltaTia\\ReportComputer.html"
            ' Starting the HTML file path hands it to the shell, which opens it in the program
            ' associated with .html files.
            System.Diagnostics.Process.Start(FilePath)

        Catch ex As Exception
        Finally
            ' These run on success and on failure alike, so the cursor and buttons are always
            ' restored before the form closes.
            Me.Cursor = Cursors.Default
            EnableButtons(True)
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when x leaves no remainder on division by d; used for row striping. If d is
    ''' zero, the error is skipped and the function returns its default of False.
    ''' </summary>
    Function IsDivisible(ByVal x As Integer, ByVal d As Integer) As Boolean

        On Error Resume Next
        Return x Mod d = 0

    End Function

    ''' <summary>
    ''' Does nothing when no computer name is entered. Because of On Error Resume Next, a failure in
    ''' copying files or creating the folder does not stop the report from being attempted.
    ''' </summary>
    Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click

        On Error Resume Next

        If Formx.txtComputer.Text = "" Then
            Exit Sub
        End If

        ' Buttons and check boxes are disabled here and re-enabled only in the Finally block of
        ' WriteComputerReport, which also closes the form.
        EnableButtons(False)

        CopyFiles()
        ' The folder must exist before WriteComputerReport saves drive images and the HTML file
        ' into it. CreateDirectory does nothing if the folder is already there.
        System.IO.Directory.CreateDirectory(System.Environment.GetEnvironmentVariable("TEMP") & "\JaltaTia")

        Me.Cursor = Cursors.WaitCursor

        WriteComputerReport()

    End Sub

    ''' <summary>
    ''' Only direct children of the form are visited, so controls inside panels or group boxes are
    ''' left alone. Matching uses the exact type name, so classes derived from CheckBox or Button
    ''' are not affected either.
    ''' </summary>
    Private Sub EnableButtons(ByVal Enable As Boolean)

        On Error Resume Next

        For Item As Short = 0 To Me.Controls.Count - 1
            If Me.Controls(Item).GetType.ToString = "System.Windows.Forms.CheckBox" Then
                Me.Controls(Item).Enabled = Enable
            ElseIf Me.Controls(Item).GetType.ToString = "System.Windows.Forms.Button" Then
                Me.Controls(Item).Enabled = Enable
            End If
        Next

    End Sub
End Class
