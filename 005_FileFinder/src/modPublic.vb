' State shared by the scanning code: the Excel application, workbook and sheet objects, the next
' sheet row, the output file name, and the Running and StopSearch flags.
Option Strict Off
Option Explicit On
Imports System.IO

Module modPublic
    Public Structure OneScan
        Public Path As String
        Public SearchPattern As String
        Public Excel As String
    End Structure

    Public ListToScan As New ArrayList

    Public ExcelRow As Integer

    Public oXL As Object
    Public oBook As Object
    Public oSheet As Object

    Public Excel As Boolean
    Public StopSearch As Boolean = False
    Public Running As Boolean
    Public SaveFileName As String
End Module
