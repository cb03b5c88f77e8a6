Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Module modSytavio
    ''' <summary>
    ''' Builds an unsaved Excel workbook with one row per software entry per computer, taken from
    ''' the Asset and Software join, and hands it to the user.
    ''' </summary>
    Public Sub SytavioExcel()

        ' A failing statement is skipped and execution goes on, so the sheet can end up partly
        ' filled rather than the routine stopping.
        On Error Resume Next

        ' Paired with EnableFormx(True) once the loop is finished.
        EnableFormx(False)

        ' Set up the excel object
        Dim objExcel As Object
        'Workbook Object
        Dim objXLBook As Object
        ' Worksheet object
        Dim objXLSheet As Object
        Dim CDesc As String
        Dim CComputer As String
        Dim CLoggedOn As String
        Dim Software As String
        Dim OS As String
        Dim SWList() As String
        Dim TempVer() As String
        Dim Tpointer As Integer
        Dim TotalRecords As Integer
        Dim Counter As Integer
        Dim MaxRows As Double

        objExcel = CreateObject("Excel.application")
        objXLBook = objExcel.Workbooks.Add
        objXLSheet = objXLBook.Worksheets.Item(1)
        'Write the Header
        objXLSheet.cells(1, 1).Value = "UserName"
        objXLSheet.cells(1, 2).Value = "Computer"
        objXLSheet.cells(1, 3).Value = "Description"
        objXLSheet.cells(1, 4).Value = "Operating System"
        objXLSheet.cells(1, 5).Value = "Software"
        objXLSheet.cells(1, 6).Value = "Version"

        ' Each query is placed in SQLSelect before RSTAsset is called, and its rows are then read
        ' through myDataReader.
        SQLSelect = "SELECT COUNT(Computer) FROM Asset"
        RSTAsset()

        ' Open Recordset
        If Not myDataReader.IsClosed Then
            If myDataReader.HasRows Then
                'Read the first row and get total count 
                myDataReader.Read()
                ' The asset count is used only as the denominator of the progress percentage.
                TotalRecords = CInt(myDataReader.Item(0))
            End If
        End If

        SQLSelect = "SELECT Asset.Description AS Description, Asset.OS AS OS, Asset.LoggedOn AS LoggedOn, " &
            "Asset.Computer, Software.Software FROM Software INNER JOIN Asset ON Software.SoftComputer = Asset.Computer"

        RSTAsset()
        ' Row 1 holds the header, so data starts at row 2.
        MaxRows = 2
        Counter = 1
        CComputer = ""
        CLoggedOn = ""
        CDesc = ""
        OS = ""

        ' Loop through the computers and write one row per software entry
        While (myDataReader.Read())

            ' Reset on every row so a NULL column shows blank instead of the previous row's value.
            CComputer = ""
            CLoggedOn = ""
            CDesc = ""
            OS = ""
            If myDataReader.Item("Computer") IsNot DBNull.Value Then
                CComputer = CStr(myDataReader.Item("Computer"))
            End If
            If myDataReader.Item("LoggedOn") IsNot DBNull.Value Then
                CLoggedOn = CStr(myDataReader.Item("LoggedOn"))
            End If
            If myDataReader.Item("Description") IsNot DBNull.Value Then
                CDesc = CStr(myDataReader.Item("Description"))
            End If
            If myDataReader.Item("OS") IsNot DBNull.Value Then
                OS = CStr(myDataReader.Item("OS"))
            End If

            If CComputer.Length > 0 Then

                ' DoEvents lets the form repaint and respond during the long loop.
                System.Windows.Forms.Application.DoEvents()
                ' Counter / TotalRecords gives a Double; for example, 5 of 20 gives 0.25, shown as
                ' "25.00%".
                ReportProgress("Generating Sytavio Report - Please Wait (" & Format(Counter / TotalRecords, "00.00%") & ")", Color.Black)
                Software = ""
                If myDataReader.Item("Software") IsNot DBNull.Value Then
                    Software = CStr(myDataReader.Item("Software"))
                    If Len(Software) > 0 Then
                        SWList = Split(Software, "^")
                        ' The last element after splitting on "^" is skipped, so "A§1^B§2^" gives
                        ' {"A§1","B§2",""} and only the first two are written.
                        For Tpointer = 0 To UBound(SWList) - 1
                            System.Windows.Forms.Application.DoEvents()
                            ' Each entry holds a name and a version separated by "§": TempVer(0)
                            ' is the software name and TempVer(1) is the version.
                            TempVer = Split(SWList(Tpointer), "§")

                            ' jut to be double safe - should always be 1 version
                            If (Len(TempVer(0)) > 0) Then
                                objXLSheet.cells(MaxRows, 1).Value = CLoggedOn
                                objXLSheet.cells(MaxRows, 2).Value = CComputer
                                objXLSheet.cells(MaxRows, 3).Value = CDesc
                                objXLSheet.cells(MaxRows, 4).Value = OS
                                objXLSheet.cells(MaxRows, 5).Value = TempVer(0)
                                ' The leading apostrophe makes Excel keep the version as text, so
                                ' "1.10" is not turned into the number 1.1.
                                objXLSheet.cells(MaxRows, 6).Value = "'" & TempVer(1)
                                MaxRows = MaxRows + 1
                            End If
                        Next
                    End If
                End If
            End If
            Counter = Counter + 1
        End While

        objXLSheet.Columns.autofit
        ' The workbook is never saved here; it is left open and visible for the user to keep or
        ' discard.
        objExcel.displayalerts = False
        objExcel.Visible = True
        EnableFormx(True)
        ReportProgress("Ready", Color.Green)

    End Sub

End Module
