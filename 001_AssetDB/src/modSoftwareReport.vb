''' <summary>
''' Keeps the installed-software data tidy and reports on it. Two sweeps delete Software and
''' xSoftware rows whose computer is no longer in Asset, and ReportSoftware writes a linked set of
''' HTML pages into a CSAssetDB folder under TEMP. The report runs one joined Asset/Software query
''' several times through the shared SQLSelect, RSTAsset and myDataReader: it first lists the
''' computers, then writes one page per computer, then folds every '^'-separated, '§'-delimited
''' software line into the module-level NewSoftwareListSection array, keyed by name plus version.
''' That array then drives one page per software entry and a sorted summary page with install counts
''' and, when no computer filter is typed, licence figures from GetLicenceCount. Page file names and
''' links both go through StripColon so they agree, and the helper queries replace SQLSelect and
''' myDataReader, so they are only called once the main reader is no longer being read.
''' </summary>
Module modSoftwareReport
    ''' <summary>
    ''' Software names whose SoftwareList row has ShowInReport = 0, refilled on each ReportSoftware
    ''' run. They are compared by exact text with the consolidated summary names, so a versioned
    ''' entry is only hidden when it is listed with its ' (V:...)' suffix.
    ''' </summary>
    Private DontReport() As String
    ''' <summary>
    ''' One consolidated software entry. Name is the display key (the bare name, or the name plus '
    ''' (V:version)'), Number is the install count, and Details gets one
    ''' 'computer§version§location§key§company§user§^§' record per install, appended in reader
    ''' order.
    ''' </summary>
    Private Structure CountEm
        Dim Name As String
        Dim Number As Integer
        Dim Details As String
    End Structure
    ''' <summary>
    ''' Scratch array shared by two passes. Per computer it holds that computer's sorted software
    ''' lines; for the summary it holds 'Name§Number' strings, sorted so that versions of one
    ''' product sit next to each other.
    ''' </summary>
    Private gArray() As String
    ''' <summary>
    ''' Consolidated entries, filled contiguously from index 0. The first slot with an empty Name
    ''' marks the end of the used part, and the search in pass 3 relies on that to know where to add
    ''' a new entry.
    ''' </summary>
    Private NewSoftwareListSection() As CountEm
    ''' <summary>
    ''' Both lists are loaded in full and both readers closed before any delete runs, so no delete
    ''' is issued while a reader is open. Any exception ends the sweep silently and also skips the
    ''' call to RemoveOldSoftwareEntriesFromDB2.
    ''' </summary>
    Public Sub RemoveOldSoftwareEntriesFromDB()
        'goes through the database removing entries for 
        'computers that no longer exist in the database
    Dim CompArray As New ArrayList
Dim strTemp As String
Dim varTemp As String
Dim m_DataReader As SqlClient.SqlDataReader
Dim s_DataReader As SqlClient.SqlDataReader
    Try
        'get all computers in remaining
            m_DataReader = GetSQLDataReader("Select Computer from Asset")
        ' Rows are only read when SafeDataReader returns True. Otherwise CompArray stays empty,
        ' nothing can match below, and every computer found in Software is deleted.
        If SafeDataReader(m_DataReader) = True Then
            Do While m_DataReader.Read
                CompArray.Add(SafeDataItem(m_DataReader, "Computer"))
            Loop
        End If
        ' Closed before the next GetSQLDataReader call, so only one of the two readers is open at
        ' a time.
        If Not m_DataReader Is Nothing Then
            m_DataReader.Close()
        End If


        Dim SoftArray As New ArrayList
            ' Not DISTINCT, so a computer with several Software rows appears several times and the
            ' same DELETE can be sent again. A repeat matches no rows that remain.
            s_DataReader = GetSQLDataReader("Select SoftComputer from Software")
            If SafeDataReader(s_DataReader) = True Then
                Do While s_DataReader.Read()
                    SoftArray.Add(SafeDataItem(s_DataReader, "SoftComputer"))
                Loop
        End If
        If Not s_DataReader Is Nothing Then
            s_DataReader.Close()
        End If
        ' Nested linear scan: each software computer is compared with every Asset computer, so the
        ' cost grows with the product of the two row counts. DoEvents keeps the window responsive
        ' during the scan.
        For Each varTemp In SoftArray
            System.Windows.Forms.Application.DoEvents()
            For Each strTemp In CompArray
                System.Windows.Forms.Application.DoEvents()
        ' A single exact match jumps past the delete. Only software computers with no match in
        ' Asset reach the SingleCommand line.
        If strTemp = varTemp Then
            GoTo NextOne 'Required to be on the safe side
        End If
            Next

            'if we dont find a match for the software in the DB and software list
            'then we delete it from the database
            SingleCommand("Delete from Software where SoftComputer ='" & Replace(varTemp, "'", "''") & "'")
NextOne:    Next
        ' Reached only when the first sweep finishes without an exception.
        RemoveOldSoftwareEntriesFromDB2()

    Catch ex As Exception

    End Try
End Sub
    ''' <summary>
    ''' Same sweep against xSoftware. Here the computer list is DISTINCT, so each orphaned computer
    ''' gets exactly one DELETE.
    ''' </summary>
    Public Sub RemoveOldSoftwareEntriesFromDB2()
        'goes through the database removing entries for 
        'computers that no longer exist in the database
        Dim CompArray As New ArrayList
        Dim strTemp As String
        Dim varTemp As String
        Dim m_DataReader As SqlClient.SqlDataReader
        Dim s_DataReader As SqlClient.SqlDataReader
        Try
            'get all computers in remaining
            m_DataReader = GetSQLDataReader("Select Computer from Asset")
            If SafeDataReader(m_DataReader) = True Then
                Do While m_DataReader.Read
                    CompArray.Add(SafeDataItem(m_DataReader, "Computer"))
                Loop
            End If
            If Not m_DataReader Is Nothing Then
                m_DataReader.Close()
            End If

            Dim SoftArray As New ArrayList
            'get all the computers in software table
            s_DataReader = GetSQLDataReader("SELECT DISTINCT SoftComputer FROM xSoftware")
            If SafeDataReader(s_DataReader) = True Then
                Do While s_DataReader.Read()
                    SoftArray.Add(SafeDataItem(s_DataReader, "SoftComputer"))
                Loop
            End If
            If Not s_DataReader Is Nothing Then
                s_DataReader.Close()
            End If
            ' As in the first sweep, an empty CompArray leaves nothing to match, so every computer
            ' listed in xSoftware would be deleted.
            For Each varTemp In SoftArray
                System.Windows.Forms.Application.DoEvents()
                For Each strTemp In CompArray
                    System.Windows.Forms.Application.DoEvents()
                    If strTemp = varTemp Then
                        GoTo NextOne 'Required to be on the safe side
                    End If
                Next

                'if we dont find a match for the software in the DB and software list
                'then we delete it from the database
                SingleCommand("Delete from xSoftware where SoftComputer ='" & Replace(varTemp, "'", "''") & "'")
