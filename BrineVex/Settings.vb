' Copies the values of this form's controls into BriveNorData.DataManager.Settings when the form
' closes, and uses fixed defaults for entries that are not numeric or are out of range. The close
' handler runs SaveAndExit and keeps the form open only when the days-to-view entry is not
' numeric, which is the one case where saving stops early. SaveAndExit sets Settings.SuspendWrite
' to True while it assigns and sets it back to False on both of its exits. Check-box and format
' handlers raise the public RebuildTreeView flag, and SaveAndExit also raises it when the
' days-to-view count changes.
Imports BriveNor

Public Class settings
    Public bClass As BriveNorData
    ''' <summary>
    ''' The tree-option handlers and a changed days-to-view count set this flag. Nothing in this
    ''' class sets it back to False, so once it is set it stays set for the life of this form
    ''' instance.
    ''' </summary>
    Public RebuildTreeView As Boolean = False

    Private Sub SaveAndExit()
        BriveNorData.DataManager.Settings.SuspendWrite = True
        Cursor.Current = Cursors.WaitCursor
        pgbSettings.Value = 0
        ' There are twelve progress steps in total, and the last one comes just before the bar is
        ' hidden, so a full save brings the value to exactly the maximum of 12.
        pgbSettings.Maximum = 12
        pgbSettings.Visible = True
        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        ' Any text that matches none of these names, including "Monday" itself, stores Monday.
        Select Case domFirstWeekDay.Text
            Case "Sunday"
                BriveNorData.DataManager.Settings.FirstDayOfWeek = DayOfWeek.Sunday
            Case "Tuesday"
                BriveNorData.DataManager.Settings.FirstDayOfWeek = DayOfWeek.Tuesday
            Case "Wednesday"
                BriveNorData.DataManager.Settings.FirstDayOfWeek = DayOfWeek.Wednesday
            Case "Thursday"
                BriveNorData.DataManager.Settings.FirstDayOfWeek = DayOfWeek.Thursday
            Case "Friday"
                BriveNorData.DataManager.Settings.FirstDayOfWeek = DayOfWeek.Friday
            Case "Saturday"
                BriveNorData.DataManager.Settings.FirstDayOfWeek = DayOfWeek.Saturday
            Case Else
                BriveNorData.DataManager.Settings.FirstDayOfWeek = DayOfWeek.Monday
        End Select

        ' A non-numeric entry stores 15. A numeric entry is rounded to a whole number by CInt.
        If IsNumeric(nmdTimeBlockSize.Text) = False Then
            BriveNorData.DataManager.Settings.DefaultTimeBlockSize = 15
        Else
            BriveNorData.DataManager.Settings.DefaultTimeBlockSize = CInt(nmdTimeBlockSize.Text)
        End If

        BriveNorData.DataManager.Settings.EntryMethod = BriveNorData.DataManager.Settings.EntryMethod

        ' The text must match these labels exactly. Anything else, including an empty box, stores
        ' TimeDisplay.
        Select Case cmbHoursFormat.Text

            Case "Decimal (e.g. 1.5)"
                BriveNorData.DataManager.Settings.DurationFormat = BriveNorData.TimeDisplayOptions.DecimalDisplay
            Case "Minutes (e.g. 90)"
                BriveNorData.DataManager.Settings.DurationFormat = BriveNorData.TimeDisplayOptions.MinutesDisplay
            Case Else
                BriveNorData.DataManager.Settings.DurationFormat = BriveNorData.TimeDisplayOptions.TimeDisplay
        End Select

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        BriveNorData.DataManager.Settings.AssumeDurationHours = chkAssumeDurHours.Checked

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        ' DayHours and WeekHours take the entered text as it stands. The fallbacks are the strings
        ' "8" and "40".
        If IsNumeric(nmdDayHours.Text) = True Then
            BriveNorData.DataManager.Settings.DayHours = nmdDayHours.Text
        Else
            BriveNorData.DataManager.Settings.DayHours = CStr(8)
        End If
        If IsNumeric(nmdWeekHours.Text) = True Then
            BriveNorData.DataManager.Settings.WeekHours = nmdWeekHours.Text
        Else
            BriveNorData.DataManager.Settings.WeekHours = CStr(40)
        End If
        If IsNumeric(nmdSettingsDaysToView.Text) = True Then
            ' The entry is compared before it is clamped. Entering 150 while 120 is stored
            ' therefore still raises the flag, even though 120 is what gets saved again.
            If CDbl(nmdSettingsDaysToView.Text) <> BriveNorData.DataManager.Settings.DaysToDisplay Then
                RebuildTreeView = True
            End If
            ' Values below 120 pass through CInt: 30 stores 30, and 119.6 rounds to 120. Entries
            ' of 120 or more store 120.
            If CDbl(nmdSettingsDaysToView.Text) < 120 Then
                BriveNorData.DataManager.Settings.DaysToDisplay = CInt(nmdSettingsDaysToView.Text)
            Else
                BriveNorData.DataManager.Settings.DaysToDisplay = 120
            End If
        Else
            ' A non-numeric entry exits here and settings_Closing keeps the form open to correct
            ' it; every setting after this point is saved on the next close. Writes are let
            ' through again first, so the settings made so far and this default reach the file.
            BriveNorData.DataManager.Settings.SuspendWrite = False
            BriveNorData.DataManager.Settings.DaysToDisplay = 7
            pgbSettings.Visible = False
            MsgBox("Invalid setting (Number of days tasks to display in treeview), please correct and try again", MsgBoxStyle.Exclamation, "Invalid Setting")
            Exit Sub
        End If

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        If RebuildTreeView = True Then
            RebuildTreeView = True
        End If

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        ' Adds up the JobTimes values for the checked boxes into JobDisplay. With no box checked
        ' it stays 0, and with all three checked it is Description + StartTime + Duration.
        Dim TotalVal As Long = 0

        If chkTVShowDesc.Checked = True Then
            TotalVal = BriveNorData.JobTimes.Description
        End If

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        If chkTVShowDate.Checked = True Then
            TotalVal = TotalVal + BriveNorData.JobTimes.StartTime
        End If

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        If chkTVShowDuration.Checked = True Then
            TotalVal = TotalVal + BriveNorData.JobTimes.Duration
        End If

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        BriveNorData.DataManager.Settings.JobDisplay = CInt(TotalVal)

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        BriveNorData.DataManager.Settings.CurrencySymbol = CChar(txtCurrencySymbol.Text)
        BriveNorData.DataManager.Settings.DescriptionUseCombo = chkUseCombo.Checked
        BriveNorData.DataManager.Settings.MainFontSize = CInt(nmdMainFontSize.Text)

        ' A non-numeric entry stores 2 concurrent timed jobs.
        If IsNumeric(nmdMaxConcurrentTimedJobs.Text) = False Then
            BriveNorData.DataManager.Settings.MaxConcurrentTimedJobs = 2
        Else
            BriveNorData.DataManager.Settings.MaxConcurrentTimedJobs = CInt(nmdMaxConcurrentTimedJobs.Text)
        End If

        ' The interval is preset to 15 before validation. Only numbers from 1 to 60 inclusive are
        ' kept: 60.4 or 0.5 shows the warning and keeps 15.
        BriveNorData.DataManager.Settings.TimerInterval = 15
        If IsNumeric(txtTimerInterval.Text) Then
            If CDbl(txtTimerInterval.Text) >= 1 And CDbl(txtTimerInterval.Text) <= 60 Then
                BriveNorData.DataManager.Settings.TimerInterval = CInt(txtTimerInterval.Text)
            Else
                MsgBox("An invalid timer interval has been selected.  A default time of 15 seconds will be used", MsgBoxStyle.Exclamation, "Invalid Entry")
                BriveNorData.DataManager.Settings.TimerInterval = 15
            End If
        Else
            MsgBox("An invalid timer interval has been selected.  A default time of 15 seconds will be used", MsgBoxStyle.Exclamation, "Invalid Entry")
            BriveNorData.DataManager.Settings.TimerInterval = 15
        End If

        ' The stored value is two less than the number shown, so a display of 3 stores 1.
        BriveNorData.DataManager.Settings.MonthsFilesToOpen = CInt(nmdMonthsFiles.Text) - 2

        cmbRounding.Enabled = True
        ' Only the exact texts "Nearest" and "Expand" choose a method. "None", an empty box or any
        ' other text stores RoundingMethod.None.
        Select Case cmbRounding.Text
            Case "Nearest"
                BriveNorData.DataManager.Settings.RoundingMethod = BriveNorData.RoundingMethod.Nearest
            Case "Expand"
                BriveNorData.DataManager.Settings.RoundingMethod = BriveNorData.RoundingMethod.Expand
            Case Else
                BriveNorData.DataManager.Settings.RoundingMethod = BriveNorData.RoundingMethod.None
        End Select

        BriveNorData.DataManager.Settings.SuspendWrite = False
        ' This assignment comes after SuspendWrite is set back to False, so it is the only setting
        ' made while writes are not held.
        BriveNorData.DataManager.Settings.DontShowSummary = chkDontShowSummaries.Checked

        pgbSettings.Value = pgbSettings.Value + 1
        Me.Refresh()

        pgbSettings.Visible = False

    End Sub
    ''' <summary>
    ''' Settings are saved on every close of this form. A refused days-to-view entry cancels the
    ''' close, so it can be corrected.
    ''' </summary>
    Private Sub settings_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        SaveAndExit()
        ' The cancel uses the same IsNumeric test that makes SaveAndExit exit early. The form
        ' stays open exactly when that early exit happened.
        e.Cancel = Not IsNumeric(nmdSettingsDaysToView.Text)

    End Sub

    ''' <summary>
    ''' Changing any of the three treeview check boxes, or the hours format, marks the tree for a
    ''' rebuild without comparing against the stored settings.
    ''' </summary>
    Private Sub chkTVShowDesc_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTVShowDesc.CheckStateChanged
        RebuildTreeView = True
    End Sub
    Private Sub chkTVShowDate_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTVShowDate.CheckStateChanged
        RebuildTreeView = True
    End Sub
    Private Sub chkTVShowDuration_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTVShowDuration.CheckStateChanged
        RebuildTreeView = True
    End Sub
    Private Sub cmbHoursFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbHoursFormat.SelectedIndexChanged
        If RebuildTreeView = False Then
            RebuildTreeView = True
        End If
    End Sub
    Private Sub nmdTimeBlockSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nmdTimeBlockSize.ValueChanged
        ValidateTimeBlockSelection()
    End Sub
    ''' <summary>
    ''' A block size greater than 1 allows a rounding choice. A size of 1 or less forces the combo
    ''' to "None" and disables it, so SaveAndExit then stores RoundingMethod.None.
    ''' </summary>
    Private Sub ValidateTimeBlockSelection()
        If CDbl(nmdTimeBlockSize.Text) > 1 Then
            lblTimeBlockOptions.Text = "Select an option from the Rounding options box on the tree options tab"
            cmbRounding.Enabled = True
        Else
            lblTimeBlockOptions.Text = "Time rounding is disabled."
            cmbRounding.Text = "None"
            cmbRounding.Enabled = False
        End If

    End Sub
#Region " Sort Data Methods "
    Private Sub settings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Label8_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label8.ParentChanged

    End Sub
#End Region

End Class
