' Lists the files held open on a server through the Netapi32 file functions, and can close one by
' its ID. EnumNetFile asks NetFileEnum for level 3 entries in one buffer. It reads each fixed-size
' record with the layout that matches the process pointer size, adds a ListView row per entry,
' then frees the buffer with NetApiBufferFree. CloseOpenFile passes an ID to NetFileClose. Both
' run under On Error Resume Next and report the outcome through ReportProgress instead of raising
' errors.
Imports System.Runtime.InteropServices

Module modOpenFiles

    ''' <summary>
    ''' -1 asks NetFileEnum to allocate one buffer large enough for every entry.
    ''' </summary>
    Private Const MAX_PREFERRED_LENGTH As Integer = -1
    Private Const PERM_FILE_READ As Short = &H1 ' read permission 
    Private Const PERM_FILE_WRITE As Short = &H2 ' write permission 
    Private Const PERM_FILE_CREATE As Short = &H4 ' create permission 


    Private Declare Unicode Function NetFileEnum Lib "Netapi32" ( _
    ByVal ServerName As IntPtr, _
    ByVal basepath As Integer, _
    ByVal username As Integer, _
    ByVal level As Integer, _
    ByRef bufptr As IntPtr, _
    ByVal prefmaxlen As Integer, _
    ByRef entriesread As Integer, _
    ByRef totalentries As Integer, _
    ByRef resume_handle As Integer) As Integer


    Private Declare Function NetFileClose Lib "netapi32.dll" _
    (ByVal ServerName As IntPtr, _
    ByVal FileID As Integer) As Integer


    Private Declare Function NetApiBufferFree Lib "netapi32.dll" _
    (ByVal Buffer As IntPtr) As Integer

    ''' <summary>
    ''' 32-bit layout: the path and user name are 4-byte pointers to strings inside the same buffer,
    ''' making 20 bytes per entry.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=8, CharSet:=CharSet.Auto)>
    Private Structure FILE_INFO_3
        Dim fi3_id As Integer
        Dim fi3_permission As Integer
        Dim fi3_num_locks As Integer
        Dim fi3_pathname As Integer
        Dim fi3_username As Integer
    End Structure

    ''' <summary>
    ''' 64-bit layout: the string pointers widen to Long, and 8-byte packing adds 4 bytes of padding
    ''' after the three Integers, making 32 bytes per entry.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=8, CharSet:=CharSet.Auto)>
    Private Structure FILE_INFO_3_64
        Dim fi3_id As Integer
        Dim fi3_permission As Integer
        Dim fi3_num_locks As Integer
        Dim fi3_pathname As Long
        Dim fi3_username As Long
    End Structure

    ''' <summary>
    ''' Each permission bit adds a word. A value of 3 gives "read write access", 7 gives "read write
    ''' create access", and 0 gives just "access".
    ''' </summary>
    Private Function GetPermissionType(ByVal dwPermissions As Integer) As String

        ' translate the integer permissions code into
        ' a readable string

        On Error Resume Next

        Dim strPerms As String = ""
        If CBool(dwPermissions And PERM_FILE_READ) Then
            strPerms = "read "
        End If
        If CBool(dwPermissions And PERM_FILE_WRITE) Then
            strPerms &= "write "
        End If
        If CBool(dwPermissions And PERM_FILE_CREATE) Then
            strPerms &= "create "
        End If
        Return strPerms & "access"

    End Function

    Public Sub EnumNetFile(ByVal Server As String, ByVal LV As ListView)

        On Error Resume Next

        LV.Visible = False
        LV.BeginUpdate()

        LV.ListViewItemSorter = Nothing

        Formx.Cursor = Cursors.WaitCursor

        LV.Items.Clear()

        Dim intEntriesRead As Integer
        Dim intTotalEntries As Integer
        Dim intRetVal As Integer
        Dim varResume As IntPtr = IntPtr.Zero
        Dim I As Integer

        Dim varServer As IntPtr

        Dim item As ListViewItem

        ' convert the server string to unicode
        Dim strTemp As String

        ' Server arrives as a bare name and gets the \\ prefix here.
        Server = "\\" & Server
        strTemp = Server
        varServer = Marshal.StringToCoTaskMemUni(strTemp)

        ReportProgress("Obtaining list of open files.", Color.Black)

        ' Zero base path and user name with level 3 ask for every open file. MAX_PREFERRED_LENGTH
        ' returns all entries in one buffer whose address lands in varResume, and the resume
        ' handle is a throwaway 0.
        intRetVal = NetFileEnum( _
        varServer, _
        0, _
        0, _
        3, _
        varResume, _
        MAX_PREFERRED_LENGTH, _
        intEntriesRead, _
        intTotalEntries, _
        CInt(0))

        Marshal.FreeCoTaskMem(varServer)

        Select Case intRetVal
            Case 0 ' success 
                ' loop to treat each entry 

                For I = 0 To intEntriesRead - 1
                    ' The status text cycles through one, two and three dots, one step per entry.
                    ' Any other label text breaks the cycle.
                    Select Case Formx.ToolStripStatusLabel1.Text
                        Case "Obtaining list of open files."
                            ReportProgress("Obtaining list of open files..", Color.Black)
                        Case "Obtaining list of open files.."
                            ReportProgress("Obtaining list of open files...", Color.Black)
                        Case "Obtaining list of open files..."
                            ReportProgress("Obtaining list of open files.", Color.Black)
                    End Select

                    If IsOS64() Then

                        Dim fi As FILE_INFO_3_64

                        Dim ptrApps As New IntPtr(varResume.ToInt64() + (I * Marshal.SizeOf(fi)))
                        fi = Marshal.PtrToStructure(ptrApps, GetType(FILE_INFO_3_64))
                        ' Four empty subitems are added first so indexes 1 to 4 exist: lock count,
                        ' user, permissions, path. Column 0 holds the ID.
                        item = LV.Items.Add(fi.fi3_id)
                        For x = 1 To 4
                            item.SubItems.Add("")
                        Next

                        item.SubItems(1).Text = fi.fi3_num_locks
                        item.SubItems(4).Text = Marshal.PtrToStringAuto(fi.fi3_pathname)
                        item.SubItems(2).Text = Marshal.PtrToStringAuto(fi.fi3_username)
                        item.SubItems(3).Text = GetPermissionType(fi.fi3_permission)

                    Else

                        Dim fi As FILE_INFO_3

                        Dim ptrApps As New IntPtr(CInt(varResume) + (I * Marshal.SizeOf(fi)))
                        fi = Marshal.PtrToStructure(ptrApps, GetType(FILE_INFO_3))
                        item = LV.Items.Add(fi.fi3_id)
                        For x = 1 To 4
                            item.SubItems.Add("")
                        Next

                        item.SubItems(1).Text = fi.fi3_num_locks
                        item.SubItems(4).Text = Marshal.PtrToStringAuto(fi.fi3_pathname)
                        item.SubItems(2).Text = Marshal.PtrToStringAuto(fi.fi3_username)
                        item.SubItems(3).Text = GetPermissionType(fi.fi3_permission)

                    End If

                Next I

                ' The buffer is freed only after every entry has been copied, since the path and
                ' user pointers point inside it.
                NetApiBufferFree(varResume)

                ' Err.Number reflects any statement that failed earlier in this procedure under On
                ' Error Resume Next; in that case the partly filled list is emptied.
                If Err.Number = 0 Then
                    ReportProgress("Ready", Color.Green)
                Else
                    LV.Items.Clear()
                    ReportProgress("Error obtaining file list : " & Err.Description, Color.Red)
                End If

            Case Else
                ReportProgress("Error obtaining file list : " & intRetVal, Color.Red)
                NetApiBufferFree(varResume)
        End Select

        LV.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        ' Column 0 is narrowed to 0 after the auto-resize, so each row keeps its ID without
        ' showing it.
        LV.Columns(0).Width = 0
        LV.Visible = True
        LV.EndUpdate()

        Formx.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Server is ByRef, so an empty string passed in a variable comes back as Nothing.
    ''' </summary>
    Public Sub CloseOpenFile(ByRef Server As String, ByRef ID As Integer)

        On Error Resume Next

        Dim varServer As IntPtr

        If Len(Server) = 0 Then
            Server = Nothing
        Else
            Server = Server
        End If

        ' For Nothing, StringToCoTaskMemUni returns IntPtr.Zero, which NetFileClose treats as the
        ' local computer.
        varServer = Marshal.StringToCoTaskMemUni(Server)

        ' Clearing Err first means the check below sees only errors from the close call itself.
        Err.Clear()

        ReportProgress("Closing file " & ID, Color.Black)

        Dim intRetVal As Integer = NetFileClose(varServer, ID)

        Marshal.FreeCoTaskMem(varServer)

        If Err.Description = "" AndAlso intRetVal = 0 Then
            ReportProgress("Ready", Color.Green)
        Else
            ' A nonzero return code is shown as its number; otherwise the Err description is
            ' shown.
            ReportProgress("Error closing file " & ID & " : " & If(intRetVal <> 0, CStr(intRetVal), Err.Description), Color.Red)
        End If

    End Sub

    ''' <summary>
    ''' Tests the pointer size of the running process: 8 bytes selects the 64-bit record layout.
    ''' </summary>
    Private Function IsOS64() As Boolean
        If IntPtr.Size = 8 Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
