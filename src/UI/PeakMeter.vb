' A Windows Forms user control that draws an audio level meter as a stack of colored lines, split
' into four color bands, with an optional falling or held peak line and an RMS line. Callers push
' levels through Value, ValueFloat or ValueDB. The Value setter updates the peak, smooths falling
' values and feeds the automatic RMS window, then ScaleMeter turns levels into pixel positions and
' Invalidate leads to OnPaint, which draws from those cached positions. PrepareMeter caches the
' level range, the meter's length and thickness, and the band pixel positions. It must run again
' whenever bounds, band limits, scale, orientation or size change, because ScaleMeter and OnPaint
' read only these cached values.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports BackgroundMusicSystem.UI.Utils

#End Region

Namespace UI

    <Guid("74d502c6-4737-11e5-a151-feff819cdc9f")> _
    <ToolboxBitmap(GetType(PeakMeter), "PeakMeter.png")> _
    <DefaultEvent("Click")> _
    <DefaultProperty("Value")> _
    <ToolboxItem(True)>
    Partial Public Class PeakMeter : Inherits UserControl

#Region " Variables & Constants "

        ''' <summary>
        ''' Created lazily by the ShowToolTip setter and owned by _container. It stays Nothing until
        ''' then, and ShowTheToolTip only touches it for styles other than None, which can only be
        ''' set through that same setter.
        ''' </summary>
        Private _toolTip As ToolTip

        ''' <summary>
        ''' Cloned so that changing its alignment in DrawLevelText leaves the shared
        ''' GenericTypographic instance untouched. The same clone is reused on every paint.
        ''' </summary>
        Private _stringFormat As StringFormat = CType(StringFormat.GenericTypographic.Clone, StringFormat)
        ''' <summary>
        ''' DrawLevelText turns this into _stringFormat alignment on each paint, mapping it
        ''' differently for vertical and horizontal orientations.
        ''' </summary>
        Private _levelTextAlignment As ContentAlignment = ContentAlignment.MiddleCenter

        ''' <summary>
        ''' When True, unlit lines take the dim color of the band they fall in; when False, they use
        ''' _colorDim.
        ''' </summary>
        Private _useDimBackColor As Boolean = True
        ''' <summary>
        ''' When True, OnPaint draws every second lit line in the band's dim color and leaves every
        ''' second unlit slot undrawn, which gives a striped look.
        ''' </summary>
        Private _useAlternatingColors As Boolean = True
        Private _smoothMove As Boolean = True

        Private _peakDisplayStyle As PeakDisplayStyle = PeakDisplayStyle.PeakFall
        ''' <summary>
        ''' Under PeakFall and PeakOnly, this is the weight of the old peak when a falling value is
        ''' averaged into it. Under PeakHold, it is the number of falling updates a peak survives. 0
        ''' stops the peak from moving down in both cases.
        ''' </summary>
        Private _peakFallSpeed As Integer = 10
        ''' <summary>
        ''' Countdown of falling Value updates left before a held peak is dropped under PeakHold. It
        ''' is reloaded from _peakFallSpeed each time a new peak is taken, and it is cleared when
        ''' Value reaches Minimum or the style leaves PeakHold.
        ''' </summary>
        Private _peakHoldCount As Integer

        ''' <summary>
        ''' The sample count the automatic RMS window may reach before the next Value update
        ''' restarts it. The ShowRMS setter sets 5 for AutoShort, 100 for AutoLong and 0 otherwise.
        ''' </summary>
        Private _maxRunningCount As Integer = 5
        Private _showRms As ShowRMSStyle = ShowRMSStyle.Manual
        ''' <summary>
        ''' Samples in the current automatic RMS window; 0 means the window was just restarted.
        ''' </summary>
        Private _runningCount As Integer

        ''' <summary>
        ''' Selects LevelToPixels (logarithmic) or a plain linear fraction wherever a level becomes
        ''' a pixel position: PrepareMeter, ScaleMeter, the ValueRMS setter and ClearPeak.
        ''' </summary>
        Private _scaleLogarithmic As Boolean = True
        ''' <summary>
        ''' Each drawn step of the meter is this many adjacent one-pixel lines, laid down by
        ''' DrawLevelLine.
        ''' </summary>
        Private _lineSize As Integer = 1

        Private _markerSize As Size = New Size(1, 1)
        Private _markerStyle As ShowMarkerStyle

        ''' <summary>
        ''' Level bounds in integer units. Value, ValueRMS and ThresholdLevel are clamped into them,
        ''' and their difference is cached in _range.
        ''' </summary>
        Private _maximum As Integer = 65536
        Private _minimum As Integer

        ''' <summary>
        ''' Meter length along the level axis and thickness across it, in pixels. PrepareMeter
        ''' copies them from Height and Width for vertical orientations and from Width and Height
        ''' for horizontal ones, so the drawing code can treat every orientation as vertical. These
        ''' initial numbers only hold until the constructor calls PrepareMeter.
        ''' </summary>
        Private _displayHeight As Integer = 200
        Private _displayWidth As Integer = 8

        Private _showLevelText As Boolean

        ''' <summary>
        ''' Running sums of the displayed value and of its square over the current automatic RMS
        ''' window. Both restart together with the window.
        ''' </summary>
        Private _valueSquareSumRMS As Double
        Private _valueSumRMS As Double

        ''' <summary>
        ''' Color of unlit lines when UseDimBackColor is off.
        ''' </summary>
        Private _colorDim As Color = Color.DimGray

        Private _colorRMS As Color = Color.White

        Private _band1_Color As Color = Color.LawnGreen
        Private _band1_DimColor As Color = Color.DarkGreen
        ''' <summary>
        ''' Band upper bounds are in level units. Levels up to Band1 use band 1 colors, up to Band2
        ''' band 2, up to Band3 band 3, and everything above is band 4. Each setter checks the new
        ''' value against the bound below it: Band1 against Minimum, Band2 against Band1, and Band3
        ''' against both Band2 and Maximum.
        ''' </summary>
        Private _band1_UpperValue As Integer = 16422

        Private _band2_Color As Color = Color.Gold
        Private _band2_DimColor As Color = Color.DarkGoldenrod
        Private _band2_UpperValue As Integer = 29204

        Private _band3_Color As Color = Color.Yellow
        Private _band3_DimColor As Color = Color.Goldenrod
        ''' <summary>
        ''' Band3's upper value also serves as the 0 dB reference for ValueFloat, ValueDB and the
        ''' tooltips.
        ''' </summary>
        Private _band3_UpperValue As Integer = 32768

        Private _band4_Color As Color = Color.Red
        Private _band4_DimColor As Color = Color.DarkRed

        ''' <summary>
        ''' Maximum minus Minimum, refreshed by PrepareMeter. Every level-to-pixel conversion
        ''' divides by it.
        ''' </summary>
        Private _range As Integer = 65536

        ''' <summary>
        ''' Pixel index along the meter where each band ends, computed by PrepareMeter. For example,
        ''' Band1 16422 with range 65536 and 200 pixels on the log scale gives log10(16422 / 6553.6
        ''' + 1) * 200 ≈ 109. OnPaint compares its loop index with these values to choose a line's
        ''' band.
        ''' </summary>
        Private _band1Position As Integer = 110
        Private _band2Position As Integer = 149
        Private _band3Position As Integer = 157

        ''' <summary>
        ''' Value updates above this level call OnPeakMeterValueExceeded. The setter keeps it
        ''' between Minimum and Maximum.
        ''' </summary>
        Private _thresholdLevel As Integer = 65536


        Private _value As Integer
        ''' <summary>
        ''' _valuePosition, _peakPosition and _rmsPosition are pixel counts from the start of the
        ''' meter, from 0 to _displayHeight. ScaleMeter derives the first two from _value and
        ''' _peakHoldValue; the ValueRMS setter and ClearPeak derive the third.
        ''' </summary>
        Private _valuePosition As Integer
        ''' <summary>
        ''' The level the peak line shows. It is pushed up by rising values, decays or counts down
        ''' on falling ones, and is reset to Minimum by ClearPeak and by values at or below Minimum.
        ''' </summary>
        Private _peakHoldValue As Integer
        Private _peakPosition As Integer
        Private _valueRMS As Integer
        Private _rmsPosition As Integer
        ''' <summary>
        ''' Owns _toolTip once the ShowToolTip setter has created both.
        ''' </summary>
        Private _container As IContainer
        Private _toolTipStyle As ShowToolTipStyle
        Private _lineSpacing As Integer
        ''' <summary>
        ''' Defaults to the first enum member, Vertical_BottomToTop.
        ''' </summary>
        Private _orientation As OrientationStyle
#End Region

#Region " Designer Properties "
        ''' <summary>
        ''' Gets or Sets if and where the level markers should be drawn.
        ''' </summary>
        ''' <value>A ShowMarkerStyle enum value.</value>
        <Category("Appearance")>
        <Description("Gets or Sets if and where the level markers should be drawn.")>
        <Browsable(True)>
        <DefaultValue(GetType(ShowMarkerStyle), "None")>
        Public Property ShowMarkers As ShowMarkerStyle
            Get
                Return _markerStyle
            End Get
            Set(ByVal value As ShowMarkerStyle)
                _markerStyle = value
                ' Only repaints; no cached position depends on the marker style.
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets if the level text should be drawn.
        ''' </summary>
        ''' <value>True to show the level text.</value>
        <DefaultValue(False)>
        <Description("Gets or Sets if the level text should be drawn.")>
        <Category("Appearance")>
        <Browsable(True)>
        Public Property ShowLevelText As Boolean
            Get
                Return _showLevelText
            End Get
            Set(ByVal value As Boolean)
                _showLevelText = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Determines the position of the level text within the scale of the level meter.
        ''' </summary>
        <Description("Determines the position of the level text within the scale of the level meter.")>
        <Category("Appearance")>
        <Browsable(True)>
        <DefaultValue(GetType(ContentAlignment), "MiddleCenter")>
        Public Property LevelTextAlign As ContentAlignment
            Get
                Return _levelTextAlignment
            End Get
            Set(ByVal value As ContentAlignment)
                _levelTextAlignment = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets if the dim colors should be used to draw the non leveled background color of the level markers.
        ''' </summary>
        ''' <value>True to draw dim colors.</value>
        <DefaultValue(True)>
        <Browsable(True)>
        <Description("Gets or Sets if the dim colors should be used to draw the non leveled background color of the level markers.")>
        <Category("Appearance")>
        Public Property UseDimBackColor As Boolean
            Get
                Return _useDimBackColor
            End Get
            Set(ByVal value As Boolean)
                _useDimBackColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets if the dim colors should be used when drawing the leveled markers in an alternating way.
        ''' </summary>
        ''' <value>True to draw leveled markers in alternating way.</value>
        <Description("Gets or Sets if the dim colors should be used when drawing the leveled markers in an alternating way.")>
        <Category("Appearance")>
        <Browsable(True)>
        <DefaultValue(True)>
        Public Property UseAlternatingColors As Boolean
            Get
                Return _useAlternatingColors
            End Get
            Set(ByVal value As Boolean)
                _useAlternatingColors = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets if falling level values should be smoothed for nicer display.
        ''' </summary>
        ''' <value>True to smooth falling values.</value>
        <Description("Gets or Sets if falling level values should be smoothed for nicer display.")>
        <Category("Behavior")>
        <Browsable(True)>
        <DefaultValue(True)>
        Public Property SmoothMove As Boolean
            Get
                Return _smoothMove
            End Get
            Set(ByVal value As Boolean)
                ' No repaint here, because smoothing only changes how later Value and ValueRMS
                ' updates move.
                _smoothMove = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets if to show and hold peak values.
        ''' </summary>
        ''' <value>A PeakDisplayStyle enum value.</value>
        <Description("Gets or Sets if to show and hold peak values.")>
        <Category("Behavior")>
        <Browsable(True)>
        <RefreshProperties(RefreshProperties.Repaint)>
        <DefaultValue(GetType(PeakDisplayStyle), "PeakFall")>
        Public Property ShowPeak As PeakDisplayStyle
            Get
                Return _peakDisplayStyle
            End Get
            Set(ByVal value As PeakDisplayStyle)
                _peakDisplayStyle = value
                ' Leaving PeakHold clears the hold countdown, so a later switch back does not
                ' resume a stale count.
                If _peakDisplayStyle <> PeakDisplayStyle.PeakHold Then _peakHoldCount = 0
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the speed how quickly the peak hold values will fall (the greater this value the slower the peak falls - 0 will disable the peak fall).
        ''' </summary>
        ''' <value>An integer value.</value>
        <Description("Gets or Sets the speed how quickly the peak hold values will fall (the greater this value the slower the peak falls - 0 will disable the peak fall).")>
        <Category("Behavior")>
        <Browsable(True)>
        <RefreshProperties(RefreshProperties.Repaint)>
        <DefaultValue(10)>
        Public Property PeakFallSpeed As Integer
            Get
                Return _peakFallSpeed
            End Get
            Set(ByVal value As Integer)
                ' Negative speeds are stored as 0.
                If value < 0 Then _peakFallSpeed = 0 Else _peakFallSpeed = value
                ' Setting a positive fall speed while peaks are hidden switches to PeakFall
                ' through the ShowPeak property, which also repaints. Under PeakHold, the current
                ' hold countdown restarts at the new speed instead.
                If _peakDisplayStyle = PeakDisplayStyle.No AndAlso _peakFallSpeed > 0 Then
                    ShowPeak = PeakDisplayStyle.PeakFall
                ElseIf _peakDisplayStyle = PeakDisplayStyle.PeakHold Then
                    _peakHoldCount = _peakFallSpeed
                End If
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets if and how to display an additional RMS value.
        ''' </summary>
        ''' <value>A ShowRMSStyle enum value.</value>
        <Browsable(True)>
        <RefreshProperties(RefreshProperties.Repaint)>
        <Description("Gets or Sets if and how to display an additional RMS value.")>
        <Category("Appearance")>
        <DefaultValue(GetType(ShowRMSStyle), "Manual")>
        Public Property ShowRMS As ShowRMSStyle
            Get
                Return _showRms
            End Get
            Set(ByVal value As ShowRMSStyle)
                _showRms = value
                ' Any style change throws away the automatic RMS window and starts counting again.
                _valueSquareSumRMS = 0
                _valueSumRMS = 0
                _runningCount = 0
                ' AutoShort allows the window to reach 5 samples before restarting and AutoLong
                ' 100. No and Manual get 0, which does not matter because only the Auto styles
                ' accumulate.
                Select Case _showRms
                    Case ShowRMSStyle.AutoShort
                        _maxRunningCount = 5
                    Case ShowRMSStyle.AutoLong
                        _maxRunningCount = 100
                    Case Else
                        _maxRunningCount = 0
                End Select
                ' Going through ValueRMS rather than the field clamps 0 into the Minimum to
                ' Maximum range and recomputes _rmsPosition. With the default Minimum of 0 this
                ' hides the RMS line, because OnPaint only draws it above Minimum.
                ValueRMS = 0
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets if a tool tip window should be shown when changing the value.
        ''' </summary>
        ''' <value>A ShowToolTipStyle enum value.</value>
        <Description("Gets or Sets if a tool tip window should be shown when changing the value.")>
        <Category("Behavior")>
        <Browsable(True)>
        <DefaultValue(GetType(ShowToolTipStyle), "None")>
        Public Property ShowToolTip As ShowToolTipStyle
            Get
                Return _toolTipStyle
            End Get
            Set(ByVal value As ShowToolTipStyle)
                _toolTipStyle = value
                ' The tooltip and its container are created on first use and kept from then on,
                ' even when the style is later set back to None.
                If _toolTip Is Nothing Then
                    If _container Is Nothing Then _container = New System.ComponentModel.Container()
                    _toolTip = New ToolTip(_container)
                End If
                ' Deactivating the tooltip for None keeps the component alive but stops it from
                ' appearing.
                _toolTip.Active = (_toolTipStyle <> ShowToolTipStyle.None)
                ' Refreshes the text at once so the tooltip does not show a value from before the
                ' style change.
                ShowTheToolTip()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets if to show the scale in dB (logarithmic, TRUE) or linear (FALSE).
        ''' </summary>
        ''' <value>True to show logarithmic, False to show linear scale.</value>
        <Category("Behavior")>
        <Browsable(True)>
        <DefaultValue(True)>
        <Description("Gets or Sets if to show the scale in dB (logarithmic, TRUE) or linear (FALSE).")>
        Public Property ScaleLogarithmic As Boolean
            Get
                Return _scaleLogarithmic
            End Get
            Set(ByVal value As Boolean)
                _scaleLogarithmic = value
                ' Changing the scale moves every cached position, so PrepareMeter recomputes band,
                ' value and peak positions. _rmsPosition is only refreshed by the next ValueRMS
                ' set or ClearPeak.
                PrepareMeter()
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the thickness of each line in pixel between 1 and 65535.
        ''' </summary>
        ''' <value>An integer value.</value>
        <Browsable(True)>
        <Category("Appearance")>
        <DefaultValue(1)>
        <Description("Gets or Sets the thickness of each line in pixel between 1 and 65535.")>
        Public Property LineSize As Integer
            Get
                Return _lineSize
            End Get
            Set(ByVal value As Integer)
                If value <> _lineSize Then
                    ' The change test uses the raw value and the store uses the clamped one. For
                    ' example, 0 becomes 1 and 70000 becomes 65535.
                    _lineSize = If(value > 65535, 65535, If(value < 1, 1, value))
                    Invalidate()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the length(width) and thickness(height) of the level marker lines in pixel between 0 and control width/height.
        ''' </summary>
        ''' <value>A Size value.</value>
        <Browsable(True)>
        <Category("Appearance")>
        <DefaultValue(GetType(Size), "1,1")>
        <Description("Gets or Sets the length(width) and thickness(height) of the level marker lines in pixel between 0 and control width/height.")>
        Public Property MarkerSize As Size
            Get
                Return _markerSize
            End Get
            Set(ByVal value As Size)
                If value <> _markerSize Then
                    ' A negative width or height rejects the whole Size and keeps the old one.
                    If value.Height < 0 OrElse value.Width < 0 Then Return
                    _markerSize = value
                    ' Width is limited to the current meter thickness across the axis; height is
                    ' stored as given.
                    If _markerSize.Width > _displayWidth Then
                        _markerSize.Width = _displayWidth
                    ElseIf _markerSize.Width < 0 Then
                        _markerSize.Width = 0
                    End If
                    Invalidate()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the spacing between two level marker lines in pixel between 0 and 65535.
        ''' </summary>
        ''' <value>An integer value.</value>
        <Browsable(True)>
        <Category("Appearance")>
        <DefaultValue(0)>
        <Description("Gets or Sets the spacing between two level marker lines in pixel between 0 and 65535.")>
        Public Property LineSpacing As Integer
            Get
                Return _lineSpacing
            End Get
            Set(ByVal value As Integer)
                If value <> _lineSpacing Then
                    ' Clamped into 0 to 65535. OnPaint adds this many skipped pixels after each
                    ' drawn step.
                    _lineSpacing = If(value > 65535, 65535, If(value < 0, 0, value))
                    Invalidate()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the minimum meter position as integer level value (0=-infinite dB).
        ''' </summary>
        ''' <value>An integer value.</value>
        <Browsable(True)>
        <Category("Behavior")>
        <RefreshProperties(RefreshProperties.Repaint)>
        <Description("Gets or Sets the minimum meter position as an integer level value (0=-infinite dB).")>
        <DefaultValue(0)>
        Public Overloads Property Minimum As Integer
            Get
                Return _minimum
            End Get
            Set(ByVal value As Integer)
                ' Equal Minimum and Maximum is accepted. A Minimum above Maximum is silently
                ' ignored.
                If value <> _minimum AndAlso value <= _maximum Then
                    _minimum = value
                    ' Only when the current value falls below the new minimum do value, peak and
                    ' RMS snap up to it. Otherwise peak and RMS keep their levels.
                    If _value < _minimum Then
                        _peakHoldValue = _minimum
                        _value = _minimum
                        _valueRMS = _minimum
                    End If
                    ' The range and every cached position depend on Minimum, so they are rebuilt
                    ' before the repaint.
                    PrepareMeter()
                    Invalidate()
                    ShowTheToolTip()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the maximum level meter position as integer level value (65536=+6dB).
        ''' </summary>
        ''' <value>An integer value.</value>
        <Browsable(True)>
        <Category("Behavior")>
        <RefreshProperties(RefreshProperties.Repaint)>
        <Description("Gets or Sets the maximum level meter position as an integer level value (65536=+6dB).")>
        <DefaultValue(65536)>
        Public Overloads Property Maximum As Integer
            Get
                Return _maximum
            End Get
            Set(ByVal value As Integer)
                ' A Maximum below Minimum is silently ignored.
                If value <> _maximum AndAlso value >= _minimum Then
                    _maximum = value
                    If _value > _maximum Then
                        _peakHoldValue = _minimum
                        _value = _minimum
                    End If
                    ' Rebuilds _range and the positions so that the same level maps to a new pixel
                    ' under the new top.
                    PrepareMeter()
                    Invalidate()
                    ShowTheToolTip()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the current level meter value to display (Minimum=-infinite dB, RangeHigh=0dB).
        ''' </summary>
        ''' <value>An integer value.</value>
        <Browsable(True)>
        <Category("Behavior")>
        <RefreshProperties(RefreshProperties.Repaint)>
        <Description("Gets or Sets the current level meter value to display (Minimum=-infinite dB, RangeHigh=0dB).")>
        <DefaultValue(0)>
        Public Overloads Property Value As Integer
            Get
                Return _value
            End Get
            Set(ByVal value As Integer)
                ' Four cases are tested in order. A value above Maximum clamps and pins the peak
                ' there. A value at or below Minimum resets all markers. A drop applies peak decay
                ' and optional smoothing. A rise or an unchanged value is taken as given.
                If value > _maximum Then
                    _value = _maximum
                    _peakHoldValue = _value

                    ' Hitting the top under PeakHold restarts the hold countdown, so the clamped
                    ' peak stays for _peakFallSpeed falling updates.
                    If _peakDisplayStyle = PeakDisplayStyle.PeakHold Then _peakHoldCount = _peakFallSpeed
                ElseIf value <= _minimum Then
                    _value = _minimum
                    _peakHoldValue = _value
                    ' Going through the ValueRMS property also moves _rmsPosition to Minimum, so
                    ' the RMS line disappears with the bar.
                    ValueRMS = _value

                    ' Silence also restarts the RMS window and drops any held peak countdown, so
                    ' the next signal starts every marker fresh.
                    _valueSquareSumRMS = 0
                    _valueSumRMS = 0
                    _runningCount = 0

                    _peakHoldCount = 0
                ElseIf value < _value Then
                    ' Here _value still holds the previous displayed value, so the peak moves
                    ' toward it by a weighted average. For example, previous value 3000, peak
                    ' 10000 and speed 10 give (3000 + 100000) / 11 ≈ 9363.6, stored as 9364. A
                    ' larger speed keeps more of the old peak at each step.
                    If (_peakDisplayStyle = PeakDisplayStyle.PeakFall OrElse _peakDisplayStyle = PeakDisplayStyle.PeakOnly) AndAlso _peakFallSpeed > 0 Then
                        _peakHoldValue = CInt((_value + _peakHoldValue * _peakFallSpeed) / (_peakFallSpeed + 1))
                    ElseIf _peakDisplayStyle = PeakDisplayStyle.PeakHold AndAlso _peakFallSpeed > 0 AndAlso _peakHoldCount > 0 Then
                        _peakHoldCount -= 1
                        If _peakHoldCount = 0 Then _peakHoldValue = 0
                    End If
                    If Not _smoothMove Then
                        _value = value
                    Else
                        ' Smoothing halves the distance to the new lower value. For example,
                        ' displayed 3000 and input 1000 give 1000 + 2000 / 2 = 2000, and a further
                        ' 1000 gives 1500, so the bar decays step by step. Rises are never
                        ' smoothed.
                        _value = CInt(value + (_value - value) / 2)
                    End If

                Else
                    ' A rise takes effect at once, and only a value above the stored peak replaces
                    ' it and restarts the PeakHold countdown.
                    _value = value
                    If value > _peakHoldValue Then
                        _peakHoldValue = value
                        If _peakDisplayStyle = PeakDisplayStyle.PeakHold Then _peakHoldCount = _peakFallSpeed
                    End If
                End If

                ' The window accumulates _value after clamping and smoothing, not the raw input,
                ' so the RMS follows what the bar shows.
                If _showRms = ShowRMSStyle.AutoShort OrElse _showRms = ShowRMSStyle.AutoLong Then
                    ' The restart test is strictly greater than. With AutoShort, counts run 1 to 6
                    ' and the seventh update restarts at 1, so one window spans 6 samples (101 for
                    ' AutoLong).
                    If _runningCount > _maxRunningCount Then
                        _valueSquareSumRMS = 0
                        _valueSumRMS = 0
                        _runningCount = 0
                    End If
                    _valueSumRMS += _value
                    _valueSquareSumRMS += CDbl(_value) * _value
                    _runningCount += 1

                    ' This is the root mean square of the values in the window plus 1:
                    ' sqrt(Σx² / n). Example: values 100 and 200 give sqrt(50000 / 2) ≈ 158.1,
                    ' rounded to 158, result 159. It needs at least two samples, so the first
                    ' update after a window restart leaves ValueRMS as it was. A constant signal
                    ' x gives x + 1.
                    If _runningCount > 1 Then ValueRMS = CInt(Math.Sqrt(_valueSquareSumRMS / _runningCount)) + 1
                End If

                ' Turns the new _value and _peakHoldValue into pixels using _range and
                ' _displayHeight as last cached by PrepareMeter.
                ScaleMeter()

                Invalidate()

                ' Does nothing while the tooltip style is None.
                ShowTheToolTip()

                ' The test is strictly greater than, and _value never exceeds Maximum. So a
                ' threshold equal to Maximum, as by default, never triggers the hook.
                If _value > _thresholdLevel Then
                    OnPeakMeterValueExceeded(New PeakMeterValueEventArgs(_value))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the additional RMS level meter value to display as integer level (set to Minimum to prevent drawing).
        ''' </summary>
        ''' <value>An integer value.</value>
        <Browsable(True)>
        <Category("Behavior")>
        <Description("Gets or Sets the additional RMS level meter value to display as an integer level (set to Minimum to prevent drawing).")>
        <DefaultValue(0)>
        Public Property ValueRMS As Integer
            Get
                Return _valueRMS
            End Get
            Set(ByVal value As Integer)
                ' Uses the same clamping as Value, and smoothing applies only to falling RMS
                ' values, halving the distance as Value does.
                If value > _maximum Then
                    _valueRMS = _maximum
                ElseIf value <= _minimum Then
                    _valueRMS = _minimum
                Else
                    If value < _valueRMS AndAlso _smoothMove Then
                        _valueRMS = CInt(value + (_valueRMS - value) / 2)
                    Else
                        _valueRMS = value
                    End If
                End If
                ' ScaleMeter does not cover the RMS line, so its pixel position is computed here
                ' each time the level is set.
                If _scaleLogarithmic Then
                    _rmsPosition = CInt(LevelToPixels(_valueRMS - _minimum, _range, _displayHeight))
                Else
                    _rmsPosition = CInt((_valueRMS - _minimum) / _range * _displayHeight)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the current level meter level to display as a float level (0.0=-infinite dB, +1.0=0dB).
        ''' </summary>
        ''' <value>A float value.</value>
        <Browsable(True)>
        <Category("Behavior")>
        <RefreshProperties(RefreshProperties.Repaint)>
        <Description("Gets or Sets the current level meter level to display as a float level (0.0=-infinite dB, +1.0=0dB).")>
        Public Property ValueFloat As Single
            Get
                ' Expresses the value as a fraction of the span from Minimum to the Band3
                ' reference. For example, Minimum 0 and Band3 32768 give 0.5 for 16384 and 2.0 for
                ' 65536, so levels above the reference read above 1.0.
                Return CSng(_value - _minimum) / CSng(_band3_UpperValue - _minimum)
            End Get
            Set(ByVal value As Single)
                ' Scales back to a level and goes through Value, so clamping, peak handling and
                ' RMS all apply. For example, 1.0 becomes Minimum plus the full reference span,
                ' 32768 by default.
                Me.Value = _minimum + CInt((CDbl(value) * (_band3_UpperValue - _minimum)))
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the current level meter level to display in dB (-999=-infinite dB).
        ''' </summary>
        ''' <value>A double value.</value>
        <Browsable(True)>
        <Category("Behavior")>
        <RefreshProperties(RefreshProperties.Repaint)>
        <Description("Gets or Sets the current level meter level to display in dB (-999=-infinite dB).")>
        Public Property ValueDB As Double
            Get
                ' Measures dB against the Band3 reference. For example, a value of 65536 with
                ' reference 32768 gives 20 * log10(2) ≈ 6.02, and a value at Minimum gives level 0
                ' and so the -999 sentinel.
                Return LevelToDB(_value - _minimum, _band3_UpperValue - _minimum)
            End Get
            Set(ByVal value As Double)
                ' DBToLevel maps -999 to level 0, so setting -999 sends the meter to Minimum and
                ' clears its markers.
                Me.Value = _minimum + DBToLevel(value, _band3_UpperValue - _minimum)
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the dim color (dimmed empty space with no level).
        ''' </summary>
        ''' <value>A Color value.</value>
        <Browsable(True)>
        <Category("Appearance")>
        <DefaultValue(GetType(Color), "DimGray")>
        <Description("Gets or Sets the dim color (dimmed empty space with no level).")>
        Public Property ColorDim As Color
            Get
                Return _colorDim
            End Get
            Set(ByVal value As Color)
                ' Color setters here and below only repaint; no cached position depends on colors.
                _colorDim = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the color to be used when drawing the additional RMS value.
        ''' </summary>
        ''' <value>A Color value.</value>
        <Description("Gets or Sets the color to be used when drawing the additional RMS value.")>
        <DefaultValue(GetType(Color), "White")>
        <Category("Appearance")>
        <Browsable(True)>
        Public Property ColorRMS As Color
            Get
                Return _colorRMS
            End Get
            Set(ByVal value As Color)
                _colorRMS = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the color for the lower range.
        ''' </summary>
        ''' <value>A Color value.</value>
        <Category("Appearance")>
        <Browsable(True)>
        <DefaultValue(GetType(Color), "LawnGreen")>
        <Description("Gets or Sets the color for the lower range.")>
        Public Property Band1_Color As Color
            Get
                Return _band1_Color
            End Get
            Set(ByVal value As Color)
                _band1_Color = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the dim color for the lower range.
        ''' </summary>
        ''' <value>A Color value.</value>
        <Category("Appearance")>
        <Browsable(True)>
        <DefaultValue(GetType(Color), "DarkGreen")>
        <Description("Gets or Sets the dim color for the lower range.")>
        Public Property Band1_DimColor As Color
            Get
                Return _band1_DimColor
            End Get
            Set(ByVal value As Color)
                _band1_DimColor = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the upper value for the lower bound range band.
        ''' </summary>
        ''' <value>An integer value.</value>
        <Category("Behavior")>
        <Browsable(True)>
        <DefaultValue(16422)>
        <Description("Gets or Sets the upper value for the lower bound range band.")>
        Public Property Band1_UpperValue As Integer
            Get
                Return _band1_UpperValue
            End Get
            Set(ByVal value As Integer)
                ' Band1 is checked against Minimum only.
                If value <> _band1_UpperValue AndAlso value >= _minimum Then
                    _band1_UpperValue = value
                    ' Band limits feed the cached band positions, so they are rebuilt before the
                    ' repaint.
                    PrepareMeter()
                    Invalidate()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the color for the middle range.
        ''' </summary>
        ''' <value>A Color value.</value>
        <Description("Gets or Sets the color for the middle range.")>
        <Category("Appearance")>
        <Browsable(True)>
        <DefaultValue(GetType(Color), "Gold")>
        Public Property Band2_Color As Color
            Get
                Return _band2_Color
            End Get
            Set(ByVal value As Color)
                _band2_Color = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the dim color for the middle range.
        ''' </summary>
        ''' <value>A Color value.</value>
        <Category("Appearance")>
        <Browsable(True)>
        <DefaultValue(GetType(Color), "DarkGoldenrod")>
        <Description("Gets or Sets the dim color for the middle range.")>
        Public Property Band2_DimColor As Color
            Get
                Return _band2_DimColor
            End Get
            Set(ByVal value As Color)
                _band2_DimColor = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the upper value for the middle bound range band.
        ''' </summary>
        ''' <value>An integer value.</value>
        <Browsable(True)>
        <Category("Behavior")>
        <Description("Gets or Sets the upper value for the middle bound range band.")>
        <DefaultValue(29204)>
        Public Property Band2_UpperValue As Integer
            Get
                Return _band2_UpperValue
            End Get
            Set(ByVal value As Integer)
                ' Band2 may not go below Band1; a lower value is ignored.
                If value <> _band2_UpperValue AndAlso value >= _band1_UpperValue Then
                    _band2_UpperValue = value
                    PrepareMeter()
                    Invalidate()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the color for the higher range.
        ''' </summary>
        ''' <value>A Color value.</value>
        <DefaultValue(GetType(Color), "Yellow")>
        <Browsable(True)>
        <Category("Appearance")>
        <Description("Gets or Sets the color for the higher range.")>
        Public Property Band3_Color As Color
            Get
                Return _band3_Color
            End Get
            Set(ByVal value As Color)
                _band3_Color = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the dim color for the higher range.
        ''' </summary>
        ''' <value>A Color value.</value>
        <DefaultValue(GetType(Color), "Goldenrod")>
        <Browsable(True)>
        <Category("Appearance")>
        <Description("Gets or Sets the dim color for the higher range.")>
        Public Property Band3_DimColor As Color
            Get
                Return _band3_DimColor
            End Get
            Set(ByVal value As Color)
                _band3_DimColor = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the upper value for the higher bound range band.
        ''' Note: This property should denote the 0dB reference value.
        ''' </summary>
        ''' <value>An integer value.</value>
        <Browsable(True)>
        <Category("Behavior")>
        <Description("Gets or Sets the upper value for the higher bound range band. Note: This property should denote the 0dB reference value.")>
        <DefaultValue(32768)>
        Public Property Band3_UpperValue As Integer
            Get
                Return _band3_UpperValue
            End Get
            Set(ByVal value As Integer)
                ' Band3 must lie between Band2 and Maximum. Because it is also the 0 dB reference,
                ' moving it shifts ValueFloat and ValueDB readings as well.
                If value <> _band3_UpperValue AndAlso value >= _band2_UpperValue AndAlso value <= _maximum Then
                    _band3_UpperValue = value
                    PrepareMeter()
                    Invalidate()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the color for the peak range.
        ''' </summary>
        ''' <value>A Color value.</value>
        <Category("Appearance")>
        <DefaultValue(GetType(Color), "Red")>
        <Description("Gets or Sets the color for the peak range.")>
        <Browsable(True)>
        Public Property Band4_Color As Color
            Get
                Return _band4_Color
            End Get
            Set(ByVal value As Color)
                _band4_Color = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the dim color for the peak range.
        ''' </summary>
        ''' <value>A Color value.</value>
        <Category("Appearance")>
        <Browsable(True)>
        <Description("Gets or Sets the dim color for the peak range.")>
        <DefaultValue(GetType(Color), "DarkRed")>
        Public Property Band4_DimColor As Color
            Get
                Return _band4_DimColor
            End Get
            Set(ByVal value As Color)
                _band4_DimColor = value
                Invalidate()
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the orientation style for the level meter.
        ''' </summary>
        ''' <value>An OrientationStyle enum value.</value>
        <Browsable(True)>
        <Category("Appearance")>
        <DefaultValue(GetType(OrientationStyle), "Vertical_BottomToTop")>
        <Description("Gets or Sets the orientation style for the level meter.")>
        Public Property Orientation As OrientationStyle
            Get
                Return _orientation
            End Get
            Set(ByVal value As OrientationStyle)
                If value <> _orientation Then
                    ' Only a switch between the vertical and horizontal families rotates the
                    ' control. Flipping direction within a family keeps the size.
                    If (value = OrientationStyle.Vertical_BottomToTop OrElse value = OrientationStyle.Vertical_TopToBottom) AndAlso (_orientation = OrientationStyle.Horizontal_LeftToRight OrElse _orientation = OrientationStyle.Horizontal_RightToLeft) OrElse
                       (value = OrientationStyle.Horizontal_LeftToRight OrElse value = OrientationStyle.Horizontal_RightToLeft) AndAlso (_orientation = OrientationStyle.Vertical_BottomToTop OrElse _orientation = OrientationStyle.Vertical_TopToBottom) Then
                        ' Setting Size raises a resize, whose OnResize runs PrepareMeter under the
                        ' old orientation. The PrepareMeter call after _orientation is assigned
                        ' then recomputes everything for the new one.
                        Size = New Size(Height, Width)
                    End If
                    _orientation = value
                    PrepareMeter()
                    Invalidate()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets a threshold level above which the <see cref="ValueExceeded">ValueExceeded</see> event will be raised.
        ''' </summary>
        ''' <value>An integer value.</value>
        <Browsable(True)>
        <Category("Behavior")>
        <Description("Gets or Sets a threshold level above which the ValueExceeded event will be raised.")>
        <DefaultValue(65536)>
        Public Property ThresholdLevel As Integer
            Get
                Return _thresholdLevel
            End Get
            Set(ByVal value As Integer)
                ' The threshold is clamped against the bounds in force at the time of the set.
                ' Later changes to Minimum or Maximum do not re-clamp it.
                If value <> _thresholdLevel Then
                    If value < _minimum Then
                        _thresholdLevel = _minimum
                    ElseIf value > _maximum Then
                        _thresholdLevel = _maximum
                    Else
                        _thresholdLevel = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Sets a new layout preset at runtime.
        ''' </summary>
        <Browsable(False)>
        <Category("Appearance")>
        <Description("Sets a new LayoutPresets at runtime.")>
        <RefreshProperties(RefreshProperties.All)>
        Public Property Preset As LayoutPresets
            Get
                ' Always reads Custom. A preset therefore only applies its values, and setting
                ' Custom matches no case and changes nothing.
                Return LayoutPresets.Custom
            End Get
            Set(ByVal value As LayoutPresets)
                ' Bounds are set before band limits because each setter rejects values outside the
                ' current bounds. For example, after Simple leaves Maximum at 32768, Solid must
                ' raise Maximum to 65536 before Band3 accepts 32768. _colorDim and _colorRMS are
                ' written to the fields directly, so they raise no repaint of their own. Value = 0
                ' comes last to reset value, peak and RMS and to recompute positions.
                Select Case value
                    Case LayoutPresets.Solid
                        Me.Maximum = 65536
                        Me.Minimum = 0
                        Me.Band1_UpperValue = 16422
                        Me.Band2_UpperValue = 29204
                        Me.Band3_UpperValue = 32768
                        Me.SmoothMove = True
                        Me.ScaleLogarithmic = True
                        Me.PeakFallSpeed = 10
                        Me.ShowMarkers = ShowMarkerStyle.None
                        Me.ShowLevelText = False
                        Me.LevelTextAlign = ContentAlignment.MiddleCenter
                        Me.UseDimBackColor = True
                        Me.UseAlternatingColors = False
                        Me.ShowPeak = PeakDisplayStyle.PeakFall
                        Me.ShowRMS = ShowRMSStyle.Manual
                        Me.LineSize = 2
                        Me.LineSpacing = 0
                        Me.MarkerSize = New Size(1, 1)
                        _colorDim = Color.DimGray
                        _colorRMS = Color.White
                        Me.Band1_Color = Color.LawnGreen
                        Me.Band1_DimColor = Color.DarkGreen
                        Me.Band2_Color = Color.Gold
                        Me.Band2_DimColor = Color.DarkGoldenrod
                        Me.Band3_Color = Color.Yellow
                        Me.Band3_DimColor = Color.Goldenrod
                        Me.Band4_Color = Color.Red
                        Me.Band4_DimColor = Color.DarkRed
                        Me.BackColor = Color.Black
                        Me.ForeColor = Color.White
                        Me.ThresholdLevel = 65536
                        Me.Value = 0
                    ' Simple uses a linear scale with Maximum 32768 and Band3 32767, so band 4
                    ' covers only the single top level. PeakHold with speed 10 holds a peak for
                    ' ten falling updates.
                    Case LayoutPresets.Simple
                        Me.Maximum = 32768
                        Me.Minimum = 0
                        Me.Band1_UpperValue = 16422
                        Me.Band2_UpperValue = 29204
                        Me.Band3_UpperValue = 32767
                        Me.SmoothMove = False
                        Me.ScaleLogarithmic = False
                        Me.PeakFallSpeed = 10
                        Me.ShowMarkers = ShowMarkerStyle.None
                        Me.ShowLevelText = True
                        Me.LevelTextAlign = ContentAlignment.MiddleCenter
                        Me.UseDimBackColor = False
                        Me.UseAlternatingColors = False
                        Me.ShowPeak = PeakDisplayStyle.PeakHold
                        Me.ShowRMS = ShowRMSStyle.Manual
                        Me.LineSize = 1
                        Me.LineSpacing = 0
                        Me.MarkerSize = New Size(1, 1)
                        _colorDim = Color.Black
                        _colorRMS = Color.White
                        Me.Band1_Color = Color.LawnGreen
                        Me.Band1_DimColor = Color.DarkGreen
                        Me.Band2_Color = Color.Gold
                        Me.Band2_DimColor = Color.DarkGoldenrod
                        Me.Band3_Color = Color.Yellow
                        Me.Band3_DimColor = Color.Goldenrod
                        Me.Band4_Color = Color.Red
                        Me.Band4_DimColor = Color.DarkRed
                        Me.BackColor = Color.Black
                        Me.ForeColor = Color.DimGray
                        Me.ThresholdLevel = 32768
                        Me.Value = 0
                    Case LayoutPresets.radio42
                        Me.Maximum = 65536
                        Me.Minimum = 0
                        Me.Band1_UpperValue = 16422
                        Me.Band2_UpperValue = 29204
                        Me.Band3_UpperValue = 32768
                        Me.SmoothMove = True
                        Me.ScaleLogarithmic = True
                        Me.PeakFallSpeed = 10
                        Me.ShowMarkers = ShowMarkerStyle.None
                        Me.ShowLevelText = True
                        Me.LevelTextAlign = ContentAlignment.MiddleCenter
                        Me.UseDimBackColor = False
                        Me.UseAlternatingColors = True
                        Me.ShowPeak = PeakDisplayStyle.PeakHold
                        Me.ShowRMS = ShowRMSStyle.Manual
                        Me.LineSize = 1
                        Me.LineSpacing = 0
                        Me.MarkerSize = New Size(1, 1)
                        _colorDim = Color.DimGray
                        _colorRMS = Color.Azure
                        Me.Band1_Color = Color.FromArgb(179, 201, 252)
                        Me.Band1_DimColor = Color.FromArgb(127, 143, 179)
                        Me.Band2_Color = Color.FromArgb(250, 203, 146)
                        Me.Band2_DimColor = Color.FromArgb(177, 144, 104)
                        Me.Band3_Color = Color.FromArgb(255, 230, 105)
                        Me.Band3_DimColor = Color.FromArgb(220, 183, 116)
                        Me.Band4_Color = Color.FromArgb(255, 101, 101)
                        Me.Band4_DimColor = Color.FromArgb(181, 72, 72)
                        Me.BackColor = Color.Black
                        Me.ForeColor = Color.White
                        Me.ThresholdLevel = 32768
                        Me.Value = 0
                    ' LED draws 9-pixel lines separated by 3 pixels, a 12-pixel pitch. A 200-pixel
                    ' meter therefore shows 17 segments (indices 0, 12, … 192), with peak and RMS
                    ' lines turned off.
                    Case LayoutPresets.LED
                        Me.Maximum = 65536
                        Me.Minimum = 0
                        Me.Band1_UpperValue = 16422
                        Me.Band2_UpperValue = 29204
                        Me.Band3_UpperValue = 32768
                        Me.SmoothMove = True
                        Me.ScaleLogarithmic = True
                        Me.PeakFallSpeed = 10
                        Me.ShowMarkers = ShowMarkerStyle.None
                        Me.ShowLevelText = False
                        Me.LevelTextAlign = ContentAlignment.MiddleCenter
                        Me.UseDimBackColor = True
                        Me.UseAlternatingColors = False
                        Me.ShowPeak = PeakDisplayStyle.No
                        Me.ShowRMS = ShowRMSStyle.No
                        Me.LineSize = 9
                        Me.LineSpacing = 3
                        Me.MarkerSize = New Size(1, 1)
                        _colorDim = Color.DimGray
                        _colorRMS = Color.White
                        Me.Band1_Color = Color.Lime
                        Me.Band1_DimColor = Color.DarkOliveGreen
                        Me.Band2_Color = Color.Gold
                        Me.Band2_DimColor = Color.DarkGoldenrod
                        Me.Band3_Color = Color.Yellow
                        Me.Band3_DimColor = Color.SaddleBrown
                        Me.Band4_Color = Color.Red
                        Me.Band4_DimColor = Color.DarkRed
                        Me.BackColor = Color.Black
                        Me.ForeColor = Color.White
                        Me.ThresholdLevel = 65536
                        Me.Value = 0
                    ' With PeakOnly the bar is not drawn, so this preset shows only the peak line,
                    ' an automatic short RMS line and the dim background, which is black here to
                    ' match BackColor.
                    Case LayoutPresets.ScaleAndPeak
                        Me.Maximum = 65536
                        Me.Minimum = 0
                        Me.Band1_UpperValue = 16422
                        Me.Band2_UpperValue = 29204
                        Me.Band3_UpperValue = 32768
                        Me.SmoothMove = True
                        Me.ScaleLogarithmic = True
                        Me.PeakFallSpeed = 10
                        Me.ShowMarkers = ShowMarkerStyle.BothSides
                        Me.ShowLevelText = True
                        Me.LevelTextAlign = ContentAlignment.MiddleCenter
                        Me.UseDimBackColor = True
                        Me.UseAlternatingColors = True
                        Me.ShowPeak = PeakDisplayStyle.PeakOnly
                        Me.ShowRMS = ShowRMSStyle.AutoShort
                        Me.LineSize = 1
                        Me.LineSpacing = 0
                        Me.MarkerSize = New Size(2, 1)
                        _colorDim = Color.Black
                        _colorRMS = Color.Silver
                        Me.Band1_Color = Color.LawnGreen
                        Me.Band1_DimColor = Color.Black
                        Me.Band2_Color = Color.Gold
                        Me.Band2_DimColor = Color.Black
                        Me.Band3_Color = Color.Yellow
                        Me.Band3_DimColor = Color.Black
                        Me.Band4_Color = Color.Red
                        Me.Band4_DimColor = Color.Black
                        Me.BackColor = Color.Black
                        Me.ForeColor = Color.White
                        Me.ThresholdLevel = 65536
                        Me.Value = 0
                End Select
            End Set
        End Property
#End Region

#Region " Designer Events "

        ''' <summary>
        ''' Occurs when the peak meter level Value excceds the ThresholdLevel.
        ''' </summary>
        <Description("Occurs when the peak meter level Value excceds the ThresholdLevel.")>
        <Category("Action")>
        Public Event ValueExceeded As PeakMeterValueEventHandler

#End Region

        ''' <summary>
        ''' Sets up custom double-buffered painting and then computes positions for the initial
        ''' size.
        ''' </summary>
        Public Sub New()
            ' UserPaint, AllPaintingInWmPaint and OptimizedDoubleBuffer route all drawing through
            ' OnPaint into a back buffer. Opaque skips the background erase, which is why OnPaint
            ' clears with BackColor itself. ResizeRedraw repaints after every resize.
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.Opaque Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            ' The meter never takes focus.
            SetStyle(ControlStyles.Selectable, False)
            UpdateStyles()
            ' Without this call, band positions would keep their field initializers rather than
            ' values matching Minimum, Maximum and the actual size.
            PrepareMeter()
        End Sub

#Region " Meter Functions "

        ''' <summary>
        ''' Rebuilds every cached quantity the drawing depends on. Callers invoke it after changing
        ''' bounds, band limits, scale, orientation or size.
        ''' </summary>
        Private Sub PrepareMeter()
            ' If Maximum equals Minimum, _range is 0 and every conversion below divides by it.
            _range = _maximum - _minimum
            ' Maps width and height onto meter length and thickness so the rest of the code can
            ' stay orientation-neutral.
            Select Case _orientation
                Case OrientationStyle.Vertical_BottomToTop, OrientationStyle.Vertical_TopToBottom
                    _displayHeight = Height
                    _displayWidth = Width
                Case OrientationStyle.Horizontal_LeftToRight, OrientationStyle.Horizontal_RightToLeft
                    _displayHeight = Width
                    _displayWidth = Height
            End Select

            ' The log scale compresses high levels. The linear scale is a straight fraction, for
            ' example Band3 32768 of range 65536 on 200 pixels gives 100, while the log scale
            ' gives log10(6) * 200 ≈ 156.
            If _scaleLogarithmic Then
                _band1Position = CInt(LevelToPixels(_band1_UpperValue - _minimum, _range, _displayHeight))
                _band2Position = CInt(LevelToPixels(_band2_UpperValue - _minimum, _range, _displayHeight))
                _band3Position = CInt(LevelToPixels(_band3_UpperValue - _minimum, _range, _displayHeight))
            Else
                _band1Position = CInt((_band1_UpperValue - _minimum) / _range * _displayHeight)
                _band2Position = CInt((_band2_UpperValue - _minimum) / _range * _displayHeight)
                _band3Position = CInt((_band3_UpperValue - _minimum) / _range * _displayHeight)
            End If

            ' Refreshes value and peak positions against the new range and length. The RMS
            ' position is left to its own setters.
            ScaleMeter()
        End Sub

        ''' <summary>
        ''' Converts the displayed value and the peak to pixels with the cached range and length.
        ''' CInt rounds to the nearest integer and sends ties to even.
        ''' </summary>
        Private Sub ScaleMeter()
            If _scaleLogarithmic Then
                _valuePosition = CInt(LevelToPixels(_value - _minimum, _range, _displayHeight))
                _peakPosition = CInt(LevelToPixels(_peakHoldValue - _minimum, _range, _displayHeight))
            Else
                _valuePosition = CInt((_value - _minimum) / _range * _displayHeight)
                _peakPosition = CInt((_peakHoldValue - _minimum) / _range * _displayHeight)
            End If
        End Sub
#End Region

#Region " Drawing "

        ''' <summary>
        ''' Draws one step of the meter, _lineSize one-pixel lines thick, spanning from 1 to length
        ''' - 2 across the axis so a one-pixel margin remains on each side. It returns _lineSize -
        ''' 1, the extra lines beyond the first, because the caller's loop adds its own 1 per step.
        ''' Exceptions are swallowed, and the count then covers only the extra lines drawn before
        ''' the failure.
        ''' </summary>
        Private Function DrawLevelLine(ByVal graphic As Graphics, ByVal lineColor As Color, ByVal position As Integer, ByVal length As Integer) As Integer
            Dim lineCount As Integer = 0
            Try
                ' The pen comes from GDICache for this color and is only used while
                ' GDICache.SyncRoot is held.
                SyncLock GDICache.SyncRoot
                    Dim pen = GDICache.Instance.GetColorPen(lineColor)
                    Select Case _orientation
                        Case OrientationStyle.Vertical_BottomToTop, OrientationStyle.Vertical_TopToBottom
                            graphic.DrawLine(pen, 1, position, length - 2, position)
                        Case OrientationStyle.Horizontal_LeftToRight, OrientationStyle.Horizontal_RightToLeft
                            graphic.DrawLine(pen, position, 1, position, length - 2)
                    End Select

                    ' Extra lines stack in the direction the bar grows: upward for bottom-to-top,
                    ' rightward for left-to-right, and so on. The step therefore occupies the
                    ' pixels the loop is about to skip.
                    If _lineSize > 1 Then
                        For i As Integer = 1 To _lineSize - 1
                            Select Case _orientation
                                Case OrientationStyle.Vertical_BottomToTop
                                    position -= 1
                                    graphic.DrawLine(pen, 1, position, length - 2, position)
                                Case OrientationStyle.Vertical_TopToBottom
                                    position += 1
                                    graphic.DrawLine(pen, 1, position, length - 2, position)
                                Case OrientationStyle.Horizontal_LeftToRight
                                    position += 1
                                    graphic.DrawLine(pen, position, 1, position, length - 2)
                                Case OrientationStyle.Horizontal_RightToLeft
                                    position -= 1
                                    graphic.DrawLine(pen, position, 1, position, length - 2)
                            End Select
                            lineCount += 1
                        Next
                    End If
                End SyncLock
            Catch
            End Try

            Return lineCount
        End Function

        ''' <summary>
        ''' Translates LevelTextAlign into the alignment fields of _stringFormat, and the result
        ''' stays there for later use.
        ''' </summary>
        Private Sub DrawLevelText(ByVal graphic As Graphics)
            Select Case _levelTextAlignment
                Case ContentAlignment.BottomCenter
                    ' For vertical orientations, Bottom alignments use LineAlignment Near and Top
                    ' ones use Far. For horizontal ones, Left and Right swap in Alignment.
                    ' MiddleCenter is the same for both.
                    If _orientation = OrientationStyle.Vertical_BottomToTop OrElse _orientation = OrientationStyle.Vertical_TopToBottom Then
                        _stringFormat.Alignment = StringAlignment.Center
                        _stringFormat.LineAlignment = StringAlignment.Near
                    Else
                        _stringFormat.Alignment = StringAlignment.Center
                        _stringFormat.LineAlignment = StringAlignment.Far
                    End If
                Case ContentAlignment.BottomRight
                    If _orientation = OrientationStyle.Vertical_BottomToTop OrElse _orientation = OrientationStyle.Vertical_TopToBottom Then
                        _stringFormat.Alignment = StringAlignment.Far
                        _stringFormat.LineAlignment = StringAlignment.Near
                    Else
                        _stringFormat.Alignment = StringAlignment.Near
                        _stringFormat.LineAlignment = StringAlignment.Far
                    End If
                Case ContentAlignment.MiddleRight
                    If _orientation = OrientationStyle.Vertical_BottomToTop OrElse _orientation = OrientationStyle.Vertical_TopToBottom Then
                        _stringFormat.Alignment = StringAlignment.Far
                        _stringFormat.LineAlignment = StringAlignment.Center
                    Else
                        _stringFormat.Alignment = StringAlignment.Near
                        _stringFormat.LineAlignment = StringAlignment.Center
                    End If
                Case ContentAlignment.BottomLeft
                    If _orientation = OrientationStyle.Vertical_BottomToTop OrElse _orientation = OrientationStyle.Vertical_TopToBottom Then
                        _stringFormat.Alignment = StringAlignment.Near
                        _stringFormat.LineAlignment = StringAlignment.Near
                    Else
                        _stringFormat.Alignment = StringAlignment.Far
                        _stringFormat.LineAlignment = StringAlignment.Far
                    End If
                Case ContentAlignment.TopLeft
                    If _orientation = OrientationStyle.Vertical_BottomToTop OrElse _orientation = OrientationStyle.Vertical_TopToBottom Then
                        _stringFormat.Alignment = StringAlignment.Near
                        _stringFormat.LineAlignment = StringAlignment.Far
                    Else
                        _stringFormat.Alignment = StringAlignment.Far
                        _stringFormat.LineAlignment = StringAlignment.Near
                    End If
                Case ContentAlignment.TopCenter
                    If _orientation = OrientationStyle.Vertical_BottomToTop OrElse _orientation = OrientationStyle.Vertical_TopToBottom Then
                        _stringFormat.Alignment = StringAlignment.Center
                        _stringFormat.LineAlignment = StringAlignment.Far
                    Else
                        _stringFormat.Alignment = StringAlignment.Center
                        _stringFormat.LineAlignment = StringAlignment.Near
                    End If
                Case ContentAlignment.TopRight
                    If _orientation = OrientationStyle.Vertical_BottomToTop OrElse _orientation = OrientationStyle.Vertical_TopToBottom Then
                        _stringFormat.Alignment = StringAlignment.Far
                        _stringFormat.LineAlignment = StringAlignment.Far
                    Else
                        _stringFormat.Alignment = StringAlignment.Near
                        _stringFormat.LineAlignment = StringAlignment.Near
                    End If
                Case ContentAlignment.MiddleLeft
                    If _orientation = OrientationStyle.Vertical_BottomToTop OrElse _orientation = OrientationStyle.Vertical_TopToBottom Then
                        _stringFormat.Alignment = StringAlignment.Near
                        _stringFormat.LineAlignment = StringAlignment.Center
                    Else
                        _stringFormat.Alignment = StringAlignment.Far
                        _stringFormat.LineAlignment = StringAlignment.Center
                    End If
                Case ContentAlignment.MiddleCenter
                    _stringFormat.Alignment = StringAlignment.Center
                    _stringFormat.LineAlignment = StringAlignment.Center
            End Select
        End Sub

        ''' <summary>
        ''' Updates the tooltip text for the current style. None matches no case, which lets callers
        ''' invoke this freely before any tooltip exists.
        ''' </summary>
        Private Sub ShowTheToolTip()
            Select Case _toolTipStyle
                Case ShowToolTipStyle.ShowValueDB
                    ' The peak text is ValueDB with two decimals and group separators in the
                    ' current culture, and it shows -999.00 when the value sits at Minimum.
                    _toolTip.SetToolTip(Me, ValueDB.ToString("#,##0.00 dB (Peak)"))
                Case ShowToolTipStyle.ShowValueRMS
                    ' RMS text uses the same Band3 reference as ValueDB, applied to the RMS level.
                    _toolTip.SetToolTip(Me, LevelToDB(_valueRMS - _minimum, _band3_UpperValue - _minimum).ToString("#,##0.00 dB (RMS)"))
            End Select
        End Sub

        ''' <summary>
        ''' Overridable hook the Value setter calls with the current value whenever it rises above
        ''' ThresholdLevel, after the repaint has been requested.
        ''' </summary>
        Protected Overridable Sub OnPeakMeterValueExceeded(ByVal e As PeakMeterValueEventArgs)
        End Sub

        ''' <summary>
        ''' Drops the peak and the RMS line to Minimum and restarts the RMS window, while the bar
        ''' value is left as it is.
        ''' </summary>
        Public Sub ClearPeak()
            _peakHoldValue = _minimum
            ' Recomputes _peakPosition from the reset peak along with the band and value
            ' positions.
            PrepareMeter()
            _valueRMS = _minimum
            _valueSumRMS = 0
            _valueSquareSumRMS = 0
            _runningCount = 0
            ' PrepareMeter does not touch the RMS position, so it is recomputed here for the reset
            ' level.
            If Not _scaleLogarithmic Then
                _rmsPosition = CInt((_valueRMS - _minimum) / _range * _displayHeight)
            Else
                _rmsPosition = CInt(LevelToPixels(_valueRMS - _minimum, _range, _displayHeight))
            End If
            Invalidate()
        End Sub

#End Region

#Region " Overrides "

        ''' <summary>
        ''' Draws the bar line by line along the meter, then the peak line, then the RMS line, all
        ''' from the positions cached by PrepareMeter, ScaleMeter and the ValueRMS setter. Any
        ''' exception ends the paint silently, leaving whatever was drawn so far.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Try
                Dim graphic As Graphics = e.Graphics
                graphic.SmoothingMode = SmoothingMode.Default
                graphic.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
                ' Needed because the Opaque style skips the base background erase.
                graphic.Clear(BackColor)
                Dim lineOffset As Integer = 0
                Dim dimColorToggle As Boolean = True
                ' PeakOnly and RMSOnly hide the bar completely, and only the marker lines follow.
                If Not (ShowPeak = PeakDisplayStyle.PeakOnly OrElse ShowPeak = PeakDisplayStyle.RMSOnly) Then
                    Dim i As Integer = 0
                    ' i counts pixels from the start of the level axis, and lineOffset turns it
                    ' into a device coordinate for the current orientation.
                    While i < _displayHeight
                        Select Case _orientation
                            Case OrientationStyle.Vertical_BottomToTop
                                ' For bottom-to-top, index 0 is the bottom row, _displayHeight -
                                ' 1. For example, with 200 pixels, i = 10 lands on row 189.
                                lineOffset = _displayHeight - i - 1
                            Case OrientationStyle.Vertical_TopToBottom
                                lineOffset = i
                            Case OrientationStyle.Horizontal_LeftToRight
                                lineOffset = i
                            Case OrientationStyle.Horizontal_RightToLeft
                                lineOffset = _displayHeight - i - 1

                        End Select

                        ' With alternating colors the flag flips at every step; without them it
                        ' stays False, so no line is dimmed and every unlit slot is drawn.
                        dimColorToggle = _useAlternatingColors AndAlso Not dimColorToggle
                        Dim bandColor As Color = _band1_Color
                        ' A line is lit when it lies at or below the value's position and the
                        ' value is above Minimum. A value at Minimum therefore lights nothing,
                        ' even though its position is 0.
                        If i <= _valuePosition AndAlso _value > _minimum Then
                            ' The band is chosen by pixel position, not level. On the default log
                            ' scale with 200 pixels, Band3 ends near 156, so lines from 157 upward
                            ' are band 4.
                            If i > _band3Position Then
                                bandColor = If(dimColorToggle, _band4_DimColor, _band4_Color)
                            ElseIf i > _band2Position Then
                                bandColor = If(dimColorToggle, _band3_DimColor, _band3_Color)
                            ElseIf i > _band1Position Then
                                bandColor = If(dimColorToggle, _band2_DimColor, _band2_Color)
                            ElseIf dimColorToggle Then
                                bandColor = _band1_DimColor
                            End If

                            ' The returned extra-line count, plus the spacing and the 1 added
                            ' below, advances i by one full step of _lineSize + _lineSpacing
                            ' pixels.
                            i += DrawLevelLine(graphic, bandColor, lineOffset, _displayWidth)
                        ElseIf dimColorToggle OrElse Not _useAlternatingColors Then
                            Dim bandColor_Dim As Color = _colorDim

                            If _useDimBackColor Then
                                ' Unlit lines take the dim color of the band whose pixel range
                                ' they fall in.
                                bandColor_Dim = If(i <= _band3Position, If(i <= _band2Position, If(i <= _band1Position, _band1_DimColor, _band2_DimColor), _band3_DimColor), _band4_DimColor)
                            End If
                            i += DrawLevelLine(graphic, bandColor_Dim, lineOffset, _displayWidth)
                        Else
                            ' An undrawn slot still consumes a full step, so lit and unlit lines
                            ' stay on the same grid.
                            i += _lineSize - 1
                        End If
                        i += _lineSpacing
                        i += 1
                    End While
                End If

                ' Peaks at or below Minimum are not drawn.
                If _peakDisplayStyle <> PeakDisplayStyle.No AndAlso _peakDisplayStyle <> PeakDisplayStyle.RMSOnly AndAlso _peakHoldValue > _minimum Then
                    If _lineSize > 1 OrElse _lineSpacing > 0 Then
                        _peakPosition = CInt(_peakPosition / (_lineSize + _lineSpacing) * (_lineSize + _lineSpacing))
                    End If
                    ' Offsets are clamped into the meter. A peak at full scale, with position
                    ' equal to _displayHeight, would give -1 for bottom-to-top and is drawn at 0
                    ' instead.
                    Select Case _orientation
                        Case OrientationStyle.Vertical_BottomToTop
                            lineOffset = _displayHeight - _peakPosition - 1
                            If lineOffset < 0 Then lineOffset = 0
                        Case OrientationStyle.Vertical_TopToBottom
                            lineOffset = _peakPosition
                            If lineOffset >= _displayHeight Then lineOffset = _displayHeight - 1
                        Case OrientationStyle.Horizontal_LeftToRight
                            lineOffset = _peakPosition
                            If lineOffset >= _displayHeight Then lineOffset = _displayHeight - 1
                        Case OrientationStyle.Horizontal_RightToLeft
                            lineOffset = _displayHeight - _peakPosition - 1
                            If lineOffset < 0 Then lineOffset = 0

                    End Select
                    ' The peak color is chosen by comparing the peak level with the band upper
                    ' values, not by pixel position as the bar does.
                    Dim bandColor As Color = If(_peakHoldValue <= _band3_UpperValue, If(_peakHoldValue <= _band2_UpperValue, If(_peakHoldValue <= _band1_UpperValue, _band1_Color, _band2_Color), _band3_Color), _band4_Color)
                    DrawLevelLine(graphic, bandColor, lineOffset, _displayWidth)
                End If

                ' Manual also draws the marker, at whatever ValueRMS was set to.
                If _showRms <> ShowRMSStyle.No AndAlso _valueRMS > _minimum Then
                    If _lineSize > 1 OrElse _lineSpacing > 0 Then
                        _rmsPosition = CInt(_rmsPosition / (_lineSize + _lineSpacing) * (_lineSize + _lineSpacing))
                    End If
                    ' Uses the same orientation mapping and clamping as the peak line above.
                    Select Case _orientation
                        Case OrientationStyle.Vertical_BottomToTop
                            lineOffset = _displayHeight - _rmsPosition - 1
                            If lineOffset < 0 Then lineOffset = 0
                        Case OrientationStyle.Vertical_TopToBottom
                            lineOffset = _rmsPosition
                            If lineOffset >= _displayHeight Then lineOffset = _displayHeight - 1
                        Case OrientationStyle.Horizontal_LeftToRight
                            lineOffset = _rmsPosition
                            If lineOffset >= _displayHeight Then lineOffset = _displayHeight - 1
                        Case OrientationStyle.Horizontal_RightToLeft
                            lineOffset = _displayHeight - _rmsPosition - 1
                            If lineOffset < 0 Then lineOffset = 0

                    End Select
                    ' The RMS line is drawn last, so it sits on top of both the bar and the peak
                    ' line.
                    DrawLevelLine(graphic, _colorRMS, lineOffset, _displayWidth)
                End If
                ' A failure in text handling is caught here so it cannot skip anything else in the
                ' paint.
                Try
                    DrawLevelText(graphic)
                Catch
                End Try

            Catch
            End Try
        End Sub

        Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
            ' Colors are read only during painting, so a repaint is all a change needs.
            Invalidate()
            MyBase.OnBackColorChanged(e)
        End Sub

        Protected Overrides Sub OnForeColorChanged(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnForeColorChanged(e)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            ' The base handler runs first, then PrepareMeter reads the new Width and Height into
            ' length and thickness before the repaint.
            MyBase.OnResize(e)
            PrepareMeter()
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnFontChanged(e)
        End Sub

        Private Sub PeakMeter_Load(sender As Object, e As EventArgs) Handles Me.Load
        End Sub

#End Region

#Region " Statics "

        ''' <summary>
        ''' Amplitude dB, 20 * log10(level / reference), with floating-point division. For example,
        ''' 65536 against 32768 gives ≈ 6.02, and a level equal to the reference gives 0. A level of
        ''' 0 yields negative infinity, which is replaced by the -999 sentinel.
        ''' </summary>
        Friend Shared Function LevelToDB(ByVal level As Integer, ByVal reference As Integer) As Double
            Dim result As Double = 20 * Math.Log10(level / reference)

            If Double.IsNegativeInfinity(result) Then
                Return -999
            End If
            Return result
        End Function

        ''' <summary>
        ''' Inverse of LevelToDB, rounding to an integer level. For example, 6 dB against 32768
        ''' gives 32768 * 10^0.3 ≈ 65381, and 0 dB gives the reference itself. The -999 sentinel
        ''' maps to 0.
        ''' </summary>
        Friend Shared Function DBToLevel(ByVal dB As Double, ByVal reference As Integer) As Integer
            If dB = -999 Then
                Return 0
            End If
            Return CInt(reference * 10 ^ (dB / 20))
        End Function

        ''' <summary>
        ''' Logarithmic mapping log10(level / (range / 10) + 1) * pixels. Level 0 gives 0, a tenth
        ''' of the range gives log10(2) ≈ 30% of the length, and 90% of the range already reaches
        ''' the full length. Anything above that is clamped to pixels; for example, the full range
        ''' would give log10(11) ≈ 1.04 times the length.
        ''' </summary>
        Friend Shared Function LevelToPixels(ByVal level As Integer, ByVal range As Integer, ByVal pixels As Integer) As Double
            Dim result As Double = Math.Log10(level / (range / 10) + 1) * pixels

            If result > pixels Then
                Return pixels
            ElseIf result < 0 Then
                Return 0
            Else
                Return result
            End If
        End Function

#End Region

#Region " Nested Types "

        ''' <summary>
        ''' No hides the peak line. PeakHold keeps a peak for a number of falling updates. PeakFall
        ''' lets it decay by weighted averaging. PeakOnly decays the same way but hides the bar.
        ''' RMSOnly hides both the bar and the peak line.
        ''' </summary>
        Enum PeakDisplayStyle
            No
            PeakHold
            PeakFall
            PeakOnly
            RMSOnly
        End Enum

        ''' <summary>
        ''' No hides the RMS line. AutoShort and AutoLong compute it from windows of 6 and 101 Value
        ''' updates. Manual draws whatever ValueRMS was set to.
        ''' </summary>
        Enum ShowRMSStyle
            No
            AutoShort
            AutoLong
            Manual
        End Enum

        ''' <summary>
        ''' Selects which level the tooltip shows: ShowValueDB uses the displayed value and
        ''' ShowValueRMS the RMS level, both in dB against Band3.
        ''' </summary>
        Enum ShowToolTipStyle
            None
            ShowValueDB
            ShowValueRMS
        End Enum

        Enum ShowMarkerStyle
            None
            LeftOrTop
            RightOrBottom
            BothSides
        End Enum

        ''' <summary>
        ''' The first word is the axis the meter runs along; the rest is the direction in which the
        ''' bar grows.
        ''' </summary>
        Enum OrientationStyle
            Vertical_BottomToTop
            Vertical_TopToBottom
            Horizontal_LeftToRight
            Horizontal_RightToLeft
        End Enum

        ''' <summary>
        ''' Custom is what the Preset property always reads. Each other member selects a full set of
        ''' bounds, scale, style and colors in the Preset setter.
        ''' </summary>
        Enum LayoutPresets
            Custom
            Solid
            Simple
            radio42
            LED
            ScaleAndPeak
        End Enum

#End Region

    End Class

#Region " EventArgs "

    Partial Public Class PeakMeter

        ''' <summary>
        ''' Signature for handlers of the ValueExceeded event.
        ''' </summary>
        Public Delegate Sub PeakMeterValueEventHandler(ByVal sender As Object, ByVal e As PeakMeterValueEventArgs)

        ''' <summary>
        ''' Carries a single level as a Double. The Value setter passes the integer level that
        ''' crossed the threshold.
        ''' </summary>
        Public Class PeakMeterValueEventArgs : Inherits EventArgs

            Private ReadOnly _valueDB As Double

            Public Sub New(ByVal value As Double)
                _valueDB = value
            End Sub

            Public ReadOnly Property Value() As Double
                Get
                    Return _valueDB
                End Get
            End Property

            Public Overrides Function ToString() As String
                ' Formats the carried number with the current culture, for example "Value=40000".
                Return String.Format("Value={0}", _valueDB)
            End Function

        End Class

    End Class

#End Region

End Namespace
