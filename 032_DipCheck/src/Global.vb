Imports System.IO.Ports
Imports Solrato.MessageManagement

Friend Class [Global]
    Private Shared _yAxisMax As Integer

    'Processing units currently in use
    Public Const PROCESSING_UNIT_SPRAC_OR_ALMA As String = "SPRAC"
    Public Const PROCESSING_UNIT_BOB As String = "SOLRATO3D"
    Public Const PROCESSING_UNIT_NEW_T100_OR_T200 As String = "T200"

    'IMSE commands
    Public Const CONFIG As String = "config "
    Public Const ADDREC As String = "addrec "

    'Property names in config file
    Public Const PROCESSING_UNIT As String = "processing_unit"
    Public Const A100_SPECIFIC_CONFIG_ENTRY As String = "ctrl_fpga"
    Public Const T200_SPECIFIC_CONFIG_ENTRY As String = "led_last_current"
    Public Const AVAIL_AD_SUB_ROWS As String = "avail_ad_sub_rows"
    Public Const AD_COUNT As String = "ad_count"
    Public Const SPOTMAP As String = "spotmap"
    Public Const AD_CUT_LIMIT As String = "ad_cut_limit" 'Old Name
    Public Const DETECTOR_ROW_RANGE As String = "detector_row_range" 'New Name
    Public Const NORM_LIMITS As String = "norm_limits"
    Public Const CALIB_ROWS As String = "calib_rows"

    Public Const IMSE_E118VER As String = "E118ver"
    Public Const ADCYCLE As String = "ad_cycle"
    Public Const AD_SCANS As String = "ad_scans"
    Public Const AD_ROW_WIDTH As String = "ad_row_width"
    Public Const LED_LAST_CURRENT As String = "led_last_current"
    Public Const DEFAULT_LED_LAST_CURRENT As String = "default_led_last_current"
    Public Const SET_FPGA As String = "set_fpga"

    'File ID
    Public Const FILE_ID As String = "[DETECTOR VIEWER]"
    Public Const KEY_FILE_ID As String = "DETECTOR VIEWER"

    'Config property names
    Public Const KEY_FIRSTROW As String = "FirstRow"
    Public Const KEY_LASTROW As String = "LastRow"
    Public Const KEY_ROWS As String = "Rows"
    Public Const KEY_ADCOUNT As String = "AdCount"
    Public Const KEY_SUBROWS As String = "SubRows"
    Public Const KEY_PIXELS As String = "Pixels"
    Public Const KEY_SET_FPGA As String = "SetFpga"
    Public Const KEY_AD_EXP_TIME As String = "AdExpTime"
    Public Const KEY_GAIN_SELECT As String = "GainSelect"
    Public Const KEY_SAMPLE_AND_HOLD As String = "SampleAndHoldDisable"
    Public Const KEY_ADCYCLE As String = "AdCycle"
    Public Const KEY_AD_CUT_LIMIT As String = "AdCutLimit"
    Public Const KEY_ADSCANS As String = "AdScans"
    Public Const KEY_AD_ROW_WIDTH As String = "AdRowWidth"
    Public Const KEY_LED_LAST_CURRENT As String = "LedLastCurrent"
    Public Const KEY_DEFAULT_LED_LAST_CURRENT As String = "DefaultLedLastCurrent"

    'Data ID
    Public Const DATA_ID As String = "[DATA]"

    Public Const DETECTORVIEW_CAPTION As String = "Detector View"

    ''' <summary>
    ''' Short.MaxValue marks "not looked up yet". After the first read the value is cached, so the
    ''' port scan and any message happen once.
    ''' </summary>
    Private Shared _comPort As Short = Short.MaxValue
    Public Shared ReadOnly Property Colors() As KnownColor()
        Get
            Return _colors
        End Get
    End Property

    Public Shared Property ComPort() As Short
        Get
            If _comPort = Short.MaxValue Then
                Try
                    Dim ports As New List(Of String)
                    Dim mess As Message
                    ports.AddRange(SerialPort.GetPortNames())
                    If ports.Count > 0 Then
                        ' A setting that cannot be converted to Short throws, and the catch below
                        ' turns that into port 0.
                        _comPort = Solrato.ConfigurationManagement.ConfigurationManager.Instance.GetSetting("comPort")
                        Dim portFound As Boolean = False
                        For Each port As String In ports
                            ' The configured number is matched as a prefix of the port name,
                            ' ignoring case. Mono lists COMn as /dev/ttyS(n-1).
                            If port.ToUpper().StartsWith("COM" & _comPort) OrElse port = "/dev/ttyS" & (_comPort - 1) Then
                                portFound = True
                                Exit For
                            End If
                        Next
                        If Not portFound Then
                            mess = Solrato.MessageManagement.MessageManager.Instance.GetMessage("DipCheckMessages", "FailedToFindComPort")
                            mess.ReplaceInText("COM" & _comPort)
                            MessageBox.Show(mess.Text, mess.Caption, mess.Buttons, mess.Icon)
                            ' 0 means no usable port. It is cached like a real port, so the
                            ' message is not shown again.
                            _comPort = 0
                        End If
                    Else
                        mess = Solrato.MessageManagement.MessageManager.Instance.GetMessage("DipCheckMessages", "NoComPortOnComputer")
                        MessageBox.Show(mess.Text, mess.Caption, mess.Buttons, mess.Icon)
                        _comPort = 0
                    End If
                Catch ex As Exception
                    _comPort = 0
                End Try
            End If
            Return _comPort
        End Get
        Set(ByVal Value As Short)
            ' Setting Short.MaxValue makes the next read scan the ports again.
            _comPort = Value
        End Set
    End Property

    Public Shared Property YAxisMax() As Integer
        Get
            ' 0 means "not read". A configured 0 is therefore read again on every access.
            If _yAxisMax = 0 Then
                Try
                    _yAxisMax = Solrato.ConfigurationManagement.ConfigurationManager.Instance.GetSetting("yAxisMax")
                Catch ex As Exception
                    ' 66000 is used whenever the setting cannot be read or converted.
                    _yAxisMax = 66000
                End Try
            End If
            Return _yAxisMax
        End Get
        Set(ByVal value As Integer)
            _yAxisMax = value
        End Set
    End Property

    Public Shared Function ConvertOS9Exitcode(ByVal exitCode As Integer) As String
        Dim str As String = ""
        Try
            ' Example: 1234 gives "004:210", the high byte, then the low byte.
            str = (exitCode \ 256).ToString("000") & ":" & (exitCode Mod 256).ToString("000")
        Catch ex As Exception
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Returns the weighted mean x of the curve points lying below AdCutLimit, each weighted by its
    ''' squared depth below the limit. A dip cut off at either end of the curve is extended by
    ''' extrapolated points. On a read error it returns 0.0. When no point lies below the limit it
    ''' returns noPts.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function FindXCenterOfGravity(ByVal chartId As Integer, ByVal curveId As Integer, ByVal dipSettings As DipSettings) As Double
        Dim cutLimit As Integer = dipSettings.AdCutLimit
        Dim res As Integer
        Dim lastY(3) As Double
        Dim newY As Double
        Dim i As Integer = 1
        Dim pixelMin As Integer = Math.Max(0, dipSettings.DetectorPixelMin)
        Dim chartMax As Double
        Dim chartMin As Double
        ' Only pixels from DetectorPixelMin up to DetectorPixelMax are summed, so the tail below
        ' starts from the last pixel inside that window.
        Dim noPts As Integer = Math.Min(BChart5.cCrvGetNoPts(chartId, curveId), dipSettings.DetectorPixelMax)

        Dim x As New Double
        Dim y As New Double
        Dim sn As New Double
        Dim sd As New Double
        For i = pixelMin To noPts - 1
            res = BChart5.cCrvGetXY(chartId, curveId, i, x, y)
            If res <> 0 Then
                Return 0.0
            End If
            chartMax = Math.Max(chartMax, y)
            chartMin = Math.Min(chartMin, y)
            ' Example: with cutLimit 1000, a point at x=10 and y=900 adds 10*100^2 to sn and 100^2
            ' to sd.
            If y < cutLimit Then
                y = y - cutLimit
                sn += x * y * y
                sd += y * y
            End If
        Next i

        'linear extrapolate the two last points if first one is below the limit.
        'The added value is the residual from the limit-value of the point directly below the limit (if the points are equidistance*)
        'which gives the same residual for the two (assumed) added points.
        'This method gives an underestimate of the residual which is consistent with the underestimate from the extrapolation of
        'the linear trend.
        'All pixels up to 8 points beyond the last are weighted by the squared residual, to make the cog position move ahead of the
        'last pixel when a point is found within the noise-level.
        'note that the extrapolation is made downwards from the last points, since that gives the lowest value,
        'and that the calculated curve pixel coordinate is used
        'as pixel coordinate (actual pixel is AdRowWidth * calculated value).
        'c:\data\reports\calib_deviation.xls tyder p† att om linj framty corr to data, att data 
        'ska extrapoleras linjŠrt pŒ aktuell diod detektor read out vid docking.

        res = BChart5.cCrvGetXY(chartId, curveId, noPts - 1, x, y)
        ' The tail extension reads pixels noPts-1 to noPts-3, so it needs at least three points in
        ' the window.
        If y < cutLimit Then
            lastY(0) = y
            res = BChart5.cCrvGetXY(chartId, curveId, noPts - 2, x, y)
            lastY(1) = y
            res = BChart5.cCrvGetXY(chartId, curveId, noPts - 3, x, y)
            lastY(2) = y

            ' Example: last three values 900, 920 and 950 give 900 - 950 + CLng(925) = 875, which
            ' is below a limit of 1000.
            newY = lastY(0) - lastY(2) + CLng((lastY(0) + lastY(2)) / 2.0)
            i = 1
            While (newY < cutLimit) AndAlso (i <= 8)
                y = cutLimit - newY
                ' Added points are placed at x = noPts + i, so this only matches the curve's x
                ' values when x equals the pixel index.
                sn += (noPts + i) * y * y
                sd += y * y
                lastY(2) = lastY(1)
                lastY(1) = lastY(0)
                lastY(0) = newY
                newY = lastY(0) - lastY(2) + CLng((lastY(0) + lastY(2)) / 2.0)
                i += 1
            End While
        End If

        ' The front extension always starts at pixel 0, whatever DetectorPixelMin is.
        res = BChart5.cCrvGetXY(chartId, curveId, 0, x, y)
        'linear extrapolate the two first points, error in center of gravity will be smaller than the pixel-error for the outer points:
        If y < cutLimit Then
            lastY(0) = y
            res = BChart5.cCrvGetXY(chartId, curveId, 1, x, y)
            lastY(1) = y
            res = BChart5.cCrvGetXY(chartId, curveId, 2, x, y)
            lastY(2) = y

            ' 3*y0 - 3*y1 + y2 is the quadratic through pixels 0, 1 and 2 taken one step back.
            ' Example: 900, 920, 950 give 890.
            newY = 3 * (lastY(0) - lastY(1)) + lastY(2)
            i = 1
            While (newY < cutLimit) AndAlso (i < 5)
                y = cutLimit - newY
                ' Front points sit at x = -i, so they pull the centre toward the start, at most
                ' four of them.
                sn -= i * y * y
                sd += y * y
                lastY(2) = lastY(1)
                lastY(1) = lastY(0)
                lastY(0) = newY
                newY = 3 * (lastY(0) - lastY(1)) + lastY(2)
                i += 1
            End While
        End If

        If sd > 0 Then
            Return sn / sd
        End If
        Return noPts
    End Function

    'CalculateAbsValueOnRow
    'Case: ldr_chkr_rowdata_col ldr_chkr_reference_data_prefix.
    'The difference between new ldr_chkr_rowdata_col values and the
    'ldr_chkr_reference_data_prefix values will be calculated and returned.
    'Abs value or row data is returned.
    Public Shared Function CalculateAbsValueOnRow(ByVal originalRowData As String, ByVal newRowData As String) As String
        ' The split of newRowData sets how many values are output. originalRowData needs at least
        ' as many entries.
        Dim newRawValues() As String = newRowData.Split(";"c)
        Dim originalRawValues() As String = originalRowData.Split(";"c)
        Dim o As New Text.StringBuilder
        Dim onlyMinus As Boolean = True

        For Each rawValue As String In newRawValues
            If Not rawValue.Trim().Equals("-1") Then
                onlyMinus = False
            End If
        Next rawValue

        'if no real data return.
        If onlyMinus Then
            ' When every entry of newRowData is "-1", that string is returned unchanged.
            Return newRowData
        End If

        For i As Integer = 0 To newRawValues.GetUpperBound(0)
            If o.Length > 0 Then
                o.Append(";")
            End If
            ' Example: new "5;3" against original "2;7" gives "3;4".
            o.Append(CStr(Math.Abs(CDbl(newRawValues(i)) - CDbl(originalRawValues(i)))))
        Next i

        Return o.ToString()
    End Function

#Region " Color definition "

    ''' <summary>
    ''' The same array is returned to every caller, so a change made by one caller is seen by all.
    ''' DarkGreen and DarkMagenta each appear twice.
    ''' </summary>
    Private Shared _colors As KnownColor() = _
        {KnownColor.DarkRed, KnownColor.DarkCyan, KnownColor.DarkBlue, KnownColor.DarkGreen, _
         KnownColor.DarkMagenta, KnownColor.DarkGray, KnownColor.DarkGoldenrod, KnownColor.DarkOliveGreen, _
         KnownColor.Chocolate, KnownColor.DarkOrchid, KnownColor.Crimson, KnownColor.BlueViolet, _
         KnownColor.Brown, KnownColor.Red, KnownColor.DeepPink, KnownColor.DarkTurquoise, _
         KnownColor.ForestGreen, KnownColor.Firebrick, KnownColor.Green, KnownColor.Black, _
         KnownColor.YellowGreen, KnownColor.Violet, KnownColor.MediumOrchid, KnownColor.Maroon, _
         KnownColor.DarkGreen, KnownColor.Indigo, KnownColor.DarkOrange, KnownColor.DarkViolet, _
         KnownColor.MediumBlue, KnownColor.RoyalBlue, KnownColor.Purple, KnownColor.OrangeRed, _
         KnownColor.CadetBlue, KnownColor.Cyan, KnownColor.DarkMagenta, KnownColor.Orange}

#End Region

End Class
