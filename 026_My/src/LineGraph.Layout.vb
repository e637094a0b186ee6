Partial Public Class LineGraph

    ''' <summary>
    ''' Scales both axes, lays out the graph, the axis titles, the axis labels and the legends in
    ''' the control, places each line's points, and repaints. The X axis runs from XMinValue to
    ''' XMaxValue, a line's value n at X = n; the Y axis fits the values of all lines. Below the
    ''' graph come the X labels, the X title and the legends, two to a row.
    ''' </summary>
    Public Sub RebuildChart()
        ' The designer sets the properties in any order between BeginInit and EndInit, and EndInit
        ' rebuilds once.
        If m_bInitializing Then Return

        AutoScaleToData()
        m_xAxis.AutoScale(CDec(XMinValue), CDec(XMaxValue))

        Dim oYLabelSize As SizeF = AxisLabelSize(m_yAxis.GetLabels)
        m_fYLabelWidth = oYLabelSize.Width
        m_fXLabelHeight = AxisLabelSize(m_xAxis.GetLabels).Height

        Dim fTitleHeight As Single = Font.Height * 1.5F
        Dim fLegendRowHeight As Single = 0
        For Each oLine As LineItem In Lines
            fLegendRowHeight = Math.Max(fLegendRowHeight, MeasureString(oLine.Legend).Height * 1.5F)
        Next
        Dim nLegendRows As Integer = (Lines.Count + 1) \ 2

        Dim fLeft As Single = fTitleHeight + m_fYLabelWidth + cm_nTickLength
        Dim fTop As Single = oYLabelSize.Height / 2
        Dim fRight As Single = Width - m_fYLabelWidth - cm_nTickLength
        Dim fBottom As Single = Height - nLegendRows * fLegendRowHeight - fTitleHeight - m_fXLabelHeight - cm_nTickLength
        m_rectGraph = RectangleF.FromLTRB(fLeft, fTop, Math.Max(fLeft, fRight), Math.Max(fTop, fBottom))

        m_rectYTitle = New RectangleF(0, m_rectGraph.Top, fTitleHeight, m_rectGraph.Height)
        m_rectXTitle = New RectangleF(m_rectGraph.Left, m_rectGraph.Bottom + cm_nTickLength + m_fXLabelHeight, m_rectGraph.Width, fTitleHeight)

        For nIdx As Integer = 0 To Lines.Count - 1
            Dim oLine As LineItem = Lines(nIdx)
            ' The legend's colour swatch goes left of its text, so each half row keeps room for it.
            oLine.LegendRect = New RectangleF(m_rectGraph.Left + (nIdx Mod 2) * m_rectGraph.Width / 2 + cm_LegendLineLen, _
                                              m_rectXTitle.Bottom + (nIdx \ 2) * fLegendRowHeight, _
                                              m_rectGraph.Width / 2 - cm_LegendLineLen, fLegendRowHeight)

            Dim oPoints(oLine.Values.Count - 1) As Point
            For nValue As Integer = 0 To oLine.Values.Count - 1
                oPoints(nValue) = New Point(CInt(m_rectGraph.Left + Scale(nValue, m_xAxis) * m_rectGraph.Width), _
                                            CInt(m_rectGraph.Bottom - Scale(oLine.Values(nValue), m_yAxis) * m_rectGraph.Height))
            Next
            oLine.Points = oPoints
        Next

        Invalidate()
    End Sub

    ''' <summary>
    ''' Where a value falls on an axis, 0 at its minimum and 1 at its maximum; an axis without a
    ''' range puts every value at 0.
    ''' </summary>
    Private Shared Function Scale(ByVal fValue As Single, ByVal oAxis As Axis) As Single
        If oAxis.Range = 0 Then Return 0
        Return CSng((CDec(fValue) - oAxis.Minimum) / oAxis.Range)
    End Function

End Class
