Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>
''' Describes one chart axis as a Minimum, an Increment and a number of Divisions. The top value,
''' Minimum + Divisions * Increment, is kept in Maximum by AutoScale.
''' </summary>
Public Class Axis
#Region "Enums"
    Public Enum Type As Integer
        X = 0
        Y = 1
    End Enum
#End Region

#Region "Properties"
    ''' <summary>
    ''' Property grants access to m_eAxisType
    ''' </summary>
    Public ReadOnly Property AxisType() As Type
        Get
            Return m_eAxisType
        End Get
    End Property

    ''' <summary>
    ''' Property grants access to m_fMinimum
    ''' </summary>
    Public Property Minimum() As Decimal
        Get
            Return m_fMinimum
        End Get
        Set(ByVal value As Decimal)
            m_fMinimum = value
        End Set
    End Property

    ''' <summary>
    ''' Property grants access to m_fMaximum
    ''' </summary>
    Public Property Maximum() As Decimal
        Get
            Return m_fMaximum
        End Get
        Set(ByVal value As Decimal)
            m_fMaximum = value
        End Set
    End Property

    ''' <summary>
    ''' Property grants access to m_fIncrement
    ''' </summary>
    Public Property Increment() As Decimal
        Get
            Return m_fIncrement
        End Get
        Set(ByVal value As Decimal)
            m_fIncrement = value
        End Set
    End Property

    ''' <summary>
    ''' Property grants access to m_nDivisions
    ''' </summary>
    Public Property Divisions() As Short
        Get
            Return m_nDivisions
        End Get
        Set(ByVal value As Short)
            m_nDivisions = value
        End Set
    End Property

    ''' <summary>
    ''' Range of values on this axis
    ''' </summary>
    Public ReadOnly Property Range() As Decimal
        Get
            ' Reads the field for Maximum but the property for Minimum. AutoScale assigns Maximum
            ' part way through, and every later test uses the widened Range that results.
            Return m_fMaximum - Minimum
        End Get
    End Property
#End Region

#Region "Data Members"
    Private m_eAxisType As Axis.Type
    Private m_fMinimum As Decimal = 0
    Private m_fMaximum As Decimal = 1
    Private m_fIncrement As Decimal = 1
    Private m_nDivisions As Short = 1
#End Region

    Public Sub New(ByVal eAxisType As Axis.Type)
        m_eAxisType = eAxisType
    End Sub

    ''' <summary>
    ''' Retrieves list of labels for this axis
    ''' </summary>
    Public Function GetLabels() As List(Of String)
        Dim oLabels As New List(Of String)

        ' Yields Divisions + 1 labels, one per tick including both ends. For example, Minimum 0,
        ' Increment 20 and Divisions 5 give "0", "20", ... "100". The Decimal is turned into the
        ' label string by implicit conversion.
        For nIdx As Integer = 0 To Divisions
            oLabels.Add(Me.Minimum + nIdx * Me.Increment)
        Next

        Return oLabels
    End Function

    ''' <summary>
    ''' Automatically determines minimum increment and maximum number of divisions
    ''' </summary>
    ''' <param name="dMinValue">The minimum value to be displayed on this axis</param>
    ''' <param name="dMaxValue">The maximum value to be displayed on this axis</param>
    Public Sub AutoScale(ByVal dMinValue As Decimal, ByVal dMaxValue As Decimal)
        Dim dAdjustedMin As Decimal
        Dim dLargestInc As Decimal

        ' A single repeated value would give a zero range, so the axis starts at 0 and runs up to
        ' that value instead.
        If dMinValue = dMaxValue Then
            Minimum = 0
            If dMinValue > 0 Then dMinValue = 0
        Else
            Minimum = dMinValue
        End If

        Maximum = dMaxValue
        Divisions = 1
        Increment = Me.Range / Divisions

        ' Happens when every value is the same negative number, because Minimum was set to 0
        ' above.
        If Maximum < Minimum Then
            ' Not going to be able to display a range of values
            Minimum = 0
            Maximum = 1
            Increment = Maximum
            Return
        End If

        ' Need to find the largest significant number in range of values.  This is the
        ' first number we'll test.  Its purpose is to reduce the other test values to
        ' less then 20 numbers which will improve performance of the loop
        Dim nNumberOfDigits As Integer = CStr(Me.Range).Length - 1

        ' When the range of values is less then 1 the length will include the 0 and
        ' seperator which will skew the length of the string.  In these cases we'll
        ' need to start with a negative number; ie, 0.005 start with 10^-3
        Dim nNumberOfDigitsStep As Integer = -1

        ' For a range such as 0.005, the digits after "." give a length of 3, so the search starts
        ' at 10^-3 and steps up towards 10^0. For a range of 250 it starts at 10^2 and steps down.
        Dim strRange As String = Me.Range.ToString(System.Globalization.CultureInfo.InvariantCulture)
        If Math.Abs(Me.Range) < 1 And strRange.IndexOf(".") > 0 Then
            nNumberOfDigits = strRange.Substring(strRange.IndexOf(".") + 1).Length * -1
            nNumberOfDigitsStep = 1
        End If

        Dim anMultipliers() As Integer = {5, 2, 1}
        Dim nNumber As Integer
        Dim nPowerOf10 As Integer

        ' Doubles Range to Maximum - Minimum = 2 * original span, so a candidate may cover up to
        ' twice the data span. Each accepted candidate then shrinks Range to its own span, so a
        ' later candidate must be no wider than the last one accepted.
        Maximum = dMaxValue + Me.Range
        Dim dNumberToTry As Decimal
        Dim nIdx As Integer

        ' Start with the highest significatn number of digits and decrease until we
        ' find what incremnt will accomodate the range of values on this axis
        For nPowerOf10 = nNumberOfDigits To 0 Step nNumberOfDigitsStep
            ' Later matches overwrite earlier ones, and Exit For leaves only the nIdx loop. For
            ' data from 10 to 90, 50x2 over 0..100 is accepted first, then 20x5 over 0..100, then
            ' 10x8 over 10..90. The 5s, 2s and 1s at 10^0 cannot reach 80 within 10 steps, so 10x8
            ' stands.
            For Each nNumber In anMultipliers
                ' Look for an amount big enough to divide the range of y values 1 though 10 times
                dLargestInc = nNumber * 10 ^ nPowerOf10

                ' Find the whole number of increments that can be subtracted from the minimum value
                dAdjustedMin = Math.Floor(dMinValue / dLargestInc) * dLargestInc

                For nIdx = 1 To 10
                    dNumberToTry = dLargestInc * nIdx

                    ' Look for an amount that exceeds the max value and minimum range
                    If dNumberToTry >= dMaxValue - dAdjustedMin And dNumberToTry <= Me.Range Then
                        Increment = dLargestInc
                        Divisions = nIdx
                        Minimum = dAdjustedMin
                        Maximum = Minimum + (Divisions * Increment)
                        Exit For
                    End If
                Next
            Next
        Next

        ' If nothing matched, Maximum still holds dMaxValue + Range. This restores Minimum + 1 *
        ' original range. When every value is 0, Increment stays 0 and Maximum equals Minimum.
        Maximum = Minimum + (Divisions * Increment)
    End Sub
End Class

Public Class LineItem
#Region "Data Members"
    Private m_strLegend As String
    Private m_fValues As List(Of Single)
    Private m_rectLegend As RectangleF
    Private m_oPoints As Point()
#End Region

#Region "Propeties"
    Public Property Legend() As String
        Get
            Return m_strLegend
        End Get
        Set(ByVal value As String)
            m_strLegend = value
        End Set
    End Property

    Public Property Values() As List(Of Single)
        Get
            Return m_fValues
        End Get
        Set(ByVal value As List(Of Single))
            m_fValues = value
        End Set
    End Property

    Public Property LegendRect() As RectangleF
        Get
            Return m_rectLegend
        End Get
        Set(ByVal value As RectangleF)
            m_rectLegend = value
        End Set
    End Property

    ''' <summary>
    ''' OnPaint reads Points.Length for every line, so Points has to be assigned before the control
    ''' paints.
    ''' </summary>
    Public Property Points() As Point()
        Get
            Return m_oPoints
        End Get
        Set(ByVal value As Point())
            m_oPoints = value
        End Set
    End Property
#End Region

    Public Sub New()
        Legend = String.Empty
        Values = New List(Of Single)
    End Sub
End Class

Partial Public Class LineGraph
    Implements ISupportInitialize

#Region "Data Members"
    ' Length of line in legend
    Private Const cm_LegendLineLen As Integer = 15

    ' Length of tick marks on graph
    Private Const cm_nTickLength As Integer = 5

    Private m_oLines As New List(Of LineItem)

    Private m_strXTitle As String
    Private m_strYTitle As String

    Private m_nXMinValue As Single
    Private m_nXMaxValue As Single = 120

    Private m_oLineColors As New List(Of Color)
    Private m_oCenteredFormat As New StringFormat

    Private m_bInitializing As Boolean

    Private m_xAxis As New Axis(Axis.Type.X)
    Private m_yAxis As New Axis(Axis.Type.Y)

    Private m_rectGraph As RectangleF
    Private m_rectXTitle As RectangleF
    Private m_rectYTitle As RectangleF

    Private m_fYLabelWidth As Single
    Private m_fXLabelHeight As Single
#End Region

    <Localizable(True)> _
    <Category("Appearance")> _
    <Description("Title for X axis")> _
    Public Property XTitle() As String
        Get
            Return m_strXTitle
        End Get
        Set(ByVal value As String)
            m_strXTitle = value
            RebuildChart()
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Title for Y axis")> _
    <Localizable(True)> _
    Public Property YTitle() As String
        Get
            Return m_strYTitle
        End Get
        Set(ByVal value As String)
            m_strYTitle = value
            RebuildChart()
        End Set
    End Property

    <Category("Appearance")> _
    <DefaultValue(0)> _
    <Description("Minimum value for X axis")> _
    Public Property XMinValue() As Single
        Get
            Return m_nXMinValue
        End Get
        Set(ByVal value As Single)
            ' Checks are skipped between BeginInit and EndInit, because the designer may set
            ' XMinValue and XMaxValue in either order. EndInit then checks the final pair once.
            If Not m_bInitializing And value > XMaxValue Then
                Throw New ArgumentException("XMinValue must be less then XMaxValue")
            End If

            m_nXMinValue = value
            RebuildChart()
        End Set
    End Property

    <Category("Appearance")> _
    <DefaultValue(120)> _
    <Description("Maximum value for X axis")> _
    Public Property XMaxValue() As Single
        Get
            Return m_nXMaxValue
        End Get
        Set(ByVal value As Single)
            If Not m_bInitializing And value < XMinValue Then
                Throw New ArgumentException("XMaxValue must be greater then XMinValue")
            End If

            m_nXMaxValue = value
            RebuildChart()
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Color for each line")> _
    Public Property LineColors() As List(Of Color)
        Get
            Return m_oLineColors
        End Get
        Set(ByVal value As List(Of Color))
            m_oLineColors = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property Lines() As List(Of LineItem)
        Get
            Return m_oLines
        End Get
        Set(ByVal value As List(Of LineItem))
            m_oLines = value
        End Set
    End Property

    Public Sub New()
        DoubleBuffered = True
        InitializeComponent()

        m_oCenteredFormat.LineAlignment = StringAlignment.Center
        m_oCenteredFormat.Alignment = StringAlignment.Center
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        m_bInitializing = True
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        m_bInitializing = False

        If XMaxValue < XMinValue Then
            Throw New ArgumentException("XMaxValue must be greater then XMinValue")
        End If

        RebuildChart()
    End Sub


    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        RebuildChart()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        e.Graphics.FillRectangle(Brushes.White, m_rectGraph)

        DrawXAxis(e.Graphics)
        DrawYAxis(e.Graphics)

        ' X Title
        e.Graphics.DrawString(XTitle, Font, Brushes.Black, m_rectXTitle, m_oCenteredFormat)

        ' Y Title (need to rotate 90 degrees)  Translate origin and then
        ' reflect both x and y axis, negate by drawing rotated
        e.Graphics.TranslateTransform(m_rectYTitle.X * 2 + m_rectYTitle.Width, m_rectYTitle.Bottom + m_rectYTitle.Y)
        ' The translation plus a 180 degree turn maps each point to its mirror through the centre
        ' of m_rectYTitle. For example, X=0, W=20 maps x=5 to 15. The rectangle lands on itself,
        ' and the vertical text reads bottom to top instead of top to bottom.
        e.Graphics.RotateTransform(180)

        Dim oFormat As New StringFormat(StringFormatFlags.DirectionVertical)

        oFormat.LineAlignment = StringAlignment.Far
        oFormat.Alignment = StringAlignment.Center

        e.Graphics.DrawString(YTitle, Font, Brushes.Black, m_rectYTitle, oFormat)
        oFormat.Dispose()
        ' Points and legends below are in control coordinates, so the title transform must be
        ' cleared first.
        e.Graphics.ResetTransform()

        If Lines.Count = 0 Then Return

        Dim nIdx As Integer
        Dim fLegendY As Single
        Dim rectLegend As RectangleF

        ' Plot points for each line
        For nIdx = 0 To Lines.Count - 1
            Using oPen As New Pen(GetLineColor(nIdx))
                ' Graphics.DrawLines needs at least two points, so a line with fewer is not drawn,
                ' although its legend still is.
                If Lines(nIdx).Points.Length > 1 Then e.Graphics.DrawLines(oPen, Lines(nIdx).Points)

                ' Draw the legend text with a short line in the line's color beside it
                rectLegend = DrawAndMeasureString(e.Graphics, Lines(nIdx).Legend, Lines(nIdx).LegendRect, m_oCenteredFormat)
                fLegendY = rectLegend.Y + rectLegend.Height / 2
                ' The legend swatch runs cm_LegendLineLen pixels to the left of the measured text,
                ' at its vertical middle.
                e.Graphics.DrawLine(oPen, rectLegend.X, fLegendY, rectLegend.X - cm_LegendLineLen, fLegendY)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Draws the string in rectText and returns the RectangleF the string would
    ''' fit into if it were drawn in rectText
    ''' </summary>
    ''' <param name="oGraphics">Graphics object to draw with</param>
    ''' <param name="strText">Text to draw</param>
    ''' <param name="rectText">Rectangle to draw into</param>
    ''' <param name="oFormat">Format to draw text with</param>
    ''' <returns>Rectangle text fits into</returns>
    Private Function DrawAndMeasureString(ByVal oGraphics As Graphics, _
                                          ByVal strText As String, _
                                          ByVal rectText As RectangleF, _
                                          ByVal oFormat As StringFormat) As RectangleF
        Dim arrCharRanges() As CharacterRange
        Dim arrMsrRect() As Region

        ReDim arrCharRanges(0)
        arrCharRanges(0) = New CharacterRange(0, strText.Length)

        ' This changes the caller's format. OnPaint passes the shared m_oCenteredFormat, so its
        ' measurable ranges are replaced on every call.
        oFormat.SetMeasurableCharacterRanges(arrCharRanges)

        ' Draw it
        oGraphics.DrawString(strText, Font, Brushes.Black, rectText, oFormat)

        ' Measure out the rectangle to be returned
        ReDim arrMsrRect(1)
        arrMsrRect = oGraphics.MeasureCharacterRanges(strText, Font, rectText, oFormat)

        Dim rectResult As RectangleF = arrMsrRect(0).GetBounds(oGraphics)
        For Each oRegion As Region In arrMsrRect
            oRegion.Dispose()
        Next

        Return rectResult
    End Function

    Private Function MeasureString(ByVal strText As String) As SizeF
        ' Created once per control and kept. The layout width is the control's Width at each call.
        Static s_Graphics As Graphics = CreateGraphics()

        Return s_Graphics.MeasureString(strText, Font, Width, m_oCenteredFormat)
    End Function

    Private Function GetLegendHeight() As Single
        Dim fHeight As Single = 0
        Dim fThisLineHeight As Single

        For Each oLine As LineItem In Lines
            ' Total the height needed for lines
            fThisLineHeight = MeasureString(oLine.Legend).Height
            If fHeight < fThisLineHeight Then fHeight = fThisLineHeight
        Next

        ' / is floating division here. Three legends with a tallest height of 13 give 13 * 1.5 *
        ' 1.5 = 29.25.
        fHeight = fHeight * (Lines.Count / 2)

        Return fHeight * 1.5
    End Function

    Private Sub AutoScaleToData()
        Dim fMin As Single = Single.MaxValue
        Dim fMax As Single = Single.MinValue

        For Each oLine As LineItem In Lines
            For Each fVal As Single In oLine.Values
                fMin = Math.Min(fMin, fVal)
                fMax = Math.Max(fMax, fVal)
            Next
        Next

        ' fMin keeps Single.MaxValue only when no line has any value, and the Y axis then keeps
        ' its previous scale.
        If fMin <> Single.MaxValue Then
            m_yAxis.AutoScale(fMin, fMax)
        End If
    End Sub

    Private Function GetLineColor(ByVal nLine As Integer) As Color
        ' Colours are generated on demand and stored, so a line keeps its colour across repaints.
        ' Each component is in 0..254 because Next(255) excludes 255.
        While LineColors.Count <= nLine
            Static s_Rand As New Random(DateTime.Now.Millisecond)

            Me.LineColors.Add(Color.FromArgb(s_Rand.Next(255), s_Rand.Next(255), s_Rand.Next(255)))
        End While

        Return LineColors(nLine)
    End Function

    Private Function AxisLabelSize(ByVal strLabels As List(Of String)) As SizeF
        Dim oMaximumSize As New SizeF(0, 0)
        Dim oSize As SizeF

        ' Find width of widest YAxis label and the height of the tallest.  We'll use
        ' 1.5 times the largest as the width and height of our Y and X axis labels,
        ' which gives us a good margin for the text
        For Each strLabel As String In strLabels
            oSize = MeasureString(strLabel)
            oMaximumSize.Width = Math.Max(oMaximumSize.Width, oSize.Width)
            oMaximumSize.Height = Math.Max(oMaximumSize.Height, oSize.Height)
        Next

        ' For example, a widest label of 40 and a tallest of 13 give 60 x 19.5. An empty list
        ' gives 0 x 0.
        oMaximumSize.Height = oMaximumSize.Height * 1.5
        oMaximumSize.Width = oMaximumSize.Width * 1.5

        Return oMaximumSize
    End Function

    Private Sub DrawXAxis(ByVal oGraphics As Graphics)
        Dim arrXAxisValues As List(Of String) = m_xAxis.GetLabels
        Dim rectLabel As Rectangle
        Dim fRangeMultiplier As Single = m_rectGraph.Width
        Dim fX As Single

        ' With zero divisions there is one label, and the whole width is used as its slot.
        If m_xAxis.Divisions <> 0 Then fRangeMultiplier = m_rectGraph.Width / m_xAxis.Divisions

        rectLabel = New Rectangle(m_rectGraph.Left, m_rectGraph.Bottom + cm_nTickLength, _
                                  fRangeMultiplier, m_fXLabelHeight)

        For nIdx As Integer = 0 To m_xAxis.Divisions
            ' Each label slot is one division wide and starts half a division left of its tick,
            ' which centres it. For example, width 400 with 4 divisions puts tick 2 at Left+200
            ' and its slot at Left+150..250. rectLabel is an integer Rectangle, so these positions
            ' are rounded.
            rectLabel.X = m_rectGraph.Left + (nIdx - 0.5) * fRangeMultiplier
            fX = m_rectGraph.Left + nIdx * fRangeMultiplier
            oGraphics.DrawLine(Pens.Black, fX, m_rectGraph.Bottom, fX, m_rectGraph.Bottom + cm_nTickLength)
            oGraphics.DrawString(arrXAxisValues(nIdx), Font, Brushes.Black, rectLabel, m_oCenteredFormat)
        Next
    End Sub

    Private Sub DrawYAxis(ByVal oGraphics As Graphics)
        Dim fRangeMultiplier As Single = m_rectGraph.Height

        If m_yAxis.Divisions <> 0 Then fRangeMultiplier = m_rectGraph.Height / m_yAxis.Divisions

        Dim fY As Single
        Dim rectLabel As New RectangleF(m_rectGraph.Left - cm_nTickLength, _
                                        m_rectGraph.Bottom, m_fYLabelWidth, _
                                        fRangeMultiplier)
        Dim arrYAxisValues As List(Of String) = m_yAxis.GetLabels

        For nIdx As Integer = 0 To m_yAxis.Divisions
            ' Draw Y axis on left side of graph
            fY = m_rectGraph.Bottom - nIdx * fRangeMultiplier
            ' Each tick line crosses the whole graph and sticks out cm_nTickLength on both sides,
            ' so it doubles as a grid line.
            oGraphics.DrawLine(Pens.Black, m_rectGraph.Left - cm_nTickLength, fY, _
                                           m_rectGraph.Right + cm_nTickLength, fY)
            rectLabel.X = m_rectGraph.Left - m_fYLabelWidth - cm_nTickLength
            ' The slot is one division high and centred on the tick at fY. The same rectangle is
            ' reused to repeat the label on the right edge.
            rectLabel.Y = m_rectGraph.Bottom - (nIdx + 0.5) * fRangeMultiplier
            oGraphics.DrawString(arrYAxisValues(nIdx), Font, Brushes.Black, rectLabel, m_oCenteredFormat)

            ' Draw Y axis on right side of graph
            rectLabel.X = m_rectGraph.Right + cm_nTickLength
            oGraphics.DrawString(arrYAxisValues(nIdx), Font, Brushes.Black, rectLabel, m_oCenteredFormat)
        Next

        oGraphics.DrawLine(Pens.Black, m_rectGraph.Left, m_rectGraph.Top, _
                                       m_rectGraph.Left, m_rectGraph.Bottom)
        oGraphics.DrawLine(Pens.Black, m_rectGraph.Right, m_rectGraph.Top, _
                                       m_rectGraph.Right, m_rectGraph.Bottom)
    End Sub
End Class
