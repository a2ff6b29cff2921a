' Validates the installation archive and loads the installer's settings when the form opens.
' CheckFiles checks that everything listed in Contents.txt exists. Config.dat is then read line by
' line into form-level fields, and the same lines supply the captions for the optional-item check
' boxes. Each item line has the form "NAME = label | value", and GetInstallerItem splits it. If an
' app name was read, derived identifiers are set, the panel is configured and a one-shot timer
' starts the update check; otherwise the program shows a message and ends.
Imports System.IO

Partial Public Class FS_Installer
    Inherits System.Windows.Forms.Form

#Region "Form initialization"
    Private Sub FSInstall_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sAllLines() As String = Nothing
        Dim sLine As String

        'Read the configuration file:
        sFolder_Archive = Application.StartupPath
        sFolder_Archive &= "\"
        ' The Boolean result is ignored: CheckFiles only shows a message, so loading continues
        ' even when items are missing.
        CheckFiles()
        If ReadTextFile_Line("Config.dat", sAllLines) Then
            For Each sLine In sAllLines
                ' Prefix matching is case-insensitive, and the tests are separate Ifs rather than
                ' ElseIf, so one line is tested against every key.
                If sLine.StartsWith("APP_NAME", StringComparison.OrdinalIgnoreCase) Then AIRPORT = GetInstallerItem(sLine, Nothing)
                If sLine.StartsWith("VERSION", StringComparison.OrdinalIgnoreCase) Then VERSION = GetInstallerItem(sLine, Nothing)
                If sLine.StartsWith("RELEASE", StringComparison.OrdinalIgnoreCase) Then RELEASE = GetInstallerItem(sLine, Nothing)
                If sLine.StartsWith("REPORT_TO", StringComparison.OrdinalIgnoreCase) Then REPORT_TO = GetInstallerItem(sLine, Nothing)
                If sLine.StartsWith("SERVER", StringComparison.OrdinalIgnoreCase) Then SERVER = GetInstallerItem(sLine, Nothing)

                ' Example: "SCENERY_1 = North apron | apron" sets the check box caption to "North
                ' apron" and stores "apron".
                If sLine.StartsWith("SCENERY_1", StringComparison.OrdinalIgnoreCase) Then SCENERY_1 = GetInstallerItem(sLine, chkOptionalScenery_1)
                If sLine.StartsWith("SCENERY_2", StringComparison.OrdinalIgnoreCase) Then SCENERY_2 = GetInstallerItem(sLine, chkOptionalScenery_2)
                If sLine.StartsWith("SCENERY_3", StringComparison.OrdinalIgnoreCase) Then SCENERY_3 = GetInstallerItem(sLine, chkOptionalScenery_3)
                If sLine.StartsWith("SCENERY_4", StringComparison.OrdinalIgnoreCase) Then SCENERY_4 = GetInstallerItem(sLine, chkOptionalScenery_4)
                If sLine.StartsWith("SCENERY_5", StringComparison.OrdinalIgnoreCase) Then SCENERY_5 = GetInstallerItem(sLine, chkOptionalScenery_5)
                If sLine.StartsWith("SCENERY_6", StringComparison.OrdinalIgnoreCase) Then SCENERY_6 = GetInstallerItem(sLine, chkOptionalScenery_6)

                If sLine.StartsWith("STATIC_AC_1", StringComparison.OrdinalIgnoreCase) Then STATIC_AC_1 = GetInstallerItem(sLine, chkStaticAC_1)
                If sLine.StartsWith("STATIC_AC_2", StringComparison.OrdinalIgnoreCase) Then STATIC_AC_2 = GetInstallerItem(sLine, chkStaticAC_2)
                If sLine.StartsWith("STATIC_AC_3", StringComparison.OrdinalIgnoreCase) Then STATIC_AC_3 = GetInstallerItem(sLine, chkStaticAC_3)
                If sLine.StartsWith("STATIC_AC_4", StringComparison.OrdinalIgnoreCase) Then STATIC_AC_4 = GetInstallerItem(sLine, chkStaticAC_4)
                If sLine.StartsWith("STATIC_AC_5", StringComparison.OrdinalIgnoreCase) Then STATIC_AC_5 = GetInstallerItem(sLine, chkStaticAC_5)
                If sLine.StartsWith("STATIC_AC_6", StringComparison.OrdinalIgnoreCase) Then STATIC_AC_6 = GetInstallerItem(sLine, chkStaticAC_6)

                If sLine.StartsWith("CUSTOM_AI_1", StringComparison.OrdinalIgnoreCase) Then CUSTOM_AI_1 = GetInstallerItem(sLine, chkCustomAI_1)
                If sLine.StartsWith("CUSTOM_AI_2", StringComparison.OrdinalIgnoreCase) Then CUSTOM_AI_2 = GetInstallerItem(sLine, chkCustomAI_2)
                If sLine.StartsWith("CUSTOM_AI_3", StringComparison.OrdinalIgnoreCase) Then CUSTOM_AI_3 = GetInstallerItem(sLine, chkCustomAI_3)
                If sLine.StartsWith("CUSTOM_AI_4", StringComparison.OrdinalIgnoreCase) Then CUSTOM_AI_4 = GetInstallerItem(sLine, chkCustomAI_4)
                If sLine.StartsWith("CUSTOM_AI_5", StringComparison.OrdinalIgnoreCase) Then CUSTOM_AI_5 = GetInstallerItem(sLine, chkCustomAI_5)
                If sLine.StartsWith("CUSTOM_AI_6", StringComparison.OrdinalIgnoreCase) Then CUSTOM_AI_6 = GetInstallerItem(sLine, chkCustomAI_6)

                ' With no "=", IndexOf gives -1, so the whole line is taken. The remaining text
                ' must be something CBool accepts, such as "True", "False" or a number; other text
                ' throws.
                If sLine.StartsWith("AIRCRAFT", StringComparison.OrdinalIgnoreCase) Then AIRCRAFT = CBool((sLine & " ").Substring(sLine.IndexOf("=") + 1).Trim)
                If sLine.StartsWith("CUSTOM_LIGHTS", StringComparison.OrdinalIgnoreCase) Then CUSTOM_LIGHTS = CBool((sLine & " ").Substring(sLine.IndexOf("=") + 1).Trim)

                If sLine.StartsWith("HTAI_CESSNAS", StringComparison.OrdinalIgnoreCase) Then HTAI_CESSNAS = GetInstallerItem(sLine, Nothing)

                If sLine.StartsWith("COMPATIBLE_WITH", StringComparison.OrdinalIgnoreCase) Then
                    ' The value is a "|"-separated list. Each pass tests the prefix of the
                    ' remaining text, then drops everything up to and including the first "|".
                    sLine = (sLine & " ").Substring(sLine.IndexOf("=") + 1).Trim
                    While sLine <> ""
                        If sLine.StartsWith("Van+", StringComparison.OrdinalIgnoreCase) Then bVanPlus = True
                        If sLine.StartsWith("Vic+", StringComparison.OrdinalIgnoreCase) Then bVicPlus = True
                        If sLine.StartsWith("BCRoads", StringComparison.OrdinalIgnoreCase) Then bBCRoads = True
                        If sLine.StartsWith("EVI", StringComparison.OrdinalIgnoreCase) Then bEVI = True
                        ' Appending "|" makes IndexOf find the end when no separator is left, so
                        ' the remainder becomes "" and the loop ends. Example: "Van+ | EVI" sets
                        ' bVanPlus, then bEVI, then stops. Flags are only ever set to True here.
                        sLine = (sLine & " ").Substring(((sLine & "|").IndexOf("|")) + 1).Trim
                    End While
                End If

            Next
        End If

        'Set up main GUI body if configuration file could be read:
        If AIRPORT <> "" Then
            'Set airport identifiers:
            bCYYJ = (AIRPORT = "CYYJ")
            ' These identifiers are all derived from AIRPORT, and ADDON_NAME also includes
            ' VERSION, so both must be read before this point.
            TOPFOLDER = AIRPORT
            ADDON_NAME = AIRPORT & " " & VERSION
            KEYFILE = "ADE_" & AIRPORT & "_"
            Me.Text = AIRPORT & " Installer - Version " & INSTALLER_VERSION

            rbCompatibility_Multiple.Checked = False

            'Set scope based of released sceneries:
            ConfigurePanel(True)

            'Start version detection:
            AddHandler tmrStartUp.Tick, AddressOf StartByTimer
            ' Starting the check from a timer defers it until after Load has returned.
            tmrStartUp.Interval = 100
            tmrStartUp.Start()

        Else
            ' End terminates the whole application immediately after the message.
            MsgBox("Unable to read file ""Config.dat"" or file is invalid.")
            End
        End If

    End Sub

    ''' <summary>
    ''' Callers pass Nothing for items that have no check box. Only the caption is changed through
    ''' chk.
    ''' </summary>
    Private Function GetInstallerItem(ByVal sItem As String, ByRef chk As CheckBox) As String

        'Removes the item name from the line in the configuration file.
        'If a check box is passed by reference, the Text property of the CheckBox is set to the value of the item.
        Dim iPos As Integer

        'Remove item name:
        sItem = (sItem & " ").Substring(sItem.IndexOf("=") + 1).Trim

        ' With no "|", iPos is -1. The caption and the returned value are then both the whole text
        ' after "=", because Substring(0) returns everything.
        iPos = sItem.IndexOf("|")
        If Not chk Is Nothing Then
            If iPos >= 0 Then
                chk.Text = sItem.Substring(0, iPos).Trim
            Else
                chk.Text = sItem.Trim
            End If
        End If

        ' Example: "A | B" gives iPos 2, so Substring(3) of "A | B " trims to "B".
        Return (sItem & " ").Substring(iPos + 1).Trim
    End Function


    ''' <summary>
    ''' The timer is stopped first so the update check starts only once.
    ''' </summary>
    Private Sub StartByTimer(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Async download of version information:
        tmrStartUp.Stop()
        CheckForUpdate.Start(False)
    End Sub

    Private Function CheckFiles() As Boolean

        Dim objReader As StreamReader = Nothing
        ' This starting text is kept if Contents.txt does not exist, so an absent list is reported
        ' as an incomplete archive and the function returns False.
        Dim sLine As String = "The installation archive is incomplete or corrupt."
        Dim bMissing As Boolean = False

        ' The path is relative, so it resolves against the current directory rather than
        ' Application.StartupPath.
        If My.Computer.FileSystem.FileExists("Contents.txt") Then
            Try
                'Read the "contents.txt" file and see if all files and folders listed exist:
                objReader = My.Computer.FileSystem.OpenTextFileReader("Contents.txt", System.Text.Encoding.Default)
                Do While Not (objReader.EndOfStream)
                    sLine = objReader.ReadLine.Trim
                    ' Any entry containing a dot is treated as a file; any other non-blank entry
                    ' is treated as a folder.
                    If sLine.Contains(".") Then
                        'Test if file exists:
                        If Not My.Computer.FileSystem.FileExists(sLine) Then
                            ' Scanning stops at the first missing item, so sLine still holds its
                            ' name for the message below.
                            bMissing = True
                            Exit Do
                        End If
                    Else
                        'Test if directory exists (if not empty):
                        If sLine <> "" Then
                            If Not My.Computer.FileSystem.DirectoryExists(sLine) Then
                                bMissing = True
                                Exit Do
                            End If
                        End If
                    End If
                Loop
                ' Reaching here without bMissing means every listed item was found. An empty list
                ' also counts as complete.
                If Not bMissing Then
                    'All items could be found.
                    sLine = ""
                Else
                    'One or more items listed were not found.
                    sLine = "One or more items, including """ & sLine & """ is missing from the installation archive."
                End If

            Catch ex As Exception
                ' Any exception while reading replaces the message, so the function returns False.
                sLine = "Unable to read ""Contents.txt""." & vbCrLf & vbCrLf & ex.Message
            Finally
                ' The Finally block releases the reader whether the scan succeeded, stopped early
                ' or threw.
                If objReader IsNot Nothing Then
                    objReader.Close()
                    objReader.Dispose()
                End If
            End Try

        End If

        If sLine <> "" Then
            MsgBox(sLine)
        End If
        ' True only when no message was produced, meaning the list existed and every entry was
        ' found.
        Return (sLine = "")
    End Function

#End Region

End Class
