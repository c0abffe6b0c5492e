' Converts an Excel workbook to PDF through Office COM automation. ConvertExcelToPDF either starts
' its own hidden Excel instance or borrows one from the caller, opens the file read-only, and
' passes it to ProcessAndExportWorkbook. That method runs ProcessWorksheet on every sheet and then
' exports the whole workbook. ProcessWorksheet trims trailing empty rows and columns, sets the
' print area to what remains, then sets headers, margins, fit-to-width scaling and orientation.
' Helpers log their own errors. Trimming and header steps swallow errors while sheet processing
' rethrows them, and ConverterImage also uses SafeReleaseComObject.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Public Class ConverterExcel

    ''' <summary>
    ''' Errors never reach the caller: each failure is logged and shown in a message box, so the
    ''' caller cannot tell from the call alone whether a PDF was written. Only an application this
    ''' method created is quit and released. A sharedApp stays open for the caller's next file,
    ''' while the workbook opened here is closed in Finally.
    ''' </summary>
    Public Shared Sub ConvertExcelToPDF(excelPath As String, pdfPath As String, removeHeadersFooters As Boolean, Optional sharedApp As Excel.Application = Nothing)
        ' Ownership is recorded before excelApp can be reassigned, so Finally knows whether
        ' quitting Excel is this method's job.
        Dim createdApp As Boolean = (sharedApp Is Nothing)
        Dim excelApp As Excel.Application = sharedApp
        Dim workbook As Excel.Workbook = Nothing

        Try
            LogMessage("Starting Excel to PDF conversion")
            LogMessage($"Input file: {excelPath}")
            LogMessage($"Output file: {pdfPath}")

            If createdApp Then
                excelApp = CreateExcelApplication()
            End If

            ' CreateExcelApplication returns Nothing instead of throwing, so this check turns that
            ' result into an exception for the shared Catch.
            If excelApp Is Nothing Then
                Throw New Exception("Failed to create Excel application")
            End If

            workbook = OpenWorkbook(excelApp, excelPath)
            If workbook Is Nothing Then
                Throw New Exception("Failed to open workbook")
            End If

            ' Only the file extension selects the .xlsb path; a binary workbook saved under
            ' another extension uses UsedRange instead.
            Dim isXLSB As Boolean = excelPath.EndsWith(".xlsb", StringComparison.OrdinalIgnoreCase)
            ProcessAndExportWorkbook(workbook, pdfPath, removeHeadersFooters, isXLSB)

            LogMessage("Conversion completed successfully")

        Catch ex As Exception
            LogMessage($"Error in ConvertExcelToPDF: {ex.Message}")
            LogMessage($"Stack Trace: {ex.StackTrace}")
            MessageBox.Show($"Error converting Excel to PDF: {ex.Message}", "Conversion Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If workbook IsNot Nothing Then
                Try
                    ' Closing without saving discards the trimming and page-setup changes made
                    ' during processing.
                    workbook.Close(False)
                Catch ex As Exception
                    LogMessage($"Error closing workbook: {ex.Message}")
                End Try
            End If
            SafeReleaseComObject(workbook)
            If createdApp AndAlso excelApp IsNot Nothing Then
                Try
                    excelApp.Quit()
                Catch ex As Exception
                    LogMessage($"Error quitting Excel application: {ex.Message}")
                End Try
                SafeReleaseComObject(excelApp)
                ' Collecting and then waiting for finalizers lets any leftover runtime-callable
                ' wrappers drop their references, so the Excel process can exit.
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing rather than throwing when Excel cannot start. The instance is hidden,
    ''' suppresses alert dialogs that would block an unattended run, and force-disables macros, so
    ''' opening a file does not run its code.
    ''' </summary>
    Public Shared Function CreateExcelApplication() As Excel.Application
        Try
            Dim app = New Excel.Application()
            app.Visible = False
            app.DisplayAlerts = False
            app.AutomationSecurity = Microsoft.Office.Core.MsoAutomationSecurity.msoAutomationSecurityForceDisable
            Return app
        Catch ex As Exception
            LogMessage($"Error creating Excel application: {ex.Message}")
            Return Nothing
        End Try
    End Function

    Public Shared Function OpenWorkbook(excelApp As Excel.Application, filePath As String) As Excel.Workbook
        Try
            ' The positional arguments are UpdateLinks = False and ReadOnly = True, so external
            ' links are not refreshed and the source is opened read-only.
            Return excelApp.Workbooks.Open(filePath, False, True)
        Catch ex As Exception
            LogMessage($"Error opening workbook: {ex.Message}")
            Return Nothing
        End Try
    End Function

    Public Shared Sub ProcessAndExportWorkbook(workbook As Excel.Workbook, pdfPath As String, removeHeadersFooters As Boolean, isXLSB As Boolean)
        Try
            LogMessage("Starting workbook processing and export")

            ' A sheet that fails is logged and keeps whatever settings it had reached. The loop
            ' moves on, and that sheet is still part of the export.
            For Each worksheet As Excel.Worksheet In workbook.Worksheets
                Try
                    ProcessWorksheet(worksheet, removeHeadersFooters, isXLSB)
                Catch ex As Exception
                    LogMessage($"Error processing worksheet '{worksheet.Name}': {ex.Message}")
                End Try
            Next

            ' Exporting the workbook rather than each sheet puts every sheet into one PDF, each
            ' with the print area and page setup set above. A failure here is rethrown to
            ' ConvertExcelToPDF.
            workbook.ExportAsFixedFormat(Excel.XlFixedFormatType.xlTypePDF, pdfPath)
            LogMessage("Workbook exported to PDF successfully")

        Catch ex As Exception
            LogMessage($"Error in ProcessAndExportWorkbook: {ex.Message}")
            LogMessage($"Stack Trace: {ex.StackTrace}")
            Throw
        End Try
    End Sub

    Public Shared Sub ProcessWorksheet(worksheet As Excel.Worksheet, removeHeadersFooters As Boolean, isXLSB As Boolean)
        Try
            LogMessage($"Processing worksheet: {worksheet.Name}")

            Dim usedRange As Excel.Range
            ' For .xlsb files the range is rebuilt from cell contents, since UsedRange can also
            ' cover cells that are formatted but empty.
            If isXLSB Then
                usedRange = GetActualUsedRange(worksheet)
            Else
                usedRange = worksheet.UsedRange
            End If

            RemoveEmptyRowsAndColumns(usedRange)

            worksheet.PageSetup.PrintArea = usedRange.Address

            If removeHeadersFooters Then
                RemoveHeadersAndFooters(worksheet)
            Else
                AdjustForHeadersAndFooters(worksheet)
            End If

            ' Zoom must be False for the FitTo settings to apply. FitToPagesWide = 1 fits all
            ' columns onto one page width, and FitToPagesTall = False lets the row count decide
            ' how many pages follow.
            worksheet.PageSetup.Zoom = False
            worksheet.PageSetup.FitToPagesWide = 1
            worksheet.PageSetup.FitToPagesTall = False

            ' These run after the header/footer step, so they are the final left and right margins,
            ' and without headers and footers the final top and bottom ones. 0.25 in is 18 points
            ' and 0.5 in is 36 points.
            worksheet.PageSetup.LeftMargin = worksheet.Application.InchesToPoints(0.25)
            worksheet.PageSetup.RightMargin = worksheet.Application.InchesToPoints(0.25)
            If removeHeadersFooters Then
                worksheet.PageSetup.TopMargin = worksheet.Application.InchesToPoints(0.5)
                worksheet.PageSetup.BottomMargin = worksheet.Application.InchesToPoints(0.5)
            End If

            ' The range's width and height are compared in points. A block 800 points wide and 300
            ' tall prints landscape, and a square block prints portrait.
            If CDbl(usedRange.Width) > CDbl(usedRange.Height) Then
                worksheet.PageSetup.Orientation = Excel.XlPageOrientation.xlLandscape
            Else
                worksheet.PageSetup.Orientation = Excel.XlPageOrientation.xlPortrait
            End If


            LogMessage($"Finished processing worksheet: {worksheet.Name}")
        Catch ex As Exception
            LogMessage($"Error processing worksheet '{worksheet.Name}': {ex.Message}")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Finds the last filled row and column with End(xlUp) and End(xlToLeft), the same jumps as
    ''' Ctrl+arrow keys. The result is always anchored at A1, and any error falls back to UsedRange.
    ''' </summary>
    Private Shared Function GetActualUsedRange(worksheet As Excel.Worksheet) As Excel.Range
        Try
            LogMessage($"Getting actual used range for worksheet: {worksheet.Name}")

            Dim lastRow As Long = 1
            Dim lastColumn As Long = 1

            ' First estimates come from the last filled cell in column A and in row 1.
            lastRow = CType(worksheet.Cells(worksheet.Rows.Count, 1), Excel.Range).End(Excel.XlDirection.xlUp).Row
            lastColumn = CType(worksheet.Cells(1, worksheet.Columns.Count), Excel.Range).End(Excel.XlDirection.xlToLeft).Column

            ' Each row up to that bound is scanned so that a longer row raises lastColumn.
            For row As Long = 1 To lastRow
                Dim columnInRow As Long = CType(worksheet.Cells(row, worksheet.Columns.Count), Excel.Range).End(Excel.XlDirection.xlToLeft).Column
                If columnInRow > lastColumn Then
                    lastColumn = columnInRow
                End If
            Next

            ' Each column up to the widest found is probed from the bottom. Example: A1:A5 and
            ' C1:C12 filled give lastRow 5 and lastColumn 3 at first, then column C raises lastRow
            ' to 12.
            For col As Long = 1 To lastColumn
                Dim rowInColumn As Long = CType(worksheet.Cells(worksheet.Rows.Count, col), Excel.Range).End(Excel.XlDirection.xlUp).Row
                If rowInColumn > lastRow Then
                    lastRow = rowInColumn
                End If
            Next

            ' An empty sheet also ends here, because End(xlUp) from the bottom of an empty column
            ' stops at row 1.
            If lastRow = 1 And lastColumn = 1 Then
                Return worksheet.Range("A1")
            End If

            Return worksheet.Range(worksheet.Cells(1, 1), worksheet.Cells(lastRow, lastColumn))
        Catch ex As Exception
            LogMessage($"Error getting actual used range: {ex.Message}")
            Return worksheet.UsedRange
        End Try
    End Function

    ''' <summary>
    ''' Only trailing blank rows at the bottom and trailing blank columns at the right are deleted.
    ''' Each loop stops at the first line whose CountA is nonzero, so blank lines inside the data
    ''' stay. Errors are logged and swallowed.
    ''' </summary>
    Public Shared Sub RemoveEmptyRowsAndColumns(usedRange As Excel.Range)
        Try
            LogMessage("Removing empty rows and columns")
            Dim rowCount As Integer = usedRange.Rows.Count
            Dim columnCount As Integer = usedRange.Columns.Count

            Dim worksheetFunction As Excel.WorksheetFunction = usedRange.Worksheet.Application.WorksheetFunction

            ' Walking from the end means a deletion never shifts the rows still to be visited.
            For row As Integer = rowCount To 1 Step -1
                If worksheetFunction.CountA(usedRange.Rows(row)) = 0 Then
                    CType(usedRange.Rows(row), Excel.Range).Delete()
                Else
                    Exit For
                End If
            Next

            For col As Integer = columnCount To 1 Step -1
                If worksheetFunction.CountA(usedRange.Columns(col)) = 0 Then
                    CType(usedRange.Columns(col), Excel.Range).Delete()
                Else
                    Exit For
                End If
            Next
            LogMessage("Finished removing empty rows and columns")
        Catch ex As Exception
            LogMessage($"Error in RemoveEmptyRowsAndColumns: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Empty strings clear all six header and footer sections. ProcessWorksheet sets the margins
    ''' afterwards.
    ''' </summary>
    Public Shared Sub RemoveHeadersAndFooters(worksheet As Excel.Worksheet)
        Try
            LogMessage($"Removing headers and footers from worksheet: {worksheet.Name}")
            worksheet.PageSetup.LeftHeader = ""
            worksheet.PageSetup.CenterHeader = ""
            worksheet.PageSetup.RightHeader = ""
            worksheet.PageSetup.LeftFooter = ""
            worksheet.PageSetup.CenterFooter = ""
            worksheet.PageSetup.RightFooter = ""
        Catch ex As Exception
            LogMessage($"Error removing headers and footers: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Reserves 1 inch (72 points) at the top and bottom and places the header and footer 0.5 inch
    ''' (36 points) from the edge, inside that space.
    ''' </summary>
    Public Shared Sub AdjustForHeadersAndFooters(worksheet As Excel.Worksheet)
        Try
            LogMessage($"Adjusting for headers and footers in worksheet: {worksheet.Name}")
            worksheet.PageSetup.TopMargin = worksheet.Application.InchesToPoints(1.0)
            worksheet.PageSetup.BottomMargin = worksheet.Application.InchesToPoints(1.0)
            worksheet.PageSetup.HeaderMargin = worksheet.Application.InchesToPoints(0.5)
            worksheet.PageSetup.FooterMargin = worksheet.Application.InchesToPoints(0.5)
        Catch ex As Exception
            LogMessage($"Error adjusting for headers and footers: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Accepts Nothing and logs failures instead of throwing, so cleanup code in Finally blocks can
    ''' call it without raising a new error.
    ''' </summary>
    Public Shared Sub SafeReleaseComObject(obj As Object)
        Try
            If obj IsNot Nothing Then
                Marshal.ReleaseComObject(obj)
            End If
        Catch ex As Exception
            LogMessage($"Error releasing COM object: {ex.Message}")
        Finally
            obj = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Each message is prefixed with the local time down to milliseconds before going to
    ''' AppLogger.Info.
    ''' </summary>
    Public Shared Sub LogMessage(message As String)
        AppLogger.Info($"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} - {message}")
    End Sub

End Class