NextOne:        Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' SoftFilter is a ';'-separated list of name fragments. An empty string still splits into one
    ''' empty fragment, so the query gets Software LIKE '%%' and no software is filtered out.
    ''' Progress for passes 1/5 to 5/5 is shown in frmSoftwareReportFilter's status label.
    ''' </summary>
    Public Sub ReportSoftware(ByVal SoftFilter As String)
        ' With On Error Resume Next a failing statement is skipped and the run carries on. A bad
        ' row or a short field list leaves that cell or page incomplete rather than stopping the
        ' report.
        On Error Resume Next
        'reports on the software in the database
        Dim cnt1 As Integer
        Dim cnt2 As Integer
        Dim cnt3 As Integer
        ' One builder serves every page. It is cleared with Remove(0, Length) and refilled before
        ' each file is written.
        Dim SBuilder As New System.Text.StringBuilder
        Dim sFileName As String
        Dim xMissingSomething As Boolean = False
        Dim sFilename2 As String
        Dim sFileName3 As String
        Dim ii As Integer
        Dim ii2 As Integer
        Dim ii3 As Integer
        Dim iii As Integer
        Dim sData As String
        Dim sArray() As String
        Dim sArray2() As String
        Dim sArray3() As String
        ' All pages are written into this folder and link to each other by bare file name, so the
        ' links only resolve while the pages stay together.
        Dim sPath As String = Environment.GetEnvironmentVariable("TEMP") & "\CSAssetDB\"
        Dim objWord As System.Object = Nothing
        Dim objDoc As System.Object = Nothing
        Dim Sfile As System.IO.StreamWriter
        Dim oSF As System.IO.StreamWriter


        cnt1 = 0
        cnt2 = 0
        cnt3 = 0
        objDoc = Nothing
        objWord = Nothing
        Dim SoftFilterArray() As String = Nothing
        ' tCount, Counter2 and ComparisonCount carry the licence arithmetic of pass 5 from one
        ' summary row to the next.
        Dim tCount As Integer
        Dim Counter2 As Integer = 0
        Dim ComparisonCount As Integer
        Dim intLicences As Integer
        Dim strLicences As String
        Dim tDifference As Integer
        Dim CompDetail As String
        Dim CompDetailArray() As String
        Dim cDetail() As String
        Dim sBreakDown() As String
        Dim SBreakDown2() As String
        Dim SBreakDown3() As String
        Dim sComputerUser As String
        Dim sFullSoftfilter As String
        Dim icount2 As Integer

        'copy all the files to the temp directory
        Call CopyFiles()

        '//////////////////////////////////////////////////////////////////////
        ' Find out how many entries we need to ignore
        '//////////////////////////////////////////////////////////////////////

        'get the count for ignore list
        SQLSelect = "SELECT COUNT(SoftwareName) FROM SoftwareList WHERE (ShowInReport = 0)"
        ' Every query in this method follows the same order: set SQLSelect, call RSTAsset, then
        ' read myDataReader. Each RSTAsset call replaces the previous reader.
        RSTAsset()
        If myDataReader.IsClosed = False Then
            If myDataReader.HasRows = True Then
                myDataReader.Read()
                ' ReDim to the count gives count + 1 slots; e.g. a count of 3 gives indices 0 to
                ' 3, the loop below fills 0 to 2, and slot 3 stays Nothing. If the count is DBNull
                ' or has no row, DontReport keeps its size and contents from a previous run.
                If myDataReader(0) IsNot DBNull.Value Then
                    'dim the array
                ReDim DontReport(CInt(myDataReader(0)))
                End If
            End If
        End If

        'read off the entries we need to ignore
        SQLSelect = "SELECT SoftwareName FROM SoftwareList WHERE (ShowInReport = 0)"
        RSTAsset()
        If myDataReader.IsClosed = False Then
            If myDataReader.HasRows = True Then
                Do While myDataReader.Read
                    If myDataReader(0) IsNot DBNull.Value Then
                        ' iii has not been used before this point, so it starts at 0. It is reused
                        ' as a loop counter further down.
                        DontReport(iii) = CStr(myDataReader(0))
                        iii += 1
                    End If
                Loop
            End If
        End If

        ' xMissingSomething is True only when no computer, IP or user filter is typed. It alone
        ' decides whether the summary shows the Licences and Difference columns.
        If Formx.txtFilter.Text.Length = 0 Then
            xMissingSomething = True
        End If
        ' Columns by position: 0 Computer, 1 Software (several '^'-separated lines), 2 OS, 3
        ' Service Pack, 4 OS Version, 5 Windows Directory, 6 OSSerial, 7 LoggedOn. The passes
        ' below read the columns by these indexes.
        SQLSelect = "SELECT ASSAss.Computer, ASSSoft.Software, ASSAss.OS, ASSAss.[Service Pack], ASSAss.[OS Version], ASSAss.[Windows Directory], ASSAss.OSSerial, ASSAss.LoggedOn FROM Asset ASSAss INNER JOIN Software ASSSoft ON ASSSoft.SoftComputer = ASSAss.Computer "
        ' A fresh 20001-slot array each run, which also discards the entries of any earlier
        ' report. Distinct name/version entries are stored from index 0 upward.
        ReDim NewSoftwareListSection(20000)
        frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report - Please Wait"
        System.Windows.Forms.Application.DoEvents()
        ' The typed text becomes a prefix match on the chosen column; e.g. LAB gives
        ' (ASSAss.Computer LIKE 'LAB%') AND, with the trailing AND left for the software clause
        ' that follows.
        If Formx.txtFilter.Text.Length > 0 Then
            If Formx.optComputer.Checked = True Then
                If InStr(SQLSelect, "WHERE") = 0 Then
                    SQLSelect = SQLSelect & " WHERE "
                End If
                SQLSelect = SQLSelect & "(ASSAss.Computer LIKE '" & Replace(Formx.txtFilter.Text, "'", "''") & "%') AND "
            ElseIf Formx.optIPAddress.Checked = True Then
                If InStr(SQLSelect, "WHERE") = 0 Then
                        SQLSelect = SQLSelect & " WHERE "
                    End If
                SQLSelect = SQLSelect & " (ASSAss.[IP Address] LIKE '" & Replace(Formx.txtFilter.Text, "'", "''") & "%') AND "
                ElseIf Formx.optUser.Checked = True Then
                    If InStr(SQLSelect, "WHERE") = 0 Then
                        SQLSelect = SQLSelect & " WHERE "
                    End If
                    SQLSelect = SQLSelect & "(ASSAss.LoggedOn LIKE '" & Replace(Formx.txtFilter.Text, "'", "''") & "%') AND "
                End If
            End If

        ' Split on ';'; e.g. 'Editor;Viewer' gives two fragments, and '' gives one empty fragment.
        SoftFilterArray = Split(SoftFilter, ";")

        If SoftFilter <> "" Then
            sFullSoftfilter = "Software Filter: "
            For iii = 0 To UBound(SoftFilterArray)
                sFullSoftfilter = sFullSoftfilter & SoftFilterArray(iii) & "; "
            Next
        End If


        ' Builds one bracketed OR group. With computer filter LAB and SoftFilter Editor;Viewer,
        ' the tail after the trim below reads (ASSAss.Computer LIKE 'LAB%') AND  ( (Software LIKE
        ' '%Editor%') OR (Software LIKE '%Viewer%')).
        For iii = 0 To UBound(SoftFilterArray)
            If InStr(SQLSelect, "WHERE") = 0 Then
                SQLSelect = SQLSelect & " WHERE "
            End If
            'selects software in the filter e.g. "Microsoft Office"
            SQLSelect = SQLSelect & If(iii = 0, " (", "") & " (Software LIKE '%" & Replace(SoftFilterArray(iii), "'", "''") & "%') OR"
        Next


        ' The software names are one bracketed OR list, so a computer filter before it holds for each of them.
        If Microsoft.VisualBasic.Right(SQLSelect, 3) = " OR" Then SQLSelect = Microsoft.VisualBasic.Left(SQLSelect, Len(SQLSelect) - 3) & ")"
        If Microsoft.VisualBasic.Right(SQLSelect, 4) = "AND " Then SQLSelect = Microsoft.VisualBasic.Left(SQLSelect, Len(SQLSelect) - 4)

        ' The same SQLSelect text is run again by each later RSTAsset call up to pass 4, because
        ' each pass reads its reader to the end.
        SQLSelect = SQLSelect + " ORDER BY ASSAss.Computer"

        'get the software count
        RSTAsset()

        'build the header of the file
        SBuilder.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf)
        SBuilder.Append("<html xmlns=""http://www.w3.org/1999/xhtml"" >" & vbCrLf)
        SBuilder.Append("<head>" & vbCrLf)
        SBuilder.Append("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />" & vbCrLf)
        SBuilder.Append("<title>AssetDB - Software Report</title>" & vbCrLf)
        SBuilder.Append("</head>" & vbCrLf)
        SBuilder.Append("<body style=""font-size: 8pt; font-family: Verdana; background-color: #f0f8ff; text-align: center"">" & vbCrLf)
        SBuilder.Append("<img src=""assetdb.gif"" alt=""AssetDB"" style=""text-align: center"" />" & vbCrLf)
        SBuilder.Append("<h2>Software Report</h2>" & vbCrLf)
        SBuilder.Append("<table border=""0"" width=""100%"">)")
        SBuilder.Append("<tr><td colspan=""2"">The information contained in this report is obtained from the database. The results may not be fully accurate due to computers missing from the database; out of date scans; or incorrect information for whatever reason. Therefore, this report can only be considered a guide to the software installed and should not be considered to constitute licencing compliance.<br />To update licence count details, use the 'Licence Management' section under the 'Administration' menu</td></tr>")
        ' Format(Now(), ...) stamps each page with the time it was generated.
        SBuilder.Append("<tr><td colspan=""1""><h4>Computer List</h4></td><td colspan=""1"" align=""right""><h4>" & Format(Now(), "MMM dd yyyy HH:mm") & "</h4></td></tr>" & vbCrLf)
        ' The filter row repeats the typed text under the label of the checked option. If no
        ' option is checked, no row is added.
        If Formx.txtFilter.Text.Length > 0 Then
            If Formx.optComputer.Checked = True Then
                SBuilder.Append("<tr><td colspan=""2""><b>Computer " & Formx.txtFilter.Text & "</b>" & vbCrLf)
            ElseIf Formx.optIPAddress.Checked = True Then
                SBuilder.Append("<tr><td colspan=""2""><b>IP Address " & Formx.txtFilter.Text & "</b>" & vbCrLf)
            ElseIf Formx.optUser.Checked = True Then
                SBuilder.Append("<tr><td colspan=""2""><b>User " & Formx.txtFilter.Text & "</b>" & vbCrLf)
            End If
        End If
        If SoftFilter.Length > 0 Then
            SBuilder.Append("<tr><td colspan=""2""><b>" & SoftFilter & "</b></td></tr>" & vbCrLf)
        End If
        SBuilder.Append("</table>" & vbCrLf)
        SBuilder.Append("<table border=""1"" class=""forumline"" width=""96%"" cellpadding=""1"" cellspacing=""0"" style=""background-color: #f8f8ff"">" & vbCrLf)
        SBuilder.Append("<tr><td align=""left"" colspan=""2""><b>Machine</b></td></tr>" & vbCrLf)

        'read is SQLselect
        'now build a list of computers we have software for
        frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report - 1/5"

        ' Pass 1. cnt1 counts rows that have a computer name and is the divisor of the pass 2 and
        ' pass 3 progress figures. A computer with several joined rows is listed and counted once
        ' per row.
        If myDataReader.IsClosed = False Then
            If myDataReader.HasRows = True Then

                Do While myDataReader.Read
                    If Not myDataReader(0) Is DBNull.Value Then
                        cnt1 += 1 'just used for counting total computers in question
                        Application.DoEvents()
                        ' The link target is built with StripColon exactly as pass 2 builds the
                        ' file name, so the two must stay in step.
                        SBuilder.Append("<tr><td align=""left"" colspan=""2""><a href=""" & StripColon(myDataReader(0).ToString) & ".html"">" & myDataReader(0) & "</a></td></tr>" & vbCrLf)
                    End If
                Loop
            End If
        End If


        SBuilder.Append("</table></body></html>")
        ' Write(SBuilder) writes the builder's text; the builder is then cleared and reused for
        ' the next page.
        Sfile = New IO.StreamWriter(sPath & "\ComputerList.html")
        Sfile.Write(SBuilder)
        Sfile.Close()
        If Not Sfile Is Nothing Then
            Sfile.Dispose()
        End If
        frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report - 2/5"

        'build each "Computer" html file with list of software and count

        RSTAsset()
        cnt2 = 0
        If myDataReader.IsClosed = False Then
            If myDataReader.HasRows = True Then
                Do While myDataReader.Read
                    If Not myDataReader(0) Is DBNull.Value Then
                        ' Progress is computed before cnt2 is incremented, so it shows 0% on the
                        ' first row and (cnt1 - 1) / cnt1 on the last. Integer / Integer gives a
                        ' Double here, so the fraction is not truncated.
                        frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report (" & Format(cnt2 / cnt1, "00.00%") & ") - 2/5"
                        cnt2 += 1 'used to count every machine software has been found for
                        Application.DoEvents()
                        SBuilder.Remove(0, SBuilder.Length) 'clear the string

                        'build the file for each computer
                        SBuilder.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf)
                        SBuilder.Append("<html xmlns=""http://www.w3.org/1999/xhtml"" >" & vbCrLf)
                        SBuilder.Append("<head>" & vbCrLf)
                        SBuilder.Append("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />" & vbCrLf)
                        SBuilder.Append("<title>AssetDB - Software Report</title>" & vbCrLf)
                        SBuilder.Append("</head>" & vbCrLf)
                        SBuilder.Append("<body style=""font-size: 8pt; font-family: Verdana; background-color: #f0f8ff; text-align: center"">" & vbCrLf)
                        SBuilder.Append("<img src=""assetdb.gif"" alt=""AssetDB"" style=""text-align: center"" />" & vbCrLf)
                        SBuilder.Append("<h2>Software Report</h2>" & vbCrLf)
                        SBuilder.Append("<table border=""0"" width=""100%"">" & vbCrLf)
                        SBuilder.Append("<tr><td colspan=""2"">The information contained in this report is obtained from the database. The results may not be fully accurate due to computers missing from the database; out of date scans; or incorrect information for whatever reason. Therefore, this report can only be considered a guide to the software installed and should not be considered to constitute licencing compliance.<br />To update licence count details, use the 'Licence Management' section under the 'Administration' menu</td></tr>" & vbCrLf)
                        SBuilder.Append("<tr><td colspan=""1"" align=""left""><h4>" & myDataReader(0) & "</h4></td><td colspan=""1"" align=""right""><h4>" & Format(Now(), "MMM dd yyyy HH:mm") & "</h4></td></tr>" & vbCrLf)
                        If Formx.txtFilter.Text.Length > 0 Then
                            If Formx.optComputer.Checked = True Then
                                SBuilder.Append("<tr><td colspan=""2""><b>Computer " & Formx.txtFilter.Text & "</td></tr>" & vbCrLf)
                            ElseIf Formx.optIPAddress.Checked = True Then
                                SBuilder.Append("<tr><td colspan=""2""><b>IP Address " & Formx.txtFilter.Text & "</td></tr>" & vbCrLf)
                            ElseIf Formx.optUser.Checked = True Then
                                SBuilder.Append("<tr><td colspan=""2""><b>User " & Formx.txtFilter.Text & "</td></tr>" & vbCrLf)
                            End If
                        End If
                        If SoftFilter <> "" Then
                            SBuilder.Append("<tr><td colspan=""3""><b>" & SoftFilter & "</b></td></tr>" & vbCrLf)
                        End If
                        SBuilder.Append("</table>" & vbCrLf)
                        SBuilder.Append("<table border=""1"" width=""100%"" cellpadding=""1"" cellspacing=""0"" style=""background-color: #f8f8ff"">" & vbCrLf)
                        SBuilder.Append("<tr><td align=""left""><b>Software</b></td><td align=""left""><b>Version</b></td><td align=""left""><b>Install Location</b></td><td align=""left""><b>Product Key</b></td><td align=""left""><b>Registered Company</b></td><td align=""left""><b>Registered User</b></td></tr>" & vbCrLf)
                        ' The computer's software list. A trailing '^' is added if missing so that
                        ' the OS line appended next always starts on a line of its own.
                        sData = CStr(myDataReader(1))
                        If Microsoft.VisualBasic.Right(sData, 1) <> "^" Then sData = sData & "^"
                        ' The OS becomes one more line whose fields map onto the table columns:
                        ' name 'OS ServicePack', version = OS Version, location = Windows
                        ' Directory, key = OSSerial, and two empty fields for company and user.
                        ' That gives the six fields indexed below.
                        sData = sData & myDataReader(2) & " " & myDataReader(3) & "§" & myDataReader(4) & "§" & myDataReader(5) & "§" & myDataReader(6) & "§§^"
                        'split it by "^" to get each line
                        sArray2 = Split(sData, "^")
                        ' Copied into gArray and sorted so the rows appear alphabetically. The
                        ' empty element after the final '^' sorts first and is skipped by the
                        ' empty-name test.
                        ReDim gArray(UBound(sArray2))
                        For iii = LBound(sArray2) To UBound(sArray2)
                            gArray(iii) = sArray2(iii)
                        Next
                        System.Array.Sort(gArray)

                        For iii = LBound(sArray2) To UBound(sArray2)
                            'split the line by § to get the fields
                            sBreakDown = Split(gArray(iii), "§")
                            ' Each line must have at least six '§' fields (indexes 0 to 5). A
                            ' blank or single-space value is written as &nbsp so the cell still
                            ' renders.
                            If sBreakDown(0) <> "" Then
                                SBuilder.Append("<tr><td align=""left"">" & sBreakDown(0) & "</td>")
                                If sBreakDown(1) <> "" And sBreakDown(1) <> " " Then
                                    SBuilder.Append("<td align=""left"">" & sBreakDown(1) & "</td>" & vbCrLf)
                                Else
                                    SBuilder.Append("<td>&nbsp</td>")
                                End If
                                If sBreakDown(2) <> "" And sBreakDown(2) <> " " Then
                                    SBuilder.Append("<td align=""left"">" & sBreakDown(2) & "</td>" & vbCrLf)
                                Else
                                    SBuilder.Append("<td>&nbsp</td>")
                                End If
                                If sBreakDown(3) <> "" And sBreakDown(3) <> " " Then
                                    SBuilder.Append("<td align=""left"">" & sBreakDown(3) & "</td>" & vbCrLf)
                                Else
                                    SBuilder.Append("<td>&nbsp</td>")
                                End If
                                If sBreakDown(4).Length = 0 Then
                                    SBuilder.Append("<td>&nbsp</td>")
                                Else
                                    If sBreakDown(4) <> "" And sBreakDown(4) <> " " Then
                                        SBuilder.Append("<td align=""left"">" & sBreakDown(4) & "</td>" & vbCrLf)
                                    Else
                                        SBuilder.Append("<td>&nbsp</td>")
                                    End If
                                End If
                                If sBreakDown(5).Length = 0 Then
                                    SBuilder.Append("<td>&nbsp</td>")
                                Else
                                    If sBreakDown(5) <> "" And sBreakDown(5) <> " " Then
                                        SBuilder.Append("<td align=""left"">" & sBreakDown(5) & "</td>" & vbCrLf)
                                    Else
                                        SBuilder.Append("<td>&nbsp</td>")
                                    End If
                                End If
                                SBuilder.Append("</tr>")
                            End If
                        Next


                        ' UBound equals the number of lines because exactly one empty element
                        ' comes from the final '^'; e.g. 'A§..^B§..' plus the OS line splits into
                        ' A, B, OS and '', so UBound is 3 and the page says 3 Entries.
                        SBuilder.Append("<tr><td colspan=""6""><b>" & CStr(UBound(sArray2)) & " Entries</b></td></tr></table></body></html>")
                        ' The file name is StripColon of the computer name plus .html, matching
                        ' the links from the computer list and from the software pages.
                        oSF = New System.IO.StreamWriter(sPath & "\" & StripColon(myDataReader(0).ToString) & ".html")
                        oSF.Write(SBuilder.ToString)
                        oSF.Close()
                        If Not oSF Is Nothing Then
                            oSF.Dispose()
                        End If

                    End If
                Loop

            End If
        End If


        'we have a list of every piece of software for every computer. We now want a list of
        'what we have
        RSTAsset()
        frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report - 3/5"

        'cosolidation loop - consolidate software listing and reporting name from all machines
        cnt2 = 1

        If myDataReader.IsClosed = False Then
            If myDataReader.HasRows = True Then
                Do While myDataReader.Read

                    frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report (" & Format(cnt2 / cnt1, "00.00%") & ") - 3/5"
                    cnt2 += 1
                    Application.DoEvents()
                    ' Rows whose software list is DBNull add nothing to the consolidated entries,
                    ' not even their OS line.
                    If myDataReader(1) Is DBNull.Value Then
                    Else
                        sData = CStr(myDataReader(1))
                        If Microsoft.VisualBasic.Right(sData, 1) <> "^" Then
                            sData = sData & "^"
                        End If
                        ' Same line building as pass 2, so the OS also becomes a consolidated
                        ' entry counted across computers.
                        sData = sData & myDataReader(2) & " " & myDataReader(3) & "§" & myDataReader(4) & "§" & myDataReader(5) & "§" & myDataReader(6) & "§§^"

                        If sData.Length > 1 Then
                            sArray = Split(sData, "^")
                            For ii = LBound(sArray) To UBound(sArray)
                                ' sArray2 holds name, version, location, key, company and user for
                                ' one line.
                                sArray2 = Split(sArray(ii), "§") 'to use the colon as the delimeter splits software name § version
                                Application.DoEvents()
                                If sArray2(0) <> "" Then

                                    If SoftFilter <> "" Then
                                        'if a filter has been specified in the Frmsoftwarereportfilter it is applied here
                                        Dim BMatch As Boolean = False
                                        ' A line passes only if its name contains at least one
                                        ' filter fragment, compared upper-cased so case does not
                                        ' matter. The SQL filter narrowed the computers; this
                                        ' check narrows their lines, so the OS line is dropped
                                        ' unless a fragment matches it.
                                        For ii3 = LBound(SoftFilterArray) To UBound(SoftFilterArray)
                                            If InStr(UCase(sArray2(0)), UCase(SoftFilterArray(ii3))) Then
                                                BMatch = True
                                            End If
                                        Next
                                        If BMatch = False Then GoTo NextLine
                                        BMatch = True
                                        For ii3 = LBound(SoftFilterArray) To UBound(SoftFilterArray)
                                            If InStr(UCase(sArray2(0)), UCase(SoftFilterArray(ii3))) Then
                                                BMatch = False
                                            End If
                                        Next
                                        If BMatch = True Then GoTo NextLine
                                    End If

                                    'see if software already added
                                    Application.DoEvents()
                                    ' Linear search over the used slots. Because slots fill
                                    ' contiguously, slot cnt3 is the first empty one, so the
                                    ' search either finds a match or reaches that slot and adds a
                                    ' new entry there. The key is name plus version; e.g. Editor
                                    ' 2.1 on two computers and Editor 3.0 on one give 'Editor
                                    ' (V:2.1)' with Number 2 and 'Editor (V:3.0)' with Number 1.
                                    For ii3 = 0 To cnt3 + 1
                                        Application.DoEvents()
                                        If NewSoftwareListSection(ii3).Name = "" Then
                                            'add the software to the software listing
                                            If sArray2(1) <> "" Then
                                                NewSoftwareListSection(ii3).Name = sArray2(0) & " (V:" & sArray2(1) & ")"
                                            Else
                                                NewSoftwareListSection(ii3).Name = sArray2(0)
                                            End If
                                            NewSoftwareListSection(ii3).Number = NewSoftwareListSection(ii3).Number + 1
                                            ' Each install appends a record ending in '§^§'. Pass
                                            ' 4 splits Details on that marker to get one row per
                                            ' computer.
                                            cnt3 += 1
                                            'get the details of the install
                                            NewSoftwareListSection(ii3).Details = NewSoftwareListSection(ii3).Details & myDataReader(0) & "§" & sArray2(1) & "§" & sArray2(2) & "§" & sArray2(3) & "§" & sArray2(4) & "§" & sArray2(5) & "§^§"
                                            GoTo NextLine
                                        ElseIf (sArray2(1)) <> "" Then 'doesn't equal "", check if versions match other wise add
                                            If NewSoftwareListSection(ii3).Name = sArray2(0) & " (V:" & sArray2(1) & ")" Then
                                                NewSoftwareListSection(ii3).Number = NewSoftwareListSection(ii3).Number + 1
                                                'get the details of the install
                                                NewSoftwareListSection(ii3).Details = NewSoftwareListSection(ii3).Details & myDataReader(0) & "§" & sArray2(1) & "§" & sArray2(2) & "§" & sArray2(3) & "§" & sArray2(4) & "§" & sArray2(5) & "§^§"
                                                GoTo NextLine
                                            Else
                                                GoTo nextii3
                                            End If
                                        Else 'need to be in here to find match when next verison available
                                            ' A line without a version matches only an entry whose
                                            ' Name is the bare name, so versioned and unversioned
                                            ' installs of one product stay separate entries.
                                            If NewSoftwareListSection(ii3).Name = sArray2(0) Then
                                                NewSoftwareListSection(ii3).Number = NewSoftwareListSection(ii3).Number + 1
                                                'get the details of the install
                                                NewSoftwareListSection(ii3).Details = NewSoftwareListSection(ii3).Details & myDataReader(0) & "§" & sArray2(1) & "§" & sArray2(2) & "§" & sArray2(3) & "§" & sArray2(4) & "§" & sArray2(5) & "§^§"
                                                GoTo NextLine
                                            End If
                                        End If

nextii3:
                                    Next
                                    For ii3 = 0 To cnt3 + 1


                                        Application.DoEvents()
                                        If NewSoftwareListSection(ii3).Name = "" Then
                                            'add the software to the software listing
                                            NewSoftwareListSection(ii3).Name = sArray2(0)
                                            NewSoftwareListSection(ii3).Number = NewSoftwareListSection(ii3).Number + 1
                                            cnt3 += 1
                                            'get the details of the install
                                            NewSoftwareListSection(ii3).Details = NewSoftwareListSection(ii3).Details & myDataReader(0) & "§" & sArray2(1) & "§" & sArray2(2) & "§" & sArray2(3) & "§" & sArray2(4) & "§" & sArray2(5) & "§^§"
                                            GoTo NextLine
                                        ElseIf NewSoftwareListSection(ii3).Name = sArray2(0) Then
                                            NewSoftwareListSection(ii3).Number = NewSoftwareListSection(ii3).Number + 1
                                            'get the details of the install
                                            NewSoftwareListSection(ii3).Details = NewSoftwareListSection(ii3).Details & myDataReader(0) & "§" & sArray2(1) & "§" & sArray2(2) & "§" & sArray2(3) & "§" & sArray2(4) & "§" & sArray2(5) & "§^§"
                                            GoTo NextLine
                                        End If

                                    Next
                                    Application.DoEvents()
NextLine:
                                End If
                            Next
                        End If

                    End If

                Loop

            End If
        End If


        RSTAsset()

        'do a list of computers which use this software
        'Create Software Reports
        frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report - 4/5"


        cnt2 = 0
        ' Runs to cnt3 inclusive. That last index is the first empty slot, and no page is written
        ' for it because the Name check below fails.
        For iii = 0 To cnt3
            frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report (" & Format(cnt2 / cnt3, "00.00%") & ") - 4/5"
            cnt2 += 1
            Application.DoEvents()
            'For each piece of software we have a computer which uses it

            SBuilder.Remove(0, SBuilder.Length)
            SBuilder.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf)
            SBuilder.Append("<html xmlns=""http://www.w3.org/1999/xhtml"" >" & vbCrLf)
            SBuilder.Append("<head>" & vbCrLf)
            SBuilder.Append("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />" & vbCrLf)
            SBuilder.Append("<title>AssetDB - Software Report</title>" & vbCrLf)
            SBuilder.Append("</head>" & vbCrLf)
            SBuilder.Append("<body style=""font-size: 8pt; font-family: Verdana; background-color: #f0f8ff; text-align: center"">" & vbCrLf)
            SBuilder.Append("<img src=""assetdb.gif"" alt=""AssetDB"" style=""text-align: center"" />" & vbCrLf)
            SBuilder.Append("<h2>Software Report" & Formx.txtComputer.Text & "</h2>" & vbCrLf)
            SBuilder.Append("<table border=""0"" width=""100%"">" & vbCrLf)
            SBuilder.Append("<tr><td colspan=""2"">The information contained in this report is obtained from the database. The results may not be fully accurate due to computers missing from the database; out of date scans; or incorrect information for whatever reason. Therefore, this report can only be considered a guide to the software installed and should not be considered to constitute licencing compliance.<br />To update licence count details, use the 'Licence Management' section under the 'Administration' menu</td></tr>")
            SBuilder.Append("<tr><td align=""left""><h4>" & NewSoftwareListSection(iii).Name & "</h4></td><td align=""right""><h4>" & Format(Now(), "MMM dd yyyy HH:mm") & "</h4></td></tr>" & vbCrLf)
            If Formx.txtFilter.Text.Length > 0 Then
                If Formx.optComputer.Checked = True Then
                    SBuilder.Append("<tr><td colspan=""2""><b>Computer " & Formx.txtFilter.Text & "</td></tr>" & vbCrLf)
                ElseIf Formx.optIPAddress.Checked = True Then
                    SBuilder.Append("<tr><td colspan=""2""><b>IP Address " & Formx.txtFilter.Text & "</td></tr>" & vbCrLf)
                ElseIf Formx.optUser.Checked = True Then
                    SBuilder.Append("<tr><td colspan=""2""><b>User " & Formx.txtFilter.Text & "</td></tr>" & vbCrLf)
                End If
            End If
            If SoftFilter <> "" Then
                SBuilder.Append("<tr><td colspan=""2""><b>" & SoftFilter & "</b></td></tr>" & vbCrLf)
            End If
            ' Links back to ComputerList.html and shows cnt1, the row count from pass 1.
            SBuilder.Append("<tr><td colspan=""6""><a href=""ComputerList.html"">" & cnt1 & " Computers</a></td></tr>" & vbCrLf)
            SBuilder.Append("</table>" & vbCrLf)
            SBuilder.Append("<table border=""1"" width=""100%"" cellpadding=""1"" cellspacing=""0"" style=""background-color: #f8f8ff"">" & vbCrLf)
            SBuilder.Append("<tr><td align=""left""><b>Machine</b></td><td align=""left""><b>Version</b></td><td align=""left""><b>Install Location</b></td><td align=""left""><b>Product Key</b></td><td align=""left""><b>Registered Company</b></td><td align=""left""><b>Registered User</b></td><td align=""left""><b>Logged on User</b></td></tr>" & vbCrLf)

            CompDetail = NewSoftwareListSection(iii).Details
            ' Splitting on '§^§' leaves one empty element after the last record, so the loop stops
            ' at UBound - 1 and UBound equals the install count; e.g. two installs give three
            ' elements and '2 Entries'.
            CompDetailArray = Split(CompDetail, "§^§")

            For ii = LBound(CompDetailArray) To UBound(CompDetailArray) - 1
                cDetail = Split(CompDetailArray(ii), "§")
                ' cDetail holds computer, version, location, key, company and user. The computer
                ' cell links to that computer's page from pass 2.
                SBuilder.Append("<tr><td align=""left""><a href=""" & StripColon(cDetail(0)) & ".html"">" & cDetail(0) & "</a></td>")
                If cDetail(1) <> "" And cDetail(1) <> " " Then
                    SBuilder.Append("<td align=""left"">" & cDetail(1) & "</td>" & vbCrLf)
                Else
                    SBuilder.Append("<td>&nbsp</td>")
                End If
                If cDetail(2) <> "" And cDetail(2) <> " " Then
                    SBuilder.Append("<td align=""left"">" & cDetail(2) & "</td>" & vbCrLf)
                Else
                    SBuilder.Append("<td>&nbsp</td>")
                End If
                If cDetail(3) <> "" And cDetail(3) <> " " Then
                    SBuilder.Append("<td align=""left"">" & cDetail(3) & "</td>" & vbCrLf)
                Else
                    SBuilder.Append("<td>&nbsp</td>")
                End If
                If cDetail(4).Length = 0 Then
                    SBuilder.Append("<td>&nbsp</td>")
                Else
                    If cDetail(4) <> "" And cDetail(4) <> " " Then
                        SBuilder.Append("<td align=""left"">" & cDetail(4) & "</td>" & vbCrLf)
                    Else
                        SBuilder.Append("<td>&nbsp</td>")
                    End If
                End If
                If cDetail(5).Length = 0 Then
                    SBuilder.Append("<td>&nbsp</td>")
                Else
                    If cDetail(5) <> "" And cDetail(5) <> " " Then
                        SBuilder.Append("<td align=""left"">" & cDetail(5) & "</td>" & vbCrLf)
                    Else
                        SBuilder.Append("<td>&nbsp</td>")
                    End If
                End If
                Application.DoEvents()
                ' One extra query per install row. It replaces SQLSelect and myDataReader, which
                ' is possible here because pass 4 works only from NewSoftwareListSection.
                sComputerUser = GetSoftwareReportUserName(cDetail(0))
                If sComputerUser.Length > 0 Then
                    SBuilder.Append("<td align=""left"">" & sComputerUser & "</td></tr>" & vbCrLf)
                Else
                    SBuilder.Append("<td>&nbsp</td></tr>")
                End If
            Next

            sFileName = NewSoftwareListSection(iii).Name
            ' Skips slots whose Name is Nothing or empty, including the unused slot at index cnt3.
            If Not sFileName Is Nothing Then
                If sFileName.Length > 0 Then

                    ' StripColon removes ':'; e.g. 'Editor (V:2.1)' is written as 'Editor
                    ' (V2.1).html', the same name the summary links to.
                    oSF = New System.IO.StreamWriter(sPath & "\" & StripColon(sFileName) & ".html")
                    oSF.Write(SBuilder)
                    oSF.Write("<tr><td colspan=""7""><b>" & CStr(UBound(CompDetailArray)) & " Entries</b></td></tr></table></body></html>")
                    oSF.Close()
                    If Not oSF Is Nothing Then
                        oSF.Dispose()
                    End If

                End If
            End If

        Next


        ' Holds cnt3 + 1 elements, including the empty slot. That slot becomes '§0' and is skipped
        ' in pass 5 by the empty-name test.
        ReDim gArray(cnt3)

        For iii = 0 To cnt3
            gArray(iii) = NewSoftwareListSection(iii).Name & "§" & NewSoftwareListSection(iii).Number
        Next
        ' Sorting by the 'Name§Number' text puts entries that share a base name next to each
        ' other, e.g. 'Editor (V:2.1)§2' before 'Editor (V:3.0)§1'. The version grouping below
        ' depends on this order.
        System.Array.Sort(gArray)


        'build the final list





        'Create list of software

        frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report - 5/5"

        'build a list of software we have and the number of this package installed
        SBuilder.Remove(0, SBuilder.Length)
        SBuilder.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf)
        SBuilder.Append("<html xmlns=""http://www.w3.org/1999/xhtml"" >" & vbCrLf)
        SBuilder.Append("<head>" & vbCrLf)
        SBuilder.Append("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />" & vbCrLf)
        SBuilder.Append("<title>AssetDB - Software Report</title>" & vbCrLf)
        SBuilder.Append("</head>" & vbCrLf)
        SBuilder.Append("<body style=""font-size: 8pt; font-family: Verdana; background-color: #f0f8ff; text-align: center"">" & vbCrLf)
        SBuilder.Append("<img src=""assetdb.gif"" alt=""AssetDB"" style=""text-align: center"" />" & vbCrLf)
        SBuilder.Append("<h2>Software Report" & Formx.txtComputer.Text & "</h2>" & vbCrLf)
        SBuilder.Append("<table border=""0"" width=""100%"">" & vbCrLf)
        SBuilder.Append("<tr><td colspan=""2"">The information contained in this report is obtained from the database. The results may not be fully accurate due to computers missing from the database; out of date scans; or incorrect information for whatever reason. Therefore, this report can only be considered a guide to the software installed and should not be considered to constitute licencing compliance.<br />To update licence count details, use the 'Licence Management' section under the 'Administration' menu</td></tr>" & vbCrLf)
        SBuilder.Append("<tr><td align=""left""><h4>Software Report</h4></td><td align=""right""><h4>" & Format(Now(), "MMM dd yyyy HH:mm") & "</h4></td></tr>" & vbCrLf)

        ' CreateObject binds late through COM, so the calls on objWord, objDoc and oXlSheet are
        ' resolved only at run time. The application is quit after the summary file is closed.
        objWord = CreateObject("Excel.application")
        objDoc = objWord.Workbooks.Add

        Dim oXlSheet As Object = objDoc.Worksheets.Item(1)

        oXlSheet.Cells(1, 1).Value = "Software"
        oXlSheet.Cells(1, 2).Value = "Count"
        If Formx.txtFilter.Text.Length > 0 Then
            If Formx.optComputer.Checked = True Then
                SBuilder.Append("<tr><td colspan=""2"">Computer " & Formx.txtFilter.Text & "</td></tr>" & vbCrLf)
            ElseIf Formx.optIPAddress.Checked = True Then
                SBuilder.Append("<tr><td colspan=""2"">IP Address " & Formx.txtFilter.Text & "</td></tr>" & vbCrLf)
            ElseIf Formx.optUser.Checked = True Then
                SBuilder.Append("<tr><td colspan=""2"">User " & Formx.txtFilter.Text & "</td></tr>" & vbCrLf)
            End If
        End If
        If SoftFilter <> "" Then
            SBuilder.Append("<tr><td colspan=""3"">" & SoftFilter & "</td></tr>" & vbCrLf)
        End If
        SBuilder.Append("<tr><td colspan=""2""><a href=""ComputerList.html"">" & cnt1 & " Computers</a></td></tr>" & vbCrLf)
        SBuilder.Append("</table>" & vbCrLf)
        SBuilder.Append("<table border=""1"" width=""100%"" cellpadding=""1"" cellspacing=""0"" style=""background-color: #f8f8ff"">" & vbCrLf)
        SBuilder.Append("<tr><td align=""left""><b>Software</b></td><td align=""right""><b>Count</b></td>")
        ' The licence columns appear only without a computer, IP or user filter, so each figure is
        ' compared against all the installs found.
        If xMissingSomething = True Then
            SBuilder.Append("<td align=""right""><b>Licences</b></td><td align=""right""><b>Difference</b></td>")
        End If
        SBuilder.Append("</tr>" & vbCrLf)

        '////////////////////////////////////////////////////////
        ' Go down the list and select the one with most versions
        '////////////////////////////////////////////////////////


        oSF = New System.IO.StreamWriter(sPath & "\ReportSoftware.html")
        ' The header is written first, and each summary row is then streamed straight to the file.
        oSF.Write(SBuilder)
        cnt2 = 2
        ' Pass 5 walks the sorted 'Name§Number' strings. Counter2 and tCount keep their values
        ' across iterations so that a product with several adjacent versions can be counted as one
        ' group.
        For iii = 0 To cnt3

            frmSoftwareReportFilter.ToolStripStatusLabel1.Text = "Generating Software Report (" & Format(iii / cnt3, "00.00%") & ") - 5/5"
            Application.DoEvents()
            ' The name is the text before the first '§'. The empty-name slot from pass 3 is
            ' skipped here.
            If Microsoft.VisualBasic.Left(gArray(iii), InStr(gArray(iii), "§") - 1) = "" Then GoTo Nextone2

            ComparisonCount = 0
            ' The count is the text after '§'; e.g. 'Editor (V:2.1)§2' has '§' at position 15 of
            ' 16 characters, which leaves '2'. It is converted implicitly to Integer.
            ComparisonCount = Microsoft.VisualBasic.Right(gArray(iii), Len(gArray(iii)) - InStr(gArray(iii), "§"))
            ' Exact match against the full consolidated name, including any ' (V:...)' suffix.
            For ii2 = 0 To UBound(DontReport)
                If Microsoft.VisualBasic.Left(gArray(iii), InStr(gArray(iii), "§") - 1) = DontReport(ii2) Then
                    GoTo Nextone2
                End If
            Next
            'Output the first value we got as this will be the one with a serial number
            icount2 += 1

            ' icount2, incremented just above, counts only the rows actually listed. The footer
            ' shows it beside cnt3, the number of consolidated entries.
            oSF.WriteLine("<tr><td align=""left""><a href=""" & StripColon(Microsoft.VisualBasic.Left(gArray(iii), InStr(gArray(iii), "§") - 1)) & ".html"">" & Microsoft.VisualBasic.Left(gArray(iii), InStr(gArray(iii), "§") - 1) & "</a></td><td align=""right"">" & Microsoft.VisualBasic.Right(gArray(iii), Len(gArray(iii)) - InStr(gArray(iii), "§")) & "</td>")
            If xMissingSomething = True Then
                ' Now get the difference between computers using and licences

                If Counter2 < 2 Then

                    ' For a versioned name, looks ahead up to 51 sorted rows and compares the text
                    ' before ' (V:'. Counter2 becomes the offset of the first row with a different
                    ' base name, which is the number of adjacent versions.
                    If InStr(gArray(iii), "(V:") > 0 Then

                        'the program we are dealing with has a version number
                        'we need to check for multiple versions of the program now

                        ReDim sArray3(51)
                        ' E.g. rows 'Editor (V:2.1)§2', 'Editor (V:3.0)§1', 'Viewer§4': offsets 0
                        ' and 1 give 'Editor', offset 2 gives 'Viewer§4', so Counter2 = 2.
                        For ii2 = 0 To 50

                            Application.DoEvents()

                            'now break the version we have already into a array
                            sBreakDown = Nothing
                            If iii + ii2 <= cnt3 Then
                                sBreakDown = Split(gArray(iii + ii2), " (V:")

                            End If

                            'now move the data to an array
                            sArray3(ii2) = sBreakDown(0)

                            'if the data is the same as the top level version then continue
                            If sArray3(ii2) = sArray3(0) Then

                            Else
                                'data no longer matches, we have got an array containing
                                'all the different versions of the program
                                Counter2 = ii2
                                GoTo nextarayset
                            End If
                        Next

nextarayset:
                        'we now have an array containing the number of versions of the
                        'program included in this run

                        If Counter2 > 1 Then


                            'now we have the array set to the total count
                            For ii2 = 0 To Counter2 - 1


                                'so the array runs from 0 to counter2
                                'that means all the data is technically at array(i) to (i+counter2)


                                Application.DoEvents()

                                'this would be value "Microsoft Office" - (V: 2003)"
                                'got to extract the correct count too

                                sBreakDown2 = Split(gArray(iii + ii2), "§")

                                ' tCount sums the install counts of every version in the group: 2
                                ' + 1 = 3 in that example. The count text is converted implicitly.
                                tCount = tCount + sBreakDown2(1)
                            Next

                        End If
                        ' The licence lookup uses the base name without the version suffix, so one
                        ' Licences row covers all versions of a product.
                        sFilename2 = sArray3(0)

                    Else

                        ' Unversioned rows use the text before '§' as it is.
                        SBreakDown3 = Split(gArray(iii), "§")
                        sFilename2 = SBreakDown3(0)
                    End If
                End If

                intLicences = 0

                ' When Counter2 is 2 or more, sFilename2 still holds the base name set by the row
                ' that started the group, so every row of the group looks up the same licence.
                strLicences = GetLicenceCount(sFilename2)
                ' 'Unknown' falls through and Val gives 0. 'U' and 'N/A' write fixed cells and
                ' jump past the difference.
                If strLicences = "Unknown" Then
                ElseIf strLicences = "U" Then
                    oSF.WriteLine("<td align=""right"">Unlimited<td align=""right""><Font Color=""000000"">0")
                    GoTo nextminilic
                ElseIf strLicences = "N/A" Then
                    oSF.WriteLine("<td align=""right"">N/A<td align=""right""><Font Color=""000000"">0")
                    GoTo nextminilic
                End If

                ' Val reads leading digits, so '12' gives 12 and plain text gives 0.
                intLicences = Val(strLicences)

                'logic goes here to find difference between licences and machines connected


                If Counter2 < 2 Then
                    ' A multi-version group gets a blank Licences cell on every row except the
                    ' last.
                    oSF.WriteLine("<td align=""right"">" & intLicences & "</td>")
                Else
                    oSF.WriteLine("<td align=""right"">&nbsp;</td>")
                End If


                'print the difference (licences held versus the licences used)
                If Counter2 < 2 Then
                    ' Licence figures show only on the last row of a version group. With three
                    ' versions, Counter2 is 3 on the first row and 2 on the second (both blank);
                    ' on the third row the look-ahead sets it to 1, so the cell shows licences
                    ' minus tCount. A tCount of 0 means a single entry, compared against its own
                    ' count; e.g. 3 licences and 4 installs give -1.
                    If tCount = 0 Then
                        tDifference = intLicences - ComparisonCount
                    Else
                        tDifference = intLicences - tCount
                    End If
                    ' Negative (more installs than licences) is written in red, positive in blue,
                    ' and zero in black.
                    If tDifference < 0 Then
                        oSF.WriteLine("<td align=""right"" style=""color:Red"">" & tDifference & "</td>")
                    ElseIf tDifference > 0 Then
                        oSF.WriteLine("<td align=""right"" style=""color:Blue"">" & tDifference & "</font></td>")
                    Else
                        oSF.WriteLine("<td align=""right"" style=""color:Black"">" & tDifference & "</font></td>")
                    End If
                Else
                    oSF.WriteLine("<td align=""right"">&nbsp;")
                End If
            End If
nextminilic:


            oSF.WriteLine("</tr>")
            oSF.WriteLine()

            cnt2 += 1
Nextone2:
            ' Runs for every row, including rows skipped by the empty-name and DontReport checks,
            ' so those rows still use up a place in a group's countdown. tCount is cleared once
            ' the group has been passed.
            Counter2 -= 1
            If Counter2 < 1 Then tCount = 0
        Next

        'end the html file
        oSF.WriteLine("<tr><td align=""left"" colspan=""6""><b>" & CStr(cnt3) & " Entries (" & CStr(icount2) & " Listed)</b></td></tr></table></body></html>" & vbCrLf)

        oSF.Close()
        ' The workbook is not kept, so Excel is closed without a prompt.
        objWord.displayalerts = False
        objWord.Quit()

        sFileName3 = sPath & "\ReportSoftware.html"
        ' Opens the finished summary page. The other pages are reached through its links.
        System.Diagnostics.Process.Start(sFileName3)

        If Not oSF Is Nothing Then
            oSF.Dispose()
        End If
        Exit Sub


    End Sub
    ''' <summary>
    ''' Returns the second column (index 1) of the first Licences row matching the exact name. It
    ''' returns '0' when there is no row, the value is DBNull, or the reader is closed. The caller
    ''' handles 'U', 'N/A' and 'Unknown' specially, and the call replaces SQLSelect and
    ''' myDataReader.
    ''' </summary>
    Private Function GetLicenceCount(ByVal Program As String) As String
        On Error Resume Next
        'queries the database to tell the user about licence counts
        SQLSelect = "SELECT *, SoftwareName From Licences WHERE (SoftwareName = '" & DoubleQuoteIt(Program) & "')"
        RSTAsset()
        If myDataReader.IsClosed = False Then
            If myDataReader.HasRows = True Then
                myDataReader.Read()
                If myDataReader(1) IsNot DBNull.Value Then
                    GetLicenceCount = CStr(myDataReader(1))
                Else
                    GetLicenceCount = "0"
                End If
            Else
                GetLicenceCount = "0"
            End If
        Else
            GetLicenceCount = "0"
        End If


    End Function
    ''' <summary>
    ''' Removes only ':', '/' and '\'; e.g. 'Editor (V:2.1)' becomes 'Editor (V2.1)'. Every page
    ''' file name and every link passes through it, so they agree.
    ''' </summary>
    Public Function StripColon(ByVal Inny As String) As String
        On Error Resume Next
        'calls the replace function to remove offending characters from software names
        'in the file for reporting purposes
        'file names cannot contain certain characters
        StripColon = Replace(Inny, ":", "")
        StripColon = Replace(StripColon, "/", "")
        StripColon = Replace(StripColon, "\", "")
    End Function
    ''' <summary>
    ''' Returns the LoggedOn value for the exact computer name, with quotes doubled for the literal.
    ''' It returns an empty string when there is no row, the value is DBNull, or the reader is
    ''' closed. It replaces SQLSelect and myDataReader.
    ''' </summary>
    Private Function GetSoftwareReportUserName(ByVal xComputer As String) As String
        On Error Resume Next
        'returns the computer user name for a specified sxComputer name to software report
        SQLSelect = "Select LoggedOn From Asset Where Computer ='" & Replace(xComputer, "'", "''") & "'"

        RSTAsset()
        If myDataReader.IsClosed = False Then
            If myDataReader.HasRows = True Then
                myDataReader.Read()
                If myDataReader(0) IsNot DBNull.Value Then
                    GetSoftwareReportUserName = CStr(myDataReader(0))
                Else
                    GetSoftwareReportUserName = ""
                End If
            Else
                GetSoftwareReportUserName = ""
            End If
        Else
            GetSoftwareReportUserName = ""
        End If


    End Function
End Module
