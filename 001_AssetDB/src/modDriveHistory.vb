Option Strict Off
Option Explicit On
Imports System.Text
Imports Microsoft.VisualBasic
Module modDriveHistory
    Public Sub UpdateDriveHistory(ByVal Computer As String, ByVal Drive As String, ByVal Space As Long)

        On Error Resume Next

        Dim strHistory As String = ""
        Dim TempHistory As StringBuilder
        Dim DriveHistory() As String
        Dim DriveHistoryDates() As String
        Dim FullHistory As String = ""
        Dim LastDate As Date

        TempHistory = New StringBuilder()

        ' Does database already have an entry ?
        ' Existing Computer record
        If GetSQLField("SELECT COUNT(DiskComputer) FROM DriveHistory WHERE (DiskComputer = '" & Replace(Computer, "'", "''") & "~" & Replace(Drive, "'", "''") & "')") = 1 Then

            ' Get the Drive Space History
            strHistory = GetSQLField("SELECT History FROM DriveHistory WHERE (DiskComputer = '" & Replace(Computer, "'", "''") & "~" & Replace(Drive, "'", "''") & "')")

            ' there is drive usage history
            If strHistory.Length > 0 Then

                ' Chop ^ if Added over pre-existing details
                If strHistory.Length > 0 Then
                    If strHistory.Substring(0, 1) = "^" Then
                        strHistory = strHistory.Substring(1, strHistory.Length - 1)
                    End If

                End If
                If strHistory.Length > 0 Then
                    If strHistory.Substring(0, 1) = "," Then
                        strHistory = strHistory.Substring(1, strHistory.Length - 1)
                    End If
                End If

                DriveHistory = Split(strHistory, "^")

                ' Remove any duplicate dates
                DriveHistory = RemoveDuplicateDriveDateEntries(DriveHistory)

                ' grab last entry just entered - may not be the same as the reported
                ' value valid before UNC updates
                DriveHistoryDates = Split(DriveHistory(UBound(DriveHistory)), ",")
                LastDate = CDate(DriveHistoryDates(0))

                ' Add in the drive space entries
                For i As Integer = LBound(DriveHistory) To UBound(DriveHistory)
                    TempHistory.Append(DriveHistory(i) & "^")
                Next

                ' Add the added record
                TempHistory.Append(Format$(Now, "yyyy/MM/dd") & "," & Space)

                ' Chop to database size restriction
                ' FILO - with add / remove 
                While TempHistory.Length >= 7000

                    FullHistory = TempHistory.ToString()
                    TempHistory.Length = 0

                    ' remove dates from the beginning of the History field
                    TempHistory.Append(RemoveFirstDriveHistoryEntry(FullHistory))

                    ' loop until string is <  7000 (i.e. not full)
                End While

                ' Write the data to the database
                SingleCommand("Update DriveHistory Set History = '" & TempHistory.ToString() & "' where (DiskComputer = '" & Replace(Computer, "'", "''") & "~" & Replace(Drive, "'", "''") & "')")
            Else
                ' No Set up record - this occurs when the UNC creates the record
                ' entry does not contain any history
                TempHistory.Append(Format$(Now, "yyyy/MM/dd") & "," & Space)

                While TempHistory.Length >= 7000

                    FullHistory = TempHistory.ToString()
                    TempHistory.Length = 0

                    ' remove dates from the beginning of the History field
                    TempHistory.Append(RemoveFirstDriveHistoryEntry(FullHistory))

                    ' loop until string is <  7000 (i.e. not full)
                End While

                ' Write the data to the database
                SingleCommand("Update DriveHistory Set History = '" & TempHistory.ToString() & "' where (DiskComputer = '" & Replace(Computer, "'", "''") & "~" & Replace(Drive, "'", "''") & "')")

            End If
        Else

            TempHistory.Append(Format$(Now, "yyyy/MM/dd") & "," & Space)

            While TempHistory.Length >= 7000

                FullHistory = TempHistory.ToString()
                TempHistory.Length = 0

                ' remove dates from the beginning of the History field
                TempHistory.Append(RemoveFirstDriveHistoryEntry(FullHistory))

                ' loop until string is <  7000 (i.e. not full)
            End While

            ' Write the data to the database
            SingleCommand("Update DriveHistory Set History = '" & TempHistory.ToString() & "' where (DiskComputer = '" & Replace(Computer, "'", "''") & "~" & Replace(Drive, "'", "''") & "')")

        End If

    End Sub

    Private Function RemoveDuplicateDriveDateEntries(ByVal ParmList As String()) As String()

        On Error Resume Next

        Dim strNewParmList(0) As String
        Dim NewDate As Date
        Dim PreviousDate As Date
        Dim Entries() As String

        PreviousDate = Now

        Dim ArrayPointer As Integer = 0

        For Each tempArrayBuffer As String In ParmList

            Entries = Split(tempArrayBuffer, ",")
            NewDate = CDate(Entries(0))

            If NewDate = PreviousDate Then
                ' skip entry - this method always picks up the first entry
                ' the Arraybuffer should be ordered in ascending order
            Else
                'Add to strNewParmList
                PreviousDate = NewDate
                ReDim Preserve strNewParmList(ArrayPointer)
                strNewParmList(ArrayPointer) = tempArrayBuffer
                ArrayPointer = ArrayPointer + 1
            End If

        Next

        Return strNewParmList

    End Function


End Module
