Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports Ionic.Zip


Partial Public Class liveupdate
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Backs up the flagged files into StartupPath\UpdateVer\Ver&lt;glb_ver&gt;. Main components
    ''' are moved out of the startup folder, while helper tools are copied and left in place.
    ''' </summary>
    Private Sub MoveOriginalFile()

        ' CreateDirectory also creates UpdateVer if it is missing, so a first run needs no extra
        ' step.
        If System.IO.Directory.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver) = False Then
            ' The folder name is "Ver" joined to the text of glb_ver, so with glb_ver 7 every
            ' backup below goes to StartupPath\UpdateVer\Ver7; each later path rebuilds this same
            ' string by hand, so a change to the folder layout has to be repeated in every block.
            System.IO.Directory.CreateDirectory(Application.StartupPath & "\UpdateVer\Ver" & glb_ver)
        End If

        ' Each flag field is read once and then reset to False, so it acts as a one-shot request:
        ' calling the Sub a second time backs up nothing until the flags are set True again.
        If boolentity = True Then

            Try


                ' File.Move throws when the destination exists, so any earlier backup of the same
                ' file is deleted first and the newest installed copy wins.
                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Entity.dll") = True Then
                    ' The delete runs before the move, so if the move then throws, for example
                    ' because the startup copy is absent or locked, the Catch swallows the error
                    ' and the version folder is left with no copy of this file.
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Entity.dll")
                    ' Source and target differ only in their folder and both keep the name
                    ' Entity.dll, so after a successful move the startup folder no longer holds
                    ' Entity.dll.
                    File.Move(Application.StartupPath & "\Entity.dll", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Entity.dll")

                Else
                    ' With no earlier backup present the move is the only step, and a failure here
                    ' leaves the startup copy exactly where it was.
                    File.Move(Application.StartupPath & "\Entity.dll", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Entity.dll")

                End If
            Catch ex As Exception

            End Try
            ' Cleared whether or not the move succeeded, so a missing source or locked file is not
            ' retried by a later call.
            boolentity = False
        End If

        ' DALC.dll follows the same pattern as Entity.dll: remove any older backup, move the
        ' startup file into the version folder, then reset the flag.
        If booldalc = True Then

            Try


                ' Each component has its own Try, so a failure here does not stop the later
                ' components from being backed up.
                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\DALC.dll") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\DALC.dll")
                    File.Move(Application.StartupPath & "\DALC.dll", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\DALC.dll")
                Else
                    File.Move(Application.StartupPath & "\DALC.dll", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\DALC.dll")

                End If
            Catch ex As Exception

            End Try
            ' Reset outside the Try, as with boolentity, so it runs whether the move succeeded or
            ' was swallowed by the Catch.
            booldalc = False
        End If
        If boolbll = True Then

            Try


                ' As with the other moved components, the old backup is deleted before anyone
                ' knows whether the move will succeed.
                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\BLL.dll") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\BLL.dll")
                    File.Move(Application.StartupPath & "\BLL.dll", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\BLL.dll")
                Else
                    File.Move(Application.StartupPath & "\BLL.dll", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\BLL.dll")

                End If
            Catch ex As Exception

            End Try
            boolbll = False
        End If
        ' The flag name and the file name differ here: boolctlpayroll guards Controllar.dll, so
        ' trace a file to its flag by the file name in the block, not by the flag's name.
        If boolctlpayroll = True Then

            Try


                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Controllar.dll") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Controllar.dll")
                    File.Move(Application.StartupPath & "\Controllar.dll", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Controllar.dll")

                Else
                    File.Move(Application.StartupPath & "\Controllar.dll", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Controllar.dll")

                End If
            Catch ex As Exception

            End Try
            boolctlpayroll = False
        End If
        ' Executables are handled exactly like the DLLs; once Web-e-TDS.exe is moved out, the
        ' startup folder has no copy of it to start.
        If boolwebetds = True Then

            Try


                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.exe") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.exe")
                    File.Move(Application.StartupPath & "\Web-e-TDS.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.exe")

                Else
                    File.Move(Application.StartupPath & "\Web-e-TDS.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.exe")

                End If
            Catch ex As Exception

            End Try
            boolwebetds = False
        End If
        ' boolwebetdsLiveUpdate guards TDSLiveUpdate.exe, which is also moved rather than copied,
        ' so after this block succeeds the startup folder has no TDSLiveUpdate.exe.
        If boolwebetdsLiveUpdate = True Then

            Try


                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\TDSLiveUpdate.exe") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\TDSLiveUpdate.exe")
                    File.Move(Application.StartupPath & "\TDSLiveUpdate.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\TDSLiveUpdate.exe")

                Else
                    File.Move(Application.StartupPath & "\TDSLiveUpdate.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\TDSLiveUpdate.exe")

                End If
            Catch ex As Exception

            End Try
            boolwebetdsLiveUpdate = False
        End If

        ' boolPayrollServer guards TDSeServer.exe; because every block touches only its own source
        ' and target pair, the order of these blocks does not change the result of any other
        ' block.
        If boolPayrollServer = True Then

            Try


                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\TDSeServer.exe") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\TDSeServer.exe")
                    File.Move(Application.StartupPath & "\TDSeServer.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\TDSeServer.exe")

                Else
                    File.Move(Application.StartupPath & "\TDSeServer.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\TDSeServer.exe")

                End If
            Catch ex As Exception

            End Try
            boolPayrollServer = False
        End If

        ' Unlike the components above, these tools are copied rather than moved, so they stay in
        ' the startup folder after the backup.
        If Other = True Then

            ' A single flag, Other, covers all five tools, while each moved component has a flag
            ' of its own.
            Try
                ' File.Copy without the overwrite argument throws when the target exists, hence
                ' the delete before each copy.
                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\BackupRestore.exe") = True Then
                    ' Because the tool is copied and not moved, a failure after this delete still
                    ' leaves the startup copy in place; only the backup in the version folder is
                    ' lost.
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\BackupRestore.exe")
                    File.Copy(Application.StartupPath & "\BackupRestore.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\BackupRestore.exe")
                Else
                    File.Copy(Application.StartupPath & "\BackupRestore.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\BackupRestore.exe")

                End If
            Catch ex As Exception

            End Try
            ' Each tool has its own Try, so a missing or locked tool is skipped without stopping
            ' the rest.
            Try
                ' A missing ImportPreviousYear.exe in the startup folder makes File.Copy throw,
                ' and the Catch below ignores it, so the other tools are still copied.
                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\ImportPreviousYear.exe") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\ImportPreviousYear.exe")
                    File.Copy(Application.StartupPath & "\ImportPreviousYear.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\ImportPreviousYear.exe")
                Else
                    File.Copy(Application.StartupPath & "\ImportPreviousYear.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\ImportPreviousYear.exe")

                End If
            Catch ex As Exception

            End Try
            ' RepairTable.exe uses the same delete-then-copy steps; an existing backup is always
            ' replaced by the current startup copy.
            Try
                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\RepairTable.exe") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\RepairTable.exe")
                    File.Copy(Application.StartupPath & "\RepairTable.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\RepairTable.exe")
                Else
                    File.Copy(Application.StartupPath & "\RepairTable.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\RepairTable.exe")

                End If
            Catch ex As Exception

            End Try
            Try
                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\PreviousYear.exe") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\PreviousYear.exe")
                    File.Copy(Application.StartupPath & "\PreviousYear.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\PreviousYear.exe")
                Else
                    File.Copy(Application.StartupPath & "\PreviousYear.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\PreviousYear.exe")

                End If
            Catch ex As Exception

            End Try
            ' The Sub returns nothing and every exception is swallowed, so a caller cannot tell
            ' how many of the files were actually backed up; if every copy and move fails, the
            ' version folder exists but may be empty.
            Try
                If File.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\RegisterCOM.exe") = True Then
                    File.Delete(Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\RegisterCOM.exe")
                    File.Copy(Application.StartupPath & "\RegisterCOM.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\RegisterCOM.exe")
                Else
                    File.Copy(Application.StartupPath & "\RegisterCOM.exe", Application.StartupPath & "\UpdateVer\Ver" & glb_ver & "\RegisterCOM.exe")

                End If
            Catch ex As Exception

            End Try
            ' Cleared even if some or all of the copies failed.
            Other = False
        End If
    End Sub

End Class
