' Builds an HTML software report in a CSAssetDB folder under TEMP and opens it. ReportSoftwareNew
' counts and reads SoftwareList rows, optionally filtered by a name substring, and writes one
' index row per product. Before each row it calls CreateSubEntry, which queries Computersoftware
' for that product and writes a detail page named after the SoftwareInt value. The index links to
' each page by relative path, so all files land in one folder. Both builders collect markup in a
' StringBuilder and write it from a Finally block, so a page that an exception stops part way is
' still written, with the error appended.
Imports System.Text
Imports System.Data.SqlClient
Imports System.IO

Module modNewSoftwareReport

    ''' <summary>
    ''' SoftFilter is matched anywhere in SoftwareName, and an empty string lists every product.
    ''' TSSL shows the running percentage and is reset to Ready however the routine ends.
    ''' </summary>
    Public Sub ReportSoftwareNew(ByVal SoftFilter As String, ByVal TSSL As ToolStripStatusLabel)

        Dim rsSW As SqlClient.SqlDataReader = Nothing
        Dim OutputBuilder As StringBuilder
        Dim TotCount As Integer

        ' Shared output folder for the index and every detail page, which keeps the relative links
        ' in the index resolvable.
        Dim OutDir As String = Environment.GetEnvironmentVariable("TEMP") & "\" & "CSAssetDB" & "\"

        OutputBuilder = New StringBuilder

        Dim ResultsCount As Integer = 0

        frmSoftwareReportFilter.Cursor = Cursors.WaitCursor

        Try

            ' A failure to create the folder is ignored here. If the folder is missing, the
            ' StreamWriter in the Finally fails instead, inside its own Catch.
            Try
                If (System.IO.Directory.Exists(OutDir) = False) Then
                    Directory.CreateDirectory(OutDir)
                End If
            Catch ex As Exception

            End Try

            If Not SoftFilter.Length = 0 Then
                ' Single quotes are doubled so the filter text stays inside the quoted LIKE
                ' pattern. The raw filter is kept for the HTML-encoded heading.
                Dim SafeFilter As String = SoftFilter.Replace("'", "''")
                ' TotCount is the divisor for the progress percentage. It counts every matching
                ' name, while the reader also drops rows whose ShowInReport is '0', so the shown
                ' percentage can finish below 100%.
                TotCount = GetSQLField("Select Count (SoftwareInt) from SoftwareList with (NOLOCK) where SoftwareName like '%" & SafeFilter & "%'")
                rsSW = ModSQL.GetSQLDataReader("Select * from SoftwareList with (NOLOCK) where (Softwarename like '%" & SafeFilter & "%') and (ShowInReport <> '0') ORDER BY SoftwareName")
            Else
                TotCount = GetSQLField("Select Count (SoftwareInt) from SoftwareList with (NOLOCK)")
                rsSW = ModSQL.GetSQLDataReader("Select * from SoftwareList with (NOLOCK) where ShowInReport <> '0' ORDER BY SoftwareName")
            End If

            ' CreateSubEntry writes the same header and CSS. The #software rules style the table,
            ' and tr.alt gives every second row its shaded background.
            OutputBuilder.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">")
            OutputBuilder.Append("<html lang=""en-US"" xml:lang=""en-US"" xmlns=""http://www.w3.org/1999/xhtml"">")
            OutputBuilder.Append("<head>")
            OutputBuilder.Append("<title>AssetDB Software Report</title>")
            OutputBuilder.Append("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />")
            OutputBuilder.Append("<style type=""text/css"">")

            OutputBuilder.Append("#software")
            OutputBuilder.Append("{")
            OutputBuilder.Append("font-family:Calibri, Arial, Helvetica, sans-serif;")
            OutputBuilder.Append("width:100%;")
            OutputBuilder.Append("border-collapse:collapse;")
            OutputBuilder.Append("}")
            OutputBuilder.Append("#software td, #software th ")
            OutputBuilder.Append("{")
            OutputBuilder.Append("font-size:1;")
            OutputBuilder.Append("border:1px solid #7ba0cd;")
            OutputBuilder.Append("padding:3px 7px 2px 7px;")
            OutputBuilder.Append("}")
            OutputBuilder.Append("#software th ")
            OutputBuilder.Append("{")
            OutputBuilder.Append("font-size:1.4em;")
            OutputBuilder.Append("text-align:left;")
            OutputBuilder.Append("padding-top:5px;")
            OutputBuilder.Append("padding-bottom:4px;")
            OutputBuilder.Append("background-color:#4f81bd;")
            OutputBuilder.Append("color:#fff;")
            OutputBuilder.Append("}")
            OutputBuilder.Append("#software tr.alt td ")
            OutputBuilder.Append("{")
            OutputBuilder.Append("color:#000;")
            OutputBuilder.Append("background-color:#d3dfee;")
            OutputBuilder.Append("}")

            OutputBuilder.Append("</style>")
            OutputBuilder.Append("</head>")

            OutputBuilder.Append("<body>")
            OutputBuilder.Append("")

            OutputBuilder.Append("<p><font face=Calibri, Arial, Helvetica, sans-serif><font size=""6""><center><b>AssetDB Software Report</b></center></p>")
            OutputBuilder.Append("<p><font size=""2"">The information contained in this report is obtained from the database. The results may not be fully accurate due to computers missing from the database; out of date scans; or incorrect information for whatever reason. Therefore, this report can only be considered a guide to the software installed and should not be considered to constitute licencing compliance.</p>")
            OutputBuilder.Append("<p>" & Now().ToString("f") & "</p>")
            ' The filter is shown between % signs to mirror the LIKE pattern. HtmlEncode keeps
            ' markup characters in it from being read as tags.
            OutputBuilder.Append("<p>Filter: %" & System.Net.WebUtility.HtmlEncode(SoftFilter) & "%</p>")

            OutputBuilder.Append("<font size=""3"">")

            OutputBuilder.Append("<table id=""software"">")
            OutputBuilder.Append("<tr>")

            OutputBuilder.Append("  <th>Software</th>")
            OutputBuilder.Append("  <th>Version</th>")
            OutputBuilder.Append("  <th>Install Count</th>")
            OutputBuilder.Append("  <th>Licences</th>")
            OutputBuilder.Append("  <th>Difference</th>")

            OutputBuilder.Append("</tr>")

            ' Even flips on each row: the first row is plain, the second gets class alt, and so
            ' on.
            Dim Even As Boolean = False

            Dim InstallCount As Integer
            Dim Licencecount As Integer

            ' Rows are read only when ModSQL.SafeDataReader returns True; otherwise the table
            ' keeps just its header row.
            If ModSQL.SafeDataReader(rsSW) = True Then
                Do While rsSW.Read
                    ' The percentage uses the count before this row is added, so the first row
                    ' shows 00.00%; with TotCount 200, the 51st row shows 25.00%. DoEvents lets
                    ' the label repaint inside the loop.
                    TSSL.Text = "Generating Results : " & Format(ResultsCount / TotCount, "00.00%")
                    Application.DoEvents()

                    ResultsCount += 1

                    ' The detail page is written before its index row. Any failure inside it is
                    ' noted on that page, and the index row still links to it.
                    CreateSubEntry(ModSQL.SafeDataItem(rsSW, "SoftwareInt"), ModSQL.SafeDataItem(rsSW, "SoftwareName"), ModSQL.SafeDataItem(rsSW, "SoftwareVersion"))

                    If Even = False Then
                        OutputBuilder.Append("<tr>")
                        Even = True
                    Else
                        OutputBuilder.Append("<tr class=""alt"">")
                        Even = False
                    End If

                    ' The link target is the SoftwareInt.html file that CreateSubEntry has just
                    ' written for this row.
                    OutputBuilder.Append("<td>" & "<a href=""" & ModSQL.SafeDataItem(rsSW, "SoftwareInt") & ".html"">" & ModSQL.SafeDataWebItem(rsSW, "SoftwareName") & "</a></td>")
                    OutputBuilder.Append("<td>" & ModSQL.SafeDataWebItem(rsSW, "SoftwareVersion") & "</td>")
                    OutputBuilder.Append("<td>" & ModSQL.SafeDataWebItem(rsSW, "InstallCount") & "</td>")

                    ' The raw values are read into Integers for the difference, while the cells
                    ' beside them show the web-formatted strings.
                    InstallCount = ModSQL.SafeDataItem(rsSW, "InstallCount")
                    Licencecount = ModSQL.SafeDataItem(rsSW, "LicenceCount")

                    OutputBuilder.Append("<td>" & ModSQL.SafeDataWebItem(rsSW, "LicenceCount") & "</td>")
                    ' Licences minus installs, so 10 licences and 12 installs print -2.
                    OutputBuilder.Append("<td>" & Licencecount - InstallCount & "</td>")

                    OutputBuilder.Append("</tr>")

                Loop
            End If

            ' Exit Sub still runs the Finally, which writes and opens the report.
            Exit Sub

        Catch ex As Exception

            ' The note follows whatever rows were already appended, and the Finally writes that
            ' partial page.
            OutputBuilder.Append("<p><b>This report is incomplete. An error occurred while it was being built: " & System.Net.WebUtility.HtmlEncode(ex.Message) & "</b></p>")
            Exit Sub

        Finally
            ' This block runs on success, on early exit and on error. It resets the cursor and
            ' status, writes the file, starts it with Process.Start, and closes the reader last.
            frmSoftwareReportFilter.Cursor = Cursors.Default
            TSSL.Text = "Ready"
            Try
                ' False overwrites any earlier ReportSoftware.html. A failed write is ignored, and
                ' Process.Start is still given the path.
                Dim outputFile As New StreamWriter(OutDir & "\" & "ReportSoftware.html", False)

                outputFile.WriteLine(OutputBuilder.ToString)
                outputFile.Close()
                outputFile.Dispose()
            Catch ex As Exception

            End Try

            Dim DumpGrab As String = OutDir & "\" & "ReportSoftware.html"

            System.Diagnostics.Process.Start(DumpGrab)

            If Not rsSW Is Nothing Then rsSW.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs once per index row. SoftwareInt is both the query key and the file name, so rows
    ''' sharing a SoftwareInt write the same page, and the later one wins.
    ''' </summary>
    Private Sub CreateSubEntry(ByVal SoftwareInt As Integer, ByVal SoftwareName As String, ByVal Version As String)

        Dim rsSW As SqlClient.SqlDataReader = Nothing
        Dim OutputBuilder As New StringBuilder
        Dim Even As Boolean

        Dim OutDir As String = Environment.GetEnvironmentVariable("TEMP") & "\" & "CSAssetDB" & "\"

        Try

            ' SoftwareInt is an Integer, so the only text placed between the quotes is digits and
            ' a possible sign.
            rsSW = GetSQLDataReader("Select * from Computersoftware with (NOLOCK) where Software='" & SoftwareInt & "'")

            OutputBuilder.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">")
            OutputBuilder.Append("<html lang=""en-US"" xml:lang=""en-US"" xmlns=""http://www.w3.org/1999/xhtml"">")
            OutputBuilder.Append("<head>")
            OutputBuilder.Append("<title>AssetDB Software Report</title>")
            OutputBuilder.Append("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />")
            OutputBuilder.Append("<style type=""text/css"">")

            OutputBuilder.Append("#software")
            OutputBuilder.Append("{")
            OutputBuilder.Append("font-family:Calibri, Arial, Helvetica, sans-serif;")
            OutputBuilder.Append("width:100%;")
            OutputBuilder.Append("border-collapse:collapse;")
            OutputBuilder.Append("}")
            OutputBuilder.Append("#software td, #software th ")
            OutputBuilder.Append("{")
            OutputBuilder.Append("font-size:1;")
            OutputBuilder.Append("border:1px solid #7ba0cd;")
            OutputBuilder.Append("padding:3px 7px 2px 7px;")
            OutputBuilder.Append("}")
            OutputBuilder.Append("#software th ")
            OutputBuilder.Append("{")
            OutputBuilder.Append("font-size:1.4em;")
            OutputBuilder.Append("text-align:left;")
            OutputBuilder.Append("padding-top:5px;")
            OutputBuilder.Append("padding-bottom:4px;")
            OutputBuilder.Append("background-color:#4f81bd;")
            OutputBuilder.Append("color:#fff;")
            OutputBuilder.Append("}")
            OutputBuilder.Append("#software tr.alt td ")
            OutputBuilder.Append("{")
            OutputBuilder.Append("color:#000;")
            OutputBuilder.Append("background-color:#d3dfee;")
            OutputBuilder.Append("}")

            OutputBuilder.Append("</style>")
            OutputBuilder.Append("</head>")

            OutputBuilder.Append("<body>")
            OutputBuilder.Append("")

            OutputBuilder.Append("<p><font face=Calibri, Arial, Helvetica, sans-serif><font size=""6""><center><b>AssetDB Software Report</b></center></p>")

            ' Name and version are HTML-encoded into one subtitle joined by a colon: name App and
            ' version 2.1 show as App:2.1.
            OutputBuilder.Append("<p><font face=Calibri, Arial, Helvetica, sans-serif><font size=""4""><center><b>" & System.Net.WebUtility.HtmlEncode(SoftwareName) & ":" & System.Net.WebUtility.HtmlEncode(Version) & "</b></center></p>")

            OutputBuilder.Append("<p><font size=""2"">The information contained in this report is obtained from the database. The results may not be fully accurate due to computers missing from the database; out of date scans; or incorrect information for whatever reason. Therefore, this report can only be considered a guide to the software installed and should not be considered to constitute licencing compliance.</p>")
            OutputBuilder.Append("<p>" & Now().ToString("f") & "</p>")

            OutputBuilder.Append("<font size=""3"">")

            OutputBuilder.Append("<table id=""software"">")
            OutputBuilder.Append("<tr>")

            OutputBuilder.Append("  <th>Computer</th>")
            OutputBuilder.Append("  <th>Install Location</th>")
            OutputBuilder.Append("  <th>Product ID</th>")
            OutputBuilder.Append("  <th>Registered Company</th>")
            OutputBuilder.Append("  <th>Registered Owner</th>")
            OutputBuilder.Append("  <th>Uninstall String</th>")

            OutputBuilder.Append("</tr>")

            ' Row shading restarts with a plain row on each detail page.
            Even = False

            If ModSQL.SafeDataReader(rsSW) = True Then
                Do While rsSW.Read

                    If Even = False Then
                        OutputBuilder.Append("<tr>")
                        Even = True
                    Else
                        OutputBuilder.Append("<tr class=""alt"">")
                        Even = False
                    End If

                    OutputBuilder.Append("<td>" & ModSQL.SafeDataWebItem(rsSW, "Computer") & "</td>")
                    OutputBuilder.Append("<td>" & ModSQL.SafeDataWebItem(rsSW, "Location") & "</td>")
                    OutputBuilder.Append("<td>" & ModSQL.SafeDataWebItem(rsSW, "ProductId") & "</td>")
                    OutputBuilder.Append("<td>" & ModSQL.SafeDataWebItem(rsSW, "RegisteredCompany") & "</td>")
                    OutputBuilder.Append("<td>" & ModSQL.SafeDataWebItem(rsSW, "RegisteredOwner") & "</td>")
                    ' The uninstall cell reads the column named UnininstallString, as spelled.
                    OutputBuilder.Append("<td>" & ModSQL.SafeDataWebItem(rsSW, "UnininstallString") & "</td>")


                    OutputBuilder.Append("</tr>")

                Loop
            End If

            ' Exit Sub still runs the Finally, so the page is written before control returns to
            ' the index loop.
            Exit Sub

        Catch ex As Exception

            ' The exception ends here instead of propagating, so ReportSoftwareNew goes on to the
            ' next product.
            OutputBuilder.Append("<p><b>This page is incomplete. An error occurred while it was being built: " & System.Net.WebUtility.HtmlEncode(ex.Message) & "</b></p>")
            Exit Sub

        Finally
            Try
                ' One file per product, overwritten each run. A failed write is ignored, leaving
                ' any earlier page in place.
                Dim outputFile As New StreamWriter(OutDir & "\" & SoftwareInt & ".html", False)

                outputFile.WriteLine(OutputBuilder.ToString)
                outputFile.Close()
                outputFile.Dispose()
            Catch ex As Exception

            End Try

            If Not rsSW Is Nothing Then rsSW.Close()
        End Try
    End Sub

End Module
