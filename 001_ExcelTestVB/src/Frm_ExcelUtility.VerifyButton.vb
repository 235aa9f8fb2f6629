' Runs the verify action from either the button or the menu item: first it checks activation, then
' it formats the workbook's sheets and verifies them, and if that passes it offers to generate the
' text file. Activation is checked through the web app when webapp.ini exists, or through the
' drive-based registration check when it does not. For years from 2020 a permission flag and a
' version comparison can trigger an updated XML download. The code rebinds the shared workbook
' fields (workbook, sheet, sheetChallan, sheetDeductor, sheetSalary) for the form type before the
' verification routine runs. It also leaves NewSectionColno, strSheetname, VerifySuccessfully and
' IsClickonExportbutton set for code outside this method.
Imports ExcelTestVB.Workbook.Import
Imports System.Data
Imports System.Linq
Imports ExcelTestVB.MdlMain
Imports DevExpress.Spreadsheet
Imports System.IO
Imports Microsoft.Office.Interop
Imports BrasatiaDownload
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports Scripting
Imports System.Data.OleDb
Imports BrasatiaPostActivity
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports DevExpress.XtraEditors


Partial Public Class Frm_ExcelUtility
	Inherits System.Windows.Forms.Form

	Public Sub BtnVerify_Click(sender As Object, e As EventArgs) Handles VerifyDataToolStripMenuItem.Click, BtnVerifyData.Click
		' Records whether BeginUpdate is in effect, so the Catch block calls EndUpdate only when
		' the control is still suspended. It is set right after BeginUpdate and cleared after the
		' first EndUpdate.
		Dim updateSuspended As Boolean = False
		Try

			Dim fso = New FileSystemObject
			Dim p_drivePath As String
			' Both flags start True here. In this method only the registration failures and the
			' web check change them, and the formatting and verification block runs only while
			' blFindpath is True.
			blFindpath = True
			CreateLog("Step 1", "Before SearchOSDrivePath", "Step 1 b")
			p_drivePath = SearchOSDrivePath()
			CreateLog("Step 1", "after SearchOSDrivePath :" + p_drivePath, "Step 1 b")
			' The root of the system directory (for example "C:\") is cut to three characters, so
			' DriveName & "TdsPath.txt" becomes "C:\TdsPath.txt".
			Dim windowsDrive As String = Path.GetPathRoot(SystemDirectory())
			Dim DriveName As String = Strings.Left(windowsDrive, 3)
			IsActivated = True
			' A webapp.ini file in the startup folder selects registration through the web app;
			' without it, the drive-based check runs.
			If File.Exists(Application.StartupPath & "\webapp.ini") Then
				CreateLog("Step 1", "BtnVerify_Click", "webapp = true")

				Dim lines() As String = File.ReadAllLines(Application.StartupPath & "\webapp.ini")
				' The file must hold at least three lines: the URL, the user name and the
				' password, each decrypted separately. With fewer lines the method stops before
				' any sheet is touched.
				If lines.Length >= 3 Then
					str_Url = EncryptionHelper.Decrypt(lines(0))
					username = EncryptionHelper.Decrypt(lines(1))
					password = EncryptionHelper.Decrypt(lines(2))
				Else
					MessageBox.Show("webapp.ini does not have enough values.")
					Exit Sub
				End If

				' The web check replaces IsActivated but leaves blFindpath set. Sheets are still
				' formatted and verified, and the exit for an inactive installation comes only
				' after VerifyData_Brasatia_ETDS.
				IsActivated = RegistrationCheckWithWebApp(str_Url, username, password)
				CreateLog("Step 2", "BtnVerify_Click, IsActivated: " & IsActivated, "webapp = true")
			Else
				' Both branches of this test run the same registration call with the same
				' arguments and differ only in the step they log.
				If fso.FolderExists(p_drivePath) Then
					CreateLog("Step 2 A", "RegistrationCheckWithDiffDrive -1", "Step 1 b")
					' The empty Then branch leaves IsActivated and blFindpath as they are, so a
					' successful check falls through. A failed check clears both, shows a message
					' and jumps to SKIP_VERIFY for cleanup.
					If RegistrationCheckWithDiffDrive(p_drivePath, 1) = True Then

					Else
						IsActivated = False
						MsgBox("You are not authorised to generate your file")
						blFindpath = False


						GoTo SKIP_VERIFY
					End If
				Else
					If fso.FileExists(DriveName & "TdsPath.txt") Then
						Dim readFileName As String = DriveName & "TdsPath.txt"
					Else
						Dim readFileName As String = DriveName & "TdsPath.ini"
					End If
					CreateLog("Step 2 B", "RegistrationCheckWithDiffDrive-2", "Step 1 b")
					If RegistrationCheckWithDiffDrive(p_drivePath, 1) = True Then

					Else
						IsActivated = False
						MsgBox("You are not authorised to generate your file")
						blFindpath = False


						GoTo SKIP_VERIFY

					End If
				End If

			End If
			CreateLog("Step 2 B", "RegistrationCheckWithDiffDrive -True", "Step 1 C")
			If blFindpath = True Then
				CreateLog("Step II- C", "RegistrationCheckWithDiffDrive -True", "Step 1 C")


				' The year is the first four characters of the displayed financial year on
				' whatever sheetDeductor held before this click. That is index 30 for 24Q and 29
				' otherwise, both zero-based. Val reads "2023-24" as 2023 and blank text as 0, and
				' 0 skips both 2020 checks.
				Dim Year As Integer
				If FormName = "24Q" Then
					Year = Val(Strings.Left(sheetDeductor.Cells(30, 1).DisplayText.ToString(), 4))
				Else
					Year = Val(Strings.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString(), 4))
				End If
				CreateLog("Step II- D", "RegistrationCheckWithDiffDrive -True", "Step 1 D")
				' With permission, an update is first downloaded when online and var_Temp is 0.
				' var_Temp is then compared with varsion_config: greater marks ExcelUpdated and
				' downloads again if online, equal only marks ExcelUpdated, and less does nothing.
				If Year >= 2020 And boolPermit20202021 = True Then
					If IsInternetAvailable() Then
						CreateLog("Step II- D", "RegistrationCheckWithDiffDrive -True", "Step 1 E")
						If var_Temp = 0 Then
							DownloadUpdatedXML()
							FinishWaiting()
						End If
						CreateLog("Step II- D", "RegistrationCheckWithDiffDrive -True", "Step 1 F")
					End If

					If var_Temp > varsion_config Then
						ExcelUpdated = True
						If IsInternetAvailable() Then
							DownloadUpdatedXML()
							FinishWaiting()
						Else
							CreateLog("Internet Not Available", "Module1", "RectifyActivatedYear")

						End If
					ElseIf var_Temp = varsion_config Then
						ExcelUpdated = True
					End If
				ElseIf Year >= 2020 And boolPermit20202021 = False Then
					FinishWaiting()
					MsgBox("You are not authorised to generate your file")

					btn_Save_Click(sender, e)
					GoTo SKIP_VERIFY
				End If
				FinishWaiting()
				CreateLog("Step 2", "after check Activation ", "BtnVerify_Click")
				' The error panel is hidden and groupBox2 collapsed to 80 before each run; the
				' error branch later widens it to 247.
				pnlErrorList.Visible = False
				groupBox2.Top = 629
				groupBox2.Height = 80
				' Repainting is suspended during the bulk formatting; updateSuspended mirrors this
				' state for the Catch block.
				SpreadsheetControl1.BeginUpdate()
				updateSuspended = True
				workbook = SpreadsheetControl1.Document
				' 27EQ binds the collector and collectee sheets, and every other form binds the
				' deductor and deductee sheets. The form branches below may rebind sheet to a
				' newer layout.
				If FormName = "27EQ" Then
					sheetChallan = workbook.Worksheets("Challan Details")
					sheet = workbook.Worksheets("Collectee Details")
					sheetDeductor = workbook.Worksheets("Collector Details")
				Else
					sheetDeductor = workbook.Worksheets("Deductor Details")
					sheetChallan = workbook.Worksheets("Challan Details")
					sheet = workbook.Worksheets("Deductee Details")
				End If
				' The TAN is read from cell B1, which is zero-based row 0, column 1.
				Global_TANNo = sheetDeductor.Cells(0, 1).DisplayText.ToString()
				' For 24Q the financial year is at index 30 and the quarter at 31. The caption
				' shows name, year, form and quarter only when the name cell is not blank.
				If FormName = "24Q" Then
					lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString()
					lblFinYear.Text = sheetDeductor.Cells(30, 1).DisplayText.ToString()
					Label6.Text = FormName
					Label5.Text = sheetDeductor.Cells(31, 1).DisplayText.ToString()

					'START: change on 17/03/2021 - The following if condition 

					If sheetDeductor.Cells(2, 1).DisplayText.ToString() <> "" Then
						Me.Text = "Web-e-Tds Revise Excel (" & sheetDeductor.Cells(2, 1).DisplayText.ToString() & " - " & sheetDeductor.Cells(30, 1).DisplayText.ToString() & " - " & FormName & " - " & sheetDeductor.Cells(31, 1).DisplayText.ToString() & ")"
					Else
						Me.Text = "Web-e-Tds Revise Excel "
						Label3.Text = ""
						lblAssessName.Text = ""
					End If
					'END
					sheetChallan = workbook.Worksheets("Challan Details")
					' Challan columns are formatted down to sheet row 1000. Deductee columns go to
					' lastRow + 1 because BottomRowIndex is zero-based; for example, index 49
					' gives "F3:F50", and that ends on the last data row.
					CType(sheetChallan.Range("K4:K1000"), Range).NumberFormat = "dd/MM/yyyy"
					CType(sheetChallan.Range("B4:B1000"), Range).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
					CType(sheetChallan.Range("H4:H1000"), Range).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
					CType(sheetChallan.Range("B4:B1000"), Range).NumberFormat = "#####.00"
					CType(sheetChallan.Range("H4:H1000"), Range).NumberFormat = "#####.00"
					CType(sheetChallan.Range("P4:P1000"), Range).NumberFormat = "#####"

					Dim lastRow As Integer = sheet.GetDataRange().BottomRowIndex
					CType(sheet.Range("F3:F" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
					CType(sheet.Range("N3:N" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
					CType(sheet.Range("O3:O" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"

					' Salary formatting is done only for Q4, and the sheet name and date columns
					' depend on the year. From 2018 the sheet is "SalaryDetailsNew", from 2013 to
					' 2017 it is "Salary Details New", and earlier years use "Salary Detail". Each
					' range runs 100 rows past the data. Substring(0, 4) throws on text shorter
					' than four characters, and the outer handler catches that.
					If sheetDeductor.Cells(31, 1).DisplayText.ToString().ToUpper().Trim() = "Q4" Then
						If sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= 2018 Then
							sheetSalary = workbook.Worksheets("SalaryDetailsNew")
							lastRow = sheetSalary.GetDataRange().BottomRowIndex + 100
							' Formatting errors in the two newer layouts are caught and dropped
							' here, while errors in the oldest layout reach the outer handler.
							Try
								CType(sheetSalary.Range("F3:F" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
								CType(sheetSalary.Range("G3:G" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
								CType(sheetSalary.Range("BT3:BT" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
								CType(sheetSalary.Range("BU3:BU" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
							Catch ex As Exception

							End Try
						ElseIf sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= 2013 Then
							sheetSalary = workbook.Worksheets("Salary Details New")
							lastRow = sheetSalary.GetDataRange().BottomRowIndex + 100
							Try
								CType(sheetSalary.Range("E3:E" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
								CType(sheetSalary.Range("F3:F" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
								CType(sheetSalary.Range("BB3:BB" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
								CType(sheetSalary.Range("BC3:BC" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
							Catch ex As Exception

							End Try
						Else
							sheetSalary = workbook.Worksheets("Salary Detail")
							lastRow = sheetSalary.GetDataRange().BottomRowIndex + 100

							CType(sheetSalary.Range("F3:F" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
							CType(sheetSalary.Range("G3:G" & lastRow), Range).NumberFormat = "dd/MM/yyyy"
							CType(sheetSalary.Range("H3:AA" & lastRow), Range).NumberFormat = "#####0.00"
						End If
					End If
				ElseIf FormName = "26Q" Then
					lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString()
					lblFinYear.Text = sheetDeductor.Cells(29, 1).DisplayText.ToString()
					Label6.Text = FormName
					Label5.Text = sheetDeductor.Cells(31, 1).DisplayText.ToString()

					'START: change on 17/03/2021 - The following if condition 

					If sheetDeductor.Cells(2, 1).DisplayText.ToString() <> "" Then
						Me.Text = "Web-e-Tds Revise Excel (" & sheetDeductor.Cells(2, 1).DisplayText.ToString() & " - " & sheetDeductor.Cells(29, 1).DisplayText.ToString() & " - " & FormName & " - " & sheetDeductor.Cells(31, 1).DisplayText.ToString() & ")"
					Else
						Me.Text = "Web-e-Tds Revise Excel "
						Label3.Text = ""
						lblAssessName.Text = ""
					End If
					'END
					FinYear = Strings.Left(lblFinYear.Text, 4)
					If Val(FinYear) >= 2026 Then
						sheet = workbook.Worksheets("New Deductee Details")
						NewSectionColno = 2
						strSheetname = "New Deductee Details"
					Else
						sheet = workbook.Worksheets("Deductee Details")
						NewSectionColno = 0
						strSheetname = "Deductee Details"
					End If
					sheet.SelectedCell = sheet.Range("A3")

					sheetChallan = workbook.Worksheets("Challan Details")
					CType(sheetChallan.Range("L4:L1000"), Range).NumberFormat = "dd/MM/yyyy"
					Dim lastRow As Integer = sheet.GetDataRange().BottomRowIndex

					If Val(FinYear) >= 2026 Then
						CType(sheet.Range("I3:I" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
						CType(sheet.Range("K3:K" & lastRow + 1), Range).NumberFormat = "#####.0000"
						CType(sheet.Range("Q3:Q" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
					Else
						CType(sheet.Range("G3:G" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
						CType(sheet.Range("I3:I" & lastRow + 1), Range).NumberFormat = "#####.0000"
						CType(sheet.Range("O3:O" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
					End If

				ElseIf FormName = "27Q" Then
					' 27Q formats its sheets exactly like 26Q; the two forms differ only in the
					' deductee filler used during generation.
					CreateLog("Step 1", "Step 1", "Step 1 a")
					lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString()
					lblFinYear.Text = sheetDeductor.Cells(29, 1).DisplayText.ToString()
					Label6.Text = FormName
					Label5.Text = sheetDeductor.Cells(31, 1).DisplayText.ToString()

					'START: change on 17/03/2021 - The following if condition 

					If sheetDeductor.Cells(2, 1).DisplayText.ToString() <> "" Then
						Me.Text = "Web-e-Tds Revise Excel (" & sheetDeductor.Cells(2, 1).DisplayText.ToString() & " - " & sheetDeductor.Cells(29, 1).DisplayText.ToString() & " - " & FormName & " - " & sheetDeductor.Cells(31, 1).DisplayText.ToString() & ")"
					Else
						Me.Text = "Web-e-Tds Revise Excel "
						Label3.Text = ""
						lblAssessName.Text = ""
					End If
					'END
					FinYear = Strings.Left(lblFinYear.Text, 4)
					If Val(FinYear) >= 2026 Then
						sheet = workbook.Worksheets("New Deductee Details")
						NewSectionColno = 2
						strSheetname = "New Deductee Details"
					Else
						sheet = workbook.Worksheets("Deductee Details")
						NewSectionColno = 0
						strSheetname = "Deductee Details"
					End If
					sheet.SelectedCell = sheet.Range("A3")

					sheetChallan = workbook.Worksheets("Challan Details")
					CType(sheetChallan.Range("L4:L1000"), Range).NumberFormat = "dd/MM/yyyy"
					Dim lastRow As Integer = sheet.GetDataRange().BottomRowIndex

					If Val(FinYear) >= 2026 Then
						CType(sheet.Range("I3:I" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
						CType(sheet.Range("K3:K" & lastRow + 1), Range).NumberFormat = "#####.0000"
						CType(sheet.Range("Q3:Q" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
					Else
						CType(sheet.Range("G3:G" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
						CType(sheet.Range("I3:I" & lastRow + 1), Range).NumberFormat = "#####.0000"
						CType(sheet.Range("O3:O" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
					End If

				Else
					' This branch handles 27EQ. It takes the year from AccYear as already set, not
					' from the sheet label. From 2026 it uses "New Collectee Details", shifting
					' the columns by two (H→J, L:O→N:Q) and filtering A3:AW instead of A3:AX.
					If Val(AccYear) >= 2026 Then
						sheet = workbook.Worksheets("New Collectee Details")
						NewSectionColno = 2
						strSheetname = "New Collectee Details"
					Else
						sheet = workbook.Worksheets("Collectee Details")
						NewSectionColno = 0
						strSheetname = "Collectee Details"
					End If

					sheetDeductor = workbook.Worksheets("Collector Details")

					lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString()
					lblFinYear.Text = sheetDeductor.Cells(29, 1).DisplayText.ToString()
					Label6.Text = FormName
					Label5.Text = sheetDeductor.Cells(31, 1).DisplayText.ToString()

					'START: change on 17/03/2021 - The following if condition 

					If sheetDeductor.Cells(2, 1).DisplayText.ToString() <> "" Then
						Me.Text = "Web-e-Tds Revise Excel (" & sheetDeductor.Cells(2, 1).DisplayText.ToString() & " - " & sheetDeductor.Cells(29, 1).DisplayText.ToString() & " - " & FormName & " - " & sheetDeductor.Cells(31, 1).DisplayText.ToString() & ")"
					Else
						Me.Text = "Web-e-Tds Revise Excel "
						Label3.Text = ""
						lblAssessName.Text = ""
					End If
					'END

					sheet.SelectedCell = sheet.Range("A3")
					sheetChallan = workbook.Worksheets("Challan Details")
					CType(sheetChallan.Range("L4:L1000"), Range).NumberFormat = "dd/MM/yyyy"
					Dim lastRow As Integer = sheet.GetDataRange().BottomRowIndex

					If Val(AccYear) >= 2026 Then
						CType(sheet.Range("J3:J" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
						CType(sheet.Range("N3:Q" & lastRow + 1), Range).NumberFormat = "#####.00"
						Dim rngFilter As Range = sheet.Range("A3:AW" & lastRow + 1)
						' Set AutoFilter
						sheet.AutoFilter.Apply(rngFilter)
					Else
						CType(sheet.Range("H3:H" & lastRow + 1), Range).NumberFormat = "dd/MM/yyyy"
						CType(sheet.Range("L3:O" & lastRow + 1), Range).NumberFormat = "#####.00"
						Dim rngFilter As Range = sheet.Range("A3:AX" & lastRow + 1)
						' Set AutoFilter
						sheet.AutoFilter.Apply(rngFilter)
					End If

					' The sort column is an offset from column A of the filtered range. Adding
					' NewSectionColno makes it reach the same field in both layouts: 19 gives
					' column T, and 21 gives column V.
					sheet.AutoFilter.SortState.Sort(19 + NewSectionColno, False)

				End If

				' The error list is emptied before verification, so the count read afterwards
				' reflects only this run. That count decides between offering the file and showing
				' the error panel.
				LVErrorList.Items.Clear()
				CreateLog("Step 1", "Step 1", "Step 1 b")
				' Updates resume before verification, and updateSuspended is cleared so the Catch
				' block will not call EndUpdate a second time.
				SpreadsheetControl1.EndUpdate()
				updateSuspended = False

				VerifyData_Brasatia_ETDS()
				FinishWaiting()


				' This exit also skips the SKIP_VERIFY cleanup, so IsClickonExportbutton keeps its
				' earlier value.
				If IsActivated = False Then
					Exit Sub
				End If
				CreateLog("Step 9", "Step 9", "LVErrorList.Items.Count :" & LVErrorList.Items.Count & ", IsClickonExportbutton : " & IsClickonExportbutton)
				SpreadsheetControl1.EndUpdate()
				' Removes the AutoFilter applied during 27EQ formatting, and any other filter on
				' sheet.
				sheet.AutoFilter.Disable()

				' At least one change flag must be set, unless cell C2 on the deductor sheet reads
				' "Modify without TAN".
				If isChallanModify = False And isChallanAdd = False And isModify = False And isPANModify = False And isSalaryC4 = False Then
					If sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then

					Else
						MsgBox("Please make atleast one change")
						Exit Sub
					End If
				End If
				If LVErrorList.Items.Count = 0 Then
					groupBox2.Height = 80
					' A non-premium client with more than 100000 deductees leaves here without any
					' prompt.
					If IsPremiumClient = False AndAlso TotalDeducteeCount > 100000 Then
						Exit Sub
					End If
					FinishWaiting()
					CreateLog("Step 10", "Step 10", "LVErrorList.Items.Count :" & LVErrorList.Items.Count & ", IsClickonExportbutton : " & IsClickonExportbutton)
					' Button2 makes No the default answer, so pressing Enter does not start
					' generation.
					ANS = MessageBox.Show("No Error !" & System.Environment.NewLine & "Do you want to generate text file ?", "Web-e-Tds", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

					If ANS = DialogResult.Yes Then
						If LVErrorList.Items.Count = 0 Then
							' Each form fills its data tables before Generatefile runs. For 24Q in
							' Q4, the salary tables depend on AccYear: 2018 or later uses the new
							' layout plus section 194P, 2013 to 2017 (for example 2015) uses the
							' older new layout, and 2012 or earlier uses the original. 26Q, 27Q
							' and 27EQ share one challan builder.
							If FormName = "24Q" Then
								CreateLog("Filling data in Datatable.. start", "ExcelRevise 24Q", "Web-e-TdsReviseExcel")

								FillDeducteeDetails24Q_DT()
								FillChallanDetails24Q_DT()
								If nQuarter = "Q4" Then
									If AccYear >= 2018 Then
										FillSalaryNewfromfy2018_DT()
										FillSalarySection194P_DT()
									ElseIf AccYear > 2012 And AccYear < 2018 Then
										FillSalaryDetailsNew_DT()
									Else
										FillSalaryDetails_DT()
									End If
								End If
								CreateLog("Filling data in Datatable.. End", "ExcelRevise 24Q", "Web-e-TdsReviseExcel")

							ElseIf FormName = "26Q" Then
								CreateLog("Filling data in Datatable.. start", "ExcelRevise 26Q", "Web-e-TdsReviseExcel")
								FillDeductee26Q_Data()
								CreateChallan26Q_Data()
								CreateLog("Filling data in Datatable.. End", "ExcelRevise 26Q", "Web-e-TdsReviseExcel")
							ElseIf FormName = "27Q" Then
								CreateLog("Filling data in Datatable.. start", "ExcelRevise 27Q", "Web-e-TdsReviseExcel")
								FillDeductee27Q_Data()
								CreateChallan26Q_Data()
								CreateLog("Filling data in Datatable.. End", "ExcelRevise 27Q", "Web-e-TdsReviseExcel")
							ElseIf FormName = "27EQ" Then
								CreateLog("Filling data in Datatable.. start", "ExcelRevise 27EQ", "Web-e-TdsReviseExcel")
								FillDeductee27EQ_Data()
								CreateChallan26Q_Data()
								CreateLog("Filling data in Datatable.. End", "ExcelRevise 27EQ", "Web-e-TdsReviseExcel")
							End If
						End If
						' After generation the method returns with VerifySuccessfully set True,
						' bypassing the SKIP_VERIFY block.
						Generatefile(sender, e)
						IsClickonExportbutton = False
						VerifySuccessfully = True
						SpreadsheetControl1.EndUpdate()
						Exit Sub
					ElseIf ANS = DialogResult.No Then
						' On No the form is brought back to the front for editing. Execution then
						' falls through to SKIP_VERIFY, which sets IsClickonExportbutton back to
						' False.
						IsClickonExportbutton = True
						Me.BringToFront()
						Me.Focus()
						VerifySuccessfully = True
					End If
					CreateLog("Step 11", "Step 11", "LVErrorList.Items.Count :" & LVErrorList.Items.Count & ", IsClickonExportbutton : " & IsClickonExportbutton)
				Else
					' With errors present, groupBox2 is widened to 247 and the error panel is
					' brought to the front, and VerifySuccessfully is set False.
					FinishWaiting()
					groupBox2.Visible = True
					CreateLog("Step 13", "Step 13", "LVErrorList.Items.Count :" & LVErrorList.Items.Count & ", IsClickonExportbutton : " & IsClickonExportbutton)
					groupBox2.Height = 247
					pnlErrorList.Visible = True
					pnlErrorList.BringToFront()
					VerifySuccessfully = False
				End If
			End If

' Reached by the GoTo jumps and by falling out of the verify block through the No answer and error
' branches. The Exit Sub paths never reach it.
SKIP_VERIFY:
			CreateLog("Step 14", "Step 14", "LVErrorList.Items.Count :" & LVErrorList.Items.Count & ", IsClickonExportbutton : " & IsClickonExportbutton)
			IsClickonExportbutton = False
			FinishWaiting()

		Catch ex As Exception

			' Exceptions are logged and shown to the user.
			FinishWaiting()
			' EndUpdate is called only while updates are still suspended, so each BeginUpdate is
			' matched once even when an exception is thrown during formatting.
			If updateSuspended Then SpreadsheetControl1.EndUpdate() : updateSuspended = False
			VerifySuccessfully = False

			CreateLog(ex, Me.Name, "BtnVerifyData_Click")
			MessageBox.Show(ex.Message, "Web-e-Tds", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

End Class
