Imports gfInterface.gfComInterface
Imports gfInterface
Imports gfInterface.Utils


Friend Class StandardClientHandlers

    Public Shared Function HandleSettingsGroup_WHEN(ByVal sCaption As String, ByVal sDescription As String, ByRef oMessages As SettingsGroupMessage, ByRef oValues() As Object, ByVal iRunWhenIndex As Integer, ByRef bValid As Boolean) As String
        Dim sh As New SettingsHander(oMessages.ToolId, "client-WHEN")
        Dim sTime As String = CStr(oValues(iRunWhenIndex))
        Dim sDays As String
        Dim sInterval As String
        Dim sIntervalType As String
        Dim sHour As String
        Dim sMin As String
        Dim sIntervalPeriod As String
        Dim bEveryNotAt As Boolean

        Dim aPartsTemp() As String
        Dim aParts() As String
        Dim sPartType As String
        Dim sPart As String
        Dim oControl As SettingsControlMessage

        Dim aIntervals(7, 1) As String
        aIntervals(0, 0) = "s"
        aIntervals(0, 1) = "Seconds"
        aIntervals(1, 0) = "n"
        aIntervals(1, 1) = "Minutes"
        aIntervals(2, 0) = "h"
        aIntervals(2, 1) = "Hours"
        aIntervals(3, 0) = "d"
        aIntervals(3, 1) = "Days"
        aIntervals(4, 0) = "w"
        aIntervals(4, 1) = "Weeks"
        aIntervals(5, 0) = "m"
        aIntervals(5, 1) = "Months"
        aIntervals(6, 0) = "q"
        aIntervals(6, 1) = "Quarters"
        aIntervals(7, 0) = "y"
        aIntervals(7, 1) = "Years"

        aPartsTemp = (sTime & "  ").Split(" "c)
        sPartType = aPartsTemp(0).ToUpper
        sPart = aPartsTemp(1)
        sIntervalPeriod = aPartsTemp(2)

        Select Case sPartType
            Case "STARTUP"

            Case "AT"
                bEveryNotAt = False
                If sIntervalPeriod.Length = 0 Then
                    sIntervalPeriod = "mon,tue,wed,thur,fri,sat,sun"
                End If

                aParts = sPart.Split(":"c)
                sHour = aParts(0)

                If aParts.Length > 0 Then
                    sMin = aParts(1)
                End If
                sDays = sIntervalPeriod

            Case Else   'EVERY
                bEveryNotAt = True
                SplitInterval(sPart, sInterval, sIntervalType)
        End Select

        If oMessages.Request = "change" Or oMessages.Request = "submit" Then

            'set available control wich need update
            For Each oControl In oMessages.malMessages
                Select Case oControl.ControlId
                    Case "type"
                        bEveryNotAt = (oControl.Value = "EVERY")
                    Case "interval"
                        sInterval = oControl.Value
                    Case "intervaltype"
                        sIntervalType = oControl.Value
                    Case "timehours"
                        sHour = oControl.Value
                    Case "timemins"
                        sMin = oControl.Value
                    Case "day"
                        sDays = oControl.Value
                End Select
            Next

        End If

        ' output the HTML
        With sh
            bValid = True

            .writeTableStart(sCaption, sDescription)
            .writeRowStart()
            .writeCellStart(-1)
            .writeRadio( _
                                   "type", _
                                   "typeevery", _
                                   "EVERY", _
                                   bEveryNotAt, _
                                   "Every")
            .writeCellEnd()
            .writeCellStart(2)
            .writeTextbox("interval", _
                                   sInterval, _
                                   5, _
                                   -1)
            .WriteComboStart("intervaltype", _
                             False, _
                             aIntervals, _
                             sIntervalType)
            If bEveryNotAt = True Then
                .validateNumeric(sInterval, "Interval", bValid, 0, 1000)
            End If
            .writeCellEnd()
            .writeRowEnd()

            .writeRowStart()
            .writeCellStart()
            .writeRadio("type", _
                                 "typeat", _
                                 "AT", _
                                 Not bEveryNotAt, _
                                 "At")
            .writeCellEnd()

            .writeCellStart()
            .writeTextbox("timehours", _
                          sHour, _
                          2)
            .writeText(" : ")
            .writeTextbox("timemins", _
                          sMin, _
                          2)
            If bEveryNotAt = False Then
                .validateNumeric(sHour, "Hours", bValid, 0, 23)
                .validateNumeric(sMin, "Minutes", bValid, 0, 59)
            End If

            .writeText(" each ")
            .writeCellEnd()

            .writeCellStart()
            .writeTableStart()
            'mon,tue,wed,thur,fri,sat,sun
            .writeRowStart()
            .writeCellStart()
            .writeCheckbox("day", _
                           "day", _
                           "mon", _
                           sDays, _
                           "Monday")
            .writeCellEnd()

            .writeCellStart()
            .writeCheckbox("day", _
                           "day", _
                           "tue", _
                           sDays, _
                           "Tuesday")
            .writeCellEnd()

            .writeCellStart()
            .writeCheckbox("day", _
                           "day", _
                           "wed", _
                           sDays, _
                           "Wednesday")
            .writeCellEnd()
            .writeRowEnd()

            .writeRowStart()
            .writeCellStart()
            .writeCheckbox("day", _
                           "day", _
                           "thur", _
                           sDays, _
                           "Thursday")
            .writeCellEnd()

            .writeCellStart()
            .writeCheckbox("day", _
                           "day", _
                           "fri", _
                           sDays, _
                           "Friday")
            .writeCellEnd()
            .writeRowEnd()

            .writeRowStart()
            .writeCellStart()
            .writeCheckbox("day", _
                           "day", _
                           "sat", _
                           sDays, _
                           "Saturday")
            .writeCellEnd()

            .writeCellStart()
            .writeCheckbox("day", _
                           "day", _
                           "sun", _
                           sDays, _
                           "Sunday")
            .writeCellEnd()
            .writeRowEnd()

            .writeTableEnd()
            .writeCellEnd()
            .writeRowEnd()

            .writeTableEnd()

            If bValid Then
                If bEveryNotAt Then
                    sTime = "EVERY " & safeCInt(sInterval) & sIntervalType
                Else
                    sTime = "AT " & sHour & ":" & sMin & " " & sDays
                End If
                oValues(iRunWhenIndex) = sTime
            End If

        End With

        Return sh.HandlerHTML
    End Function
End Class
